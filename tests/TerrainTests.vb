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
            CommandLine.ClearInput()
            b.PerformClick()
            For Each a As String In answers
                CommandLine.Feed(a)
            Next
            CommandLine.EndInput()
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
        Dim out As String = Click("CMD_DGMSurface0", "ALL", "")
        File.WriteAllText("/tmp/tt/c30.txt", out)
        Return SavedEntities("dgm_surface.dxf")
    End Function

    <Fact>
    Public Sub C30_TinFromHeightPoints()
        Dim ents = WithDgm()
        Dim tin As TinSurface = ents.OfType(Of TinSurface)().Single()
        Assert.Equal("Gelaende", tin.Name)
        Assert.Equal(9, tin.PointCount)
        Assert.Equal(100 + 0.1 * 5 + 0.2 * 15, tin.FindElevationAtXY(5, 15), 6)
    End Sub

End Class
