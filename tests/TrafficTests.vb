Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit
Imports TORTERIO.HMap
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' The traffic module (Verkehr): its commands typed at the command line and the traffic buttons
''' of the palette "HMap", on small drawings. trf_signs.dxf is the sample traffic database drawn by the plug-in (masts
''' &amp;h1E/&amp;h20, views &amp;h27/&amp;h2D/&amp;h32, signs &amp;h41/&amp;h53/&amp;h65/&amp;h6E) with two leader markers moved off their parents
''' (view &amp;h27 to 50,50, sign &amp;h41 to 0,0). Tests that write to the traffic database reload its sample rows.
''' </summary>
Public Class TrafficTests

#Region "Helpers"

    ''' <summary>Clicks a palette button and answers its prompts. The button sends "HMapCommand", which runs only after a
    ''' good licence check, so it is run as then (AppGlobal.HMapCommandStartFromCommandLine) and put back afterwards.
    ''' Hidden buttons are shown for the click.</summary>
    Private Shared Function Click(ByVal button As String, ParamArray answers As String()) As String
        ' Hidden buttons are shown for the click and hidden again in the Finally. Licensed runs
        ' with clickFirst, so the click happens before the answers are fed, and the command it
        ' sends comes ahead of them in the input.
        Dim b As Button = Ctl(Of Button)(button)
        Dim hidden As Boolean = Not b.Visible
        Try
            b.Visible = True
            Return TestHost.Licensed(AddressOf b.PerformClick, answers, clickFirst:=True)
        Finally
            If hidden Then b.Visible = False
        End Try
    End Function

    Private Shared Sub Login()
        ' Login checks the connect message, so any test that calls it fails at once when the
        ' database cannot be reached.
        Assert.Contains("Verkehrsdatenbank verbunden", Click("CMD_SkatInt_DBConnect0"))
    End Sub

    Private Shared Sub Logout()
        Click("CMD_SkatInt_DBConnect1")
    End Sub

    ''' <summary>Runs psql on the traffic database with the login of the settings; returns what it printed (unaligned).</summary>
    Private Shared Function Psql(ByVal args As String) As String
        ' -q, -t and -A make psql print only the result rows, unaligned, with the columns joined
        ' by "|". That is why a point comes back as "50|50". With ON_ERROR_STOP a failing
        ' statement gives a non-zero exit code.
        Dim psi As New ProcessStartInfo("psql", String.Format("-h {0} -p {1} -U {2} -d {3} -v ON_ERROR_STOP=1 -q -t -A ",
                                                            TestHost.Setting("VALIS_ORA_ConnIP"), TestHost.Setting("VALIS_ORA_ConnPort"), TestHost.Setting("VALIS_ORA_LoginUser"), TestHost.Setting("VALIS_ORA_SID")) & args) With {
                                                            .UseShellExecute = False, .RedirectStandardOutput = True}
        ' psql takes the password from the PGPASSWORD environment variable, so it never prompts.
        psi.EnvironmentVariables("PGPASSWORD") = CStr(TestHost.Setting("VALIS_ORA_LoginPwd"))
        Using p As Process = Process.Start(psi)
            ' Standard output is read to the end before WaitForExit, so psql cannot block on a
            ' full output pipe.
            Dim out As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
            Return out.Trim()
        End Using
    End Function

    ''' <summary>Puts the sample rows of the traffic database back.</summary>
    Private Shared Sub ReloadTrafficDB()
        ' -1 runs the TRUNCATE and the sample script in one transaction. The script is found four
        ' folders above the output folder.
        Psql("-1 -c ""TRUNCATE VERK_VZ, VERK_MASTSICHT, VERK_MAST, VERK_BM, VERK_LAYER"" -f """ &
             Path.GetFullPath(Path.Combine(TestHost.OutDir, "../../../../src/Database/verkehr_sample.sql")) & """")
    End Sub

    Private Shared Function Obj(Of T As DBObject)(ByVal handle As String) As T
        Dim db As Database = AcApp.DocumentManager.MdiActiveDocument.Database
        Dim id As ObjectId = ObjectId.Null
        ' The handle is a hex string, as in "6E". An unknown or erased handle gives Nothing.
        If Not db.TryGetObjectId(New Handle(Convert.ToInt64(handle, 16)), id) OrElse id.IsErased Then Return Nothing
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Return TryCast(tr.GetObject(id, OpenMode.ForRead), T)
        End Using
    End Function

    Private Shared Function Att(ByVal handle As String, ByVal tag As String) As AttributeReference
        Dim br As BlockReference = Obj(Of BlockReference)(handle)
        Using tr As Transaction = br.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In br.AttributeCollection
                Dim a As AttributeReference = CType(tr.GetObject(id, OpenMode.ForRead), AttributeReference)
                ' The tag must match exactly, and the first attribute with that tag is returned.
                ' When none matches, the result is Nothing.
                If a.Tag = tag Then Return a
            Next
        End Using
        Return Nothing
    End Function

    Private Shared Function Inserts(ByVal blockName As String) As List(Of BlockReference)
        Return Entities().OfType(Of BlockReference).Where(Function(b) b.Name = blockName).ToList
    End Function

    Private Shared Function OnLayer(ByVal layer As String) As List(Of Entity)
        Return Entities().Where(Function(e) e.Layer = layer).ToList
    End Function

    Private Shared Function Implied() As ObjectId()
        Dim r = AcApp.DocumentManager.MdiActiveDocument.Editor.SelectImplied()
        ' Without a pickfirst selection, an empty array is returned rather than Nothing.
        Return If(r.Value Is Nothing, New ObjectId() {}, r.Value.GetObjectIds)
    End Function

    Private Shared Function Near(ByVal p As Point3d, ByVal x As Double, ByVal y As Double) As Boolean
        ' The point is measured against (x, y, 0), so a Z that is not zero also counts as a
        ' difference.
        Return p.DistanceTo(New Point3d(x, y, 0)) < 0.001
    End Function

    ''' <summary>Sets a combo of the palette for the action and back afterwards.</summary>
    Private Shared Function WithCombo(ByVal combo As String, ByVal text As String, ByVal action As Func(Of String)) As String
        Dim c As ComboBox = Ctl(Of ComboBox)(combo)
        Dim old As String = c.Text
        ' The old text is kept so that the Finally can put it back and later tests see the combo
        ' as before.
        c.Text = text
        Try
            Return action()
        Finally
            c.Text = old
        End Try
    End Function

