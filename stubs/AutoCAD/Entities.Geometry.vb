' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: segment geometry shared by the curve entities): only what the plug-in calls, working in memory.
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>One piece of a curve: a line from P0 to P1, or an arc (center C, radius R, plane axes U/V/N,
    ''' start angle A0, signed sweep Sw). Local parameter t runs 0..1; the curve parameter runs Param0..Param1.</summary>
    Friend NotInheritable Class Seg
        Friend IsArc As Boolean
        Friend P0, P1, C As Point3d
        Friend R, A0, Sw As Double
        Friend U, V, N As Vector3d
        Friend Param0, Param1 As Double

        Friend Shared Function Line(ByVal a As Point3d, ByVal b As Point3d) As Seg
            Return New Seg With {.P0 = a, .P1 = b}
        End Function

        Friend Shared Function Arc(ByVal center As Point3d, ByVal radius As Double, ByVal normal As Vector3d, ByVal startAngle As Double, ByVal sweep As Double) As Seg
            Dim s As New Seg With {.IsArc = True, .C = center, .R = radius, .A0 = startAngle, .Sw = sweep}
            SegMath.Axes(normal, s.U, s.V, s.N)
            s.P0 = s.PointAt(0) : s.P1 = s.PointAt(1)
            Return s
        End Function

        ''' <summary>Arc of a polyline segment from a to b with a bulge, in the plane of normal n.</summary>
        Friend Shared Function FromBulge(ByVal a As Point3d, ByVal b As Point3d, ByVal bulge As Double, ByVal n As Vector3d) As Seg
            If Math.Abs(bulge) < 0.0000000001 OrElse a.DistanceTo(b) < 0.0000000001 Then Return Line(a, b)
            Dim u, v, w As Vector3d
            SegMath.Axes(n, u, v, w)
            Dim ch As Vector3d = b - a
            Dim d As Double = ch.Length
            Dim dir As Vector3d = ch / d
            Dim left As Vector3d = w.CrossProduct(dir)
            Dim mid As Point3d = a + ch * 0.5
            Dim center As Point3d = mid + left * ((1 - bulge * bulge) / (4 * bulge) * d)
            Dim radius As Double = center.DistanceTo(a)
            Dim ra As Vector3d = a - center
            Dim s As New Seg With {.IsArc = True, .C = center, .R = radius, .U = u, .V = v, .N = w}
            s.A0 = Math.Atan2(ra.DotProduct(v), ra.DotProduct(u))
            s.Sw = 4 * Math.Atan(bulge)
            s.P0 = a : s.P1 = b
            Return s
        End Function

        Friend Function PointAt(ByVal t As Double) As Point3d
            If Not IsArc Then Return P0 + (P1 - P0) * t
            Dim a As Double = A0 + Sw * t
            Return C + (U * Math.Cos(a) + V * Math.Sin(a)) * R
        End Function

        ''' <summary>dP/dt.</summary>
        Friend Function DerivAt(ByVal t As Double) As Vector3d
            If Not IsArc Then Return P1 - P0
            Dim a As Double = A0 + Sw * t
            Return (U * -Math.Sin(a) + V * Math.Cos(a)) * (R * Sw)
        End Function

        Friend ReadOnly Property Length As Double
            Get
                Return If(IsArc, R * Math.Abs(Sw), P0.DistanceTo(P1))
            End Get
        End Property

        ''' <summary>Bulge of an arc piece seen from normal n (0 for a line).</summary>
        Friend Function Bulge(ByVal n As Vector3d) As Double
            If Not IsArc Then Return 0
            Dim b As Double = Math.Tan(Sw / 4)
            Return If(N.DotProduct(n) < 0, -b, b)
        End Function

        ''' <summary>Local parameter of the angle of point p on the arc's circle, relative to the start (may be outside 0..1).</summary>
        Friend Function ArcT(ByVal p As Point3d) As Double
            Dim q As Vector3d = p - C
            Dim rel As Double = Math.Atan2(q.DotProduct(V), q.DotProduct(U)) - A0
            Dim twoPi As Double = 2 * Math.PI
            If Sw >= 0 Then
                rel = rel Mod twoPi : If rel < 0 Then rel += twoPi
            Else
                rel = rel Mod twoPi : If rel > 0 Then rel -= twoPi
            End If
            Dim t As Double = rel / Sw
            ' an angle just outside the end belongs to the start side if nearer to it
            If t > 1 Then
                Dim over As Double = (t - 1) * Math.Abs(Sw), under As Double = twoPi - t * Math.Abs(Sw)
                If under < over Then t = -under / Math.Abs(Sw)
            End If
            Return t
        End Function

        ''' <summary>Local parameter of the point nearest p (extendStart/extendEnd let it run past the ends).</summary>
        Friend Function ClosestT(ByVal p As Point3d, ByVal extendStart As Boolean, ByVal extendEnd As Boolean) As Double
            Dim t As Double
            If Not IsArc Then
                Dim d As Vector3d = P1 - P0
                Dim l2 As Double = d.DotProduct(d)
                t = If(l2 = 0, 0, (p - P0).DotProduct(d) / l2)
            Else
                t = ArcT(p)
            End If
            If t < 0 AndAlso Not extendStart Then t = 0
            If t > 1 AndAlso Not extendEnd Then t = 1
            Return t
        End Function

        ''' <summary>Curve parameter of a local parameter and back.</summary>
        Friend Function ParamOf(ByVal t As Double) As Double
            Return Param0 + (Param1 - Param0) * t
        End Function

        Friend Function TOf(ByVal param As Double) As Double
            Return If(Param1 = Param0, 0, (param - Param0) / (Param1 - Param0))
        End Function

        Friend Function Transformed(ByVal m As Matrix3d) As Seg
            If Not IsArc Then Return New Seg With {.P0 = P0.TransformBy(m), .P1 = P1.TransformBy(m), .Param0 = Param0, .Param1 = Param1}
            Dim c2 = C.TransformBy(m), u2 = U.TransformBy(m), v2 = V.TransformBy(m)
            Dim n2 = u2.CrossProduct(v2)
            Dim s = Arc(c2, R * u2.Length, n2, 0, 0)
            Dim a0 As Vector3d = PointAt(0).TransformBy(m) - c2
            s.A0 = Math.Atan2(a0.DotProduct(s.V), a0.DotProduct(s.U))
            s.Sw = Sw
            s.P0 = s.PointAt(0) : s.P1 = s.PointAt(1)
            s.Param0 = Param0 : s.Param1 = Param1
            Return s
        End Function

        ''' <summary>End points plus the arc's extreme points along X, Y and Z.</summary>
        Friend Sub AddExtentPoints(ByVal pts As List(Of Point3d))
            pts.Add(P0) : pts.Add(P1)
            If Not IsArc Then Return
            For k As Integer = 0 To 2
                Dim uk As Double = If(k = 0, U.X, If(k = 1, U.Y, U.Z)), vk As Double = If(k = 0, V.X, If(k = 1, V.Y, V.Z))
                If Math.Abs(uk) < 0.000000000001 AndAlso Math.Abs(vk) < 0.000000000001 Then Continue For
                Dim th As Double = Math.Atan2(vk, uk)
                For Each a In {th, th + Math.PI}
                    Dim q As Point3d = C + (U * Math.Cos(a) + V * Math.Sin(a)) * R
                    Dim t As Double = ArcT(q)
                    If t >= 0 AndAlso t <= 1 Then pts.Add(q)
                Next
            Next
        End Sub

        ''' <summary>The piece as lines, an arc split into short chords (for projections that turn arcs into ellipses).</summary>
        Friend Function AsLines(ByVal count As Integer) As List(Of Seg)
            Dim r As New List(Of Seg)
            If Not IsArc Then r.Add(Me) : Return r
            For i As Integer = 0 To count - 1
                Dim s = Line(PointAt(i / count), PointAt((i + 1) / count))
                s.Param0 = ParamOf(i / count) : s.Param1 = ParamOf((i + 1) / count)
                r.Add(s)
            Next
            Return r
        End Function
    End Class

    ''' <summary>Operations on segment lists: lengths, closest points, intersections, areas.</summary>
    Friend Module SegMath

        Friend Const Tol As Double = 0.000001

        ''' <summary>Plane axes of a normal by AutoCAD's arbitrary axis algorithm (OCS): X = u, Y = v, Z = w.</summary>
        Friend Sub Axes(ByVal n As Vector3d, ByRef u As Vector3d, ByRef v As Vector3d, ByRef w As Vector3d)
            w = If(n.Length < 0.000000000001, Vector3d.ZAxis, n.GetNormal())
            Plane.ArbitraryAxes(w, u, v)
        End Sub

        ''' <summary>WCS point of an OCS point (x, y, elevation) of normal n, and back.</summary>
        Friend Function OcsToWcs(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal n As Vector3d) As Point3d
            Dim u, v, w As Vector3d
            Axes(n, u, v, w)
            Return Point3d.Origin + u * x + v * y + w * z
        End Function

        Friend Function WcsToOcs(ByVal p As Point3d, ByVal n As Vector3d) As Point3d
            Dim u, v, w As Vector3d
            Axes(n, u, v, w)
            Dim q As Vector3d = p.GetAsVector()
            Return New Point3d(q.DotProduct(u), q.DotProduct(v), q.DotProduct(w))
        End Function

        ''' <summary>Angle of direction d in the OCS of normal n.</summary>
        Friend Function OcsAngle(ByVal d As Vector3d, ByVal n As Vector3d) As Double
            Dim u, v, w As Vector3d
            Axes(n, u, v, w)
            Return Math.Atan2(d.DotProduct(v), d.DotProduct(u))
        End Function

        Friend Function OcsDir(ByVal angle As Double, ByVal n As Vector3d) As Vector3d
            Dim u, v, w As Vector3d
            Axes(n, u, v, w)
            Return u * Math.Cos(angle) + v * Math.Sin(angle)
        End Function

        ''' <summary>OcsAngle brought into [0, 2π] (a negative angle plus 2π).</summary>
        Friend Function OcsAngle2Pi(ByVal d As Vector3d, ByVal n As Vector3d) As Double
            Dim a = OcsAngle(d, n)
            Return If(a < 0, a + 2 * Math.PI, a)
        End Function

        ''' <summary>Points whose box is the extents of the segments.</summary>
        Friend Function ExtentPointsOf(ByVal segs As List(Of Seg)) As List(Of Point3d)
            Dim pts As New List(Of Point3d)
            For Each s In segs
                s.AddExtentPoints(pts)
            Next
            Return pts
        End Function

        ''' <summary>Point or vector with the coordinate of a DXF code replaced (x0/x1 X, x0+10 Y, x0+20 Z; 210/220/230 too).</summary>
        Friend Function DxfCoord(ByVal p As Point3d, ByVal code As Integer, ByVal d As Double) As Point3d
            Dim axis = (code Mod 100) \ 10 - 1
            Return New Point3d(If(axis = 0, d, p.X), If(axis = 1, d, p.Y), If(axis = 2, d, p.Z))
        End Function

        Friend Function DxfCoord(ByVal v As Vector3d, ByVal code As Integer, ByVal d As Double) As Vector3d
            Return DxfCoord(New Point3d(v.X, v.Y, v.Z), code, d).GetAsVector()
        End Function

        Friend Function TotalLength(ByVal segs As List(Of Seg)) As Double
            Dim l As Double = 0
            For Each s In segs
                l += s.Length
            Next
            Return l
        End Function

        ''' <summary>Segment holding a curve parameter (the last one for the end parameter).</summary>
        Friend Function SegAtParam(ByVal segs As List(Of Seg), ByVal param As Double) As Integer
            If segs.Count = 0 Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput)
            Dim lo = Math.Min(segs(0).Param0, segs(segs.Count - 1).Param1), hi = Math.Max(segs(0).Param0, segs(segs.Count - 1).Param1)
            If param < lo - 0.000000001 OrElse param > hi + 0.000000001 Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput)
            For i As Integer = 0 To segs.Count - 1
                If param <= segs(i).Param1 + 0.000000000001 Then Return i
            Next
            Return segs.Count - 1
        End Function

        Friend Function DistAtParam(ByVal segs As List(Of Seg), ByVal param As Double) As Double
            Dim i = SegAtParam(segs, param)
            Dim d As Double = 0
            For k As Integer = 0 To i - 1
                d += segs(k).Length
            Next
            Return d + segs(i).Length * Math.Max(0, Math.Min(1, segs(i).TOf(param)))
        End Function

        Friend Function ParamAtDist(ByVal segs As List(Of Seg), ByVal dist As Double) As Double
            Dim total = TotalLength(segs)
            If segs.Count = 0 OrElse dist < -Tol OrElse dist > total + Tol Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput)
            Dim d As Double = 0
            For Each s In segs
                Dim l = s.Length
                If dist <= d + l OrElse s Is segs(segs.Count - 1) Then
                    Return s.ParamOf(If(l = 0, 0, Math.Max(0, Math.Min(1, (dist - d) / l))))
                End If
                d += l
            Next
            Return segs(segs.Count - 1).Param1
        End Function

        ''' <summary>Index and local parameter of the point of the segments nearest p; extend runs the open ends on.</summary>
        Friend Sub Closest(ByVal segs As List(Of Seg), ByVal p As Point3d, ByVal extend As Boolean, ByRef index As Integer, ByRef t As Double)
            Dim best As Double = Double.MaxValue
            index = -1
            For i As Integer = 0 To segs.Count - 1
                Dim s = segs(i)
                Dim tt = s.ClosestT(p, extend AndAlso i = 0, extend AndAlso i = segs.Count - 1)
                Dim d = s.PointAt(tt).DistanceTo(p)
                If d < best - 0.000000000001 Then best = d : index = i : t = tt
            Next
            If index < 0 Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput)
        End Sub

        ''' <summary>As Closest, the distance measured across the direction dir (projected along dir).</summary>
        Friend Sub ClosestAlong(ByVal segs As List(Of Seg), ByVal p As Point3d, ByVal dir As Vector3d, ByVal extend As Boolean, ByRef index As Integer, ByRef t As Double)
            Dim d As Vector3d = dir.GetNormal()
            Dim dist = Function(q As Point3d) As Double
                           Dim w As Vector3d = q - p
                           Return (w - d * w.DotProduct(d)).Length
                       End Function
            Dim best As Double = Double.MaxValue
            index = -1
            For i As Integer = 0 To segs.Count - 1
                Dim s = segs(i)
                Dim ext0 = extend AndAlso i = 0, ext1 = extend AndAlso i = segs.Count - 1
                Dim tt As Double
                If Not s.IsArc Then
                    Dim a As Vector3d = s.P0 - p, e As Vector3d = s.P1 - s.P0
                    Dim ap = a - d * a.DotProduct(d), ep = e - d * e.DotProduct(d)
                    Dim l2 = ep.DotProduct(ep)
                    tt = If(l2 < 1.0E-24, 0, -ap.DotProduct(ep) / l2)
                    If tt < 0 AndAlso Not ext0 Then tt = 0
                    If tt > 1 AndAlso Not ext1 Then tt = 1
                Else
                    ' sample, then narrow down around the best sample
                    Dim n As Integer = 72, bt As Double = 0, bd As Double = Double.MaxValue
                    For k As Integer = 0 To n
                        Dim dk = dist(s.PointAt(k / n))
                        If dk < bd Then bd = dk : bt = k / n
                    Next
                    Dim lo = Math.Max(0, bt - 1.0 / n), hi = Math.Min(1, bt + 1.0 / n)
                    For k As Integer = 1 To 60
                        Dim m1 = lo + (hi - lo) / 3, m2 = hi - (hi - lo) / 3
                        If dist(s.PointAt(m1)) < dist(s.PointAt(m2)) Then hi = m2 Else lo = m1
                    Next
                    tt = (lo + hi) / 2
                End If
                Dim dd = dist(s.PointAt(tt))
                If dd < best - 0.000000000001 Then best = dd : index = i : t = tt
            Next
            If index < 0 Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput)
        End Sub

        ''' <summary>Enclosed area of the segments (closed by a chord), in the plane of normal n.</summary>
        Friend Function Area(ByVal segs As List(Of Seg), ByVal n As Vector3d) As Double
            If segs.Count = 0 Then Return 0
            Dim u, v, w As Vector3d
            Axes(n, u, v, w)
            Dim sum As Double = 0
            Dim pts As New List(Of Point3d)
            For Each s In segs
                pts.Add(s.P0)
                If s.IsArc Then
                    Dim sg As Double = Math.Sign(s.Sw) * Math.Sign(s.N.DotProduct(w))
                    Dim a As Double = Math.Abs(s.Sw)
                    sum += sg * s.R * s.R / 2 * (a - Math.Sin(a))
                End If
            Next
            pts.Add(segs(segs.Count - 1).P1)
            For i As Integer = 0 To pts.Count - 1
                Dim p = pts(i), q = pts((i + 1) Mod pts.Count)
                Dim px = p.GetAsVector().DotProduct(u), py = p.GetAsVector().DotProduct(v)
                Dim qx = q.GetAsVector().DotProduct(u), qy = q.GetAsVector().DotProduct(v)
                sum += (px * qy - qx * py) / 2
            Next
            Return Math.Abs(sum)
        End Function

        ''' <summary>Intersection points (on list a) of two segment lists seen along dir; with touch3d the points
        ''' must also meet in space. extA/extB run single lines and arcs on (infinite line, full circle).</summary>
        Friend Function Intersections(ByVal a As List(Of Seg), ByVal b As List(Of Seg), ByVal extA As Boolean, ByVal extB As Boolean, ByVal dir As Vector3d, ByVal touch3d As Boolean) As List(Of Point3d)
            Dim res As New List(Of Point3d)
            Dim u, v, w As Vector3d
            Axes(dir, u, v, w)
            Dim la = Flatten(a, w), lb = Flatten(b, w)
            extA = extA AndAlso a.Count = 1
            extB = extB AndAlso b.Count = 1
            Dim scale As Double = 1
            For Each s In a
                scale = Math.Max(scale, Math.Abs(s.P0.X) + Math.Abs(s.P0.Y) + Math.Abs(s.P0.Z))
            Next
            Dim tol As Double = 0.0000000001 * scale
            For Each sa In la
                For Each sb In lb
                    For Each tp In Cross2d(sa, sb, u, v, extA, extB)
                        Dim pa = sa.PointAt(tp.Item1), pb = sb.PointAt(tp.Item2)
                        If touch3d AndAlso pa.DistanceTo(pb) > Math.Max(Tol, tol * 1000) Then Continue For
                        res.Add(pa)
                    Next
                Next
            Next
            Return res
        End Function

        ''' <summary>Arcs not facing dir become chords, so that everything is lines and circles in the view plane.</summary>
        Private Function Flatten(ByVal segs As List(Of Seg), ByVal w As Vector3d) As List(Of Seg)
            Dim r As New List(Of Seg)
            For Each s In segs
                If s.IsArc AndAlso Math.Abs(Math.Abs(s.N.DotProduct(w)) - 1) > 0.000000001 Then r.AddRange(s.AsLines(64)) Else r.Add(s)
            Next
            Return r
        End Function

        ''' <summary>Local parameter pairs where two pieces cross in the view plane (axes u, v).</summary>
        Private Function Cross2d(ByVal a As Seg, ByVal b As Seg, ByVal u As Vector3d, ByVal v As Vector3d, ByVal extA As Boolean, ByVal extB As Boolean) As List(Of Tuple(Of Double, Double))
            Dim r As New List(Of Tuple(Of Double, Double))
            Const e As Double = 0.000000001
            Dim inA = Function(t As Double) extA OrElse (t >= -e AndAlso t <= 1 + e)
            Dim inB = Function(t As Double) extB OrElse (t >= -e AndAlso t <= 1 + e)
            Dim X = Function(p As Point3d) p.GetAsVector().DotProduct(u)
            Dim Y = Function(p As Point3d) p.GetAsVector().DotProduct(v)
            If Not a.IsArc AndAlso Not b.IsArc Then
                Dim ax = X(a.P0), ay = Y(a.P0), dx = X(a.P1) - ax, dy = Y(a.P1) - ay
                Dim bx = X(b.P0), by = Y(b.P0), ex = X(b.P1) - bx, ey = Y(b.P1) - by
                Dim den = dx * ey - dy * ex
                If Math.Abs(den) < 1.0E-18 * (Math.Abs(dx * ey) + Math.Abs(dy * ex) + 1.0E-300) OrElse den = 0 Then
                    ' parallel: overlapping collinear pieces meet at the ends lying on the other piece
                    If a.Length = 0 OrElse b.Length = 0 Then Return r
                    Dim cr = (bx - ax) * dy - (by - ay) * dx
                    If Math.Abs(cr) > 0.000000001 * Math.Sqrt(dx * dx + dy * dy) * (1 + Math.Abs(bx - ax) + Math.Abs(by - ay)) Then Return r
                    Dim l2a = dx * dx + dy * dy, l2b = ex * ex + ey * ey
                    For Each tb In {0.0, 1.0}
                        Dim px = bx + ex * tb, py = by + ey * tb
                        Dim ta = ((px - ax) * dx + (py - ay) * dy) / l2a
                        If inA(ta) Then r.Add(Tuple.Create(ta, tb))
                    Next
                    For Each ta In {0.0, 1.0}
                        Dim px = ax + dx * ta, py = ay + dy * ta
                        Dim tb = ((px - bx) * ex + (py - by) * ey) / l2b
                        If inB(tb) AndAlso Not r.Exists(Function(q) Math.Abs(q.Item1 - ta) < e) Then r.Add(Tuple.Create(ta, tb))
                    Next
                    Return r
                End If
                Dim t1 = ((bx - ax) * ey - (by - ay) * ex) / den
                Dim t2 = ((bx - ax) * dy - (by - ay) * dx) / den
                If inA(t1) AndAlso inB(t2) Then r.Add(Tuple.Create(t1, t2))
                Return r
            End If
            If a.IsArc AndAlso Not b.IsArc Then
                For Each q In Cross2d(b, a, u, v, extB, extA)
                    r.Add(Tuple.Create(q.Item2, q.Item1))
                Next
                Return r
            End If
            If Not a.IsArc Then
                ' line a with circle of arc b
                Dim cx = X(b.C), cy = Y(b.C)
                Dim ax = X(a.P0) - cx, ay = Y(a.P0) - cy, dx = X(a.P1) - X(a.P0), dy = Y(a.P1) - Y(a.P0)
                Dim qa = dx * dx + dy * dy, qb = 2 * (ax * dx + ay * dy), qc = ax * ax + ay * ay - b.R * b.R
                If qa = 0 Then Return r
                Dim disc = qb * qb - 4 * qa * qc
                If disc < -0.000000001 * qb * qb - 1.0E-20 Then Return r
                disc = Math.Max(0, disc)
                Dim roots = If(disc = 0, {-qb / (2 * qa)}, {(-qb - Math.Sqrt(disc)) / (2 * qa), (-qb + Math.Sqrt(disc)) / (2 * qa)})
                For Each t In roots
                    If Not inA(t) Then Continue For
                    Dim tb = b.ArcT(OnArcPlane(b, a.PointAt(t)))
                    If inB(tb) Then r.Add(Tuple.Create(t, tb))
                Next
                Return r
            End If
            ' circle with circle
            Dim x1 = X(a.C), y1 = Y(a.C), x2 = X(b.C), y2 = Y(b.C)
            Dim dd = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
            If dd < 0.000000000001 OrElse dd > a.R + b.R + 0.000000001 OrElse dd < Math.Abs(a.R - b.R) - 0.000000001 Then Return r
            Dim l = (a.R * a.R - b.R * b.R + dd * dd) / (2 * dd)
            Dim h = Math.Sqrt(Math.Max(0, a.R * a.R - l * l))
            Dim mx = x1 + l * (x2 - x1) / dd, my = y1 + l * (y2 - y1) / dd
            Dim pts As New List(Of Double())
            pts.Add({mx + h * (y2 - y1) / dd, my - h * (x2 - x1) / dd})
            If h > 0.000000001 Then pts.Add({mx - h * (y2 - y1) / dd, my + h * (x2 - x1) / dd})
            For Each p In pts
                Dim pw As Point3d = Point3d.Origin + u * p(0) + v * p(1)
                Dim ta = a.ArcT(OnArcPlane(a, pw)), tb = b.ArcT(OnArcPlane(b, pw))
                If inA(ta) AndAlso inB(tb) Then r.Add(Tuple.Create(ta, tb))
            Next
            Return r
        End Function

        ''' <summary>Point p moved along the view normal into the arc's plane (for the angle look-up).</summary>
        Private Function OnArcPlane(ByVal s As Seg, ByVal p As Point3d) As Point3d
            Dim q As Vector3d = p - s.C
            Return p - s.N * q.DotProduct(s.N)
        End Function

    End Module

End Namespace
