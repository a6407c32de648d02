Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Older HMap geometry functions.
''' </summary>
Public Class HMapFunctionsOLD

    ''' <summary>
    ''' Rounds the coordinates of the model space geometry (line and polyline vertices, circle and
    ''' arc centres, points, block and text positions) to a raster. Raster 0 takes the drawing's
    ''' SNAP distance (SNAPUNIT). Returns the ids of the objects that were moved.
    ''' </summary>
    Public Shared Function rasterGeom(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal Raster As Double) As Collection
        Dim changed As New Collection
        ' A raster of zero or below is replaced by the X value of the drawing's SNAPUNIT.
        If Raster <= 0 Then Raster = CType(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("SNAPUNIT"), Point2d).X
        ' If the snap distance is also zero or below, nothing is moved and an empty collection is
        ' returned.
        If Raster <= 0 Then Return changed
        ' Snaps a value to the nearest multiple of Raster. With Raster 0.5, the value 1.3 gives
        ' 2.6 steps, which rounds to 3, so the result is 1.5. Math.Round rounds exact halves to
        ' the even step, so 0.25 gives 0.
        Dim r As Func(Of Double, Double) = Function(v) Math.Round(v / Raster) * Raster
        Dim r3 As Func(Of Point3d, Point3d) = Function(p) New Point3d(r(p.X), r(p.Y), r(p.Z))
        ' Model space is opened for read only. Each entity is upgraded to write only when one of
        ' its coordinates changes.
        Dim ms As BlockTableRecord = CType(TrAct.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(AcadDoc.Database), OpenMode.ForRead), BlockTableRecord)
        For Each id As ObjectId In ms
            Dim ent As Entity = CType(TrAct.GetObject(id, OpenMode.ForRead), Entity)
            Dim moved As Boolean = False
            If TypeOf ent Is Line Then
                Dim l As Line = CType(ent, Line)
                If l.StartPoint <> r3(l.StartPoint) OrElse l.EndPoint <> r3(l.EndPoint) Then
                    l.UpgradeOpen() : l.StartPoint = r3(l.StartPoint) : l.EndPoint = r3(l.EndPoint) : moved = True
                End If
            ElseIf TypeOf ent Is Polyline Then
                Dim pl As Polyline = CType(ent, Polyline)
                ' Only the X and Y of each vertex are rounded. The polyline's elevation is left
                ' unchanged.
                For i As Integer = 0 To pl.NumberOfVertices - 1
                    Dim p As Point2d = pl.GetPoint2dAt(i)
                    Dim q As New Point2d(r(p.X), r(p.Y))
                    If p <> q Then
                        ' Several vertices can change, so the polyline is upgraded only on the
                        ' first change.
                        If Not pl.IsWriteEnabled Then pl.UpgradeOpen()
                        pl.SetPointAt(i, q) : moved = True
                    End If
                Next
            ElseIf TypeOf ent Is Circle Then
                Dim c As Circle = CType(ent, Circle)
                ' Only the centre is rounded. The radius is kept.
                If c.Center <> r3(c.Center) Then c.UpgradeOpen() : c.Center = r3(c.Center) : moved = True
            ElseIf TypeOf ent Is Arc Then
                Dim a As Arc = CType(ent, Arc)
                ' Only the centre is rounded. The radius and angles are kept.
                If a.Center <> r3(a.Center) Then a.UpgradeOpen() : a.Center = r3(a.Center) : moved = True
            ElseIf TypeOf ent Is DBPoint Then
                Dim pt As DBPoint = CType(ent, DBPoint)
                If pt.Position <> r3(pt.Position) Then pt.UpgradeOpen() : pt.Position = r3(pt.Position) : moved = True
            ElseIf TypeOf ent Is BlockReference Then
                Dim br As BlockReference = CType(ent, BlockReference)
                If br.Position <> r3(br.Position) Then
                    br.UpgradeOpen()
                    ' The block is moved by the vector from its current position to the rounded
                    ' one, not by setting Position.
                    br.TransformBy(Matrix3d.Displacement(br.Position.GetVectorTo(r3(br.Position)))) : moved = True
                End If
            ElseIf TypeOf ent Is DBText Then
                Dim t As DBText = CType(ent, DBText)
                If t.Position <> r3(t.Position) Then
                    t.UpgradeOpen()
                    t.TransformBy(Matrix3d.Displacement(t.Position.GetVectorTo(r3(t.Position)))) : moved = True
                End If
            End If
            ' Each moved entity is added once, however many of its points changed.
            If moved Then changed.Add(id)
        Next
        ' The edits live in TrAct, so they persist only if the caller commits it.
        Return changed
    End Function

End Class
