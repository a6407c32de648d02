' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Interop): only what the plug-in calls, working in memory.
' No COM exists here: these are plain classes wrapping the managed objects of the stand-in (the document, its
' database and editor). Points go in and out as Double arrays {x, y, z}, as through COM.
Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop.Common

Namespace Autodesk.AutoCAD.Interop

    ''' <summary>The COM application (Application.AcadApplication hands out AcadApplication.Instance).</summary>
    Public Class IAcadApplication
        Private ReadOnly m_prefs As New AcadPreferences

        Friend Sub New()
        End Sub

        Public ReadOnly Property Preferences As AcadPreferences
            Get
                Return m_prefs
            End Get
        End Property

        Public ReadOnly Property ActiveDocument As AcadDocument
            Get
                Return AcadDocument.ForDocument(Application.DocumentManager.MdiActiveDocument)
            End Get
        End Property

        ''' <summary>Zooms the active document's current view to the window of the two corners (WCS).</summary>
        Public Sub ZoomWindow(ByVal lowerLeft As Object, ByVal upperRight As Object)
            Dim doc As Document = Application.DocumentManager.MdiActiveDocument
            If doc Is Nothing Then Throw New InvalidOperationException("No active document.")
            Dim p1 As Point3d = ComPoint.ToPoint(lowerLeft), p2 As Point3d = ComPoint.ToPoint(upperRight)
            Dim view As ViewTableRecord = doc.Editor.GetCurrentView()
            view.CenterPoint = New Point2d((p1.X + p2.X) / 2, (p1.Y + p2.Y) / 2)
            view.Width = Math.Abs(p2.X - p1.X)
            view.Height = Math.Abs(p2.Y - p1.Y)
            doc.Editor.SetCurrentView(view)
        End Sub
    End Class

    Public NotInheritable Class AcadApplication
        Inherits IAcadApplication

        Friend Shared ReadOnly Instance As New AcadApplication

        Private Sub New()
        End Sub
    End Class

    Public NotInheritable Class AcadPreferences
        Public ReadOnly Property Files As New AcadPreferencesFiles
        Public ReadOnly Property Display As New AcadPreferencesDisplay
    End Class

    Public NotInheritable Class AcadPreferencesFiles
        ''' <summary>Support file search path, folders separated by ";".</summary>
        Public Property SupportPath As String = ""
    End Class

    ''' <summary>Colours as OLE_COLOR (red + green * 256 + blue * 65536); defaults as a fresh AutoCAD profile.</summary>
    Public NotInheritable Class AcadPreferencesDisplay
        Public Property GraphicsWinModelBackgrndColor As UInteger = 33UI + 40UI * 256UI + 48UI * 65536UI
        Public Property GraphicsWinLayoutBackgrndColor As UInteger = 16777215UI
    End Class

    ''' <summary>The COM document of a Document (AcadDocument.ForDocument gives the one wrapper per document).</summary>
    Public Class IAcadDocument
        Private ReadOnly m_doc As Document
        Private m_activeUcs As ObjectId

        Friend Sub New(ByVal doc As Document)
            m_doc = doc
        End Sub

        Friend ReadOnly Property Document As Document
            Get
                Return m_doc
            End Get
        End Property

        Private ReadOnly Property Db As Database
            Get
                Return m_doc.Database
            End Get
        End Property

        ''' <summary>System variable; points come back as Double arrays, as through COM.</summary>
        Public Function GetVariable(ByVal name As String) As Object
            Dim v As Object = Application.GetSystemVariable(name)
            If TypeOf v Is Point3d Then Return ComPoint.ToArray(CType(v, Point3d))
            If TypeOf v Is Point2d Then Dim p As Point2d = CType(v, Point2d) : Return New Double() {p.X, p.Y}
            Return v
        End Function

        Public Sub SetVariable(ByVal name As String, ByVal value As Object)
            If TypeOf value Is Double() Then
                Dim a As Double() = CType(value, Double())
                value = If(a.Length = 2, CObj(New Point2d(a(0), a(1))), ComPoint.ToPoint(a))
            End If
            Application.SetSystemVariable(name, value)
        End Sub

        ''' <summary>Runs the command text on the command line of this document: when no command runs, its commands run at
        ''' once, one after the other, each reading the following lines as its input (CR/LF act as Enter); inside a running
        ''' command the text is queued as its input, except in a session command (it runs at once).</summary>
        Public Sub SendCommand(ByVal command As String)
            ' Inside a command of the document the text waits; a session command (application context) runs it at once.
            If m_doc.CommandInProgress <> "" AndAlso (Internal.CommandLine.CurrentFlags And Runtime.CommandFlags.Session) = 0 Then
                m_doc.SendStringToExecute(command, True, False, True)
                Return
            End If
            Internal.CommandLine.ExecuteText(command)
        End Sub

        ''' <summary>Queues the command text; it runs when the host is idle.</summary>
        Public Sub PostCommand(ByVal command As String)
            m_doc.SendStringToExecute(command, True, False, True)
        End Sub

        ' The stand-in has no undo: undo groups keep the calls' order and nothing else.
        Public Sub StartUndoMark()
        End Sub

        Public Sub EndUndoMark()
        End Sub

        ''' <summary>The object of a handle given as hex text; throws when the handle is unknown.</summary>
        Public Function HandleToObject(ByVal handle As String) As Object
            Dim id As ObjectId = Db.GetObjectId(False, New Handle(Convert.ToInt64(handle, 16)), 0)
            If id.IsNull OrElse id.IsErased Then Throw New ArgumentException("Unknown handle " & handle)
            Return AcadObjectFactory.ForObjectId(id)
        End Function

        Public ReadOnly Property ModelSpace As AcadModelSpace
            Get
                Return CType(AcadObjectFactory.ForObjectId(SymbolUtilityServices.GetBlockModelSpaceId(Db)), AcadModelSpace)
            End Get
        End Property

        ''' <summary>acModelSpace when the Model tab is current, else acPaperSpace.</summary>
        Public ReadOnly Property ActiveSpace As AcActiveSpace
            Get
                Return If(CInt(Application.GetSystemVariable("TILEMODE")) = 1, AcActiveSpace.acModelSpace, AcActiveSpace.acPaperSpace)
            End Get
        End Property

        ''' <summary>True when a layout's model space viewport is active (CVPORT is not the paper space viewport 1).</summary>
        Public ReadOnly Property MSpace As Boolean
            Get
                Return ActiveSpace = AcActiveSpace.acPaperSpace AndAlso CInt(Application.GetSystemVariable("CVPORT")) <> 1
            End Get
        End Property

        Public ReadOnly Property Layers As IAcadLayers
            Get
                Return New IAcadLayers(Db)
            End Get
        End Property

        Public Property ActiveLayer As AcadLayer
            Get
                Return CType(AcadObjectFactory.ForObjectId(Db.Clayer), AcadLayer)
            End Get
            Set(ByVal value As AcadLayer)
                Db.Clayer = value.ObjectId
            End Set
        End Property

        Public ReadOnly Property DimStyles As AcadDimStyles
            Get
                Return New AcadDimStyles(Db)
            End Get
        End Property

        Public ReadOnly Property UserCoordinateSystems As AcadUCSs
            Get
                Return New AcadUCSs(Db)
            End Get
        End Property

        ''' <summary>The saved UCS that is current (the one last set here, else the first saved one equal to the editor's
        ''' current UCS); throws when the current UCS is not a saved one. Setting it sets the editor's current UCS.</summary>
        Public Property ActiveUCS As AcadUCS
            Get
                Dim cur As Matrix3d = m_doc.Editor.CurrentUserCoordinateSystem
                If m_activeUcs.IsValid AndAlso Not m_activeUcs.IsErased Then
                    Dim last As New AcadUCS(m_activeUcs)
                    If last.Matches(cur) Then Return last
                End If
                Dim ucss As AcadUCSs = UserCoordinateSystems
                For i As Integer = 0 To ucss.Count - 1
                    If ucss.Item(i).Matches(cur) Then Return ucss.Item(i)
                Next
                Throw New InvalidOperationException("The current UCS is not a saved UCS.")
            End Get
            Set(ByVal value As AcadUCS)
                m_doc.Editor.CurrentUserCoordinateSystem = value.Matrix
                m_activeUcs = value.ObjectId
            End Set
        End Property

        Public ReadOnly Property Utility As New AcadUtility(Me)
    End Class

    Public NotInheritable Class AcadDocument
        Inherits IAcadDocument

        Private Shared ReadOnly s_docs As New ConditionalWeakTable(Of Document, AcadDocument)

        Private Sub New(ByVal doc As Document)
            MyBase.New(doc)
        End Sub

        ''' <summary>The COM document of a Document (always the same object for the same document).</summary>
        Friend Shared Function ForDocument(ByVal doc As Document) As AcadDocument
            If doc Is Nothing Then Return Nothing
            Return s_docs.GetValue(doc, Function(d) New AcadDocument(d))
        End Function
    End Class

    ''' <summary>Points as COM passes them: Double arrays {x, y[, z]}.</summary>
    Friend Module ComPoint
        Friend Function ToPoint(ByVal value As Object) As Point3d
            If TypeOf value Is Point3d Then Return CType(value, Point3d)
            Dim a As Double() = CType(value, Double())
            Return New Point3d(a(0), a(1), If(a.Length > 2, a(2), 0.0))
        End Function

        Friend Function ToVector(ByVal value As Object) As Vector3d
            Return ToPoint(value).GetAsVector()
        End Function

        Friend Function ToArray(ByVal p As Point3d) As Double()
            Return New Double() {p.X, p.Y, p.Z}
        End Function

        ''' <summary>Points of a flat array x1, y1, z1, x2, y2, z2, ….</summary>
        Friend Function ToPoints(ByVal value As Object) As Point3dCollection
            Dim a As Double() = CType(value, Double())
            Dim res As New Point3dCollection
            For i As Integer = 0 To a.Length - 3 Step 3
                res.Add(New Point3d(a(i), a(i + 1), a(i + 2)))
            Next
            Return res
        End Function
    End Module

End Namespace
