Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports Xunit
Imports TORTERIO.HMap
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>Terrain model (DGM), profiles, cross sections and Civil objects, driven from the main
''' palette's buttons (as after a good licence check) and the commands, with the results read in the saved drawing.</summary>
Public Class TerrainTests

    ''' <summary>Clicks a palette button and answers its prompts; HMapCommand (refused without a licence) runs the routine
    ''' as after a good check and is put back afterwards.</summary>
    Private Shared Function Click(ByVal button As String, ParamArray answers As String()) As String
        ' PerformClick does nothing on a button that cannot be selected, so for such a button the
        ' protected OnClick is found by reflection and invoked with empty event args. Licensed is
        ' called with its default order here: the answers are fed and the input closed before the
        ' click runs, and the command loop runs afterwards.
        Dim b As Button = Ctl(Of Button)(button)
        ' the answers come first: a button that runs its routine at once reads them during the click, one that
        ' starts HMapCommand puts the command in front of them; a hidden button cannot be clicked, its Click
        ' event is raised as the palette would
        Return TestHost.Licensed(Sub() If b.CanSelect Then b.PerformClick() Else GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(b, {EventArgs.Empty}), answers)
    End Function

    ''' <summary>Saves the active drawing and reads it back; returns its model-space entities.</summary>
    Private Shared Function SavedEntities(ByVal name As String) As List(Of Entity)
        ' The copy is written next to the test assembly. Path.Combine returns the second path
        ' unchanged when it is absolute, so TestHost.Open reads exactly this file rather than one
        ' under TestData.
        Dim outFile As String = Path.Combine(TestHost.OutDir, name)
        AcApp.DocumentManager.MdiActiveDocument.Database.SaveAs(outFile, DwgVersion.Current)
        Return Entities(TestHost.Open(outFile))
    End Function

    ''' <summary>The drawing with a TIN "Gelaende" made from its height points, saved and read back.</summary>
    Private Shared Function WithDgm() As List(Of Entity)
        ' The palette is set up before the drawing is opened. The combo's text becomes the surface
        ' name, and "Gelaende" is the name the projection, profile and Civil tests later pass at
        ' their prompts.
        MainUI()
        TestHost.Open("dgm_points.dxf")
        Ctl(Of ComboBox)("COMB_DGMName").Text = "Gelaende"
        ' "ALL" selects every object at the selection prompt, and the empty answer ends the
        ' selection.
        Click("CMD_DGMSurface0", "ALL", "")
        Return SavedEntities("dgm_surface.dxf")
    End Function

    ''' <summary>Height of the test drawing's terrain (its points lie on this plane).</summary>
    Private Shared Function Plane(ByVal x As Double, ByVal y As Double) As Double
        ' The expected heights come from this plane. For example, Plane(5, 15) = 100 + 0.5 + 3 =
        ' 103.5, and Plane(10, 10) = 103.
        Return 100 + 0.1 * x + 0.2 * y
    End Function

    Private Shared Function Tin(ByVal ents As List(Of Entity)) As TinSurface
        ' Single fails the test both when the saved drawing has no TIN surface and when it has
        ' more than one.
        Return ents.OfType(Of TinSurface)().Single()
    End Function

    <Fact>
    Public Sub TinFromHeightPoints()
        Dim surf As TinSurface = Tin(WithDgm())
        Assert.Equal("Gelaende", surf.Name)
        Assert.Equal(9, surf.PointCount)
        ' All nine points lie on one plane, so linear interpolation in whichever triangle holds
        ' (5, 15) gives the plane's 103.5 to six decimals.
        Assert.Equal(Plane(5, 15), surf.FindElevationAtXY(5, 15), 6)
    End Sub

    <Fact>
    Public Sub PolylineProjectedOntoTheDgm()
        WithDgm()
        ' The answers are the axis handle 1A0, an empty answer and the surface name; the command
        ' then has to build a 3D polyline draped on "Gelaende".
        TestHost.Type("HMapProjectPolyTo3D", "1A0", "", "Gelaende")
        Dim pl As Polyline3d = SavedEntities("dgm_b10.dxf").OfType(Of Polyline3d)().Single()
        Dim n As Integer = 0
        Using tr As Transaction = pl.Database.TransactionManager.StartTransaction()
            ' Iterating a Polyline3d yields its vertex ObjectIds, which must be opened in a
            ' transaction to read their positions.
            For Each vid As ObjectId In pl
                Dim p = CType(tr.GetObject(vid, OpenMode.ForRead), PolylineVertex3d).Position
                Assert.Equal(Plane(p.X, p.Y), p.Z, 6)
                n += 1
            Next
        End Using
        ' More than two vertices shows that points were added along the line, not just its two
        ' ends lifted.
        Assert.True(n > 2, "vertices: " & n)
    End Sub

    <Fact>
    Public Sub IslandHidesTheDgm()
        WithDgm()
        ' Handle 1A2 is the island boundary, a polyline that starts at (5,5). The point (7,7) must
        ' fall inside the hole, while (15,15) keeps its plane height of 104.5.
        Click("CMD_DGMSurface_CreateIslands", "1A2", "")
        Dim surf As TinSurface = Tin(SavedEntities("dgm_c33.dxf"))
        ' A point with no surface under it makes FindElevationAtXY throw instead of returning a
        ' height.
        Assert.Throws(Of Autodesk.Civil.PointNotOnEntityException)(Function() surf.FindElevationAtXY(7, 7))
        Assert.Equal(Plane(15, 15), surf.FindElevationAtXY(15, 15), 6)
    End Sub

    <Fact>
    Public Sub BorderLimitsTheDgm()
        WithDgm()
        ' The border 1A1 is answered with no closing empty line. Afterwards (5,5) must stay on the
        ' surface with height 101.5, and (15,15) must fall off it.
        Click("CMD_DGMSurface8", "1A1")
        Dim surf As TinSurface = Tin(SavedEntities("dgm_c35.dxf"))
        Assert.Throws(Of Autodesk.Civil.PointNotOnEntityException)(Function() surf.FindElevationAtXY(15, 15))
        Assert.Equal(Plane(5, 5), surf.FindElevationAtXY(5, 5), 6)
    End Sub

    <Fact>
    Public Sub ContoursLabelledAlongALine()
        WithDgm()
        ' The two points are the ends of axis 1A0. Its heights run from Plane(2,5) = 101.2 to
        ' Plane(18,15) = 104.8, so exactly the whole-metre contours 102, 103 and 104 cross it.
        Click("CMD_DGMSurface1", "2,5", "18,15")
        Dim labels = SavedEntities("dgm_c36.dxf").OfType(Of DBText)().Where(Function(t) t.Layer = "HMap_DGM_Hoehenlinien_Text").Select(Function(t) t.TextString).ToList()
        ' The labels are sorted before comparing, so the direction in which the command walks the
        ' line does not matter.
        Assert.Equal({"102.0", "103.0", "104.0"}, labels.OrderBy(Function(t) t))
    End Sub

    <Fact>
    Public Sub BreakLinesOfTheirLayersIntoTheDgm()
        WithDgm()
        Click("CMD_DGMSurface6")
        ' The second click checks that adding the same layers' break lines again does not add a
        ' duplicate: the count must still be one.
        Click("CMD_DGMSurface6")
        Assert.Equal(1, Tin(SavedEntities("dgm_c34.dxf")).BreaklineCount)
    End Sub

    <Fact>
    Public Sub ContourBreakLinesIntoTheDgm()
        WithDgm()
        Click("CMD_DGMSurface7")
        Dim surf As TinSurface = Tin(SavedEntities("dgm_c37.dxf"))
        Assert.Equal(1, surf.BreaklineCount)
        ' On the plane, (10,18) would be 100 + 1 + 3.6 = 104.6. The asserted 104 shows that the
        ' 104 contour now forces the surface there.
        Assert.Equal(104, surf.FindElevationAtXY(10, 18), 6)
    End Sub

    <Fact>
    Public Sub BreakLineDrawnOnItsLayerAndTheDgmUpdated()
        WithDgm()
        ' The answers are the 3D vertices of the new break line, and the empty answer ends it. The
        ' polyline must land on its own layer and be added to the TIN as a break line.
        Click("CMD_DGMBruchkanteDraw_3D", "3,3,101", "15,3,102.2", "")
        Dim ents = SavedEntities("dgm_c38.dxf")
        Assert.Single(ents.OfType(Of Polyline3d)().Where(Function(p) p.Layer = "HMap_DGM_Bruchkanten_3D"))
        Assert.Equal(2, Tin(ents).BreaklineCount)
    End Sub

    <Fact>
    Public Sub RasterDgmCreatedAndDeleted()
        MainUI()
        TestHost.Open("dgm_points.dxf")
        Ctl(Of ComboBox)("COMB_DGMName").Text = "Raster"
        Click("CMD_DGMSurface0A", "ALL", "")
        ' ToList takes the raster blocks now, before the delete button runs. That is why
        ' Assert.Single below still sees the state after creation.
        Dim raster = SavedEntities("dgm_raster.dxf").OfType(Of BlockReference)().Where(Function(b) b.Name.StartsWith("TORTERIODgmRaster_")).ToList()
        Click("CMD_DGMSurface0Adelete", "ALL", "")
        Assert.Single(raster)
        Assert.Empty(SavedEntities("dgm_raster2.dxf").OfType(Of BlockReference)().Where(Function(b) b.Name.StartsWith("TORTERIODgmRaster_")))
    End Sub

    <Fact>
    Public Sub NoDgm_BorderGivesTheMessage()
        MainUI()
        TestHost.Open("dgm_points.dxf")
        ' WithDgm is not called, so the drawing holds only points and no TIN. The border command
        ' must print its message instead of failing.
        Dim out As String = Click("CMD_DGMSurface8", "1A1")
        Assert.Contains("Kein DGM (Geländemodell) in der Zeichnung vorhanden", out)
    End Sub

    ''' <summary>The profile lines (layer HMapProfil) of the active drawing.</summary>
    Private Shared Function ProfileLines() As List(Of Polyline)
        ' This reads the live active drawing, not a saved copy. Helpers that call it can therefore
        ' see changes made without a save.
        Return Entities(AcApp.DocumentManager.MdiActiveDocument).OfType(Of Polyline).Where(Function(pl) pl.Layer = "HMapProfil").ToList()
    End Function

    ''' <summary>The drawing with its DGM and a profile of the axis 1A0 placed at (40,0), scales 10.</summary>
    Private Shared Function WithProfile() As String
        WithDgm()
        ' The answers are the axis, the surface to sample and the diagram's insertion point. The
        ' printed output is returned so callers can check it for messages.
        Return Click("CMD_AcadProfil_CreationTools1", "1A0", "Gelaende", "40,0")
    End Function

    <Fact>
    Public Sub ProfileOfTheAxisFromTheDgm()
        WithProfile()
        Dim pl As Polyline = ProfileLines().Single()
        For k As Integer = 0 To pl.NumberOfVertices - 1
            Dim v = pl.GetPoint2dAt(k)
            ' A vertex's diagram X is 40 + 10 × station, and s is that station as a fraction of
            ' the axis length √356 ≈ 18.868. The axis runs from (2,5) to (18,15), so s = 0 is its
            ' start.
            Dim s As Double = (v.X - 40) / 10 / Math.Sqrt(356)
            ' Diagram Y is (height − 100) × 10. For example, the first vertex has height
            ' Plane(2,5) = 101.2 and so Y = 12; the last has height 104.8 and Y = 48.
            Assert.Equal((Plane(2 + 16 * s, 5 + 10 * s) - 100) * 10, v.Y, 6)
        Next
        ' The last vertex sits at 40 + 188.68 = 228.68, the full axis length at a horizontal scale
        ' of 10.
        Assert.Equal(40 + Math.Sqrt(356) * 10, pl.GetPoint2dAt(pl.NumberOfVertices - 1).X, 6)
    End Sub

    <Fact>
    Public Sub StationValueSetForAPointOfTheAxis()
        WithProfile()
        ' (10,10) is the axis midpoint, where s = 0.5. The station text is expected in the form
        ' 1+000.00, and the start must no longer be labelled 0+000.00.
        Click("CMD_AcadProfil_CreationTools3", ProfileLines()(0).Handle.ToString, "10,10", "1000")
        Dim texts = SavedEntities("dgm_c41.dxf").OfType(Of DBText)().Select(Function(t) t.TextString).ToList()
        Assert.Contains("1+000.00", texts)
        Assert.DoesNotContain("0+000.00", texts)
    End Sub

    <Fact>
    Public Sub ProfileMovedWithItsDiagram()
        WithProfile()
        Click("CMD_AcadProfil_CreationToolsA01", ProfileLines()(0).Handle.ToString, "40,0", "40,-100")
        Dim ents = SavedEntities("dgm_c47.dxf")
        ' The first profile vertex was at (40,12). After the move from (40,0) to (40,−100) it must
        ' be at (40,−88).
        Assert.True(ents.OfType(Of Polyline)().Single(Function(p) p.Layer = "HMapProfil").GetPoint2dAt(0).GetDistanceTo(New Point2d(40, -88)) < 0.000001)
        ' The island polyline 1A2 lies outside the diagram and must not move with it.
        Assert.Equal(New Point2d(5, 5), ents.OfType(Of Polyline)().Single(Function(p) p.Handle.ToString = "1A2").GetPoint2dAt(0))
    End Sub

    ''' <summary>A blank layer filter of the projected geometry counts as "*": a line drawn in the diagram moves with it.</summary>
    <Fact>
    Public Sub LineInTheDiagramMovedWithItUnderABlankLayerFilter()
        WithProfile()
        ' This line lies inside the diagram area, so the move has to carry it along as projected
        ' geometry.
        TestHost.Type("LINE", "100,20", "120,25", "")
        Try
            ' The setting is set inside the Try so that the Finally puts "*" back even when the
            ' click throws, and later tests see the default filter.
            TestHost.Setting("HMapPro_ProjGeom_LayerFilter") = " "
            Click("CMD_AcadProfil_CreationToolsA01", ProfileLines()(0).Handle.ToString, "40,0", "40,-100")
        Finally
            TestHost.Setting("HMapPro_ProjGeom_LayerFilter") = "*"
        End Try
        ' The start (100,20), moved by −100 in Y, becomes (100,−80).
        Assert.Single(Entities(AcApp.DocumentManager.MdiActiveDocument).OfType(Of Line)(), Function(l) l.StartPoint = New Point3d(100, -80, 0))
    End Sub

    ''' <summary>The derived profile lies inside the diagram: its vertical lines are projected into the update too.</summary>
    <Fact>
    Public Sub DerivedProfileThenProfileUpdated()
        WithProfile()
        ' The answers are the source profile, then "Punkte", "ALL" and an empty answer to finish
        ' the selection. The result is a second profile line drawn inside the first one's diagram.
        Click("CMD_AcadProfil_CreationTools1A", ProfileLines()(0).Handle.ToString, "Punkte", "ALL", "")
        Dim out As String = Click("CMD_AcadProfil_CreationTools0", ProfileLines()(0).Handle.ToString)
        Assert.DoesNotContain("Fehler", out)
        ' Both profile lines must survive the update.
        Assert.Equal(2, ProfileLines().Count)
    End Sub

    <Fact>
    Public Sub ProfileUpdateKeepsItsPointTextScale()
        WithDgm()
        Try
            ' The scale of 2.0 applies only while the profile is created; the Finally puts back
            ' 1.0 before the update runs.
            TestHost.Setting("HMapPro_PntTextScaleLTG") = 2.0
            Click("CMD_AcadProfil_CreationTools1", "1A0", "Gelaende", "40,0")
        Finally
            TestHost.Setting("HMapPro_PntTextScaleLTG") = 1.0
        End Try
        ' the update reads the profile's data back and writes it again: the stored text scale, not the overall scale
        Click("CMD_AcadProfil_CreationTools0", ProfileLines()(0).Handle.ToString)
        Dim xd = ProfileLines()(0).XData.AsArray().ToList()
        ' The stored value is read seven entries after the "Add02 {" string in the line's XData.
        ' It must still be 2.0 although the setting is now 1.0.
        Assert.Equal(2.0, CDbl(xd(xd.FindIndex(Function(v) CStr(v.Value) = "Add02 {") + 7).Value))
    End Sub

    <Fact>
    Public Sub CrossSectionDiagramPerStation()
        WithDgm()
        ' The answers are the axis, start station 0, end station 18, step 5, widths 3 and 3, and
        ' the insertion point (0,−50). That gives the stations 0, 5, 10 and 15, since 20 is past
        ' the end.
        Assert.DoesNotContain("Linientyp nicht geladen", Click("CMD_AcadCrossSectionView_CreationTools1", "1A0", "0", "18", "5", "3", "3", "0,-50"))
        Dim view As BlockReference = SavedEntities("dgm_c50.dxf").OfType(Of BlockReference)().Single(Function(b) b.Layer = "HMap_Querprofil")
        Dim titles As New List(Of String)
        Dim bands As New List(Of Extents3d)
        Using tr As Transaction = view.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In CType(tr.GetObject(view.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                Dim e = tr.GetObject(id, OpenMode.ForRead)
                Dim t = TryCast(e, DBText)
                ' Only texts with both "QP-" and "/" count as titles. Closed polylines are taken
                ' as band frames, and lines with a linetype scale of 0.1 must use the named
                ' dash-dot linetype.
                If t IsNot Nothing AndAlso t.TextString.StartsWith("QP-") AndAlso t.TextString.Contains("/") Then titles.Add(t.TextString)
                If TypeOf e Is Polyline AndAlso CType(e, Polyline).Closed Then bands.Add(CType(e, Polyline).GeometricExtents)
                If TypeOf e Is Line AndAlso CType(e, Line).LinetypeScale = 0.1 Then Assert.Equal("ISHOOC_STRICHPUNKT", CType(e, Line).Linetype)
            Next
        End Using
        Assert.Equal({"QP-1 / 0+000.00", "QP-2 / 0+005.00", "QP-3 / 0+010.00", "QP-4 / 0+015.00"}, titles)
        ' band frames of neighbouring views (same height) do not overlap
        Assert.DoesNotContain(bands, Function(a) bands.Any(Function(b) a.MinPoint.Y = b.MinPoint.Y AndAlso a.MinPoint.X < b.MinPoint.X AndAlso b.MinPoint.X < a.MaxPoint.X))
    End Sub

    <Fact>
    Public Sub CrossSectionGridLinesOnTheAxisLayer()
        WithDgm()
        ' -LAYER _MAKE creates ANDERER and makes it current. The grid lines must then still come
        ' out on layer "0" rather than on ANDERER.
        TestHost.Type("-LAYER", "_MAKE", "ANDERER", "")
        Click("CMD_AcadCrossSectionView_CreationTools1", "1A0", "0", "18", "5", "3", "3", "0,-50")
        Dim view As BlockReference = SavedEntities("dgm_c50_layer.dxf").OfType(Of BlockReference)().Single(Function(b) b.Layer = "HMap_Querprofil")
        Using tr As Transaction = view.Database.TransactionManager.StartTransaction()
            Dim lines = CType(tr.GetObject(view.BlockTableRecord, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of Line)()
            ' the grid lines too lie on the axis layer, not on the layer current at the start
            Assert.Equal({"0"}, lines.Select(Function(l) l.Layer).Distinct().ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub CivilAlignmentWithProfileSampleLinesAndViews()
        WithDgm()
        ' Each later Civil command is answered with this alignment's handle, so the alignment is
        ' created and saved first to learn the handle.
        Click("CMD_HMapCivilObj_AlignmentCreate", "1A0")
        Dim h As String = SavedEntities("dgm_c53.dxf").OfType(Of Alignment)().Single().Handle.ToString
        Click("CMD_HMapCivilObj_ProfileCreate", h)
        ' The view is placed at (100,0), and the sample lines use step 5 with widths 3 and 3. The
        ' sections and section views are then built from those sample lines at (0,−80).
        Click("CMD_HMapCivilObj_ProfileViewCreate", h, "100,0")
        Click("CMD_HMapCivilObj_SampleLineCreate", h, "5", "3", "3")
        Click("CMD_HMapCivilObj_SectionViewCreate", h, "0,-80")
        Dim ents = SavedEntities("dgm_c54.dxf")
        Dim al As Alignment = ents.OfType(Of Alignment)().Single()
        ' The alignment follows axis 1A0, whose length is √(16² + 10²) = √356 ≈ 18.868.
        Assert.Equal(Math.Sqrt(356), al.Length, 6)
        Dim pr As Profile = ents.OfType(Of Profile)().Single()
        ' Half the length is the axis midpoint (10,10), where Plane gives 103.
        Assert.Equal(Plane(10, 10), pr.ElevationAt(Math.Sqrt(356) / 2), 6)
        Assert.Single(ents.OfType(Of ProfileView)())
        ' A step of 5 on 18.868 gives the stations 0, 5, 10 and 15. Each sample line gets one
        ' section and one section view, hence the counts of four.
        Assert.Equal({0.0, 5, 10, 15}, ents.OfType(Of SampleLine)().Select(Function(s) s.Station).OrderBy(Function(s) s))
        Assert.Equal(4, ents.OfType(Of Section)().Count())
        Assert.Equal(4, ents.OfType(Of SectionView)().Count())
    End Sub

    <Fact>
    Public Sub ProfileExportedAsStationAndHeight()
        WithProfile()
        Dim txt As String = Path.Combine(TestHost.OutDir, "dgm_surface.txt")
        ' The old export is deleted first so that a file left by an earlier run cannot make the
        ' test pass.
        File.Delete(txt)
        ' The file dialog is answered by pressing its Save button, keeping the offered name, which
        ' is the drawing's name with .txt.
        Answering(Sub(f) Press(f, "Save"), Function() Click("CMD_AcadProfil_CreationTools9", ProfileLines()(0).Handle.ToString, ""))
        ' Only data rows are kept, meaning lines that start with a digit; they are split on the
        ' semicolon.
        Dim rows = File.ReadAllLines(txt).Where(Function(l) l.Length > 1 AndAlso Char.IsDigit(l(0))).Select(Function(l) l.Split(";"c)).ToList()
        ' The first row is station 0 at Plane(2,5) = 101.2, and the last is station 18.868 at
        ' Plane(18,15) = 104.8.
        Assert.Equal(New String() {"0.000", "101.200"}, rows.First())
        Assert.Equal(New String() {"18.868", "104.800"}, rows.Last())
        Assert.Equal(5, rows.Count)
    End Sub

    <Fact>
    Public Sub ProfileExportToAnUnwritableTargetGivesTheMessage()
        WithProfile()
        ' the target offered (the drawing's name with .txt) is a folder: the file cannot be written
        Dim target As String = Path.Combine(TestHost.OutDir, "dgm_surface.txt")
        File.Delete(target)
        ' A folder with the target's name makes writing the file fail. The Finally removes the
        ' folder so that the other export test can write its file.
        Directory.CreateDirectory(target)
        Dim out As String
        Try
            out = Answering(Sub(f) Press(f, "Save"), Function() Click("CMD_AcadProfil_CreationTools9", ProfileLines()(0).Handle.ToString, ""))
        Finally
            Directory.Delete(target)
        End Try
        Assert.Contains("Profil konnte nicht exportiert werden", out)
    End Sub

    <Fact>
    Public Sub ProfileExplodedIsNoLongerUpdated()
        WithProfile()
        ' The confirmation box is answered with Yes. The exploded line must lose all its XData,
        ' and the update must then refuse it.
        Answering(Sub(f) Press(f, "Yes"), Function() Click("CMD_AcadProfil_CreationTools8", ProfileLines()(0).Handle.ToString, ""))
        Dim line As Polyline = SavedEntities("dgm_c46.dxf").OfType(Of Polyline)().Single(Function(p) p.Layer = "HMapProfil")
        Assert.Null(line.XData)
        Assert.Contains("kein updatebares Profil", Click("CMD_AcadProfil_CreationTools0", line.Handle.ToString))
    End Sub

    Private Shared Function HpAt(ByVal x As Double, ByVal y As Double) As String
        ' The position is compared exactly, not within a tolerance. An empty string is returned
        ' when no block sits there.
        Dim br = Entities(AcApp.DocumentManager.MdiActiveDocument).OfType(Of BlockReference).FirstOrDefault(Function(b) b.Position.X = x AndAlso b.Position.Y = y)
        Return If(br Is Nothing, "", br.Handle.ToString)
    End Function

    <Fact>
    Public Sub SeveralStationValuesOnTheAxis()
        WithProfile()
        ' (10,10) is given station 1000 and the end point (18,15) station 2000; the empty answer
        ' ends the input.
        Click("CMD_AcadProfil_CreationTools_SetMultipleStations", ProfileLines()(0).Handle.ToString, "10,10", "1000", "18,15", "2000", "")
        Dim ents = SavedEntities("dgm_c42.dxf")
        Dim texts = ents.OfType(Of DBText)().Select(Function(t) t.TextString).ToList()
        Assert.Contains("1000", texts)
        Assert.Contains("2000", texts)
        ' GetXDataForApplication returns the application name as entry 0. Entry 1 is expected to
        ' hold √356 / 2 ≈ 9.434, the distance of (10,10) along the axis, and entry 4 the value
        ' 2000.
        Dim xd = ents.Single(Function(e) e.Handle.ToString = "1A0").GetXDataForApplication("HMapAchsStat").AsArray()
        Assert.Equal(Math.Sqrt(356) / 2, CDbl(xd(1).Value), 6)
        Assert.Equal(2000.0, CDbl(xd(4).Value))
    End Sub

    <Fact>
    Public Sub EachStationTextDrawnOnce()
        WithProfile()
        ' (6,7.5) and (14,12.5) lie on the axis at s = 0.25 and s = 0.75. Each station text must
        ' be drawn once and not repeated.
        Click("CMD_AcadProfil_CreationTools_SetMultipleStations", ProfileLines()(0).Handle.ToString, "6,7.5", "500", "14,12.5", "1500", "")
        Dim texts = SavedEntities("dgm_c42b.dxf").OfType(Of DBText)().Select(Function(t) t.TextString).ToList()
        Assert.Single(texts, "500")
        Assert.Single(texts, "1500")
    End Sub

    <Fact>
    Public Sub SurveyPointAddedToAProfile()
        WithProfile()
        ' (10,10) is the axis midpoint. If no survey block sits there, HpAt gives an empty handle.
        Dim hp As String = HpAt(10, 10)
        Click("CMD_AcadProfil_CreationTools2", ProfileLines()(0).Handle.ToString, hp, "")
        Dim ents = SavedEntities("dgm_c43.dxf")
        Assert.NotNull(ents.Single(Function(e) e.Handle.ToString = hp).XData)
        Assert.Single(ents.OfType(Of Line)().Where(Function(l) l.Layer = "HMapProfil_Punktlinien"))
    End Sub

    <Fact>
    Public Sub ManualPointAddedToTheDiagram()
        WithProfile()
        ' The diagram point (100,20) is height 100 + 20 / 10 = 102 at station (100 − 40) / 10 = 6.
        ' The band must show that height with two decimals.
        Click("CMD_AcadProfil_CreationTools4", ProfileLines()(0).Handle.ToString, "100,20", "")
        Dim ents = SavedEntities("dgm_c49.dxf")
        Assert.Contains("102.00", ents.OfType(Of DBText)().Where(Function(t) t.Layer = "HMapProfil_Band").Select(Function(t) t.TextString))
        Assert.Single(ents.OfType(Of Line)().Where(Function(l) l.Layer = "HMapProfil_Punktlinien"))
    End Sub

    <Fact>
    Public Sub TinFromBlocksWithTheChosenHeightAttribute()
        MainUI()
        TestHost.Open("dgm_points.dxf")
        Ctl(Of ComboBox)("COMB_DGMName").Text = "Attribut"
        ' "z;hoehe" lists the attribute tags to take the height from; then everything is selected.
        Click("CMD_DGMSurface0B", "z;hoehe", "ALL", "")
        Dim surf As TinSurface = Tin(SavedEntities("dgm_c31.dxf"))
        Assert.Equal({"Attribut", "9"}, {surf.Name, surf.PointCount.ToString})
        Assert.Equal(Plane(5, 15), surf.FindElevationAtXY(5, 15), 6)
    End Sub

    <Fact>
    Public Sub RasterDgmTMTakesTheBlocksCircleRadius()
        MainUI()
        TestHost.Open("dgm_circles.dxf")
        Ctl(Of ComboBox)("COMB_DGMName").Text = "TM"
        TestHost.Type("HMap_DgmRaster_CreateTM", "ALL", "")
        ' Only the raster block whose name ends in the surface name "TM" is taken.
        Dim raster As BlockReference = SavedEntities("dgm_b31tm.dxf").OfType(Of BlockReference)().Single(Function(b) b.Name = "TORTERIODgmRaster_TM")
        Using tr As Transaction = raster.Database.TransactionManager.StartTransaction()
            Dim btr = CType(tr.GetObject(raster.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
            ' The data sits in an Xrecord in the extension dictionary of the block definition, not
            ' of the inserted reference.
            Dim dict = CType(tr.GetObject(btr.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
            Dim v = CType(tr.GetObject(dict.GetAt("TORTERIODgmRaster"), OpenMode.ForRead), Xrecord).Data.AsArray()
            ' after the settings: point, radius (circle radius times the block's scale) for each block
            Assert.Equal({2.0, 4.0, 2.0}, {CDbl(v(12).Value), CDbl(v(14).Value), CDbl(v(16).Value)})
            Assert.Equal(102.0, CType(v(13).Value, Point3d).Z)
        End Using
    End Sub

    ''' <summary>The profile (HMapProfile) of a profile line, read in its own transaction; edit (if given) changes it
    ''' as the property grid does, and it is saved.</summary>
    Private Shared Function Profile(ByVal line As Polyline, Optional ByVal edit As Action(Of HMapObjects.HMapProfile) = Nothing) As HMapObjects.HMapProfile
        Dim doc = AcApp.DocumentManager.MdiActiveDocument
        ' Without an edit, the transaction is disposed without a commit, so reading the profile
        ' changes nothing in the drawing.
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim p = HMapObjects.HMapProfile.getProfileFromEnt(tr, doc, tr.GetObject(line.ObjectId, OpenMode.ForRead))
            If edit IsNot Nothing Then
                edit(p)
                ' saveCacheData has to report success before the commit, or the test fails at this
                ' point.
                Assert.True(p.saveCacheData(tr, doc, True, True))
                tr.Commit()
            End If
            Return p
        End Using
    End Function

    <Fact>
    Public Sub ProfileStyleCopiedToAnotherProfile()
        WithProfile()
        ' A second profile of the same axis is drawn at (40,−100) to act as the copy target.
        Click("CMD_AcadProfil_CreationTools1", "1A0", "Gelaende", "40,-100")
        Dim lines As List(Of Polyline) = ProfileLines()
        Profile(lines(0), Sub(p)
                              p.TicsXInterval = 7 : p.AxisTextXScale = 3
                          End Sub)
        ' This checks that the target does not already have the value, so the later assertion
        ' proves the copy.
        Assert.NotEqual(7.0, Profile(lines(1)).TicsXInterval)
        Click("CMD_AcadProfil_CreationTools6", lines(0).Handle.ToString, lines(1).Handle.ToString, "")
        ' The target is looked up again by handle after the copy, and its profile is read afresh.
        Dim target = Profile(ProfileLines().Single(Function(l) l.Handle = lines(1).Handle))
        Assert.Equal({7.0, 3.0}, {target.TicsXInterval, target.AxisTextXScale})
    End Sub

    <Fact>
    Public Sub ImportedStyleShownAfterTheRefill()
        WithDgm()
        ' The combos are listed in this order, so index 4 is the section view style combo.
        Dim styles = {"Alignment", "Profile", "ProfileView", "SectionLine", "SectionView"}.Select(Function(c) Ctl(Of ComboBox)("COMB_HMapCivilObj_" & c & "Style")).ToList()
        Dim names As Func(Of ComboBox, IEnumerable(Of String)) = Function(c) c.Items.Cast(Of Object)().Select(Function(o) o.ToString())
        ' The style is asked for in lower case; the combo must then list it as "HMap Querprofil".
        Click("CMD_HMapCivilObj_SectionViewStyleImport", Path.Combine(TestHost.OutDir, "Templates", "HMapCivilVorlage.dwg"), "hmap querprofil")
        Assert.Contains("HMap Querprofil", names(styles(4)))
        SavedEntities("dgm_c51.dxf")
        ' The lists are emptied so that only the refill can bring back both the imported style and
        ' "Standard".
        styles.ForEach(Sub(c) c.Items.Clear())
        Click("CMD_HMapCivilObj_UpdateStyles")
        Assert.Contains("HMap Querprofil", names(styles(4)))
        Assert.All(styles, Sub(c) Assert.Contains("Standard", names(c)))
    End Sub

End Class
