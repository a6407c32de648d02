' Replaces the maker's library TORTERIO.TORTERIOAcadConn (not available): only what the plug-in calls.
' This file: curve segmentation, offsets, boundary polyline (BPoly), point polyline (KPoly).
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

Namespace TORTERIO.TORTERIOAcadConn

    ''' <summary>Curves turned into point lists.</summary>
    Public NotInheritable Class TORTERIOCurveSegmented
        Private Sub New()
        End Sub

        ''' <summary>nSegments+1 points at equal distances along a curve (start and end included).
        ''' The flag is accepted as the callers pass it.</summary>
        Public Shared Function CurveToPoints(ByVal tr As Transaction, ByVal curveId As ObjectId, ByVal nSegments As Integer, Optional ByVal flag As Boolean = False) As Point3dCollection
            Dim crv As Curve = CType(tr.GetObject(curveId, OpenMode.ForRead), Curve)
            Dim pts As New Point3dCollection()
            Dim len As Double = TORTERIOAcTools.CurveLength(crv)
            If nSegments < 1 Then nSegments = 1
            For i As Integer = 0 To nSegments
                If i = nSegments Then pts.Add(crv.EndPoint) Else pts.Add(crv.GetPointAtDist(len * i / nSegments))
            Next
            Return pts
        End Function

        ''' <summary>Vertices of a curve; straight segments stay as they are, curved parts (arc segments, arcs,
        ''' circles, splines…) are split into pieces of at most segDist (segDist ≤ 0: steps of 5° on arcs,
        ''' 72 pieces on other curves). tolerance: points closer than it to the previous one are dropped.</summary>
        Public Shared Function CurveToPoints_SegArcsOnly(ByVal crv As Curve, ByVal tolerance As Double, ByVal segDist As Double) As Point3dCollection
            Dim pts As New Point3dCollection()
            Dim add = Sub(p As Point3d)
                          If pts.Count = 0 OrElse pts(pts.Count - 1).DistanceTo(p) > Math.Max(tolerance, 0.000000001) Then pts.Add(p)
                      End Sub
            Dim isPoly As Boolean = TypeOf crv Is Polyline OrElse TypeOf crv Is Polyline2d OrElse TypeOf crv Is Polyline3d
            If TypeOf crv Is Line Then
                add(crv.StartPoint) : add(crv.EndPoint)
            ElseIf isPoly Then
                Dim lastParam As Integer = CInt(Math.Round(crv.EndParam))
                For i As Integer = 0 To lastParam - 1
                    Dim a As Point3d = crv.GetPointAtParameter(i)
                    Dim b As Point3d = crv.GetPointAtParameter(i + 1)
                    Dim m As Point3d = crv.GetPointAtParameter(i + 0.5)
                    add(a)
                    Dim ab As Vector3d = b - a
                    If ab.Length > 0 AndAlso ab.CrossProduct(m - a).Length / ab.Length > 0.000001 Then
                        addCurvedPart(crv, i, i + 1, segDist, add)
                    End If
                Next
                add(crv.GetPointAtParameter(lastParam))
            Else
                add(crv.StartPoint)
                addCurvedPart(crv, crv.StartParam, crv.EndParam, segDist, add)
                add(crv.EndPoint)
            End If
            Return pts
        End Function

        Private Shared Sub addCurvedPart(ByVal crv As Curve, ByVal p0 As Double, ByVal p1 As Double, ByVal segDist As Double, ByVal add As Action(Of Point3d))
            Dim d0 As Double = crv.GetDistanceAtParameter(p0)
            Dim d1 As Double = crv.GetDistanceAtParameter(p1)
            Dim n As Integer
            If segDist > 0 Then
                n = CInt(Math.Ceiling((d1 - d0) / segDist))
            ElseIf TypeOf crv Is Arc OrElse TypeOf crv Is Circle Then
                n = CInt(Math.Ceiling(Math.Abs(p1 - p0) / (Math.PI / 36)))
            ElseIf TypeOf crv Is Polyline OrElse TypeOf crv Is Polyline2d OrElse TypeOf crv Is Polyline3d Then
                Dim v0 As Vector3d = crv.GetFirstDerivative(p0 + 0.000001), v1 As Vector3d = crv.GetFirstDerivative(p1 - 0.000001)
                n = CInt(Math.Ceiling(Math.Acos(Math.Max(-1, Math.Min(1, v0.DotProduct(v1) / (v0.Length * v1.Length)))) / (Math.PI / 36)))
            Else
                n = 72
            End If
            n = Math.Max(1, Math.Min(n, 10000))
            For k As Integer = 1 To n - 1
                add(crv.GetPointAtDist(d0 + (d1 - d0) * k / n))
            Next
        End Sub
    End Class

    Public NotInheritable Class TORTERIOAcPLine
        Private Sub New()
        End Sub

        ''' <summary>Offset curves of a curve at a distance (sign = side); not added to the drawing.</summary>
        Public Shared Function PolyOffset(ByVal doc As Document, ByVal crv As Curve, ByVal dist As Double) As DBObjectCollection
            Return crv.GetOffsetCurves(dist)
        End Function
    End Class

    ''' <summary>Boundary polyline ("Grenzpolylinie"): the smallest area enclosed by line-type objects around an inner point.
    ''' Arcs are followed as chords (at most 5° each); islands inside the area are not cut out.</summary>
    Public NotInheritable Class TORTERIOAcBPoly
        Private Sub New()
        End Sub

        ''' <summary>The planar graph of the boundary candidates: nodes and the edges between them (split at every crossing).</summary>
        Public Class BPolyData
            Friend Nodes As New List(Of Point2d)
            Friend Adj As New List(Of List(Of Integer))
            Private ReadOnly pIndex As New Dictionary(Of String, Integer)

            Public ReadOnly Property isReady As Boolean
                Get
                    Return Nodes.Count > 2
                End Get
            End Property

            Friend Function nodeOf(ByVal p As Point2d) As Integer
                Dim key As String = Math.Round(p.X, 5).ToString("R") & "|" & Math.Round(p.Y, 5).ToString("R")
                Dim i As Integer
                If pIndex.TryGetValue(key, i) Then Return i
                Nodes.Add(p)
                Adj.Add(New List(Of Integer))
                pIndex(key) = Nodes.Count - 1
                Return Nodes.Count - 1
            End Function

            Friend Sub addEdge(ByVal a As Integer, ByVal b As Integer)
                If a = b OrElse Adj(a).Contains(b) Then Return
                Adj(a).Add(b)
                Adj(b).Add(a)
            End Sub

            Public Sub myFinalize()
                Nodes.Clear()
                Adj.Clear()
                pIndex.Clear()
            End Sub
        End Class

        ''' <summary>Corners (WCS) of the current view: VIEWCTR (UCS), VIEWSIZE (height), SCREENSIZE (aspect), VIEWTWIST.</summary>
        Public Shared Function getActiveViewPortCorners(ByVal doc As Document, ByVal tr As Transaction) As Point3dCollection
            Dim c As Point3d = CType(acApp.GetSystemVariable("VIEWCTR"), Point3d).TransformBy(doc.Editor.CurrentUserCoordinateSystem)
            Dim scr As Point2d = CType(acApp.GetSystemVariable("SCREENSIZE"), Point2d)
            Dim h As Double = CDbl(acApp.GetSystemVariable("VIEWSIZE")) / 2
            Dim w As Double = h * scr.X / scr.Y
            Dim twist As Double = CDbl(acApp.GetSystemVariable("VIEWTWIST"))
            Dim pts As New Point3dCollection()
            For Each off As Double() In {New Double() {-w, -h}, New Double() {w, -h}, New Double() {w, h}, New Double() {-w, h}}
                Dim x As Double = off(0) * Math.Cos(-twist) - off(1) * Math.Sin(-twist), y As Double = off(0) * Math.Sin(-twist) + off(1) * Math.Cos(-twist)
                pts.Add(New Point3d(c.X + x, c.Y + y, c.Z))
            Next
            Return pts
        End Function

        ''' <summary>Curves crossing the area of the corner points whose class name (e.g. AcDbPolyline) matches the pattern.</summary>
        Public Shared Function getBaseSelection(ByVal doc As Document, ByVal tr As Transaction, ByVal corners As Point3dCollection, ByVal classPattern As String) As ObjectIdCollection
            Dim ret As New ObjectIdCollection()
            Dim ucsPts As New Point3dCollection()
            For Each p As Point3d In corners
                ucsPts.Add(p.TransformBy(doc.Editor.CurrentUserCoordinateSystem.Inverse))
            Next
            Dim res As PromptSelectionResult = doc.Editor.SelectCrossingPolygon(ucsPts)
            If res.Status <> PromptStatus.OK Then Return ret
            Dim patterns() As String = classPattern.ToUpper.Split(","c)
            For Each id As ObjectId In res.Value.GetObjectIds
                Dim n As String = id.ObjectClass.Name.ToUpper
                If patterns.Any(Function(p) n Like p.Trim) AndAlso TypeOf tr.GetObject(id, OpenMode.ForRead) Is Curve Then ret.Add(id)
            Next
            Return ret
        End Function

        ''' <summary>Builds the graph: every curve as straight pieces (XY), split at all crossings; dangling ends removed.</summary>
        Public Shared Function prepareBaseSelection(ByVal doc As Document, ByVal tr As Transaction, ByVal ids As ObjectIdCollection) As BPolyData
            Dim segs As New List(Of Point2d())
            For Each id As ObjectId In ids
                Dim crv As Curve = TryCast(tr.GetObject(id, OpenMode.ForRead), Curve)
                If crv Is Nothing Then Continue For
                Dim pts As Point3dCollection = TORTERIOCurveSegmented.CurveToPoints_SegArcsOnly(crv, 0, 0)
                For i As Integer = 0 To pts.Count - 2
                    segs.Add({New Point2d(pts(i).X, pts(i).Y), New Point2d(pts(i + 1).X, pts(i + 1).Y)})
                Next
                If crv.Closed AndAlso pts.Count > 2 AndAlso Not TORTERIOAcTools.samePoint(pts(0), pts(pts.Count - 1)) Then
                    segs.Add({New Point2d(pts(pts.Count - 1).X, pts(pts.Count - 1).Y), New Point2d(pts(0).X, pts(0).Y)})
                End If
            Next
            Dim data As New BPolyData()
            ' split every segment at its crossings with all others
            For i As Integer = 0 To segs.Count - 1
                Dim a As Point2d = segs(i)(0), b As Point2d = segs(i)(1)
                Dim ts As New List(Of Double) From {0.0, 1.0}
                For j As Integer = 0 To segs.Count - 1
                    If i = j Then Continue For
                    Dim t As Double
                    If crossParam(a, b, segs(j)(0), segs(j)(1), t) Then ts.Add(t)
                Next
                ts.Sort()
                Dim prev As Integer = data.nodeOf(a)
                For k As Integer = 1 To ts.Count - 1
                    Dim p As New Point2d(a.X + (b.X - a.X) * ts(k), a.Y + (b.Y - a.Y) * ts(k))
                    Dim n As Integer = data.nodeOf(p)
                    data.addEdge(prev, n)
                    prev = n
                Next
            Next
            ' remove dangling ends
            Dim changed As Boolean = True
            Do While changed
                changed = False
                For n As Integer = 0 To data.Nodes.Count - 1
                    If data.Adj(n).Count = 1 Then
                        Dim m As Integer = data.Adj(n)(0)
                        data.Adj(n).Clear()
                        data.Adj(m).Remove(n)
                        changed = True
                    End If
                Next
            Loop
            Return data
        End Function

        ''' <summary>Parameter t on a→b where c→d crosses or touches it.</summary>
        Private Shared Function crossParam(ByVal a As Point2d, ByVal b As Point2d, ByVal c As Point2d, ByVal d As Point2d, ByRef t As Double) As Boolean
            Const eps As Double = 0.000000001
            Dim rX As Double = b.X - a.X, rY As Double = b.Y - a.Y, sX As Double = d.X - c.X, sY As Double = d.Y - c.Y
            Dim den As Double = rX * sY - rY * sX
            If Math.Abs(den) < eps Then Return False
            Dim qX As Double = c.X - a.X, qY As Double = c.Y - a.Y
            t = (qX * sY - qY * sX) / den
            Dim u As Double = (qX * rY - qY * rX) / den
            Return t >= -eps AndAlso t <= 1 + eps AndAlso u >= -eps AndAlso u <= 1 + eps
        End Function

        ''' <summary>Asks for the inner point (WCS); NaN coordinates if cancelled.</summary>
        Public Shared Function getInnerPoint(ByVal doc As Document) As Point3d
            Dim opts As New PromptPointOptions(vbLf & "Inneren Punkt wählen: ")
            opts.AllowNone = True
            Dim res As PromptPointResult = doc.Editor.GetPoint(opts)
            If res.Status <> PromptStatus.OK Then Return New Point3d(Double.NaN, Double.NaN, Double.NaN)
            Return res.Value.TransformBy(doc.Editor.CurrentUserCoordinateSystem)
        End Function

        ''' <summary>Closed polyline around the inner point along the graph (Nothing if the point is not enclosed).</summary>
        Public Shared Function findOutline(ByVal doc As Document, ByVal tr As Transaction, ByVal innerPoint As Point3d, ByVal data As BPolyData) As Curve
            If data Is Nothing OrElse Not data.isReady OrElse Double.IsNaN(innerPoint.X) Then Return Nothing
            Dim p As New Point2d(innerPoint.X, innerPoint.Y)
            ' edges hit by a ray to +X, nearest first
            Dim hits As New List(Of Tuple(Of Double, Integer, Integer))
            For a As Integer = 0 To data.Nodes.Count - 1
                For Each b As Integer In data.Adj(a)
                    If b < a Then Continue For
                    Dim pa As Point2d = data.Nodes(a), pb As Point2d = data.Nodes(b)
                    If (pa.Y > p.Y) = (pb.Y > p.Y) Then Continue For
                    Dim x As Double = pa.X + (p.Y - pa.Y) * (pb.X - pa.X) / (pb.Y - pa.Y)
                    If x <= p.X Then Continue For
                    ' direct the edge so that the point lies on its left
                    If pb.Y > pa.Y Then hits.Add(Tuple.Create(x, a, b)) Else hits.Add(Tuple.Create(x, b, a))
                Next
            Next
            For Each h As Tuple(Of Double, Integer, Integer) In hits.OrderBy(Function(x) x.Item1)
                Dim face As List(Of Integer) = traceFace(data, h.Item2, h.Item3)
                If face Is Nothing OrElse face.Count < 3 Then Continue For
                Dim poly As List(Of Point2d) = face.Select(Function(i) data.Nodes(i)).ToList
                If signedArea(poly) > 0 AndAlso TORTERIOAcTools.pointInPolygon(p, poly) Then
                    Dim pl As New Polyline()
                    For Each v As Point2d In removeCollinear(poly)
                        pl.AddVertexAt(pl.NumberOfVertices, v, 0, 0, 0)
                    Next
                    pl.Closed = True
                    Return pl
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>Walks the face left of the directed edge a→b (at each node the smallest clockwise turn).</summary>
        Private Shared Function traceFace(ByVal data As BPolyData, ByVal a As Integer, ByVal b As Integer) As List(Of Integer)
            Dim face As New List(Of Integer) From {a}
            Dim u As Integer = a, v As Integer = b
            For guard As Integer = 0 To data.Nodes.Count * 4
                If v = a AndAlso face.Count > 1 Then Return face
                face.Add(v)
                Dim back As Double = (data.Nodes(u) - data.Nodes(v)).Angle
                Dim best As Integer = -1, bestTurn As Double = Double.MaxValue
                For Each w As Integer In data.Adj(v)
                    If w = u AndAlso data.Adj(v).Count > 1 Then Continue For
                    Dim turn As Double = back - (data.Nodes(w) - data.Nodes(v)).Angle
                    While turn <= 0 : turn += 2 * Math.PI : End While
                    If turn < bestTurn Then bestTurn = turn : best = w
                Next
                If best < 0 Then Return Nothing
                u = v : v = best
            Next
            Return Nothing
        End Function

        Private Shared Function signedArea(ByVal poly As List(Of Point2d)) As Double
            Dim s As Double = 0
            For i As Integer = 0 To poly.Count - 1
                Dim q As Point2d = poly((i + 1) Mod poly.Count)
                s += poly(i).X * q.Y - q.X * poly(i).Y
            Next
            Return s / 2
        End Function

        Private Shared Function removeCollinear(ByVal poly As List(Of Point2d)) As List(Of Point2d)
            Dim ret As New List(Of Point2d)
            For i As Integer = 0 To poly.Count - 1
                Dim prev As Point2d = poly((i + poly.Count - 1) Mod poly.Count), nxt As Point2d = poly((i + 1) Mod poly.Count)
                Dim cross As Double = (poly(i).X - prev.X) * (nxt.Y - prev.Y) - (poly(i).Y - prev.Y) * (nxt.X - prev.X)
                If Math.Abs(cross) > 0.0000001 * Math.Max(1, prev.GetDistanceTo(nxt)) Then ret.Add(poly(i))
            Next
            Return If(ret.Count >= 3, ret, poly)
        End Function

        ''' <summary>Command: boundary polylines around picked inner points (lines, polylines, arcs, circles in the
        ''' current view), added to model space on the current layer, until the user presses Enter.</summary>
        Public Shared Sub createBPoly(ByVal doc As Document)
            Dim data As BPolyData = Nothing
            Try
                Using tr As Transaction = doc.TransactionManager.StartTransaction()
                    Dim ids As ObjectIdCollection = getBaseSelection(doc, tr, getActiveViewPortCorners(doc, tr), "*LINE*,ACDBARC,ACDBCIRCLE")
                    data = prepareBaseSelection(doc, tr, ids)
                    tr.Commit()
                End Using
                If Not data.isReady Then
                    MessageAdd("Keine Grenzelemente wählbar", "TORTERIO.TORTERIOAcadConn.TORTERIOAcBPoly.createBPoly")
                    Return
                End If
                Do
                    Dim inner As Point3d = getInnerPoint(doc)
                    If Double.IsNaN(inner.X) Then Exit Do
                    Using tr As Transaction = doc.TransactionManager.StartTransaction()
                        Dim crv As Curve = findOutline(doc, tr, inner, data)
                        If crv Is Nothing Then
                            MessageAdd("Grenzpolylinie nicht erstellbar", "TORTERIO.TORTERIOAcadConn.TORTERIOAcBPoly.createBPoly")
                            doc.Editor.WriteMessage(vbLf & "Grenzpolylinie nicht erstellbar")
                        Else
                            crv.SetDatabaseDefaults(doc.Database)
                            TORTERIOAcTools.getModelSpace(tr, doc.Database, OpenMode.ForWrite).AppendEntity(crv)
                            tr.AddNewlyCreatedDBObject(crv, True)
                        End If
                        tr.Commit()
                    End Using
                Loop
            Finally
                If data IsNot Nothing Then data.myFinalize()
            End Try
        End Sub
    End Class

    ''' <summary>Point polyline: a 3D polyline through the insertion points of blocks picked one after another.</summary>
    Public NotInheritable Class TORTERIOAcKPoly
        Private Sub New()
        End Sub

        ''' <summary>Command: the user picks blocks (points) in order, Enter ends, "S" closes; the polyline goes to
        ''' model space on the current layer (at least two points).</summary>
        Public Shared Sub createKPoly(ByVal doc As Document)
            Dim ed As Editor = doc.Editor
            Dim pts As New Point3dCollection()
            Dim closed As Boolean = False
            Using tr As Transaction = doc.TransactionManager.StartTransaction()
                Do
                    Dim opts As New PromptEntityOptions(vbLf & If(pts.Count = 0, "Ersten Punkt (Block) wählen: ", "Nächsten Punkt (Block) wählen [Schliessen]: "))
                    opts.SetRejectMessage(vbLf & "Kein Block.")
                    opts.AddAllowedClass(GetType(BlockReference), True)
                    opts.AllowNone = True
                    If pts.Count > 1 Then opts.Keywords.Add("Schliessen")
                    Dim res As PromptEntityResult = ed.GetEntity(opts)
                    If res.Status = PromptStatus.Keyword Then closed = True : Exit Do
                    If res.Status <> PromptStatus.OK Then Exit Do
                    Dim br As BlockReference = CType(tr.GetObject(res.ObjectId, OpenMode.ForRead), BlockReference)
                    If pts.Count > 0 AndAlso TORTERIOAcTools.samePoint(pts(pts.Count - 1), br.Position) Then Continue Do
                    pts.Add(br.Position)
                Loop
                If pts.Count < 2 Then
                    MessageAdd("Zu wenige Punkte für eine Polylinie gewählt", "TORTERIO.TORTERIOAcadConn.TORTERIOAcKPoly.createKPoly", Nothing, MsgTypes.WarningCAD)
                    Return
                End If
                Dim pl As New Polyline3d(Poly3dType.SimplePoly, pts, closed)
                pl.SetDatabaseDefaults(doc.Database)
                TORTERIOAcTools.getModelSpace(tr, doc.Database, OpenMode.ForWrite).AppendEntity(pl)
                tr.AddNewlyCreatedDBObject(pl, True)
                tr.Commit()
                ed.WriteMessage(vbLf & "Polylinie mit " & pts.Count & " Punkten erstellt.")
            End Using
        End Sub
    End Class

End Namespace
