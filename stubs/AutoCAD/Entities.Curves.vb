' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: Curve, Line, Arc, Circle, Polyline): only what the plug-in calls, working in memory.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>Base of the curves. Each curve describes itself as segments (lines, arcs) carrying its parameter range;
    ''' the distance, parameter, closest point and derivative queries work on those.</summary>
    Public MustInherit Class Curve
        Inherits Entity

        Protected Sub New()
        End Sub

        ''' <summary>The curve as segments in WCS, each with its parameter range, in order.</summary>
        Friend MustOverride Function Segs() As List(Of Seg)

        Friend Overrides Function OutlineSegs() As List(Of Seg)
            Return Segs()
        End Function

        Protected Friend Overrides Function ExtentPoints() As List(Of Point3d)
            Return SegMath.ExtentPointsOf(Segs())
        End Function

        Friend Overridable ReadOnly Property ClosedCore As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property Closed As Boolean
            Get
                Return ClosedCore
            End Get
        End Property

        Public ReadOnly Property StartParam As Double
            Get
                Dim s = Segs()
                Return If(s.Count = 0, 0, s(0).Param0)
            End Get
        End Property

        Public ReadOnly Property EndParam As Double
            Get
                Dim s = Segs()
                Return If(s.Count = 0, 0, s(s.Count - 1).Param1)
            End Get
        End Property

        Public ReadOnly Property StartPoint As Point3d
            Get
                Dim s = Segs()
                If s.Count = 0 Then Return StartPointOfEmpty()
                Return s(0).P0
            End Get
        End Property

        Public ReadOnly Property EndPoint As Point3d
            Get
                Dim s = Segs()
                If s.Count = 0 Then Return StartPointOfEmpty()
                Return s(s.Count - 1).P1
            End Get
        End Property

        ''' <summary>Start point of a curve without segments (e.g. a one-vertex polyline).</summary>
        Friend Overridable Function StartPointOfEmpty() As Point3d
            Throw New Exception(ErrorStatus.InvalidInput)
        End Function

        ''' <summary>Enclosed area (open curves closed by a straight line).</summary>
        Public ReadOnly Property Area As Double
            Get
                Return SegMath.Area(Segs(), PlaneNormal)
            End Get
        End Property

        ''' <summary>Normal of the curve's plane (Z for curves that have none).</summary>
        Friend Overridable ReadOnly Property PlaneNormal As Vector3d
            Get
                Return Vector3d.ZAxis
            End Get
        End Property

        Public Function GetPointAtParameter(ByVal value As Double) As Point3d
            Dim s = Segs()
            Dim i = SegMath.SegAtParam(s, value)
            Return s(i).PointAt(s(i).TOf(value))
        End Function

        Public Function GetParameterAtPoint(ByVal point As Point3d) As Double
            Dim s = Segs()
            Dim i As Integer, t As Double
            SegMath.Closest(s, point, False, i, t)
            If s(i).PointAt(t).DistanceTo(point) > OnCurveTol(point) Then Throw New Exception(ErrorStatus.InvalidInput)
            Return s(i).ParamOf(t)
        End Function

        Friend Shared Function OnCurveTol(ByVal p As Point3d) As Double
            Return Math.Max(SegMath.Tol, 0.000000000001 * (Math.Abs(p.X) + Math.Abs(p.Y) + Math.Abs(p.Z)))
        End Function

        Public Function GetDistanceAtParameter(ByVal value As Double) As Double
            Return SegMath.DistAtParam(Segs(), value)
        End Function

        Public Function GetParameterAtDistance(ByVal dist As Double) As Double
            Return SegMath.ParamAtDist(Segs(), dist)
        End Function

        Public Function GetPointAtDist(ByVal value As Double) As Point3d
            Return GetPointAtParameter(GetParameterAtDistance(value))
        End Function

        Public Function GetDistAtPoint(ByVal point As Point3d) As Double
            Return GetDistanceAtParameter(GetParameterAtPoint(point))
        End Function

        Public Function GetClosestPointTo(ByVal givenPoint As Point3d, ByVal extend As Boolean) As Point3d
            Dim s = Segs()
            Dim i As Integer, t As Double
            SegMath.Closest(s, givenPoint, extend AndAlso Not ClosedCore, i, t)
            Return s(i).PointAt(t)
        End Function

        ''' <summary>Point of the curve nearest the given point as seen along a direction.</summary>
        Public Function GetClosestPointTo(ByVal givenPoint As Point3d, ByVal direction As Vector3d, ByVal extend As Boolean) As Point3d
            Dim s = Segs()
            Dim i As Integer, t As Double
            SegMath.ClosestAlong(s, givenPoint, direction, extend AndAlso Not ClosedCore, i, t)
            Return s(i).PointAt(t)
        End Function

        Public Function GetFirstDerivative(ByVal value As Double) As Vector3d
            Dim s = Segs()
            Dim i = SegMath.SegAtParam(s, value)
            Dim sg = s(i)
            Return sg.DerivAt(sg.TOf(value)) / If(sg.Param1 = sg.Param0, 1, sg.Param1 - sg.Param0)
        End Function

        Public Function GetFirstDerivative(ByVal point As Point3d) As Vector3d
            Return GetFirstDerivative(GetParameterAtPoint(point))
        End Function

        ''' <summary>The curve projected along a direction onto a plane.</summary>
        Public Function GetProjectedCurve(ByVal planeToProjectOn As Plane, ByVal projectDirection As Vector3d) As Curve
            Dim n = planeToProjectOn.Normal
            If Math.Abs(projectDirection.DotProduct(n)) < 0.000000000001 Then Throw New Exception(ErrorStatus.InvalidInput)
            Return ProjectCore(planeToProjectOn.PointOnPlane, n, projectDirection)
        End Function

        Public Function GetOrthoProjectedCurve(ByVal planeToProjectOn As Plane) As Curve
            Return ProjectCore(planeToProjectOn.PointOnPlane, planeToProjectOn.Normal, planeToProjectOn.Normal)
        End Function

        Friend Overridable Function ProjectCore(ByVal origin As Point3d, ByVal n As Vector3d, ByVal dir As Vector3d) As Curve
            Throw New Exception(ErrorStatus.NotApplicable)
        End Function

        Friend Shared Function ProjectPoint(ByVal p As Point3d, ByVal origin As Point3d, ByVal n As Vector3d, ByVal dir As Vector3d) As Point3d
            Return p - dir * ((p - origin).DotProduct(n) / dir.DotProduct(n))
        End Function

        ''' <summary>Projection onto a plane of normal n along that normal, the curve's plane (normal) parallel to it: arcs stay arcs.</summary>
        Friend Shared Function AlongNormal(ByVal normal As Vector3d, ByVal n As Vector3d, ByVal dir As Vector3d) As Boolean
            Return Math.Abs(Math.Abs(normal.DotProduct(n.GetNormal())) - 1) <= 0.000000001 AndAlso Math.Abs(Math.Abs(dir.GetNormal().DotProduct(n.GetNormal())) - 1) <= 0.000000001
        End Function

        ''' <summary>The AcDbCircle codes of circles and arcs.</summary>
        Friend Shared Sub WriteCircleCodes(ByVal w As DxfWriter, ByVal center As Point3d, ByVal radius As Double, ByVal normal As Vector3d, ByVal thickness As Double)
            w.Write(100, "AcDbCircle")
            If thickness <> 0 Then w.Write(39, thickness)
            w.Write(10, SegMath.WcsToOcs(center, normal))
            w.Write(40, radius)
            If normal <> Vector3d.ZAxis Then w.Write(210, normal)
        End Sub

        ''' <summary>Pieces of the curve between the given points (sorted along the curve; closed curves wrap round).</summary>
        Public Function GetSplitCurves(ByVal points As Point3dCollection) As DBObjectCollection
            Dim ps As New List(Of Double)
            For Each p As Point3d In points
                ps.Add(GetParameterAtPoint(p))
            Next
            Dim pars As New List(Of Double)
            For Each p In ps.OrderBy(Function(x) x)
                If pars.Count = 0 OrElse p - pars(pars.Count - 1) > 0.000000001 Then pars.Add(p)
            Next
            Dim sp = StartParam, ep = EndParam
            Dim r As New DBObjectCollection()
            If ClosedCore Then
                If pars.Count = 0 Then Return r
                For i As Integer = 0 To pars.Count - 1
                    Dim a = pars(i), b = If(i = pars.Count - 1, pars(0), pars(i + 1))
                    Dim pieces = SubSegs(a, If(i = pars.Count - 1, ep, b))
                    If i = pars.Count - 1 Then pieces.AddRange(SubSegs(sp, b))
                    pieces.RemoveAll(Function(x) x.Length < 0.000000000001)
                    If pieces.Count > 0 Then r.Add(FromSegsWithProps(pieces))
                Next
            Else
                pars.RemoveAll(Function(x) x <= sp + 0.000000001 OrElse x >= ep - 0.000000001)
                pars.Insert(0, sp) : pars.Add(ep)
                For i As Integer = 0 To pars.Count - 2
                    Dim pieces = SubSegs(pars(i), pars(i + 1))
                    pieces.RemoveAll(Function(x) x.Length < 0.000000000001)
                    If pieces.Count > 0 Then r.Add(FromSegsWithProps(pieces))
                Next
            End If
            Return r
        End Function

        ''' <summary>The segments between two parameters (a &lt; b), cut at the ends.</summary>
        Friend Function SubSegs(ByVal a As Double, ByVal b As Double) As List(Of Seg)
            Dim r As New List(Of Seg)
            For Each s In Segs()
                If s.Param1 <= a + 0.000000000001 OrElse s.Param0 >= b - 0.000000000001 Then Continue For
                Dim t0 = Math.Max(0, s.TOf(Math.Max(a, s.Param0))), t1 = Math.Min(1, s.TOf(Math.Min(b, s.Param1)))
                Dim c As Seg
                If s.IsArc Then
                    c = New Seg With {.IsArc = True, .C = s.C, .R = s.R, .U = s.U, .V = s.V, .N = s.N, .A0 = s.A0 + s.Sw * t0, .Sw = s.Sw * (t1 - t0)}
                    c.P0 = c.PointAt(0) : c.P1 = c.PointAt(1)
                Else
                    c = Seg.Line(s.PointAt(t0), s.PointAt(t1))
                End If
                r.Add(c)
            Next
            Return r
        End Function

        Private Function FromSegsWithProps(ByVal pieces As List(Of Seg)) As Curve
            Dim c = FromSegs(pieces)
            c.SetPropertiesFrom(Me)
            Return c
        End Function

        ''' <summary>A curve of this kind made of the segments (default: an arc for a single arc piece, else a polyline in this curve's plane).</summary>
        Friend Overridable Function FromSegs(ByVal pieces As List(Of Seg)) As Curve
            If pieces.Count = 1 AndAlso pieces(0).IsArc Then Return Arc.FromSeg(pieces(0))
            Return Polyline.FromSegs(pieces, PlaneNormal)
        End Function

        ''' <summary>Curves at a distance: positive to the right of the direction of travel (arcs: larger radius).</summary>
        Public Overridable Function GetOffsetCurves(ByVal offsetDist As Double) As DBObjectCollection
            Dim r As New DBObjectCollection()
            Dim c = OffsetCore(offsetDist)
            c.SetPropertiesFrom(Me)
            r.Add(c)
            Return r
        End Function

        Friend Overridable Function OffsetCore(ByVal d As Double) As Curve
            Throw New Exception(ErrorStatus.NotApplicable)
        End Function

        Public Overrides Sub GetStretchPoints(ByVal stretchPoints As Point3dCollection)
            Dim s = Segs()
            If s.Count = 0 Then Return
            stretchPoints.Add(s(0).P0)
            For Each sg In s
                If Not ClosedCore OrElse sg IsNot s(s.Count - 1) Then stretchPoints.Add(sg.P1)
            Next
        End Sub

    End Class

    <DxfClass("LINE")> Public Class Line
        Inherits Curve

        ''' <summary>
        ''' The class has no Normal, Thickness, Delta or Angle property, unlike AutoCAD's Line; here
        ''' the normal changes only through transforms and DXF input, and the thickness only through
        ''' DXF input.
        ''' </summary>
        Private m_start, m_end As Point3d
        Private m_normal As Vector3d = Vector3d.ZAxis
        Private m_thickness As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal pointer1 As Point3d, ByVal pointer2 As Point3d)
            m_start = pointer1 : m_end = pointer2
        End Sub

        Friend Overrides Function Segs() As List(Of Seg)
            Dim s = Seg.Line(m_start, m_end)
            s.Param0 = 0 : s.Param1 = m_start.DistanceTo(m_end)
            Return New List(Of Seg) From {s}
        End Function

        Public Shadows Property StartPoint As Point3d
            Get
                Return m_start
            End Get
            Set(ByVal value As Point3d)
                AssertWriteEnabled()
                m_start = value
            End Set
        End Property

        Public Shadows Property EndPoint As Point3d
            Get
                Return m_end
            End Get
            Set(ByVal value As Point3d)
                AssertWriteEnabled()
                m_end = value
            End Set
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return m_start.DistanceTo(m_end)
            End Get
        End Property

        Friend Overrides Sub TransformCore(ByVal m As Matrix3d)
            m_start = m_start.TransformBy(m)
            m_end = m_end.TransformBy(m)
            m_normal = m_normal.TransformBy(m).GetNormal()
        End Sub

        Friend Overrides Function FromSegs(ByVal pieces As List(Of Seg)) As Curve
            Return New Line(pieces(0).P0, pieces(pieces.Count - 1).P1)
        End Function

        Friend Overrides Function OffsetCore(ByVal d As Double) As Curve
            Dim dir = m_end - m_start
            If dir.Length = 0 Then Throw New Exception(ErrorStatus.InvalidInput)
            Dim side = dir.CrossProduct(m_normal)
            If side.Length < 0.000000000001 Then Throw New Exception(ErrorStatus.InvalidInput)
            Dim o = side.GetNormal() * d
            Dim l As New Line(m_start + o, m_end + o)
            l.m_normal = m_normal
            Return l
        End Function

        Friend Overrides Function ProjectCore(ByVal origin As Point3d, ByVal n As Vector3d, ByVal dir As Vector3d) As Curve
            Dim l As New Line(ProjectPoint(m_start, origin, n, dir), ProjectPoint(m_end, origin, n, dir))
            l.SetPropertiesFrom(Me)
            Return l
        End Function

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(100, "AcDbLine")
            If m_thickness <> 0 Then w.Write(39, m_thickness)
            w.Write(10, m_start)
            w.Write(11, m_end)
            If m_normal <> Vector3d.ZAxis Then w.Write(210, m_normal)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            Select Case code
                Case 10, 20, 30 : m_start = DxfCoord(m_start, code, d)
                Case 11, 21, 31 : m_end = DxfCoord(m_end, code, d)
                Case 39 : m_thickness = d
                Case 210, 220, 230 : m_normal = DxfCoord(m_normal, code, d)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

    End Class

    ''' <summary>Circle in the plane of its normal; parameter = angle 0..2π from the OCS X axis.</summary>
    <DxfClass("CIRCLE")> Public Class Circle
        Inherits Curve

        Friend m_center As Point3d
        Friend m_radius As Double
        Friend m_normal As Vector3d = Vector3d.ZAxis
        Friend m_thickness As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal center As Point3d, ByVal normal As Vector3d, ByVal radius As Double)
            m_center = center : m_normal = normal.GetNormal() : m_radius = radius
        End Sub

        Friend Overrides Function Segs() As List(Of Seg)
            Dim s = Seg.Arc(m_center, m_radius, m_normal, 0, 2 * Math.PI)
            s.Param0 = 0 : s.Param1 = 2 * Math.PI
            Return New List(Of Seg) From {s}
        End Function

        Friend Overrides ReadOnly Property ClosedCore As Boolean
            Get
                Return True
            End Get
        End Property

        Friend Overrides ReadOnly Property PlaneNormal As Vector3d
            Get
                Return m_normal
            End Get
        End Property

        Public Property Center As Point3d
            Get
                Return m_center
            End Get
            Set(ByVal value As Point3d)
                AssertWriteEnabled()
                m_center = value
            End Set
        End Property

        ''' <summary>
        ''' Read-only in this stub, whereas AutoCAD's Circle.Radius also has a setter; here the
        ''' radius changes only through a transform, an offset or DXF input.
        ''' </summary>
        Public ReadOnly Property Radius As Double
            Get
                Return m_radius
            End Get
        End Property

        Friend Overrides Sub TransformCore(ByVal m As Matrix3d)
            Dim u, v, w As Vector3d
            SegMath.Axes(m_normal, u, v, w)
            m_radius *= u.TransformBy(m).Length
            m_center = m_center.TransformBy(m)
            Dim n2 = u.TransformBy(m).CrossProduct(v.TransformBy(m)).GetNormal()
            m_normal = If(n2.DotProduct(w.TransformBy(m)) < 0, -n2, n2)
        End Sub

        Public Overrides Sub GetStretchPoints(ByVal stretchPoints As Point3dCollection)
            stretchPoints.Add(m_center)
        End Sub

        Friend Overrides Function OffsetCore(ByVal d As Double) As Curve
            If m_radius + d <= 0 Then Throw New Exception(ErrorStatus.InvalidInput)
            Dim c = DirectCast(Me.Clone(), Circle)
            c.m_radius = m_radius + d
            Return c
        End Function

        Friend Overrides Function ProjectCore(ByVal origin As Point3d, ByVal n As Vector3d, ByVal dir As Vector3d) As Curve
            If Not AlongNormal(m_normal, n, dir) Then Throw New Exception(ErrorStatus.NotApplicable)
            Dim c = DirectCast(Me.Clone(), Circle)
            c.m_center = ProjectPoint(m_center, origin, n, dir)
            Return c
        End Function

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            WriteCircleCodes(w, m_center, m_radius, m_normal, m_thickness)
        End Sub

        Private m_ocsCenter As Point3d

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            Select Case code
                Case 10, 20, 30 : m_ocsCenter = DxfCoord(m_ocsCenter, code, d)
                Case 40 : m_radius = d
                Case 39 : m_thickness = d
                Case 210, 220, 230 : m_normal = DxfCoord(m_normal, code, d)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

        Protected Friend Overrides Sub DxfInDone()
            MyBase.DxfInDone()
            m_normal = m_normal.GetNormal()
            m_center = SegMath.OcsToWcs(m_ocsCenter.X, m_ocsCenter.Y, m_ocsCenter.Z, m_normal)
        End Sub

    End Class

    ''' <summary>Arc counter-clockwise about its normal from StartAngle to EndAngle (OCS angles); parameter = angle.</summary>
    <DxfClass("ARC")> Public Class Arc
        Inherits Curve

        Private m_center As Point3d
        Private m_radius As Double
        Private m_normal As Vector3d = Vector3d.ZAxis
        Private m_start, m_end As Double
        Private m_thickness As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal center As Point3d, ByVal radius As Double, ByVal startAngle As Double, ByVal endAngle As Double)
            Me.New(center, Vector3d.ZAxis, radius, startAngle, endAngle)
        End Sub

        Public Sub New(ByVal center As Point3d, ByVal normal As Vector3d, ByVal radius As Double, ByVal startAngle As Double, ByVal endAngle As Double)
            m_center = center : m_normal = normal.GetNormal() : m_radius = radius
            m_start = GeNorm2Pi(startAngle) : m_end = GeNorm2Pi(endAngle)
        End Sub

        ''' <summary>Arc of a segment (a clockwise piece becomes the same arc, counter-clockwise from its end).</summary>
        Friend Shared Function FromSeg(ByVal s As Seg) As Arc
            Dim a0 = SegMath.OcsAngle(s.P0 - s.C, s.N), a1 = SegMath.OcsAngle(s.P1 - s.C, s.N)
            If s.Sw >= 0 Then Return New Arc(s.C, s.N, s.R, a0, a1)
            Return New Arc(s.C, s.N, s.R, a1, a0)
        End Function

        Private ReadOnly Property Sweep As Double
            Get
                Dim sw = GeNorm2Pi(m_end - m_start)
                Return If(sw < 0.000000000001, 2 * Math.PI, sw)
            End Get
        End Property

        Friend Overrides Function Segs() As List(Of Seg)
            Dim s = Seg.Arc(m_center, m_radius, m_normal, m_start, Sweep)
            s.Param0 = m_start : s.Param1 = m_start + Sweep
            Return New List(Of Seg) From {s}
        End Function

        Friend Overrides ReadOnly Property PlaneNormal As Vector3d
            Get
                Return m_normal
            End Get
        End Property

        Public Property Center As Point3d
            Get
                Return m_center
            End Get
            Set(ByVal value As Point3d)
                AssertWriteEnabled()
                m_center = value
            End Set
        End Property

        ''' <summary>
        ''' StartAngle is read-only, and the class has no Radius, EndAngle or Normal property,
        ''' whereas AutoCAD's Arc lets callers read and set all of these.
        ''' </summary>
        Public ReadOnly Property StartAngle As Double
            Get
                Return m_start
            End Get
        End Property

        Friend Overrides Sub TransformCore(ByVal m As Matrix3d)
            Dim s = Segs()(0).Transformed(m)
            If s.N.DotProduct(m_normal.TransformBy(m)) < 0 Then
                ' mirrored: keep the normal's side, the arc then runs from the other end
                m_normal = -s.N
                m_start = GeNorm2Pi(SegMath.OcsAngle(s.P1 - s.C, m_normal))
                m_end = GeNorm2Pi(SegMath.OcsAngle(s.P0 - s.C, m_normal))
                m_center = s.C : m_radius = s.R
                Return
            End If
            Dim a = FromSeg(s)
            m_center = a.m_center : m_radius = a.m_radius : m_normal = a.m_normal : m_start = a.m_start : m_end = a.m_end
        End Sub

        Friend Overrides Function OffsetCore(ByVal d As Double) As Curve
            If m_radius + d <= 0 Then Throw New Exception(ErrorStatus.InvalidInput)
            Dim c = DirectCast(Me.Clone(), Arc)
            c.m_radius = m_radius + d
            Return c
        End Function

        Friend Overrides Function ProjectCore(ByVal origin As Point3d, ByVal n As Vector3d, ByVal dir As Vector3d) As Curve
            If Not AlongNormal(m_normal, n, dir) Then Throw New Exception(ErrorStatus.NotApplicable)
            Dim c = DirectCast(Me.Clone(), Arc)
            c.m_center = ProjectPoint(m_center, origin, n, dir)
            Return c
        End Function

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            WriteCircleCodes(w, m_center, m_radius, m_normal, m_thickness)
            w.Write(100, "AcDbArc")
            w.Write(50, m_start * 180 / Math.PI)
            w.Write(51, m_end * 180 / Math.PI)
        End Sub

        Private m_ocsCenter As Point3d

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            Select Case code
                Case 10, 20, 30 : m_ocsCenter = DxfCoord(m_ocsCenter, code, d)
                Case 40 : m_radius = d
                Case 39 : m_thickness = d
                Case 50 : m_start = GeNorm2Pi(d * Math.PI / 180)
                Case 51 : m_end = GeNorm2Pi(d * Math.PI / 180)
                Case 210, 220, 230 : m_normal = DxfCoord(m_normal, code, d)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

        Protected Friend Overrides Sub DxfInDone()
            MyBase.DxfInDone()
            m_normal = m_normal.GetNormal()
            m_center = SegMath.OcsToWcs(m_ocsCenter.X, m_ocsCenter.Y, m_ocsCenter.Z, m_normal)
        End Sub

    End Class

    ''' <summary>One vertex of a lightweight polyline (OCS x, y; bulge of the segment that starts here; widths).</summary>
    Friend Structure PlVertex
        Friend X, Y, Bulge, StartWidth, EndWidth As Double
    End Structure

    ''' <summary>Lightweight polyline (LWPOLYLINE): 2D vertices with bulges in the plane of Normal at Elevation;
    ''' parameter i..i+1 on segment i.</summary>
    <DxfClass("LWPOLYLINE", "AcDbPolyline")> Public Class Polyline
        Inherits Curve

        ''' <summary>
        ''' The class has no GetBulgeAt, SetBulgeAt, Elevation, Normal or ConstantWidth member,
        ''' unlike AutoCAD's Polyline; bulges, widths, elevation and normal come only from
        ''' AddVertexAt, DXF input, transforms, offsets and projections.
        ''' </summary>
        Private m_vertices As New List(Of PlVertex)
        Private m_closed As Boolean
        Private m_plinegen As Boolean
        Private m_elevation As Double
        Private m_normal As Vector3d = Vector3d.ZAxis
        Private m_constWidth As Double
        Private m_thickness As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal vertices As Integer)
            m_vertices.Capacity = Math.Max(0, vertices)
        End Sub

        Friend Function Wcs(ByVal v As PlVertex) As Point3d
            If m_normal = Vector3d.ZAxis Then Return New Point3d(v.X, v.Y, m_elevation)
            Return SegMath.OcsToWcs(v.X, v.Y, m_elevation, m_normal)
        End Function

        Friend Overrides Function Segs() As List(Of Seg)
            Dim r As New List(Of Seg)
            Dim n = m_vertices.Count
            Dim cnt = If(m_closed, n, n - 1)
            If n < 2 Then cnt = 0
            For i As Integer = 0 To cnt - 1
                Dim a = m_vertices(i), b = m_vertices((i + 1) Mod n)
                Dim s = Seg.FromBulge(Wcs(a), Wcs(b), a.Bulge, m_normal)
                s.Param0 = i : s.Param1 = i + 1
                r.Add(s)
            Next
            Return r
        End Function

        Friend Overrides Function StartPointOfEmpty() As Point3d
            If m_vertices.Count = 0 Then Throw New Exception(ErrorStatus.InvalidInput)
            Return Wcs(m_vertices(0))
        End Function

        Protected Friend Overrides Function ExtentPoints() As List(Of Point3d)
            Dim pts = MyBase.ExtentPoints()
            If pts.Count = 0 AndAlso m_vertices.Count > 0 Then pts.Add(Wcs(m_vertices(0)))
            Return pts
        End Function

        Friend Overrides ReadOnly Property ClosedCore As Boolean
            Get
                Return m_closed
            End Get
        End Property

        Friend Overrides ReadOnly Property PlaneNormal As Vector3d
            Get
                Return m_normal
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

        ''' <summary>Linetype pattern generated over the whole polyline instead of per segment.</summary>
        Public Property Plinegen As Boolean
            Get
                Return m_plinegen
            End Get
            Set(ByVal value As Boolean)
                AssertWriteEnabled()
                m_plinegen = value
            End Set
        End Property

        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return m_vertices.Count
            End Get
        End Property

        Public Sub AddVertexAt(ByVal index As Integer, ByVal pt As Point2d, ByVal bulge As Double, ByVal startWidth As Double, ByVal endWidth As Double)
            If index < 0 OrElse index > m_vertices.Count Then Throw New Exception(ErrorStatus.InvalidIndex)
            AssertWriteEnabled()
            m_vertices.Insert(index, New PlVertex With {.X = pt.X, .Y = pt.Y, .Bulge = bulge, .StartWidth = startWidth, .EndWidth = endWidth})
        End Sub

        Public Sub RemoveVertexAt(ByVal index As Integer)
            CheckIndex(index)
            AssertWriteEnabled()
            m_vertices.RemoveAt(index)
        End Sub

        Private Sub CheckIndex(ByVal index As Integer)
            If index < 0 OrElse index >= m_vertices.Count Then Throw New Exception(ErrorStatus.InvalidIndex)
        End Sub

        Public Function GetPoint2dAt(ByVal index As Integer) As Point2d
            CheckIndex(index)
            Return New Point2d(m_vertices(index).X, m_vertices(index).Y)
        End Function

        Public Sub SetPointAt(ByVal index As Integer, ByVal pt As Point2d)
            CheckIndex(index)
            AssertWriteEnabled()
            Dim v = m_vertices(index)
            v.X = pt.X : v.Y = pt.Y
            m_vertices(index) = v
        End Sub

        Friend Overrides Sub TransformCore(ByVal m As Matrix3d)
            Dim u, v, w As Vector3d
            SegMath.Axes(m_normal, u, v, w)
            Dim u2 = u.TransformBy(m), v2 = v.TransformBy(m)
            Dim n2 = u2.CrossProduct(v2).GetNormal()
            If n2.Length < 0.5 Then Throw New Exception(ErrorStatus.InvalidInput)
            ' a mirroring transform keeps the normal's side but turns the arcs the other way
            Dim mirrored = n2.DotProduct(w.TransformBy(m)) < 0
            If mirrored Then n2 = -n2
            Dim f = u2.Length
            Dim pts As New List(Of Point3d)
            For Each vx In m_vertices
                pts.Add(Wcs(vx).TransformBy(m))
            Next
            m_normal = n2
            For i As Integer = 0 To m_vertices.Count - 1
                Dim o = SegMath.WcsToOcs(pts(i), n2)
                Dim vx = m_vertices(i)
                vx.X = o.X : vx.Y = o.Y
                vx.StartWidth *= f : vx.EndWidth *= f
                If mirrored Then vx.Bulge = -vx.Bulge
                m_vertices(i) = vx
                m_elevation = o.Z
            Next
            m_constWidth *= f
        End Sub

        Friend Overrides Function ExplodeCore() As List(Of Entity)
            Return SegEntities(Segs())
        End Function

        Public Overrides Sub GetStretchPoints(ByVal stretchPoints As Point3dCollection)
            For Each vx In m_vertices
                stretchPoints.Add(Wcs(vx))
            Next
        End Sub

        ''' <summary>Open polyline of segments in the plane of normal n.</summary>
        Friend Overloads Shared Function FromSegs(ByVal pieces As List(Of Seg), ByVal n As Vector3d) As Polyline
            Dim r As New Polyline()
            r.m_normal = n.GetNormal()
            Dim add = Sub(p As Point3d, b As Double)
                          Dim o = SegMath.WcsToOcs(p, r.m_normal)
                          r.m_elevation = o.Z
                          r.m_vertices.Add(New PlVertex With {.X = o.X, .Y = o.Y, .Bulge = b})
                      End Sub
            For Each sg In pieces
                add(sg.P0, sg.Bulge(r.m_normal))
            Next
            add(pieces(pieces.Count - 1).P1, 0)
            Return r
        End Function

        Friend Overrides Function FromSegs(ByVal pieces As List(Of Seg)) As Curve
            Dim r = FromSegs(pieces, m_normal)
            r.m_plinegen = m_plinegen
            Return r
        End Function

        ''' <summary>Each segment moved to its right (arcs keep their angle), corners where neighbours' tangent lines meet.</summary>
        Friend Overrides Function OffsetCore(ByVal d As Double) As Curve
            Dim sg = Segs()
            If sg.Count = 0 Then Throw New Exception(ErrorStatus.InvalidInput)
            Dim nrm = m_normal
            Dim rightAt = Function(s As Seg, t As Double) s.DerivAt(t).CrossProduct(nrm).GetNormal()
            Dim n = m_vertices.Count
            Dim pts As New List(Of Point3d)
            For i As Integer = 0 To n - 1
                Dim hasIn = m_closed OrElse i > 0, hasOut = m_closed OrElse i < n - 1
                Dim sIn = If(hasIn, sg((i - 1 + sg.Count) Mod sg.Count), Nothing)
                Dim sOut = If(hasOut AndAlso i < sg.Count, sg(i), Nothing)
                Dim p = Wcs(m_vertices(i))
                If sIn Is Nothing AndAlso sOut Is Nothing Then pts.Add(p) : Continue For
                If sOut Is Nothing Then pts.Add(p + rightAt(sIn, 1) * d) : Continue For
                If sIn Is Nothing Then pts.Add(p + rightAt(sOut, 0) * d) : Continue For
                Dim ri = rightAt(sIn, 1), ro = rightAt(sOut, 0)
                Dim ti = sIn.DerivAt(1).GetNormal(), tOut = sOut.DerivAt(0).GetNormal()
                Dim a = p + ri * d, b = p + ro * d
                Dim cr = ti.CrossProduct(tOut).DotProduct(nrm)
                If Math.Abs(cr) < 0.000000001 Then
                    pts.Add(a)
                Else
                    ' a + ti*s = b + tOut*u, solved in the plane
                    Dim w = b - a
                    Dim sParam = w.CrossProduct(tOut).DotProduct(nrm) / cr
                    pts.Add(a + ti * sParam)
                End If
            Next
            Dim r As New Polyline()
            r.m_normal = m_normal : r.m_closed = m_closed : r.m_plinegen = m_plinegen
            For i As Integer = 0 To n - 1
                Dim o = SegMath.WcsToOcs(pts(i), m_normal)
                r.m_elevation = o.Z
                Dim vx = m_vertices(i)
                r.m_vertices.Add(New PlVertex With {.X = o.X, .Y = o.Y, .Bulge = vx.Bulge, .StartWidth = vx.StartWidth, .EndWidth = vx.EndWidth})
            Next
            Return r
        End Function

        Friend Overrides Function ProjectCore(ByVal origin As Point3d, ByVal n As Vector3d, ByVal dir As Vector3d) As Curve
            Dim nn = n.GetNormal()
            Dim keepArcs = AlongNormal(m_normal, n, dir)
            Dim r As New Polyline()
            r.SetPropertiesFrom(Me)
            r.m_normal = nn
            r.m_closed = m_closed
            r.m_plinegen = m_plinegen
            Dim flip = m_normal.DotProduct(nn) < 0
            For Each vx In m_vertices
                Dim o = SegMath.WcsToOcs(ProjectPoint(Wcs(vx), origin, n, dir), nn)
                r.m_elevation = o.Z
                r.m_vertices.Add(New PlVertex With {.X = o.X, .Y = o.Y, .Bulge = If(keepArcs, If(flip, -vx.Bulge, vx.Bulge), 0), .StartWidth = vx.StartWidth, .EndWidth = vx.EndWidth})
            Next
            Return r
        End Function

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(100, "AcDbPolyline")
            w.Write(90, m_vertices.Count)
            w.Write(70, If(m_closed, 1, 0) Or If(m_plinegen, 128, 0))
            If m_constWidth <> 0 Then w.Write(43, m_constWidth)
            If m_elevation <> 0 Then w.Write(38, m_elevation)
            If m_thickness <> 0 Then w.Write(39, m_thickness)
            For Each vx In m_vertices
                w.Write(10, New Point2d(vx.X, vx.Y))
                If vx.StartWidth <> 0 OrElse vx.EndWidth <> 0 Then
                    w.Write(40, vx.StartWidth)
                    w.Write(41, vx.EndWidth)
                End If
                If vx.Bulge <> 0 Then w.Write(42, vx.Bulge)
            Next
            If m_normal <> Vector3d.ZAxis Then w.Write(210, m_normal)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            Dim last = m_vertices.Count - 1
            Select Case code
                Case 90 : m_vertices.Capacity = Math.Max(m_vertices.Capacity, DxfWriter.ToInt(value))
                Case 70
                    Dim f = DxfWriter.ToInt(value)
                    m_closed = (f And 1) <> 0 : m_plinegen = (f And 128) <> 0
                Case 43 : m_constWidth = d
                Case 38 : m_elevation = d
                Case 39 : m_thickness = d
                Case 10 : m_vertices.Add(New PlVertex With {.X = d, .StartWidth = m_constWidth, .EndWidth = m_constWidth})
                Case 20, 40, 41, 42
                    If last < 0 Then Return
                    Dim vx = m_vertices(last)
                    If code = 20 Then vx.Y = d
                    If code = 40 Then vx.StartWidth = d
                    If code = 41 Then vx.EndWidth = d
                    If code = 42 Then vx.Bulge = d
                    m_vertices(last) = vx
                Case 210, 220, 230 : m_normal = DxfCoord(m_normal, code, d)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

        Protected Friend Overrides Sub DxfInDone()
            MyBase.DxfInDone()
            m_normal = m_normal.GetNormal()
        End Sub

    End Class

End Namespace
