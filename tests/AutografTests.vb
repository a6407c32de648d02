Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports TORTERIO.HMap
Imports Xunit

''' <summary>The Autograf palette: an action chosen in the combo, its settings in the grid, run by "Start / OK".</summary>
Public Class AutografTests

    ''' <summary>
    ''' The shared constructor runs once, before the first test of this class is created, so
    ''' PaletteHost.AutografStart has been called before any test reaches the Autograf palette.
    ''' </summary>
    Shared Sub New()
        PaletteHost.AutografStart()
    End Sub

    ''' <summary>
    ''' Each helper below gets the palette through here, so every action starts with the palette
    ''' ensured and its tab shown.
    ''' </summary>
    Private Shared Function Palette() As UC_HMapAGMainUI
        PaletteHost.Ensure(False)
        ShowTab(AppGlobal.HMapAGMainUI)
        Return AppGlobal.HMapAGMainUI
    End Function

    ''' <summary>Chooses the action (by its class), edits its settings in the grid and clicks Start; answers the prompts.</summary>
    Friend Shared Function Act(ByVal actionClass As String, ByVal settings As Action(Of Object), ParamArray answers As String()) As String
        Dim ui = Palette()
        Dim combo = Ctl(Of ComboBox)(ui, "COMB_Actions")
        ' The text "(" & class & ")" must end the item's text. For example, "AGPunkt" matches an
        ' item ending in "(AGPunkt)" but not one ending in "(AGPunktImport)". If nothing matches,
        ' FindIndex gives -1 and the combo is left with no selection.
        combo.SelectedIndex = combo.Items.Cast(Of Object).ToList().FindIndex(Function(i) i.ToString.EndsWith("(" & actionClass & ")"))
        ' The grid's object is late-bound, so the settings lambda assigns properties by name and a
        ' misspelt name fails only at run time. It is read after the combo change, so the lambda
        ' edits whatever object the grid holds once the action is chosen.
        If settings IsNot Nothing Then settings(Ctl(Of PropertyGrid)(ui, "PGMain").SelectedObject)
        ' The answers are handed to Click with the Start button. The string it returns is what the
        ' callers search for messages.
        Return Click(Ctl(Of Button)(ui, "CMD_Start"), answers)
    End Function

    <Fact>
    Public Sub SelectedPoint_EditedInTheGrid()
        Dim doc = TestHost.Open("draw_ag.dxf")
        Dim pg = Ctl(Of PropertyGrid)(Palette(), "PGMain")
        ' Handle &H1A1 is the point block that the other tests pick by typing "1A1".
        Dim id = doc.Database.GetObjectId(False, New Handle(&H1A1), 0)
        ' Putting the point into the implied selection is what fills the grid, as the PNrFull
        ' check on the next line shows.
        Run(Sub() doc.Editor.SetImpliedSelection({id}))
        Assert.Equal("1", pg.SelectedObject.PNrFull)
        ' The grid edit: the new value through the property's descriptor, then the grid's change event.
        System.ComponentModel.TypeDescriptor.GetProperties(pg.SelectedObject)("PntSymbScale").SetValue(pg.SelectedObject, 2.0)
        ' OnPropertyValueChanged is protected, so it is reached through reflection. The
        ' PropertyValueChangedEventArgs carry the edited grid item and 1.0 as the old value, the
        ' way the grid would report a user's edit.
        GetType(PropertyGrid).GetMethod("OnPropertyValueChanged", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pg, {New PropertyValueChangedEventArgs(pg.SelectedGridItem, 1.0)})
        ' The expected factor is the grid value times the drawing scale over 1000. With
        ' HMapDWGMassstab 500, that is 2.0 * 500 / 1000 = 1.0, compared to 9 decimals.
        Assert.Equal(2.0 * AppGlobal.HMapDWGMassstab / 1000, Entities(doc).OfType(Of BlockReference).First().ScaleFactors.X, 9)
        ' The selection is emptied again so that the point does not stay in the grid for later
        ' tests.
        Run(Sub() doc.Editor.SetImpliedSelection(New ObjectId() {}))
    End Sub

    <Fact>
    Public Sub About_ShowsProductAndVersion()
        Dim shown As String = ""
        ' The handler records the form's caption and every label text, joined by "|", then closes
        ' the form so that Act can return.
        Answering(Sub(f)
                      shown = f.Text & "|" & String.Join("|", f.Controls.OfType(Of Label).Select(Function(l) l.Text))
                      f.Close()
                  End Sub, Function() Act("AGAbout", Nothing))
        ' The expected start is the caption "HMap Programminfo", then the label "HMap", then a
        ' label beginning "Version ".
        Assert.StartsWith("HMap Programminfo|HMap|Version ", shown)
    End Sub

    ''' <summary>
    ''' The symbol goes on layer NEUPUNKTE with number counting on. The at string, such as "1,2", is
    ''' the single answer to the point prompt.
    ''' </summary>
    Private Shared Function InsertPoint(ByVal block As String, ByVal pnr As String, ByVal at As String) As String
        Return Act("AGPunkt", Sub(s)
                                  s.BlockName = block : s.LayerName = "NEUPUNKTE" : s.Point_VorgabePNR = pnr : s.Point_PnrCount = True
                              End Sub, at)
    End Function

    <Fact>
    Public Sub Punkt_SymbolInsertedWithCountedNumber()
        Dim doc = TestHost.Open("draw_ag.dxf")
        ' The test body runs inside KeepSettings because it changes HMapSymbolDir and the counted
        ' point number, which later tests must not inherit.
        KeepSettings(Sub()
                         Assert.DoesNotContain("Punkttyp, der nicht als HMap-Objekt", InsertPoint("VP", "10", "1,2"))
                         ' The new symbol is taken to be the last block reference in model space.
                         Dim b = Entities(doc).OfType(Of BlockReference).Last()
                         Assert.Equal({"VP", "NEUPUNKTE", "(1,2,0)"}, {b.Name, b.Layer, b.Position.ToString()})
                         Assert.Equal("10", TestHost.BlockAttributes(doc).Last()("PNR"))
                         ' With Point_PnrCount on, the stored default number moves on by one, from
                         ' "10" to "11", after the insert.
                         Assert.Equal("11", TestHost.Setting("AppForm_Point_VorgabePNR"))
                         ' a code (kept only in the point's XData) read back after save and reopen
                         Using tr = doc.Database.TransactionManager.StartTransaction()
                             Dim p As New HMapObjects.HMapBlock(b.ObjectId)
                             ' The wrapper's cached data is loaded, LCODE is changed, and the data
                             ' is written back within the same transaction.
                             p.getCacheData(tr) : p("LCODE") = "K7" : p.saveCacheData(tr)
                             ' Without the commit, the transaction is disposed uncommitted and the
                             ' code would not be stored before the save.
                             tr.Commit()
                         End Using
                         Dim f As String = Path.Combine(TestHost.OutDir, "ag_punkt.dxf")
                         ' The drawing is saved under a .dxf name in OutDir and then reopened, so
                         ' the number and the code must survive the file round trip.
                         doc.Database.SaveAs(f, DwgVersion.Current)
                         Dim re = TestHost.Open(f)
                         Using tr = re.Database.TransactionManager.StartTransaction()
                             Dim p As New HMapObjects.HMapBlock(Entities(re).OfType(Of BlockReference).Last().ObjectId)
                             p.getCacheData(tr)
                             ' PNrFull comes from the symbol and LCodeInternal from the XData,
                             ' read in a fresh transaction of the reopened drawing.
                             Assert.Equal({"10", "K7"}, {p.PNrFull, p.LCodeInternal})
                         End Using
                         ' an error of the action reaches the user (here: a symbol neither in the library nor in the symbol folder)
                         TestHost.Setting("HMapSymbolDir") = Path.Combine(TestHost.OutDir, "NoSymbols")
                         ' The insert uses number "12" at 3,4, with the symbol folder pointed at a
                         ' NoSymbols folder.
                         Assert.Contains("Fehler beim Start der Aktion", InsertPoint("NOSUCH", "12", "3,4"))
                     End Sub)
    End Sub

    <Fact>
    Public Sub PointsImport_SwitchesToTheAsciiTab()
        TestHost.Open("draw_ag.dxf")
        Act("AGPunktImport", Nothing)
        ' The tab page is found as the parent of the ASCII in/out control. Its own parent is the
        ' tab control whose selected tab must now be that page.
        Dim page = CType(HMapLoad.HMapAsciiInOut.Parent, TabPage)
        Assert.Same(page, CType(page.Parent, TabControl).SelectedTab)
    End Sub

    <Fact>
    Public Sub InitDwg_ScaleSetAndSymbolsRescaled()
        Dim doc = TestHost.Open("draw_ag.dxf")
        ' The current drawing scale is kept so that the Finally block can set it back.
        Dim old As Double = AppGlobal.HMapDWGMassstab
        KeepSettings(Sub()
                         Try
                             InsertPoint("VP", "10", "1,2")
                             ' Halving the scale through the action is what the two following
                             ' asserts check: the global value and the rescaled symbol.
                             Act("AGInitDwg", Sub(s) s.DwgDrawingScale = old / 2)
                             Assert.Equal(old / 2, AppGlobal.HMapDWGMassstab)
                             Assert.Equal(0.5, Entities(doc).OfType(Of BlockReference).Last().ScaleFactors.X, 9)
                         Finally
                             ' The scale is reset through the same action, not by assignment, so
                             ' the global value and the drawing agree again even when an assert
                             ' has failed.
                             Act("AGInitDwg", Sub(s) s.DwgDrawingScale = old)
                         End Try
                     End Sub)
    End Sub

    <Fact>
    Public Sub BlockRotate_AbsoluteAngle()
        Dim doc = TestHost.Open("draw_ag.dxf")
        KeepSettings(Sub()
                         Act("AGBlockRotate", Sub(s)
                                                          ' The rotation is absolute because RotAngleIsRelativ
                                                          ' is False, so the block ends at 90° whatever its
                                                          ' earlier angle.
                                                          s.RotType = "Block" : s.RotAngleDeg = 90.0 : s.RotAngleIsRelativ = False
                                                      End Sub, "1A1", "")
                         Dim b = Entities(doc).OfType(Of BlockReference).First()
                         ' The 90° setting is stored as radians, π/2, and compared to 9 decimals.
                         Assert.Equal(Math.PI / 2, b.Rotation, 9)
                     End Sub)
    End Sub

    <Fact>
    Public Sub BlockScale_Factor()
        Dim doc = TestHost.Open("draw_ag.dxf")
        KeepSettings(Sub()
                         Act("AGBlockScale", Sub(s)
                                                         ' With ScaleFactorIsRelativ False, the factor 2.0
                                                         ' replaces the block's scale rather than multiplying
                                                         ' it.
                                                         s.ScaleFactor = 2.0 : s.ScaleFactorIsRelativ = False
                                                     End Sub, "1A1", "")
                         Assert.Equal(2.0, Entities(doc).OfType(Of BlockReference).First().ScaleFactors.X)
                     End Sub)
    End Sub

    <Fact>
    Public Sub PointsManipulate_HeightPlusDelta()
        Dim doc = TestHost.Open("draw_ag.dxf")
        KeepSettings(Sub()
                         Act("AGBlockManip", Sub(s)
                                                         ' ElevNewIsRelative adds 1.5 to the stored height,
                                                         ' so a point at 5 becomes "6.50". PntNrChange False
                                                         ' leaves the number alone.
                                                         s.ElevChange = True : s.ElevNew = 1.5 : s.ElevNewIsRelative = True : s.PntNrChange = False
                                                     End Sub, "1A1", "")
                         Assert.Equal("6.50", TestHost.BlockAttributes(doc)(0)("HOEHE"))
                     End Sub)
    End Sub

    <Fact>
    Public Sub PointsCheck_DuplicatesRenumbered()
        Dim doc = TestHost.Open("draw_ag.dxf")
        KeepSettings(Sub()
                         ' The form that the check opens is answered with OK. Renumbering starts
                         ' from "100".
                         Answering(Sub(f) Press(f, "OK"), Function() Act("AGPunktCheck", Sub(s)
                                                                                                     s.ActionType = "Renumber" : s.RenumberPnrStart = "100"
                                                                                                 End Sub))
                         ' The numbers are sorted as strings, so "1" comes before "101". One point
                         ' keeps "1" and the others get numbers above the start value.
                         Assert.Equal({"1", "101", "102"}, TestHost.BlockAttributes(doc).Select(Function(a) a("PNR")).OrderBy(Function(x) x).ToArray())
                     End Sub)
    End Sub

    <Fact>
    Public Sub PointsFilter_SelectsByNumberAndHeight()
        Dim doc = TestHost.Open("draw_ag.dxf")
        KeepSettings(Sub()
                         Act("AGPunktFilter", Sub(s)
                                                  ' Each condition narrows the set: number 2 to 3,
                                                  ' height 6.5 to 10, layer PUNKTE, and block names
                                                  ' matching the wildcard V*.
                                                  s.PNRfrom = "2" : s.PNRto = "3" : s.ELEVfrom = 6.5 : s.ELEVto = 10.0 : s.Layerfilter = "PUNKTE" : s.Blockfilter = "V*"
                                              End Sub)
                         ' The filter leaves its result as the implied (pickfirst) selection,
                         ' which is read back here.
                         Dim sel = doc.Editor.SelectImplied()
                         ' Handle.ToString gives bare hex, so the single survivor compares as
                         ' "1A3".
                         Assert.Equal({"1A3"}, sel.Value.GetObjectIds().Select(Function(i) i.Handle.ToString).ToArray())
                     End Sub)
    End Sub

    <Fact>
    Public Sub PointsList_CoordinateListInExcel()
        TestHost.Open("draw_ag.dxf")
        Dim xlsx As String = Path.Combine(TestHost.OutDir, "draw_list.xlsx")
        KeepSettings(Sub()
                         Act("AGPunktListe", Sub(s)
                                                         ' FileOverwrite replaces the file left by an earlier
                                                         ' run, and FileOpenAfterExport False keeps the sheet
                                                         ' from being opened. Rounding 0 drops all decimals.
                                                         s.FileName = xlsx : s.FileOverwrite = True : s.FileOpenAfterExport = False : s.CoordRound = 0 : s.ElevRound = 0
                                                     End Sub, "1A2", "")
                         Using pkg As New OfficeOpenXml.ExcelPackage(New FileInfo(xlsx))
                             Dim ws = pkg.Workbook.Worksheets(1)
                             ' The row of the exported point is the only one whose column 5 holds
                             ' "VP". Single fails on none or on several.
                             Dim row As Integer = Enumerable.Range(1, ws.Dimension.End.Row).Single(Function(r) Equals(ws.Cells(r, 5).Value, "VP"))
                             ' Columns 1 to 4 of that row are compared as strings, so whole
                             ' numbers show no decimals.
                             Assert.Equal({"2", "10", "0", "6"}, Enumerable.Range(1, 4).Select(Function(c) Convert.ToString(ws.Cells(row, c).Value)).ToArray())
                             ' no decimals: a whole-number format, without a trailing point
                             Assert.Equal({"0", "0", "0"}, Enumerable.Range(2, 3).Select(Function(c) ws.Cells(row, c).Style.Numberformat.Format).ToArray())
                         End Using
                     End Sub)
    End Sub

    <Fact>
    Public Sub TextScale_Factor()
        Dim doc = TestHost.Open("draw_ag.dxf")
        KeepSettings(Sub()
                         Act("AGTextScale", Sub(s)
                                                        ' The factor is relative, so the heights double: the
                                                        ' DBText from 1 to 2.0 and the MText from 2 to 4.0.
                                                        s.ScaleFactor = 2.0 : s.ScaleFactorIsRelativ = True
                                                    End Sub, "1B1", "1B2", "")
                         Assert.Equal(2.0, Entities(doc).OfType(Of DBText).Single().Height)
                         Assert.Equal(4.0, Entities(doc).OfType(Of MText).Single().TextHeight)
                     End Sub)
    End Sub

    <Fact>
    Public Sub TextUnderline_OneLine()
        Dim doc = TestHost.Open("draw_ag.dxf")
        KeepSettings(Sub()
                         ' With TextUnderlineDouble False, exactly one Line must appear, which
                         ' Single on the next line enforces.
                         Act("AGTextUnderline", Sub(s) s.TextUnderlineDouble = False, "1B1", "")
                         Dim ln = Entities(doc).OfType(Of Line).Single()
                         ' The line must lie below y = 0 and have some length.
                         Assert.True(ln.StartPoint.Y < 0 AndAlso ln.Length > 0)
                     End Sub)
    End Sub

