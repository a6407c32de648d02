' Replaces the maker's library TORTERIO.TORTERIOAcadConn (not available): only what the plug-in calls.
' This file: TORTERIODgmRaster, the raster terrain model (DGM) kept as a block "TORTERIODgmRaster_<name>".
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace TORTERIO.TORTERIOAcadConn

    ''' <summary>Raster DGM: heights on a square grid (inverse distance weighting of the source points, inside their
    ''' convex hull; with radii, grid nodes within a point's radius take its height). The block definition holds the
    ''' drawing: grid lines (or faces coloured from GridColorMin to GridColorMax), optional cell diagonals (ShowTriang)
    ''' and contour lines every ContourDistMnr (major lines every ContourDistMjr). Source points and settings are
    ''' stored in an Xrecord of the block definition; opened for write, every changed setting redraws the block.</summary>
    Public Class TORTERIODgmRaster

        Private Const BlockPrefix As String = "TORTERIODgmRaster_"
        Private Const cDictKey As String = "TORTERIODgmRaster"

        Private ReadOnly pTr As Transaction
        Private pBlockRefId As ObjectId = ObjectId.Null
        Private pBlockDefId As ObjectId = ObjectId.Null
        Private ReadOnly pForWrite As Boolean
        Private pValid As Boolean = False

        Private pPoints As New List(Of Point3d)
        Private pRadii As New List(Of Double)
        Private pGridSize As Double = 1
        Private pAngDegree As Double = 0
        Private pShowTriang As Boolean = False
        Private pShowContour As Boolean = False
        Private pContourMnr As Double = 0.5
        Private pContourMjr As Double = 2.5
        Private pSmoothing As Integer = 0
        Private pShowColors As Boolean = False
        Private pColorMin As System.Drawing.Color = System.Drawing.Color.Blue
        Private pColorMax As System.Drawing.Color = System.Drawing.Color.Red
        Private pMultithreading As Boolean = False

        ''' <summary>Creates a new raster DGM from points (radii optional, one per point) as block reference at the start
        ''' point in model space. layerName: layer of the reference ("" = current); description: of the block definition.</summary>
        Public Sub New(ByVal db As Database, ByVal tr As Transaction, ByVal name As String, ByVal startPoint As Point3d, ByVal layerName As String, ByVal description As String,
                       ByVal points As Point3dCollection, ByVal radii As DoubleCollection)
            pTr = tr
            pForWrite = True
            For Each p As Point3d In points
                pPoints.Add(p - startPoint.GetAsVector)
            Next
            If radii IsNot Nothing Then pRadii.AddRange(radii.Cast(Of Double))
            defaultsFromPoints()
            Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
            Dim blkName As String = BlockPrefix & name
            Dim n As Integer = 1
            While bt.Has(blkName)
                blkName = BlockPrefix & name & "_" & n
                n += 1
            End While
            Dim btr As New BlockTableRecord With {.Name = blkName, .Origin = Point3d.Origin}
            If Not String.IsNullOrEmpty(description) Then btr.Comments = description
            pBlockDefId = bt.Add(btr)
            tr.AddNewlyCreatedDBObject(btr, True)
            Dim br As New BlockReference(startPoint, pBlockDefId)
            br.SetDatabaseDefaults(db)
            If Not String.IsNullOrEmpty(layerName) Then br.LayerId = TORTERIOAcTools.createLayer(tr, db, layerName)
            pBlockRefId = TORTERIOAcTools.getModelSpace(tr, db, OpenMode.ForWrite).AppendEntity(br)
            tr.AddNewlyCreatedDBObject(br, True)
            pValid = True
            save()
            regen()
        End Sub

        ''' <summary>Opens an existing raster DGM from its block reference; isValid tells whether it is one.</summary>
        Public Sub New(ByVal tr As Transaction, ByVal blockRefId As ObjectId, ByVal forWrite As Boolean)
            pTr = tr
            pForWrite = forWrite
            Dim br As BlockReference = TryCast(TORTERIOAcTools.getObjectByObjectID(tr, blockRefId), BlockReference)
            If br Is Nothing Then Return
            Dim btr As BlockTableRecord = CType(tr.GetObject(br.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
            If Not btr.Name.ToUpper.StartsWith(BlockPrefix.ToUpper) OrElse btr.ExtensionDictionary.IsNull Then Return
            Dim dict As DBDictionary = CType(tr.GetObject(btr.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
            If Not dict.Contains(cDictKey) Then Return
            pBlockRefId = blockRefId
            pBlockDefId = btr.ObjectId
            load(CType(tr.GetObject(dict.GetAt(cDictKey), OpenMode.ForRead), Xrecord))
            pValid = True
        End Sub

#Region "Settings"

        Public ReadOnly Property isValid As Boolean
            Get
                Return pValid
            End Get
        End Property

        ''' <summary>Stores a changed value and redraws (only for a DGM opened for write).</summary>
        Private Sub changed()
            If pValid AndAlso pForWrite Then
                save()
                regen()
            End If
        End Sub

        Public Property GridSize As Double
            Get
                Return pGridSize
            End Get
            Set(ByVal value As Double)
                If value <= 0 OrElse value = pGridSize Then Return
                pGridSize = value : changed()
            End Set
        End Property

        ''' <summary>Rotation of the grid in degrees.</summary>
        Public Property AngDegree As Double
            Get
                Return pAngDegree
            End Get
            Set(ByVal value As Double)
                If value = pAngDegree Then Return
                pAngDegree = value : changed()
            End Set
        End Property

        Public Property ShowTriang As Boolean
            Get
                Return pShowTriang
            End Get
            Set(ByVal value As Boolean)
                If value = pShowTriang Then Return
                pShowTriang = value : changed()
            End Set
        End Property

        Public Property ShowContour As Boolean
            Get
                Return pShowContour
            End Get
            Set(ByVal value As Boolean)
                If value = pShowContour Then Return
                pShowContour = value : changed()
            End Set
        End Property

        Public Property ShowColors As Boolean
            Get
                Return pShowColors
            End Get
            Set(ByVal value As Boolean)
                If value = pShowColors Then Return
                pShowColors = value : changed()
            End Set
        End Property

        Public ReadOnly Property ContourDistMnr As Double
            Get
                Return pContourMnr
            End Get
        End Property

        Public ReadOnly Property ContourDistMjr As Double
            Get
                Return pContourMjr
            End Get
        End Property

        ''' <summary>Both contour intervals at once: {major, minor}.</summary>
        Public WriteOnly Property ContourDistALL As Double()
            Set(ByVal value As Double())
                If value Is Nothing OrElse value.Length < 2 OrElse value(1) <= 0 OrElse value(0) <= 0 Then Return
                If value(0) = pContourMjr AndAlso value(1) = pContourMnr Then Return
                pContourMjr = value(0) : pContourMnr = value(1) : changed()
            End Set
        End Property

        ''' <summary>Number of smoothing passes (3×3 mean of the grid heights).</summary>
        Public Property DGMSmoothing As Integer
            Get
                Return pSmoothing
            End Get
            Set(ByVal value As Integer)
                If value < 0 OrElse value = pSmoothing Then Return
                pSmoothing = value : changed()
            End Set
        End Property

        Public Property GridColorMin As System.Drawing.Color
            Get
                Return pColorMin
            End Get
            Set(ByVal value As System.Drawing.Color)
                If value.ToArgb = pColorMin.ToArgb Then Return
                pColorMin = value : changed()
            End Set
        End Property

        Public Property GridColorMax As System.Drawing.Color
            Get
                Return pColorMax
            End Get
            Set(ByVal value As System.Drawing.Color)
                If value.ToArgb = pColorMax.ToArgb Then Return
                pColorMax = value : changed()
            End Set
        End Property

        ''' <summary>Stored with the settings; the grid is computed in one thread.</summary>
        Public WriteOnly Property Multithreading As Boolean
            Set(ByVal value As Boolean)
                If value = pMultithreading Then Return
                pMultithreading = value
                If pValid AndAlso pForWrite Then save()
            End Set
        End Property

        ''' <summary>Erases the reference, and the block definition when no other reference uses it.</summary>
        Public Sub eraseDGM(ByVal tr As Transaction)
            If Not pValid Then Return
            tr.GetObject(pBlockRefId, OpenMode.ForWrite).Erase()
            Dim btr As BlockTableRecord = CType(tr.GetObject(pBlockDefId, OpenMode.ForRead), BlockTableRecord)
            If btr.GetBlockReferenceIds(True, False).Count = 0 Then
                btr.UpgradeOpen()
                btr.Erase()
            End If
            pValid = False
        End Sub

#End Region

#Region "Storage"

        Private Shared Function nice(ByVal v As Double) As Double
            If v <= 0 Then Return 1
            Dim e As Double = Math.Pow(10, Math.Floor(Math.Log10(v)))
            For Each m As Double In {1.0, 2.0, 5.0, 10.0}
                If v <= m * e Then Return m * e
            Next
            Return 10 * e
        End Function

        Private Sub defaultsFromPoints()
            If pPoints.Count = 0 Then Return
            Dim w As Double = pPoints.Max(Function(p) p.X) - pPoints.Min(Function(p) p.X)
            Dim h As Double = pPoints.Max(Function(p) p.Y) - pPoints.Min(Function(p) p.Y)
            Dim dz As Double = pPoints.Max(Function(p) p.Z) - pPoints.Min(Function(p) p.Z)
            pGridSize = nice(Math.Max(w, h) / 50)
            pContourMnr = nice(dz / 20)
            pContourMjr = 5 * pContourMnr
        End Sub

        Private Sub save()
            Dim btr As BlockTableRecord = CType(pTr.GetObject(pBlockDefId, OpenMode.ForWrite), BlockTableRecord)
            If btr.ExtensionDictionary.IsNull Then btr.CreateExtensionDictionary()
            Dim dict As DBDictionary = CType(pTr.GetObject(btr.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
            Dim xr As Xrecord
            If dict.Contains(cDictKey) Then
                xr = CType(pTr.GetObject(dict.GetAt(cDictKey), OpenMode.ForWrite), Xrecord)
            Else
                xr = New Xrecord()
                dict.SetAt(cDictKey, xr)
                pTr.AddNewlyCreatedDBObject(xr, True)
            End If
            Dim rb As New ResultBuffer(
                New TypedValue(CInt(DxfCode.Real), pGridSize), New TypedValue(CInt(DxfCode.Real), pAngDegree),
                New TypedValue(CInt(DxfCode.Int16), CShort(If(pShowTriang, 1, 0))), New TypedValue(CInt(DxfCode.Int16), CShort(If(pShowContour, 1, 0))),
                New TypedValue(CInt(DxfCode.Real), pContourMnr), New TypedValue(CInt(DxfCode.Real), pContourMjr),
                New TypedValue(CInt(DxfCode.Int16), CShort(pSmoothing)), New TypedValue(CInt(DxfCode.Int16), CShort(If(pShowColors, 1, 0))),
                New TypedValue(90, pColorMin.ToArgb), New TypedValue(90, pColorMax.ToArgb),
                New TypedValue(CInt(DxfCode.Int16), CShort(If(pMultithreading, 1, 0))))
            For i As Integer = 0 To pPoints.Count - 1
                rb.Add(New TypedValue(10, pPoints(i)))
                rb.Add(New TypedValue(CInt(DxfCode.Real), If(i < pRadii.Count, pRadii(i), 0.0)))
            Next
            xr.Data = rb
        End Sub

        Private Sub load(ByVal xr As Xrecord)
            Dim v() As TypedValue = xr.Data.AsArray
            pGridSize = CDbl(v(0).Value) : pAngDegree = CDbl(v(1).Value)
            pShowTriang = CShort(v(2).Value) <> 0 : pShowContour = CShort(v(3).Value) <> 0
            pContourMnr = CDbl(v(4).Value) : pContourMjr = CDbl(v(5).Value)
            pSmoothing = CShort(v(6).Value) : pShowColors = CShort(v(7).Value) <> 0
            pColorMin = System.Drawing.Color.FromArgb(CInt(v(8).Value)) : pColorMax = System.Drawing.Color.FromArgb(CInt(v(9).Value))
            pMultithreading = CShort(v(10).Value) <> 0
            pPoints.Clear() : pRadii.Clear()
            Dim hasRadius As Boolean = False
            For i As Integer = 11 To v.Length - 2 Step 2
                pPoints.Add(CType(v(i).Value, Point3d))
                pRadii.Add(CDbl(v(i + 1).Value))
                If CDbl(v(i + 1).Value) > 0 Then hasRadius = True
            Next
            If Not hasRadius Then pRadii.Clear()
        End Sub

#End Region

#Region "Grid and drawing"

        ''' <summary>Convex hull (counter-clockwise) of points in XY.</summary>
        Private Shared Function hull(ByVal pts As List(Of Point2d)) As List(Of Point2d)
            Dim s As List(Of Point2d) = pts.OrderBy(Function(p) p.X).ThenBy(Function(p) p.Y).ToList
            If s.Count < 3 Then Return s
            Dim cross = Function(o As Point2d, a As Point2d, b As Point2d) (a.X - o.X) * (b.Y - o.Y) - (a.Y - o.Y) * (b.X - o.X)
            Dim h As New List(Of Point2d)
            For pass As Integer = 0 To 1
                Dim start As Integer = h.Count
                For Each p As Point2d In If(pass = 0, s, Enumerable.Reverse(s).ToList)
                    While h.Count >= start + 2 AndAlso cross(h(h.Count - 2), h(h.Count - 1), p) <= 0
                        h.RemoveAt(h.Count - 1)
                    End While
                    h.Add(p)
                Next
                h.RemoveAt(h.Count - 1)
            Next
            Return h
        End Function

        Private Shared Function insideConvex(ByVal p As Point2d, ByVal h As List(Of Point2d), ByVal tol As Double) As Boolean
            If h.Count < 3 Then Return False
            For i As Integer = 0 To h.Count - 1
                Dim a As Point2d = h(i), b As Point2d = h((i + 1) Mod h.Count)
                Dim c As Double = (b.X - a.X) * (p.Y - a.Y) - (b.Y - a.Y) * (p.X - a.X)
                If c < -tol * a.GetDistanceTo(b) Then Return False
            Next
            Return True
        End Function

        ''' <summary>Heights of the grid nodes (NaN outside the hull of the points); nodes in the grid frame.</summary>
        Private Function computeGrid(ByRef nx As Integer, ByRef ny As Integer, ByRef toBlock As Matrix3d) As Double(,)
            Dim rot As Double = pAngDegree * Math.PI / 180
            Dim toGrid As Matrix3d = Matrix3d.Rotation(-rot, Vector3d.ZAxis, Point3d.Origin)
            toBlock = Matrix3d.Rotation(rot, Vector3d.ZAxis, Point3d.Origin)
            Dim gp As List(Of Point3d) = pPoints.Select(Function(p) p.TransformBy(toGrid)).ToList
            Dim minX As Double = gp.Min(Function(p) p.X), minY As Double = gp.Min(Function(p) p.Y)
            nx = CInt(Math.Floor((gp.Max(Function(p) p.X) - minX) / pGridSize)) + 1
            ny = CInt(Math.Floor((gp.Max(Function(p) p.Y) - minY) / pGridSize)) + 1
            toBlock = toBlock * Matrix3d.Displacement(New Vector3d(minX, minY, 0))
            Dim h As List(Of Point2d) = hull(gp.Select(Function(p) New Point2d(p.X - minX, p.Y - minY)).ToList)
            Dim z(nx, ny) As Double
            For i As Integer = 0 To nx
                For j As Integer = 0 To ny
                    Dim q As New Point2d(i * pGridSize, j * pGridSize)
                    If Not insideConvex(q, h, pGridSize * 0.001) Then z(i, j) = Double.NaN : Continue For
                    Dim sw As Double = 0, sz As Double = 0, fixedZ As Double = Double.NaN, fixedD As Double = Double.MaxValue
                    For k As Integer = 0 To gp.Count - 1
                        Dim d As Double = Math.Sqrt((gp(k).X - minX - q.X) ^ 2 + (gp(k).Y - minY - q.Y) ^ 2)
                        If d < 0.000001 OrElse (k < pRadii.Count AndAlso d <= pRadii(k)) Then
                            If d < fixedD Then fixedD = d : fixedZ = gp(k).Z
                            Continue For
                        End If
                        sw += 1 / (d * d) : sz += gp(k).Z / (d * d)
                    Next
                    z(i, j) = If(Double.IsNaN(fixedZ), sz / sw, fixedZ)
                Next
            Next
            For pass As Integer = 1 To pSmoothing
                Dim s(nx, ny) As Double
                For i As Integer = 0 To nx
                    For j As Integer = 0 To ny
                        If Double.IsNaN(z(i, j)) Then s(i, j) = Double.NaN : Continue For
                        Dim sum As Double = 0, cnt As Integer = 0
                        For di As Integer = -1 To 1
                            For dj As Integer = -1 To 1
                                Dim a As Integer = i + di, b As Integer = j + dj
                                If a >= 0 AndAlso a <= nx AndAlso b >= 0 AndAlso b <= ny AndAlso Not Double.IsNaN(z(a, b)) Then sum += z(a, b) : cnt += 1
                            Next
                        Next
                        s(i, j) = sum / cnt
                    Next
                Next
                z = s
            Next
            Return z
        End Function

        ''' <summary>Redraws the block definition from points and settings.</summary>
        Private Sub regen()
            Dim btr As BlockTableRecord = CType(pTr.GetObject(pBlockDefId, OpenMode.ForWrite), BlockTableRecord)
            For Each id As ObjectId In btr.Cast(Of ObjectId).ToList
                pTr.GetObject(id, OpenMode.ForWrite).Erase()
            Next
            If pPoints.Count < 3 Then Return
            Dim nx, ny As Integer
            Dim toBlock As Matrix3d
            Dim z As Double(,) = computeGrid(nx, ny, toBlock)
            Dim zMin As Double = Double.MaxValue, zMax As Double = Double.MinValue
            For Each v As Double In z
                If Not Double.IsNaN(v) Then zMin = Math.Min(zMin, v) : zMax = Math.Max(zMax, v)
            Next
            Dim node = Function(i As Integer, j As Integer) New Point3d(i * pGridSize, j * pGridSize, z(i, j)).TransformBy(toBlock)
            Dim ok = Function(i As Integer, j As Integer) Not Double.IsNaN(z(i, j))
            Dim add = Sub(ent As Entity, colorIdx As Short)
                          ent.Layer = "0"
                          ent.ColorIndex = colorIdx
                          btr.AppendEntity(ent)
                          pTr.AddNewlyCreatedDBObject(ent, True)
                      End Sub
            For i As Integer = 0 To nx
                For j As Integer = 0 To ny
                    If Not ok(i, j) Then Continue For
                    If i < nx AndAlso ok(i + 1, j) AndAlso Not pShowColors Then add(New Line(node(i, j), node(i + 1, j)), 0)
                    If j < ny AndAlso ok(i, j + 1) AndAlso Not pShowColors Then add(New Line(node(i, j), node(i, j + 1)), 0)
                    If i < nx AndAlso j < ny AndAlso ok(i + 1, j) AndAlso ok(i, j + 1) AndAlso ok(i + 1, j + 1) Then
                        If pShowColors Then
                            Dim f As New Face(node(i, j), node(i + 1, j), node(i + 1, j + 1), node(i, j + 1), True, True, True, True)
                            add(f, 0)
                            f.Color = heightColor((z(i, j) + z(i + 1, j) + z(i + 1, j + 1) + z(i, j + 1)) / 4, zMin, zMax)
                        End If
                        If pShowTriang Then add(New Line(node(i, j), node(i + 1, j + 1)), 8)
                        If pShowContour Then
                            contourTriangle(node(i, j), node(i + 1, j), node(i + 1, j + 1), add)
                            contourTriangle(node(i, j), node(i + 1, j + 1), node(i, j + 1), add)
                        End If
                    End If
                Next
            Next
        End Sub

        Private Function heightColor(ByVal zv As Double, ByVal zMin As Double, ByVal zMax As Double) As Color
            Dim t As Double = If(zMax > zMin, (zv - zMin) / (zMax - zMin), 0)
            Dim lerp = Function(a As Byte, b As Byte) CByte(Math.Round(a + (CInt(b) - a) * t))
            Return Color.FromRgb(lerp(pColorMin.R, pColorMax.R), lerp(pColorMin.G, pColorMax.G), lerp(pColorMin.B, pColorMax.B))
        End Function

        ''' <summary>Contour pieces of one triangle for every multiple of the minor interval (major ones in colour 1).</summary>
        Private Sub contourTriangle(ByVal a As Point3d, ByVal b As Point3d, ByVal c As Point3d, ByVal add As Action(Of Entity, Short))
            If pContourMnr <= 0 Then Return
            Dim lo As Double = Math.Min(a.Z, Math.Min(b.Z, c.Z)), hi As Double = Math.Max(a.Z, Math.Max(b.Z, c.Z))
            Dim k0 As Long = CLng(Math.Ceiling(lo / pContourMnr)), k1 As Long = CLng(Math.Floor(hi / pContourMnr))
            If k1 - k0 > 10000 Then Return
            For k As Long = k0 To k1
                Dim lvl As Double = k * pContourMnr
                Dim pts As New List(Of Point3d)
                For Each e As Point3d() In {New Point3d() {a, b}, New Point3d() {b, c}, New Point3d() {c, a}}
                    Dim z0 As Double = e(0).Z - lvl, z1 As Double = e(1).Z - lvl
                    If (z0 < 0 AndAlso z1 >= 0) OrElse (z0 >= 0 AndAlso z1 < 0) Then
                        pts.Add(e(0) + (e(1) - e(0)) * (z0 / (z0 - z1)))
                    End If
                Next
                If pts.Count = 2 Then
                    Dim isMajor As Boolean = pContourMjr > 0 AndAlso Math.Abs(lvl / pContourMjr - Math.Round(lvl / pContourMjr)) < 0.000001
                    add(New Line(pts(0), pts(1)), If(isMajor, CShort(1), CShort(3)))
                End If
            Next
        End Sub

#End Region

    End Class

End Namespace
