Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools

''' <summary>
''' DGM (digitales Geländemodell): services over the triangulated terrain models (Civil 3D TIN
''' surfaces) of the drawing - find/pick/create a DGM, add points, borders, islands, breaklines,
''' contour labels, and heights along a curve (for profiles, cross sections and 3D projection).
''' </summary>
Public Class HMapDGM

    Public Enum CivilStyleTypeEnum
        AlignmentStyle = 0
        ProfileStyle = 1
        ProfileViewStyle = 2
        SectionLineStyle = 3
        SectionViewStyle = 4
    End Enum

    Private Shared pInitDone As Boolean = False

    ''' <summary>Layer names and options of the DGM functions.</summary>
    Public Class HMapDGM_Properties
        ''' <summary>Layer for 2D breaklines (heights come from the DGM itself).</summary>
        Public ReadOnly Property BreakLines2DCreateLayer As String = "HMap_DGM_Bruchkanten_2D"
        ''' <summary>Layer for 3D breaklines (heights of the vertices).</summary>
        Public ReadOnly Property BreakLines3DCreateLayer As String = "HMap_DGM_Bruchkanten_3D"
        ''' <summary>Layer for contour breaklines (3D polylines along a contour).</summary>
        Public ReadOnly Property BreakLinesContourBreakLayerCreateLayer As String = "HMap_DGM_Hoehenlinien_BK"

        ''' <summary>Points with height 0 have no measured height and are left out of a DGM.</summary>
        Public Shared Function HMapDGM_DGMIgnoreZ0() As Boolean
            Return True
        End Function
    End Class

#Region "Civil available"
    ''' <summary>True when the terrain module (Civil 3D) is loaded in this AutoCAD.</summary>
    Public Shared Function checkAeccApp(ByVal AcadAppCOM As Object) As Boolean
        Try
            Return civilLoaded()
        Catch ex As System.Exception
            ' the Civil assembly is not there
            Return False
        End Try
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Shared Function civilLoaded() As Boolean
        Return GetType(TinSurface).Assembly IsNot Nothing
    End Function

    ''' <summary>Prepares the DGM functions; False (with a message) without the terrain module.</summary>
    Public Shared Function Init(ByVal AcadAppCOM As Object) As Boolean
        If Not pInitDone Then pInitDone = checkAeccApp(AcadAppCOM)
        If Not pInitDone Then TORTERIOMessaging.MessageAdd2("Für die Verwendung von trianguliertem DGM ist Autodesk Civil 3D erforderlich", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
        Return pInitDone
    End Function

    Public Shared Sub myFinalize()
        pInitDone = False
    End Sub

    ''' <summary>Drawing scale (1:x) for the DGM labels of the document.</summary>
    Public Shared Sub setAecDwgScale(ByVal AcadDoc As Document, ByVal Scale As Double)
        If AcadDoc Is Nothing OrElse Scale <= 0 OrElse Not checkAeccApp(Nothing) Then Return
        Autodesk.Civil.ApplicationServices.CivilDocument.GetCivilDocument(AcadDoc.Database).DrawingScale = Scale
    End Sub
#End Region

#Region "find / pick / create"
    ''' <summary>Ids of all DGMs (TIN surfaces) in model space.</summary>
    Public Shared Function getDgms(ByVal AcadDoc As Document, ByVal TrAct As Transaction) As ObjectIdCollection
        Dim ids As New ObjectIdCollection
        If AcadDoc Is Nothing OrElse TrAct Is Nothing OrElse Not checkAeccApp(Nothing) Then Return ids
        Dim ms As BlockTableRecord = CType(TrAct.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(AcadDoc.Database), OpenMode.ForRead), BlockTableRecord)
        For Each id As ObjectId In ms
            If Not id.IsErased AndAlso TypeOf TrAct.GetObject(id, OpenMode.ForRead) Is TinSurface Then ids.Add(id)
        Next
        Return ids
    End Function

    Public Shared Function DGMCount(ByVal AcadDoc As Document) As Integer
        If AcadDoc Is Nothing Then Return 0
        Using tr As Transaction = AcadDoc.Database.TransactionManager.StartTransaction()
            Dim n As Integer = getDgms(AcadDoc, tr).Count
            tr.Commit()
            Return n
        End Using
    End Function

    ''' <summary>The DGM to work on: the only one of the drawing, else the one the user picks. Null (with a message) when there is none.</summary>
    Public Shared Function selectDgm(ByVal TrAct As Transaction, ByVal AcadDoc As Document) As ObjectId
        Dim dgms As ObjectIdCollection = getDgms(AcadDoc, TrAct)
        If dgms.Count = 0 Then
            TORTERIOMessaging.MessageAdd2("Kein DGM (Geländemodell) in der Zeichnung vorhanden", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            TORTERIOAcConn.AcSendMessage(vbCr & "Kein DGM (Geländemodell) in der Zeichnung vorhanden", True, False, True)
            Return ObjectId.Null
        End If
        If dgms.Count = 1 Then
            TORTERIOAcConn.AcSendMessage(vbCr & "DGM '" & CType(TrAct.GetObject(dgms(0), OpenMode.ForRead), TinSurface).Name & "' gewählt", True, False, True)
            Return dgms(0)
        End If
        Dim opts As New PromptEntityOptions(vbCr & "DGM wählen: ")
        opts.SetRejectMessage(vbCr & "Gewähltes Objekt ist kein DGM")
        opts.AddAllowedClass(GetType(TinSurface), False)
        Dim res As PromptEntityResult = AcadDoc.Editor.GetEntity(opts)
        If res.Status = PromptStatus.OK Then Return res.ObjectId
        Return ObjectId.Null
    End Function

    ''' <summary>DGM of this name (created when missing and Create is set); its ObjectId, or Nothing.</summary>
    Public Shared Function DGMGetCreate(ByVal AcadDoc As Document, ByVal Name As String, ByVal Description As String, ByVal Create As Boolean) As Object
        If AcadDoc Is Nothing OrElse String.IsNullOrWhiteSpace(Name) OrElse Not Init(Nothing) Then Return Nothing
        Using tr As Transaction = AcadDoc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In getDgms(AcadDoc, tr)
                If String.Equals(CType(tr.GetObject(id, OpenMode.ForRead), TinSurface).Name, Name.Trim, StringComparison.OrdinalIgnoreCase) Then
                    tr.Commit()
                    Return id
                End If
            Next
            If Not Create Then
                tr.Commit()
                Return Nothing
            End If
            Dim newId As ObjectId = TinSurface.Create(AcadDoc.Database, Name.Trim)
            CType(tr.GetObject(newId, OpenMode.ForWrite), TinSurface).Description = Description
            tr.Commit()
            TORTERIOAcConn.AcSendMessage(vbCr & "DGM '" & Name.Trim & "' erstellt", True, False, True)
            Return newId
        End Using
    End Function

    ''' <summary>Adds points (x, y, z one after the other) to the DGM got from DGMGetCreate.</summary>
    Public Shared Function DGMAddPoints(ByVal AcadDoc As Document, ByVal DGM As Object, ByVal Points() As Double) As Boolean
        If AcadDoc Is Nothing OrElse DGM Is Nothing OrElse Points Is Nothing OrElse Points.Length < 3 Then Return False
        Try
            Dim pts As New Point3dCollection
            For i As Integer = 0 To Points.Length - 3 Step 3
                pts.Add(New Point3d(Points(i), Points(i + 1), Points(i + 2)))
            Next
            Using tr As Transaction = AcadDoc.Database.TransactionManager.StartTransaction()
                Dim surf As TinSurface = CType(tr.GetObject(CType(DGM, ObjectId), OpenMode.ForWrite), TinSurface)
                surf.AddVertices(pts)
                tr.Commit()
                TORTERIOAcConn.AcSendMessage(vbCr & pts.Count & " Punkte ins DGM '" & surf.Name & "' übernommen", True, False, True)
            End Using
            Return True
        Catch ex As System.Exception
            TORTERIOMessaging.MessageAdd("Punkte konnten nicht ins DGM übernommen werden", "TORTERIO.HMap.HMapDGM.DGMAddPoints", ex)
            Return False
        End Try
    End Function
#End Region

#Region "borders, islands, breaklines"
    Private Shared Function curvePlanPoints(ByVal Crv As Curve) As Point2dCollection
        Dim res As New Point2dCollection
        For Each p As Point3d In TORTERIOCurveSegmented.CurveToPoints_SegArcsOnly(Crv, 0, 0)
            If res.Count = 0 OrElse res(res.Count - 1).GetDistanceTo(New Point2d(p.X, p.Y)) > 0.000001 Then res.Add(New Point2d(p.X, p.Y))
        Next
        If res.Count > 1 AndAlso res(0).GetDistanceTo(res(res.Count - 1)) < 0.000001 Then res.RemoveAt(res.Count - 1)
        Return res
    End Function

    ''' <summary>Outer border of the DGM from a closed curve; ReplaceExisting replaces a border of the same name.</summary>
    Public Shared Function setDGMBorder(ByVal TrAct As Transaction, ByVal AcadDoc As Document, ByVal DgmID As ObjectId, ByVal Border As Curve, ByVal ReplaceExisting As Boolean, ByVal BorderName As String) As Boolean
        Try
            If Border Is Nothing OrElse Not Border.Closed Then
                TORTERIOMessaging.MessageAdd2("Umgrenzung muss eine geschlossene Polylinie sein", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                Return False
            End If
            Dim surf As TinSurface = CType(TrAct.GetObject(DgmID, OpenMode.ForWrite), TinSurface)
            Dim name As String = If(ReplaceExisting, BorderName, BorderName & "$" & Border.Handle.ToString)
            surf.AddBoundary(name, curvePlanPoints(Border), SurfaceBoundaryType.Outer)
            Return True
        Catch ex As System.Exception
            TORTERIOMessaging.MessageAdd("Umgrenzung konnte nicht gesetzt werden", "TORTERIO.HMap.HMapDGM.setDGMBorder", ex)
            Return False
        End Try
    End Function

    Private Shared Function addBoundaries(ByVal TrAct As Transaction, ByVal DgmID As ObjectId, ByVal CurveIDs As ObjectIdCollection, ByVal Type As SurfaceBoundaryType, ByVal Prefix As String) As Boolean
        Dim surf As TinSurface = CType(TrAct.GetObject(DgmID, OpenMode.ForWrite), TinSurface)
        Dim n As Integer = 0
        For Each id As ObjectId In CurveIDs
            Dim crv As Curve = TryCast(TrAct.GetObject(id, OpenMode.ForRead), Curve)
            If crv Is Nothing OrElse Not crv.Closed Then
                TORTERIOAcConn.AcSendMessage(vbCr & "Element &h" & id.Handle.ToString & " ist nicht geschlossen, übergangen", True, False, True)
                Continue For
            End If
            surf.AddBoundary(Prefix & "$" & id.Handle.ToString, curvePlanPoints(crv), Type)
            n += 1
        Next
        Return n > 0
    End Function

    ''' <summary>Islands (closed curves): the DGM is hidden inside them.</summary>
    Public Shared Function setDGMBorder_AddIslands(ByVal TrAct As Transaction, ByVal DgmID As ObjectId, ByVal CurveIDs As ObjectIdCollection) As Boolean
        Return addBoundaries(TrAct, DgmID, CurveIDs, SurfaceBoundaryType.Hide, "HMapIsland")
    End Function

    ''' <summary>Islands inside islands: the DGM shows again inside them.</summary>
    Public Shared Function setDGMBorder_AddIslandIslands(ByVal TrAct As Transaction, ByVal DgmID As ObjectId, ByVal CurveIDs As ObjectIdCollection) As Boolean
        Return addBoundaries(TrAct, DgmID, CurveIDs, SurfaceBoundaryType.Show, "HMapIslandIsland")
    End Function

    ''' <summary>Curves of model space on one of the layers, as breaklines (2D ones take their heights from the DGM).</summary>
    Private Shared Function addBreakLinesFromLayers(ByVal TrAct As Transaction, ByVal AcadDoc As Document, ByVal DgmID As ObjectId, ByVal Layers2D As String(), ByVal Layers3D As String()) As Boolean
        Dim surf As TinSurface = CType(TrAct.GetObject(DgmID, OpenMode.ForWrite), TinSurface)
        Dim lines As New List(Of Point3dCollection)
        Dim ms As BlockTableRecord = CType(TrAct.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(AcadDoc.Database), OpenMode.ForRead), BlockTableRecord)
        For Each id As ObjectId In ms
            If id.IsErased Then Continue For
            Dim crv As Curve = TryCast(TrAct.GetObject(id, OpenMode.ForRead), Curve)
            If crv Is Nothing Then Continue For
            Dim is2D As Boolean = Layers2D.Any(Function(l) l.Equals(crv.Layer, StringComparison.OrdinalIgnoreCase))
            If Not is2D AndAlso Not Layers3D.Any(Function(l) l.Equals(crv.Layer, StringComparison.OrdinalIgnoreCase)) Then Continue For
            Dim pts As New Point3dCollection
            For Each p As Point3d In segmentCurve(crv, My.Settings.HMapArcSegmentation_DGM_ChordHeight)
                If is2D Then
                    Try
                        pts.Add(New Point3d(p.X, p.Y, surf.FindElevationAtXY(p.X, p.Y)))
                    Catch ex As Autodesk.Civil.PointNotOnEntityException
                        ' vertex outside the DGM: left out
                    End Try
                Else
                    pts.Add(p)
                End If
            Next
            If pts.Count > 1 Then lines.Add(pts)
        Next
        If lines.Count = 0 Then
            TORTERIOMessaging.MessageAdd2("Keine Bruchkanten auf den Layern " & String.Join(", ", Layers2D.Concat(Layers3D)) & " gefunden", Nothing, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
            Return False
        End If
        ' a curve the DGM already holds (same vertices in plan) is not added again
        lines = lines.Where(Function(pts) Not surf.Breaklines.Any(Function(b) b.Length = pts.Count AndAlso Enumerable.Range(0, b.Length).All(Function(i) Math.Abs(b(i).X - pts(i).X) < 0.000001 AndAlso Math.Abs(b(i).Y - pts(i).Y) < 0.000001))).ToList()
        surf.AddStandardBreaklines(lines)
        TORTERIOAcConn.AcSendMessage(vbCr & lines.Count & " Bruchkante(n) ins DGM '" & surf.Name & "' übernommen", True, False, True)
        Return True
    End Function

    ''' <summary>2D and 3D breaklines (drawn on their layers) into the DGM.</summary>
    Public Shared Function setDGMBreakLines(ByVal TrAct As Transaction, ByVal AcadDoc As Document, ByVal DgmID As ObjectId) As Boolean
        Try
            Dim props As New HMapDGM_Properties
            Return addBreakLinesFromLayers(TrAct, AcadDoc, DgmID, {props.BreakLines2DCreateLayer}, {props.BreakLines3DCreateLayer})
        Catch ex As System.Exception
            TORTERIOMessaging.MessageAdd("Bruchkanten konnten nicht übernommen werden", "TORTERIO.HMap.HMapDGM.setDGMBreakLines", ex)
            Return False
        End Try
    End Function

    ''' <summary>Contour breaklines (3D, drawn along contours on their layer) into the DGM.</summary>
    Public Shared Function setDGMContourBreaks(ByVal TrAct As Transaction, ByVal AcadDoc As Document, ByVal DgmID As ObjectId) As Boolean
        Try
            Return addBreakLinesFromLayers(TrAct, AcadDoc, DgmID, New String() {}, {New HMapDGM_Properties().BreakLinesContourBreakLayerCreateLayer})
        Catch ex As System.Exception
            TORTERIOMessaging.MessageAdd("Höhenlinien-Bruchkanten konnten nicht übernommen werden", "TORTERIO.HMap.HMapDGM.setDGMContourBreaks", ex)
            Return False
        End Try
    End Function

    ''' <summary>Contour labels: along a line the user shows, each crossing of a contour (every metre) gets its height as text.</summary>
    Public Shared Function setDGMContourText(ByVal TrAct As Transaction, ByVal AcadDoc As Document, ByVal DgmID As ObjectId) As Boolean
        Try
            Dim p1 As New Point3d, p2 As New Point3d, ok As Boolean = False
            TORTERIOAcTools.getPoint(AcadDoc.Editor, vbCr & "Beschriftungslinie Startpunkt: ", p1, ok, -1, False)
            If Not ok Then Return False
            ok = False
            TORTERIOAcTools.getPoint(AcadDoc.Editor, vbCr & "Beschriftungslinie Endpunkt: ", p2, ok, -1, False)
            If Not ok Then Return False
            Dim surf As TinSurface = CType(TrAct.GetObject(DgmID, OpenMode.ForRead), TinSurface)
            Dim samples As Point3dCollection = surf.SampleElevations(p1, p2)
            If samples.Count < 2 Then
                TORTERIOMessaging.MessageAdd2("Beschriftungslinie liegt nicht auf dem DGM", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                Return False
            End If
            Const interval As Double = 1.0
            Dim scale As Double = Autodesk.Civil.ApplicationServices.CivilDocument.GetCivilDocument(AcadDoc.Database).DrawingScale
            Dim ms As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
            Dim layId As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, "HMap_DGM_Hoehenlinien_Text")
            Dim n As Integer = 0
            For i As Integer = 0 To samples.Count - 2
                Dim a As Point3d = samples(i), b As Point3d = samples(i + 1)
                If Math.Abs(b.Z - a.Z) < 0.000000001 Then Continue For
                For k As Double = Math.Ceiling(Math.Min(a.Z, b.Z) / interval) To Math.Floor(Math.Max(a.Z, b.Z) / interval)
                    Dim z As Double = k * interval
                    If z = b.Z AndAlso i < samples.Count - 2 Then Continue For
                    Dim u As Double = (z - a.Z) / (b.Z - a.Z)
                    Dim txt As New DBText With {.TextString = Format(z, "0.0").Replace(",", "."), .Height = 2.0 * scale / 1000.0,
                                                .HorizontalMode = TextHorizontalMode.TextCenter, .VerticalMode = TextVerticalMode.TextVerticalMid,
                                                .Rotation = New Vector2d(p2.X - p1.X, p2.Y - p1.Y).Angle + Math.PI / 2}
                    If layId.IsValid Then txt.LayerId = layId
                    TORTERIOAcTools.setPositionPoint(txt, New Point3d(a.X + (b.X - a.X) * u, a.Y + (b.Y - a.Y) * u, z))
                    ms.AppendEntity(txt)
                    TrAct.AddNewlyCreatedDBObject(txt, True)
                    n += 1
                Next
            Next
            TORTERIOAcConn.AcSendMessage(vbCr & n & " Höhenlinien beschriftet", True, False, True)
            Return n > 0
        Catch ex As System.Exception
            TORTERIOMessaging.MessageAdd("Höhenlinien konnten nicht beschriftet werden", "TORTERIO.HMap.HMapDGM.setDGMContourText", ex)
            Return False
        End Try
    End Function
#End Region

#Region "heights along a curve"
    ''' <summary>Vertices of a curve, curved parts split until no chord is farther than Tolerance from the curve.</summary>
    Private Shared Function segmentCurve(ByVal Crv As Curve, ByVal Tolerance As Double) As Point3dCollection
        Dim pts As Point3dCollection = TORTERIOCurveSegmented.CurveToPoints_SegArcsOnly(Crv, 0, 0)
        If Tolerance <= 0 OrElse pts.Count < 2 Then Return pts
        Dim res As New Point3dCollection
        res.Add(pts(0))
        For i As Integer = 0 To pts.Count - 2
            refine(Crv, pts(i), pts(i + 1), Tolerance, res, 0)
        Next
        Return res
    End Function

    Private Shared Sub refine(ByVal Crv As Curve, ByVal A As Point3d, ByVal B As Point3d, ByVal Tolerance As Double, ByVal Res As Point3dCollection, ByVal Depth As Integer)
        Dim mid As Point3d = A + (B - A) * 0.5
        Dim onCrv As Point3d = Crv.GetClosestPointTo(mid, False)
        If Depth < 10 AndAlso onCrv.DistanceTo(mid) > Tolerance Then
            refine(Crv, A, onCrv, Tolerance, Res, Depth + 1)
            refine(Crv, onCrv, B, Tolerance, Res, Depth + 1)
        Else
            Res.Add(B)
        End If
    End Sub

    ''' <summary>
    ''' Points of the DGM below a curve (in plan): the curve's vertices (curved parts in chords no farther than ChordHeight from the curve)
    ''' and every crossing with a triangle edge, with the DGM height, in the curve's direction.
    ''' Parts of the curve outside the DGM give no points. Nothing when the DGM cannot be read.
    ''' </summary>
    Public Shared Function getDGMPointsFromCurve(ByVal TrAct As Transaction, ByVal AcadDoc As Document, ByVal DgmID As ObjectId, ByVal Crv As Curve, ByVal ChordHeight As Double) As Point3dCollection
        Try
            Dim surf As TinSurface = TryCast(TrAct.GetObject(DgmID, OpenMode.ForRead), TinSurface)
            If surf Is Nothing OrElse Crv Is Nothing Then Return Nothing
            Dim verts As Point3dCollection = segmentCurve(Crv, ChordHeight)
            Dim res As New Point3dCollection
            For i As Integer = 0 To verts.Count - 2
                Dim a As New Point3d(verts(i).X, verts(i).Y, 0), b As New Point3d(verts(i + 1).X, verts(i + 1).Y, 0)
                For Each p As Point3d In surf.SampleElevations(a, b)
                    If res.Count = 0 OrElse New Point2d(res(res.Count - 1).X, res(res.Count - 1).Y).GetDistanceTo(New Point2d(p.X, p.Y)) > 0.000001 Then res.Add(p)
                Next
            Next
            Return res
        Catch ex As System.Exception
            TORTERIOMessaging.MessageAdd("Höhen vom DGM konnten nicht ermittelt werden", "TORTERIO.HMap.HMapDGM.getDGMPointsFromCurve", ex)
            Return Nothing
        End Try
    End Function
#End Region

End Class
