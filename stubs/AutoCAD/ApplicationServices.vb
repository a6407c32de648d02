' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.ApplicationServices and .Core): only what the plug-in calls, working in memory.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Internal

Namespace Autodesk.AutoCAD.ApplicationServices.Core

    ''' <summary>The running host: its documents, system variables and application events.</summary>
    Public Class Application

        Protected Sub New()
        End Sub

        Private Shared ReadOnly s_docs As New DocumentCollection
        ' Session-wide system variables (those kept in a drawing are read through the document, see GetSystemVariable).
        Private Shared ReadOnly s_vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"OSMODE", 4133}, {"VIEWTWIST", 0.0}, {"CVPORT", 2}, {"SNAPUNIT", New Geometry.Point2d(10, 10)},
            {"TILEMODE", 1}, {"CTAB", "Model"}, {"FILEDIA", 0}, {"ATTREQ", 1}, {"ATTDIA", 0},
            {"AUNITS", 0}, {"ANGDIR", 0}, {"LIGHTINGUNITS", 2},
            {"VIEWCTR", New Geometry.Point3d(0, 0, 0)}, {"VIEWSIZE", 1000.0}, {"SCREENSIZE", New Geometry.Point2d(1600, 900)}}

        Public Shared Event BeginQuit As EventHandler
        Public Shared Event SystemVariableChanged As SystemVariableChangedEventHandler

        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return s_docs
            End Get
        End Property

        ''' <summary>The host's version (AutoCAD 2021 = R24.0).</summary>
        Public Shared ReadOnly Property Version As Version
            Get
                Return New Version(24, 0, 0, 0)
            End Get
        End Property

        ''' <summary>The host's main window (the stand-in has none: focusing it does nothing).</summary>
        Public Shared ReadOnly Property MainWindow As Windows.Window
            Get
                Return New Windows.Window()
            End Get
        End Property

        ''' <summary>The COM application object (Autodesk.AutoCAD.Interop.AcadApplication).</summary>
        Public Shared ReadOnly Property AcadApplication As Object
            Get
                Return Interop.AcadApplication.Instance
            End Get
        End Property

        Public Shared Function GetSystemVariable(ByVal name As String) As Object
            Dim doc As Document = s_docs.MdiActiveDocument
            Select Case name.ToUpperInvariant()
                Case "CLAYER"
                    If doc Is Nothing Then Return "0"
                    Using tr As Transaction = doc.Database.TransactionManager.StartOpenCloseTransaction()
                        Return CType(tr.GetObject(doc.Database.Clayer, OpenMode.ForRead), LayerTableRecord).Name
                    End Using
                Case "CANNOSCALE"
                    If doc Is Nothing Then Exit Select
                    Dim sc As AnnotationScale = doc.Database.Cannoscale
                    Return If(sc Is Nothing, "1:1", sc.Name)
                Case "INSUNITS"
                    If doc Is Nothing Then Exit Select
                    Return CInt(doc.Database.Insunits)
                Case "UCSXDIR"
                    Dim v As Geometry.Vector3d = If(doc Is Nothing, Geometry.Matrix3d.Identity, doc.Editor.CurrentUserCoordinateSystem).CoordinateSystem3d.Xaxis
                    Return New Geometry.Point3d(v.X, v.Y, v.Z)
            End Select
            Dim value As Object = Nothing
            If s_vars.TryGetValue(name, value) Then Return value
            Throw New ArgumentException("eInvalidInput: unknown system variable " & name)
        End Function

        Public Shared Sub SetSystemVariable(ByVal name As String, ByVal value As Object)
            Dim doc As Document = s_docs.MdiActiveDocument
            Select Case name.ToUpperInvariant()
                Case "CLAYER"
                    If doc Is Nothing Then Exit Select
                    Using tr As Transaction = doc.Database.TransactionManager.StartOpenCloseTransaction()
                        Dim lt As LayerTable = CType(tr.GetObject(doc.Database.LayerTableId, OpenMode.ForRead), LayerTable)
                        If Not lt.Has(CStr(value)) Then Throw New ArgumentException("eInvalidInput: no layer " & CStr(value))
                        doc.Database.Clayer = lt(CStr(value))
                        tr.Commit()
                    End Using
                Case "CANNOSCALE"
                    If doc Is Nothing Then Exit Select
                    Dim sc As AnnotationScale = Nothing
                    For Each c As AnnotationScale In doc.Database.ObjectContextManager.GetContextCollection(AnnotationScale.CollectionKey)
                        If String.Equals(c.Name, CStr(value), StringComparison.OrdinalIgnoreCase) Then sc = c
                    Next
                    If sc Is Nothing Then Throw New ArgumentException("eInvalidInput: no annotation scale " & CStr(value))
                    doc.Database.Cannoscale = sc
                Case "INSUNITS"
                    If doc Is Nothing Then Exit Select
                    doc.Database.Insunits = CType(CInt(value), UnitsValue)
                Case Else
                    If Not s_vars.ContainsKey(name) Then Throw New ArgumentException("eInvalidInput: unknown system variable " & name)
                    Dim old As Object = s_vars(name)
                    ' A variable keeps its type: an Integer stays an Integer when set from a Double or a String.
                    If old IsNot Nothing AndAlso value IsNot Nothing AndAlso TypeOf old Is IConvertible Then value = Convert.ChangeType(value, old.GetType(), Globalization.CultureInfo.InvariantCulture)
                    s_vars(name) = value
            End Select
            RaiseEvent SystemVariableChanged(Nothing, New SystemVariableChangedEventArgs(name.ToUpperInvariant()))
        End Sub

        ''' <summary>Raised by the host when it shuts down.</summary>
        Friend Shared Sub OnBeginQuit()
            RaiseEvent BeginQuit(Nothing, EventArgs.Empty)
        End Sub

    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices

    ''' <summary>The host seen from a plug-in: Core.Application plus the dialog helpers.</summary>
    Public NotInheritable Class Application
        Inherits Core.Application

        Private Sub New()
        End Sub

        ''' <summary>Shows the form modally, owned by the host.</summary>
        Public Shared Function ShowModalDialog(ByVal formToShow As System.Windows.Forms.Form) As System.Windows.Forms.DialogResult
            Return formToShow.ShowDialog()
        End Function

        Public Shared Sub ShowModelessDialog(ByVal formToShow As System.Windows.Forms.Form)
            formToShow.Show()
        End Sub

        ''' <summary>The host has no mouse on a drawing: the drop point is asked on the command line and handed to the
        ''' target in screen pixels of the current view, as AutoCAD does when something is dropped onto the drawing.</summary>
        Public Shared Function DoDragDrop(ByVal dragSource As Object, ByVal data As Object, ByVal allowedEffects As System.Windows.Forms.DragDropEffects, ByVal target as Windows.DropTarget) As System.Windows.Forms.DragDropEffects
            Dim doc As Document = DocumentManager.MdiActiveDocument
            If doc Is Nothing OrElse target Is Nothing Then Return System.Windows.Forms.DragDropEffects.None
            Dim obj As System.Windows.Forms.IDataObject = If(TryCast(data, System.Windows.Forms.IDataObject), New System.Windows.Forms.DataObject(data))
            Dim res As PromptPointResult = doc.Editor.GetPoint(New PromptPointOptions(vbLf & "Drop point: "))
            If res.Status <> PromptStatus.OK Then Return System.Windows.Forms.DragDropEffects.None
            ' The view is centred on the drop point, so the pixel in the middle of the drawing area is exactly that point.
            SetSystemVariable("VIEWCTR", res.Value.TransformBy(doc.Editor.CurrentUserCoordinateSystem))
            Dim scr As System.Drawing.Point = doc.Editor.PointToScreen(res.Value.TransformBy(doc.Editor.CurrentUserCoordinateSystem))
            Dim effect As System.Windows.Forms.DragDropEffects = If((allowedEffects And System.Windows.Forms.DragDropEffects.Copy) <> 0, System.Windows.Forms.DragDropEffects.Copy, allowedEffects)
            Dim e As New System.Windows.Forms.DragEventArgs(obj, 0, scr.X, scr.Y, allowedEffects, effect)
            target.OnDrop(e)
            Return e.Effect
        End Function

    End Class

    Public Class SystemVariableChangedEventArgs : Inherits EventArgs
        Private ReadOnly m_name As String

        Public Sub New(ByVal name As String)
            m_name = name
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_name
            End Get
        End Property
    End Class

    Public Delegate Sub SystemVariableChangedEventHandler(ByVal sender As Object, ByVal e As SystemVariableChangedEventArgs)

    Public Class DocumentCollectionEventArgs : Inherits EventArgs
        Private ReadOnly m_doc As Document

        Public Sub New(ByVal doc As Document)
            m_doc = doc
        End Sub

        Public ReadOnly Property Document As Document
            Get
                Return m_doc
            End Get
        End Property
    End Class

    Public Delegate Sub DocumentCollectionEventHandler(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)

    ''' <summary>The open drawings; one of them is the active one.</summary>
    Public NotInheritable Class DocumentCollection
        Implements IEnumerable

        Private ReadOnly m_docs As New List(Of Document)
        Private m_active As Document
        Private m_counter As Integer

        Public Event DocumentActivated As DocumentCollectionEventHandler
        Public Event DocumentToBeDestroyed As DocumentCollectionEventHandler

        Friend Sub New()
        End Sub

        Public Property MdiActiveDocument As Document
            Get
                Return m_active
            End Get
            Set(ByVal value As Document)
                If value Is m_active Then Return
                If value IsNot Nothing AndAlso Not m_docs.Contains(value) Then Throw New ArgumentException("eInvalidInput: document is not open")
                m_active = value
                ' As in AutoCAD, the working database follows the active document.
                HostApplicationServices.WorkingDatabase = If(value Is Nothing, Nothing, value.Database)
                If value IsNot Nothing Then RaiseEvent DocumentActivated(Me, New DocumentCollectionEventArgs(value))
            End Set
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_docs.ToArray().GetEnumerator()
        End Function

        ''' <summary>New drawing from a template drawing (or empty when the name is empty); it becomes the active one.</summary>
        Public Function Add(ByVal templateFileName As String) As Document
            Dim db As Database
            If String.IsNullOrEmpty(templateFileName) Then
                db = New Database(True, True)
            Else
                db = New Database(False, True)
                db.ReadDwgFile(templateFileName, FileOpenMode.OpenForReadAndAllShare, True, "")
            End If
            m_counter += 1
            Return AddDocument(db, "Drawing" & m_counter & ".dwg")
        End Function

        ''' <summary>Opens a drawing file as a new active document.</summary>
        Friend Function Open(ByVal fileName As String) As Document
            Dim db As New Database(False, True)
            db.ReadDwgFile(fileName, FileOpenMode.OpenForReadAndAllShare, True, "")
            Return AddDocument(db, IO.Path.GetFullPath(fileName))
        End Function

        Private Function AddDocument(ByVal db As Database, ByVal name As String) As Document
            Dim doc As New Document(db, name)
            m_docs.Add(doc)
            MdiActiveDocument = doc
            Return doc
        End Function

        ''' <summary>Closes a document: BeginDocumentClose, CloseWillStart, DocumentToBeDestroyed.</summary>
        Friend Sub Close(ByVal doc As Document)
            doc.RaiseBeginClose()
            RaiseEvent DocumentToBeDestroyed(Me, New DocumentCollectionEventArgs(doc))
            m_docs.Remove(doc)
            doc.MarkDisposed()
            If m_active Is doc Then MdiActiveDocument = If(m_docs.Count > 0, m_docs(m_docs.Count - 1), Nothing)
        End Sub

    End Class

    Public Class DocumentBeginCloseEventArgs : Inherits EventArgs
    End Class

    Public Delegate Sub DocumentBeginCloseEventHandler(ByVal sender As Object, ByVal e As DocumentBeginCloseEventArgs)

    Public Class CommandEventArgs : Inherits EventArgs
        Private ReadOnly m_name As String

        Public Sub New(ByVal globalCommandName As String)
            m_name = globalCommandName
        End Sub

        Public ReadOnly Property GlobalCommandName As String
            Get
                Return m_name
            End Get
        End Property
    End Class

    Public Delegate Sub CommandEventHandler(ByVal sender As Object, ByVal e As CommandEventArgs)

    ''' <summary>One drawing with its database and editor.</summary>
    Public NotInheritable Class Document
        Private ReadOnly m_db As Database
        Private ReadOnly m_name As String
        Private m_editor As Editor
        Private ReadOnly m_userData As New Hashtable
        Private m_disposed As Boolean
        Friend CommandName As String = ""

        Public Event BeginDocumentClose As DocumentBeginCloseEventHandler
        Public Event CloseWillStart As EventHandler
        Public Event CommandEnded As CommandEventHandler
        Public Event ImpliedSelectionChanged As EventHandler

        Friend Sub New(ByVal db As Database, ByVal name As String)
            m_db = db : m_name = name
        End Sub

        Public ReadOnly Property Database As Database
            Get
                Return m_db
            End Get
        End Property

        Public ReadOnly Property Editor As Editor
            Get
                If m_editor Is Nothing Then m_editor = New Editor(Me)
                Return m_editor
            End Get
        End Property

        ''' <summary>Full path of the drawing file, or "DrawingN.dwg" for a new drawing.</summary>
        Public ReadOnly Property Name As String
            Get
                Return m_name
            End Get
        End Property

        ''' <summary>The document's transaction manager (the same transaction stack as the database's).</summary>
        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                If m_tm Is Nothing Then m_tm = New TransactionManager(m_db)
                Return m_tm
            End Get
        End Property
        Private m_tm As TransactionManager

        ''' <summary>The COM document (Autodesk.AutoCAD.Interop.AcadDocument) of this document.</summary>
        Public Function GetAcadDocument() As Object
            Return Interop.AcadDocument.ForDocument(Me)
        End Function

        Public ReadOnly Property GraphicsManager As GraphicsSystem.Manager
            Get
                If m_gm Is Nothing Then m_gm = New GraphicsSystem.Manager()
                Return m_gm
            End Get
        End Property
        Private m_gm As GraphicsSystem.Manager

        Public ReadOnly Property UserData As Hashtable
            Get
                Return m_userData
            End Get
        End Property

        ''' <summary>Global name of the running command ("" when none runs).</summary>
        Public ReadOnly Property CommandInProgress As String
            Get
                Return CommandName
            End Get
        End Property

        Public ReadOnly Property IsActive As Boolean
            Get
                Return Core.Application.DocumentManager.MdiActiveDocument Is Me
            End Get
        End Property

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return m_disposed
            End Get
        End Property

        Public Function LockDocument() As DocumentLock
            Return New DocumentLock()
        End Function

        ''' <summary>Queues the text on the command line: it is read after the running command (or prompt) asks for input.
        ''' A carriage return or line feed ends a line, as Enter does.</summary>
        Public Sub SendStringToExecute(ByVal command As String, ByVal activate As Boolean, ByVal wrapUpInactiveDoc As Boolean, ByVal echoCommand As Boolean)
            CommandLine.FeedFront(command)
        End Sub

        Friend Sub OnCommandWillStart(ByVal name As String)
            CommandName = name
        End Sub

        Friend Sub OnCommandEnded(ByVal name As String)
            CommandName = ""
            RaiseEvent CommandEnded(Me, New CommandEventArgs(name))
        End Sub

        Friend Sub OnImpliedSelectionChanged()
            RaiseEvent ImpliedSelectionChanged(Me, EventArgs.Empty)
        End Sub

        Friend Sub RaiseBeginClose()
            RaiseEvent BeginDocumentClose(Me, New DocumentBeginCloseEventArgs)
            RaiseEvent CloseWillStart(Me, EventArgs.Empty)
        End Sub

        Friend Sub MarkDisposed()
            m_disposed = True
        End Sub

    End Class

    ''' <summary>Transaction manager of a document: the database's transactions, plus the display flush.</summary>
    Public NotInheritable Class TransactionManager
        Inherits DatabaseServices.TransactionManager

        Friend Sub New(ByVal db As Database)
            MyBase.New(db)
        End Sub

        ''' <summary>The display is not drawn: nothing to flush.</summary>
        Public Sub QueueForGraphicsFlush()
        End Sub
    End Class

    ''' <summary>Held while a plug-in changes a document from outside a command (the stand-in has nothing to lock).</summary>
    Public NotInheritable Class DocumentLock
        Implements IDisposable

        Friend Sub New()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
