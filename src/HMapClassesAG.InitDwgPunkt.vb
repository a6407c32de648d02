' Defines the property-grid command objects for the AG point tools. Each class passes a fixed
' command name to HMapClassBaseAG, exposes its options as grid properties and offers startCommand
' to run the action. setPropertyGridContent puts the object into the grid and then calls
' setCommandName; for AGPunkt it puts in a fresh AGPunktDetail_Menu instead. Layer name, block
' name and next point number are shared through My.Settings: the setters save valid layer and
' block names at once, and saveAsDefaults saves the rest when a command starts. AGPunktKlein first
' builds a scaled, rotated local frame from two picked points and a correction distance, then
' inserts one block per abscissa/ordinate pair.
Imports System.ComponentModel
Imports TORTERIO.HMap.HMapClassesAG
Imports TORTERIO.HMap.HMapClassesAG.AGInitDwg
Imports TORTERIO.HMap.HMapClassesAG.AGAbout
Imports TORTERIO.HMap.HMapClassesAG.AGPunkt
Imports TORTERIO.HMap.HMapClassesAG.AGPunktFilter
Imports TORTERIO.HMap.HMapClassesAG.AGPunktKlein
Imports TORTERIO.HMap.HMapClassesAG.AGPunktExport
Imports TORTERIO.HMap.HMapClassesAG.AGPunktImport
Imports TORTERIO.HMap.HMapClassesAG.AGPunkt.AGPunktDetail_Menu

Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports AcadApplication = Autodesk.AutoCAD.ApplicationServices.Application


Partial Public Class HMapClassesAG

#Region "AG_..."

#Region "AG INIT Drawing"

    Partial Public Class AGInitDwg
        Inherits HMapClassBaseAG

        Partial Public Class ScaleNameConverter
            Inherits StringConverter

            ''' <summary>
            ''' Maps a stored value to its display text by scanning pValuesToUse for an element
            ''' equal to value and returning the element at the same index of pValuesToShow, so the
            ''' two arrays must be index-aligned over the same bounds. If nothing matches, the empty
            ''' string is returned; culture and destinationType are not consulted.
            ''' </summary>
            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

                Dim result As String = ""

                Dim found As Boolean = False

                ' Bounds are read from the array rather than assumed to start at zero, and the
                ' same index range is used to read pValuesToShow.
                Dim lowerBound As Integer = pValuesToUse.GetLowerBound(0)
                Dim upperBound As Integer = pValuesToUse.GetUpperBound(0)

                For i As Integer = lowerBound To upperBound
                    ' The loop stops at the first hit, so if the same value occurs twice the
                    ' lowest index decides the displayed text.
                    If pValuesToUse(i) = value Then
                        result = pValuesToShow(i)
                        found = True
                        Exit For
                    End If
                Next

                Return result

            End Function


        End Class


    End Class

#End Region

#Region "AG About"

    Public Class AGAbout
        Inherits HMapClassBaseAG
        ''' <summary>
        ''' Command name handed to the base constructor by both constructors of this class.
        ''' </summary>
        Private Const thisCommandName As String = "AG_PROGINFO"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

#Region "Properties"
        <DisplayName("Info"),
         Description("Keine Eigenschaften / Klick auf 'Start / OK'"),
         Category("Info")>
        Public ReadOnly Property Info As String
            Get
                Return "Keine Eigenschaften / Klick auf 'Start / OK'"
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Shows the about form modally inside AutoCAD and disposes it afterwards; any exception
        ''' while creating or showing it is caught and not reported.
        ''' </summary>
        Public Function startCommand() As Boolean
            Dim result As Boolean

            Dim f As F_HMapAG_About = Nothing

            Try
                f = New F_HMapAG_About

                ' The window title is prefixed according to the module setting, e.g. a form text X
                ' becomes "Autograf X" when ModuleUse_Autograf is True, otherwise "HMap X".
                If My.Settings.ModuleUse_Autograf = True Then
                    f.Text = "Autograf " & f.Text
                Else
                    f.Text = "HMap " & f.Text
                End If

                ' ShowModalDialog blocks until the form closes, so the Finally block runs only
                ' after the user dismisses it or an exception occurs.
                AcadApplication.ShowModalDialog(f)

            Catch ex As Exception

            Finally
                ' Runs even when showing throws; the IsDisposed check avoids closing a form that
                ' has already been disposed.
                If Not f Is Nothing Then
                    If Not f.IsDisposed Then
                        f.Close()
                        f.Dispose()
                    End If
                    f = Nothing
                End If
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Shows this object in the grid unless only the command name is to be refreshed;
        ''' setCommandName runs in both cases.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean

            Dim result As Boolean

            If updateCommandNameOnly = False Then pPG.SelectedObject = Me ' übernimmt bei jedem Aufruf die Werte aus dem Properties file

            setCommandName()

            Return result

        End Function

    End Class
