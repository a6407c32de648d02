' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: DBPoint, Hatch, dimensions, Face, Viewport, Spline, Region): only what the plug-in calls, working in memory.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    <DxfClass("POINT", "AcDbPoint")> Public Class DBPoint
        Inherits Entity

        Private m_position As Point3d
        Private m_normal As Vector3d = Vector3d.ZAxis

        Public Sub New()
        End Sub

        Public Sub New(ByVal position As Point3d)
            m_position = position
        End Sub

        Public Property Position As Point3d
            Get
                Return m_position
            End Get
            Set(ByVal value As Point3d)
                AssertWriteEnabled()
                m_position = value
            End Set
        End Property

        Protected Friend Overrides Function ExtentPoints() As List(Of Point3d)
            Return New List(Of Point3d) From {m_position}
        End Function

        Friend Overrides Sub TransformCore(ByVal m As Matrix3d)
            m_position = m_position.TransformBy(m)
            m_normal = m_normal.TransformBy(m).GetNormal()
        End Sub

        Public Overrides Sub GetStretchPoints(ByVal stretchPoints As Point3dCollection)
            stretchPoints.Add(m_position)
        End Sub

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(100, "AcDbPoint")
            w.Write(10, m_position)
            If m_normal <> Vector3d.ZAxis Then w.Write(210, m_normal)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            Select Case code
                Case 10, 20, 30 : m_position = DxfCoord(m_position, code, d)
                Case 210, 220, 230 : m_normal = DxfCoord(m_normal, code, d)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub
    End Class

    Public Enum HatchPatternType
        PreDefined = 1
        CustomDefined = 2
    End Enum

    Public Enum HatchStyle
        Normal = 0
    End Enum

    <Flags> Public Enum HatchLoopTypes
        [Default] = 0
        Polyline = 2
        Outermost = 16
    End Enum

    ''' <summary>One boundary of a hatch, kept as a closed outline of vertices with bulges (OCS of the hatch).</summary>
    Friend Structure HatchLoopData
        Friend LoopType As Integer
        Friend Points As List(Of Point2d)
        Friend Bulges As List(Of Double)
        Friend Sources As List(Of ObjectId)

        ''' <summary>A loop of the type without vertices yet.</summary>
        Friend Shared Function Empty(ByVal loopType As Integer) As HatchLoopData
            Return New HatchLoopData With {.LoopType = loopType, .Points = New List(Of Point2d), .Bulges = New List(Of Double), .Sources = New List(Of ObjectId)}
        End Function
    End Structure

    ''' <summary>Hatch (fill) with boundary loops; loops from curves are taken over as their outlines.</summary>
    <DxfClass("HATCH")> Public Class Hatch
        Inherits Entity

        Private m_patternType As HatchPatternType = HatchPatternType.PreDefined
        Private m_patternName As String = ""
        Private m_style As HatchStyle = HatchStyle.Normal
        Private m_associative As Boolean
        Private m_elevation As Double
        Private m_normal As Vector3d = Vector3d.ZAxis
        Private m_patternAngle As Double
        Private m_patternScale As Double = 1
        Private m_loops As New List(Of HatchLoopData)

        Public Sub New()
        End Sub

        Public Sub SetHatchPattern(ByVal patType As HatchPatternType, ByVal patName As String)
            AssertWriteEnabled()
            m_patternType = patType
            m_patternName = If(patName, "")
        End Sub

        Public ReadOnly Property PatternName As String
            Get
                Return m_patternName
            End Get
        End Property

        Public ReadOnly Property IsSolidFill As Boolean
            Get
                Return String.Equals(m_patternName, "SOLID", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        Public Property HatchStyle As HatchStyle
            Get
                Return m_style
            End Get
            Set(ByVal value As HatchStyle)
                AssertWriteEnabled()
                m_style = value
            End Set
        End Property

        Public Property Associative As Boolean
            Get
                Return m_associative
            End Get
            Set(ByVal value As Boolean)
                AssertWriteEnabled()
                m_associative = value
            End Set
        End Property

        ''' <summary>Loop from curves given by id (each curve's outline; open curves are closed by a straight line).</summary>
        Public Sub AppendLoop(ByVal loopType As HatchLoopTypes, ByVal dbObjIds As ObjectIdCollection)
            AssertWriteEnabled()
            Dim lp = HatchLoopData.Empty(CInt(loopType))
            For Each id As ObjectId In dbObjIds
                Dim c = TryCast(id.Target, Curve)
                If c Is Nothing Then Throw New Exception(ErrorStatus.InvalidInput)
                ' Unlike AutoCAD, which keeps a loop built from non-polyline curves as edges of
                ' their own kind (line, circular arc, elliptical arc, spline), this stub flattens
                ' every curve into polyline vertices with bulges, taken from whatever segments the
                ' stub's Curve.Segs returns.
                For Each s In c.Segs()
                    Dim o = SegMath.WcsToOcs(s.P0, m_normal)
                    lp.Points.Add(New Point2d(o.X, o.Y))
                    lp.Bulges.Add(s.Bulge(m_normal))
                    m_elevation = o.Z
                Next
                lp.Sources.Add(id)
            Next
            If lp.Points.Count = 0 Then Throw New Exception(ErrorStatus.InvalidInput)
            m_loops.Add(lp)
        End Sub

        ''' <summary>Loop from vertices and bulges (OCS of the hatch).</summary>
        Public Sub AppendLoop(ByVal loopType As HatchLoopTypes, ByVal vertices As Point2dCollection, ByVal bulges As DoubleCollection)
            AssertWriteEnabled()
            Dim lp = HatchLoopData.Empty(CInt(loopType) Or CInt(HatchLoopTypes.Polyline))
            For i As Integer = 0 To vertices.Count - 1
                ' a last vertex repeating the first only closes the loop
                If i = vertices.Count - 1 AndAlso i > 0 AndAlso vertices(i) = vertices(0) Then Exit For
                lp.Points.Add(vertices(i))
                lp.Bulges.Add(If(bulges IsNot Nothing AndAlso i < bulges.Count, bulges(i), 0.0))
            Next
            If lp.Points.Count = 0 Then Throw New Exception(ErrorStatus.InvalidInput)
            m_loops.Add(lp)
        End Sub

        ''' <summary>Computes the fill (here: nothing to compute, the outline is the loops).</summary>
        Public Sub EvaluateHatch(ByVal underEstimateNumLines As Boolean)
            ' The underEstimateNumLines argument is ignored here. Unlike AutoCAD, which builds the
            ' pattern lines or solid fill from the loops at this call, the stub generates nothing
            ' and only rejects a hatch with no loops.
            If m_loops.Count = 0 Then Throw New Exception(ErrorStatus.InvalidInput)
        End Sub

        Friend Overrides Function OutlineSegs() As List(Of Seg)
            Dim r As New List(Of Seg)
            For Each lp In m_loops
                Dim n = lp.Points.Count
                For i As Integer = 0 To n - 1
                    Dim a = lp.Points(i), b = lp.Points((i + 1) Mod n)
                    r.Add(Seg.FromBulge(SegMath.OcsToWcs(a.X, a.Y, m_elevation, m_normal), SegMath.OcsToWcs(b.X, b.Y, m_elevation, m_normal), lp.Bulges(i), m_normal))
                Next
            Next
            Return r
        End Function

        Protected Friend Overrides Function ExtentPoints() As List(Of Point3d)
            Return SegMath.ExtentPointsOf(OutlineSegs())
        End Function

        Friend Overrides Sub TransformCore(ByVal m As Matrix3d)
            Dim u, v, w As Vector3d
            SegMath.Axes(m_normal, u, v, w)
            Dim n2 = u.TransformBy(m).CrossProduct(v.TransformBy(m)).GetNormal()
            Dim mirrored = n2.DotProduct(w.TransformBy(m)) < 0
            If mirrored Then n2 = -n2
            Dim loops As New List(Of HatchLoopData)
            For Each lp In m_loops
                Dim nl = HatchLoopData.Empty(lp.LoopType)
                nl.Sources.AddRange(lp.Sources)
                For i As Integer = 0 To lp.Points.Count - 1
                    Dim o = SegMath.WcsToOcs(SegMath.OcsToWcs(lp.Points(i).X, lp.Points(i).Y, m_elevation, m_normal).TransformBy(m), n2)
                    nl.Points.Add(New Point2d(o.X, o.Y))
                    nl.Bulges.Add(If(mirrored, -lp.Bulges(i), lp.Bulges(i)))
                    If i = 0 Then m_elevation = o.Z
                Next
                loops.Add(nl)
            Next
            m_loops = loops
            m_normal = n2
        End Sub

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(100, "AcDbHatch")
            w.Write(10, New Point3d(0, 0, m_elevation))
            w.Write(210, m_normal)
            w.Write(2, m_patternName)
            w.Write(70, If(IsSolidFill, 1, 0))
            w.Write(71, If(m_associative, 1, 0))
            w.Write(91, m_loops.Count)
            For Each lp In m_loops
                w.Write(92, lp.LoopType Or CInt(HatchLoopTypes.Polyline))
                Dim hasBulge = lp.Bulges.Exists(Function(b) b <> 0)
                w.Write(72, If(hasBulge, 1, 0))
                w.Write(73, 1)
                w.Write(93, lp.Points.Count)
                For i As Integer = 0 To lp.Points.Count - 1
                    w.Write(10, lp.Points(i))
                    If hasBulge Then w.Write(42, lp.Bulges(i))
                Next
                w.Write(97, If(m_associative, lp.Sources.Count, 0))
                If m_associative Then
                    For Each sid In lp.Sources
                        w.Write(330, sid)
                    Next
                End If
            Next
            w.Write(75, CInt(m_style))
            w.Write(76, CInt(m_patternType))
            If Not IsSolidFill Then
                w.Write(52, m_patternAngle * 180 / Math.PI)
                w.Write(41, m_patternScale)
                w.Write(77, 0)
                w.Write(78, 0)
            End If
            w.Write(98, 0)
        End Sub

        ' reading state: inside a loop's vertices
        <NotUndone> Private m_readLoop As Integer = -1

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            If m_readLoop >= 0 Then
                Dim lp = m_loops(m_readLoop)
                Select Case code
                    Case 10 : lp.Points.Add(New Point2d(d, 0)) : lp.Bulges.Add(0) : Return
                    Case 20
                        Dim k = lp.Points.Count - 1
                        If k >= 0 Then lp.Points(k) = New Point2d(lp.Points(k).X, d)
                        Return
                    Case 42
                        If lp.Bulges.Count > 0 Then lp.Bulges(lp.Bulges.Count - 1) = d
                        Return
                    Case 72, 73, 93 : Return
                    Case 330 : lp.Sources.Add(DxfId(value)) : Return
                    Case 97 : Return
                    Case 92
                    Case Else : m_readLoop = -1
                End Select
            End If
            Select Case code
                Case 30 : m_elevation = d
                Case 10, 20, 91, 77, 78, 98
                Case 2 : m_patternName = value
                Case 71 : m_associative = DxfWriter.ToInt(value) <> 0
                Case 70
                Case 75 : m_style = CType(DxfWriter.ToInt(value), HatchStyle)
                Case 76 : m_patternType = CType(DxfWriter.ToInt(value), HatchPatternType)
                Case 52 : m_patternAngle = d * Math.PI / 180
                Case 41 : m_patternScale = d
                Case 92
                    m_loops.Add(HatchLoopData.Empty(DxfWriter.ToInt(value)))
                    m_readLoop = m_loops.Count - 1
                Case 210, 220, 230 : m_normal = DxfCoord(m_normal, code, d)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

        Protected Friend Overrides Sub DxfInDone()
            MyBase.DxfInDone()
            m_readLoop = -1
            m_normal = m_normal.GetNormal()
        End Sub

    End Class

    ''' <summary>Base of the dimensions: style, text override, text position and rotation, the DIMSCALE/DIMTXT
    ''' overrides (taken from the style when not overridden).</summary>
    Public MustInherit Class Dimension
        Inherits Entity

        Private m_style As String = ""
        Private m_text As String = ""
        Private m_textPos As Point3d
        Private m_textRotation As Double
        Private m_dimscale As Double = Double.NaN
        Private m_dimtxt As Double = Double.NaN
        Private m_normal As Vector3d = Vector3d.ZAxis
        Private m_blockName As String = ""

        Friend Sub New()
        End Sub

        Friend Sub InitStyle(ByVal styleId As ObjectId)
            Dim r = TryCast(styleId.Target, SymbolTableRecord)
            If r IsNot Nothing Then m_style = r.Name
        End Sub

        Public Property DimensionStyle As ObjectId
            Get
                Return EntTables.IdOf(If(NameDb?.DimStyleTableId, ObjectId.Null), m_style)
            End Get
            Set(ByVal value As ObjectId)
                ' Unlike the other setters here and unlike AutoCAD, this setter skips
                ' AssertWriteEnabled, so it also changes a dimension that is open only for read.
                m_style = RecordName(value)
            End Set
        End Property

        Public ReadOnly Property DimensionStyleName As String
            Get
                Return m_style
            End Get
        End Property

        ''' <summary>Text override ("" = the measurement, "&lt;&gt;" stands for it).</summary>
        Public Property DimensionText As String
            Get
                Return m_text
            End Get
            Set(ByVal value As String)
                AssertWriteEnabled()
                m_text = If(value, "")
            End Set
        End Property

        Public Property TextPosition As Point3d
            Get
                Return m_textPos
            End Get
            Set(ByVal value As Point3d)
                AssertWriteEnabled()
                m_textPos = value
            End Set
        End Property

        Public Property TextRotation As Double
            Get
                Return m_textRotation
            End Get
            Set(ByVal value As Double)
                AssertWriteEnabled()
                m_textRotation = value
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

        ''' <summary>Overall scale: the override, else the style's DIMSCALE.</summary>
        Public Property Dimscale As Double
            Get
                If Not Double.IsNaN(m_dimscale) Then Return m_dimscale
                Dim r = TryCast(DimensionStyle.Target, DimStyleTableRecord)
                Return If(r Is Nothing, 1.0, r.Dimscale)
            End Get
            Set(ByVal value As Double)
                If value < 0 Then Throw New Exception(ErrorStatus.InvalidInput)
                AssertWriteEnabled()
                m_dimscale = value
            End Set
        End Property

        ''' <summary>Text height: the override, else 2.5 (DIMTXT of the metric styles; the stand-in's styles keep no DIMTXT).</summary>
        Public ReadOnly Property Dimtxt As Double
            Get
                ' Unlike AutoCAD, where Dimtxt can also be set, this property has no setter. The
                ' override therefore changes only when group 140 is read from DXF.
                Return If(Double.IsNaN(m_dimtxt), 2.5, m_dimtxt)
            End Get
        End Property

        Friend MustOverride Function DefinitionPoints() As List(Of Point3d)

        Protected Friend Overrides Function ExtentPoints() As List(Of Point3d)
            ' The extents span only the definition points and the text position. AutoCAD takes a
            ' dimension's extents from its drawn graphics (text box, arrowheads, extension lines),
            ' so the box here can be smaller.
            Dim pts = DefinitionPoints()
            pts.Add(m_textPos)
            Return pts
        End Function

        Friend Overrides Function OutlineSegs() As List(Of Seg)
            Dim pts = DefinitionPoints()
            Dim r As New List(Of Seg)
            For i As Integer = 0 To pts.Count - 2
                r.Add(Seg.Line(pts(i), pts(i + 1)))
            Next
            Return r
        End Function

        Friend Overrides Sub TransformCore(ByVal m As Matrix3d)
            Dim xd = SegMath.OcsDir(m_textRotation, m_normal)
            m_textPos = m_textPos.TransformBy(m)
            Dim n2 = m_normal.TransformBy(m)
            If n2.Length > 0 Then m_normal = n2.GetNormal()
            Dim x2 = xd.TransformBy(m)
            If m_textRotation <> 0 Then m_textRotation = SegMath.OcsAngle(x2, m_normal)
            TransformPoints(m)
        End Sub

        Friend MustOverride Sub TransformPoints(ByVal m As Matrix3d)

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(100, "AcDbDimension")
            w.Write(2, m_blockName)
            w.Write(10, DimLineDefPoint)
            w.Write(11, SegMath.WcsToOcs(m_textPos, m_normal))
            w.Write(70, DimTypeFlags Or 128)
            w.Write(1, m_text)
            If m_textRotation <> 0 Then w.Write(53, m_textRotation * 180 / Math.PI)
            If m_normal <> Vector3d.ZAxis Then w.Write(210, m_normal)
            w.Write(3, m_style)
            ' DIMSCALE / DIMTXT overrides (AutoCAD keeps them in the ACAD DSTYLE xdata)
            If Not Double.IsNaN(m_dimscale) Then w.Write(40, m_dimscale)
            If Not Double.IsNaN(m_dimtxt) Then w.Write(140, m_dimtxt)
        End Sub

        Friend MustOverride ReadOnly Property DimLineDefPoint As Point3d
        Friend MustOverride ReadOnly Property DimTypeFlags As Integer

        Private m_ocsText As Point3d

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            Select Case code
                Case 2 : m_blockName = value
                Case 11, 21, 31 : m_ocsText = DxfCoord(m_ocsText, code, d)
                Case 1 : m_text = value
                Case 53 : m_textRotation = d * Math.PI / 180
                Case 3 : m_style = value
                Case 40 : m_dimscale = d
                Case 140 : m_dimtxt = d
                Case 70
                Case 210, 220, 230 : m_normal = DxfCoord(m_normal, code, d)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

        Protected Friend Overrides Sub DxfInDone()
            MyBase.DxfInDone()
            m_normal = m_normal.GetNormal()
            m_textPos = SegMath.OcsToWcs(m_ocsText.X, m_ocsText.Y, m_ocsText.Z, m_normal)
        End Sub

    End Class

    ''' <summary>Dimension of the distance between two points, measured parallel to them, drawn through DimLinePoint.</summary>
    <DxfClass("DIMENSION", "AcDbAlignedDimension")> Public Class AlignedDimension
        Inherits Dimension

        Private m_p1, m_p2, m_dimLine As Point3d

        Public Sub New()
        End Sub

        Public Sub New(ByVal xLine1Point As Point3d, ByVal xLine2Point As Point3d, ByVal dimLinePoint As Point3d, ByVal dimText As String, ByVal dimStyle As ObjectId)
            m_p1 = xLine1Point : m_p2 = xLine2Point : m_dimLine = dimLinePoint
            DimensionText = dimText
            InitStyle(dimStyle)
            Dim a = DimLineStart()
            TextPosition = a + (DimLineEnd() - a) * 0.5
        End Sub

        ''' <summary>Ends of the dimension line: the extension points moved across to the line through DimLinePoint.</summary>
        Private Function Offset() As Vector3d
            Dim d = m_p2 - m_p1
            If d.Length = 0 Then Return m_dimLine - m_p1
            Dim u = d.GetNormal()
            Dim w = m_dimLine - m_p1
            Return w - u * w.DotProduct(u)
        End Function

        Private Function DimLineStart() As Point3d
            Return m_p1 + Offset()
        End Function

        Private Function DimLineEnd() As Point3d
            Return m_p2 + Offset()
        End Function

        Friend Overrides Function DefinitionPoints() As List(Of Point3d)
            Return New List(Of Point3d) From {m_p1, DimLineStart(), DimLineEnd(), m_p2}
        End Function

        Friend Overrides Sub TransformPoints(ByVal m As Matrix3d)
            m_p1 = m_p1.TransformBy(m) : m_p2 = m_p2.TransformBy(m) : m_dimLine = m_dimLine.TransformBy(m)
        End Sub

        Friend Overrides ReadOnly Property DimLineDefPoint As Point3d
            Get
                Return DimLineEnd()
            End Get
        End Property

        Friend Overrides ReadOnly Property DimTypeFlags As Integer
            Get
                Return 1
            End Get
        End Property

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(100, "AcDbAlignedDimension")
            w.Write(13, m_p1)
            w.Write(14, m_p2)
        End Sub

        Private m_def As Point3d

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            Select Case code
                Case 10, 20, 30 : m_def = DxfCoord(m_def, code, d)
                Case 13, 23, 33 : m_p1 = DxfCoord(m_p1, code, d)
                Case 14, 24, 34 : m_p2 = DxfCoord(m_p2, code, d)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

        Protected Friend Overrides Sub DxfInDone()
            MyBase.DxfInDone()
            m_dimLine = m_def
        End Sub

    End Class

    ''' <summary>Ordinate dimension: the X or Y distance of DefiningPoint from Origin, leader to LeaderEndPoint.</summary>
    <DxfClass("DIMENSION", "AcDbOrdinateDimension")> Public Class OrdinateDimension
        Inherits Dimension

        Private m_usingX As Boolean
        Private m_def, m_leaderEnd, m_origin As Point3d
        Private m_hRotation As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal useXAxis As Boolean, ByVal definingPoint As Point3d, ByVal leaderEndPoint As Point3d, ByVal dimText As String, ByVal dimStyle As ObjectId)
            m_usingX = useXAxis : m_def = definingPoint : m_leaderEnd = leaderEndPoint
            DimensionText = dimText
            InitStyle(dimStyle)
            TextPosition = leaderEndPoint
        End Sub

        Public Property UsingXAxis As Boolean
            Get
                Return m_usingX
            End Get
            Set(ByVal value As Boolean)
                AssertWriteEnabled()
                m_usingX = value
            End Set
        End Property

        Public Property DefiningPoint As Point3d
            Get
                Return m_def
            End Get
            Set(ByVal value As Point3d)
                AssertWriteEnabled()
                m_def = value
            End Set
        End Property

        Public Property LeaderEndPoint As Point3d
            Get
                Return m_leaderEnd
            End Get
            Set(ByVal value As Point3d)
                AssertWriteEnabled()
                m_leaderEnd = value
            End Set
        End Property

        Public Property Origin As Point3d
            Get
                Return m_origin
            End Get
            Set(ByVal value As Point3d)
                AssertWriteEnabled()
                m_origin = value
            End Set
        End Property

        ''' <summary>Angle of the dimension's horizontal direction (the X axis of the measurement) against the OCS X axis.</summary>
        Public Property HorizontalRotation As Double
            Get
                Return m_hRotation
            End Get
            Set(ByVal value As Double)
                AssertWriteEnabled()
                m_hRotation = value
            End Set
        End Property

        Friend Overrides Function DefinitionPoints() As List(Of Point3d)
            Return New List(Of Point3d) From {m_def, m_leaderEnd}
        End Function

        Friend Overrides Sub TransformPoints(ByVal m As Matrix3d)
            m_def = m_def.TransformBy(m) : m_leaderEnd = m_leaderEnd.TransformBy(m) : m_origin = m_origin.TransformBy(m)
        End Sub

        Friend Overrides ReadOnly Property DimLineDefPoint As Point3d
            Get
                Return m_origin
            End Get
        End Property

        Friend Overrides ReadOnly Property DimTypeFlags As Integer
            Get
                Return 6 Or If(m_usingX, 64, 0)
            End Get
        End Property

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            If m_hRotation <> 0 Then w.Write(51, m_hRotation * 180 / Math.PI)
            w.Write(100, "AcDbOrdinateDimension")
            w.Write(13, m_def)
            w.Write(14, m_leaderEnd)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            Select Case code
                Case 10, 20, 30 : m_origin = DxfCoord(m_origin, code, d)
                Case 13, 23, 33 : m_def = DxfCoord(m_def, code, d)
                Case 14, 24, 34 : m_leaderEnd = DxfCoord(m_leaderEnd, code, d)
                Case 51 : m_hRotation = d * Math.PI / 180
                Case 70 : m_usingX = (DxfWriter.ToInt(value) And 64) <> 0
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

    End Class

    ''' <summary>3D face with three or four corners and edge visibility.</summary>
    <DxfClass("3DFACE")> Public Class Face
        Inherits Entity

        Private m_pts(3) As Point3d
        Private m_edgeVisible(3) As Boolean

        Public Sub New()
            m_edgeVisible = {True, True, True, True}
        End Sub

        Public Sub New(ByVal pt0 As Point3d, ByVal pt1 As Point3d, ByVal pt2 As Point3d, ByVal pt3 As Point3d, ByVal e0vis As Boolean, ByVal e1vis As Boolean, ByVal e2vis As Boolean, ByVal e3vis As Boolean)
            m_pts = {pt0, pt1, pt2, pt3}
            m_edgeVisible = {e0vis, e1vis, e2vis, e3vis}
        End Sub

        Public Function GetVertexAt(ByVal vertexIndex As Short) As Point3d
            If vertexIndex < 0 OrElse vertexIndex > 3 Then Throw New Exception(ErrorStatus.InvalidIndex)
            Return m_pts(vertexIndex)
        End Function

        Protected Friend Overrides Function ExtentPoints() As List(Of Point3d)
            Return m_pts.ToList()
        End Function

        Friend Overrides Function OutlineSegs() As List(Of Seg)
            Dim r As New List(Of Seg)
            For i As Integer = 0 To 3
                If m_pts(i) <> m_pts((i + 1) Mod 4) Then r.Add(Seg.Line(m_pts(i), m_pts((i + 1) Mod 4)))
            Next
            Return r
        End Function

        Friend Overrides Sub TransformCore(ByVal m As Matrix3d)
            For i As Integer = 0 To 3
                m_pts(i) = m_pts(i).TransformBy(m)
            Next
        End Sub

        Public Overrides Sub GetStretchPoints(ByVal stretchPoints As Point3dCollection)
            For Each p In m_pts
                stretchPoints.Add(p)
            Next
        End Sub

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(100, "AcDbFace")
            For i As Integer = 0 To 3
                w.Write(10 + i, m_pts(i))
            Next
            Dim f = 0
            For i As Integer = 0 To 3
                If Not m_edgeVisible(i) Then f = f Or (1 << i)
            Next
            w.Write(70, f)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            If code >= 10 AndAlso code <= 33 AndAlso (code Mod 10) <= 3 Then
                m_pts(code Mod 10) = DxfCoord(m_pts(code Mod 10), code, d)
            ElseIf code = 70 Then
                Dim f = DxfWriter.ToInt(value)
                For i As Integer = 0 To 3
                    m_edgeVisible(i) = (f And (1 << i)) = 0
                Next
            Else
                MyBase.DxfIn(code, value)
            End If
        End Sub

    End Class

    ''' <summary>Paper space viewport: frame, view, the layers frozen in it, its annotation scale.</summary>
    <DxfClass("VIEWPORT")> Public Class Viewport
        Inherits Entity

        Private m_center As Point3d
        Private m_width, m_height As Double
        Private m_viewCenter As Point2d
        Private m_viewHeight As Double = 1
        Private m_frozen As New List(Of ObjectId)
        Private m_scaleName As String = ""
        Private m_on As Boolean = True

        Public Sub New()
        End Sub

        Public Property CenterPoint As Point3d
            Get
                Return m_center
            End Get
            Set(ByVal value As Point3d)
                AssertWriteEnabled()
                m_center = value
            End Set
        End Property

        Public Property Width As Double
            Get
                Return m_width
            End Get
            Set(ByVal value As Double)
                AssertWriteEnabled()
                m_width = value
            End Set
        End Property

        Public Property Height As Double
            Get
                Return m_height
            End Get
            Set(ByVal value As Double)
                AssertWriteEnabled()
                m_height = value
            End Set
        End Property

        ''' <summary>Centre of the view in model space (DCS).</summary>
        Public Property ViewCenter As Point2d
            Get
                Return m_viewCenter
            End Get
            Set(ByVal value As Point2d)
                AssertWriteEnabled()
                m_viewCenter = value
            End Set
        End Property

        ''' <summary>Height of the view in model units (the frame's Height / ViewHeight is the viewport's scale).</summary>
        Public Property ViewHeight As Double
            Get
                Return m_viewHeight
            End Get
            Set(ByVal value As Double)
                AssertWriteEnabled()
                m_viewHeight = value
            End Set
        End Property

        Public Sub FreezeLayersInViewport(ByVal layerIds As IEnumerator)
            AssertWriteEnabled()
            While layerIds.MoveNext()
                Dim id = CType(layerIds.Current, ObjectId)
                If Not m_frozen.Contains(id) Then m_frozen.Add(id)
            End While
        End Sub

        Public Sub ThawLayersInViewport(ByVal layerIds As IEnumerator)
            AssertWriteEnabled()
            While layerIds.MoveNext()
                m_frozen.Remove(CType(layerIds.Current, ObjectId))
            End While
        End Sub

        Public Function IsLayerFrozenInViewport(ByVal layerId As ObjectId) As Boolean
            Return m_frozen.Contains(layerId)
        End Function

        ''' <summary>Annotation scale of the viewport (the drawing's current scale until one is set).</summary>
        Public ReadOnly Property AnnotationScale As AnnotationScale
            Get
                Dim db = NameDb
                If db Is Nothing Then Return Nothing
                If m_scaleName <> "" Then
                    For Each sc As AnnotationScale In db.ObjectContextManager.GetContextCollection(AnnotationScale.CollectionKey)
                        If String.Equals(sc.Name, m_scaleName, StringComparison.OrdinalIgnoreCase) Then Return sc
                    Next
                End If
                Return db.Cannoscale
            End Get
        End Property

        Protected Friend Overrides Function ExtentPoints() As List(Of Point3d)
            Dim d = New Vector3d(m_width / 2, m_height / 2, 0)
            Return New List(Of Point3d) From {m_center - d, m_center + d}
        End Function

        Friend Overrides Sub TransformCore(ByVal m As Matrix3d)
            Dim f = Vector3d.XAxis.TransformBy(m).Length
            m_center = m_center.TransformBy(m)
            m_width *= f : m_height *= f
        End Sub

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(100, "AcDbViewport")
            w.Write(10, m_center)
            w.Write(40, m_width)
            w.Write(41, m_height)
            w.Write(12, m_viewCenter)
            w.Write(45, m_viewHeight)
            w.Write(90, If(m_on, 0, 131072))
            For Each fid In m_frozen
                w.Write(331, fid)
            Next
            If m_scaleName <> "" Then w.Write(1, m_scaleName)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            Select Case code
                Case 10, 20, 30 : m_center = DxfCoord(m_center, code, d)
                Case 40 : m_width = d
                Case 41 : m_height = d
                Case 12 : m_viewCenter = New Point2d(d, m_viewCenter.Y)
                Case 22 : m_viewCenter = New Point2d(m_viewCenter.X, d)
                Case 45 : m_viewHeight = d
                Case 90 : m_on = (DxfWriter.ToInt(value) And 131072) = 0
                Case 331 : m_frozen.Add(DxfId(value))
                Case 1 : m_scaleName = value
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

    End Class

    ''' <summary>Spline: the plug-in only names the type (GetType(Spline)); here a curve through its fit points.</summary>
    <DxfClass("SPLINE")> Public Class Spline
        Inherits Curve

        Private m_fit As New List(Of Point3d)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Unlike AutoCAD's NURBS spline, whose shape and parameters follow its control points and
        ''' knots, this stub draws straight segments between consecutive fit points, with parameters
        ''' 0, 1, 2 and so on. A spline with fewer than two fit points gives no segments.
        ''' </summary>
        Friend Overrides Function Segs() As List(Of Seg)
            Dim r As New List(Of Seg)
            For i As Integer = 0 To m_fit.Count - 2
                Dim s = Seg.Line(m_fit(i), m_fit(i + 1))
                s.Param0 = i : s.Param1 = i + 1
                r.Add(s)
            Next
            Return r
        End Function

        Friend Overrides Sub TransformCore(ByVal m As Matrix3d)
            For i As Integer = 0 To m_fit.Count - 1
                m_fit(i) = m_fit(i).TransformBy(m)
            Next
        End Sub

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(100, "AcDbSpline")
            ' Only fit points are written here, with no knots or control points, unlike the spline
            ' data AutoCAD writes.
            w.Write(70, 8)
            w.Write(71, 3)
            w.Write(74, m_fit.Count)
            For Each p In m_fit
                w.Write(11, p)
            Next
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            Select Case code
                Case 11 : m_fit.Add(New Point3d(d, 0, 0))
                Case 21 : If m_fit.Count > 0 Then m_fit(m_fit.Count - 1) = New Point3d(m_fit(m_fit.Count - 1).X, d, 0)
                Case 31 : If m_fit.Count > 0 Then m_fit(m_fit.Count - 1) = New Point3d(m_fit(m_fit.Count - 1).X, m_fit(m_fit.Count - 1).Y, d)
                Case 70, 71, 72, 73, 74
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

    End Class

    ''' <summary>Planar area bounded by one closed loop of lines and arcs (AutoCAD's solid modeller data are not kept:
    ''' the stand-in stores the boundary).</summary>
    <DxfClass("REGION", "AcDbRegion")> Public Class Region
        Inherits Entity

        Private m_loop As New List(Of Seg)
        Private m_normal As Vector3d = Vector3d.ZAxis

        Public Sub New()
        End Sub

        ''' <summary>One region per closed loop: closed curves on their own, open curves joined end to end (others are left out).</summary>
        Public Shared Function CreateFromCurves(ByVal curveSegments As DBObjectCollection) As DBObjectCollection
            Dim r As New DBObjectCollection()
            Dim open As New List(Of List(Of Seg))
            Dim normal = Vector3d.ZAxis
            For Each o As DBObject In curveSegments
                Dim c = TryCast(o, Curve)
                If c Is Nothing Then Throw New Exception(ErrorStatus.InvalidInput)
                Dim sg = c.Segs()
                If sg.Count = 0 Then Continue For
                normal = c.PlaneNormal
                If c.Closed OrElse Near(sg(0).P0, sg(sg.Count - 1).P1) Then
                    r.Add(New Region With {.m_loop = sg, .m_normal = normal})
                Else
                    open.Add(sg)
                End If
            Next
            While open.Count > 0
                Dim chain As New List(Of Seg)(open(0))
                open.RemoveAt(0)
                Dim grown = True
                While grown AndAlso Not Near(chain(0).P0, chain(chain.Count - 1).P1)
                    grown = False
                    For i As Integer = 0 To open.Count - 1
                        Dim sg = open(i)
                        Dim e = chain(chain.Count - 1).P1
                        If Near(sg(0).P0, e) Then
                            chain.AddRange(sg)
                        ElseIf Near(sg(sg.Count - 1).P1, e) Then
                            chain.AddRange(Reversed(sg))
                        Else
                            Continue For
                        End If
                        open.RemoveAt(i)
                        grown = True
                        Exit For
                    Next
                End While
                If Near(chain(0).P0, chain(chain.Count - 1).P1) Then r.Add(New Region With {.m_loop = chain, .m_normal = normal})
            End While
            Return r
        End Function

        Private Shared Function Near(ByVal a As Point3d, ByVal b As Point3d) As Boolean
            Return a.DistanceTo(b) <= Curve.OnCurveTol(a)
        End Function

        Private Shared Function Reversed(ByVal sg As List(Of Seg)) As List(Of Seg)
            Dim r As New List(Of Seg)
            For i As Integer = sg.Count - 1 To 0 Step -1
                Dim s = sg(i)
                If s.IsArc Then
                    Dim c = New Seg With {.IsArc = True, .C = s.C, .R = s.R, .U = s.U, .V = s.V, .N = s.N, .A0 = s.A0 + s.Sw, .Sw = -s.Sw}
                    c.P0 = s.P1 : c.P1 = s.P0
                    r.Add(c)
                Else
                    r.Add(Seg.Line(s.P1, s.P0))
                End If
            Next
            Return r
        End Function

        Friend Overrides Function OutlineSegs() As List(Of Seg)
            Return New List(Of Seg)(m_loop)
        End Function

        Protected Friend Overrides Function ExtentPoints() As List(Of Point3d)
            Return SegMath.ExtentPointsOf(m_loop)
        End Function

        Friend Overrides Sub TransformCore(ByVal m As Matrix3d)
            m_loop = m_loop.Select(Function(s) s.Transformed(m)).ToList()
            Dim n2 = m_normal.TransformBy(m)
            If n2.Length > 0 Then m_normal = n2.GetNormal()
        End Sub

        Friend Overrides Function ExplodeCore() As List(Of Entity)
            Return SegEntities(m_loop)
        End Function

        ' The boundary as vertices with bulges (90 count, 10/20/30 vertex, 42 bulge) instead of the ACIS data of AutoCAD.
        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(100, "AcDbModelerGeometry")
            w.Write(70, 1)
            w.Write(210, m_normal)
            w.Write(90, m_loop.Count)
            For Each s In m_loop
                w.Write(10, s.P0)
                w.Write(42, s.Bulge(m_normal))
            Next
        End Sub

        <NotUndone> Private m_readPts As List(Of Point3d)
        <NotUndone> Private m_readBulges As List(Of Double)

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            If m_readPts Is Nothing Then m_readPts = New List(Of Point3d) : m_readBulges = New List(Of Double)
            Dim k = m_readPts.Count - 1
            Select Case code
                Case 10 : m_readPts.Add(New Point3d(d, 0, 0)) : m_readBulges.Add(0)
                Case 20 : If k >= 0 Then m_readPts(k) = New Point3d(m_readPts(k).X, d, 0)
                Case 30 : If k >= 0 Then m_readPts(k) = New Point3d(m_readPts(k).X, m_readPts(k).Y, d)
                Case 42 : If k >= 0 Then m_readBulges(k) = d
                Case 70, 90
                Case 210, 220, 230 : m_normal = DxfCoord(m_normal, code, d)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

        Protected Friend Overrides Sub DxfInDone()
            MyBase.DxfInDone()
            m_normal = m_normal.GetNormal()
            m_loop = New List(Of Seg)
            If m_readPts Is Nothing Then Return
            Dim n = m_readPts.Count
            For i As Integer = 0 To n - 1
                m_loop.Add(Seg.FromBulge(m_readPts(i), m_readPts((i + 1) Mod n), m_readBulges(i), m_normal))
            Next
            m_readPts = Nothing : m_readBulges = Nothing
        End Sub

    End Class

End Namespace
