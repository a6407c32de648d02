' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: Polyline2d, Polyline3d and their vertices): only what the plug-in calls, working in memory.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum Poly2dType
        SimplePoly = 0
        FitCurvePoly = 1
        QuadSplinePoly = 2
        CubicSplinePoly = 3
    End Enum

    Public Enum Poly3dType
        SimplePoly = 0
        QuadSplinePoly = 1
        CubicSplinePoly = 2
    End Enum

    ''' <summary>Vertex of a Polyline2d: position (WCS), bulge and widths of the segment starting here.</summary>
    <DxfClass("VERTEX", "AcDb2dVertex")> Public Class Vertex2d
        Inherits Entity

        Private m_position As Point3d
        ''' <summary>
        ''' The widths are held only so they can be read from and written to DXF. Unlike AutoCAD's
        ''' Vertex2d, this stub has no StartWidth or EndWidth properties.
        ''' </summary>
        Private m_bulge, m_startWidth, m_endWidth As Double

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The tangent argument is ignored and never stored, unlike AutoCAD, where a Vertex2d keeps
        ''' the tangent it is given for curve fitting.
        ''' </summary>
        Public Sub New(ByVal point As Point3d, ByVal bulge As Double, ByVal startWidth As Double, ByVal endWidth As Double, ByVal tangent As Double)
            m_position = point : m_bulge = bulge : m_startWidth = startWidth : m_endWidth = endWidth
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

        ''' <summary>
        ''' Bulge is read-only here, so a bulge can only come from the constructor or from DXF code
        ''' 42. AutoCAD's Vertex2d.Bulge can also be set.
        ''' </summary>
        Public ReadOnly Property Bulge As Double
            Get
                Return m_bulge
            End Get
        End Property

        Protected Friend Overrides Function ExtentPoints() As List(Of Point3d)
            Return New List(Of Point3d) From {m_position}
        End Function

        Friend Overrides Sub TransformCore(ByVal m As Matrix3d)
            m_position = m_position.TransformBy(m)
        End Sub

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(100, "AcDbVertex")
            w.Write(100, "AcDb2dVertex")
            w.Write(10, m_position)
            If m_startWidth <> 0 Then w.Write(40, m_startWidth)
            If m_endWidth <> 0 Then w.Write(41, m_endWidth)
            If m_bulge <> 0 Then w.Write(42, m_bulge)
            w.Write(70, 0)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            Select Case code
                Case 10, 20, 30 : m_position = DxfCoord(m_position, code, d)
                Case 40 : m_startWidth = d
                Case 41 : m_endWidth = d
                Case 42 : m_bulge = d
                Case 70
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub
    End Class

    ''' <summary>Vertex of a Polyline3d (WCS position).</summary>
    <DxfClass("VERTEX", "AcDb3dPolylineVertex")> Public Class PolylineVertex3d
        Inherits Entity

        Private m_position As Point3d

        Public Sub New()
        End Sub

        Public Sub New(ByVal point As Point3d)
            m_position = point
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
        End Sub

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(100, "AcDbVertex")
            w.Write(100, "AcDb3dPolylineVertex")
            w.Write(10, m_position)
            w.Write(70, 32)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            Select Case code
                Case 10, 20, 30 : m_position = DxfCoord(m_position, code, d)
                Case 70
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub
    End Class

    ''' <summary>Common part of the old-style polylines: vertex objects owned by the polyline (enumerated as ids once the
    ''' polyline is in a database), written as VERTEX … SEQEND.</summary>
    Public MustInherit Class PolylineWithVertices
        Inherits Curve
        Implements IEnumerable

        Friend m_vertices As New List(Of Entity)
        Friend m_closed As Boolean

        Friend Sub New()
        End Sub

        Friend MustOverride Function VertexPoint(ByVal v As Entity) As Point3d

        Friend Overridable Function VertexBulge(ByVal v As Entity) As Double
            Return 0
        End Function

        Friend Overridable ReadOnly Property BulgeNormal As Vector3d
            Get
                Return Vector3d.ZAxis
            End Get
        End Property

        ''' <summary>Points the curve runs through (spline types: the fitted points).</summary>
        Friend Overridable Function CurvePoints(ByRef bulges As List(Of Double)) As List(Of Point3d)
            Dim pts As New List(Of Point3d)
            bulges = New List(Of Double)
            For Each v In m_vertices
                pts.Add(VertexPoint(v))
                bulges.Add(VertexBulge(v))
            Next
            Return pts
        End Function

        ''' <summary>CurvePoints of the spline types: a B-spline of the vertices (8 pieces per span, as SPLINESEGS 8), no bulges.</summary>
        Friend Function SplinePoints(ByVal degree As Integer, ByRef bulges As List(Of Double)) As List(Of Point3d)
            Dim ctrl = m_vertices.Select(Function(v) VertexPoint(v)).ToList()
            Dim pts = BSpline.Sample(ctrl, degree, m_closed, 8)
            bulges = pts.Select(Function(p) 0.0).ToList()
            Return pts
        End Function

        Friend Overrides Function Segs() As List(Of Seg)
            Dim r As New List(Of Seg)
            Dim bulges As List(Of Double) = Nothing
            Dim pts = CurvePoints(bulges)
            Dim n = pts.Count
            Dim cnt = If(m_closed, n, n - 1)
            If n < 2 Then cnt = 0
            For i As Integer = 0 To cnt - 1
                Dim s = Seg.FromBulge(pts(i), pts((i + 1) Mod n), bulges(i), BulgeNormal)
                s.Param0 = i : s.Param1 = i + 1
                r.Add(s)
            Next
            Return r
        End Function

        Friend Overrides Function StartPointOfEmpty() As Point3d
            If m_vertices.Count = 0 Then Throw New Exception(ErrorStatus.InvalidInput)
            Return VertexPoint(m_vertices(0))
        End Function

        Friend Overrides ReadOnly Property ClosedCore As Boolean
            Get
                Return m_closed
            End Get
        End Property

        Public Shadows Property Closed As Boolean
            Get
                Return m_closed
            End Get
            Set(ByVal value As Boolean)
                AssertWriteEnabled()
                m_closed = value
            End Set
        End Property

        ''' <summary>Ids of the vertices (they join the polyline's database on first use).</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            AddOwned(m_vertices)
            Return m_vertices.Select(Function(v) v.ObjectId).ToList().GetEnumerator()
        End Function

        Friend Overrides Sub TransformCore(ByVal m As Matrix3d)
            For Each v In m_vertices
                v.AssertWriteEnabled()
                v.TransformCore(m)
            Next
        End Sub

        Friend Overrides Function ExplodeCore() As List(Of Entity)
            Return SegEntities(Segs())
        End Function

        Public Overrides Sub GetStretchPoints(ByVal stretchPoints As Point3dCollection)
            For Each v In m_vertices
                stretchPoints.Add(VertexPoint(v))
            Next
        End Sub

        ''' <summary>Projection: a Polyline3d through the projected points (arcs as short chords).</summary>
        Friend Overrides Function ProjectCore(ByVal origin As Point3d, ByVal n As Vector3d, ByVal dir As Vector3d) As Curve
            Dim pts As New Point3dCollection()
            Dim sg = Segs()
            For Each s In sg
                For Each l In s.AsLines(If(s.IsArc, 16, 1))
                    pts.Add(ProjectPoint(l.P0, origin, n, dir))
                Next
            Next
            If sg.Count > 0 AndAlso Not m_closed Then pts.Add(ProjectPoint(sg(sg.Count - 1).P1, origin, n, dir))
            If sg.Count = 0 AndAlso m_vertices.Count > 0 Then pts.Add(ProjectPoint(VertexPoint(m_vertices(0)), origin, n, dir))
            Dim r As New Polyline3d(Poly3dType.SimplePoly, pts, m_closed)
            r.SetPropertiesFrom(Me)
            Return r
        End Function

        Public Overrides Sub [Erase](ByVal erasing As Boolean)
            MyBase.Erase(erasing)
            For Each v In m_vertices
                If v.Database IsNot Nothing AndAlso v.IsErased <> erasing Then v.Erase(erasing)
            Next
        End Sub

        Public Overrides Function Clone() As Object
            Dim c = DirectCast(MyBase.Clone(), PolylineWithVertices)
            c.m_vertices = m_vertices.Select(Function(v) DirectCast(v.Clone(), Entity)).ToList()
            Return c
        End Function

        Friend Overrides Function DxfSubObjects() As IEnumerable(Of DBObject)
            AddOwned(m_vertices)
            Return m_vertices.Cast(Of DBObject)().ToList()
        End Function

        Friend Overrides Sub DxfAddSubObject(ByVal o As DBObject)
            Dim e = TryCast(o, Entity)
            If e IsNot Nothing AndAlso (TypeOf e Is Vertex2d OrElse TypeOf e Is PolylineVertex3d) Then m_vertices.Add(e)
        End Sub

    End Class

    ''' <summary>Old-style 2D polyline (POLYLINE) with Vertex2d objects; parameter i..i+1 on segment i.</summary>
    <DxfClass("POLYLINE", "AcDb2dPolyline")> Public Class Polyline2d
        Inherits PolylineWithVertices

        Private m_type As Poly2dType
        Private m_elevation As Double
        Private m_normal As Vector3d = Vector3d.ZAxis
        Private m_ltGen As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal type As Poly2dType, ByVal vertices As Point3dCollection, ByVal elevation As Double, ByVal closed As Boolean, ByVal startWidth As Double, ByVal endWidth As Double, ByVal bulges As DoubleCollection)
            m_type = type : m_elevation = elevation : m_closed = closed
            Dim i = 0
            For Each p As Point3d In vertices
                Dim b = If(bulges IsNot Nothing AndAlso i < bulges.Count, bulges(i), 0.0)
                m_vertices.Add(New Vertex2d(New Point3d(p.X, p.Y, elevation), b, startWidth, endWidth, 0))
                i += 1
            Next
        End Sub

        Friend Overrides Function VertexPoint(ByVal v As Entity) As Point3d
            Return DirectCast(v, Vertex2d).Position
        End Function

        Friend Overrides Function VertexBulge(ByVal v As Entity) As Double
            ' A FitCurvePoly gets no generated fit vertices here. Its bulges are dropped, so Segs
            ' and everything built on it run straight chords between the stored vertices.
            ' AutoCAD's curve fit instead adds vertices joined by arcs.
            Return If(m_type = Poly2dType.SimplePoly, DirectCast(v, Vertex2d).Bulge, 0)
        End Function

        Friend Overrides ReadOnly Property BulgeNormal As Vector3d
            Get
                Return m_normal
            End Get
        End Property

        Friend Overrides ReadOnly Property PlaneNormal As Vector3d
            Get
                Return m_normal
            End Get
        End Property

        Friend Overrides Function CurvePoints(ByRef bulges As List(Of Double)) As List(Of Point3d)
            If m_type <> Poly2dType.CubicSplinePoly AndAlso m_type <> Poly2dType.QuadSplinePoly Then Return MyBase.CurvePoints(bulges)
            Return SplinePoints(If(m_type = Poly2dType.CubicSplinePoly, 3, 2), bulges)
        End Function

        Friend Overrides Function FromSegs(ByVal pieces As List(Of Seg)) As Curve
            Dim pts As New Point3dCollection()
            Dim bulges As New DoubleCollection()
            For Each sg In pieces
                pts.Add(sg.P0) : bulges.Add(sg.Bulge(m_normal))
            Next
            pts.Add(pieces(pieces.Count - 1).P1) : bulges.Add(0)
            Dim r As New Polyline2d(Poly2dType.SimplePoly, pts, m_elevation, False, 0, 0, bulges)
            r.m_normal = m_normal
            Return r
        End Function

        ''' <summary>Projection onto a plane parallel to it (along its normal) keeps a Polyline2d; otherwise as the base.</summary>
        Friend Overrides Function ProjectCore(ByVal origin As Point3d, ByVal n As Vector3d, ByVal dir As Vector3d) As Curve
            If Not AlongNormal(m_normal, n, dir) Then Return MyBase.ProjectCore(origin, n, dir)
            Dim c = DirectCast(Me.Clone(), Polyline2d)
            For Each v In c.m_vertices
                Dim vx = DirectCast(v, Vertex2d)
                vx.Position = ProjectPoint(vx.Position, origin, n, dir)
            Next
            c.Elevation = SegMath.WcsToOcs(ProjectPoint(SegMath.OcsToWcs(0, 0, m_elevation, m_normal), origin, n, dir), m_normal).Z
            Return c
        End Function

        Public Property Elevation As Double
            Get
                Return m_elevation
            End Get
            Set(ByVal value As Double)
                AssertWriteEnabled()
                m_elevation = value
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

        Public Property LinetypeGenerationOn As Boolean
            Get
                Return m_ltGen
            End Get
            Set(ByVal value As Boolean)
                AssertWriteEnabled()
                m_ltGen = value
            End Set
        End Property

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(100, "AcDb2dPolyline")
            w.Write(10, New Point3d(0, 0, m_elevation))
            w.Write(70, If(m_closed, 1, 0) Or If(m_type <> Poly2dType.SimplePoly, 4, 0) Or If(m_ltGen, 128, 0))
            If m_type <> Poly2dType.SimplePoly Then w.Write(75, If(m_type = Poly2dType.QuadSplinePoly, 5, If(m_type = Poly2dType.CubicSplinePoly, 6, 8)))
            If m_normal <> Vector3d.ZAxis Then w.Write(210, m_normal)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            Select Case code
                Case 30 : m_elevation = d
                Case 10, 20, 66
                Case 70
                    Dim f = DxfWriter.ToInt(value)
                    m_closed = (f And 1) <> 0 : m_ltGen = (f And 128) <> 0
                    If (f And 2) <> 0 Then m_type = Poly2dType.FitCurvePoly
                Case 75
                    Dim t = DxfWriter.ToInt(value)
                    m_type = If(t = 5, Poly2dType.QuadSplinePoly, If(t = 6, Poly2dType.CubicSplinePoly, m_type))
                Case 210, 220, 230 : m_normal = DxfCoord(m_normal, code, d)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

    End Class

    ''' <summary>3D polyline (POLYLINE with flag 8) with PolylineVertex3d objects; parameter i..i+1 on segment i.</summary>
    <DxfClass("POLYLINE", "AcDb3dPolyline")> Public Class Polyline3d
        Inherits PolylineWithVertices

        Private m_type As Poly3dType

        Public Sub New()
        End Sub

        Public Sub New(ByVal type As Poly3dType, ByVal vertices As Point3dCollection, ByVal closed As Boolean)
            m_type = type : m_closed = closed
            SetVertices(vertices)
        End Sub

        Friend Overrides Function VertexPoint(ByVal v As Entity) As Point3d
            Return DirectCast(v, PolylineVertex3d).Position
        End Function

        Friend Overrides Function CurvePoints(ByRef bulges As List(Of Double)) As List(Of Point3d)
            If m_type = Poly3dType.SimplePoly Then Return MyBase.CurvePoints(bulges)
            Return SplinePoints(If(m_type = Poly3dType.CubicSplinePoly, 3, 2), bulges)
        End Function

        Friend Overrides Function FromSegs(ByVal pieces As List(Of Seg)) As Curve
            Dim pts As New Point3dCollection()
            For Each sg In pieces
                For Each l In sg.AsLines(If(sg.IsArc, 16, 1))
                    pts.Add(l.P0)
                Next
            Next
            pts.Add(pieces(pieces.Count - 1).P1)
            Return New Polyline3d(Poly3dType.SimplePoly, pts, False)
        End Function

        ''' <summary>Replaces the vertices (old vertex objects in the database are erased).</summary>
        Friend Sub SetVertices(ByVal pts As Point3dCollection)
            AssertWriteEnabled()
            For Each v In m_vertices
                If v.Database IsNot Nothing AndAlso Not v.IsErased Then v.Erase()
            Next
            m_vertices = New List(Of Entity)
            For Each p As Point3d In pts
                m_vertices.Add(New PolylineVertex3d(p))
            Next
        End Sub

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(100, "AcDb3dPolyline")
            w.Write(10, Point3d.Origin)
            w.Write(70, 8 Or If(m_closed, 1, 0) Or If(m_type <> Poly3dType.SimplePoly, 4, 0))
            If m_type <> Poly3dType.SimplePoly Then w.Write(75, If(m_type = Poly3dType.QuadSplinePoly, 5, 6))
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 10, 20, 30, 66
                Case 70 : m_closed = (DxfWriter.ToInt(value) And 1) <> 0
                Case 75
                    Dim t = DxfWriter.ToInt(value)
                    m_type = If(t = 5, Poly3dType.QuadSplinePoly, If(t = 6, Poly3dType.CubicSplinePoly, m_type))
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

    End Class

    ''' <summary>Uniform B-spline through control points (open: clamped at both ends; closed: periodic).</summary>
    Friend Module BSpline

        Friend Function Sample(ByVal ctrl As List(Of Point3d), ByVal degree As Integer, ByVal closed As Boolean, ByVal perSpan As Integer) As List(Of Point3d)
            Dim pts = New List(Of Point3d)(ctrl)
            If closed Then
                For i As Integer = 0 To degree - 1
                    If i < ctrl.Count Then pts.Add(ctrl(i))
                Next
            End If
            Dim n = pts.Count - 1
            If n < degree Then Return New List(Of Point3d)(ctrl)
            Dim knots As New List(Of Double)
            For i As Integer = 0 To n + degree + 1
                If closed Then
                    knots.Add(i)
                Else
                    knots.Add(If(i <= degree, 0, If(i > n, n - degree + 1, i - degree)))
                End If
            Next
            Dim t0 = knots(degree), t1 = knots(n + 1)
            Dim spans = n - degree + 1
            Dim r As New List(Of Point3d)
            Dim steps = spans * perSpan
            For k As Integer = 0 To steps
                Dim t = t0 + (t1 - t0) * k / steps
                If k = steps AndAlso Not closed Then r.Add(pts(n)) : Exit For
                r.Add(DeBoor(pts, knots, degree, t))
            Next
            If closed AndAlso r.Count > 1 Then r.RemoveAt(r.Count - 1)
            Return r
        End Function

        Private Function DeBoor(ByVal pts As List(Of Point3d), ByVal knots As List(Of Double), ByVal p As Integer, ByVal t As Double) As Point3d
            Dim k = p
            While k < pts.Count - 1 AndAlso t >= knots(k + 1)
                k += 1
            End While
            Dim d(p) As Vector3d
            For j As Integer = 0 To p
                d(j) = pts(j + k - p).GetAsVector()
            Next
            For r As Integer = 1 To p
                For j As Integer = p To r Step -1
                    Dim den = knots(j + 1 + k - r) - knots(j + k - p)
                    Dim a = If(den = 0, 0, (t - knots(j + k - p)) / den)
                    d(j) = d(j - 1) * (1 - a) + d(j) * a
                Next
            Next
            Return Point3d.Origin + d(p)
        End Function

    End Module

End Namespace
