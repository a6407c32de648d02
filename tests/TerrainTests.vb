Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.Civil.DatabaseServices
Imports Xunit
Imports TORTERIO.HMap
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>B10, B31, C30-C54: terrain model (DGM), profiles, cross sections and Civil objects, driven from the main
''' palette's buttons (as after a good licence check) and the commands, with the results read in the saved drawing.</summary>
Public Class TerrainTests

    Private Shared Function MainUI() As UC_HMapMainUI
        If AppGlobal.HMapMainUI Is Nothing AndAlso TestHost.LoadOutput IsNot Nothing Then HMapLoad.HMapInitialize.InitializeValues_UserInterface()
        Dim frm As Form = AppGlobal.HMapMainUI.FindForm()
        If Not frm.Visible Then frm.Show()
        If AppGlobal.AcadDocHandler Is Nothing Then AppGlobal.AcadDocHandler = New AcadDocHandler(AcApp.DocumentManager)
        System.Windows.Forms.Application.DoEvents()
        Return AppGlobal.HMapMainUI
    End Function

    Private Shared Function Ctl(Of T As Control)(ByVal name As String) As T
        Return CType(MainUI().Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Clicks a palette button and answers its prompts; HMapCommand (refused without a licence) runs the routine
    ''' as after a good check and is put back afterwards.</summary>
    Private Shared Function Click(ByVal button As String, ParamArray answers As String()) As String
        Dim b As Button = Ctl(Of Button)(button)
        CommandLine.Register("HMapCommand", Sub() AppGlobal.HMapCommandStartFromCommandLine())
        Dim old As TextWriter = Console.Out
        Dim sw As New StringWriter
        Console.SetOut(sw)
        Try
            ' the answers come first: a button that runs its routine at once reads them during the click, one that
            ' starts HMapCommand puts the command in front of them
            CommandLine.ClearInput()
            For Each a As String In answers
                CommandLine.Feed(a)
            Next
            CommandLine.EndInput()
            b.PerformClick()
            CommandLine.Run()
            CommandLine.ClearInput()
        Finally
            Console.SetOut(old)
            CommandLine.Register("HMapCommand", Sub() HMapLoad.HMapCommands.HMapCommand())
        End Try
        Return sw.ToString()
    End Function

    ''' <summary>Saves the active drawing and reads it back; returns its model-space entities.</summary>
    Private Shared Function SavedEntities(ByVal name As String) As List(Of Entity)
        Dim outFile As String = Path.Combine(TestHost.OutDir, name)
        AcApp.DocumentManager.MdiActiveDocument.Database.SaveAs(outFile, DwgVersion.Current)
        Dim db As Database = TestHost.Open(outFile).Database
        Dim result As New List(Of Entity)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            For Each id As ObjectId In CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead), BlockTableRecord)
                result.Add(CType(tr.GetObject(id, OpenMode.ForRead), Entity))
            Next
        End Using
        Return result
    End Function

    ''' <summary>The drawing with a TIN "Gelaende" made from its height points (C30), saved and read back.</summary>
    Private Shared Function WithDgm() As List(Of Entity)
        MainUI()
        TestHost.Open("dgm_points.dxf")
        Ctl(Of ComboBox)("COMB_DGMName").Text = "Gelaende"
        Click("CMD_DGMSurface0", "ALL", "")
        Return SavedEntities("dgm_surface.dxf")
    End Function

    ''' <summary>Height of the test drawing's terrain (its points lie on this plane).</summary>
    Private Shared Function Plane(ByVal x As Double, ByVal y As Double) As Double
        Return 100 + 0.1 * x + 0.2 * y
    End Function

    Private Shared Function Tin(ByVal ents As List(Of Entity)) As TinSurface
        Return ents.OfType(Of TinSurface)().Single()
    End Function

    <Fact>
    Public Sub C30_TinFromHeightPoints()
        Dim surf As TinSurface = Tin(WithDgm())
        Assert.Equal("Gelaende", surf.Name)
        Assert.Equal(9, surf.PointCount)
        Assert.Equal(Plane(5, 15), surf.FindElevationAtXY(5, 15), 6)
    End Sub

    <Fact>
    Public Sub B10_PolylineProjectedOntoTheDgm()
        WithDgm()
        File.WriteAllText("/tmp/tt/b10.txt", TestHost.Type("HMapProjectPolyTo3D", "1A0", "", "Gelaende"))
        Dim pl As Polyline3d = SavedEntities("dgm_b10.dxf").OfType(Of Polyline3d)().Single()
        Dim n As Integer = 0
        Using tr As Transaction = pl.Database.TransactionManager.StartTransaction()
            For Each vid As ObjectId In pl
                Dim p = CType(tr.GetObject(vid, OpenMode.ForRead), PolylineVertex3d).Position
                Assert.Equal(Plane(p.X, p.Y), p.Z, 6)
                n += 1
            Next
        End Using
        Assert.True(n > 2, "vertices: " & n)
    End Sub

    <Fact>
    Public Sub C33_IslandHidesTheDgm()
        WithDgm()
        File.WriteAllText("/tmp/tt/c33.txt", Click("CMD_DGMSurface_CreateIslands", "1A2", ""))
        Dim surf As TinSurface = Tin(SavedEntities("dgm_c33.dxf"))
        Assert.Throws(Of Autodesk.Civil.PointNotOnEntityException)(Function() surf.FindElevationAtXY(7, 7))
        Assert.Equal(Plane(15, 15), surf.FindElevationAtXY(15, 15), 6)
    End Sub

    <Fact>
    Public Sub C35_BorderLimitsTheDgm()
        WithDgm()
        File.WriteAllText("/tmp/tt/c35.txt", Click("CMD_DGMSurface8", "1A1"))
        Dim surf As TinSurface = Tin(SavedEntities("dgm_c35.dxf"))
        Assert.Throws(Of Autodesk.Civil.PointNotOnEntityException)(Function() surf.FindElevationAtXY(15, 15))
        Assert.Equal(Plane(5, 5), surf.FindElevationAtXY(5, 5), 6)
    End Sub

    <Fact>
    Public Sub C36_ContoursLabelledAlongALine()
        WithDgm()
        File.WriteAllText("/tmp/tt/c36.txt", Click("CMD_DGMSurface1", "2,5", "18,15"))
        Dim labels = SavedEntities("dgm_c36.dxf").OfType(Of DBText)().Where(Function(t) t.Layer = "HMap_DGM_Hoehenlinien_Text").Select(Function(t) t.TextString).ToList()
        Assert.Equal({"102.0", "103.0", "104.0"}, labels.OrderBy(Function(t) t))
    End Sub

    <Fact>
    Public Sub C34_BreakLinesOfTheirLayersIntoTheDgm()
        WithDgm()
        File.WriteAllText("/tmp/tt/c34.txt", Click("CMD_DGMSurface6"))
        Assert.Equal(1, Tin(SavedEntities("dgm_c34.dxf")).BreaklineCount)
    End Sub

    <Fact>
    Public Sub C37_ContourBreakLinesIntoTheDgm()
        WithDgm()
        File.WriteAllText("/tmp/tt/c37.txt", Click("CMD_DGMSurface7"))
        Dim surf As TinSurface = Tin(SavedEntities("dgm_c37.dxf"))
        Assert.Equal(1, surf.BreaklineCount)
        Assert.Equal(104, surf.FindElevationAtXY(10, 18), 6)
    End Sub

    <Fact>
    Public Sub B31_C32_RasterDgmCreatedAndDeleted()
        MainUI()
        TestHost.Open("dgm_points.dxf")
        Ctl(Of ComboBox)("COMB_DGMName").Text = "Raster"
        Dim out As String = Click("CMD_DGMSurface0A", "ALL", "")
        Dim raster = SavedEntities("dgm_raster.dxf").OfType(Of BlockReference)().Where(Function(b) b.Name.StartsWith("TORTERIODgmRaster_")).ToList()
        out &= Click("CMD_DGMSurface0Adelete", "ALL", "")
        File.WriteAllText("/tmp/tt/b31.txt", out)
        Assert.Single(raster)
        Assert.Empty(SavedEntities("dgm_raster2.dxf").OfType(Of BlockReference)().Where(Function(b) b.Name.StartsWith("TORTERIODgmRaster_")))
    End Sub

    <Fact>
    Public Sub NoDgm_BorderGivesTheMessage()
        MainUI()
        TestHost.Open("dgm_points.dxf")
        Dim out As String = Click("CMD_DGMSurface8", "1A1")
        Assert.Contains("Kein DGM (Geländemodell) in der Zeichnung vorhanden", out)
    End Sub

    Private Shared Function Dump(ByVal ents As List(Of Entity)) As String
        Dim sb As New System.Text.StringBuilder
        For Each e In ents
            sb.Append(e.GetType().Name & " " & e.Handle.ToString & " " & e.Layer)
            If TypeOf e Is Polyline Then
                Dim pl = CType(e, Polyline)
                For k = 0 To pl.NumberOfVertices - 1
                    sb.Append(" " & pl.GetPoint2dAt(k).ToString)
                Next
            End If
            If TypeOf e Is DBText Then sb.Append(" '" & CType(e, DBText).TextString & "'")
            If TypeOf e Is BlockReference Then sb.Append(" " & CType(e, BlockReference).Name)
            sb.AppendLine()
        Next
        Return sb.ToString
    End Function

    <Fact>
    Public Sub Explore_Profile()
        WithDgm()
        Dim log As New System.Text.StringBuilder
        log.AppendLine(Click("CMD_AcadProfil_CreationTools1", "1A0", "Gelaende", "40,0"))
        log.AppendLine(Dump(SavedEntities("dgm_prof.dxf")))
        File.WriteAllText("/tmp/tt/prof.txt", log.ToString)
    End Sub

End Class
