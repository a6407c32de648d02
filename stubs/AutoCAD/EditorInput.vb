' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.EditorInput): only what the plug-in calls, working in memory.
' Prompts are answered on the host's command line (Autodesk.AutoCAD.Internal.CommandLine): a point as "x,y[,z]", an
' entity by its handle (hex, optionally with the picked point: "2F@10,20") or by a point near it, a selection as handles
' separated by spaces or commas or "ALL", a keyword by its name or a unique prefix; an empty line answers None (or the
' default), "ESC" or the end of the input cancels.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Internal

Namespace Autodesk.AutoCAD.EditorInput

    Public Enum PromptStatus
        [Error] = -5001
        Cancel = -5002
        Keyword = -5005
        None = 5000
        OK = 5100
    End Enum

#Region "Keywords"

    Public Class KeywordCollection
        Private ReadOnly m_items As New List(Of String)
        Private ReadOnly m_display As New List(Of String)

        ''' <summary>Global name of the keyword an empty answer gives ("" when none).</summary>
        Public Property [Default] As String = ""

        ''' <summary>A keyword is one word: of a text with spaces the first word is the keyword, the whole text is shown.</summary>
        Public Sub Add(ByVal globalName As String)
            m_items.Add(globalName.Split(" "c)(0))
            m_display.Add(globalName)
        End Sub

        ''' <summary>" [A/B/C] &lt;Default&gt;" as AutoCAD appends it to a prompt.</summary>
        Friend Function DisplayString() As String
            If m_items.Count = 0 Then Return ""
            Dim s As String = " [" & String.Join("/", m_display) & "]"
            If [Default] <> "" Then s &= " <" & [Default] & ">"
            Return s
        End Function

        ''' <summary>The keyword an answer names, or of which it is a unique prefix (case-insensitive). Nothing when none
        ''' or more than one fits.</summary>
        Friend Function Find(ByVal text As String) As String
            If m_items.Count = 0 OrElse text = "" Then Return Nothing
            Dim exact As String = m_items.FirstOrDefault(Function(k) k.Equals(text, StringComparison.OrdinalIgnoreCase))
            If exact IsNot Nothing Then Return exact
            Dim hits = m_items.Where(Function(k) k.StartsWith(text, StringComparison.OrdinalIgnoreCase)).ToList()
            Return If(hits.Count = 1, hits(0), Nothing)
        End Function
    End Class

#End Region

#Region "Options"

    Public MustInherit Class PromptOptions
        Private ReadOnly m_keywords As New KeywordCollection

        Protected Sub New(ByVal message As String)
            Me.Message = message
        End Sub

        Public Property Message As String

        Public ReadOnly Property Keywords As KeywordCollection
            Get
                Return m_keywords
            End Get
        End Property

        Public Property AppendKeywordsToMessage As Boolean

        ''' <summary>The prompt as printed: the message, the keywords when asked for, the default value.</summary>
        Friend Overridable Function PromptText() As String
            Dim s As String = If(Message, "")
            Dim tail As String = ""
            If s.EndsWith(": ") Then
                s = s.Substring(0, s.Length - 2) : tail = ": "
            ElseIf s.EndsWith(":") Then
                s = s.Substring(0, s.Length - 1) : tail = ": "
            End If
            Dim extra As String = If(AppendKeywordsToMessage, m_keywords.DisplayString(), "")
            Dim d As String = DefaultText()
            If d IsNot Nothing Then extra &= " <" & d & ">"
            If extra <> "" AndAlso tail = "" Then tail = ": "
            Return s & extra & tail
        End Function

        Friend Overridable Function DefaultText() As String
            Return Nothing
        End Function
    End Class

    Public Class PromptStringOptions : Inherits PromptOptions
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Property AllowSpaces As Boolean
    End Class

    Public Class PromptKeywordOptions : Inherits PromptOptions
        Public Sub New(ByVal message As String)
            MyBase.New(message)
            AppendKeywordsToMessage = True
        End Sub

        Public Property AllowArbitraryInput As Boolean
    End Class

    Public Class PromptPointOptions : Inherits PromptOptions
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Property AllowNone As Boolean
        Public Property BasePoint As Point3d
        Public Property UseBasePoint As Boolean
        Public Property UseDashedLine As Boolean
    End Class

    ''' <summary>Numbers: limits checked on each answer.</summary>
    Public MustInherit Class PromptNumericalOptions : Inherits PromptOptions
        Protected Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Property AllowNone As Boolean
        Public Property AllowZero As Boolean = True
        Public Property AllowNegative As Boolean = True
        Public Property AllowArbitraryInput As Boolean
        Public Property UseDefaultValue As Boolean
    End Class

    Public Class PromptDoubleOptions : Inherits PromptNumericalOptions
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Property DefaultValue As Double

        Friend Overrides Function DefaultText() As String
            Return If(UseDefaultValue, DefaultValue.ToString(CultureInfo.InvariantCulture), Nothing)
        End Function
    End Class

    Public Class PromptDistanceOptions : Inherits PromptDoubleOptions
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Property BasePoint As Point3d
        Public Property UseBasePoint As Boolean
    End Class

    Public Class PromptAngleOptions : Inherits PromptOptions
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Property BasePoint As Point3d
        Public Property UseBasePoint As Boolean
        Public Property DefaultValue As Double
        Public Property UseDefaultValue As Boolean

        Friend Overrides Function DefaultText() As String
            Return If(UseDefaultValue, (DefaultValue * 180 / Math.PI).ToString(CultureInfo.InvariantCulture), Nothing)
        End Function
    End Class

    Public Class PromptEntityOptions : Inherits PromptOptions
        Private ReadOnly m_allowed As New List(Of KeyValuePair(Of Type, Boolean))
        Private m_reject As String = ""

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Property AllowNone As Boolean

        Public Sub SetRejectMessage(ByVal message As String)
            m_reject = message
        End Sub

        ''' <summary>Only objects of these classes (or derived ones unless exactMatch) are accepted.</summary>
        Public Sub AddAllowedClass(ByVal type As Type, ByVal exactMatch As Boolean)
            If m_reject = "" Then Throw New InvalidOperationException("eNotApplicable: SetRejectMessage must be called first")
            m_allowed.Add(New KeyValuePair(Of Type, Boolean)(type, exactMatch))
        End Sub

        Friend ReadOnly Property RejectMessage As String
            Get
                Return m_reject
            End Get
        End Property

        Friend Function IsAllowed(ByVal t As Type) As Boolean
            If m_allowed.Count = 0 Then Return True
            Return m_allowed.Any(Function(a) If(a.Value, a.Key Is t, a.Key.IsAssignableFrom(t)))
        End Function
    End Class

    Public Class PromptSelectionOptions : Inherits PromptOptions
        Public Sub New()
            MyBase.New("Select objects: ")
        End Sub

        Public Property MessageForAdding As String
            Get
                Return Message
            End Get
            Set(ByVal value As String)
                Message = value
            End Set
        End Property

        Public Property MessageForRemoval As String = "Remove objects: "
        Public Property AllowDuplicates As Boolean
        Public Property RejectObjectsOnLockedLayers As Boolean
        Public Property RejectPaperspaceViewport As Boolean
    End Class

    Public Class PromptOpenFileOptions : Inherits PromptOptions
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Property DialogCaption As String = ""
    End Class