#End Region

#Region "AG Punkt"

    Partial Public Class AGPunkt
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' Command name passed to the base class for the point insertion command.
        ''' </summary>
        Private Const thisCommandName As String = "AG_PUNKT"

        Private pObjSettings_calledFromMenu As AGPunktDetail_Menu = Nothing

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

        ''' <summary>
        ''' Chooses the grid content by call source. From the menu, a new AGPunktDetail_Menu is
        ''' created on every full update, so its fields start from the current settings defaults.
        ''' From a selected object nothing is placed in the grid.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean

            Dim result As Boolean

            If pCalledFromMenu Then
                If updateCommandNameOnly = False Then
                    pPG.SelectedObject = New AGPunktDetail_Menu(pPG)
                    ' A non-empty NewBlockName goes through the BlockName setter, so it is
                    ' trimmed, validated and, if it differs, saved as the new default; an invalid
                    ' name keeps the default and shows a message box.
                    If Not String.IsNullOrEmpty(NewBlockName) Then DirectCast(pPG.SelectedObject, AGPunktDetail_Menu).BlockName = NewBlockName
                End If
            ElseIf pCalledFromSelectedObject Then

            Else
                ' When neither call source flag is set, the exception leaves the grid as it was
                ' and setCommandName is skipped.
                Throw New Exception("Not supported yet (not fromMenu as well as not fromSelectedObject)")
            End If

            setCommandName()

            Return result

        End Function

        ''' <summary>
        ''' Option set shown in the grid when the point command is started from the menu; its
        ''' startCommand and saveAsDefaults are Shared and receive the instance explicitly.
        ''' </summary>
        Public Class AGPunktDetail_Menu

            Private pPG As PropertyGrid = Nothing

            ''' <summary>
            ''' Field initializers read My.Settings at construction time, so each new instance
            ''' reflects defaults saved earlier by the setters or by saveAsDefaults.
            ''' </summary>
            Private pObjLayerName As String = My.Settings.HMapAG_BlockInsert_LayerNameDefault
            Private pObjBlockName As String = My.Settings.HMapAG_BlockInsert_BlocknameDefault
            Private pPnrNext As String = My.Settings.AppForm_Point_VorgabePNR
            Private pPnrCount As Boolean = My.Settings.HMapAG_BlockInsert_PnrCount

            Public Sub New(ByRef PG As PropertyGrid)

                pPG = PG

            End Sub

            <Browsable(True),
             DisplayName("Layername"),
             Description("Layername für Punkt-/Block-Objekt"),
             Category("Punkt/Block")>
            Public Property LayerName() As String
                Get
                    Return pObjLayerName
                End Get
                Set(ByVal value As String)
                    ' The trimmed value must be non-empty and free of the listed characters; on
                    ' failure a message box is shown and the old value stays. Only a real change
                    ' is stored and written to the settings file.
                    Dim s As String = value.Trim
                    If String.IsNullOrEmpty(s) Then
                        MsgBox("Ungültiger Layername, darf nicht leer sein")
                    ElseIf s.IndexOfAny("\/|:;""'=*?<>".ToCharArray) >= 0 Then
                        MsgBox("Ungültige Zeichen in Layername (ungültig: \/|:;""'=*?<>)")
                    Else
                        If pObjLayerName <> s Then
                            pObjLayerName = s
                            ' wenn sich was geändert hat, aktualisieren wir auch die Defaultsettings
                            My.Settings.HMapAG_BlockInsert_LayerNameDefault = s
                            My.Settings.Save()
                        End If
                    End If
                End Set
            End Property

            <Browsable(True),
             DisplayName("Blockname"),
             Description("Blockname für Punkt-/Block-Objekt"),
             Category("Punkt/Block")>
            Public Property BlockName() As String
                Get
                    Return pObjBlockName
                End Get
                Set(ByVal value As String)
                    ' Same trim, emptiness and character rules as LayerName; the accepted name is
                    ' later used in startCommand both as a lookup key and as a file name pattern.
                    Dim s As String = value.Trim
                    If String.IsNullOrEmpty(s) Then
                        MsgBox("Ungültiger Blockname, darf nicht leer sein")
                    ElseIf s.IndexOfAny("\/|:;""'=*?<>".ToCharArray) >= 0 Then
                        MsgBox("Ungültige Zeichen in Blockname (ungültig: \/|:;""'=*?<>)")
                    Else
                        If pObjBlockName <> s Then
                            pObjBlockName = s
                            ' wenn sich was geändert hat, aktualisieren wir auch die Defaultsettings
                            My.Settings.HMapAG_BlockInsert_BlocknameDefault = s
                            My.Settings.Save()
                        End If
                    End If
                End Set
            End Property

            <DisplayName("Punktnummer nächste"),
                 Description("Punktnummer, welche als nächste zu verwenden ist (gilt nur für Blöcke mit Punktnummer)"),
                 Category("Punkt/Block")>
            Public Property Point_VorgabePNR As String
                Get
                    Return pPnrNext
                End Get
                Set(ByVal value As String)
                    ' Stored unchanged and without validation; it reaches the settings only
                    ' through saveAsDefaults when the command starts.
                    pPnrNext = value
                End Set
            End Property

            <DisplayName("Punktnummer hochzählen"),
                Description("Punktnummer mit jedem neuen Setzen autom. hochzählen."),
                Category("Punkt/Block")>
            Public Property Point_PnrCount As Boolean
                Get
                    Return pPnrCount
                End Get
                Set(ByVal value As Boolean)
                    ' Like the point number, this flag is saved only by saveAsDefaults.
                    pPnrCount = value
                End Set
            End Property


            ''' <summary>
            ''' Saves the current inputs, resolves the block name to a drawing path and, after
            ''' focusing AutoCAD, hands that path with the layer name to
            ''' AppGlobal.AcadInsertSimulate.
            ''' </summary>
            Public Shared Function startCommand(ByRef HMapObj As AGPunktDetail_Menu) As Boolean
                Dim result As Boolean = True

                ' save last inputs as defaults
                saveAsDefaults(HMapObj)

                ' Resolution order: first the block info table keyed by "TORTERIOKey_" plus the
                ' upper-cased name, then a recursive file search, else the bare name is kept.
                Dim blockFullPath As String = HMapObj.pObjBlockName

                ' Upper-casing makes the key independent of the typed case, e.g. "abc" and "ABC"
                ' both look up "TORTERIOKey_ABC".
                If HMapSymbols.HMapBlockInfos.Contains("TORTERIOKey_" & blockFullPath.ToUpper) Then
                    ' über Inhalt
                    blockFullPath = DirectCast(HMapSymbols.HMapBlockInfos("TORTERIOKey_" & blockFullPath.ToUpper), Type2Block).BlockFullName
                Else
                    ' sonst über Namen suchen
                    ' sub-directories werden durchsucht
                    Dim fName As String = Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)
                    ' The symbol directory setting may contain the <TORTERIOAcadAppsPath>
                    ' placeholder, which is replaced by the apps path setting before all
                    ' subdirectories are searched for "<name>.dwg".
                    Dim symList As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(fName, FileIO.SearchOption.SearchAllSubDirectories, blockFullPath & ".dwg")
                    If Not symList Is Nothing AndAlso symList.Count > 0 Then
                        ' With matches in several subdirectories, the first entry of the returned
                        ' collection wins.
                        blockFullPath = symList(0)
                    End If
                End If


                ' The extension test ignores case; a name with no table entry and no file found
                ' still gets ".DWG" appended, e.g. "ABC" becomes "ABC.DWG" and is passed on as is.
                If blockFullPath.ToUpper.EndsWith(".DWG") = False Then
                    blockFullPath &= ".DWG"
                End If

                AcSetFocus()
                AppGlobal.AcadInsertSimulate(blockFullPath, False, Nothing, True, HMapObj.pObjLayerName)

                Return result
            End Function


            ''' <summary>
            ''' Writes the point number and count flag to the settings and saves them; layer and
            ''' block names are not written here because their setters already save them. A failure
            ''' is reported through MessageAdd2 rather than thrown.
            ''' </summary>
            Public Shared Function saveAsDefaults(ByRef HMapObj As AGPunktDetail_Menu) As Boolean
                Dim result As Boolean
                Dim saveError As Boolean = False

                Try
                    My.Settings.AppForm_Point_VorgabePNR = HMapObj.pPnrNext
                    My.Settings.HMapAG_BlockInsert_PnrCount = HMapObj.pPnrCount

                    My.Settings.Save()

                Catch ex As Exception
                    MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, MsgTypes.Undefined, False, Nothing)
                End Try

                Return result
            End Function

        End Class
    End Class
#End Region

#Region "AG Punkt klein"

    Public Class AGPunktKlein
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' Command name for the small-point calculation command.
        ''' </summary>
        Private Const thisCommandName As String = "AG_CALCKLEINPUNKT"

        ''' <summary>
        ''' Defaults come from the same settings as AGPunktDetail_Menu, so values saved through
        ''' either class become the other's starting values.
        ''' </summary>
        Private pPnrNext As String = My.Settings.AppForm_Point_VorgabePNR
        Private pObjLayerName As String = My.Settings.HMapAG_BlockInsert_LayerNameDefault
        Private pObjBlockName As String = My.Settings.HMapAG_BlockInsert_BlocknameDefault

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

        <DisplayName("Punktnummer nächste"),
         Description("Punktnummer, welche als nächste zu verwenden ist (gilt nur für Blöcke mit Punktnummer)"),
         Category("Punkt/Block")>
        Public Property Point_VorgabePNR As String
            Get
                Return pPnrNext
            End Get
            Set(ByVal value As String)
                pPnrNext = value
            End Set
        End Property

        <Browsable(True),
          DisplayName("Layername"),
          Description("Layername für Punkt-/Block-Objekt"),
          Category("Punkt/Block")>
        Public Property LayerName() As String
            Get
                Return pObjLayerName
            End Get
            Set(ByVal value As String)
                ' Same validation and immediate saving as the menu variant's LayerName.
                Dim s As String = value.Trim
                If String.IsNullOrEmpty(s) Then
                    MsgBox("Ungültiger Layername, darf nicht leer sein")
                ElseIf s.IndexOfAny("\/|:;""'=*?<>".ToCharArray) >= 0 Then
                    MsgBox("Ungültige Zeichen in Layername (ungültig: \/|:;""'=*?<>)")
                Else
                    If pObjLayerName <> s Then
                        pObjLayerName = s
                        ' wenn sich was geändert hat, aktualisieren wir auch die Defaultsettings
                        My.Settings.HMapAG_BlockInsert_LayerNameDefault = s
                        My.Settings.Save()
                    End If
                End If
            End Set
        End Property

        <Browsable(True),
         DisplayName("Blockname"),
         Description("Blockname für Punkt-/Block-Objekt"),
         Category("Punkt/Block")>
        Public Property BlockName() As String
            Get
                Return pObjBlockName
            End Get
            Set(ByVal value As String)
                ' Same validation and immediate saving as the menu variant's BlockName.
                Dim s As String = value.Trim
                If String.IsNullOrEmpty(s) Then
                    MsgBox("Ungültiger Blockname, darf nicht leer sein")
                ElseIf s.IndexOfAny("\/|:;""'=*?<>".ToCharArray) >= 0 Then
                    MsgBox("Ungültige Zeichen in Blockname (ungültig: \/|:;""'=*?<>)")
                Else
                    If pObjBlockName <> s Then
                        pObjBlockName = s
                        ' wenn sich was geändert hat, aktualisieren wir auch die Defaultsettings
                        My.Settings.HMapAG_BlockInsert_BlocknameDefault = s
                        My.Settings.Save()
                    End If
                End If
            End Set
        End Property


        ''' <summary>
        ''' Works in two phases. First the user picks two points and gives the true distance between
        ''' them, which fixes a base point, a scale factor and a rotation. Then a loop reads
        ''' abscissa/ordinate pairs and inserts one block per pair until either prompt returns
        ''' False. Any failure in the first phase prints a message, sets result to False and skips
        ''' the loop.
        ''' </summary>
        Public Function startCommand() As Boolean
            Dim result As Boolean = True

            ' save last inputs as defaults
            saveAsDefaults()


            ' Unlike AGPunkt there is no block info table lookup: the name is only searched as a
            ' file below the symbol directory, the first match wins, else the bare name is kept.
            Dim fullPath As String = pObjBlockName
            Dim symList As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath), FileIO.SearchOption.SearchAllSubDirectories, pObjBlockName & ".dwg")

            If Not symList Is Nothing AndAlso symList.Count > 0 Then
                fullPath = symList(0)
            End If


            ' Appends lower-case ".dwg" when missing, e.g. "ABC" becomes "ABC.dwg".
            If fullPath.ToUpper.EndsWith(".DWG") = False Then
                fullPath &= ".dwg"
            End If

            '*1* Punktdefinition
            Dim ThisDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing

            ' Neutral starting values; the loop runs only when result is still True, by which
            ' point the first phase has set scale, rotation and base.
            Dim kleinPktMassstab As Double = 1
            Dim kleinPktRotation As Double = 0
            Dim kleinPktBasis As Point3d
            Dim kleinPkt1 As Point3d
            Dim kleinPkt2 As Point3d

            ' Copies of both picked points with Z set to 0, so distance and angle are measured in
            ' the XY plane regardless of the points' heights.
            Dim kleinPkt3Basis As Point3d
            Dim kleinPkt3BasisR As Point3d

            Try
                ' The active document is read once and reused in the loop; the editor is fetched
                ' from it again before each prompt.
                ThisDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                AcSetFocus()

                Dim ed As Editor = ThisDoc.Editor

                If getPoint(ed, vbNewLine & "Punkt 1 zeigen: ", kleinPkt1) Then
                    ed = ThisDoc.Editor
                    If getPoint(ed, vbNewLine & "Punkt 2 zeigen: ", kleinPkt2) Then

                        kleinPkt3Basis = New Point3d(kleinPkt1.X, kleinPkt1.Y, 0)
                        kleinPkt3BasisR = New Point3d(kleinPkt2.X, kleinPkt2.Y, 0)

                        ' This 2D distance is the divisor of the scale factor, hence the check
                        ' that it is greater than 0; picking the same XY position twice aborts.
                        Dim dist As Double = kleinPkt3Basis.DistanceTo(kleinPkt3BasisR)

                        If dist > 0 Then
                            Dim userDist As Double

                            ed = ThisDoc.Editor
                            ' The entered userDist is the real-world length of the segment between
                            ' the two picked points; dist is passed into the prompt alongside it.
                            If getDistance(ed, "Korrekturabstand angeben: ", dist, False, False, userDist) Then

                                ' Maßstabsfaktor bezogen auf Korrekturabstand X/Y
                                kleinPktMassstab = userDist / dist

                                ' Vektordrehung in Bogenmass gestellt
                                kleinPktRotation = kleinPkt3Basis.GetVectorTo(kleinPkt3BasisR).AngleOnPlane(New Autodesk.AutoCAD.Geometry.Plane)

                                ' Worked example: point 1 at (0,0), point 2 at (0,50) and a
                                ' correction distance of 100 give scale 100/50 = 2 and rotation
                                ' π/2. AngleOnPlane on a default Plane (the XY plane) measures the
                                ' vector (0,50) counter-clockwise from the X axis. Point 1 becomes
                                ' the base.
                                kleinPktBasis = kleinPkt3Basis

                            Else
                                AcSendMessage("Korrekturabstandsangaben ungültig, Funktion abgebrochen.", True)
                                result = False
                            End If

                        Else
                            AcSendMessage("Abstand (2D) zwischen Punkt 1 und Punkt 2 = 0 .. ungültig, Funktion abgebrochen.", True)
                            result = False
                        End If

                    Else
                        AcSendMessage("Punkt 2 nicht gewählt, Funktion abgebrochen.", True)
                        result = False
                    End If
                Else
                    AcSendMessage("Punkt 1 nicht gewählt, Funktion abgebrochen.", True)
                    result = False
                End If
            Catch ex As Exception
                ' Exceptions from document access or the prompts are reported here and end the
                ' command before the loop.
                MessageAdd2("Fehler bei Punktdefinition", ex)
                result = False
            End Try


            ' loop so long as new points are digitized
            If result Then

                ' Each iteration asks for abscissa, then ordinate; if either prompt returns False
                ' the loop ends, and an abscissa already entered is discarded.
                Dim goOn As Boolean = True
                Dim userValue_X, userValue_Y As Double

                Do While goOn

                    Dim ed As Editor = ThisDoc.Editor
                    If getDistance(ed, "Abszisse: ", -1, True, True, userValue_X) Then
                        ed = ThisDoc.Editor
                        If getDistance(ed, "Ordinate: ", -1, True, True, userValue_Y) Then
                            ' key-values are valid
                            ' ..correct by scale factor
                            userValue_X /= kleinPktMassstab
                            ' Entered values are in the real-world units of the correction
                            ' distance, so dividing by the scale gives drawing units: with scale
                            ' 2, an abscissa of 30 becomes 15.
                            userValue_Y /= kleinPktMassstab

                            ' insert block / symbol into current model

                            Dim p1 As Point3d = getPolarPoint(kleinPktBasis, userValue_X, kleinPktRotation)
                            ' The ordinate is applied from p1 at the rotation plus π/2, a quarter
                            ' turn from the abscissa direction, so the two values act as
                            ' perpendicular coordinates in the frame set by points 1 and 2.
                            Dim p2 As Point3d = getPolarPoint(p1, userValue_Y, kleinPktRotation + (Math.PI / 2))

                            ' Each pair inserts one block at p2 on the chosen layer; every
                            ' insertion in the loop uses the same base, scale and rotation.
                            AppGlobal.AcadInsertSimulate(fullPath, False, p2, True, pObjLayerName)

                        Else
                            goOn = False
                        End If
                    Else
                        goOn = False
                    End If

                Loop
            End If

            Return result
        End Function

        ''' <summary>
        ''' Unlike the menu variant's saveAsDefaults, this one also writes the layer and block
        ''' names; errors are reported through MessageAdd2 and not rethrown.
        ''' </summary>
        Public Function saveAsDefaults() As Boolean
            Dim result As Boolean
            Dim saveError As Boolean = False

            Try
                My.Settings.AppForm_Point_VorgabePNR = pPnrNext
                My.Settings.HMapAG_BlockInsert_LayerNameDefault = pObjLayerName
                My.Settings.HMapAG_BlockInsert_BlocknameDefault = pObjBlockName

                My.Settings.Save()

            Catch ex As Exception
                MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, MsgTypes.Undefined, False, Nothing)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' The grid edits this object directly, so startCommand uses whatever values the user last
        ''' set in it.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean

            Dim result As Boolean

            If updateCommandNameOnly = False Then pPG.SelectedObject = Me ' übernimmt bei jedem Aufruf die Werte aus dem Properties file

            setCommandName()

            Return result

        End Function

    End Class
