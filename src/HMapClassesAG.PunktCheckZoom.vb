' Property-grid command objects for points in the active AutoCAD drawing, all nested in
' HMapClassesAG and built on HMapClassBaseAG. The commands check for duplicate point numbers and
' then select or renumber those points, zoom to a point number, set symbol draw order, set block Z
' to point height or to zero, offer a point-number coordinate input command, and hold settings for
' an Excel point list. Most classes read their defaults from My.Settings in the constructors and
' show them as grid properties; saveAsDefaults writes them back. startCommand notes the last
' message ID before it works, and at the end either shows the messages added during the run or, in
' some classes, saves the defaults. setPropertyGridContent puts the object into the grid and
' updates the command name.
Imports System.ComponentModel.Design.ObjectSelectorEditor

Imports TORTERIOUtilities
Imports TORTERIOUtilities.FileUtilities

Imports TORTERIO.TORTERIOTools

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices

Imports System.Runtime.InteropServices.Marshal

Imports System.ComponentModel

Imports Autodesk.AutoCAD.EditorInput

Imports Oracle.DataAccess.Client

Imports HMapConstants
Imports TORTERIO.HMap.HMapConstants


Imports System.Drawing.Printing

Imports TORTERIOGeneral


Partial Public Class HMapClassesAG

    Partial Public Class AGPunktCheck
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' Runs the duplicate check. It gets the affected points from
        ''' getHMapPointsAsList_PnrDoubles, counts them per upper-cased point number, and asks the
        ''' user with OK/Cancel. It then selects or renumbers those points, depending on
        ''' pActionType. All changes go through a single transaction, which is committed only when
        ''' the user confirms.
        ''' </summary>
        Public Function startCommand() As Boolean

            ' Snapshot of the message log position. It is compared after the Try block to find out
            ' whether anything was reported during this run.
            Dim imsg As Long = MessagesLastID()

            Dim doc As Document = Nothing
            Dim dl As DocumentLock = Nothing
            Dim trans As Transaction = Nothing

            Try
                doc = Application.DocumentManager.MdiActiveDocument
                ' Exit Try jumps to Finally before anything is locked or opened, so nothing needs
                ' disposing at that point.
                If doc.Database Is Nothing Then Exit Try

                Dim bDoIt As Boolean = False


                ' The document is locked before the transaction starts because the command is
                ' started from the UI rather than from an AutoCAD command. Finally releases them
                ' in reverse order: the transaction first, then the lock.
                dl = doc.LockDocument()
                trans = doc.Database.TransactionManager.StartTransaction()

                Dim HMapPoints As List(Of HMapBlock) = getHMapPointsAsList_PnrDoubles(trans)

                If Not (HMapPoints Is Nothing OrElse HMapPoints.Count = 0) Then

                    ' Keys are upper-cased, so numbers that differ only in case are counted
                    ' together. For example "a1", "A1", "B2" give the entries A1 / 2 and B2 / 1,
                    ' listed in sorted key order.
                    Dim SortPnr As New SortedList(Of String, Integer)

                    For Each pt As HMapBlock In HMapPoints
                        Dim PnrFull As String = pt.PNrFull

                        If SortPnr.ContainsKey(PnrFull.ToUpper) Then
                            SortPnr(PnrFull.ToUpper) += 1
                        Else
                            SortPnr.Add(PnrFull.ToUpper, 1)
                        End If
                    Next

                    Dim Message As String = "Doppelte Punktnummern gefunden ... Nr/Anzahl:"
                    Dim Count As Integer = 0

                    For Each s As KeyValuePair(Of String, Integer) In SortPnr

                        Message = Message & vbCrLf & s.Key & " / " & s.Value.ToString
                        ' Count rises after each line is appended. When the eleventh pair is
                        ' added, Count reaches 11 and the "...und weitere..." line ends the list,
                        ' so the message box shows at most 11 pairs.
                        Count += 1

                        If Count > 10 Then
                            Message = Message & vbCrLf & "...und weitere..."
                            Exit For
                        End If

                    Next

                    ' Only OK lets the command continue. Cancel leaves bDoIt False, so the
                    ' transaction is disposed without Commit and the drawing stays unchanged.
                    bDoIt = (MsgBox(Message, MsgBoxStyle.OkCancel) = MsgBoxResult.Ok)

                Else
                    MsgBox("Keine doppelten Punktnummern gefunden")
                    bDoIt = False
                End If

                ' Exit Try skips the Commit, so Finally discards the open transaction.
                If Not bDoIt Then Exit Try

                ' The case strings must match the internal values listed in
                ' ActionTypeConverter.pValuesToUse. A value matching no case falls through and
                ' only commits the unchanged transaction.
                Select Case pActionType
                    Case "Select"

                        Dim oidCol As New ObjectIdCollection
                        For Each pt As HMapBlock In HMapPoints
                            oidCol.Add(pt.ObjID)
                        Next

                        ' bDoIt is True only when HMapPoints held at least one point, so the array
                        ' has at least one slot here.
                        Dim oids(oidCol.Count - 1) As ObjectId
                        oidCol.CopyTo(oids, 0)
                        ' The duplicate points become the implied (pickfirst) selection, which the
                        ' next AutoCAD command can use.
                        doc.Editor.SetImpliedSelection(oids)

                    Case "Renumber"

                        If String.IsNullOrWhiteSpace(pRenumberPnrStart) = True Then
                            MsgBox("Keine Punktnummer für numerieren angegeben...Funktion abgebrochen")
                        Else

                            ' getNextPNr runs before the first assignment, so the first point gets
                            ' the successor of the start value, not the start value itself. Points
                            ' are numbered in list order.
                            Dim newPnr As String = pRenumberPnrStart
                            For Each pt As HMapBlock In HMapPoints
                                newPnr = getNextPNr(newPnr)
                                pt.Item("PNR") = newPnr
                                ' The new PNR is written into the block's cache and saved inside
                                ' the open transaction. It only persists through the Commit below.
                                pt.saveCacheData(trans, False)

                                ' The start value moves to the last number assigned. When the run
                                ' adds no messages, saveAsDefaults stores it, and the next
                                ' renumbering continues after that number.
                                pRenumberPnrStart = newPnr

                            Next

                        End If

                    Case "Delete"

                        ' Delete only adds a message to the log. That makes the check after the
                        ' Try block show the messages instead of saving the defaults.
                        MessageAdd2("Löschen mehrfach nicht implementiert (aktuell)")

                End Select

                ' Commit runs for every confirmed action, including Select, which changes nothing
                ' in the database.
                trans.Commit()
                doc.Editor.UpdateScreen()

            Catch ex As Exception
                MessageAdd2("Unbekannter Fehler aufgetreten:", ex)
            Finally
                If trans IsNot Nothing Then
                    trans.Dispose()
                    trans = Nothing
                End If

                If dl IsNot Nothing Then
                    dl.Dispose()
                    dl = Nothing
                End If

            End Try

            ' Defaults are saved only when no message was logged during the run. This includes
            ' runs that were cancelled or that found no duplicates, because MsgBox does not add to
            ' the log.
            If MessagesLastID() > imsg Then
                MessagesShow(imsg, MsgTypes.Standard Or MsgTypes.Assistant Or MsgTypes.Exception)
            Else
                saveAsDefaults()
            End If

        End Function

        ''' <summary>
        ''' Stores the action type and the current renumber start in My.Settings. It copies the
        ''' start number into the main UI text box and re-assigns the grid's SelectedObject so the
        ''' grid shows the updated values. A failure is logged instead of thrown.
        ''' </summary>
        Public Function saveAsDefaults() As Boolean

            Dim FunctionReturnValue As Boolean
            Dim bFailed As Boolean = False

            Try
                My.Settings.HMapAG_PunktPruefen_ActionType = pActionType
                My.Settings.AppForm_Point_VorgabePNR = pRenumberPnrStart
                My.Settings.Save()

                HMapLoad.HMapMainUI.TXT_Point_VorgabePNr.Text = pRenumberPnrStart

                pPG.SelectedObject = Me

            Catch e As Exception
                MessageAdd2("Fehler beim Speichern der Vorgabewerte", e)
            Finally

            End Try

            Return FunctionReturnValue

        End Function

        ''' <summary>
        ''' Shows this object in the property grid unless only the command name should change.
        ''' setCommandName runs in both cases.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean


            If updateCommandNameOnly = False Then pPG.SelectedObject = Me

            setCommandName()

        End Function

        ''' <summary>
        ''' Converts between the internal action values and their German display texts by array
        ''' position, so the two arrays must keep the same order and length. Because
        ''' GetStandardValuesExclusive returns True, the grid offers only the drop-down list and no
        ''' free text.
        ''' </summary>
        Public Class ActionTypeConverter
            Inherits StringConverter

            Private pValuesToUse As String() = {"Select", "Renumber", "Delete"}
            Private pValuesToShow As String() = {"Selektieren", "neu numerieren", "löschen"}

            Private pColl As Collection
            Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
                Return True

            End Function

            Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overloads Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
                Return New StandardValuesCollection(pValuesToUse)
            End Function

            ''' <summary>
            ''' Converts the display text picked in the grid to its internal value. For example "neu
            ''' numerieren" is found at index 1 and gives "Renumber". Text that matches no entry
            ''' falls back to "Select".
            ''' </summary>
            Public Overloads Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

                Dim sType As String = "Select"
                Dim bFound As Boolean = False
                For i = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToShow(i) = CType(value, String) Then
                        sType = pValuesToUse(i).ToString
                        bFound = True
                        Exit For
                    End If
                Next
                Return sType

            End Function

            ''' <summary>
            ''' Converts an internal value to its display text, such as "Delete" to "löschen". An
            ''' unknown value gives an empty string, and destinationType is not checked.
            ''' </summary>
            Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

                Dim sText As String = ""
                Dim bFound As Boolean = False
                For i = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToUse(i) = value Then
                        sText = pValuesToShow(i)
                        bFound = True
                        Exit For
                    End If

                Next

                Return sText
            End Function

        End Class

    End Class

    ''' <summary>
    ''' Zooms the view to the block with the given point number. The number and zoom factor come
    ''' from My.Settings and are saved again after a run that logs no message.
    ''' </summary>
    Public Class AGPunktZoom
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "AG_POINTSCHECK"

        Private pPnr As String
        Private pZoomFactor As Double

        ''' <summary>
        ''' Both constructors load the same settings. They differ only in passing calledFrom on to
        ''' the base class.
        ''' </summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
            pPnr = My.Settings.HMapAG_PunktZoom_Pnr
            pZoomFactor = My.Settings.HMapAG_PunktZoom_ZoomFactor
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            pPnr = My.Settings.HMapAG_PunktZoom_Pnr
            pZoomFactor = My.Settings.HMapAG_PunktZoom_ZoomFactor
        End Sub

        <DisplayName("Punktnummer")> _
        <Description("Punktnummer für Suche/Zoom")> _
        <Category("Punkt-/Block-Zoom")> _
        Public Property Pnr() As String
            Get
                Return pPnr
            End Get
            Set(ByVal value As String)
                pPnr = value
            End Set
        End Property

        <DisplayName("ZoomFaktor")> _
        <Description("Zoomfaktor (je größer, umso kleiner das Symbol)")> _
        <Category("Punkt-/Block-Zoom")> _
        Public Property ZoomFactor() As Double
            Get
                Return pZoomFactor
            End Get
            Set(ByVal value As Double)
                ' Zero or negative input is rejected with a message box, and the previous factor
                ' is kept. For example, setting -2 while the factor is 5 leaves it at 5.
                If value <= 0 Then
                    MsgBox("Wert 'ZoomFaktor' muss > 0.0 sein")
                Else
                    pZoomFactor = value
                End If
            End Set
        End Property

        Public Function startCommand() As Boolean

            Dim imsg As Long = MessagesLastID()

            Dim doc As Document = Nothing
            Dim dl As DocumentLock = Nothing
            Dim trans As Transaction = Nothing

            Try
                ' A blank or whitespace-only number stops the command before zoomToPoint. The
                ' abort uses MsgBox, not the message log, so saveAsDefaults still runs afterwards.
                If String.IsNullOrWhiteSpace(pPnr) Then
                    MsgBox("Keine Punktnummer angegeben ... Funktion abgebrochen")
                    Exit Try
                End If


                zoomToPoint(pPnr, True, pZoomFactor)


            Catch ex As Exception
                MessageAdd2("Unbekannter Fehler aufgetreten:", ex)
            Finally
                If trans IsNot Nothing Then
                    trans.Dispose()
                    trans = Nothing
                End If

                If dl IsNot Nothing Then
                    dl.Dispose()
                    dl = Nothing
                End If

            End Try

            ' The number and factor are saved only when no message was logged, so a failed zoom
            ' does not overwrite the stored defaults.
            If MessagesLastID() > imsg Then
                MessagesShow(imsg, MsgTypes.Standard Or MsgTypes.Assistant Or MsgTypes.Exception)
            Else
                saveAsDefaults()
            End If

        End Function

        Public Function saveAsDefaults() As Boolean

            Dim FunctionReturnValue As Boolean
            Dim bFailed As Boolean = False

            Try
                My.Settings.HMapAG_PunktZoom_Pnr = pPnr
                My.Settings.HMapAG_PunktZoom_ZoomFactor = pZoomFactor
                My.Settings.Save()


            Catch e As Exception
                MessageAdd2("Fehler beim Speichern der Vorgabewerte", e)
            Finally

            End Try

            Return FunctionReturnValue

        End Function

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean


            If updateCommandNameOnly = False Then pPG.SelectedObject = Me

            setCommandName()

        End Function

    End Class

    ''' <summary>
    ''' Has no settings of its own. startCommand calls setHMapSymbDrawOrder on the active drawing
    ''' and redraws the screen, and saveAsDefaults stores nothing.
    ''' </summary>
    Public Class AGPunktDrawOrder
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "AG_DRAWORDER"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

        ''' <summary>
        ''' This read-only text gives the grid something to display, since the command has no
        ''' editable properties.
        ''' </summary>
        <DisplayName("Info")> _
        <Description("Keine Eigenschaften / Klick auf 'Start / OK'")> _
        <Category("Info")> _
        Public ReadOnly Property Info As String
            Get
                Return "Keine Eigenschaften / Klick auf 'Start / OK'"
            End Get
        End Property

        Public Function startCommand() As Boolean

            Dim imsg As Long = MessagesLastID()

            Dim doc As Document = Nothing
            Dim dl As DocumentLock = Nothing
            Dim trans As Transaction = Nothing

            Try
                doc = Application.DocumentManager.MdiActiveDocument

                setHMapSymbDrawOrder()

                doc.Editor.UpdateScreen()

            Catch ex As Exception
                MessageAdd2("Unbekannter Fehler aufgetreten:", ex)
            Finally
                If trans IsNot Nothing Then
                    trans.Dispose()
                    trans = Nothing
                End If

                If dl IsNot Nothing Then
                    dl.Dispose()
                    dl = Nothing
                End If

            End Try

            ' Logged messages are shown, and there are no defaults to save.
            If MessagesLastID() > imsg Then
                MessagesShow(imsg, MsgTypes.Standard Or MsgTypes.Assistant Or MsgTypes.Exception)
            End If

        End Function

        Public Function saveAsDefaults() As Boolean

            Dim FunctionReturnValue As Boolean
            Dim bFailed As Boolean = False

            Try
            Catch e As Exception
                MessageAdd2("Fehler beim Speichern der Vorgabewerte", e)
            Finally
            End Try

            Return FunctionReturnValue

        End Function

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean


            If updateCommandNameOnly = False Then pPG.SelectedObject = Me

            setCommandName()

        End Function
    End Class

    ''' <summary>
    ''' Sets the CAD Z of blocks that carry height values, either to their point height or to zero.
    ''' The choice is made in the grid and kept in My.Settings.
    ''' </summary>
    Public Class AGPunktZtoH
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "AG_PUNKTZTOH"

        Private pToElevAction As String

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
            pToElevAction = My.Settings.HMapAG_PunktZtoH_Action
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            pToElevAction = My.Settings.HMapAG_PunktZtoH_Action
        End Sub

        <DisplayName("Punkt-Z zu ...")> _
        <Description("Blöcke mit Höhenangaben auf CAD-Z von Punkthöhe oder CAD-Z auf 0 setzen")> _
        <Category("Punkt CAD-Z")> _
        <TypeConverter(GetType(AGPunktZtoH.ActionTypeConverter))> _
        Public Property ActionType() As String
            Get
                Return pToElevAction
            End Get
            Set(ByVal value As String)
                pToElevAction = value
            End Set
        End Property

        Public Function startCommand() As Boolean

            Dim imsg As Long = MessagesLastID()

            Dim doc As Document = Nothing
            Dim dl As DocumentLock = Nothing
            Dim trans As Transaction = Nothing

            Try
                ' Unlike the other commands, the defaults are saved before the work runs. The
                ' chosen action is therefore stored even if setPointsZtoHeight fails.
                saveAsDefaults()

                doc = Application.DocumentManager.MdiActiveDocument

                ' The flag is True only for the exact value "PointToZ". "PointTo0", an empty
                ' string and any other stored value all lead to the zero case.
                setPointsZtoHeight(pToElevAction = "PointToZ")

                doc.Editor.UpdateScreen()

            Catch ex As Exception
                MessageAdd2("Unbekannter Fehler aufgetreten:", ex)
            Finally
                If trans IsNot Nothing Then
                    trans.Dispose()
                    trans = Nothing
                End If

                If dl IsNot Nothing Then
                    dl.Dispose()
                    dl = Nothing
                End If

            End Try

            If MessagesLastID() > imsg Then
                MessagesShow(imsg, MsgTypes.Standard Or MsgTypes.Assistant Or MsgTypes.Exception)
            End If

        End Function

        Public Function saveAsDefaults() As Boolean

            Dim FunctionReturnValue As Boolean
            Dim bFailed As Boolean = False

            Try
                My.Settings.HMapAG_PunktZtoH_Action = pToElevAction
                My.Settings.Save()

            Catch e As Exception
                MessageAdd2("Fehler beim Speichern der Vorgabewerte", e)
            Finally

            End Try

            Return FunctionReturnValue

        End Function

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean


            If updateCommandNameOnly = False Then pPG.SelectedObject = Me

            setCommandName()

        End Function

        ''' <summary>
        ''' Same index-based mapping as in AGPunktCheck. Display text that matches no entry becomes
        ''' "PointToZ", while startCommand treats any value other than "PointToZ" as setting Z to 0.
        ''' </summary>
        Public Class ActionTypeConverter
            Inherits StringConverter

            Private pValuesToUse As String() = {"PointToZ", "PointTo0"}
            Private pValuesToShow As String() = {"Punkt-Z auf Höhe", "Punkt-Z auf 0"}

            Private pColl As Collection
            Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
                Return True

            End Function

            Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overloads Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
                Return New StandardValuesCollection(pValuesToUse)
            End Function

            Public Overloads Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

                Dim sType As String = "PointToZ"
                Dim bFound As Boolean = False
                For i = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToShow(i) = CType(value, String) Then
                        sType = pValuesToUse(i).ToString
                        bFound = True
                        Exit For
                    End If
                Next
                Return sType

            End Function

            Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

                Dim sText As String = ""
                Dim bFound As Boolean = False
                For i = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToUse(i) = value Then
                        sText = pValuesToShow(i)
                        bFound = True
                        Exit For
                    End If

                Next

                Return sText
            End Function


        End Class

    End Class


    ''' <summary>
    ''' Grid entry for the transparent command 'PN, whose leading apostrophe marks it as transparent
    ''' in AutoCAD. The grid shows only an info text, and startCommand does no work.
    ''' </summary>
    Public Class AGPunktUseForCoordinateInput
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "'PN"

        Private pUse2D As Boolean

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
            pUse2D = My.Settings.HMapAG_PNrToCoord_as2D
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            pUse2D = My.Settings.HMapAG_PNrToCoord_as2D
        End Sub


        <DisplayName("Info")> _
        <Description("Keine Eigenschaften, Anwendung über Befehlszeile 'PN oder 'PN3")> _
        <Category("Info")> _
        Public ReadOnly Property Info As String
            Get
                Return "Anwendung über Befehlszeile 'PN oder 'PN3"
            End Get
        End Property

        Public Function startCommand() As Boolean

            Dim doc As Document = Nothing

            Try
            Catch ex As Exception
                MessageAdd2("Unbekannter Fehler aufgetreten:", ex)
            Finally
            End Try

        End Function

        ''' <summary>
        ''' Writes back the pUse2D value that the constructor read from My.Settings.
        ''' </summary>
        Public Function saveAsDefaults() As Boolean

            Dim FunctionReturnValue As Boolean
            Dim bFailed As Boolean = False

            Try
                My.Settings.HMapAG_PNrToCoord_as2D = pUse2D
                My.Settings.Save()

            Catch e As Exception
                MessageAdd2("Fehler beim Speichern der Vorgabewerte", e)
            Finally

            End Try

            Return FunctionReturnValue

        End Function

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean


            If updateCommandNameOnly = False Then pPG.SelectedObject = Me

            setCommandName()

        End Function

    End Class

    Partial Public Class AGPunktListe
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' Settings for exporting points to an Excel file: the file name, whether to overwrite and
        ''' open the file, the rounding digits for coordinates and elevations, and the column order.
        ''' </summary>
        Private Const thisCommandName As String = "AG_POINTSLIST"

        Private pFileName As String
        Private pFileOverwrite As Boolean
        Private pFileOpenAfterExport As Boolean

        ''' <summary>
        ''' Digit counts for rounding coordinates and elevations, read from the PunktListe settings.
        ''' </summary>
        Private pCoordRound As Integer
        Private pElevRound As Integer

        Private pColumnOrder As String


        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)

            pFileName = My.Settings.HMapAG_PunktListe_FileName
            pFileOverwrite = My.Settings.HMapAG_PunktListe_FileOverwrite
            pFileOpenAfterExport = My.Settings.HMapAG_PunktListe_FileOpen

            pCoordRound = My.Settings.HMapAG_PunktListe_CoordRoundDigits
            pElevRound = My.Settings.HMapAG_PunktListe_ElevRoundDigits

            ' The column order is read from the BlockList setting key, not from a PunktListe key,
            ' so it shares that stored value.
            pColumnOrder = My.Settings.HMapAG_BlockList_ColumnOrder

        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)

            pFileName = My.Settings.HMapAG_PunktListe_FileName
            pFileOverwrite = My.Settings.HMapAG_PunktListe_FileOverwrite
            pFileOpenAfterExport = My.Settings.HMapAG_PunktListe_FileOpen

            pCoordRound = My.Settings.HMapAG_PunktListe_CoordRoundDigits
            pElevRound = My.Settings.HMapAG_PunktListe_ElevRoundDigits

            pColumnOrder = My.Settings.HMapAG_BlockList_ColumnOrder

        End Sub

        ''' <summary>
        ''' In the grid the name is chosen through FileSelectTypeEditor_XLSX_CREATE, and any other
        ''' text can also be typed in directly.
        ''' </summary>
        <DisplayName("Dateiname")> _
        <Description("Excel-Dateiname für Export")> _
        <Category("Punktliste")> _
        <Editor(GetType(FileSelectTypeEditor_XLSX_CREATE), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property FileName() As String
            Get
                Return pFileName
            End Get
            Set(ByVal value As String)
                pFileName = value
            End Set
        End Property

        <DisplayName("Datei überschreiben")> _
        <Description("Datei ohne Rückfrage überschreiben, wenn diese schon existiert")> _
        <Category("Punktliste")> _
        Public Property FileOverwrite() As Boolean
            Get
                Return pFileOverwrite
            End Get
            Set(ByVal value As Boolean)
                pFileOverwrite = value
            End Set
        End Property

        <DisplayName("Datei öffnen")> _
        <Description("Datei nach export automatisch öffnen")> _
        <Category("Punktliste")> _
        Public Property FileOpenAfterExport() As Boolean
            Get
                Return pFileOpenAfterExport
            End Get
            Set(ByVal value As Boolean)
                pFileOpenAfterExport = value
            End Set
        End Property

    End Class


End Class