#End Region

#Region "Results"

    Public Class PromptResult
        Private ReadOnly m_status As PromptStatus
        Private ReadOnly m_string As String

        Friend Sub New(ByVal status As PromptStatus, ByVal text As String)
            m_status = status : m_string = If(text, "")
        End Sub

        Public ReadOnly Property Status As PromptStatus
            Get
                Return m_status
            End Get
        End Property

        Public ReadOnly Property StringResult As String
            Get
                Return m_string
            End Get
        End Property
    End Class

    Public Class PromptPointResult : Inherits PromptResult
        Private ReadOnly m_value As Point3d

        Friend Sub New(ByVal status As PromptStatus, ByVal text As String, ByVal value As Point3d)
            MyBase.New(status, text)
            m_value = value
        End Sub

        Public ReadOnly Property Value As Point3d
            Get
                Return m_value
            End Get
        End Property
    End Class

    Public Class PromptDoubleResult : Inherits PromptResult
        Private ReadOnly m_value As Double

        Friend Sub New(ByVal status As PromptStatus, ByVal text As String, ByVal value As Double)
            MyBase.New(status, text)
            m_value = value
        End Sub

        Public ReadOnly Property Value As Double
            Get
                Return m_value
            End Get
        End Property
    End Class

    Public Class PromptIntegerResult : Inherits PromptResult
        Private ReadOnly m_value As Integer

        Friend Sub New(ByVal status As PromptStatus, ByVal text As String, ByVal value As Integer)
            MyBase.New(status, text)
            m_value = value
        End Sub

        Public ReadOnly Property Value As Integer
            Get
                Return m_value
            End Get
        End Property
    End Class

    Public Class PromptEntityResult : Inherits PromptResult
        Private ReadOnly m_id As ObjectId
        Private ReadOnly m_picked As Point3d

        Friend Sub New(ByVal status As PromptStatus, ByVal text As String, ByVal id As ObjectId, ByVal picked As Point3d)
            MyBase.New(status, text)
            m_id = id : m_picked = picked
        End Sub

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return m_id
            End Get
        End Property

        Public ReadOnly Property PickedPoint As Point3d
            Get
                Return m_picked
            End Get
        End Property
    End Class

    Public Class PromptNestedEntityOptions : Inherits PromptOptions
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>An entity picked inside a block reference (or a plain one).</summary>
    Public Class PromptNestedEntityResult : Inherits PromptEntityResult
        Friend Sub New(ByVal status As PromptStatus, ByVal text As String, ByVal id As ObjectId, ByVal picked As Point3d)
            MyBase.New(status, text, id, picked)
        End Sub
    End Class

    Public Class PromptSelectionResult : Inherits PromptResult
        Private ReadOnly m_value As SelectionSet

        Friend Sub New(ByVal status As PromptStatus, ByVal value As SelectionSet)
            MyBase.New(status, "")
            m_value = value
        End Sub

        Public ReadOnly Property Value As SelectionSet
            Get
                Return m_value
            End Get
        End Property
    End Class

    Public Class PromptFileNameResult : Inherits PromptResult
        Friend Sub New(ByVal status As PromptStatus, ByVal text As String)
            MyBase.New(status, text)
        End Sub
    End Class

    Public Class SelectedObject
        Private ReadOnly m_id As ObjectId

        Friend Sub New(ByVal id As ObjectId)
            m_id = id
        End Sub

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return m_id
            End Get
        End Property
    End Class

    ''' <summary>The objects a selection gave, in the order they were picked.</summary>
    Public Class SelectionSet
        Implements IEnumerable

        Private ReadOnly m_ids As ObjectId()

        Friend Sub New(ByVal ids As IEnumerable(Of ObjectId))
            m_ids = ids.ToArray()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_ids.Length
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As SelectedObject
            Get
                Return New SelectedObject(m_ids(index))
            End Get
        End Property

        Public Function GetObjectIds() As ObjectId()
            Return CType(m_ids.Clone(), ObjectId())
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_ids.Select(Function(id) New SelectedObject(id)).GetEnumerator()
        End Function
    End Class

#End Region

#Region "SelectionFilter"

    ''' <summary>DXF filter list, every condition must hold: object type (0), block name (2), layer (8), layout (410),
    ''' XData application (1001), with AutoCAD wildcards and comma lists.</summary>
    Public NotInheritable Class SelectionFilter
        Private ReadOnly m_values As TypedValue()

        Public Sub New(ByVal value As TypedValue())
            m_values = value
        End Sub

        Friend Function Matches(ByVal tr As Transaction, ByVal id As ObjectId) As Boolean
            Dim ent As DBObject = tr.GetObject(id, OpenMode.ForRead)
            Return m_values.All(Function(tv) Test(ent, tv))
        End Function

        Private Shared Function Test(ByVal o As DBObject, ByVal tv As TypedValue) As Boolean
            Dim pattern As String = Convert.ToString(tv.Value, CultureInfo.InvariantCulture)
            Select Case tv.TypeCode
                Case 0
                    Return WcMatch(o.GetRXClass().DxfName, pattern)
                Case 2
                    Dim br As BlockReference = TryCast(o, BlockReference)
                    Return br IsNot Nothing AndAlso WcMatch(br.Name, pattern)
                Case 8
                    Dim ent As Entity = TryCast(o, Entity)
                    Return ent IsNot Nothing AndAlso WcMatch(ent.Layer, pattern)
                Case 410
                    Return WcMatch(LayoutOf(o), pattern)
                Case 1001
                    Dim xd As ResultBuffer = o.XData
                    If xd Is Nothing Then Return False
                    For Each x As TypedValue In xd
                        If x.TypeCode = 1001 AndAlso WcMatch(CStr(x.Value), pattern) Then Return True
                    Next
                    Return False
                Case Else
                    ' AutoCAD's filters also accept other group codes, such as colour (62) and the
                    ' -4 logical and relational operators; here any code other than 0, 2, 8, 410
                    ' and 1001 throws.
                    Throw New NotSupportedException("Selection filter group code " & tv.TypeCode & " is not supported by the stand-in.")
            End Select
        End Function

        Private Shared Function LayoutOf(ByVal o As DBObject) As String
            Dim db As Database = o.Database
            If db Is Nothing Then Return ""
            If o.OwnerId = SymbolUtilityServices.GetBlockModelSpaceId(db) Then Return "Model"
            ' Any object outside model space reports "Layout1" here, whatever its owner, while
            ' AutoCAD matches code 410 against the actual layout name.
            Return "Layout1"
        End Function

        ''' <summary>AutoCAD's wcmatch: # digit, @ letter, . other, * any, ? one, [..] set, [~..] not in set, ~ negates,
        ''' ` escapes, comma separates alternatives; case-insensitive.</summary>
        Friend Shared Function WcMatch(ByVal text As String, ByVal pattern As String) As Boolean
            text = If(text, "")
            For Each alt As String In SplitAlternatives(pattern)
                Dim neg As Boolean = alt.StartsWith("~")
                If neg Then alt = alt.Substring(1)
                Dim rx As New Text.StringBuilder("^")
                Dim i As Integer = 0
                While i < alt.Length
                    Dim c As Char = alt(i)
                    Select Case c
                        Case "`"c
                            i += 1
                            If i < alt.Length Then rx.Append(Regex.Escape(alt(i).ToString()))
                        Case "#"c : rx.Append("[0-9]")
                        Case "@"c : rx.Append("[A-Za-z]")
                        Case "."c : rx.Append("[^A-Za-z0-9]")
                        Case "*"c : rx.Append(".*")
                        Case "?"c : rx.Append(".")
                        Case "["c
                            Dim j As Integer = alt.IndexOf("]"c, i + 1)
                            If j < 0 Then
                                rx.Append("\[")
                            Else
                                Dim body As String = alt.Substring(i + 1, j - i - 1)
                                Dim notIn As Boolean = body.StartsWith("~")
                                If notIn Then body = body.Substring(1)
                                rx.Append("[" & If(notIn, "^", "") & body.Replace("\", "\\").Replace("^", "\^") & "]")
                                i = j
                            End If
                        Case Else : rx.Append(Regex.Escape(c.ToString()))
                    End Select
                    i += 1
                End While
                rx.Append("$")
                If Regex.IsMatch(text, rx.ToString(), RegexOptions.IgnoreCase Or RegexOptions.Singleline) <> neg Then Return True
            Next
            Return False
        End Function

        Private Shared Function SplitAlternatives(ByVal pattern As String) As List(Of String)
            Dim parts As New List(Of String)
            Dim cur As New Text.StringBuilder
            Dim i As Integer = 0
            While i < pattern.Length
                If pattern(i) = "`"c AndAlso i + 1 < pattern.Length Then
                    cur.Append(pattern, i, 2) : i += 2 : Continue While
                End If
                If pattern(i) = ","c Then
                    parts.Add(cur.ToString()) : cur.Clear()
                Else
                    cur.Append(pattern(i))
                End If
                i += 1
            End While
            parts.Add(cur.ToString())
            Return parts
        End Function
    End Class

#End Region

#Region "Jigs"

    Public Enum SamplerStatus
        OK = 0
        NoChange = 1
        Cancel = 2
    End Enum

    ''' <summary>Interactive input with a preview; the stand-in asks the input once (the final pick).</summary>
    Public MustInherit Class Jig
        Protected Friend MustOverride Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus
    End Class

    Public MustInherit Class EntityJig : Inherits Jig
        Private ReadOnly m_entity As Entity

        Protected Sub New(ByVal entity As Entity)
            m_entity = entity
        End Sub

        Protected ReadOnly Property Entity As Entity
            Get
                Return m_entity
            End Get
        End Property

        Protected Friend MustOverride Function Update() As Boolean
    End Class

    Public Class JigPromptPointOptions : Inherits PromptOptions
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Property BasePoint As Point3d
        Public Property UseBasePoint As Boolean
    End Class

    Public NotInheritable Class JigPrompts
        Private ReadOnly m_ed As Editor
        Friend LastStatus As PromptStatus = PromptStatus.OK
        Friend LastString As String = ""

        Friend Sub New(ByVal ed As Editor)
            m_ed = ed
        End Sub

        Public Function AcquirePoint(ByVal options As JigPromptPointOptions) As PromptPointResult
            Dim r As PromptPointResult = m_ed.GetPoint(New PromptPointOptions(options.Message) With {.UseBasePoint = options.UseBasePoint, .BasePoint = options.BasePoint})
            LastStatus = r.Status : LastString = r.StringResult
            Return r
        End Function
    End Class

