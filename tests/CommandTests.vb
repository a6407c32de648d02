Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.HMap
Imports Xunit

''' <summary>The plug-in's own commands (unload, undock, LISP switches) and its AutoCAD commands that are neither traffic nor terrain model.</summary>
Public Class CommandTests

    ''' <summary>Opens the drawing with the symbol library read (HMapReinitSymbols).</summary>
    Private Shared Function OpenWithSymbols(ByVal drawing As String) As Document
        ' The palettes are ensured before the drawing opens, and HMapReinitSymbols is typed after,
        ' so symbol-dependent commands find the library loaded.
        PaletteHost.Ensure()
        Dim doc As Document = TestHost.Open(drawing)
        TestHost.Type("HMapReinitSymbols")
        Return doc
    End Function

    Private Shared Function Obj(Of T As DBObject)(ByVal doc As Document, ByVal handle As String) As T
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' The handle is parsed as hex, so "B3A" becomes 2874. The object is opened ForRead,
            ' and the transaction ends with the Using block without a commit.
            Return CType(tr.GetObject(doc.Database.GetObjectId(False, New Handle(Convert.ToInt64(handle, 16)), 0), OpenMode.ForRead), T)
        End Using
    End Function

    ''' <summary>Model-space entities of a type.</summary>
    Private Shared Function All(Of T As Entity)(ByVal doc As Document) As List(Of T)
        Return Entities(doc).OfType(Of T).ToList()
    End Function

    Private Shared Function Deg(ByVal rad As Double) As Double
        ' Rounding to 6 decimals comes before wrapping, so an angle a hair under 2π rounds to 360
        ' and ends as 0.
        Dim d As Double = Math.Round(rad * 180 / Math.PI, 6)
        ' VB's Mod keeps the dividend's sign, so -30 gives -30, then +360 = 330, and a second Mod
        ' brings values of 360 or more back into 0 to 360.
        Return ((d Mod 360) + 360) Mod 360
    End Function

    ' ---- plug-in: LISP switches, undock, unload, support path ----

    <Fact>
    Public Sub LispSwitches_TurnTheDocumentEventsOffAndOn()
        TestHost.Open()
        Try
            ' The LISP call returns nil, which shows in the typed output.
            Assert.Contains("nil", TestHost.Type("(HMapLSP_EventsDisable)"))
            Assert.False(AcadDocHandler.EnableEvents)
            TestHost.Type("(HMapLSP_EventsEnable)")
            Assert.True(AcadDocHandler.EnableEvents)
        Finally
            ' Events are switched back on in Finally, since a failed assert would otherwise leave
            ' them off for later tests.
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

    <Fact>
    Public Sub UnDock_FloatsThePaletteSet()
        PaletteHost.Ensure()
        Dim form As System.Windows.Forms.Form = HMapLoad.HMapMainUI.FindForm()
        ' The position is taken while the palette set is docked, so undocking must move the form.
        Dim docked As System.Drawing.Point = form.Location
        TestHost.Type("HMapUnDock")
        Assert.True(form.Visible)
        Assert.NotEqual(docked, form.Location)
    End Sub

    <Fact>
    Public Sub UnLoad_SavesTheSettingsAndDisposesThePalettes()
        PaletteHost.Ensure()
        ' The control is kept in a local because the global is emptied by the unload.
        Dim main As UC_HMapMainUI = HMapLoad.HMapMainUI
        Try
            ' The last activated palette name is set so that the unload has a value to save.
            TestHost.Setting("HMapPaletteNameLastActivated") = "Einstellungen"
            TestHost.Type("HMapUnLoad")
            Assert.Null(HMapLoad.HMapMainUI)
            Assert.Null(AppGlobal.AcadDocHandler)
            ' Any one of three states counts as disposal: the control disposed, detached from a
            ' form, or its form disposed.
            Assert.True(main.IsDisposed OrElse main.FindForm() Is Nothing OrElse main.FindForm().IsDisposed)
            TestHost.Setting("HMapPaletteNameLastActivated") = ""
            ' The settings class is reached by reflection and reloaded from storage after the
            ' in-memory value was cleared. Getting "Einstellungen" back shows that unload saved
            ' it.
            CType(GetType(AppGlobal).Assembly.GetType("TORTERIO.HMap.My.MySettings").GetProperty("Default").GetValue(Nothing), System.Configuration.ApplicationSettingsBase).Reload()
            Assert.Equal("Einstellungen", TestHost.Setting("HMapPaletteNameLastActivated"))
        Finally
            TestHost.Setting("HMapPaletteNameLastActivated") = ""
            ' Finally clears the palette name again, sets TORTERIOAcadAppsPath to OutDir and "/",
            ' and ensures the palettes, so later tests find the plug-in loaded.
            TestHost.Setting("TORTERIOAcadAppsPath") = TestHost.OutDir & "/"
            PaletteHost.Ensure()
        End Try
    End Sub

    <Fact>
    Public Sub SupportPath_GetsTheAppsSupportFolderOnce()
        Dim apps As String = Path.Combine(TestHost.OutDir, "SupportPathApps")
        ' The apps folder must contain TORTERIOOoC\AcadSupport before the call.
        Directory.CreateDirectory(Path.Combine(apps, "TORTERIOOoC", "AcadSupport"))
        Dim files = CType(Application.AcadApplication, Autodesk.AutoCAD.Interop.AcadApplication).Preferences.Files
        Dim old As String = files.SupportPath
        Try
            HMapLoad.HMapInitialize.InitializeValues_SupportPath(apps)
            ' The second call with the same folder must not add the entry again.
            HMapLoad.HMapInitialize.InitializeValues_SupportPath(apps)
            Dim entry As String = Path.Combine(apps, "TORTERIOOoC", "AcadSupport")
            ' The path is split at ";", and the entry must occur exactly once.
            Assert.Equal(1, files.SupportPath.Split(";"c).Count(Function(s) s = entry))
        Finally
            ' The original support path is restored even on failure, since the preference belongs
            ' to the host application.
            files.SupportPath = old
        End Try
    End Sub

    ' ---- commands, no symbols needed ----

    <Fact>
    Public Sub TextLesbar_TurnsUpsideDownTextsUpright()
        Dim doc = TestHost.Open("cmd_text.dxf")
        ' Four handles are picked and the blank answer ends selection. Only three texts or
        ' attributes are reported as turned.
        Assert.Contains("3 Texte/Attribute gedreht", TestHost.Type("HMapTextLesbar", "A1 A2 A3 A4", ""))
        Assert.Equal(0, Deg(Obj(Of DBText)(doc, "A1").Rotation))
        Assert.Equal(0, Deg(Obj(Of DBText)(doc, "A2").Rotation))
        ' A3 keeps its 20°, so a text that is not upside down is left as it is.
        Assert.Equal(20, Deg(Obj(Of MText)(doc, "A3").Rotation))
        Assert.Equal(0, Deg(Obj(Of AttributeReference)(doc, "A5").Rotation))
    End Sub

    <Fact>
    Public Sub BlMoveToAttHeight_LiftsBlocksToTheirHeightAttribute()
        Dim doc = TestHost.Open("cmd_misc.dxf")
        ' The answer is a comma list of attribute names. Only B1 moves, to Z 2.35 taken from its
        ' attribute, while B2 keeps Z 0.
        Assert.Contains("1 Blöcke geändert", TestHost.Type("HMapBlMoveToAttHeight", "Hoehe,tiefe"))
        Assert.Equal(New Point3d(50, 50, 2.35), Obj(Of BlockReference)(doc, "B1").Position)
        Assert.Equal(0, Obj(Of BlockReference)(doc, "B2").Position.Z)
        ' An empty attribute name gives the message instead of changing blocks.
        Assert.Contains("Keine (gültige) Attributsbezeichnung", TestHost.Type("HMapBlMoveToAttHeight", ""))
    End Sub

    <Fact>
    Public Sub DkmAttVisible_ShowsTheAttributesOfDkmBlocks()
        Dim doc = TestHost.Open("cmd_misc.dxf")
        ' B3A is invisible in the file before the command runs.
        Assert.True(Obj(Of AttributeReference)(doc, "B3A").Invisible)
        TestHost.Type("HMapDkmAttVisible")
        Assert.False(Obj(Of AttributeReference)(doc, "B3A").Invisible)
    End Sub

    <Fact>
    Public Sub KPoly_Draws3dPolylineThroughPickedBlocks()
        Dim doc = TestHost.Open("cmd_misc.dxf")
        ' B1 and B2 are picked in order, and the blank answer ends picking. The polyline runs from
        ' B1's point to B2's.
        TestHost.Type("HMapKPoly", "B1", "B2", "")
        Dim pl As Polyline3d = All(Of Polyline3d)(doc).Single()
        Assert.Equal(New Point3d(50, 50, 0), pl.StartPoint)
        Assert.Equal(New Point3d(60, 50, 0), pl.EndPoint)
    End Sub

    <Fact>
    Public Sub BPoly_DrawsTheBoundaryAroundAnInnerPoint()
        Dim doc = TestHost.Open("cmd_misc.dxf")
        TestHost.Type("HMapBPoly", "2,2", "")
        ' C1 already exists in the file, so every other polyline was made by the command. Exactly
        ' one, with area 50, must appear for the point 2,2.
        Dim made = All(Of Polyline)(doc).Where(Function(p) p.Handle.ToString() <> "C1").ToList()
        Assert.Single(made)
        Assert.Equal(50, made(0).Area, 6)
    End Sub

    <Fact>
    Public Sub XDList_ListsTheXDataOfAPickedObject()
        PaletteHost.Ensure()
        TestHost.Open("cmd_misc.dxf")
        ' C2 is picked, and the output must name the application HMAP_TEST in brackets and contain
        ' its value "Hallo".
        Dim output As String = TestHost.Type("HMapIntern_XDList", "C2", "")
        Assert.Contains("[HMAP_TEST]", output)
        Assert.Contains("Hallo", output)
    End Sub

    <Fact>
    Public Sub DwgQuery_SelectsTheBlocksMatchingTheDialog()
        Dim doc = TestHost.Open("cmd_misc.dxf")
        Assert.Contains("2 Objekte abgefragt", Answering(Sub(f)
                                                              ' Only the third text box of the dialog is filled,
                                                              ' with "SCH". The accept button then runs the query.
                                                              f.Controls.OfType(Of System.Windows.Forms.TextBox).ElementAt(2).Text = "SCH"
                                                              CType(f.AcceptButton, System.Windows.Forms.Button).PerformClick()
                                                          End Sub, Function() TestHost.Type("TORTERIODwgQuery")))
        ' The query leaves its result as the implied selection, so the count there must match the
        ' two reported.
        Assert.Equal(2, doc.Editor.SelectImplied().Value.Count)
    End Sub

    ' ---- commands, symbol library ----

    <Fact>
    Public Sub ReinitSymbols_ReadsTheLibraryIntoTheGroupCombo()
        OpenWithSymbols("cmd_points.dxf")
        ' The block name list is comma-wrapped, so ",VP," matches VP as a whole name.
        Assert.Contains(",VP,", HMapSymbols.BlockNames_ALL)
        Assert.Contains("Vermessungspunkte", Ctl(Of System.Windows.Forms.ComboBox)("COMB_AcadBlockCodeGroups").Items.Cast(Of Object).Select(Function(o) o.ToString()))
    End Sub

    <Fact>
    Public Sub BlRotTo_TurnsSymbolsToViewAndWorldByTheirRules()
        Dim doc = OpenWithSymbols("cmd_points.dxf")
        Try
            ' VIEWTWIST π/6 is 30°, so turning to the view gives -30°, which Deg wraps to 330.
            Application.SetSystemVariable("VIEWTWIST", Math.PI / 6)
            TestHost.Type("HMapBlRotToVIEW")
            Assert.Equal(330, Deg(Obj(Of BlockReference)(doc, "D1").Rotation))
            Assert.Equal(330, Deg(Obj(Of BlockReference)(doc, "E2").Rotation))
            ' GNR turns with the view only (rule file), VP with both
            TestHost.Type("HMapBlRotToWCS")
            Assert.Equal(0, Deg(Obj(Of BlockReference)(doc, "D1").Rotation))
            Assert.Equal(330, Deg(Obj(Of BlockReference)(doc, "E2").Rotation))
        Finally
            ' VIEWTWIST is set back to 0 in Finally, because the view twist would otherwise carry
            ' into later tests.
            Application.SetSystemVariable("VIEWTWIST", 0.0)
        End Try
    End Sub

    <Fact>
    Public Sub DkmSymbScaleable_ScalesPlanScaleSymbolsToTheDrawingScale()
        Dim doc = OpenWithSymbols("cmd_points.dxf")
        Dim old As Double = AppGlobal.HMapDWGMassstab
        Try
            ' A drawing scale of 500 gives the plan-scale symbol D1 the factor 500 / 1000 = 0.5,
            ' while E2 keeps 1.
            AppGlobal.HMapDWGMassstab = 500
            TestHost.Type("HMap_DkmSymbScaleable")
            Assert.Equal(0.5, Obj(Of BlockReference)(doc, "D1").ScaleFactors.X, 6)
            Assert.Equal(1, Obj(Of BlockReference)(doc, "E2").ScaleFactors.X, 6)
        Finally
            AppGlobal.HMapDWGMassstab = old
        End Try
    End Sub

    <Fact>
    Public Sub InsertAllBlocks_ListsTheSymbolsOfAGroup()
        ' No drawing file is opened here, so every block and text counted comes from the command.
        Dim doc = OpenWithSymbols(Nothing)
        TestHost.Type("HMapInsertAllBlocks", "Vermessungspunkte")
        ' The group's two symbols are inserted, and their names are sorted for the compare.
        Assert.Equal({"HP", "VP"}, All(Of BlockReference)(doc).Select(Function(b) BlockName(b)).OrderBy(Function(n) n).ToArray())
        ' Each symbol gets a text ending in "......  Vermessungspunkte", so there are two.
        Assert.Equal(2, All(Of DBText)(doc).Where(Function(t) t.TextString.EndsWith("......  Vermessungspunkte")).Count())
    End Sub

    <Fact>
    Public Sub PointOnPoly_InsertsTheChosenSymbolAtEveryVertex()
        Dim doc = OpenWithSymbols("cmd_points.dxf")
        Dim groups = Ctl(Of System.Windows.Forms.ComboBox)("COMB_AcadBlockCodeGroups")
        ' The group selection is saved and restored in Finally, since the combo is shared by later
        ' tests.
        Dim old As Object = groups.SelectedItem
        Try
            groups.SelectedItem = "Vermessungspunkte"
            ' The code combo is set after the group, so that "HP" is offered when it is chosen.
            Ctl(Of System.Windows.Forms.ComboBox)("COMB_AcadBlockCodes").SelectedItem = "HP"
            TestHost.Type("HMapPointOnPoly", "F1", "")
            Dim hp = All(Of BlockReference)(doc).Where(Function(b) BlockName(b) = "HP").Select(Function(b) b.Position).ToList()
            Assert.Equal(3, hp.Count)
            Assert.Contains(New Point3d(15, 0, 0), hp)
            ' A run with no polyline picked gives the message instead of inserting.
            Assert.Contains("Keine Linienzüge selektiert", TestHost.Type("HMapPointOnPoly", ""))
        Finally
            groups.SelectedItem = old
        End Try
    End Sub

    <Fact>
    Public Sub PN_PutsThePointOfANumberIntoTheRunningCommand()
        OpenWithSymbols("cmd_points.dxf")
        ' 'PN runs inside HMapBPoly, and point number 2 is fed to the prompt as "20,0". The form
        ' 'PN3 gives the point with its height, "10,0,100".
        Assert.Contains("20,0", TestHost.Type("HMapBPoly", "'PN", "2", ""))
        Assert.Contains("10,0,100", TestHost.Type("HMapBPoly", "'PN3", "1", ""))
        ' A number missing from the drawing gives the message instead of a point.
        Assert.Contains("Punkt '9' in der Zeichnung nicht gefunden", TestHost.Type("HMapBPoly", "'PN", "9", ""))
    End Sub

    <Fact>
    Public Sub ProjectPolyTo3D_TakesHeightsFromNearbyPoints()
        Dim doc = OpenWithSymbols("cmd_points.dxf")
        ' After F1 and the blank answer ending selection, "0.5" and "1" answer the command's next
        ' two prompts.
        TestHost.Type("HMapProjectPolyTo3D", "F1", "", "0.5", "1")
        Dim pl As Polyline3d = All(Of Polyline3d)(doc).Single()
        ' Heights are taken from the points near the ends: 100 at the start and 102 at the end, to
        ' 3 decimals.
        Assert.Equal(100, pl.StartPoint.Z, 3)
        Assert.Equal(102, pl.EndPoint.Z, 3)
    End Sub

    <Fact>
    Public Sub Boesch_CreatesTheSignatureAndUpdatesItOnASecondRun()
        Dim doc = OpenWithSymbols("cmd_points.dxf")
        Try
            TestHost.Type("AG_BOESCH", "F2", "F3")
            Dim sig = All(Of BlockReference)(doc).Where(Function(b) BlockName(b).StartsWith("HMapBoesch", StringComparison.OrdinalIgnoreCase)).ToList()
            Assert.Single(sig)
            ' The signature block carries XData of HMapSig, which lets a second run find it.
            Assert.NotNull(sig(0).GetXDataForApplication("HMapSig"))
            Dim lines1 As Integer = SigLineCount(sig(0))
            TestHost.Setting("HMapSig_BoeschDist") = 2.0
            ' The second run, with BoeschDist 2.0, updates the same signature. Single still holds,
            ' and it has fewer entities than after the first run.
            TestHost.Type("AG_BOESCH", "F2", "F3")
            sig = All(Of BlockReference)(doc).Where(Function(b) BlockName(b).StartsWith("HMapBoesch", StringComparison.OrdinalIgnoreCase)).ToList()
            Assert.Single(sig)
            Assert.True(SigLineCount(sig(0)) < lines1)
        Finally
            ' The distance is set back to 1.0 in Finally so that later tests start from it.
            TestHost.Setting("HMapSig_BoeschDist") = 1.0
        End Try
    End Sub

    <Fact>
    Public Sub Boesch_LastFallLinePointsToTheEndOfTheBottomEdge()
        Dim doc = OpenWithSymbols("cmd_points.dxf")
        Try
            TestHost.Setting("HMapSig_BoeschCalcType") = 1
            TestHost.Setting("HMapSig_BoeschStep") = 0
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                ' Obj only supplies the ObjectId. The polyline is opened again ForWrite in this
                ' transaction, and the vertex moves count only after Commit.
                Dim bottom As Polyline = CType(tr.GetObject(Obj(Of Polyline)(doc, "F3").ObjectId, OpenMode.ForWrite), Polyline)
                bottom.SetPointAt(0, New Point2d(5, 15))
                ' The bottom edge now starts at (5,15) and ends at (15,10).
                bottom.SetPointAt(1, New Point2d(15, 10))
                tr.Commit()
            End Using
            TestHost.Type("AG_BOESCH", "F2", "F3")
            Dim sig = All(Of BlockReference)(doc).Single(Function(b) BlockName(b).StartsWith("HMapBoesch", StringComparison.OrdinalIgnoreCase))
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                Dim btr As BlockTableRecord = CType(tr.GetObject(sig.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                ' the line from the top edge's end (20,20) turns the full way, towards the bottom edge's end (15,10)
                Dim last As Line = btr.Cast(Of ObjectId).Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), Line)).Single(Function(l) (l.StartPoint + sig.Position.GetAsVector).DistanceTo(New Point3d(20, 20, 0)) < 0.000001)
                ' From (20,20) to (15,10), dx is -5 and dy is -10. Atan2 gives -116.565°, which
                ' Deg makes 243.435. The line's own direction must match it to 3 decimals.
                Assert.Equal(Deg(Math.Atan2(-10, -5)), Deg(Math.Atan2(last.EndPoint.Y - last.StartPoint.Y, last.EndPoint.X - last.StartPoint.X)), 3)
            End Using
        Finally
            TestHost.Setting("HMapSig_BoeschCalcType") = 0
            TestHost.Setting("HMapSig_BoeschStep") = 1
        End Try
    End Sub

    Private Shared Function SigLineCount(ByVal br As BlockReference) As Integer
        Using tr As Transaction = br.Database.TransactionManager.StartTransaction()
            Dim btr As BlockTableRecord = CType(tr.GetObject(br.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
            ' Every entity in the signature's block definition is counted, not only lines.
            Return btr.Cast(Of ObjectId).Count()
        End Using
    End Function

    <Fact>
    Public Sub AutografUpdateBlocks_RenewsDefinitionsAndFillsAttributesFromXData()
        PaletteHost.AutografStart()
        Dim doc = TestHost.Open("cmd_points.dxf")
        ' The module switch is read from the setting ModuleUse_Autograf once, when the plug-in starts.
        Dim autograf = GetType(AppGlobal).Assembly.GetType("TORTERIO.HMap.M_Declaration").GetField("ModuleEnable_AutoGraf")
        Try
            ' Finally sets the switch back to False, so later tests see the module as it started.
            autograf.SetValue(Nothing, True)
            TestHost.Type("Autograf_DwgUpdateBlocks")
            ' Exactly one block has an ANSCHRIEB attribute. It must read "77", and its H must
            ' start with "250.5".
            Dim atts = TestHost.BlockAttributes(doc).Single(Function(a) a.ContainsKey("ANSCHRIEB"))
            Assert.Equal("77", atts("ANSCHRIEB"))
            Assert.StartsWith("250.5", atts("H"))
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                Dim bt As BlockTable = CType(tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim def As BlockTableRecord = CType(tr.GetObject(bt("AG_PUNKT"), OpenMode.ForRead), BlockTableRecord)
                ' After renewal, the AG_PUNKT definition holds no circle of radius 3.
                Assert.DoesNotContain(def.Cast(Of ObjectId), Function(id) TypeOf tr.GetObject(id, OpenMode.ForRead) Is Circle AndAlso CType(tr.GetObject(id, OpenMode.ForRead), Circle).Radius = 3)
            End Using
        Finally
            autograf.SetValue(Nothing, False)
        End Try
    End Sub

    <Fact>
    Public Sub UpdateAllBlocks_RenewsDefinitionsFromTheSymbolFolder()
        Dim doc = TestHost.Open("cmd_points.dxf")
        ' Two definitions are reported as updated. VP's definition must now hold a line.
        Assert.Contains("2 Blockdefinitionen aktualisiert", TestHost.Type("HMapUpdateAllBlocks"))
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim bt As BlockTable = CType(tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim def As BlockTableRecord = CType(tr.GetObject(bt("VP"), OpenMode.ForRead), BlockTableRecord)
            Assert.Contains(def.Cast(Of ObjectId), Function(id) TypeOf tr.GetObject(id, OpenMode.ForRead) Is Line)
        End Using
        ' The attribute D1A still reads "1" after its definition was renewed.
        Assert.Equal("1", Obj(Of AttributeReference)(doc, "D1A").TextString)
    End Sub

End Class