End Class

''' <summary>Parcels labelled with their owners (HMap_GstEigentuemer and its dialog F_Eigentuemer).</summary>
Public Class OwnerLabelTests

    <Fact>
    Public Sub GstEigentuemer_LabelBlockWithOwnerAtTheParcelNumber()
        Dim doc = TestHost.Open("draw_gst.dxf")
        PaletteHost.Ensure()
        ' Two input files are written to OutDir: the parcel-to-EZ table and the EZ-to-owner table.
        Dim gst As String = Path.Combine(TestHost.OutDir, "draw_gst.txt"), ez As String = Path.Combine(TestHost.OutDir, "draw_ez.txt")
        ' The parcel file has a header row, then parcel 12/3 of KG 45001 with EZ 77.
        File.WriteAllLines(gst, {"KG;GSTNR;EZ;BA;NU", "45001;12/3;77;G=Garten;"})
        ' The owner file has no header. It links KG 45001 and EZ 77 to "Muster" and "Max", which
        ' the label shows as "Muster Max".
        File.WriteAllLines(ez, {"45001;77;Muster;Max;;;;4020;Hauptstrasse 1"})
        KeepSettings(Sub()
                         ' Both file settings are emptied so that the dialog's first OK finds
                         ' empty fields and raises its messages.
                         TestHost.Setting("HMap_GstBeschriftung_FileName_GstToEz") = ""
                         TestHost.Setting("HMap_GstBeschriftung_FileName_EzToEigentuemer") = ""
                         TestHost.Setting("HMap_GstBeschriftung_LayerName") = "EIGENTUEMER"
                         TestHost.Setting("HMap_GstBeschriftung_BlockName") = "ET_LABEL"
                         ' The label offset and the reassign switch are fixed here so that the
                         ' label position does not depend on stored settings.
                         TestHost.Setting("HMap_GstBeschriftung_BlockPosRelative") = "2,-3"
                         TestHost.Setting("HMap_GstBeschriftung_BlockPosReassign") = True
                         ' Manual step: ZOOM to the label at (102,97), MOVE it from there to the typed point; then ATTSYNC
                         ' gives the older label 2D1 the EZ attribute of the definition.
                         Dim view = doc.Editor.GetCurrentView()
                         ' In the dialog OK with the file fields empty gives the messages (answered) and the dialog stays open; a
                         ' moment later the files are filled in and OK.
                         Dim out As String = Answering(Sub(f) PressOKThenAgain(f, Sub()
                                                                                   Ctl(Of TextBox)(f, "TXT_GstToEZ").Text = gst
                                                                                   Ctl(Of TextBox)(f, "TXT_EzToEigentuemer").Text = ez
                                                                               End Sub), Function() TestHost.Type("HMap_GstEigentuemer", "110,90"))
                         ' The view centre is read before the saved view is restored, to check
                         ' where the command zoomed.
                         Dim zoomed = doc.Editor.GetCurrentView().CenterPoint
                         doc.Editor.SetCurrentView(view) ' the view is the host's: later tests find boundaries in it
                         ' The new label is the last block reference, placed at the typed point
                         ' 110,90.
                         Dim label = Entities(doc).OfType(Of BlockReference).Last()
                         Assert.Equal({"ET_LABEL", "EIGENTUEMER", "(110,90,0)"}, {label.Name, label.Layer, label.Position.ToString()})
                         ' The command output is passed as the assert's message, so a failure
                         ' shows what the command printed.
                         Assert.True(zoomed.GetDistanceTo(New Autodesk.AutoCAD.Geometry.Point2d(102, 97)) < 3, out)
                         Dim atts = TestHost.BlockAttributes(doc)
                         ' The last label carries the new owner and "EZ 77". The one before it is
                         ' the older label, which keeps its owner while its EZ attribute shows the
                         ' definition's text.
                         Assert.Equal({"Muster Max", "EZ 77", "Alt Anna", "EZ <<EZ>>"}, {atts.Last()("EIGENTUEMER"), atts.Last()("EZ"), atts(atts.Count - 2)("EIGENTUEMER"), atts(atts.Count - 2)("EZ")})
                     End Sub)
    End Sub

End Class

''' <summary>The geometry converters of TORTERIOGeomConvert (no menu in the first commit; called as a form or command would).</summary>
Public Class GeomConvertTests

    Private Shared Function Folder(ByVal name As String) As String
        ' Any earlier folder is deleted recursively and created again, so each test starts with an
        ' empty folder.
        Dim d As String = Path.Combine(TestHost.OutDir, name)
        If Directory.Exists(d) Then Directory.Delete(d, True)
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>
    ''' There are two closed 3D triangles, each ring repeating its first vertex. They share the edge
    ''' (10,0,2)–(0,10,3), so their six corners hold four distinct points.
    ''' </summary>
    Private Const Triangle As String = "<?xml version=""1.0""?>" & vbCrLf & "<gml:FeatureCollection xmlns:gml=""http://www.opengis.net/gml"">" &
        "<gml:Triangle><gml:posList srsDimension=""3"">0 0 1" & vbCrLf & "10 0 2" & vbCrLf & "0 10 3" & vbCrLf & "0 0 1</gml:posList></gml:Triangle>" &
        "<gml:Triangle><gml:posList srsDimension=""3"">10 0 2" & vbCrLf & "10 10 4" & vbCrLf & "0 10 3" & vbCrLf & "10 0 2</gml:posList></gml:Triangle></gml:FeatureCollection>"

    <Fact>
    Public Sub GmlToDxf_FacesOnALayerPerFile_ThenPointsFromTheFaces()
        TestHost.Open()
        Dim src As String = Folder("draw_gml"), dest As String = Folder("draw_faces")
        ' The file name Gelaende is what the face layer checked below is named after.
        File.WriteAllText(Path.Combine(src, "Gelaende.gml"), Triangle)
        Dim dxf As String = Path.Combine(dest, "faces.dxf")
        KeepSettings(Sub()
                         TestHost.Setting("GMLImport_SourceFolder") = src
                         TestHost.Setting("GMLImport_DestDxfFile") = dxf
                         Using f As New F_GmlToDXF
                             ' The form is shown before the Start button is clicked, and the click
                             ' runs through Run, whose returned text holds the import count.
                             f.Show()
                             Assert.Contains("Faces imported: 2", Run(AddressOf Ctl(Of Button)(f, "CMD_Start").PerformClick))
                         End Using
                     End Sub)
        ' The written DXF is opened as a drawing, and its 3DFACE entities are counted.
        Dim faces = Entities(TestHost.Open(dxf)).OfType(Of Face).ToList()
        Assert.Equal(2, faces.Count)
        ' The layer is compared upper-cased, so only the letters of the name matter, not their
        ' case.
        Assert.Equal("GELAENDE", faces(0).Layer.ToUpperInvariant())

        ' The 3DFACE vertices of the drawings of the folder, each point once.
        File.Copy(dxf, Path.Combine(dest, "faces.DWG"))
        Run(AddressOf TORTERIOGeomConvert.TORTERIOGeomToPoints_createPointsFromTriangles, Path.Combine(dest, "faces.DWG"))
        ' The lines are "x;y;z", sorted. The shared edge must not produce doubles, so there are
        ' four lines for the six triangle corners.
        Assert.Equal({"0;0;1", "0;10;3", "10;0;2", "10;10;4"}, File.ReadAllLines(Path.Combine(dest, "PntsFromFaces01.txt")).OrderBy(Function(l) l).ToArray())
    End Sub

    <Fact>
    Public Sub GmlFolderToUniquePoints()
        TestHost.Open()
        Dim src As String = Folder("draw_gmlpts")
        File.WriteAllText(Path.Combine(src, "A.GML"), Triangle)
        ' The folder is chosen in the folder dialog.
        Answering(Sub(f)
                      ' The FolderBrowserDialog is reached through the private field "owner" of
                      ' the form that Answering hands over.
                      Dim fbd = CType(f.GetType().GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), FolderBrowserDialog)
                      fbd.SelectedPath = src
                      ' Setting DialogResult to OK closes the dialog as if the folder had been
                      ' confirmed.
                      f.DialogResult = DialogResult.OK
                  End Sub, Function() Run(AddressOf TORTERIOGeomConvert.TORTERIOGeomToPoints_importGML))
        ' The point file is written into the chosen GML folder itself.
        Assert.Equal({"0;0;1", "0;10;3", "10;0;2", "10;10;4"}, File.ReadAllLines(Path.Combine(src, "PntsFromFaces01.txt")).OrderBy(Function(l) l).ToArray())
    End Sub

    <Fact>
    Public Sub RoadMarkingDrawings_RenderedToTif()
        TestHost.Open()
        Dim bm As String = Folder("draw_bm")
        ' A copy of a test drawing under a .DWG name gives the renderer an ordinary drawing.
        File.Copy(Path.Combine(TestHost.DataDir, "draw_ag.dxf"), Path.Combine(bm, "Pfeil.DWG"))
        ' a drawing over 2147 units high: capped at 10000 pixels, its shape kept
        File.WriteAllText(Path.Combine(bm, "Hoch.DWG"), String.Join(vbLf, {"0", "SECTION", "2", "ENTITIES", "0", "LINE", "8", "0", "10", "0", "20", "0", "11", "200", "21", "3000", "0", "ENDSEC", "0", "EOF"}))
        ' The user folder setting is swapped for the test folder and restored in Finally, even if
        ' rendering throws.
        Dim old As String = HMapVerkDB2.VerkehrConfig.DirectoryUserBM
        Try
            HMapVerkDB2.VerkehrConfig.DirectoryUserBM = bm
            TORTERIOGeomConvert.TORTERIOGeomToRaster_createImageFromObj()
        Finally
            HMapVerkDB2.VerkehrConfig.DirectoryUserBM = old
        End Try
        ' Each image is disposed before the folder is deleted at the end, so no file is still
        ' open.
        Using img = System.Drawing.Image.FromFile(Path.Combine(bm, "Pfeil.TIF"))
            Assert.True(img.Width > 0)
        End Using
        Using img = System.Drawing.Image.FromFile(Path.Combine(bm, "Hoch.TIF"))
            ' The line runs to (200,3000), so the drawing is 15 times higher than wide. A height
            ' over ten times the width shows that the capped image kept that shape.
            Assert.True(img.Height > 10 * img.Width)
        End Using
        Directory.Delete(bm, True)
    End Sub

End Class