#End Region

#Region "B: commands"

    <Fact>
    Public Sub ResetVerweisAttByID_PutsTheMarkersOnMastAndView()
        TestHost.Open("trf_signs.dxf")
        TestHost.Type("HMapVerkehr_ResetVerweisAttByID")
        Dim a = Att("27", "$BLINSLINE_MAST;1")
        ' The mast &h1E sits at (100,200), so the view's mast marker must go back there and show
        ' "X".
        Assert.True(Near(a.Position, 100, 200)) : Assert.Equal("X", a.TextString)
        a = Att("41", "$BLINSLINE_MASTSICHT;1")
        ' The view &h27 sits at (101.5,200), so the sign's view marker must go there.
        Assert.True(Near(a.Position, 101.5, 200)) : Assert.Equal("X", a.TextString)
    End Sub

    <Fact>
    Public Sub UpdateVerweisLinienAll_RedrawsEveryLeaderLine()
        TestHost.Open("trf_signs.dxf")
        TestHost.Type("HMapVerkehr_updateVerweisLinienAll")
        ' The old leader line &h2C is erased, and every leader line is drawn again.
        Assert.Null(Obj(Of Line)("2C"))
        Dim lines = Entities().OfType(Of Line).ToList
        Assert.Equal(11, lines.Count)
        ' the view's leader line goes to where its marker lies now
        Assert.Contains(lines, Function(l) Near(l.StartPoint, 101.5, 200) AndAlso Near(l.EndPoint, 50, 50))
    End Sub

    <Fact>
    Public Sub VerweisLinieDraw_RedrawsThePickedOnesOnly()
        MainUI()
        TestHost.Open("trf_signs.dxf")
        ' Only sign &h41 is picked, and the empty answer ends the selection.
        Click("CMD_Verkehr_VerweisLinieDraw", "41", "")
        ' Only the picked sign's old line &h49 is erased; &h2C belongs to another object and
        ' stays.
        Assert.Null(Obj(Of Line)("49"))
        Assert.NotNull(Obj(Of Line)("2C"))
        ' the sign's view marker lies at 0,0: its new line goes there
        Assert.Contains(Entities().OfType(Of Line), Function(l) Near(l.StartPoint, 102.5, 200) AndAlso Near(l.EndPoint, 0, 0))
    End Sub

    <Fact>
    Public Sub ScaleVzGlobal_ScalesViewsAndSignsAboutTheirMast()
        TestHost.Open("trf_signs.dxf")
        ' With factor 2 about the mast at x = 100, the view at 101.5 moves to 103 and the sign at
        ' 102.5 moves to 105. The mast itself stays where it is.
        TestHost.Type("HMapVerkehr_ScaleVzGlobal", "2")
        Assert.True(Near(Obj(Of BlockReference)("1E").Position, 100, 200))
        Assert.True(Near(Obj(Of BlockReference)("27").Position, 103, 200))
        Dim sign = Obj(Of BlockReference)("41")
        Assert.True(Near(sign.Position, 105, 200)) : Assert.Equal(2.0, sign.ScaleFactors.X, 6)
    End Sub

    <Fact>
    Public Sub SetDBIDSTR_fromGZFile_AddsTheGZOfEachLine()
        TestHost.Open("trf_signs.dxf")
        Dim gz As String = Path.Combine(TestHost.OutDir, "trf_gz.txt")
        ' The lines mix CRLF and LF endings, and the second one has a space before the semicolon.
        ' Both must still be read. No sign has ID 9, so the third line must be reported.
        File.WriteAllText(gz, "1;A-99" & vbCrLf & "4 ;B-7" & vbLf & "9;X" & vbLf)
        Dim out As String = TestHost.Type("HMapVerkehr_SetDBIDSTR_fromGZFile", gz)
        ' Sign &h41 has ID 1. Its existing "GZ:A-12" is kept, and the new value is added after a
        ' "|".
        Assert.Equal("GZ:A-12|GZ:A-99", Att("41", "DB_IDSTR").TextString)
        Assert.Equal("GZ:B-7", Att("6E", "DB_IDSTR").TextString)
        Assert.Contains("'9;X' konnte kein VZ gefunden werden", out)
    End Sub

    <Fact>
    Public Sub SetDBIDSTR_fromGZFile_AddsAGZThatBeginsAnExistingOne()
        TestHost.Open("trf_signs.dxf")
        Dim gz As String = Path.Combine(TestHost.OutDir, "trf_gz_prefix.txt")
        ' "A-1" is the start of the existing "A-12". It must still be added as a separate entry
        ' and not be taken as already there.
        File.WriteAllText(gz, "1;A-1" & vbCrLf)
        TestHost.Type("HMapVerkehr_SetDBIDSTR_fromGZFile", gz)
        Assert.Equal("GZ:A-12|GZ:A-1", Att("41", "DB_IDSTR").TextString)
    End Sub

    <Fact>
    Public Sub SetDBIDSTR_fromGZFile_MissingFileIsReported()
        TestHost.Open("trf_signs.dxf")
        Dim out As String = TestHost.Type("HMapVerkehr_SetDBIDSTR_fromGZFile", Path.Combine(TestHost.OutDir, "trf_none.txt"))
        Assert.Contains("Angegebene Datei existiert nicht", out)
        ' A missing file must leave the attribute unchanged.
        Assert.Equal("GZ:A-12", Att("41", "DB_IDSTR").TextString)
    End Sub

    <Fact>
    Public Sub SaveOldIDs_KeepsTheDBIDOnceInDBIDSTR()
        TestHost.Open("trf_signs.dxf")
        TestHost.Type("HMapVerkehr_SaveOldIDs")
        ' Running the command a second time must not add a second OLDID entry.
        TestHost.Type("HMapVerkehr_SaveOldIDs")
        Assert.Equal("GZ:A-12|OLDID:1", Att("41", "DB_IDSTR").TextString)
        Assert.Equal("OLDID:2", Att("53", "DB_IDSTR").TextString)
        Assert.Equal("OLDID:77", Att("65", "DB_IDSTR").TextString)
    End Sub

    <Fact>
    Public Sub GetObjectsFromDWG_ListsTheTrafficObjects()
        TestHost.Open("trf_signs.dxf")
        Dim out As String = TestHost.Type("HMapVerkehr_getObjectsFromDWG")
        ' Nine objects are expected in all: two masts, three views and four signs.
        Assert.Contains("9 Verkehrsobjekte in der Zeichnung", out)
        Assert.Contains("VerkehrObj_Betrachtung 'VT_VZ_MASTSICHT' Handle &h2D ID '2'", out)
        Assert.Contains("VerkehrObj_VZ 'VT_VZ_C01' Handle &h65 ID '3'", out)
    End Sub

    <Fact>
    Public Sub DelMastObjsThatExistsInDB_DeletesKnownMastsWithTheirSigns()
        MainUI()
        TestHost.Open("trf_signs.dxf")
        Login()
        Try
            ' The Finally logs out even when the command throws, so the next test starts without a
            ' connection.
            TestHost.Type("HMapVerkehr_delMastObjsThatExistsInDB")
        Finally
            Logout()
        End Try
        For Each h As String In {"1E", "20", "2D", "32", "41", "53", "65", "6E"}
            Assert.Null(Obj(Of BlockReference)(h))
        Next
        ' the view whose marker lies off its mast stays, without IDs
        Assert.Equal("", Att("27", "MAST_ID").TextString)
        Assert.Equal("", Att("27", "MASTSICHT_ID").TextString)
    End Sub

    <Fact>
    Public Sub DelMastObjsThatExistsInDB_WithoutLoginDeletesNothing()
        MainUI()
        TestHost.Open("trf_signs.dxf")
        ' The command runs without Login. It must print both messages and erase nothing.
        Dim out As String = TestHost.Type("HMapVerkehr_delMastObjsThatExistsInDB")
        Assert.Contains("Keine Verbindung zur Verkehrsdatenbank", out)
        Assert.Contains("Keine MastBlöcke gefunden, Abbruch", out)
        Assert.NotNull(Obj(Of BlockReference)("1E"))
    End Sub

    <Fact>
    Public Sub VZQueryFromDB2_DrawsTheDatabaseOnce()
        MainUI()
        TestHost.Open()
        Login()
        Try
            ' The second run must draw nothing, because every object of the database is already in
            ' the drawing.
            Assert.Contains("9 Verkehrsobjekte aus der Datenbank gezeichnet", TestHost.Type("HMapVerkehr_VZQueryFromDB2"))
            Assert.Contains("0 Verkehrsobjekte aus der Datenbank gezeichnet", TestHost.Type("HMapVerkehr_VZQueryFromDB2"))
        Finally
            Logout()
        End Try
        ' Views use the block VT_VZ_MASTSICHT, so leaving them out of the VT_VZ_ blocks counts
        ' only the four signs.
        Dim signs = Entities().OfType(Of BlockReference).Where(Function(b) b.Name.StartsWith("VT_VZ_") AndAlso b.Name <> "VT_VZ_MASTSICHT").ToList
        Assert.Equal(4, signs.Count)
        Assert.Equal(2, Inserts("AL_AL_Mast_allgemein").Count)
    End Sub

    <Fact>
    Public Sub Version1_DrawsOnlySignsSinceTheDate()
        MainUI()
        TestHost.Open()
        Dim cfg = UC_HMapConfig.HMapSettings_VerkehrDBInterface.SharedRef
        Dim oldInstalled As Boolean = cfg.IsInstalled
        Dim dateCheck As CheckBox = Ctl(Of CheckBox)("CHK_SkatInt_DBgetVZ_DateCheck")
        Dim dateText As TextBox = Ctl(Of TextBox)("TXT_SkatInt_DBgetVZ_Date")
        ' The check box, text box, program version and installed flag are saved here and put back
        ' in the Finally, so that later tests run against version 2.
        Dim oldCheck As Boolean = dateCheck.Checked, oldText As String = dateText.Text
        TestHost.Setting("HMapVerk_UseProgVersion") = 1
        cfg.IsInstalled = True
        Try
            Login()
            dateCheck.Checked = True
            dateText.Text = "2024-03-02"
            ' The date filter is on for this load, and six objects are expected to be drawn.
            Assert.Contains("6 Verkehrsobjekte aus der Datenbank gezeichnet", Click("CMD_SkatInt_DBgetVZ"))
            Logout()
        Finally
            ' doLogout is called directly as well, so the connection is closed even when an
            ' assertion before Logout failed.
            HMapVerkDB2.DBConn.doLogout()
            TestHost.Setting("HMapVerk_UseProgVersion") = 2
            cfg.IsInstalled = oldInstalled
            dateCheck.Checked = oldCheck : dateText.Text = oldText
        End Try
        ' Only one drawn block carries a DB_ID, and it is sign 4.
        Assert.Equal("4", TestHost.BlockAttributes(AcApp.DocumentManager.MdiActiveDocument).Where(Function(a) a.ContainsKey("DB_ID")).Single()("DB_ID"))
    End Sub

    <Fact>
    Public Sub FindParkFlaechen_BuildsTheParkingArea()
        TestHost.Open("trf_park.dxf")
        ' "PKW" names the stall block. Four stalls, three boundary lines and a count attribute of
        ' 4 are expected.
        TestHost.Type("HMapVerkehr_findParkFlaechen", "PKW")
        Assert.Equal(4, Inserts("PKW").Count)
        Assert.Equal(3, OnLayer("VT_PF_Parkplatz").OfType(Of Line).Count)
        Assert.Equal("4", TestHost.BlockAttributes(AcApp.DocumentManager.MdiActiveDocument).Single(Function(a) a.ContainsKey("ANZAHL"))("ANZAHL"))
    End Sub

    <Fact>
    Public Sub ParkplatzZahlBeschriftung_LabelsTheStallCount()
        TestHost.Open("trf_park.dxf")
        Assert.DoesNotContain("Fehler", TestHost.Type("HMapVerkehr_ParkplatzZahlBeschriftung"))
        ' Labelling must add the count and insert no PKW stall blocks.
        Assert.Empty(Inserts("PKW"))
        Assert.Equal("4", TestHost.BlockAttributes(AcApp.DocumentManager.MdiActiveDocument).Single(Function(a) a.ContainsKey("ANZAHL"))("ANZAHL"))
    End Sub

    <Fact>
    Public Sub ParkflaechenAnzahlPerRegion_CountsMatchingBlocksInside()
        TestHost.Open("trf_count.dxf")
        TestHost.Type("HMapVerkehr_ParkflaechenAnzahlPerRegion", "ALL", "")
        ' The text "P: 2" is expected in the attribute with this tag.
        Assert.Equal("P: 2", Att("10", "ANZ=COUNT;P;PKW").TextString)
    End Sub

    <Fact>
    Public Sub ParkflaechenAnzahlPerRegion_EmptySelectionIsReported()
        TestHost.Open("trf_count.dxf")
        ' An empty answer selects nothing; the attribute must keep its "?".
        Assert.Contains("Keine Blöcke für Zählung selektiert", TestHost.Type("HMapVerkehr_ParkflaechenAnzahlPerRegion", ""))
        Assert.Equal("?", Att("10", "ANZ=COUNT;P;PKW").TextString)
    End Sub