#End Region

#Region "AG Punkt-Import"

    Public Class AGPunktImport
        Inherits HMapClassBaseAG
        ''' <summary>
        ''' Command name for the point import entry; its command only switches palettes.
        ''' </summary>
        Private Const thisCommandName As String = "AG_POINTSIMPORT"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

#Region "Properties"
        <DisplayName("Info"),
      Description("Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln"),
      Category("Info")>
        Public ReadOnly Property Info As String
            Get
                Return "Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln"
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Activates the palette tab at HMapLoad.pHMapAsciiInOutUI_Index; AGPunktExport opens the
        ''' same tab.
        ''' </summary>
        Public Function startCommand() As Boolean
            ' nur Palette aufrufen
            HMapLoad.HMapCommands.activatePaletteTab(HMapLoad.pHMapAsciiInOutUI_Index)
        End Function

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean

            Dim result As Boolean

            If updateCommandNameOnly = False Then pPG.SelectedObject = Me ' übernimmt bei jedem Aufruf die Werte aus dem Properties file

            setCommandName()

            Return result

        End Function

    End Class
#End Region

#Region "AG Punkt-Export"

    Public Class AGPunktExport
        Inherits HMapClassBaseAG
        ''' <summary>
        ''' Command name for the point export entry.
        ''' </summary>
        Private Const thisCommandName As String = "AG_POINTSEXPORT"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

