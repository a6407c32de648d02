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

        Private pConnected As Boolean = False

        ''' <summary>Connects to the running host; True when a document manager is there.</summary>
        Public Function AcConnect() As Boolean
            Try
                pConnected = acApp.DocumentManager IsNot Nothing
            Catch ex As Exception
                pConnected = False
            End Try
            Return pConnected
        End Function

        Public Sub AcDisConnect()
            pConnected = False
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

        ''' <summary>Writes a text to the command line of the current document (to the console without one).
        ''' endLine: ends the line after the text. The other flags are accepted as the callers pass them.</summary>
        Public Sub AcSendMessage(ByVal text As String, Optional ByVal endLine As Boolean = True, Optional ByVal flag2 As Boolean = False, Optional ByVal flag3 As Boolean = False)
            Dim ed As Editor = AcadDocEditor_Current
            Dim s As String = If(text, "") & If(endLine, vbLf, "")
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

#Region "Civil 3D (the host stand-in has no Civil 3D: no styles, no Civil objects)"

        Private Const cNoCivil As String = "Civil 3D ist in dieser Umgebung nicht verfügbar"

        ''' <summary>True after a style import added styles (never here).</summary>
        Public Property CivilStylesAdded As Boolean = False

        ''' <summary>Style names of a Civil style type: an empty list, the host has no Civil 3D.</summary>
        Public Function getCivilStyleNames(ByVal docCOM As IAcadDocument, ByVal styleType As Object) As Collection
            Return New Collection()
        End Function

        Public Function importCivilStyle(ByVal styleType As Object) As Boolean
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd(cNoCivil, "TORTERIO.TORTERIOAcadConn.AcadVersionSpecific.importCivilStyle")
            Return False
        End Function

        Public Function createAlignmentByPolyline(ByVal doc As Document, ByVal styleName As String, ByVal labelStyleName As String) As Object
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd(cNoCivil, "TORTERIO.TORTERIOAcadConn.AcadVersionSpecific.createAlignmentByPolyline")
            Return Nothing
        End Function

        ''' <summary>Handle of the object that carries the HMap data of an alignment/profile: the object itself.</summary>
        Public Function getHandle_HMapAlignment(ByVal id As ObjectId) As Handle
            Return id.Handle
        End Function

        Public Function getHandle_HMapProfile(ByVal id As ObjectId) As Handle
            Return id.Handle
        End Function

        ''' <summary>Data of a Civil section line/view: False, there are no Civil objects in this host.</summary>
        Public Function getHMapObjCacheData_HMapSectionLine(ByVal id As ObjectId, ByRef name As Object, ByRef styleName As Object, ByRef styleNameList As Object,
                                                            ByRef labelStyleName As Object, ByRef labelStyleNameList As Object) As Boolean
            Return False
        End Function

        Public Function saveHMapObjCacheData_HMapSectionLine(ByVal tr As Transaction, ByVal doc As Document, ByVal id As ObjectId, ByVal name As Object,
                                                             ByVal styleName As Object, ByVal labelStyleName As Object) As Boolean
            Return False
        End Function

        Public Function getHMapObjCacheData_HMapSectionView(ByVal id As ObjectId, ByRef name As Object, ByRef vertScale As Object, ByRef leftMain As Object, ByRef leftSub As Object,
                                                            ByRef bottomMain As Object, ByRef bottomSub As Object, ByRef styleName As Object, ByRef styleNameList As Object) As Boolean
            Return False
        End Function

        Public Function saveHMapObjCacheData_HMapSectionView(ByVal tr As Transaction, ByVal doc As Document, ByVal id As ObjectId, ByVal name As Object, ByVal vertScale As Object,
                                                             ByVal leftMain As Object, ByVal leftSub As Object, ByVal bottomMain As Object, ByVal bottomSub As Object, ByVal styleName As Object) As Boolean
            Return False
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
        Private ReadOnly pObjColl As New ObjectIdCollection

        ''' <summary>Forgets the collected objects.</summary>
        Public Sub cleanObjColl()
            pObjColl.Clear()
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
                If res.Value.IsEqualTo(Pnt2) Then Return SamplerStatus.NoChange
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