#End Region

#Region "C: palette buttons"

    <Fact>
    Public Sub LinienTest_MakesTheChosenMarkingOnThePickedLine()
        MainUI()
        TestHost.Open("trf_marks.dxf")
        ' The picked object is handle 1. The combo is set only during the click and put back
        ' afterwards.
        WithCombo("COMB_Verkehr_BodenMarkierungen_Linien_Typ", "Leitlinie", Function() Click("CMD_Verkehr_LinienTest", "1", ""))
        ' A 3 m dash plus a 6 m gap is 9 m, so a 20 m line gets dashes starting at 0, 9 and 18.
        Dim dashes = OnLayer("VT_BM_Linien")
        Assert.Equal(3, dashes.Count)      ' 3 m dashes, 6 m gaps on 20 m
        Assert.All(dashes, Sub(e) Assert.Contains(e.XData.AsArray, Function(v) CStr(v.Value) = "101"))
        ' The neighbouring object 2 was not picked and must stay without XData.
        Assert.Null(Obj(Of Entity)("2").XData)
    End Sub

    <Fact>
    Public Sub MarkingAreaAndArrow()
        MainUI()
        TestHost.Open("trf_marks.dxf")
        ' The area is picked by the inner point (40,5). More than ten lines on the area layer show
        ' that it was filled with lines.
        WithCombo("COMB_Verkehr_BodenMarkierungen_Flaechen_Typ", "Sperrflaeche", Function() Click("CMD_Verkehr_FlaechenTest1", "40,5"))
        Assert.True(OnLayer("VT_BM_Flaechen").OfType(Of Line).Count > 10)
        ' The arrow sits at (40,5) and points toward (35,5), which is the −X direction, so its
        ' rotation must be π.
        Click("CMD_Verkehr_FlaechenTest0", "40,5", "35,5")
        Dim arrow = Inserts("VT_BM_RICHTUNGSPFEIL").Single
        Assert.True(Near(arrow.Position, 40, 5)) : Assert.Equal(Math.PI, arrow.Rotation, 6)
    End Sub

    <Fact>
    Public Sub MountViewAndRoadText()
        MainUI()
        TestHost.Open()
        Click("CMD_Verkehr_InsertBefestigung", "50,50", "0")
        Click("CMD_Verkehr_InsertBetrachtung", "51,50", "0")
        ' The answers are the point, the rotation, the text "BUS" and a last 0. The text must end
        ' up in a TEXTSPLIT attribute.
        Click("CMD_Verkehr_InsertBodenText", "60,60", "0", "BUS", "0")
        Assert.Equal("VT_VZ_Mast", Inserts("AL_AL_Mast_allgemein").Single.Layer)
        Assert.Equal("VT_VZ_Betrachtung", Inserts("VT_VZ_MASTSICHT").Single.Layer)
        Assert.Contains(TestHost.BlockAttributes(AcApp.DocumentManager.MdiActiveDocument), Function(a) a.ContainsKey("TEXTSPLIT") AndAlso a("TEXTSPLIT") = "BUS")
    End Sub

    <Fact>
    Public Sub Zuweisungen_PutsTheViewUnderTheOtherMast()
        MainUI()
        TestHost.Open("trf_signs.dxf")
        ' Mast &h20 (ID 2) sits at (130,200). The view &h2D must take its ID, have its marker
        ' moved there and get a leader line to it.
        Click("CMD_Verkehr_BasisPunkt_Zuweisungen", "20", "2D", "", "")
        Assert.Equal("2", Att("2D", "MAST_ID").TextString)
        Assert.True(Near(Att("2D", "$BLINSLINE_MAST;1").Position, 130, 200))
        Assert.Contains(Entities().OfType(Of Line), Function(l) Near(l.StartPoint, 100, 201.5) AndAlso Near(l.EndPoint, 130, 200))
    End Sub

    <Fact>
    Public Sub BackgroundGroupAndZoneEndBlocks()
        MainUI()
        TestHost.Open("trf_signs.dxf")
        Click("CMD_DrawVzBackgroundBlock", "41")
        Assert.Single(Inserts("VT_VZ_VZ00_BackGround"))
        ' The first prompt is answered empty before sign &h41 is picked, and the last empty answer
        ' ends the selection.
        Click("CMD_DrawVzGroupBlock", "", "41", "")
        Dim grp = Inserts("VT_VZ_VZ00_GROUP").Single
        ' The zone end is attached to the group block just created, picked by its handle.
        Click("CMD_DrawVzGroupEndBlock", grp.Handle.ToString, "")
        Assert.Single(Inserts("VT_VZ_VZ00_Group_ZoneEnd"))
    End Sub

    <Fact>
    Public Sub ConvertBMtoBLOCK_TurnsTheMarkingIntoABlock()
        MainUI()
        TestHost.Open("trf_marks.dxf")
        WithCombo("COMB_Verkehr_BodenMarkierungen_Linien_Typ", "Leitlinie", Function() Click("CMD_Verkehr_LinienTest", "1", ""))
        ' The block name starts with "BM_101_", which contains the marking type 101 that the
        ' dashes carry in their XData.
        Click("CMD_Verkehr_ConvertBMtoBLOCK")
        Dim br = Entities().OfType(Of BlockReference).Single
        Assert.StartsWith("BM_101_", br.Name)
        Assert.Equal("VT_BM_Linien", br.Layer)
        Assert.Empty(Entities().OfType(Of Polyline).Where(Function(p) p.Layer = "VT_BM_Linien"))
    End Sub

    <Fact>
    Public Sub AcadPF_Create_MakesTheParkingArea()
        MainUI()
        TestHost.Open("trf_park.dxf")
        ' The answers are two points on one side, then two points across, and four stalls are
        ' expected from them.
        Click("CMD_AcadPF_Create", "5,0", "5,5", "0,2", "10,2")
        Assert.Equal(3, OnLayer("VT_PF_Parkplatz").OfType(Of Line).Count)
        Assert.Equal("4", TestHost.BlockAttributes(AcApp.DocumentManager.MdiActiveDocument).Single(Function(a) a.ContainsKey("ANZAHL"))("ANZAHL"))
    End Sub

    <Fact>
    Public Sub AcadSig_Explode0_FreesAllFourCurvesOfTheParkingArea()
        MainUI()
        TestHost.Open("trf_park.dxf")
        Click("CMD_AcadPF_Create", "5,0", "5,5", "0,2", "10,2")
        ' The parking area comes apart into four polylines, each without XData.
        Click("CMD_AcadSig_Explode0", "ALL", "")
        Assert.Equal(4, Entities().OfType(Of Polyline).Count)
        Assert.All(Entities().OfType(Of Polyline), Sub(p) Assert.Null(p.XData))
    End Sub

    <Fact>
    Public Sub SignsToGreyAndBack()
        MainUI()
        TestHost.Open("trf_signs.dxf")
        ' Four sign blocks are converted, and the message must report none that failed.
        Assert.Contains("4 Blöcke konvertiert, 0 konnten nicht", Click("CMD_convertToGrey"))
        Assert.Equal(2, Inserts("VT_VZ_A01_SW").Count)
        Dim grey = Inserts("VT_VZ_E01_SW").Single
        ' The grey copy keeps the attributes, including DB_ID 2.
        Assert.Equal("2", Att(grey.Handle.ToString, "DB_ID").TextString)
        Click("CMD_convertToColor")
        Assert.Empty(Entities().OfType(Of BlockReference).Where(Function(b) b.Name.EndsWith("_SW")))
        Assert.Equal(2, Inserts("VT_VZ_A01").Count)
    End Sub

    <Fact>
    Public Sub WrongLayerAndMastSelection()
        MainUI()
        TestHost.Open("trf_signs.dxf")
        Login()
        Try
            Assert.Contains("3 Verkehrsobjekte mit falschem Layer gewählt", Click("CMD_VZNotLayerMatching"))
            ' The three views on the wrong layer must be left as the pickfirst selection.
            Assert.Equal({"27", "2D", "32"}, Implied.Select(Function(id) id.Handle.ToString).OrderBy(Function(s) s))
            ' The selection is cleared, as Esc would, so the next command picks the mast alone.
            AcApp.DocumentManager.MdiActiveDocument.Editor.SetImpliedSelection(New ObjectId() {}) ' Esc: the mast is picked alone
            ' Mast &h1E is expected to bring along its related objects, six elements in all.
            Assert.Contains("6 Elemente gewählt", Click("CMD_SkatInt_VZSelect", "1E", ""))
        Finally
            Logout()
        End Try
    End Sub

    <Fact>
    Public Sub LoginAndLogout()
        MainUI()
        TestHost.Open()
        Login()
        Try
            Assert.True(HMapVerkDB2.DBConn.LoginActive)
            ' While logged in, the connect button is disabled; after the logout it is enabled
            ' again.
            Assert.False(Ctl(Of Button)("CMD_SkatInt_DBConnect0").Enabled)
        Finally
            Logout()
        End Try
        Assert.False(HMapVerkDB2.DBConn.LoginActive)
        Assert.True(Ctl(Of Button)("CMD_SkatInt_DBConnect0").Enabled)
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        MainUI()
        TestHost.Open()
        Dim old As Object = TestHost.Setting("VALIS_ORA_LoginPwd")
        TestHost.Setting("VALIS_ORA_LoginPwd") = "falsch"
        Try
            ' the refusal comes as a message box, closed by the test host
            Dim out As String = Click("CMD_SkatInt_DBConnect0")
            Assert.Contains("Login zur Verkehrsdatenbank fehlgeschlagen", out)
            Assert.Contains("Login zu VerkehrDB fehlerhaft, Abbruch", out)
        Finally
            ' The old password is put back even when an assertion fails, so the later Login calls
            ' still work.
            TestHost.Setting("VALIS_ORA_LoginPwd") = old
        End Try
        Assert.False(HMapVerkDB2.DBConn.LoginActive)
        Assert.True(Ctl(Of Button)("CMD_SkatInt_DBConnect0").Enabled)
    End Sub

    <Fact>
    Public Sub VzSave_StoresANewMast()
        MainUI()
        TestHost.Open()
        Click("CMD_Verkehr_InsertBefestigung", "50,50", "0")
        Login()
        Try
            ' The sample database has masts 1 and 2, so the new mast gets ID 3. The Finally
            ' reloads the sample rows for the other tests.
            Assert.Contains("1 Masten, 0 Betrachtungen, 0 Verkehrszeichen gespeichert", Click("CMD_SkatInt_VzSave"))
            ' psql's unaligned output joins X and Y with "|".
            Assert.Equal("50|50", Psql("-c ""SELECT VS_GEOM2D_X, VS_GEOM2D_Y FROM VERK_MAST WHERE VS_ID = 3"""))
            Assert.Equal("3", TestHost.BlockAttributes(AcApp.DocumentManager.MdiActiveDocument).Single()("MAST_ID"))
        Finally
            Logout()
            ReloadTrafficDB()
        End Try
    End Sub

    <Fact>
    Public Sub VzDelete_DeletesThePickedSignAndMast()
        MainUI()
        TestHost.Open("trf_signs.dxf")
        Login()
        Try
            ' Sign &h6E has database ID 4. Deleting it must empty its DB_ID attribute and remove
            ' its row.
            Assert.Contains("1 Verkehrsobjekte aus der Datenbank gelöscht", Click("CMD_SkatInt_VzDelete", "6E", ""))
            Assert.Equal("", Att("6E", "DB_ID").TextString)
            Assert.Equal("0", Psql("-c ""SELECT COUNT(*) FROM VERK_VZ WHERE VZ_ID = 4"""))
            ' mast &h20 (ID 2) goes with its view &h32; the mast is erased and a new one saved (ID 2 again)
            Click("CMD_SkatInt_VzDelete", "20", "")
            Dim doc = AcApp.DocumentManager.MdiActiveDocument
            Using lk = doc.LockDocument(), tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                ' The deleted mast block is erased by hand in a locked document. The new mast
                ' inserted next is then saved with a fresh ID.
                tr.GetObject(Obj(Of BlockReference)("20").ObjectId, OpenMode.ForWrite).Erase()
                tr.Commit()
            End Using
            Click("CMD_Verkehr_InsertBefestigung", "50,50", "0")
            Click("CMD_SkatInt_VzSave")
            ' every ID a block keeps is a row of the database with the block's parents
            Dim rows = Psql("-c ""SELECT 'M'||VS_ID FROM VERK_MAST UNION ALL SELECT 'B'||MS_ID||'|'||VS_ID FROM VERK_MASTSICHT UNION ALL SELECT 'Z'||VZ_ID||'|'||VS_ID||'|'||MS_ID FROM VERK_VZ""").Split(CChar(vbLf))
            For Each a In TestHost.BlockAttributes(doc).Where(Function(d) d.ContainsKey("MAST_ID"))
                ' Signs, with a DB_ID, give "Z" plus sign, mast and view IDs. Views, with a view
                ' ID, give "B" plus view and mast IDs. Masts give "M" plus the mast ID. This is
                ' the same form as the query's rows.
                Dim key As String = If(a.ContainsKey("DB_ID"), "Z" & a("DB_ID") & "|" & a("MAST_ID") & "|" & a("MASTSICHT_ID"), If(a.ContainsKey("MASTSICHT_ID"), "B" & a("MASTSICHT_ID") & "|" & a("MAST_ID"), "M" & a("MAST_ID")))
                ' Trimming the letters and "|" leaves nothing only when every ID in the key is
                ' empty, as in "M" or "Z||". Such blocks are not in the database and are skipped.
                If key.Trim("ZBM|".ToCharArray) <> "" Then Assert.Contains(key, rows)
            Next
        Finally
            Logout()
            ReloadTrafficDB()
        End Try
    End Sub

    <Fact>
    Public Sub BmSaveAndDelete()
        MainUI()
        TestHost.Open("trf_marks.dxf")
        ' "Sperrlinie" is stored as type 102. Its geometry in the database must be the picked line
        ' from (0,0) to (20,0).
        WithCombo("COMB_Verkehr_BodenMarkierungen_Linien_Typ", "Sperrlinie", Function() Click("CMD_Verkehr_LinienTest", "1", ""))
        Login()
        Try
            Assert.Contains("1 Bodenmarkierungen gespeichert", Click("CMD_SkatInt_BmSave"))
            Assert.Equal("0,0;20,0", Psql("-c ""SELECT BM_GEOM FROM VERK_BM WHERE BM_TYPE = '102'"""))
            Assert.Contains("1 Bodenmarkierungen aus der Datenbank gelöscht", Click("CMD_SkatInt_BmDelete"))
        Finally
            Logout()
            ReloadTrafficDB()
        End Try
    End Sub

    <Fact>
    Public Sub MsgShow_ShowsTheMessages()
        MainUI()
        TestHost.Open("trf_signs.dxf")
        ' The failed file import leaves a message behind, which the message button must show
        ' again.
        TestHost.Type("HMapVerkehr_SetDBIDSTR_fromGZFile", Path.Combine(TestHost.OutDir, "trf_none.txt"))
        Assert.Contains("Angegebene Datei existiert nicht", Click("CMD_SkatInt_MsgShow"))
    End Sub

#End Region

End Class
