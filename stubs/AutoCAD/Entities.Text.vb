' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: DBText, MText, attributes): only what the plug-in calls, working in memory.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum TextHorizontalMode
        TextLeft = 0
        TextCenter = 1
        TextRight = 2
        TextAlign = 3
        TextMid = 4
        TextFit = 5
    End Enum

    Public Enum TextVerticalMode
        TextBase = 0
        TextBottom = 1
        TextVerticalMid = 2
        TextTop = 3
    End Enum

    ''' <summary>Single-line text. Left/baseline text is placed by Position; other justifications by AlignmentPoint,
    ''' Position then follows from the text box (as AutoCAD's AdjustAlignment does). The box is estimated: characters
    ''' 0.6 × height wide (times the width factor), from the baseline to the height.</summary>
    <DxfClass("TEXT", "AcDbText")> Public Class DBText
        Inherits Entity

        Friend Const CharWidth As Double = 0.6

        Private m_position, m_alignment As Point3d
        Private m_height As Double
        Private m_rotation As Double
        Private m_text As String = ""
        Private m_widthFactor As Double = 1.0
        Private m_oblique As Double
        Private m_hmode As TextHorizontalMode = TextHorizontalMode.TextLeft
        Private m_vmode As TextVerticalMode = TextVerticalMode.TextBase
        Private m_style As String ' Nothing = not set: the current text style once in a database
        Private m_normal As Vector3d = Vector3d.ZAxis
        Private m_thickness As Double
        Private m_mirror As Integer

        Public Sub New()
        End Sub

        Friend ReadOnly Property IsLeftBase As Boolean
            Get
                Return m_hmode = TextHorizontalMode.TextLeft AndAlso m_vmode = TextVerticalMode.TextBase
            End Get
        End Property

        ''' <summary>Unit direction of the baseline and of the text's "up" in WCS.</summary>
        Private Sub Dirs(ByRef xdir As Vector3d, ByRef ydir As Vector3d)
            xdir = SegMath.OcsDir(m_rotation, m_normal)
            ydir = m_normal.CrossProduct(xdir).GetNormal()
        End Sub

        Friend ReadOnly Property BoxWidth As Double
            Get
                Return PlainLength(m_text) * CharWidth * m_height * m_widthFactor
            End Get
        End Property

        ''' <summary>Number of characters shown (control codes %%d, %%c, %%p count as one, %%u/%%o as none).</summary>
        Friend Shared Function PlainLength(ByVal s As String) As Integer
            If String.IsNullOrEmpty(s) Then Return 0
            Dim n = 0, i = 0
            While i < s.Length
                If i + 2 < s.Length AndAlso s(i) = "%"c AndAlso s(i + 1) = "%"c Then
                    Dim c = Char.ToLowerInvariant(s(i + 2))
                    If c <> "u"c AndAlso c <> "o"c AndAlso c <> "k"c Then n += 1
                    i += 3
                Else
                    n += 1 : i += 1
                End If
            End While
            Return n
        End Function

        ''' <summary>Position computed from the alignment point for justified text.</summary>
        Private Function JustifiedPosition() As Point3d
            Dim xd, yd As Vector3d
            Dim w = BoxWidth
            Select Case m_hmode
                Case TextHorizontalMode.TextAlign, TextHorizontalMode.TextFit
                    Return m_position
            End Select
            Dim dx As Double = 0, dy As Double = 0
            Select Case m_hmode
                Case TextHorizontalMode.TextCenter : dx = w / 2
                Case TextHorizontalMode.TextRight : dx = w
                Case TextHorizontalMode.TextMid : dx = w / 2
            End Select
            If m_hmode = TextHorizontalMode.TextMid Then
                dy = m_height / 2
            Else
                Select Case m_vmode
                    Case TextVerticalMode.TextBottom : dy = -0.2 * m_height
                    Case TextVerticalMode.TextVerticalMid : dy = m_height / 2
                    Case TextVerticalMode.TextTop : dy = m_height
                End Select
            End If
            Dirs(xd, yd)
            Return m_alignment - xd * dx - yd * dy
        End Function

        Public Property Position As Point3d
            Get
                Return If(IsLeftBase, m_position, JustifiedPosition())
            End Get
            Set(ByVal value As Point3d)
                AssertWriteEnabled()
                m_position = value
            End Set
        End Property

        Public Property AlignmentPoint As Point3d
            Get
                Return If(IsLeftBase, m_position, m_alignment)
            End Get
            Set(ByVal value As Point3d)
                AssertWriteEnabled()
                m_alignment = value
                If m_hmode = TextHorizontalMode.TextAlign OrElse m_hmode = TextHorizontalMode.TextFit Then AdjustAlignedFit()
            End Set
        End Property

        ''' <summary>Aligned/fit text between Position and AlignmentPoint: rotation follows; height (aligned) or width factor (fit) too.</summary>
        Private Sub AdjustAlignedFit()
            Dim d As Vector3d = m_alignment - m_position
            If d.Length < 0.000000000001 Then Return
            m_rotation = SegMath.OcsAngle2Pi(d, m_normal)
            Dim n = PlainLength(m_text)
            If n = 0 Then Return
            If m_hmode = TextHorizontalMode.TextAlign Then
                m_height = d.Length / (n * CharWidth * m_widthFactor)
            Else
                m_widthFactor = d.Length / (n * CharWidth * m_height)
            End If
        End Sub

        ''' <summary>Brings Position in line with the alignment point (the position is always derived here).</summary>
        Public Sub AdjustAlignment(ByVal alignmentDatabase As Database)
            ' The database argument is ignored in this stub. AutoCAD uses it to look up the text
            ' style when the text is not in a database, but here the text box always comes from
            ' the fixed character-width estimate, whatever the style.
            If Not IsLeftBase Then
                AssertWriteEnabled()
                If m_hmode = TextHorizontalMode.TextAlign OrElse m_hmode = TextHorizontalMode.TextFit Then AdjustAlignedFit() Else m_position = JustifiedPosition()
            End If
        End Sub

        Public Property Height As Double
            Get
                Return m_height
            End Get
            Set(ByVal value As Double)
                If value <= 0 Then Throw New Exception(ErrorStatus.InvalidInput)
                AssertWriteEnabled()
                m_height = value
            End Set
        End Property

        Public Property Rotation As Double
            Get
                Return m_rotation
            End Get
            Set(ByVal value As Double)
                AssertWriteEnabled()
                m_rotation = value
            End Set
        End Property

        Public Property TextString As String
            Get
                Return m_text
            End Get
            Set(ByVal value As String)
                AssertWriteEnabled()
                m_text = If(value, "")
            End Set
        End Property

        Public Property WidthFactor As Double
            Get
                Return m_widthFactor
            End Get
            Set(ByVal value As Double)
                If value <= 0 Then Throw New Exception(ErrorStatus.InvalidInput)
                AssertWriteEnabled()
                m_widthFactor = value
            End Set
        End Property

        Public Property Oblique As Double
            Get
                Return m_oblique
            End Get
            Set(ByVal value As Double)
                AssertWriteEnabled()
                m_oblique = value
            End Set
        End Property

        Public Property HorizontalMode As TextHorizontalMode
            Get
                Return m_hmode
            End Get
            Set(ByVal value As TextHorizontalMode)
                AssertWriteEnabled()
                m_hmode = value
            End Set
        End Property

        Public Property VerticalMode As TextVerticalMode
            Get
                Return m_vmode
            End Get
            Set(ByVal value As TextVerticalMode)
                AssertWriteEnabled()
                m_vmode = value
            End Set
        End Property

        Public Property Normal As Vector3d
            Get
                Return m_normal
            End Get
            Set(ByVal value As Vector3d)
                AssertWriteEnabled()
                m_normal = value.GetNormal()
            End Set
        End Property

        Public Property TextStyleId As ObjectId
            Get
                Return StyleIdOf(Me, m_style)
            End Get
            Set(ByVal value As ObjectId)
                m_style = RecordName(value)
            End Set
        End Property

        ''' <summary>Id of the text style of a text entity (not set: the database's current one); Null without a database.</summary>
        Friend Shared Function StyleIdOf(ByVal e As Entity, ByVal style As String) As ObjectId
            Dim db = e.NameDb
            If db Is Nothing Then Return ObjectId.Null
            e.ResolveDefaults() ' a style not set yet becomes the current one, as looked up below
            Return EntTables.IdOf(db.TextStyleTableId, If(style, CurrentName(db.Textstyle, "Standard")))
        End Function

        Friend Overrides Sub ResolveMoreDefaults(ByVal db As Database)
            If m_style Is Nothing Then m_style = CurrentName(db.Textstyle, "Standard")
        End Sub

        ''' <summary>Corners of the text box.</summary>
        Protected Friend Overrides Function ExtentPoints() As List(Of Point3d)
            Dim xd, yd As Vector3d
            Dirs(xd, yd)
            Dim p = Position
            Dim w = BoxWidth
            If w = 0 Then Return New List(Of Point3d) From {p}
            Dim sh = Math.Tan(m_oblique) * m_height
            Return New List(Of Point3d) From {p, p + xd * w, p + yd * m_height + xd * sh, p + xd * (w + sh) + yd * m_height}
        End Function

        Friend Overrides Function OutlineSegs() As List(Of Seg)
            Dim pts = ExtentPoints()
            Dim r As New List(Of Seg)
            If pts.Count < 4 Then Return r
            r.Add(Seg.Line(pts(0), pts(1))) : r.Add(Seg.Line(pts(1), pts(3)))
            r.Add(Seg.Line(pts(3), pts(2))) : r.Add(Seg.Line(pts(2), pts(0)))
            Return r
        End Function

        Friend Overrides Sub TransformCore(ByVal m As Matrix3d)
            Dim xd, yd As Vector3d
            Dirs(xd, yd)
            Dim x2 = xd.TransformBy(m), y2 = yd.TransformBy(m)
            Dim n2 = x2.CrossProduct(y2)
            If n2.Length < 0.000000000001 Then Throw New Exception(ErrorStatus.InvalidInput)
            m_position = Position.TransformBy(m)
            m_alignment = m_alignment.TransformBy(m)
            m_normal = n2.GetNormal()
            m_rotation = SegMath.OcsAngle2Pi(x2, m_normal)
            Dim hs = y2.Length
            m_height *= hs
            If hs > 0 Then m_widthFactor *= x2.Length / hs
        End Sub

        Public Overrides Sub GetStretchPoints(ByVal stretchPoints As Point3dCollection)
            stretchPoints.Add(Position)
        End Sub

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(100, "AcDbText")
            If m_thickness <> 0 Then w.Write(39, m_thickness)
            w.Write(10, SegMath.WcsToOcs(Position, m_normal))
            w.Write(40, m_height)
            w.Write(1, m_text)
            If m_rotation <> 0 Then w.Write(50, m_rotation * 180 / Math.PI)
            If m_widthFactor <> 1 Then w.Write(41, m_widthFactor)
            If m_oblique <> 0 Then w.Write(51, m_oblique * 180 / Math.PI)
            w.Write(7, If(m_style, "Standard"))
            If m_mirror <> 0 Then w.Write(71, m_mirror)
            If m_hmode <> TextHorizontalMode.TextLeft Then w.Write(72, CInt(m_hmode))
            If Not IsLeftBase Then w.Write(11, SegMath.WcsToOcs(m_alignment, m_normal))
            If m_normal <> Vector3d.ZAxis Then w.Write(210, m_normal)
            DxfOutTail(w)
        End Sub

        ''' <summary>Codes after the common text codes (TEXT: second AcDbText part with the vertical mode).</summary>
        Friend Overridable Sub DxfOutTail(ByVal w As DxfWriter)
            w.Write(100, "AcDbText")
            If m_vmode <> TextVerticalMode.TextBase Then w.Write(73, CInt(m_vmode))
        End Sub

        Private m_ocsPos, m_ocsAlign As Point3d

        ''' <summary>Reads a text code; False when the code is not one of the text's.</summary>
        Friend Function ReadTextCode(ByVal code As Integer, ByVal value As String) As Boolean
            Dim d = DxfWriter.ToDouble(value)
            Select Case code
                Case 10, 20, 30 : m_ocsPos = DxfCoord(m_ocsPos, code, d)
                Case 11, 21, 31 : m_ocsAlign = DxfCoord(m_ocsAlign, code, d)
                Case 40 : m_height = d
                Case 1 : m_text = value
                Case 50 : m_rotation = d * Math.PI / 180
                Case 41 : m_widthFactor = d
                Case 51 : m_oblique = d * Math.PI / 180
                Case 7 : m_style = value
                Case 71 : m_mirror = DxfWriter.ToInt(value)
                Case 72 : m_hmode = CType(DxfWriter.ToInt(value), TextHorizontalMode)
                Case 39 : m_thickness = d
                Case 210, 220, 230 : m_normal = DxfCoord(m_normal, code, d)
                Case Else : Return False
            End Select
            Return True
        End Function

        Friend Sub SetVerticalFromDxf(ByVal value As String)
            m_vmode = CType(DxfWriter.ToInt(value), TextVerticalMode)
        End Sub

        ''' <summary>Codes of attributes and attribute definitions: tag, flags (1 invisible, 2 constant), vertical mode.</summary>
        Friend Sub WriteAttributeCodes(ByVal w As DxfWriter, ByVal tag As String, ByVal invisible As Boolean, ByVal constant As Boolean)
            w.Write(2, tag)
            w.Write(70, If(invisible, 1, 0) Or If(constant, 2, 0))
            If m_vmode <> TextVerticalMode.TextBase Then w.Write(74, CInt(m_vmode))
        End Sub

        ''' <summary>Reads one of those codes (73 is passed over there); False for other codes.</summary>
        Friend Function ReadAttributeCode(ByVal code As Integer, ByVal value As String, ByRef tag As String, ByRef invisible As Boolean, ByRef constant As Boolean) As Boolean
            Select Case code
                Case 2 : tag = value
                Case 70
                    Dim f = DxfWriter.ToInt(value)
                    invisible = (f And 1) <> 0 : constant = (f And 2) <> 0
                Case 74 : SetVerticalFromDxf(value)
                Case 73
                Case Else : Return False
            End Select
            Return True
        End Function

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            If code = 73 Then
                SetVerticalFromDxf(value)
            ElseIf Not ReadTextCode(code, value) Then
                MyBase.DxfIn(code, value)
            End If
        End Sub

        Protected Friend Overrides Sub DxfInDone()
            MyBase.DxfInDone()
            If m_style Is Nothing Then m_style = "Standard"
            m_normal = m_normal.GetNormal()
            m_position = SegMath.OcsToWcs(m_ocsPos.X, m_ocsPos.Y, m_ocsPos.Z, m_normal)
            m_alignment = SegMath.OcsToWcs(m_ocsAlign.X, m_ocsAlign.Y, m_ocsAlign.Z, m_normal)
        End Sub

        ''' <summary>Copies the text properties (used for attributes made from definitions).</summary>
        Friend Sub CopyTextFrom(ByVal t As DBText)
            m_position = t.m_position : m_alignment = t.m_alignment : m_height = t.m_height : m_rotation = t.m_rotation
            m_text = t.m_text : m_widthFactor = t.m_widthFactor : m_oblique = t.m_oblique : m_hmode = t.m_hmode
            m_vmode = t.m_vmode : m_style = t.m_style : m_normal = t.m_normal : m_thickness = t.m_thickness : m_mirror = t.m_mirror
        End Sub

    End Class

    ''' <summary>Multi-line text at Location; lines split at "\P" or line breaks. Box estimated like DBText.</summary>
    <DxfClass("MTEXT")> Public Class MText
        Inherits Entity

        Private m_location As Point3d
        Private m_height As Double
        Private m_width As Double
        Private m_rotation As Double
        Private m_contents As String = ""
        Private m_attachment As Integer = 1
        Private m_style As String ' Nothing = not set: the current text style once in a database
        Private m_normal As Vector3d = Vector3d.ZAxis
        Private m_lineSpacing As Double = 1.0

        Public Sub New()
        End Sub

        Public Property Location As Point3d
            Get
                Return m_location
            End Get
            Set(ByVal value As Point3d)
                AssertWriteEnabled()
                m_location = value
            End Set
        End Property

        Public Property TextHeight As Double
            Get
                Return m_height
            End Get
            Set(ByVal value As Double)
                If value <= 0 Then Throw New Exception(ErrorStatus.InvalidInput)
                AssertWriteEnabled()
                m_height = value
            End Set
        End Property

        Public Property Rotation As Double
            Get
                Return m_rotation
            End Get
            Set(ByVal value As Double)
                AssertWriteEnabled()
                m_rotation = value
            End Set
        End Property

        ''' <summary>The text with its format codes.</summary>
        Public Property Contents As String
            Get
                Return m_contents
            End Get
            Set(ByVal value As String)
                AssertWriteEnabled()
                m_contents = If(value, "")
            End Set
        End Property

        ''' <summary>The text without format codes, lines separated by CR LF.</summary>
        Public ReadOnly Property Text As String
            Get
                Return String.Join(vbCrLf, PlainLines())
            End Get
        End Property

        Public Property Normal As Vector3d
            Get
                Return m_normal
            End Get
            Set(ByVal value As Vector3d)
                AssertWriteEnabled()
                m_normal = value.GetNormal()
            End Set
        End Property

        Public Property TextStyleId As ObjectId
            Get
                Return DBText.StyleIdOf(Me, m_style)
            End Get
            Set(ByVal value As ObjectId)
                m_style = RecordName(value)
            End Set
        End Property

        Friend Overrides Sub ResolveMoreDefaults(ByVal db As Database)
            If m_style Is Nothing Then m_style = CurrentName(db.Textstyle, "Standard")
        End Sub

        ''' <summary>Lines of plain text: \P breaks lines, {…} groups and \X…; codes are dropped, \\ \{ \} kept as characters.</summary>
        Friend Function PlainLines() As List(Of String)
            Dim lines As New List(Of String)
            Dim sb As New System.Text.StringBuilder()
            Dim s = m_contents.Replace(vbCrLf, "\P").Replace(vbLf, "\P")
            Dim i = 0
            While i < s.Length
                Dim c = s(i)
                If c = "\"c AndAlso i + 1 < s.Length Then
                    Dim k = s(i + 1)
                    Select Case k
                        Case "P"c : lines.Add(sb.ToString()) : sb.Clear() : i += 2
                        Case "\"c, "{"c, "}"c : sb.Append(k) : i += 2
                        Case "~"c : sb.Append(" "c) : i += 2
                        Case "L"c, "l"c, "O"c, "o"c, "K"c, "k"c : i += 2
                        Case Else
                            Dim j = s.IndexOf(";"c, i)
                            i = If(j < 0, s.Length, j + 1)
                    End Select
                ElseIf c = "{"c OrElse c = "}"c Then
                    i += 1
                Else
                    sb.Append(c) : i += 1
                End If
            End While
            lines.Add(sb.ToString())
            Return lines
        End Function

        Protected Friend Overrides Function ExtentPoints() As List(Of Point3d)
            Dim lines = PlainLines()
            Dim w As Double = 0
            For Each l In lines
                w = Math.Max(w, DBText.PlainLength(l) * DBText.CharWidth * m_height)
            Next
            Dim h = m_height * (1 + (lines.Count - 1) * 1.6666666666666667 * m_lineSpacing)
            ' attachment 1..9: top/middle/bottom × left/center/right
            Dim col = (m_attachment - 1) Mod 3, row = (m_attachment - 1) \ 3
            Dim x0 = -w * col / 2, y0 = -h + h * row / 2
            Dim xd = SegMath.OcsDir(m_rotation, m_normal)
            Dim yd = m_normal.CrossProduct(xd).GetNormal()
            Dim p0 = m_location + xd * x0 + yd * y0
            Return New List(Of Point3d) From {p0, p0 + xd * w, p0 + yd * h, p0 + xd * w + yd * h}
        End Function

        Friend Overrides Sub TransformCore(ByVal m As Matrix3d)
            Dim xd = SegMath.OcsDir(m_rotation, m_normal)
            Dim yd = m_normal.CrossProduct(xd).GetNormal()
            Dim x2 = xd.TransformBy(m), y2 = yd.TransformBy(m)
            m_location = m_location.TransformBy(m)
            m_normal = x2.CrossProduct(y2).GetNormal()
            m_rotation = SegMath.OcsAngle2Pi(x2, m_normal)
            m_height *= y2.Length
            m_width *= x2.Length
        End Sub

        Public Overrides Sub GetStretchPoints(ByVal stretchPoints As Point3dCollection)
            stretchPoints.Add(m_location)
        End Sub

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(100, "AcDbMText")
            w.Write(10, m_location)
            w.Write(40, m_height)
            w.Write(41, m_width)
            w.Write(71, m_attachment)
            ' This stub keeps no drawing direction. Code 72 is always written as 5 (by style) and
            ' is passed over in DxfIn, whereas AutoCAD writes the text's own direction.
            w.Write(72, 5)
            Dim s = m_contents
            While s.Length > 250
                w.Write(3, s.Substring(0, 250))
                s = s.Substring(250)
            End While
            w.Write(1, s)
            w.Write(7, If(m_style, "Standard"))
            If m_normal <> Vector3d.ZAxis Then w.Write(210, m_normal)
            w.Write(11, SegMath.OcsDir(m_rotation, m_normal))
            If m_lineSpacing <> 1 Then w.Write(44, m_lineSpacing)
        End Sub

        Private m_xdir As Vector3d

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            Select Case code
                Case 10, 20, 30 : m_location = DxfCoord(m_location, code, d)
                Case 40 : m_height = d
                Case 41 : m_width = d
                Case 44 : m_lineSpacing = d
                Case 71 : m_attachment = DxfWriter.ToInt(value)
                Case 3 : m_contents &= value
                Case 1 : m_contents &= value
                Case 7 : m_style = value
                Case 50 : m_rotation = d * Math.PI / 180
                Case 11, 21, 31 : m_xdir = DxfCoord(m_xdir, code, d)
                Case 210, 220, 230 : m_normal = DxfCoord(m_normal, code, d)
                Case 72, 73
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

        Protected Friend Overrides Sub DxfInDone()
            MyBase.DxfInDone()
            If m_style Is Nothing Then m_style = "Standard"
            m_normal = m_normal.GetNormal()
            If m_xdir.Length > 0 Then
                m_rotation = SegMath.OcsAngle2Pi(m_xdir, m_normal)
            End If
        End Sub

    End Class

    ''' <summary>Attribute of a block reference: a text with a tag, owned by the reference.</summary>
    <DxfClass("ATTRIB", "AcDbAttribute")> Public Class AttributeReference
        Inherits DBText

        Private m_tag As String = ""
        Private m_invisible As Boolean
        Private m_constant As Boolean
        Private m_isMText As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal position As Point3d, ByVal text As String, ByVal tag As String, ByVal style As ObjectId)
            Me.Position = position
            TextString = text
            m_tag = If(tag, "").ToUpperInvariant()
            If Not style.IsNull Then TextStyleId = style
        End Sub

        Public Property Tag As String
            Get
                Return m_tag
            End Get
            Set(ByVal value As String)
                AssertWriteEnabled()
                m_tag = If(value, "").ToUpperInvariant()
            End Set
        End Property

        Public Property Invisible As Boolean
            Get
                Return m_invisible
            End Get
            Set(ByVal value As Boolean)
                AssertWriteEnabled()
                m_invisible = value
            End Set
        End Property

        Public ReadOnly Property IsMTextAttribute As Boolean
            Get
                Return m_isMText
            End Get
        End Property

        ''' <summary>The attribute's text as an MText (same place, height, rotation and text).</summary>
        Public ReadOnly Property MTextAttribute As MText
            Get
                Dim mt As New MText()
                mt.SetPropertiesFrom(Me)
                mt.Location = Position
                mt.TextHeight = Height
                mt.Rotation = Rotation
                mt.Normal = Normal
                mt.Contents = TextString.Replace(vbCrLf, "\P").Replace(vbLf, "\P")
                Return mt
            End Get
        End Property

        ''' <summary>Brings the multi-line form in line with TextString (the MText is always derived here).</summary>
        Public Sub UpdateMTextAttribute()
        End Sub

        ''' <summary>Takes tag, text, properties and place of a definition, placed by the reference's transform.</summary>
        Public Sub SetAttributeFromBlock(ByVal attributeDefinition As AttributeDefinition, ByVal blockTransform As Matrix3d)
            AssertWriteEnabled()
            CopyTextFrom(attributeDefinition)
            SetPropertiesFrom(attributeDefinition)
            m_tag = attributeDefinition.Tag
            m_invisible = attributeDefinition.Invisible
            m_constant = attributeDefinition.Constant
            m_isMText = False ' definitions here are never multi-line
            TransformCore(blockTransform)
        End Sub

        Friend Overrides Sub DxfOutTail(ByVal w As DxfWriter)
            w.Write(100, "AcDbAttribute")
            WriteAttributeCodes(w, m_tag, m_invisible, m_constant)
            If m_isMText Then w.Write(71, 4)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            If code = 71 Then
                m_isMText = (DxfWriter.ToInt(value) And 4) <> 0
            ElseIf Not ReadAttributeCode(code, value, m_tag, m_invisible, m_constant) Then
                MyBase.DxfIn(code, value)
            End If
        End Sub

    End Class

    ''' <summary>Attribute definition in a block: tag, prompt, default text.</summary>
    <DxfClass("ATTDEF", "AcDbAttributeDefinition")> Public Class AttributeDefinition
        Inherits DBText

        Private m_tag As String = ""
        Private m_prompt As String = ""
        Private m_invisible As Boolean
        Private m_constant As Boolean

        Public Sub New()
        End Sub

        Public Property Tag As String
            Get
                Return m_tag
            End Get
            Set(ByVal value As String)
                AssertWriteEnabled()
                m_tag = If(value, "").ToUpperInvariant()
            End Set
        End Property

        Public Property Invisible As Boolean
            Get
                Return m_invisible
            End Get
            Set(ByVal value As Boolean)
                AssertWriteEnabled()
                m_invisible = value
            End Set
        End Property

        Public ReadOnly Property Constant As Boolean
            Get
                Return m_constant
            End Get
        End Property

        Friend Overrides Sub DxfOutTail(ByVal w As DxfWriter)
            w.Write(100, "AcDbAttributeDefinition")
            w.Write(3, m_prompt)
            WriteAttributeCodes(w, m_tag, m_invisible, m_constant)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            If code = 3 Then
                m_prompt = value
            ElseIf Not ReadAttributeCode(code, value, m_tag, m_invisible, m_constant) Then
                MyBase.DxfIn(code, value)
            End If
        End Sub

    End Class

End Namespace
