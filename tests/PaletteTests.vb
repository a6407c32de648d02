Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Internal
Imports Xunit
Imports TORTERIO.HMap
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>The palette set and its main palette "HMap", used as a user does: a control of the
''' palette (button, combo, grid) and the answers to the prompts at the command line; the result is read in the
''' drawing.</summary>
Public Class PaletteTests

#Region "Helpers"

    ''' <summary>The palette set as a good licence check leaves it (PaletteHost.Ensure).</summary>
    Private Shared Function Tabs() As TabControl
        ' Ensure runs before the form is read so that the main palette sits in its host form; the
        ' first control of that form is cast to the tab strip, and the cast throws if it is
        ' anything else.
        PaletteHost.Ensure()
        Return CType(HMapLoad.HMapMainUI.FindForm().Controls(0), TabControl)
    End Function

    Private Shared Function Tab(ByVal name As String) As TabPage
        ' First throws when no page carries exactly this caption, so a renamed tab fails here
        ' rather than in the assertion.
        Return Tabs().TabPages.Cast(Of TabPage).First(Function(p) p.Text = name)
    End Function

    ''' <summary>Opens a drawing of TestData with the palette set up.</summary>
    Private Shared Function Open(ByVal drawing As String) As Autodesk.AutoCAD.ApplicationServices.Document
        ' MainUI is called only for its effect of setting up the palette before the drawing opens;
        ' its result is dropped.
        MainUI()
        Return TestHost.Open(drawing)
    End Function

    ''' <summary>Clicks a palette button with the answers to its prompts waiting on the command line. A button that
    ''' starts an HMap routine sends "HMapCommand" to the command line, which the command loop then runs; HMapCommand
    ''' refuses without a licence, so here it does what it does after a good check, and is put back afterwards.</summary>
    Private Shared Function Click(ByVal button As String, ParamArray answers As String()) As String
        Dim b As Button = Ctl(Of Button)(button)
        ' The returned string is the command-line output of the run, which several tests pass to
        ' an assertion as its failure message.
        Return TestHost.Licensed(AddressOf b.PerformClick, answers)
    End Function

    Private Shared Function Blocks(ByVal namePart As String) As List(Of BlockReference)
        ' A prefix match, case-insensitive, so "HMapMauer" still finds a block renamed to end in
        ' "$500" after a scale update.
        Return Entities().OfType(Of BlockReference).Where(Function(b) b.Name.StartsWith(namePart, StringComparison.OrdinalIgnoreCase)).ToList()
    End Function

    Private Shared Function ByHandle(ByVal handle As Integer) As Entity
        ' Handles are given as the hexadecimal handles of the test drawings, e.g. &H11; First
        ' throws when no entity has that handle.
        Return Entities().First(Function(e) e.Handle.Value = handle)
    End Function

    ''' <summary>Attribute of a block reference: its text, or Nothing when it is hidden.</summary>
    Private Shared Function Att(ByVal br As BlockReference, ByVal tag As String) As String
        ' A read-only transaction that is never committed; leaving the Using block ends it without
        ' writing.
        Using tr As Transaction = br.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In br.AttributeCollection
                Dim a As AttributeReference = CType(tr.GetObject(id, OpenMode.ForRead), AttributeReference)
                ' The first attribute with the tag wins; hidden means Visible is off or Invisible
                ' is on, and both a hidden attribute and a missing tag give Nothing.
                If a.Tag = tag Then Return If(a.Visible AndAlso Not a.Invisible, a.TextString, Nothing)
            Next
        End Using
        Return Nothing
    End Function

    ''' <summary>"Vorlage neu einlesen" with the shipped template (the setting as its default names it).</summary>
    Private Shared Sub ReimportTemplate()
        Dim old As Object = TestHost.Setting("HMapTemplateFile")
        ' The setting is swapped only for this click; Finally restores it even when the click
        ' throws, so later tests see the user's value.
        Try
            TestHost.Setting("HMapTemplateFile") = "<TORTERIOAcadAppsPath>Templates/HMapVorlage.dwg"
            Click("CMD_DWGProperties_TemplateReimport")
        Finally
            TestHost.Setting("HMapTemplateFile") = old
        End Try
    End Sub

    ''' <summary>Lengths measured by the dimensions of the active drawing (distance of their definition points 13/14, read
    ''' from the drawing as saved).</summary>
    Private Shared Function DimLengths() As List(Of Double)
        Dim f As String = Path.Combine(TestHost.OutDir, "PaletteDims.dxf")
        ' The drawing is saved and read back as text, so the lengths come from the stored
        ' dimensions.
        AcApp.DocumentManager.MdiActiveDocument.Database.SaveAs(f, DwgVersion.Current)
        Dim l As String() = File.ReadAllLines(f).Select(Function(x) x.Trim()).ToArray()
        Dim result As New List(Of Double), inDim As Boolean, p As New Dictionary(Of String, Double)
        ' Lines are taken in pairs, group code then value; Length - 2 keeps i + 1 inside the
        ' array.
        For i As Integer = 0 To l.Length - 2 Step 2
            If l(i) = "0" Then
                ' A "0" group starts the next entity, so the previous DIMENSION is measured only
                ' now, in the XY plane from points 13/23 and 14/24: 13=0, 23=0, 14=4, 24=0 gives
                ' Sqrt(16) = 4. Rounding to 6 places lets tests compare with exact values like 4.0
                ' and 6.0. A dimension lacking one of the four codes makes p throw.
                If inDim Then result.Add(Math.Round(Math.Sqrt((p("13") - p("14")) ^ 2 + (p("23") - p("24")) ^ 2), 6))
                ' p is cleared at every entity so a value never carries over from one dimension to
                ' the next.
                inDim = (l(i + 1) = "DIMENSION") : p.Clear()
            ElseIf inDim AndAlso {"13", "23", "14", "24"}.Contains(l(i)) Then
                p(l(i)) = Double.Parse(l(i + 1), Globalization.CultureInfo.InvariantCulture)
            End If
        Next
        Return result
    End Function

    Private Shared Function HasXData(ByVal e As Entity, ByVal app As String) As Boolean
        Return e.GetXDataForApplication(app) IsNot Nothing
    End Function

#End Region

#Region "A: palette set"

    <Fact>
    Public Sub PaletteSetHasItsTabsWithTheirControls()
        ' With ModuleUse_Autograf the Autograf palette comes first.
        Dim names = Tabs().TabPages.Cast(Of TabPage).Select(Function(p) p.Text).Where(Function(n) n <> "Autograf").ToArray()
        Assert.Equal({"HMap", "HMapDraw", "AsciiInOut", "Valis", "Einstellungen", "DevEnv"}, names)
        For Each p As TabPage In Tabs().TabPages
            Assert.IsAssignableFrom(Of UserControl)(p.Controls(0))
        Next
        ' Assert.Same checks that the HMap tab hosts the very instance HMapLoad holds, not a
        ' second copy.
        Assert.Same(HMapLoad.HMapMainUI, Tab("HMap").Controls(0))
        Assert.True(HMapLoad.HMapMainUI.Controls.Count > 0)
    End Sub

    <Fact>
    Public Sub ValisTabSwitchesTheDocumentEventsOff()
        Dim t = Tabs()
        Try
            ' Selecting the Valis tab must switch the document events off, and selecting HMap
            ' again must switch them back on.
            t.SelectedTab = Tab("Valis")
            Assert.False(AcadDocHandler.EnableEvents)
            t.SelectedTab = Tab("HMap")
            Assert.True(AcadDocHandler.EnableEvents)
        Finally
            ' Reset in Finally so a failed assertion does not leave the events off for the tests
            ' that follow.
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

    <Fact>
    Public Sub ScaleIsKeptPerDrawingAndFollowsTheActiveOne()
        Dim doc1 = Open("pal_edges.dxf")
        Dim combo = Ctl(Of ComboBox)("COMB_DWGProperties_MassStab")
        combo.Text = "500"
        ' Setting the combo text alone must update the scale, without pressing any button.
        Assert.Equal(500, AppGlobal.getDwgScale())
        Dim doc2 = Open("pal_edges.dxf")
        ' The second drawing is opened from the same file and shows 1000, so the 500 belongs to
        ' the first drawing only and returns when it is active again.
        Assert.Equal("1000", combo.Text)
        AcApp.DocumentManager.MdiActiveDocument = doc1
        Assert.Equal("500", combo.Text)
        Assert.True(MainUI().Enabled)
        Dim f As String = Path.Combine(TestHost.OutDir, "PaletteScale.dxf")
        doc1.Database.SaveAs(f, DwgVersion.Current)
        ' A database built without a default drawing and without a document, so the file is read
        ' exactly as saved and the Civil drawing scale shows that 500 was written to it.
        Using db As New Database(False, True)
            db.ReadDwgFile(f, FileShare.Read, True, "")
            Assert.Equal(500, Autodesk.Civil.ApplicationServices.CivilDocument.GetCivilDocument(db).DrawingScale)
        End Using
    End Sub

#End Region

#Region "C: main palette"

    <Fact>
    Public Sub PaletteIsFilledFromLibraryCodeListsAndStyles()
        Dim groups = Ctl(Of ComboBox)("COMB_AcadBlockCodeGroups").Items.Cast(Of Object).Select(Function(o) o.ToString).ToList()
        Assert.Contains("Vermessungspunkte", groups)
        Assert.Contains("HMap_Vermessung.csv", Ctl(Of ComboBox)("COMB_SurveyCodingFileName").Items.Cast(Of Object).Select(Function(o) o.ToString))
        Assert.True(Ctl(Of ComboBox)("COMB_AcadBemStil").SelectedIndex >= 0)
    End Sub

    <Fact>
    Public Sub SectionCollapsesAndExpands()
        Dim pan = Ctl(Of Panel)("PAN_HMapMain_Verkehr")
        Dim chk = Ctl(Of CheckBox)("CHK_PanVisible_Verkehr")
        Dim h As Integer = pan.Height
        chk.Checked = Not chk.Checked
        ' Expects the section to start collapsed; the second toggle restores both the check box
        ' and the height.
        Assert.True(pan.Height > h)
        chk.Checked = Not chk.Checked
        Assert.Equal(h, pan.Height)
    End Sub

    <Fact>
    Public Sub TemplateBringsTheDimensionStylesForTheChainDimension()
        Open("pal_edges.dxf")
        ' Before the template is reimported, the chain dimension's styles are missing and the
        ' command reports "nicht definiert"; the empty answer ends the point prompts.
        Dim out As String = Click("CMD_AcadBem_Sperrmass", "0,0", "4,0", "")
        Assert.Contains("nicht definiert", out)
        ReimportTemplate()
        ' Three points on the X axis give two segments, 0 to 4 and 4 to 10, hence the lengths 4
        ' and 6.
        Click("CMD_AcadBem_Sperrmass", "0,0", "4,0", "10,0", "")
        Dim dims = Entities().OfType(Of AlignedDimension).ToList()
        Assert.Equal({4.0, 6.0}, DimLengths())
        ' Prefix check, since the chosen style variant may add a suffix such as "HMap_Sperr_01K".
        Assert.All(dims, Sub(d) Assert.StartsWith("HMap_Sperr_01", d.DimensionStyleName))
    End Sub

    <Fact>
    Public Sub PolylineAndRightAngleDimensions()
        Open("pal_edges.dxf")
        ReimportTemplate()
        ' "A3" is also the handle that later tests read and erase as a polyline; the expected two
        ' lengths of 10 are one dimension per segment.
        Click("CMD_AcadBem_Polylinie", "A3", "")
        Assert.Equal({10.0, 10.0}, DimLengths())
        Dim out As String = Click("CMD_AcadBem_RechtWinkelMass", "0,0", "10,0", "10,5", "")
        Assert.True(Entities().OfType(Of AlignedDimension).Count(Function(d) d.DimensionStyleName = "HMap_Rechtwinkelmass") > 0, out)
    End Sub

    <Fact>
    Public Sub RunningDimensionAlongALine()
        Open("pal_edges.dxf")
        ReimportTemplate()
        ' While the command runs, the UCS has Y along the line: typed points are UCS points.
        Dim out As String = Click("CMD_AcadBem_Laufmass", "0,0", "10,0", "0,4", "0,7", "")
        Dim dims = Entities().OfType(Of Dimension).ToList()
        ' At least three dimensions for the two offsets typed along the line.
        Assert.True(dims.Count >= 3, out)
        ' A block whose name starts "GD_PF1neu" must stand at the world origin, within 1e-6.
        Assert.Contains(Blocks("GD_PF1neu"), Function(b) b.Position.DistanceTo(Autodesk.AutoCAD.Geometry.Point3d.Origin) < 0.000001)
    End Sub

    <Fact>
    Public Sub SymbolChosenByGroupShowsItsPreview()
        Dim groups = Ctl(Of ComboBox)("COMB_AcadBlockCodeGroups")
        Dim symbols = Ctl(Of ComboBox)("COMB_AcadBlockCodes")
        Dim pic = Ctl(Of PictureBox)("PIC_DWGThumbNail_FileName")
        groups.SelectedItem = "Vermessungspunkte"
        Assert.Contains("VP", symbols.Items.Cast(Of Object).Select(Function(o) o.ToString))
        symbols.SelectedItem = "HP"
        ' The image is kept after choosing HP so the next assertion can prove that choosing VP put
        ' a different image in place.
        Dim img = pic.Image
        symbols.SelectedItem = "VP"
        Assert.NotNull(pic.Image)
        Assert.NotSame(img, pic.Image)
    End Sub

    <Fact>
    Public Sub PointsRenumberedFromTheStartNumber()
        Open("pal_points.dxf")
        Dim txt = Ctl(Of TextBox)("TXT_Point_VorgabePNr")
        Dim old As String = txt.Text
        Try
            txt.Text = "20"
            ' In "Einzel" mode the points are numbered in the order picked: 11 gets 20 and 10 gets
            ' 21, and the start number moves on to 22.
            Click("CMD_AcadRenumberPoints", "Einzel", "11", "10", "")
            Assert.Equal("20", Att(CType(ByHandle(&H11), BlockReference), "PNR"))
            Assert.Equal("21", Att(CType(ByHandle(&H10), BlockReference), "PNR"))
            Assert.Equal("22", txt.Text)
            ' "Polylinie entlang": the points near polyline 14 (10,10 -> 10,0 -> 0,0) in its order.
            Click("CMD_AcadRenumberPoints", "P", "14", "1")
            Assert.Equal({"22", "23", "24"}, {&H12, &H11, &H10}.Select(Function(h) Att(CType(ByHandle(h), BlockReference), "PNR")))
        Finally
            ' The start number is restored in Finally because it is kept in the settings.
            txt.Text = old
        End Try
    End Sub

    <Fact>
    Public Sub HeightPointsMovedToZAndInterpolated()
        Open("pal_points.dxf")
        ' Each symbol is moved to the Z of its height: point 10 to 100, point 11 to 102.
        Dim out As String = Click("CMD_AcadPointsZtoHeight")
        Assert.Equal(100.0, CType(ByHandle(&H10), BlockReference).Position.Z)
        Assert.Equal(102.0, CType(ByHandle(&H11), BlockReference).Position.Z)
        ' Points 10 and 11 are the ends, Enter ends that selection, 13 is the point to fill;
        ' 101.00 lies between the end heights 100 and 102.
        Click("CMD_Point_InterpolateHeight", "10", "11", "", "13", "")
        Assert.Equal("101.00", Att(CType(ByHandle(&H13), BlockReference), "HOEHE"))
    End Sub

    <Fact>
    Public Sub ZeroHeightsHiddenAndShown()
        Open("pal_points.dxf")
        Click("CMD_Point_HeightZeroOff")
        ' Point 12 has height 0, so its HOEHE attribute is hidden and Att gives Nothing; point 10
        ' with 100.00 stays shown.
        Assert.Null(Att(CType(ByHandle(&H12), BlockReference), "HOEHE"))
        Assert.Equal("100.00", Att(CType(ByHandle(&H10), BlockReference), "HOEHE"))
        Click("CMD_Point_HeightZeroOn")
        Assert.Equal("0.00", Att(CType(ByHandle(&H12), BlockReference), "HOEHE"))
    End Sub

    <Fact>
    Public Sub PointFoundByNumberIsSelected()
        Dim doc = Open("pal_points.dxf")
        Click("CMD_PointSearch", "2")
        Dim v = doc.Editor.GetCurrentView()
        ' The search must center the view on point 2 at (10, 0) and zoom in below a view height of
        ' 100.
        Assert.Equal(10.0, v.CenterPoint.X, 6)
        Assert.Equal(0.0, v.CenterPoint.Y, 6)
        Assert.True(v.Height < 100)
    End Sub

    <Fact>
    Public Sub WallBetweenTwoEdgesOrFromOneEdgeAndWidth()
        Open("pal_edges.dxf")
        Click("CMD_AcadSig_Mauer0", "A1", "A2")
        ' The wall from edges A1 and A2 is one block carrying "HMapSig" xdata.
        Dim wall = Assert.Single(Blocks("HMapMauer"))
        Assert.True(HasXData(wall, "HMapSig"))
        ' From one edge A2 with width 0.5 on the side of point 5,3, a horizontal line at Y 1.5
        ' must appear.
        Click("CMD_AcadSig_Mauer1", "A2", "0.5", "5,3")
        Assert.Equal(2, Blocks("HMapMauer").Count)
        Assert.Contains(Entities().OfType(Of Line), Function(l) Math.Abs(l.StartPoint.Y - 1.5) < 0.000001 AndAlso Math.Abs(l.EndPoint.Y - 1.5) < 0.000001)
    End Sub

    <Fact>
    Public Sub NoEdgePickedGivesItsMessage()
        Open("pal_edges.dxf")
        ' An empty answer is Enter at the pick prompt: the routine must report it and leave no
        ' wall block.
        Dim out As String = Click("CMD_AcadSig_Mauer0", "")
        Assert.Contains("Kein Element gezeigt", out)
        Assert.Empty(Blocks("HMapMauer"))
    End Sub

    <Fact>
    Public Sub FenceAndStairSignatures()
        Open("pal_edges.dxf")
        Click("CMD_AcadSig_Zaun0", "A3")
        Assert.Single(Blocks("HMapZaun"))
        Click("CMD_AcadSig_Treppe", "A1", "A2")
        Dim stairs = Assert.Single(Blocks("HMapTreppe"))
        Assert.True(HasXData(stairs, "HMapSig"))
        Click("CMD_AcadSig_Treppe", "A4", "A2")
        ' Two stairs built from different edge pairs must get two distinct block definitions, not
        ' share one.
        Assert.Equal(2, Blocks("HMapTreppe").Select(Function(b) b.Name).Distinct().Count())
    End Sub

    <Fact>
    Public Sub SignatureRegeneratedAfterScaleChangeThenExploded()
        Open("pal_edges.dxf")
        Click("CMD_AcadSig_Mauer0", "A1", "A2")
        Click("CMD_AcadSig_Zaun0", "A3")
        Click("CMD_AcadSig_Treppe", "A1", "A2")
        Click("CMD_AcadSig_Treppe", "A4", "A2")
        Ctl(Of ComboBox)("COMB_DWGProperties_MassStab").Text = "500"
        ' After the scale changes to 500, "ALL" regenerates every signature; the single wall and
        ' fence blocks get names ending in "$500".
        Dim out As String = Click("CMD_AcadSig_Update", "ALL", "")
        Assert.EndsWith("$500", Assert.Single(Blocks("HMapMauer")).Name)
        Assert.EndsWith("$500", Assert.Single(Blocks("HMapZaun")).Name)
        Assert.Equal(2, Blocks("HMapTreppe").Select(Function(b) b.Name).Distinct().Count())
        out = Click("CMD_AcadSig_Explode0", "ALL", "")
        ' Exploding all signatures must remove every "HMapSig" xdata while some block references
        ' still remain.
        Assert.False(Entities().Any(Function(e) HasXData(e, "HMapSig")), out)
        Assert.True(Entities().OfType(Of BlockReference).Any(), out)
    End Sub

    <Fact>
    Public Sub PolylineThroughPointNumbers2DAnd3D()
        Open("pal_points.dxf")
        Click("CMD_AcadDraw_PlinePointToPoint0", "1", "2", "3", "")
        ' Polyline 14 is already in the drawing and is excluded; the new one through points 1, 2,
        ' 3 has three vertices.
        Dim pl = Assert.Single(Entities().OfType(Of Polyline).Where(Function(p) p.Handle.Value <> &H14))
        Assert.Equal(3, pl.NumberOfVertices)
        Click("CMD_AcadDraw_PlinePointToPoint1", "1", "2", "")
        Dim p3 = Assert.Single(Entities().OfType(Of Polyline3d))
        ' The 3D version takes its Z values from the point heights, 100 and 102.
        Assert.Equal(100.0, p3.StartPoint.Z)
        Assert.Equal(102.0, p3.EndPoint.Z)
    End Sub

    <Fact>
    Public Sub DimensionStyleChoiceIsKept()
        Dim combo = Ctl(Of ComboBox)("COMB_AcadBemStil")
        Dim old As Integer = combo.SelectedIndex
        Try
            combo.SelectedIndex = 1
            ' Choosing index 1 must write the style name into the setting at once; the index is
            ' restored in Finally.
            Assert.Equal("HMap_Sperr_01K", TestHost.Setting("HMapDim_StyleNameSperrmass"))
        Finally
            combo.SelectedIndex = old
        End Try
    End Sub

    <Fact>
    Public Sub SurveyCodesDrawSymbolsAndLines()
        Open("pal_coded.dxf")
        Ctl(Of ComboBox)("COMB_SurveyCodingFileName").SelectedItem = "HMap_Vermessung.csv"
        Click("CMD_SurveyCodingDraw_PointAndLine")
        ' The code list must turn the coded points into a BAUM symbol on layer T_Baum and a curve
        ' on layer T_Randstein.
        Assert.Equal("T_Baum", Assert.Single(Blocks("BAUM")).Layer)
        Assert.Contains(Entities().OfType(Of Curve), Function(c) c.Layer = "T_Randstein")
    End Sub

    <Fact>
    Public Sub CodeListWithLineFeedsOnlyGivesTheSameCodes()
        Dim crlf As String = Path.Combine(TestHost.OutDir, "HMapNET", "HMapCodeLists", "HMap_Vermessung.csv")
        Dim lf As String = Path.Combine(TestHost.OutDir, "HMap_Vermessung_lf.csv")
        ' The shipped code list is rewritten with bare line feeds, then both versions are read
        ' with the same arguments and must yield the same number of codes.
        File.WriteAllText(lf, File.ReadAllText(crlf).Replace(vbCrLf, vbLf))
        Dim expected As Integer = HMapSurveyCoding.CodeDefItem.readConfigFile(crlf, False, True).Count
        Assert.Equal(expected, HMapSurveyCoding.CodeDefItem.readConfigFile(lf, False, True).Count)
    End Sub

    <Fact>
    Public Sub SelectedSignatureEditedInTheGridAndSavedAsDefault()
        Dim doc = Open("pal_edges.dxf")
        Click("CMD_AcadSig_Zaun0", "A3")
        Dim fence = Assert.Single(Blocks("HMapZaun"))
        doc.Editor.SetImpliedSelection({fence.ObjectId})
        Dim combo = Ctl(Of ComboBox)("COMB_HMapProperties_SelectedObjects")
        ' With the fence selected, the combo names its kind.
        Assert.StartsWith("HMapSignatur-Zäune", combo.Text)
        Dim grid = Ctl(Of PropertyGrid)("PG_HMapMain")
        Assert.NotNull(grid.SelectedObject)
        ' A value typed into the grid: written into the object, then the grid reports the change.
        TypeDescriptor.GetProperties(grid.SelectedObject)("SigDist").SetValue(grid.SelectedObject, 5.0)
        ' OnPropertyValueChanged is protected, so it is invoked by reflection to raise the event a
        ' user edit would raise; 2.0 is passed as the old value.
        GetType(PropertyGrid).GetMethod("OnPropertyValueChanged", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New PropertyValueChangedEventArgs(Nothing, 2.0)})
        doc.Editor.SetImpliedSelection(New ObjectId() {})
        ' Clearing and re-selecting makes the grid load the fence afresh, so the 5.0 read next
        ' must come from the drawing.
        doc.Editor.SetImpliedSelection({Assert.Single(Blocks("HMapZaun")).ObjectId})
        Assert.Equal(5.0, CDbl(TypeDescriptor.GetProperties(grid.SelectedObject)("SigDist").GetValue(grid.SelectedObject)))
        Dim old As Object = TestHost.Setting("HMapSig_ZaunDist")
        Try
            Assert.True(Ctl(Of Button)("CMD_SavePropertiesAsDefaults").Visible)
            ' Saving as defaults must store the value in HMapSig_ZaunDist; the setting is restored
            ' in Finally.
            Ctl(Of Button)("CMD_SavePropertiesAsDefaults").PerformClick()
            Assert.Equal(5.0, CDbl(TestHost.Setting("HMapSig_ZaunDist")))
        Finally
            TestHost.Setting("HMapSig_ZaunDist") = old
        End Try
    End Sub

    <Fact>
    Public Sub GridEditOfASignatureWithAnErasedBorderReportsTheFailedSave()
        Dim doc = Open("pal_edges.dxf")
        Click("CMD_AcadSig_Zaun0", "A3")
        Dim fence = Assert.Single(Blocks("HMapZaun"))
        doc.Editor.SetImpliedSelection({fence.ObjectId})
        Dim grid = Ctl(Of PropertyGrid)("PG_HMapMain")
        Using tr = doc.Database.TransactionManager.StartTransaction()
            ' The fence's curve, handle A3, is erased in its own committed transaction while the
            ' fence stays selected in the grid.
            tr.GetObject(doc.Database.GetObjectId(False, New Handle(&HA3), 0), OpenMode.ForWrite).Erase()
            tr.Commit()
        End Using
        TypeDescriptor.GetProperties(grid.SelectedObject)("SigDist").SetValue(grid.SelectedObject, 5.0)
        ' No answers are queued; the output of the edit must report the failed save.
        Dim output = TestHost.Answer(Sub() GetType(PropertyGrid).GetMethod("OnPropertyValueChanged", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New PropertyValueChangedEventArgs(Nothing, 2.0)}), {})
        Assert.Contains("Fehler beim Speichern", output)
    End Sub

    <Fact>
    Public Sub PointOptionsAreKeptInTheSettings()
        Dim txt = Ctl(Of TextBox)("TXT_Point_VorgabePNr")
        Dim chk = Ctl(Of CheckBox)("CHK_BlockInsert_DrawBlockOnZ0")
        Dim oldTxt As String = txt.Text, oldChk As Boolean = chk.Checked
        Try
            txt.Text = "77"
            chk.Checked = Not oldChk
            ' Text box and check box write their settings immediately, and a setting written from
            ' outside must appear in the text box.
            Assert.Equal("77", TestHost.Setting("AppForm_Point_VorgabePNR"))
            Assert.Equal(Not oldChk, CBool(TestHost.Setting("AppForm_Point_Zto0")))
            TestHost.Setting("AppForm_Point_VorgabePNR") = "78"
            Assert.Equal("78", txt.Text)
        Finally
            ' Both controls are restored, which writes the old settings back as well.
            txt.Text = oldTxt : chk.Checked = oldChk
        End Try
    End Sub

    <Fact>
    Public Sub SymbolDraggedFromThePreviewIsInserted()
        Open("pal_edges.dxf")
        Ctl(Of ComboBox)("COMB_AcadBlockCodeGroups").SelectedItem = "Vermessungspunkte"
        Ctl(Of ComboBox)("COMB_AcadBlockCodes").SelectedItem = "VP"
        Dim pic = Ctl(Of PictureBox)("PIC_DWGThumbNail_FileName")
        ' A mouse move with the left button held on the preview starts the drag; "30,40" answers
        ' the insertion point and the empty answers end the prompts that follow.
        TestHost.Answer(Sub() GetType(Control).GetMethod("OnMouseMove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pic, {New MouseEventArgs(MouseButtons.Left, 0, 5, 5, 0)}), {"30,40", "", "", ""})
        Dim vp = Assert.Single(Blocks("VP"))
        Assert.Equal(30.0, vp.Position.X, 6)
        Assert.Equal(40.0, vp.Position.Y, 6)
    End Sub

    <Fact>
    Public Sub GeometryRasteredToTheSnapAndTheFenceRegenerated()
        Open("pal_edges.dxf")
        Click("CMD_AcadSig_Zaun0", "A4")
        Dim old As Object = AcApp.GetSystemVariable("SNAPUNIT")
        Try
            ' A snap unit of 1 by 1 for the raster run; the user's SNAPUNIT is put back in
            ' Finally.
            AcApp.SetSystemVariable("SNAPUNIT", New Autodesk.AutoCAD.Geometry.Point2d(1, 1))
            Click("CMD_DWGProperties_GeomRaster")
        Finally
            AcApp.SetSystemVariable("SNAPUNIT", old)
        End Try
        Dim pl = CType(ByHandle(&HA4), Polyline)
        ' The vertices of polyline A4 must land on the snap at (0,20) and (10,20), and the fence
        ' must move with the first one.
        Assert.Equal(New Autodesk.AutoCAD.Geometry.Point2d(0, 20), pl.GetPoint2dAt(0))
        Assert.Equal(New Autodesk.AutoCAD.Geometry.Point2d(10, 20), pl.GetPoint2dAt(1))
        Assert.Equal(New Autodesk.AutoCAD.Geometry.Point3d(0, 20, 0), Assert.Single(Blocks("HMapZaun")).Position)
    End Sub

    <Fact>
    Public Sub FenceFollowsAnEditOfItsCurve()
        Dim doc = Open("pal_edges.dxf")
        Click("CMD_AcadSig_Zaun0", "A3")
        ' The user drags the first vertex of the curve (a grip edit: a command that modifies it).
        CommandLine.Register("PALTEST_GRIPEDIT", Sub()
                                                     Using tr = doc.Database.TransactionManager.StartTransaction()
                                                         Dim pl = CType(tr.GetObject(ByHandle(&HA3).ObjectId, OpenMode.ForWrite), Polyline)
                                                         pl.SetPointAt(0, New Autodesk.AutoCAD.Geometry.Point2d(0, 12))
                                                         tr.Commit()
                                                     End Using
                                                 End Sub)
        TestHost.Type("PALTEST_GRIPEDIT")
        ' The fence must follow the moved first vertex to (0,12,0).
        Assert.Equal(New Autodesk.AutoCAD.Geometry.Point3d(0, 12, 0), Assert.Single(Blocks("HMapZaun")).Position)
    End Sub

#End Region

#Region "H: settings, scale list"

    ''' <summary>Opens the scale-list dialog from the palette; while it is shown, the scaling switch is set, all scales
    ''' ticked and OK pressed (cancelled: all unticked and Abbruch pressed).</summary>
    Private Shared Sub ScaleListDialog(ByVal scalingOn As Boolean, Optional ByVal cancelled As Boolean = False)
        Answering(Sub(f)
                      ' Controls.Find searches all nested controls; indexing (0) throws when the
                      ' named control is missing from the dialog.
                      CType(f.Controls.Find("CHK_HMapScalingActiv", True)(0), CheckBox).Checked = scalingOn
                      ' Ticking or unticking is done only with scaling on; with scaling off the
                      ' switch is cleared and OK or Abbruch is pressed directly.
                      If scalingOn Then CType(f.Controls.Find(If(cancelled, "CMD_UncheckAll", "CMD_CheckAll"), True)(0), Button).PerformClick()
                      CType(f.Controls.Find(If(cancelled, "CMD_Cancel", "CMD_OK"), True)(0), Button).PerformClick()
                  End Sub, Function()
                               Ctl(Of Button)("CMD_DWGProperties_ScaleListEdit").PerformClick()
                               Return ""
                           End Function)
    End Sub

    <Fact>
    Public Sub ScaleListSavedIntoTheDrawingAndTheComboFollowsTheAnnotationScale()
        Open("pal_edges.dxf")
        Dim scale As Double, user As String = Nothing, names As String() = Nothing, active As Boolean
        Try
            ScaleListDialog(True)
            ' After OK with all ticked, the drawing stores scaling as active and a list holding
            ' both 1:100 and 1:1.
            AcadDocHandler.getDwgHMapProperties(scale, user, names, active)
            Assert.True(active)
            Assert.Contains("1:100", names)
            Assert.Contains("1:1", names)
            ' Unticking all and pressing Abbruch must leave the stored list unchanged, so 1:100 is
            ' still there.
            ScaleListDialog(True, cancelled:=True)
            AcadDocHandler.getDwgHMapProperties(scale, user, names, active)
            Assert.Contains("1:100", names)
            ' Setting the annotation scale to 1:50 must change the combo to "50".
            AcApp.SetSystemVariable("CANNOSCALE", "1:50")
            Assert.Equal("50", Ctl(Of ComboBox)("COMB_DWGProperties_MassStab").Text)
        Finally
            ' The dialog with scaling off runs in Finally, so the drawing ends with scaling
            ' inactive even after a failure.
            ScaleListDialog(False)
        End Try
        AcadDocHandler.getDwgHMapProperties(scale, user, names, active)
        Assert.False(active)
    End Sub

    <Fact>
    Public Sub SettingsTabWritesTheSettingsAndDevEnvTabExists()
        Dim grid = CType(Tab("Einstellungen").Controls(0).Controls.Find("PG_Settings", True)(0), PropertyGrid)
        Dim old As Object = TestHost.Setting("HMapVerk_BoundarySegDist")
        Try
            ' In the settings grid, SetValue alone writes the setting; the old value is restored
            ' in Finally.
            TypeDescriptor.GetProperties(grid.SelectedObject)("HMapVerk_BoundarySegDist").SetValue(grid.SelectedObject, 0.75)
            Assert.Equal(0.75, CDbl(TestHost.Setting("HMapVerk_BoundarySegDist")))
        Finally
            TestHost.Setting("HMapVerk_BoundarySegDist") = old
        End Try
        Assert.IsType(Of UC_HMapDevEnv)(Tab("DevEnv").Controls(0))
    End Sub

    <Fact>
    Public Sub SymbolsFittedToTheDrawingScale()
        Open("pal_coded.dxf")
        Ctl(Of ComboBox)("COMB_DWGProperties_MassStab").Text = "500"
        Click("CMD_DWGProperties_UpdateMassstab")
        ' After updating to 1:500, symbol 10 must have X scale 0.5.
        Assert.Equal(0.5, CType(ByHandle(&H10), BlockReference).ScaleFactors.X, 6)
    End Sub

    <Fact>
    Public Sub HiddenButtonMakesAutoCADPointsAtTheHeightSymbols()
        Open("pal_points.dxf")
        Dim b = Ctl(Of Button)("CMD_AcadCreatePoints")
        ' The button is hidden in the palette; it is shown only for the click and hidden again in
        ' Finally.
        b.Visible = True
        Try
            Click("CMD_AcadCreatePoints")
        Finally
            b.Visible = False
        End Try
        ' A point is expected at the symbol's position with Z taken from its height 102.
        Assert.Contains(Entities().OfType(Of DBPoint), Function(p) p.Position.IsEqualTo(New Autodesk.AutoCAD.Geometry.Point3d(10, 0, 102)))
    End Sub

    <Fact>
    Public Sub HeightPointsUnderADecimalCommaCulture()
        Open("pal_points.dxf")
        Dim b = Ctl(Of Button)("CMD_AcadCreatePoints")
        ' A German user: the height "102.00" of the symbol is no number with a point in the thread's culture.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        b.Visible = True
        ' The de-DE culture uses a decimal comma; the expected point at Z 102 shows the height
        ' text is read independently of the thread's culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Click("CMD_AcadCreatePoints")
        Finally
            ' Culture and visibility are both restored in Finally so no later test runs under
            ' de-DE.
            Threading.Thread.CurrentThread.CurrentCulture = culture
            b.Visible = False
        End Try
        Assert.Contains(Entities().OfType(Of DBPoint), Function(p) p.Position.IsEqualTo(New Autodesk.AutoCAD.Geometry.Point3d(10, 0, 102)))
    End Sub

    <Fact>
    Public Sub WipeoutSymbolsBroughtToTheFront()
        Open("pal_draworder.dxf")
        Dim b = Ctl(Of Button)("CMD_AcadDrawOrder")
        Dim wasVisible As Boolean = b.Visible
        b.Visible = True
        Try
            Click("CMD_AcadDrawOrder")
        Finally
            ' Visibility returns to what it was before, whatever that was.
            b.Visible = wasVisible
        End Try
        ' the model space's draw order as saved (SORTENTSTABLE, its entities bottom to top): the symbol last
        Dim f As String = Path.Combine(TestHost.OutDir, "PaletteOrder.dxf")
        AcApp.DocumentManager.MdiActiveDocument.Database.SaveAs(f, DwgVersion.Current)
        Dim l As String() = File.ReadAllLines(f).Select(Function(x) x.Trim()).ToArray()
        Dim order As New List(Of String), i As Integer = Array.IndexOf(l, "SORTENTSTABLE") + 1
        ' Pairs are read until the next "0" group, the start of the next object; each 331 value is
        ' an entity handle, bottom to top.
        While l(i) <> "0"
            If l(i) = "331" Then order.Add(l(i + 1))
            i += 2
        End While
        ' The symbol, handle 1A1, must be the topmost entity.
        Assert.Equal("1A1", order.Last())
    End Sub

#End Region

End Class
