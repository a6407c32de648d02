' Stand-in for Autodesk Civil 3D (.NET API, Autodesk.Civil / Autodesk.Civil.DatabaseServices: TIN surface): only what the plug-in calls, working in memory.
' A TIN surface keeps its points, breaklines and boundaries; it is triangulated (Delaunay, Bowyer-Watson) when asked for heights.
' Its COM object name is "AeccDbSurfaceTin" (the class of the objects made by TinSurface.Create).
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.Civil

    ''' <summary>The point lies outside the surface (no triangle below it).</summary>
    Public Class PointNotOnEntityException
        Inherits System.Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace

Namespace Autodesk.Civil.DatabaseServices

    Public Enum SurfaceBoundaryType
        Outer = 0
        Hide = 1
        Show = 2
    End Enum

    Public MustInherit Class TinSurface
        Inherits Entity

        Private m_name As String = ""
        Private m_description As String = ""
        Private m_points As New List(Of Point3d)
        ''' <summary>Breaklines as 3D vertex lists; their vertices are surface points, their segments are kept as edges as far as possible.</summary>
        Private m_breaklines As New List(Of Point3d())
        ''' <summary>Boundaries (closed, in plan) with their type and name.</summary>
        Private m_boundaries As New List(Of SurfaceBoundary)
        ''' <summary>Triangles as vertex index triples into m_vertices (Nothing = not yet computed).</summary>
        Private m_triangles As List(Of Integer)
        Private m_vertices As List(Of Point3d)

        Public Class SurfaceBoundary
            Public ReadOnly Name As String
            Public ReadOnly BoundaryType As SurfaceBoundaryType
            Public ReadOnly Vertices As Point2d()

            Friend Sub New(ByVal name As String, ByVal type As SurfaceBoundaryType, ByVal vertices As Point2d())
                Me.Name = name
                BoundaryType = type
                Me.Vertices = vertices
            End Sub
        End Class

        Friend Sub New()
        End Sub

        ''' <summary>New empty TIN surface in the model space of db; returns its id.</summary>
        Public Shared Function Create(ByVal db As Database, ByVal name As String) As ObjectId
            Return Feature.AddToModelSpace(db, New AeccDbSurfaceTin With {.m_name = If(name, "")})
        End Function

        ''' <summary>Keeps the state for undo before a change (an entity's own layer set again does that).</summary>
        Private Sub Changing()
            If Not ObjectId.IsNull Then Layer = Layer
            m_triangles = Nothing
            m_vertices = Nothing
        End Sub

        Public Property Name As String
            Get
                Return m_name
            End Get
            Set(ByVal value As String)
                Changing()
                m_name = If(value, "")
            End Set
        End Property

        Public Property Description As String
            Get
                Return m_description
            End Get
            Set(ByVal value As String)
                Changing()
                m_description = If(value, "")
            End Set
        End Property

        Public ReadOnly Property PointCount As Integer
            Get
                Return m_points.Count
            End Get
        End Property

        Public ReadOnly Property Boundaries As IList(Of SurfaceBoundary)
            Get
                Return m_boundaries.AsReadOnly()
            End Get
        End Property

        ''' <summary>Adds points; a point at the plan position of an existing one replaces its height.</summary>
        Public Sub AddVertices(ByVal points As Point3dCollection)
            Changing()
            For Each p As Point3d In points
                Dim i As Integer = m_points.FindIndex(Function(q) Math.Abs(q.X - p.X) < 0.000001 AndAlso Math.Abs(q.Y - p.Y) < 0.000001)
                If i >= 0 Then m_points(i) = p Else m_points.Add(p)
            Next
        End Sub

        ''' <summary>Adds standard breaklines: each polyline vertex list (3D) becomes part of the surface.</summary>
        Public Sub AddStandardBreaklines(ByVal vertexLists As IEnumerable(Of Point3dCollection))
            Changing()
            For Each pts As Point3dCollection In vertexLists
                If pts.Count < 2 Then Continue For
                Dim arr(pts.Count - 1) As Point3d
                pts.CopyTo(arr, 0)
                m_breaklines.Add(arr)
            Next
        End Sub

        Public ReadOnly Property Breaklines As IList(Of Point3d())
            Get
                Return m_breaklines.AsReadOnly()
            End Get
        End Property

        Public ReadOnly Property BreaklineCount As Integer
            Get
                Return m_breaklines.Count
            End Get
        End Property

        ''' <summary>Adds a closed boundary (plan polygon); a boundary of the same name and type is replaced.</summary>
        Public Sub AddBoundary(ByVal name As String, ByVal vertices As Point2dCollection, ByVal type As SurfaceBoundaryType)
            If vertices.Count < 3 Then Throw New ArgumentException("A boundary needs at least 3 vertices.")
            Changing()
            m_boundaries.RemoveAll(Function(b) b.BoundaryType = type AndAlso Not String.IsNullOrEmpty(name) AndAlso b.Name = name)
            Dim arr(vertices.Count - 1) As Point2d
            vertices.CopyTo(arr, 0)
            m_boundaries.Add(New SurfaceBoundary(name, type, arr))
        End Sub

        ''' <summary>Height of the surface at (x, y); PointNotOnEntityException outside its visible triangles.</summary>
        Public Function FindElevationAtXY(ByVal x As Double, ByVal y As Double) As Double
            Triangulate()
            For t As Integer = 0 To m_triangles.Count - 1 Step 3
                Dim z As Double
                If HeightInTriangle(t, x, y, z) Then Return z
            Next
            Throw New Autodesk.Civil.PointNotOnEntityException("Punkt liegt außerhalb des Geländemodells")
        End Function

        ''' <summary>Points of the surface along the line start→end (plan): where the line enters, crosses triangle edges
        ''' and leaves; sorted from start to end, with their heights.</summary>
        Public Function SampleElevations(ByVal startPoint As Point3d, ByVal endPoint As Point3d) As Point3dCollection
            Triangulate()
            Dim hits As New SortedList(Of Double, Point3d)
            Dim a As New Point2d(startPoint.X, startPoint.Y), b As New Point2d(endPoint.X, endPoint.Y)
            Dim len As Double = a.GetDistanceTo(b)
            Dim addAt = Sub(s As Double)
                            Dim x As Double = a.X + (b.X - a.X) * s, y As Double = a.Y + (b.Y - a.Y) * s
                            Dim key As Double = Math.Round(s * len, 6)
                            If hits.ContainsKey(key) Then Return
                            For t As Integer = 0 To m_triangles.Count - 1 Step 3
                                Dim z As Double
                                If HeightInTriangle(t, x, y, z) Then hits.Add(key, New Point3d(x, y, z)) : Return
                            Next
                        End Sub
            addAt(0) : addAt(1)
            If len > 0 Then
                For t As Integer = 0 To m_triangles.Count - 1 Step 3
                    For k As Integer = 0 To 2
                        Dim p As Point3d = m_vertices(m_triangles(t + k)), q As Point3d = m_vertices(m_triangles(t + (k + 1) Mod 3))
                        Dim s As Double, u As Double
                        If SegmentCross(a, b, New Point2d(p.X, p.Y), New Point2d(q.X, q.Y), s, u) Then
                            Dim key As Double = Math.Round(s * len, 6)
                            If Not hits.ContainsKey(key) Then hits.Add(key, New Point3d(a.X + (b.X - a.X) * s, a.Y + (b.Y - a.Y) * s, p.Z + (q.Z - p.Z) * u))
                        End If
                    Next
                Next
            End If
            Dim res As New Point3dCollection
            For Each p In hits.Values
                res.Add(p)
            Next
            Return res
        End Function

        ''' <summary>Lowest and highest point height.</summary>
        Public Function GetElevationRange() As Double()
            Triangulate()
            If m_vertices.Count = 0 Then Return New Double() {0, 0}
            Return New Double() {m_vertices.Min(Function(p) p.Z), m_vertices.Max(Function(p) p.Z)}
        End Function

        ' ---------------- drawing file (DXF: name 1, description 3, points 10, breaklines 92 + 11, boundaries 300/72/93 + 12) ----------------

        Protected Overrides Function ExtentPoints() As List(Of Point3d)
            Return m_points.Concat(m_breaklines.SelectMany(Function(b) b)).ToList()
        End Function

        Protected Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(1, m_name)
            w.Write(3, m_description)
            For Each p In m_points
                w.Write(10, p)
            Next
            For Each bl In m_breaklines
                w.Write(92, bl.Length)
                For Each p In bl
                    w.Write(11, p)
                Next
            Next
            For Each b In m_boundaries
                w.Write(300, b.Name)
                w.Write(72, CInt(b.BoundaryType))
                w.Write(93, b.Vertices.Length)
                For Each p In b.Vertices
                    w.Write(12, p)
                Next
            Next
        End Sub

        Protected Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d As Double = DxfWriter.ToDouble(value)
            Select Case code
                Case 1 : m_name = value
                Case 3 : m_description = value
                Case 10 : m_points.Add(New Point3d(d, 0, 0))
                Case 20 : m_points(m_points.Count - 1) = New Point3d(m_points(m_points.Count - 1).X, d, 0)
                Case 30 : m_points(m_points.Count - 1) = New Point3d(m_points(m_points.Count - 1).X, m_points(m_points.Count - 1).Y, d)
                Case 92 : m_breaklines.Add(New Point3d() {})
                Case 11, 21, 31
                    Dim bl As Point3d() = m_breaklines(m_breaklines.Count - 1)
                    If code = 11 Then
                        ReDim Preserve bl(bl.Length) : bl(bl.Length - 1) = New Point3d(d, 0, 0)
                    Else
                        Dim q As Point3d = bl(bl.Length - 1)
                        bl(bl.Length - 1) = If(code = 21, New Point3d(q.X, d, 0), New Point3d(q.X, q.Y, d))
                    End If
                    m_breaklines(m_breaklines.Count - 1) = bl
                Case 300 : m_boundaries.Add(New SurfaceBoundary(value, SurfaceBoundaryType.Outer, New Point2d() {}))
                Case 72, 12, 22
                    Dim b As SurfaceBoundary = m_boundaries(m_boundaries.Count - 1)
                    Dim v As Point2d() = b.Vertices
                    If code = 12 Then
                        ReDim Preserve v(v.Length) : v(v.Length - 1) = New Point2d(d, 0)
                    ElseIf code = 22 Then
                        v(v.Length - 1) = New Point2d(v(v.Length - 1).X, d)
                    End If
                    m_boundaries(m_boundaries.Count - 1) = New SurfaceBoundary(b.Name, If(code = 72, CType(DxfWriter.ToInt(value), SurfaceBoundaryType), b.BoundaryType), v)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

        ' ---------------- triangulation ----------------

        Private Function HeightInTriangle(ByVal t As Integer, ByVal x As Double, ByVal y As Double, ByRef z As Double) As Boolean
            Dim p1 As Point3d = m_vertices(m_triangles(t)), p2 As Point3d = m_vertices(m_triangles(t + 1)), p3 As Point3d = m_vertices(m_triangles(t + 2))
            Dim d As Double = (p2.Y - p3.Y) * (p1.X - p3.X) + (p3.X - p2.X) * (p1.Y - p3.Y)
            If Math.Abs(d) < 1.0E-12 Then Return False
            Dim l1 As Double = ((p2.Y - p3.Y) * (x - p3.X) + (p3.X - p2.X) * (y - p3.Y)) / d
            Dim l2 As Double = ((p3.Y - p1.Y) * (x - p3.X) + (p1.X - p3.X) * (y - p3.Y)) / d
            Dim l3 As Double = 1 - l1 - l2
            Const eps As Double = -0.000000001
            If l1 < eps OrElse l2 < eps OrElse l3 < eps Then Return False
            z = l1 * p1.Z + l2 * p2.Z + l3 * p3.Z
            Return True
        End Function

        Private Shared Function SegmentCross(ByVal a As Point2d, ByVal b As Point2d, ByVal c As Point2d, ByVal d As Point2d, ByRef s As Double, ByRef u As Double) As Boolean
            Dim r As Vector2d = b - a, q As Vector2d = d - c
            Dim den As Double = r.X * q.Y - r.Y * q.X
            If Math.Abs(den) < 1.0E-12 Then Return False
            Dim ac As Vector2d = c - a
            s = (ac.X * q.Y - ac.Y * q.X) / den
            u = (ac.X * r.Y - ac.Y * r.X) / den
            Return s >= 0 AndAlso s <= 1 AndAlso u >= 0 AndAlso u <= 1
        End Function

        ''' <summary>Bowyer-Watson over the points and the (densified) breakline vertices, then boundaries applied.</summary>
        Private Sub Triangulate()
            If m_triangles IsNot Nothing Then Return
            Dim verts As New List(Of Point3d)
            Dim seen As New HashSet(Of String)
            Dim addV = Sub(p As Point3d)
                           If seen.Add(Math.Round(p.X, 6).ToString(Globalization.CultureInfo.InvariantCulture) & "|" & Math.Round(p.Y, 6).ToString(Globalization.CultureInfo.InvariantCulture)) Then verts.Add(p)
                       End Sub
            For Each p In m_points
                addV(p)
            Next
            ' breaklines: their vertices plus points between them (spacing of the nearby point density), so their segments become edges
            Dim spacing As Double = 0
            If m_points.Count > 1 Then
                Dim minX = m_points.Min(Function(p) p.X), maxX = m_points.Max(Function(p) p.X), minY = m_points.Min(Function(p) p.Y), maxY = m_points.Max(Function(p) p.Y)
                spacing = Math.Sqrt(Math.Max((maxX - minX) * (maxY - minY), 0.000001) / m_points.Count) / 2
            End If
            ' Breaklines only add vertices in this stub: their points and evenly spaced points
            ' between them go into an unconstrained Delaunay triangulation, so a triangle edge may
            ' still cross a breakline segment. Civil 3D forces each breakline segment to become a
            ' triangle edge.
            For Each bl In m_breaklines
                For i As Integer = 0 To bl.Length - 1
                    addV(bl(i))
                    If i < bl.Length - 1 AndAlso spacing > 0 Then
                        Dim n As Integer = CInt(Math.Min(200, Math.Floor(bl(i).DistanceTo(bl(i + 1)) / spacing)))
                        For k As Integer = 1 To n - 1
                            addV(bl(i) + (bl(i + 1) - bl(i)) * (k / n))
                        Next
                    End If
                Next
            Next
            Dim tris As New List(Of Integer)
            If verts.Count >= 3 Then tris = BowyerWatson(verts)
            ' boundaries: a triangle counts by its centroid
            Dim keep As New List(Of Integer)
            For t As Integer = 0 To tris.Count - 1 Step 3
                Dim c As New Point2d((verts(tris(t)).X + verts(tris(t + 1)).X + verts(tris(t + 2)).X) / 3, (verts(tris(t)).Y + verts(tris(t + 1)).Y + verts(tris(t + 2)).Y) / 3)
                If IsVisible(c) Then keep.AddRange({tris(t), tris(t + 1), tris(t + 2)})
            Next
            m_vertices = verts
            m_triangles = keep
        End Sub

        ''' <summary>Outer boundaries limit the surface; the last hide/show boundary around a point decides (islands in islands show again).</summary>
        Private Function IsVisible(ByVal c As Point2d) As Boolean
            Dim outers = m_boundaries.Where(Function(b) b.BoundaryType = SurfaceBoundaryType.Outer).ToList()
            If outers.Count > 0 AndAlso Not outers.Any(Function(b) Inside(b.Vertices, c)) Then Return False
            Dim visible As Boolean = True
            For Each b In m_boundaries
                If b.BoundaryType = SurfaceBoundaryType.Outer OrElse Not Inside(b.Vertices, c) Then Continue For
                visible = (b.BoundaryType = SurfaceBoundaryType.Show)
            Next
            Return visible
        End Function

        Private Shared Function Inside(ByVal poly As Point2d(), ByVal p As Point2d) As Boolean
            Dim res As Boolean = False
            Dim j As Integer = poly.Length - 1
            For i As Integer = 0 To poly.Length - 1
                If (poly(i).Y > p.Y) <> (poly(j).Y > p.Y) AndAlso p.X < (poly(j).X - poly(i).X) * (p.Y - poly(i).Y) / (poly(j).Y - poly(i).Y) + poly(i).X Then res = Not res
                j = i
            Next
            Return res
        End Function

        Private Shared Function BowyerWatson(ByVal verts As List(Of Point3d)) As List(Of Integer)
            Dim n As Integer = verts.Count
            Dim minX = verts.Min(Function(p) p.X), maxX = verts.Max(Function(p) p.X), minY = verts.Min(Function(p) p.Y), maxY = verts.Max(Function(p) p.Y)
            Dim dm As Double = Math.Max(Math.Max(maxX - minX, maxY - minY), 1) * 20
            Dim mx As Double = (minX + maxX) / 2, my As Double = (minY + maxY) / 2
            Dim pts As New List(Of Point2d)(verts.Select(Function(p) New Point2d(p.X, p.Y)))
            pts.Add(New Point2d(mx - dm, my - dm)) : pts.Add(New Point2d(mx + dm, my - dm)) : pts.Add(New Point2d(mx, my + dm))
            Dim tris As New List(Of Integer()) From {New Integer() {n, n + 1, n + 2}}
            For i As Integer = 0 To n - 1
                Dim p As Point2d = pts(i)
                Dim bad = tris.Where(Function(t) InCircumcircle(pts(t(0)), pts(t(1)), pts(t(2)), p)).ToList()
                Dim edges As New Dictionary(Of Long, Integer())
                For Each t In bad
                    For k As Integer = 0 To 2
                        Dim e0 As Integer = t(k), e1 As Integer = t((k + 1) Mod 3)
                        Dim key As Long = CLng(Math.Min(e0, e1)) * (n + 3) + Math.Max(e0, e1)
                        If edges.ContainsKey(key) Then edges.Remove(key) Else edges.Add(key, {e0, e1})
                    Next
                Next
                For Each t In bad
                    tris.Remove(t)
                Next
                For Each e In edges.Values
                    tris.Add(New Integer() {e(0), e(1), i})
                Next
            Next
            Dim res As New List(Of Integer)
            For Each t In tris
                If t(0) < n AndAlso t(1) < n AndAlso t(2) < n Then res.AddRange(t)
            Next
            Return res
        End Function

        Private Shared Function InCircumcircle(ByVal a As Point2d, ByVal b As Point2d, ByVal c As Point2d, ByVal p As Point2d) As Boolean
            Dim ax As Double = a.X - p.X, ay As Double = a.Y - p.Y, bx As Double = b.X - p.X, by As Double = b.Y - p.Y, cx As Double = c.X - p.X, cy As Double = c.Y - p.Y
            Dim det As Double = (ax * ax + ay * ay) * (bx * cy - cx * by) - (bx * bx + by * by) * (ax * cy - cx * ay) + (cx * cx + cy * cy) * (ax * by - bx * ay)
            Dim orient As Double = (b.X - a.X) * (c.Y - a.Y) - (b.Y - a.Y) * (c.X - a.X)
            Return If(orient > 0, det > 0, det < 0)
        End Function

    End Class

    ''' <summary>The objects TinSurface.Create makes; the class name is the COM object name.</summary>
    <DxfClass("AECC_TIN_SURFACE", "AeccDbSurfaceTin")> Public NotInheritable Class AeccDbSurfaceTin
        Inherits TinSurface

        Friend Sub New()
        End Sub
    End Class

End Namespace