#Region "Properties"
        <DisplayName("Info"),
      Description("Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln"),
      Category("Info")>
        Public ReadOnly Property Info As String
            Get
                Return "Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln"
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Opens the same import/export palette tab as AGPunktImport.startCommand.
        ''' </summary>
        Public Function startCommand() As Boolean
            ' nur Palette aufrufen
            HMapLoad.HMapCommands.activatePaletteTab(HMapLoad.pHMapAsciiInOutUI_Index)
        End Function

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean

            Dim result As Boolean

            If updateCommandNameOnly = False Then pPG.SelectedObject = Me ' übernimmt bei jedem Aufruf die Werte aus dem Properties file

            setCommandName()

            Return result

        End Function

    End Class
#End Region

#Region "AG Punktfilter"

    Partial Public Class AGPunktFilter
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' Command name for the point filter options.
        ''' </summary>
        Private Const thisCommandName As String = "AG_POINTSFILTER"

        ''' <summary>
        ''' Filter bounds and wildcard patterns; both constructors fill them from the
        ''' HMapAG_PointFilter settings, and the properties below change only these fields, not the
        ''' settings.
        ''' </summary>
        Private pPNRfrom As String
        Private pPNRto As String
        Private pELEVfrom As Double
        Private pELEVto As Double
        Private pLayerNameFilter As String
        Private pBlockNameFilter As String

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)

            MyBase.New(PG, TxtBox, thisCommandName)

            pPNRfrom = My.Settings.HMapAG_PointFilter_PNRfrom
            pPNRto = My.Settings.HMapAG_PointFilter_PNRto
            pELEVfrom = My.Settings.HMapAG_PointFilter_ELEVfrom
            pELEVto = My.Settings.HMapAG_PointFilter_ELEVto
            pLayerNameFilter = My.Settings.HMapAG_PointFilter_LayerNameFilter
            pBlockNameFilter = My.Settings.HMapAG_PointFilter_BlockNameFilter

        End Sub

        ''' <summary>
        ''' Same initialisation as the other constructor, after passing calledFrom to the base
        ''' class.
        ''' </summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)

            pPNRfrom = My.Settings.HMapAG_PointFilter_PNRfrom
            pPNRto = My.Settings.HMapAG_PointFilter_PNRto
            pELEVfrom = My.Settings.HMapAG_PointFilter_ELEVfrom
            pELEVto = My.Settings.HMapAG_PointFilter_ELEVto
            pLayerNameFilter = My.Settings.HMapAG_PointFilter_LayerNameFilter
            pBlockNameFilter = My.Settings.HMapAG_PointFilter_BlockNameFilter

        End Sub

#Region "Properties"

        ''' <summary>
        ''' Point number bounds are kept as strings, exactly as entered in the grid.
        ''' </summary>
        <DisplayName("PNR von"),
         Description("Filter nach Punktnummer - Startwert"),
         Category("Punktfilter")>
        Public Property PNRfrom As String
            Get
                Return pPNRfrom
            End Get
            Set(ByVal value As String)
                pPNRfrom = value
            End Set
        End Property

        <DisplayName("PNR bis"),
         Description("Filter nach Punktnummer - Endwert"),
         Category("Punktfilter")>
        Public Property PNRto As String
            Get
                Return pPNRto
            End Get
            Set(ByVal value As String)
                pPNRto = value
            End Set
        End Property

        <DisplayName("HÖHE von"),
         Description("Filter nach Höhe - Startwert"),
         Category("Punktfilter")>
        Public Property ELEVfrom As Double
            Get
                Return pELEVfrom
            End Get
            Set(ByVal value As Double)
                ' Elevation bounds are stored as entered; this class does not enforce that the
                ' start value is below the end value.
                pELEVfrom = value
            End Set
        End Property

        <DisplayName("HÖHE bis"),
         Description("Filter nach Höhe - Endwert"),
         Category("Punktfilter")>
        Public Property ELEVto As Double
            Get
                Return pELEVto
            End Get
            Set(ByVal value As Double)
                pELEVto = value
            End Set
        End Property

        <DisplayName("Layername-Filter"),
         Description("Filter für Layername, WildChar * und ? zulässig (z.B. 'VERM_*' bedeutet alle Layer, welche mit 'VERM_' beginnen und dann beliebige Zeichen enthalten können)"),
         Category("Punktfilter")>
        Public Property Layerfilter As String
            Get
                Return pLayerNameFilter
            End Get
            Set(ByVal value As String)
                pLayerNameFilter = value
            End Set
        End Property

        <DisplayName("Blockname-Filter"),
         Description("Filter für Layername, WildChar * und ? zulässig (z.B. 'VERM_*' bedeutet alle Layer, welche mit 'VERM_' beginnen und dann beliebige Zeichen enthalten können)"),
         Category("Punktfilter")>
        Public Property Blockfilter As String
            Get
                Return pBlockNameFilter
            End Get
            Set(ByVal value As String)
                pBlockNameFilter = value
            End Set
        End Property

#End Region

    End Class
#End Region


#End Region

End Class
