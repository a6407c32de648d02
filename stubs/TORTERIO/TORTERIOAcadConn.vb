' Replaces the maker's library TORTERIO.TORTERIOAcadConn (not available): only what the plug-in calls.
' This file: the link to the host (TORTERIOAcConn), version-specific access (AcadVersionSpecific), LISP, event holders, jig.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

Namespace TORTERIO.TORTERIOAcadConn

    ''' <summary>Link to the running host: current document/editor, COM objects, command line, version.</summary>
    Public Module TORTERIOAcConn

        ''' <summary>Connects to the running host; True when a document manager is there.</summary>
        Public Function AcConnect() As Boolean
            Try
                Return acApp.DocumentManager IsNot Nothing
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub AcDisConnect()
        End Sub

        Public ReadOnly Property AcadDocument_Current As Document
            Get
                If acApp.DocumentManager Is Nothing Then Return Nothing
                Return acApp.DocumentManager.MdiActiveDocument
            End Get
        End Property

        Public ReadOnly Property AcadDocEditor_Current As Editor
            Get
                Dim doc As Document = AcadDocument_Current
                If doc Is Nothing Then Return Nothing
                Return doc.Editor
            End Get
        End Property

        Public ReadOnly Property AcadAppCOM As IAcadApplication
            Get
                Return CType(acApp.AcadApplication, IAcadApplication)
            End Get
        End Property

        Public ReadOnly Property AcadDocCOM As IAcadDocument
            Get
                Return AcadVersionSpecific.getAcadDocCOM(AcadDocument_Current)
            End Get
        End Property

        ''' <summary>Main version of the host as text ("18" for R18…).</summary>
        Public ReadOnly Property AcadApp_VersionMain As String
            Get
                Return acApp.Version.Major.ToString
            End Get
        End Property

        Public ReadOnly Property AcadApp_VersionMinor As String
            Get
                Return acApp.Version.Minor.ToString
            End Get
        End Property

        Public ReadOnly Property AcadApp_VersionDouble As Double
            Get
                Return Double.Parse(acApp.Version.Major & "." & acApp.Version.Minor, Globalization.CultureInfo.InvariantCulture)
            End Get
        End Property

        Public ReadOnly Property AcadApp_ProductName As String
            Get
                Return HostApplicationServices.Current.Product
            End Get
        End Property

        ''' <summary>Prints text on the command line (to the console without a document); bSpace ends the line after it,
        ''' bTrim trims the text first. The last flag is accepted as the callers pass it.</summary>
        Public Sub AcSendMessage(ByVal text As String, Optional ByVal bSpace As Boolean = True, Optional ByVal bTrim As Boolean = False, Optional ByVal flag3 As Boolean = False)
            Dim ed As Editor = AcadDocEditor_Current
            Dim s As String = If(bTrim, If(text, "").Trim, If(text, "")) & If(bSpace, vbLf, "")
            If ed IsNot Nothing Then
                ed.WriteMessage(s)
            Else
                Console.Write(s)
            End If
        End Sub

        ''' <summary>Hands a command string to the command line of the current document (runs when the host is idle).</summary>
        Public Sub AcSendCommand(ByVal cmd As String)
            Dim doc As Document = AcadDocument_Current
            If doc IsNot Nothing Then
                doc.SendStringToExecute(cmd, True, False, False)
            Else
                Console.WriteLine(cmd)
            End If
        End Sub

        ''' <summary>Shows a fresh command prompt.</summary>
        Public Sub AcSendCommandPrompt()
            Dim ed As Editor = AcadDocEditor_Current
            If ed IsNot Nothing Then ed.PostCommandPrompt()
        End Sub

        ''' <summary>Synchronous command input, one token per call (Editor.Command).</summary>
        Public Sub AcSendCommandSync_Text(ByVal token As String)
            AcadDocEditor_Current.Command(token)
        End Sub

        Public Sub AcSendCommandSync_ObjectID(ByVal id As ObjectId)
            AcadDocEditor_Current.Command(id)
        End Sub

        Public Sub AcSendCommandSync_Point3D(ByVal pt As Point3d)
            AcadDocEditor_Current.Command(pt)
        End Sub

        ''' <summary>Lets the user answer the running command's next input.</summary>
        Public Sub AcSendCommandSync_TextPAUSE()
            AcadDocEditor_Current.Command(Editor.PauseToken)
        End Sub

        ''' <summary>Gives the keyboard focus back to the drawing window.</summary>
        Public Sub AcSetFocus()
            Try
                acApp.MainWindow.Focus()
            Catch ex As Exception
            End Try
        End Sub

        Public Sub PaletteSetUnDock(ByVal ps As Autodesk.AutoCAD.Windows.PaletteSet)
            If ps Is Nothing OrElse ps.IsDisposed Then Return
            ps.Dock = Autodesk.AutoCAD.Windows.DockSides.None
            ps.Visible = True
        End Sub

        ''' <summary>World point under a screen position of the current view (drag and drop).</summary>
        Public Function getWorldCoordsFromScreenCoords(ByVal x As Integer, ByVal y As Integer) As Point3d
            Dim ed As Editor = AcadDocEditor_Current
            Return ed.PointToWorld(New System.Drawing.Point(x, y), CInt(acApp.GetSystemVariable("CVPORT")))
        End Function

    End Module

    ''' <summary>Access that differs between host versions.</summary>
    Public Module AcadVersionSpecific

        ''' <summary>COM document of a .NET document (Nothing for Nothing).</summary>
        Public Function getAcadDocCOM(ByVal doc As Document, Optional ByVal showErrors As Boolean = False) As IAcadDocument
            If doc Is Nothing Then Return Nothing
            Try
                Return CType(doc.GetAcadDocument(), IAcadDocument)
            Catch ex As Exception
                If showErrors Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("COM-Dokument nicht verfügbar", "TORTERIO.TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM", ex)
                Return Nothing
            End Try
        End Function

#Region "Civil 3D (through the Civil 3D stand-in: styles, alignments, section lines and views)"

        ''' <summary>True after a style import or an alignment added styles to the drawing (the caller resets it).</summary>
        Public Property CivilStylesAdded As Boolean = False

        ''' <summary>Style kind of the Civil document for HMapDGM.CivilStyleTypeEnum (0 alignment, 1 profile, 2 profile view, 3 section line, 4 section view).</summary>
        Private Function civilStyleKind(ByVal styleType As Object) As String
            Select Case CInt(styleType)
                Case 0 : Return "Alignment"
                Case 1 : Return "Profile"
                Case 2 : Return "ProfileView"
                Case 3 : Return "SampleLine"
                Case 4 : Return "SectionView"
            End Select
            Throw New ArgumentException("Unbekannter Civil-Stiltyp " & CStr(styleType))
        End Function

        Private Function civilDoc(ByVal db As Database) As Autodesk.Civil.ApplicationServices.CivilDocument
            Return Autodesk.Civil.ApplicationServices.CivilDocument.GetCivilDocument(db)
        End Function

        Private Function toCollection(ByVal names As IEnumerable(Of String)) As Collection
            Dim c As New Collection()
            For Each n As String In names
                c.Add(n, n)
            Next
            Return c
        End Function

        ''' <summary>Style names of a Civil style type in the drawing of the COM document.</summary>
        Public Function getCivilStyleNames(ByVal docCOM As IAcadDocument, ByVal styleType As Object) As Collection
            For Each d As Document In acApp.DocumentManager
                If d.GetAcadDocument() Is docCOM Then Return toCollection(civilDoc(d.Database).StyleNames(civilStyleKind(styleType)))
            Next
            Return New Collection()
        End Function

        ''' <summary>Imports a style of a Civil style type from a template drawing the user names (its styles of that type
        ''' are offered) into the current drawing.</summary>
        Public Function importCivilStyle(ByVal styleType As Object) As Boolean
            Dim doc As Document = AcadDocument_Current
            If doc Is Nothing Then Return False
            Dim file As PromptFileNameResult = doc.Editor.GetFileNameForOpen(New PromptOpenFileOptions(vbCr & "Vorlagen-Zeichnung (DWG) wählen: "))
            If file.Status <> PromptStatus.OK Then Return False
            Dim offered As List(Of String)
            Using tdb As New Database(False, True)
                tdb.ReadDwgFile(file.StringResult, IO.FileShare.Read, True, "")
                offered = civilDoc(tdb).StyleNames(civilStyleKind(styleType))
            End Using
            Dim res As PromptResult = doc.Editor.GetString(New PromptStringOptions(vbCr & "Stil wählen [" & String.Join("/", offered) & "]: ") With {.AllowSpaces = True})
            If res.Status <> PromptStatus.OK OrElse res.StringResult.Trim = "" Then Return False
            Dim name As String = offered.Find(Function(n) String.Equals(n, res.StringResult.Trim, StringComparison.OrdinalIgnoreCase))
            If name Is Nothing Then
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Stil '" & res.StringResult.Trim & "' ist in der Vorlage nicht vorhanden")
                Return False
            End If
            If civilDoc(doc.Database).StyleNames(civilStyleKind(styleType)).Contains(name) Then
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Stil '" & name & "' ist bereits vorhanden")
                Return False
            End If
            civilDoc(doc.Database).AddStyle(civilStyleKind(styleType), name)
            CivilStylesAdded = True
            Return True
        End Function

        ''' <summary>New alignment along a polyline the user picks; missing styles are added. The alignment's id, or Nothing.</summary>
        Public Function createAlignmentByPolyline(ByVal doc As Document, ByVal styleName As String, ByVal labelStyleName As String) As Object
            If doc Is Nothing Then Return Nothing
            Dim opts As New PromptEntityOptions(vbCr & "Polylinie für Achse wählen: ")
            opts.SetRejectMessage(vbCr & "Nur Polylinien")
            opts.AddAllowedClass(GetType(Polyline), False)
            Dim res As PromptEntityResult = doc.Editor.GetEntity(opts)
            If res.Status <> PromptStatus.OK Then Return Nothing
            Dim cdoc = civilDoc(doc.Database)
            If String.IsNullOrWhiteSpace(styleName) Then styleName = "Standard"
            If String.IsNullOrWhiteSpace(labelStyleName) Then labelStyleName = "Standard"
            If Not cdoc.StyleNames("Alignment").Contains(styleName) Then cdoc.AddStyle("Alignment", styleName) : CivilStylesAdded = True
            Dim n As Integer = 1
            Using tr As Transaction = doc.Database.TransactionManager.StartOpenCloseTransaction()
                For Each id As ObjectId In TORTERIOAcTools.getModelSpace(tr, doc.Database)
                    If Not id.IsErased AndAlso TypeOf tr.GetObject(id, OpenMode.ForRead) Is Autodesk.Civil.DatabaseServices.Alignment Then n += 1
                Next
                tr.Commit()
            End Using
            Return Autodesk.Civil.DatabaseServices.Alignment.Create(doc.Database, "Achse - (" & n & ")", res.ObjectId, styleName, labelStyleName)
        End Function

        ''' <summary>The alignment/profile a label belongs to; labels are part of their object here, so the object itself.</summary>
        Public Function getHandle_HMapAlignment(ByVal id As ObjectId) As ObjectId
            Return id
        End Function

        Public Function getHandle_HMapProfile(ByVal id As ObjectId) As ObjectId
            Return id
        End Function

        Private Function readCivil(Of T As DBObject)(ByVal id As ObjectId) As T
            Using tr As Transaction = id.Database.TransactionManager.StartOpenCloseTransaction()
                Dim res As T = CType(tr.GetObject(id, OpenMode.ForRead), T)
                tr.Commit()
                Return res
            End Using
        End Function

        ''' <summary>Name, style and label style (with the drawing's style names) of a Civil section line.</summary>
        Public Function getHMapObjCacheData_HMapSectionLine(ByVal id As ObjectId, ByRef name As Object, ByRef styleName As Object, ByRef styleNameList As Object,
                                                            ByRef labelStyleName As Object, ByRef labelStyleNameList As Object) As Boolean
            Try
                Dim s As Autodesk.Civil.DatabaseServices.Section = readCivil(Of Autodesk.Civil.DatabaseServices.Section)(id)
                name = s.Name : styleName = s.StyleName : labelStyleName = s.LabelStyleName
                styleNameList = toCollection(civilDoc(id.Database).StyleNames("SampleLine"))
                labelStyleNameList = toCollection(civilDoc(id.Database).StyleNames("SampleLineLabel"))
                Return True
            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Querprofillinie nicht lesbar", "TORTERIO.TORTERIOAcadConn.AcadVersionSpecific.getHMapObjCacheData_HMapSectionLine", ex)
                Return False
            End Try
        End Function

        Private Function styleKnown(ByVal db As Database, ByVal kind As String, ByVal name As Object) As Boolean
            If civilDoc(db).StyleNames(kind).Contains(CStr(name)) Then Return True
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Stil '" & CStr(name) & "' ist in der Zeichnung nicht vorhanden")
            Return False
        End Function

        Public Function saveHMapObjCacheData_HMapSectionLine(ByVal tr As Transaction, ByVal doc As Document, ByVal id As ObjectId, ByVal name As Object,
                                                             ByVal styleName As Object, ByVal labelStyleName As Object) As Boolean
            If Not styleKnown(doc.Database, "SampleLine", styleName) OrElse Not styleKnown(doc.Database, "SampleLineLabel", labelStyleName) Then Return False
            Dim s As Autodesk.Civil.DatabaseServices.Section = CType(tr.GetObject(id, OpenMode.ForWrite), Autodesk.Civil.DatabaseServices.Section)
            s.Name = CStr(name) : s.StyleName = CStr(styleName) : s.LabelStyleName = CStr(labelStyleName)
            Return True
        End Function

        ''' <summary>Name, exaggeration, axis intervals and style (with the drawing's style names) of a Civil section view.</summary>
        Public Function getHMapObjCacheData_HMapSectionView(ByVal id As ObjectId, ByRef name As Object, ByRef vertScale As Object, ByRef leftMain As Object, ByRef leftSub As Object,
                                                            ByRef bottomMain As Object, ByRef bottomSub As Object, ByRef styleName As Object, ByRef styleNameList As Object) As Boolean
            Try
                Dim v As Autodesk.Civil.DatabaseServices.SectionView = readCivil(Of Autodesk.Civil.DatabaseServices.SectionView)(id)
                name = v.Name : vertScale = v.VerticalExaggeration
                leftMain = v.LeftAxisMajorInterval : leftSub = v.LeftAxisMinorInterval
                bottomMain = v.BottomAxisMajorInterval : bottomSub = v.BottomAxisMinorInterval
                styleName = v.StyleName
                styleNameList = toCollection(civilDoc(id.Database).StyleNames("SectionView"))
                Return True
            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Querprofilplan nicht lesbar", "TORTERIO.TORTERIOAcadConn.AcadVersionSpecific.getHMapObjCacheData_HMapSectionView", ex)
                Return False
            End Try
        End Function

        Public Function saveHMapObjCacheData_HMapSectionView(ByVal tr As Transaction, ByVal doc As Document, ByVal id As ObjectId, ByVal name As Object, ByVal vertScale As Object,
                                                             ByVal leftMain As Object, ByVal leftSub As Object, ByVal bottomMain As Object, ByVal bottomSub As Object, ByVal styleName As Object) As Boolean
            If Not styleKnown(doc.Database, "SectionView", styleName) Then Return False
            Dim v As Autodesk.Civil.DatabaseServices.SectionView = CType(tr.GetObject(id, OpenMode.ForWrite), Autodesk.Civil.DatabaseServices.SectionView)
            v.Name = CStr(name) : v.VerticalExaggeration = CDbl(vertScale)
            v.LeftAxisMajorInterval = CDbl(leftMain) : v.LeftAxisMinorInterval = CDbl(leftSub)
            v.BottomAxisMajorInterval = CDbl(bottomMain) : v.BottomAxisMinorInterval = CDbl(bottomSub)
            v.StyleName = CStr(styleName)
            Return True
        End Function

#End Region

    End Module

    ''' <summary>LISP evaluation in the host.</summary>
    Public NotInheritable Class TORTERIOAcadLisp
        Private Sub New()
        End Sub

        ''' <summary>Evaluates a LISP expression in the active document of the given COM application.</summary>
        Public Shared Sub LispEval(ByVal acadApp As IAcadApplication, ByVal expr As String)
            acadApp.ActiveDocument.SendCommand(expr & vbCr)
        End Sub
    End Class

    ''' <summary>Editor event handler of the library. The plug-in never starts one, so RunningInstance stays Nothing.</summary>
    Public NotInheritable Class TORTERIOAcDocED
        Public Shared Property RunningInstance As TORTERIOAcDocED
        Public Property EnableEvents As Boolean = True
    End Class

    ''' <summary>Database event handler of the library (collects changed objects). The plug-in never starts one.</summary>
    Public NotInheritable Class TORTERIOAcDocDB
        Public Shared Property RunningInstance As TORTERIOAcDocDB
        Public Property EnableEvents As Boolean = True

        ''' <summary>Forgets the collected objects (none: it never runs).</summary>
        Public Sub cleanObjColl()
        End Sub
    End Class

    Public NotInheritable Class TORTERIOAcJig
        Private Sub New()
        End Sub

        ''' <summary>Rubber-band rectangle from a first corner to the cursor. ReturnStatus 2 = cancelled; Pnt2 = second corner.</summary>
        Public Class RectangleJig
            Inherits EntityJig

            Private ReadOnly pPnt1 As Point3d
            Private ReadOnly pMsg As String
            Public Property Pnt2 As Point3d
            Public Property ReturnStatus As Integer = 0

            Public Sub New(ByVal doc As Document, ByVal pnt1 As Point3d, ByVal msg As String)
                MyBase.New(New Polyline(4))
                pPnt1 = pnt1
                Pnt2 = pnt1
                pMsg = msg
                Dim pl As Polyline = CType(Entity, Polyline)
                For i As Integer = 0 To 3
                    pl.AddVertexAt(i, New Point2d(pnt1.X, pnt1.Y), 0, 0, 0)
                Next
                pl.Closed = True
            End Sub

            Protected Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus
                Dim opts As New JigPromptPointOptions(pMsg)
                opts.UseBasePoint = True
                opts.BasePoint = pPnt1
                Dim res As PromptPointResult = prompts.AcquirePoint(opts)
                If res.Status <> PromptStatus.OK Then
                    ReturnStatus = 2
                    Return SamplerStatus.Cancel
                End If
                ReturnStatus = 1
                If TORTERIOAcTools.samePoint(res.Value, Pnt2) Then Return SamplerStatus.NoChange
                Pnt2 = res.Value
                Return SamplerStatus.OK
            End Function

            Protected Overrides Function Update() As Boolean
                Dim pl As Polyline = CType(Entity, Polyline)
                pl.SetPointAt(1, New Point2d(Pnt2.X, pPnt1.Y))
                pl.SetPointAt(2, New Point2d(Pnt2.X, Pnt2.Y))
                pl.SetPointAt(3, New Point2d(pPnt1.X, Pnt2.Y))
                Return True
            End Function
        End Class
    End Class

End Namespace