#End Region

    ''' <summary>The command line of a document: prompts read their answers from the host's input queue.</summary>
    Public NotInheritable Class Editor
        Private ReadOnly m_doc As Document
        Private m_implied As New List(Of ObjectId)
        Private m_previous As New List(Of ObjectId)
        Private m_lastPoint As Point3d

        Friend Sub New(ByVal doc As Document)
            m_doc = doc
        End Sub

        ''' <summary>The current UCS (identity: the UCS is the WCS until a plug-in sets another).</summary>
        Public Property CurrentUserCoordinateSystem As Matrix3d = Matrix3d.Identity

        ''' <summary>True while no command runs in the document.</summary>
        Public ReadOnly Property IsQuiescent As Boolean
            Get
                Return m_doc.CommandInProgress = ""
            End Get
        End Property

        Public Sub WriteMessage(ByVal message As String)
            CommandLine.Write(message)
        End Sub

        ''' <summary>World point under a pixel of the drawing area: SCREENSIZE pixels showing VIEWSIZE units of height
        ''' around VIEWCTR (system variables), y downwards.</summary>
        Public Function PointToWorld(ByVal pt As System.Drawing.Point, ByVal viewportNumber As Integer) As Point3d
            ' The viewport number is ignored here: the view always comes from the VIEWCTR,
            ' SCREENSIZE and VIEWSIZE system variables, while AutoCAD converts through the
            ' viewport the number names.
            Dim c As Point3d = CType(Core.Application.GetSystemVariable("VIEWCTR"), Point3d)
            Dim scr As Point2d = CType(Core.Application.GetSystemVariable("SCREENSIZE"), Point2d)
            Dim upp As Double = CDbl(Core.Application.GetSystemVariable("VIEWSIZE")) / scr.Y
            Return New Point3d(c.X + (pt.X - Math.Floor(scr.X / 2)) * upp, c.Y - (pt.Y - Math.Floor(scr.Y / 2)) * upp, c.Z)
        End Function

        ''' <summary>Pixel of the drawing area that shows a world point (inverse of PointToWorld).</summary>
        Friend Function PointToScreen(ByVal pt As Point3d) As System.Drawing.Point
            Dim c As Point3d = CType(Core.Application.GetSystemVariable("VIEWCTR"), Point3d)
            Dim scr As Point2d = CType(Core.Application.GetSystemVariable("SCREENSIZE"), Point2d)
            Dim upp As Double = CDbl(Core.Application.GetSystemVariable("VIEWSIZE")) / scr.Y
            Return New System.Drawing.Point(CInt(Math.Round(Math.Floor(scr.X / 2) + (pt.X - c.X) / upp)), CInt(Math.Round(Math.Floor(scr.Y / 2) - (pt.Y - c.Y) / upp)))
        End Function

        ''' <summary>Raised when a command has ended and the editor waits for the next one.</summary>
        Public Event EnteringQuiescentState As EventHandler

        Friend Sub OnEnteringQuiescentState()
            RaiseEvent EnteringQuiescentState(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Token for Command: the user answers that input on the command line.</summary>
        Public Shared ReadOnly PauseToken As String = "\"

        ''' <summary>Runs a command synchronously: the first argument names it, the others answer its prompts (strings as
        ''' typed, "" = Enter, ObjectIds by handle, points as x,y,z). The input may come in several calls: it is collected
        ''' and run at a PauseToken (the user answers the prompts that follow on the command line) or when the calling
        ''' command ends. Commands the stand-in does not have (AutoCAD's own) are reported and their input is dropped.</summary>
        Public Sub Command(ByVal ParamArray parameter As Object())
            If parameter Is Nothing OrElse parameter.Length = 0 OrElse m_foreignCommand <> "" Then Return
            Dim name As String = TryCast(parameter(0), String)
            If m_sync.Count = 0 AndAlso name IsNot Nothing AndAlso name.Trim() <> "" AndAlso Not CommandLine.IsCommand(name) Then
                m_foreignCommand = name
                CommandLine.Write(vbLf & "Unknown command """ & name.TrimStart("_"c, "."c).ToUpperInvariant() & """ (an AutoCAD command the stand-in does not have)." & vbLf)
                Return
            End If
            For Each p As Object In parameter
                If PauseToken.Equals(p) Then RunCommandInput() Else m_sync.Add(InputText(p))
            Next
        End Sub
        Private m_foreignCommand As String = ""
        Private ReadOnly m_sync As New List(Of String)

        ''' <summary>The calling command has ended: its collected command input runs.</summary>
        Friend Sub EndForeignCommand()
            m_foreignCommand = ""
            RunCommandInput()
        End Sub

        Private Sub RunCommandInput()
            If m_sync.Count = 0 Then Return
            Dim text As String = String.Join(vbLf, m_sync) & vbLf
            m_sync.Clear()
            CommandLine.ExecuteText(text)
        End Sub

        Private Shared Function InputText(ByVal value As Object) As String
            If TypeOf value Is ObjectId Then Return CType(value, ObjectId).Handle.ToString()
            If TypeOf value Is Point3d Then
                Dim p As Point3d = CType(value, Point3d)
                Return String.Format(CultureInfo.InvariantCulture, "{0:R},{1:R},{2:R}", p.X, p.Y, p.Z)
            End If
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Shows a fresh "Command:" prompt (the host's loop prints it; nothing else to do).</summary>
        Public Sub PostCommandPrompt()
        End Sub

        ''' <summary>The viewport of model space ("*Active" of the viewport table).</summary>
        Public ReadOnly Property ActiveViewportId As ObjectId
            Get
                Using tr As Transaction = m_doc.Database.TransactionManager.StartOpenCloseTransaction()
                    Dim vt As ViewportTable = CType(tr.GetObject(m_doc.Database.ViewportTableId, OpenMode.ForRead), ViewportTable)
                    Return vt("*Active")
                End Using
            End Get
        End Property

        Public ReadOnly Property CurrentViewportObjectId As ObjectId
            Get
                Return ActiveViewportId
            End Get
        End Property

        ''' <summary>The current view: VIEWCTR, VIEWSIZE (height) and the width from SCREENSIZE's aspect.</summary>
        Public Function GetCurrentView() As ViewTableRecord
            Dim c As Point3d = CType(Core.Application.GetSystemVariable("VIEWCTR"), Point3d)
            Dim scr As Point2d = CType(Core.Application.GetSystemVariable("SCREENSIZE"), Point2d)
            Dim h As Double = CDbl(Core.Application.GetSystemVariable("VIEWSIZE"))
            Return New ViewTableRecord With {.CenterPoint = New Point2d(c.X, c.Y), .Height = h, .Width = h * scr.X / scr.Y}
        End Function

        ''' <summary>Makes the view current: it is fitted into the drawing area, keeping its centre.</summary>
        Public Sub SetCurrentView(ByVal value As ViewTableRecord)
            Dim scr As Point2d = CType(Core.Application.GetSystemVariable("SCREENSIZE"), Point2d)
            Core.Application.SetSystemVariable("VIEWCTR", New Point3d(value.CenterPoint.X, value.CenterPoint.Y, 0))
            Core.Application.SetSystemVariable("VIEWSIZE", Math.Max(value.Height, value.Width * scr.Y / scr.X))
        End Sub

        ''' <summary>Runs a jig: its sampler reads the input (the final pick) from the command line.</summary>
        Public Function Drag(ByVal jig As Jig) As PromptResult
            Dim prompts As New JigPrompts(Me)
            Dim st As SamplerStatus = jig.Sampler(prompts)
            If st = SamplerStatus.Cancel Then Return New PromptResult(If(prompts.LastStatus = PromptStatus.OK, PromptStatus.Cancel, prompts.LastStatus), prompts.LastString)
            If TypeOf jig Is EntityJig Then CType(jig, EntityJig).Update()
            Return New PromptResult(prompts.LastStatus, prompts.LastString)
        End Function

        ' The display is not drawn: these keep the calls' order and nothing else.
        Public Sub UpdateScreen()
        End Sub

        Public Sub Regen()
        End Sub

#Region "Reading answers"

        ' Reads one answer: Nothing = cancelled (ESC or end of input). Unless the whole line is asked for, a space ends the
        ' answer as Enter does on AutoCAD's command line, and the rest answers the next prompt.
        Private Shared Function ReadAnswer(ByVal prompt As String, Optional ByVal wholeLine As Boolean = False) As String
            Dim line As String = CommandLine.ReadPromptLine(If(prompt, ""), wholeLine)
            If line Is Nothing Then Return Nothing
            line = line.Trim()
            If line.Equals("ESC", StringComparison.OrdinalIgnoreCase) OrElse line = "^C" OrElse line = ChrW(27) Then
                CommandLine.Write("*Cancel*" & vbLf)
                Return Nothing
            End If
            Return line
        End Function

        Private Shared Function TryNumber(ByVal s As String, ByRef value As Double) As Boolean
            Return Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, value)
        End Function

        ' "x,y[,z]" (UCS) or "@dx,dy[,dz]" relative to the base (last) point.
        Private Function TryPoint(ByVal s As String, ByVal basePt As Point3d, ByRef pt As Point3d) As Boolean
            Dim rel As Boolean = s.StartsWith("@")
            If rel Then s = s.Substring(1)
            Dim p As String() = s.Split(","c)
            If p.Length < 2 OrElse p.Length > 3 Then Return False
            Dim x, y, z As Double
            If Not TryNumber(p(0), x) OrElse Not TryNumber(p(1), y) Then Return False
            If p.Length = 3 AndAlso Not TryNumber(p(2), z) Then Return False
            If rel Then
                pt = New Point3d(basePt.X + x, basePt.Y + y, basePt.Z + z)
            Else
                pt = New Point3d(x, y, If(p.Length = 3, z, 0.0))
            End If
            Return True
        End Function

        ' A keyword answer (or arbitrary input) gives a result with status Keyword; Nothing when the text is none.
        Private Shared Function KeywordAnswer(ByVal opts As PromptOptions, ByVal text As String, ByVal arbitrary As Boolean) As String
            Dim k As String = opts.Keywords.Find(text)
            If k IsNot Nothing Then Return k
            If arbitrary Then Return text
            Return Nothing
        End Function

#End Region

#Region "Prompts"

        Public Function GetPoint(ByVal message As String) As PromptPointResult
            Return GetPoint(New PromptPointOptions(message))
        End Function

        Public Function GetPoint(ByVal options As PromptPointOptions) As PromptPointResult
            Do
                Dim a As String = ReadAnswer(options.PromptText())
                If a Is Nothing Then Return New PromptPointResult(PromptStatus.Cancel, "", Point3d.Origin)
                If a = "" Then
                    If options.Keywords.Default <> "" Then Return New PromptPointResult(PromptStatus.Keyword, options.Keywords.Default, Point3d.Origin)
                    If options.AllowNone Then Return New PromptPointResult(PromptStatus.None, "", Point3d.Origin)
                    CommandLine.Write("Point or option keyword required." & vbLf)
                    Continue Do
                End If
                Dim pt As Point3d
                If TryPoint(a, If(options.UseBasePoint, options.BasePoint, m_lastPoint), pt) Then
                    m_lastPoint = pt
                    Return New PromptPointResult(PromptStatus.OK, "", pt)
                End If
                Dim kw As String = KeywordAnswer(options, a, False)
                If kw IsNot Nothing Then Return New PromptPointResult(PromptStatus.Keyword, kw, Point3d.Origin)
                CommandLine.Write("Invalid point." & vbLf)
            Loop
        End Function

        Public Function GetString(ByVal message As String) As PromptResult
            Return GetString(New PromptStringOptions(message))
        End Function

        Public Function GetString(ByVal options As PromptStringOptions) As PromptResult
            Dim a As String = ReadAnswer(options.PromptText(), options.AllowSpaces)
            If a Is Nothing Then Return New PromptResult(PromptStatus.Cancel, "")
            Dim kw As String = KeywordAnswer(options, a, False)
            If kw IsNot Nothing AndAlso a <> "" Then Return New PromptResult(PromptStatus.Keyword, kw)
            Return New PromptResult(PromptStatus.OK, a)
        End Function

        Public Function GetKeywords(ByVal options As PromptKeywordOptions) As PromptResult
            Do
                Dim a As String = ReadAnswer(options.PromptText())
                If a Is Nothing Then Return New PromptResult(PromptStatus.Cancel, "")
                If a = "" Then
                    If options.Keywords.Default <> "" Then Return New PromptResult(PromptStatus.OK, options.Keywords.Default)
                    CommandLine.Write("Invalid option keyword." & vbLf)
                    Continue Do
                End If
                Dim k As String = options.Keywords.Find(a)
                If k IsNot Nothing Then Return New PromptResult(PromptStatus.OK, k)
                If options.AllowArbitraryInput Then Return New PromptResult(PromptStatus.OK, a)
                CommandLine.Write("Invalid option keyword." & vbLf)
            Loop
        End Function

        Public Function GetDouble(ByVal message As String) As PromptDoubleResult
            Return GetDouble(New PromptDoubleOptions(message))
        End Function

        Public Function GetDouble(ByVal options As PromptDoubleOptions) As PromptDoubleResult
            Return ReadNumber(options, options.DefaultValue, False)
        End Function

        Public Function GetDistance(ByVal message As String) As PromptDoubleResult
            Return GetDistance(New PromptDistanceOptions(message))
        End Function

        ''' <summary>A number, or a point: the distance from the base point (or from a first point asked next).</summary>
        Public Function GetDistance(ByVal options As PromptDistanceOptions) As PromptDoubleResult
            Return ReadNumber(options, options.DefaultValue, True)
        End Function

        Public Function GetInteger(ByVal message As String) As PromptIntegerResult
            Do
                Dim a As String = ReadAnswer(New PromptStringOptions(message).PromptText())
                If a Is Nothing Then Return New PromptIntegerResult(PromptStatus.Cancel, "", 0)
                Dim v As Integer
                If Integer.TryParse(a, NumberStyles.Integer, CultureInfo.InvariantCulture, v) Then Return New PromptIntegerResult(PromptStatus.OK, "", v)
                CommandLine.Write("Requires an integer value." & vbLf)
            Loop
        End Function

        Public Function GetAngle(ByVal message As String) As PromptDoubleResult
            Return GetAngle(New PromptAngleOptions(message))
        End Function

        ''' <summary>Degrees counterclockwise from the X axis, or a point: the direction from the base point.</summary>
        Public Function GetAngle(ByVal options As PromptAngleOptions) As PromptDoubleResult
            Do
                Dim a As String = ReadAnswer(options.PromptText())
                If a Is Nothing Then Return New PromptDoubleResult(PromptStatus.Cancel, "", 0)
                If a = "" Then
                    If options.UseDefaultValue Then Return New PromptDoubleResult(PromptStatus.OK, "", options.DefaultValue)
                    CommandLine.Write("Requires valid numeric angle or two points." & vbLf)
                    Continue Do
                End If
                Dim v As Double, pt As Point3d
                If TryNumber(a, v) Then
                    v = v * Math.PI / 180
                ElseIf TryPoint(a, m_lastPoint, pt) Then
                    Dim b As Point3d = options.BasePoint
                    Dim st As PromptStatus = SecondPoint(options.UseBasePoint, b, pt)
                    If st = PromptStatus.Cancel Then Return New PromptDoubleResult(PromptStatus.Cancel, "", 0)
                    If st <> PromptStatus.OK Then Continue Do
                    v = Math.Atan2(pt.Y - b.Y, pt.X - b.X)
                    If v < 0 Then v += 2 * Math.PI
                Else
                    Dim kw As String = KeywordAnswer(options, a, False)
                    If kw IsNot Nothing Then Return New PromptDoubleResult(PromptStatus.Keyword, kw, 0)
                    CommandLine.Write("Requires valid numeric angle or two points." & vbLf)
                    Continue Do
                End If
                Return New PromptDoubleResult(PromptStatus.OK, "", v)
            Loop
        End Function

        Private Function ReadNumber(ByVal options As PromptNumericalOptions, ByVal defaultValue As Double, ByVal distance As Boolean) As PromptDoubleResult
            Dim dist As PromptDistanceOptions = TryCast(options, PromptDistanceOptions)
            Dim invalid As String = If(distance, "Requires numeric distance or two points.", "Requires a numeric value.") & vbLf
            Do
                Dim a As String = ReadAnswer(options.PromptText())
                If a Is Nothing Then Return New PromptDoubleResult(PromptStatus.Cancel, "", 0)
                If a = "" Then
                    If options.UseDefaultValue Then Return New PromptDoubleResult(PromptStatus.OK, "", defaultValue)
                    If options.Keywords.Default <> "" Then Return New PromptDoubleResult(PromptStatus.Keyword, options.Keywords.Default, 0)
                    If options.AllowNone Then Return New PromptDoubleResult(PromptStatus.None, "", 0)
                    CommandLine.Write(invalid)
                    Continue Do
                End If
                Dim v As Double, pt As Point3d
                If TryNumber(a, v) Then
                ElseIf distance AndAlso TryPoint(a, m_lastPoint, pt) Then
                    Dim b As Point3d = If(dist Is Nothing, pt, dist.BasePoint)
                    Dim st As PromptStatus = SecondPoint(dist IsNot Nothing AndAlso dist.UseBasePoint, b, pt)
                    If st = PromptStatus.Cancel Then Return New PromptDoubleResult(PromptStatus.Cancel, "", 0)
                    If st <> PromptStatus.OK Then Continue Do
                    v = b.DistanceTo(pt)
                Else
                    Dim kw As String = KeywordAnswer(options, a, options.AllowArbitraryInput)
                    If kw IsNot Nothing Then Return New PromptDoubleResult(PromptStatus.Keyword, kw, 0)
                    CommandLine.Write(invalid)
                    Continue Do
                End If
                Dim msg As String = CheckLimits(options, v)
                If msg Is Nothing Then Return New PromptDoubleResult(PromptStatus.OK, "", v)
                CommandLine.Write(msg & vbLf)
            Loop
        End Function

        ' A distance or angle given by points: from the base point b to pt, or (without a base point) from pt to a
        ' second point asked next. OK, Cancel, or Error after an invalid point.
        Private Function SecondPoint(ByVal useBase As Boolean, ByRef b As Point3d, ByRef pt As Point3d) As PromptStatus
            If useBase Then Return PromptStatus.OK
            b = pt
            Dim a2 As String = ReadAnswer("Specify second point: ")
            If a2 Is Nothing Then Return PromptStatus.Cancel
            If TryPoint(a2, b, pt) Then Return PromptStatus.OK
            CommandLine.Write("Invalid point." & vbLf)
            Return PromptStatus.Error
        End Function

        Private Shared Function CheckLimits(ByVal options As PromptNumericalOptions, ByVal v As Double) As String
            If v = 0 AndAlso Not options.AllowZero Then Return If(options.AllowNegative, "Requires a nonzero value.", "Value must be positive and nonzero.")
            If v < 0 AndAlso Not options.AllowNegative Then Return If(options.AllowZero, "Value must be positive.", "Value must be positive and nonzero.")
            Return Nothing
        End Function

        Public Function GetFileNameForOpen(ByVal options As PromptOpenFileOptions) As PromptFileNameResult
            Do
                ' AutoCAD opens a file dialog for this prompt when FILEDIA is 1; here the name is
                ' always read from the command line.
                Dim a As String = ReadAnswer(options.PromptText(), True)
                If a Is Nothing Then Return New PromptFileNameResult(PromptStatus.Cancel, "")
                a = a.Trim(""""c)
                If a = "" Then Return New PromptFileNameResult(PromptStatus.None, "")
                If IO.File.Exists(a) Then Return New PromptFileNameResult(PromptStatus.OK, IO.Path.GetFullPath(a))
                CommandLine.Write("Can't find file " & a & "." & vbLf)
            Loop
        End Function

#End Region

#Region "Entities and selections"

        Public Function GetEntity(ByVal message As String) As PromptEntityResult
            Return GetEntity(New PromptEntityOptions(message))
        End Function

        ''' <summary>An entity by its handle ("2F", optionally with the picked point: "2F@10,20"), or a point: the
        ''' entity of the current space nearest to it. Enter alone: None if allowed, else Error (as AutoCAD's entity pick).</summary>
        Public Function GetEntity(ByVal options As PromptEntityOptions) As PromptEntityResult
            Do
                Dim a As String = ReadAnswer(options.PromptText())
                If a Is Nothing Then Return New PromptEntityResult(PromptStatus.Cancel, "", ObjectId.Null, Point3d.Origin)
                If a = "" Then
                    If options.Keywords.Default <> "" Then Return New PromptEntityResult(PromptStatus.Keyword, options.Keywords.Default, ObjectId.Null, Point3d.Origin)
                    Return New PromptEntityResult(If(options.AllowNone, PromptStatus.None, PromptStatus.Error), "", ObjectId.Null, Point3d.Origin)
                End If
                Dim picked As Point3d
                Dim id As ObjectId = ObjectId.Null
                Dim exact As String = options.Keywords.Find(a)
                If exact IsNot Nothing AndAlso exact.Equals(a, StringComparison.OrdinalIgnoreCase) Then Return New PromptEntityResult(PromptStatus.Keyword, exact, ObjectId.Null, Point3d.Origin)
                If TryPoint(a, m_lastPoint, picked) Then
                    id = NearestEntity(picked)
                    If id.IsNull Then
                        CommandLine.Write("Nothing selected." & vbLf)
                        Continue Do
                    End If
                Else
                    Dim parts As String() = a.Split(New Char() {"@"c}, 2, StringSplitOptions.RemoveEmptyEntries)
                    id = IdFromHandle(parts(0))
                    If id.IsNull Then
                        Dim kw As String = KeywordAnswer(options, a, False)
                        If kw IsNot Nothing Then Return New PromptEntityResult(PromptStatus.Keyword, kw, ObjectId.Null, Point3d.Origin)
                        CommandLine.Write("*Invalid selection*" & vbLf)
                        Continue Do
                    End If
                    If parts.Length < 2 OrElse Not TryPoint(parts(1).Trim(), m_lastPoint, picked) Then picked = DefaultPickPoint(id)
                End If
                If Not options.IsAllowed(id.ObjectClass.ClrType) Then
                    CommandLine.Write(options.RejectMessage & vbLf)
                    Continue Do
                End If
                Return New PromptEntityResult(PromptStatus.OK, "", id, picked)
            Loop
        End Function

        Public Function GetSelection() As PromptSelectionResult
            Return GetSelection(New PromptSelectionOptions(), Nothing)
        End Function

        ''' <summary>Handles separated by spaces or commas, "ALL" (every entity of the current space), "P" (previous);
        ''' a command flagged UsePickSet takes the implied selection without asking. Nothing selected = Error.</summary>
        Public Function GetSelection(ByVal options As PromptSelectionOptions, ByVal filter As SelectionFilter) As PromptSelectionResult
            If (CommandLine.CurrentFlags And Runtime.CommandFlags.UsePickSet) <> 0 AndAlso m_implied.Count > 0 Then
                Dim pre As List(Of ObjectId) = Filtered(m_implied, filter)
                SetImpliedSelection(New ObjectId() {})
                If pre.Count > 0 Then Return Selected(pre)
            End If
            Dim ids As New List(Of ObjectId)
            Do
                Dim a As String = ReadAnswer(options.PromptText(), True)
                If a Is Nothing Then Return New PromptSelectionResult(PromptStatus.Cancel, Nothing)
                If a = "" Then Exit Do
                Dim found As New List(Of ObjectId)
                For Each tok As String In a.Split(New Char() {" "c, ","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
                    If tok.Equals("ALL", StringComparison.OrdinalIgnoreCase) Then
                        found.AddRange(SpaceEntities())
                    ElseIf tok.Equals("P", StringComparison.OrdinalIgnoreCase) Then
                        found.AddRange(m_previous)
                    Else
                        Dim id As ObjectId = IdFromHandle(tok)
                        If id.IsNull Then
                            CommandLine.Write("*Invalid selection*: " & tok & vbLf)
                        Else
                            found.Add(id)
                        End If
                    End If
                Next
                Dim ok As List(Of ObjectId) = Filtered(found, filter)
                Dim added As Integer = 0
                For Each id As ObjectId In ok
                    If options.AllowDuplicates OrElse Not ids.Contains(id) Then ids.Add(id) : added += 1
                Next
                CommandLine.Write(found.Count & " found" & If(found.Count <> ok.Count, ", " & (found.Count - ok.Count) & " were filtered out", "") & ", " & ids.Count & " total" & vbLf)
            Loop
            Return Selected(ids)
        End Function

        ''' <summary>Every entity of the current space that passes the filter.</summary>
        Public Function SelectAll(ByVal filter As SelectionFilter) As PromptSelectionResult
            ' AutoCAD's SelectAll also returns objects on paper-space layouts unless the filter
            ' limits them, while here only model space is searched.
            Return Selected(Filtered(SpaceEntities(), filter))
        End Function

        ''' <summary>An entity by its handle (also one inside a block definition), or a point: the entity nearest to it,
        ''' inside the block reference found there.</summary>
        Public Function GetNestedEntity(ByVal options As PromptNestedEntityOptions) As PromptNestedEntityResult
            Do
                Dim a As String = ReadAnswer(options.PromptText())
                If a Is Nothing Then Return New PromptNestedEntityResult(PromptStatus.Cancel, "", ObjectId.Null, Point3d.Origin)
                If a = "" Then Continue Do
                Dim picked As Point3d
                If TryPoint(a, m_lastPoint, picked) Then
                    Dim id As ObjectId = NearestEntity(picked)
                    If id.IsNull Then
                        CommandLine.Write("Nothing selected." & vbLf)
                        Continue Do
                    End If
                    Using tr As Transaction = m_doc.Database.TransactionManager.StartOpenCloseTransaction()
                        Dim br As BlockReference = TryCast(tr.GetObject(id, OpenMode.ForRead), BlockReference)
                        If br IsNot Nothing Then
                            Dim inner As ObjectId = NearestIn(tr, br.BlockTableRecord, picked.TransformBy(br.BlockTransform.Inverse()), Double.MaxValue)
                            If Not inner.IsNull Then Return New PromptNestedEntityResult(PromptStatus.OK, "", inner, picked)
                        End If
                    End Using
                    Return New PromptNestedEntityResult(PromptStatus.OK, "", id, picked)
                End If
                Dim parts As String() = a.Split(New Char() {"@"c}, 2, StringSplitOptions.RemoveEmptyEntries)
                Dim hid As ObjectId = IdFromHandle(parts(0))
                If hid.IsNull Then
                    CommandLine.Write("*Invalid selection*" & vbLf)
                    Continue Do
                End If
                If parts.Length < 2 OrElse Not TryPoint(parts(1).Trim(), m_lastPoint, picked) Then picked = DefaultPickPoint(hid)
                Return New PromptNestedEntityResult(PromptStatus.OK, "", hid, picked)
            Loop
        End Function

        ''' <summary>Entities of the current space inside or crossing the window of two corners (UCS).</summary>
        Public Function SelectCrossingWindow(ByVal pt1 As Point3d, ByVal pt2 As Point3d) As PromptSelectionResult
            Return SelectCrossingPolygon(New Point3dCollection From {pt1, New Point3d(pt2.X, pt1.Y, pt1.Z), pt2, New Point3d(pt1.X, pt2.Y, pt1.Z)})
        End Function

        ''' <summary>Entities of the current space inside or crossing the polygon (UCS corners).</summary>
        Public Function SelectCrossingPolygon(ByVal polygon As Point3dCollection) As PromptSelectionResult
            ' AutoCAD's crossing selections only find objects visible in the current view; here
            ' every model-space entity is tested, whether or not it is on screen.
            Dim poly As List(Of Point3d) = polygon.Cast(Of Point3d).Select(Function(p) p.TransformBy(CurrentUserCoordinateSystem)).ToList()
            Dim ids As New List(Of ObjectId)
            Using tr As Transaction = m_doc.Database.TransactionManager.StartOpenCloseTransaction()
                For Each id As ObjectId In SpaceEntities()
                    Dim e As Entity = TryCast(tr.GetObject(id, OpenMode.ForRead), Entity)
                    If e IsNot Nothing AndAlso Crosses(e, poly) Then ids.Add(id)
                Next
            End Using
            Return Selected(ids)
        End Function

        ''' <summary>Points along a curve (a line by its ends, other curves in 64 pieces), as it is picked and drawn.</summary>
        Friend Shared Function CurvePoints(ByVal c As Curve) As List(Of Point3d)
            Dim n As Integer = If(TypeOf c Is Line, 1, 64)
            Return Enumerable.Range(0, n + 1).Select(Function(i) c.GetPointAtParameter(c.StartParam + (c.EndParam - c.StartParam) * i / n)).ToList()
        End Function

        ' A curve crosses when one of its sampled points lies inside or one of its pieces cuts an edge; other entities
        ' are taken by their extents rectangle.
        Private Shared Function Crosses(ByVal e As Entity, ByVal poly As List(Of Point3d)) As Boolean
            Dim pts As New List(Of Point3d)
            Try
                If TypeOf e Is Curve Then
                    pts.AddRange(CurvePoints(CType(e, Curve)))
                Else
                    Dim x As Extents3d = e.GeometricExtents
                    pts.AddRange({x.MinPoint, New Point3d(x.MaxPoint.X, x.MinPoint.Y, 0), x.MaxPoint, New Point3d(x.MinPoint.X, x.MaxPoint.Y, 0), x.MinPoint})
                    ' A polygon lying wholly inside the extents crosses them too.
                    If poly.Any(Function(q) q.X >= x.MinPoint.X AndAlso q.X <= x.MaxPoint.X AndAlso q.Y >= x.MinPoint.Y AndAlso q.Y <= x.MaxPoint.Y) Then Return True
                End If
            Catch ex As System.Exception
                Return False
            End Try
            If pts.Any(Function(p) Inside(p, poly)) Then Return True
            For i As Integer = 0 To pts.Count - 2
                For j As Integer = 0 To poly.Count - 1
                    If SegmentsCut(pts(i), pts(i + 1), poly(j), poly((j + 1) Mod poly.Count)) Then Return True
                Next
            Next
            Return False
        End Function

        Private Shared Function Inside(ByVal p As Point3d, ByVal poly As List(Of Point3d)) As Boolean
            Dim inPoly As Boolean = False
            Dim j As Integer = poly.Count - 1
            For i As Integer = 0 To poly.Count - 1
                If (poly(i).Y > p.Y) <> (poly(j).Y > p.Y) AndAlso p.X < (poly(j).X - poly(i).X) * (p.Y - poly(i).Y) / (poly(j).Y - poly(i).Y) + poly(i).X Then inPoly = Not inPoly
                j = i
            Next
            Return inPoly
        End Function

        Private Shared Function SegmentsCut(ByVal a As Point3d, ByVal b As Point3d, ByVal c As Point3d, ByVal d As Point3d) As Boolean
            Dim d1 As Double = (b.X - a.X) * (c.Y - a.Y) - (b.Y - a.Y) * (c.X - a.X)
            Dim d2 As Double = (b.X - a.X) * (d.Y - a.Y) - (b.Y - a.Y) * (d.X - a.X)
            Dim d3 As Double = (d.X - c.X) * (a.Y - c.Y) - (d.Y - c.Y) * (a.X - c.X)
            Dim d4 As Double = (d.X - c.X) * (b.Y - c.Y) - (d.Y - c.Y) * (b.X - c.X)
            Return d1 * d2 <= 0 AndAlso d3 * d4 <= 0
        End Function

        ''' <summary>The last entity added to the current space.</summary>
        Public Function SelectLast() As PromptSelectionResult
            Dim ids As List(Of ObjectId) = SpaceEntities()
            If ids.Count = 0 Then Return New PromptSelectionResult(PromptStatus.Error, Nothing)
            Return Selected(New List(Of ObjectId) From {ids(ids.Count - 1)})
        End Function

        ''' <summary>The objects of the last selection (GetSelection, SelectAll, SelectLast).</summary>
        Public Function SelectPrevious() As PromptSelectionResult
            Dim ids As List(Of ObjectId) = m_previous.Where(Function(i) Not i.IsErased).ToList()
            If ids.Count = 0 Then Return New PromptSelectionResult(PromptStatus.Error, Nothing)
            Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(ids))
        End Function

        ''' <summary>The implied (pickfirst) selection; Error when it is empty.</summary>
        Public Function SelectImplied() As PromptSelectionResult
            Dim ids As List(Of ObjectId) = m_implied.Where(Function(i) Not i.IsErased).ToList()
            If ids.Count = 0 Then Return New PromptSelectionResult(PromptStatus.Error, Nothing)
            Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(ids))
        End Function

        Public Sub SetImpliedSelection(ByVal selectedObjects As ObjectId())
            Dim ids As List(Of ObjectId) = If(selectedObjects, New ObjectId() {}).Distinct().ToList()
            If ids.SequenceEqual(m_implied) Then Return
            m_implied = ids
            m_doc.OnImpliedSelectionChanged()
        End Sub

        ' The selection made (it becomes the previous one); Error when it is empty.
        Private Function Selected(ByVal ids As List(Of ObjectId)) As PromptSelectionResult
            If ids.Count = 0 Then Return New PromptSelectionResult(PromptStatus.Error, Nothing)
            m_previous = New List(Of ObjectId)(ids)
            Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(ids))
        End Function

        Private Function Filtered(ByVal ids As IEnumerable(Of ObjectId), ByVal filter As SelectionFilter) As List(Of ObjectId)
            Dim list As List(Of ObjectId) = ids.Where(Function(i) Not i.IsNull AndAlso Not i.IsErased).ToList()
            If filter Is Nothing OrElse list.Count = 0 Then Return list
            Using tr As Transaction = m_doc.Database.TransactionManager.StartOpenCloseTransaction()
                Return list.Where(Function(i) filter.Matches(tr, i)).ToList()
            End Using
        End Function

        ' Entities of model space (the stand-in's only drawing space).
        Private Function SpaceEntities() As List(Of ObjectId)
            Dim ids As New List(Of ObjectId)
            Dim db As Database = m_doc.Database
            Using tr As Transaction = db.TransactionManager.StartOpenCloseTransaction()
                Dim ms As BlockTableRecord = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead), BlockTableRecord)
                For Each id As ObjectId In ms
                    If Not id.IsErased Then ids.Add(id)
                Next
            End Using
            Return ids
        End Function

        ' Object of the document's database with this handle (hex); Null when there is none or it is erased.
        Private Function IdFromHandle(ByVal hex As String) As ObjectId
            Dim v As Long
            If Not Long.TryParse(hex, NumberStyles.HexNumber, CultureInfo.InvariantCulture, v) Then Return ObjectId.Null
            Dim id As ObjectId = ObjectId.Null
            If Not m_doc.Database.TryGetObjectId(New Handle(v), id) OrElse id.IsErased Then Return ObjectId.Null
            If Not GetType(Entity).IsAssignableFrom(id.ObjectClass.ClrType) Then Return ObjectId.Null
            Return id
        End Function

        ' Where an entity picked by handle was hit: a point on a curve, the insertion point of a block or text.
        Private Function DefaultPickPoint(ByVal id As ObjectId) As Point3d
            Using tr As Transaction = m_doc.Database.TransactionManager.StartOpenCloseTransaction()
                Dim o As DBObject = tr.GetObject(id, OpenMode.ForRead)
                If TypeOf o Is Curve Then Return CType(o, Curve).StartPoint
                If TypeOf o Is BlockReference Then Return CType(o, BlockReference).Position
                If TypeOf o Is DBText Then Return CType(o, DBText).Position
                Try
                    Dim ext As Extents3d = CType(o, Entity).GeometricExtents
                    Return ext.MinPoint + (ext.MinPoint.GetVectorTo(ext.MaxPoint) * 0.5)
                Catch ex As System.Exception
                    Return Point3d.Origin
                End Try
            End Using
        End Function

        ' The entity of the current space nearest to a point (curves by their closest point, others by their extents), at
        ' most 1 unit away.
        Private Function NearestEntity(ByVal pt As Point3d) As ObjectId
            Using tr As Transaction = m_doc.Database.TransactionManager.StartOpenCloseTransaction()
                ' AutoCAD picks within the pickbox, a size in pixels, so the reach depends on the
                ' zoom; here the reach is always 1 drawing unit.
                Return NearestIn(tr, SymbolUtilityServices.GetBlockModelSpaceId(m_doc.Database), pt, 1.0)
            End Using
        End Function

        Private Shared Function NearestIn(ByVal tr As Transaction, ByVal btrId As ObjectId, ByVal pt As Point3d, ByVal maxDist As Double) As ObjectId
            Dim best As ObjectId = ObjectId.Null, bestD As Double = Double.MaxValue
            For Each id As ObjectId In CType(tr.GetObject(btrId, OpenMode.ForRead), BlockTableRecord)
                If id.IsErased Then Continue For
                Dim o As Entity = TryCast(tr.GetObject(id, OpenMode.ForRead), Entity)
                If o Is Nothing Then Continue For
                Dim d As Double
                Try
                    If TypeOf o Is Curve Then
                        d = CType(o, Curve).GetClosestPointTo(pt, False).DistanceTo(pt)
                    Else
                        Dim e As Extents3d = o.GeometricExtents
                        Dim dx As Double = Math.Max(0, Math.Max(e.MinPoint.X - pt.X, pt.X - e.MaxPoint.X))
                        Dim dy As Double = Math.Max(0, Math.Max(e.MinPoint.Y - pt.Y, pt.Y - e.MaxPoint.Y))
                        d = Math.Sqrt(dx * dx + dy * dy)
                    End If
                Catch ex As System.Exception
                    Continue For
                End Try
                If d < bestD Then best = id : bestD = d
            Next
            Return If(bestD <= maxDist, best, ObjectId.Null)
        End Function

#End Region

    End Class

End Namespace
