Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports TORTERIO.HMap
Imports Xunit
Imports WinApp = System.Windows.Forms.Application
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>The Valis palette (UC_ValisMain) over the sample GIS database (project "Musterprojekt", ID 1), and HMapGis_GetData.</summary>
Public Class ValisTests

    ''' <summary>The Valis palette, built with the palette set and shown (its Load prepares it).</summary>
    Private Shared Function Palette() As UC_ValisMain
        ' PaletteHost.Ensure runs before the field is read, so that the palette set exists and the
        ' private static field pHMapValisUI on HMapLoad holds the palette; the field is reached by
        ' reflection because it is not public.
        PaletteHost.Ensure()
        Dim ui = CType(GetType(HMapLoad).GetField("pHMapValisUI", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), UC_ValisMain)
        PaletteHost.ShowTab(ui)
        Return ui
    End Function

    ''' <summary>A control or tool-strip item of the palette by name.</summary>
    Private Shared Function Ctl(Of T)(ByVal name As String) As T
        ' Every lookup calls Palette() again, so the palette is re-ensured and its tab shown
        ' before each control is read. Public and non-public instance properties are both
        ' searched; a name that matches none makes GetProperty return Nothing and the call throw.
        Return CType(GetType(UC_ValisMain).GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).GetValue(Palette()), T)
    End Function

    ''' <summary>Clicks a palette button or tool-strip item with the answers to its prompts; returns what was printed.</summary>
    Private Shared Function Click(ByVal name As String, ParamArray answers As String()) As String
        Dim b = Ctl(Of Object)(name)
        ' Buttons and tool-strip items have separate PerformClick methods, so the object is tested
        ' and cast accordingly; any other control type fails the cast. The answers are handed to
        ' TestHost.Answer, in order, for the prompts the click raises.
        Return TestHost.Answer(Sub() If TypeOf b Is Button Then CType(b, Button).PerformClick() Else CType(b, ToolStripItem).PerformClick(), answers, run:=False)
    End Function

    ''' <summary>Runs the action while a timer closes the message boxes it opens, as a user does; returns their texts.</summary>
    Private Shared Function MessageBoxes(ByVal action As Action) As List(Of String)
        ' Collects the text of each message box in the order it is closed.
        Dim seen As New List(Of String)
        ' Only forms whose type is named MessageBoxForm are recorded and closed; any other form
        ' the action opens is left alone.
        Answering(Sub(f)
                      If f.GetType.Name <> "MessageBoxForm" Then Return
                      seen.Add(TestHost.MessageText(f))
                      f.Close()
                  End Sub, Function()
                               ' The action is wrapped in a function returning an empty string
                               ' because Answering is called with a function; that return value is
                               ' discarded here.
                               action()
                               Return ""
                           End Function)
        Return seen
    End Function

    ''' <summary>The open window of that form type (closed by the caller), Nothing if none.</summary>
    Private Shared Function OpenForm(ByVal typeName As String) As Form
        ' LastOrDefault picks the most recently opened form of that type when several are open.
        Return WinApp.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.GetType.Name = typeName)
    End Function

    ''' <summary>A new drawing with the sample project queried by window and its display items drawn.</summary>
    Private Shared Function Queried() As Document
        Palette()
        Dim doc = TestHost.Open()
        ' Index 1 is the window query, so Execute then prompts for two corners.
        Ctl(Of ComboBox)("COMB_02_QueryFunction").SelectedIndex = 1 ' Qry:Fenster (ohne Filter)
        ' The two answers are the corners of the query window, from 900,1900 to 1200,2200.
        Click("CMD_02_QueryFunction_Execute", "900,1900", "1200,2200")
        ' Regen draws the display items for the GIS objects the query has just placed.
        Click("CMD_DispRepItems_Regen")
        Return doc
    End Function

    ''' <summary>Model-space entities on layers starting with the prefix.</summary>
    Private Shared Function OnLayers(ByVal doc As Document, ByVal prefix As String) As List(Of Entity)
        ' The match is a prefix match, so "Valis" catches both ValisGisBaseGeom_* and
        ' ValisDispRep* layers.
        Return Entities(doc).Where(Function(e) e.Layer.StartsWith(prefix)).ToList()
    End Function

    ''' <summary>The GIS point block at x,y.</summary>
    Private Shared Function GisPoint(ByVal doc As Document, ByVal x As Double, ByVal y As Double) As BlockReference
        ' Coordinates are compared exactly, and Single throws unless exactly one point block sits
        ' at x,y.
        Return OnLayers(doc, "ValisGisBaseGeom_Point").OfType(Of BlockReference).Single(Function(b) b.Position.X = x AndAlso b.Position.Y = y)
    End Function

    ''' <summary>HMapGis_GetData on the picked object (nothing preselected); returns the grid's values by property name.</summary>
    Private Shared Function GetData(ByVal doc As Document, ByVal handle As String) As Dictionary(Of String, String)
        ' Clearing the implied selection makes the command prompt for a pick instead of using what
        ' is already selected.
        doc.Editor.SetImpliedSelection(New ObjectId() {})
        ' The handle answers the pick prompt, and the empty answer ends the selection.
        TestHost.Type("HMapGis_GetData", handle, "")
        Return Grid()
    End Function

    ''' <summary>
    ''' Reads the property grid's selected object into a dictionary of property name to text. An
    ''' empty dictionary means nothing is selected.
    ''' </summary>
    Private Shared Function Grid() As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        Dim so As Object = Ctl(Of PropertyGrid)("PG_02_ObjectProperties").SelectedObject
        If so Is Nothing Then Return result
        For Each pd As System.ComponentModel.PropertyDescriptor In System.ComponentModel.TypeDescriptor.GetProperties(so)
            ' Values are formatted with the invariant culture so that tests can compare "310.4"
            ' whatever the machine's locale.
            result(pd.Name) = Convert.ToString(pd.GetValue(so), Globalization.CultureInfo.InvariantCulture)
        Next
        Return result
    End Function

    ''' <summary>Edits the grid's property with that label as WinForms does: value set, then PropertyValueChanged with the old value (Mono's grid passes the new one).</summary>
    Private Shared Sub GridEdit(ByVal label As String, ByVal value As Object, ByVal old As Object)
        Dim pg = Ctl(Of PropertyGrid)("PG_02_ObjectProperties")
        ' The search starts from the selected item and climbs to the root, so that it does not
        ' depend on which row happens to be selected.
        Dim root As GridItem = pg.SelectedGridItem
        While root.Parent IsNot Nothing
            root = root.Parent
        End While
        ' Properties sit one level below their categories, so the grandchildren of the root are
        ' searched; Single throws unless exactly one property carries that label.
        Dim item As GridItem = root.GridItems.Cast(Of GridItem).SelectMany(Function(c) c.GridItems.Cast(Of GridItem)).Single(Function(g) g.Label = label)
        ' SetValueCore is chosen by its exact signature, an Object value and a ByRef String, and
        ' is reached by reflection because it is not public.
        item.GetType.GetMethod("SetValueCore", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance, Nothing, {GetType(Object), GetType(String).MakeByRefType}, Nothing).Invoke(item, {value, Nothing})
        GetType(PropertyGrid).GetMethod("OnPropertyValueChanged", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pg, {New PropertyValueChangedEventArgs(item, old)})
    End Sub

    ''' <summary>
    ''' Returns each combo item's ToString text, in list order.
    ''' </summary>
    Private Shared Function Items(ByVal combo As String) As List(Of String)
        Return Ctl(Of ComboBox)(combo).Items.Cast(Of Object).Select(Function(o) o.ToString).ToList
    End Function

    ''' <summary>
    ''' Sets the text, then raises the box's KeyUp as if a key had been typed, so the
    ''' filter-while-typing handler runs. The A key is only a placeholder.
    ''' </summary>
    Private Shared Sub KeyUp(ByVal box As TextBox, ByVal text As String)
        box.Text = text
        box.GetType.GetMethod("OnKeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {New KeyEventArgs(Keys.A)})
    End Sub

    ' ---- palette, database, connection ----

    <Fact>
    Public Sub Load_SelectsTheLastProjectTemplateAndScale()
        ' Loading the palette restores the last project, the template, the six query functions and
        ' the 1:1000 scale.
        Palette()
        Assert.Equal("Musterprojekt [1]", Ctl(Of ComboBox)("COMB_01_DbSelect").Text)
        Assert.Equal("Valis_Vorlage.dwt", Ctl(Of ComboBox)("COMB_02_NewTemplateFile").Text)
        Assert.Equal(6, Items("COMB_02_QueryFunction").Count)
        Assert.Equal("1000", Ctl(Of ComboBox)("COMB_ValisMassStab").Text)
    End Sub

    <Fact>
    Public Sub FilterWhileTyping_NarrowsTheDatabaseList()
        Dim box = Ctl(Of TextBox)("TXT_01_DbSelect_Filter")
        Try
            KeyUp(box, "xyz")
            Assert.Empty(Items("COMB_01_DbSelect"))
            ' The filter matches "Musterprojekt" case-insensitively here, since "muster" is lower
            ' case.
            KeyUp(box, "muster")
            Assert.Equal({"Musterprojekt [1]"}, Items("COMB_01_DbSelect"))
        Finally
            ' Clearing the filter restores the full database list for later tests.
            KeyUp(box, "")
        End Try
    End Sub

    <Fact>
    Public Sub SqlDialog_StoresTheEditedStatement()
        Palette()
        Dim sql As String = "SELECT ID, NAME FROM V_DATENBANK WHERE ID = 1"
        Try
            ' The handler fills the SQL dialog's statement box and presses OK, as a user would.
            Answering(Sub(f)
                          f.Controls.Find("TXT_SqlStatement", True)(0).Text = sql
                          CType(f.Controls.Find("CMD_OK", True)(0), Button).PerformClick()
                      End Sub, Function() Click("CMD_01_DbSelect_SqlStatement"))
            ' The edited statement is stored in the user SQL setting, and the list is read again
            ' with it.
            Assert.Equal(sql, TestHost.Setting("VALIS_SQL_DbTablesQueryUser"))
            Assert.Equal({"Musterprojekt [1]"}, Items("COMB_01_DbSelect"))
        Finally
            ' The user statement is reset to the default one so that later tests list databases as
            ' usual.
            TestHost.Setting("VALIS_SQL_DbTablesQueryUser") = TestHost.Setting("VALIS_SQL_DbTablesQueryDefault")
        End Try
    End Sub

    <Fact>
    Public Sub ProjectChosen_OffersItsGisTablesAsFilters()
        ' The list is emptied first so that the assertions can only pass if Refresh fills it
        ' again.
        Ctl(Of ComboBox)("COMB_02_QryFilterTablename").Items.Clear()
        Click("TS01_CMD_Refresh")
        Assert.Contains("V_1_PUNKT", Items("COMB_02_QryFilterTablename"))
        Assert.Contains("V_1_GRENZE", Items("COMB_02_QryFilterTablename"))
        ' Refresh also records the chosen project's ID, 1, as the last selected one.
        Assert.Equal(1, TestHost.Setting("VALIS_SQL_DbLastSelectedID"))
    End Sub

    ''' <summary>"Prüfen USER" over PostgreSQL reports success for the settings' login, failure for a wrong password.</summary>
    <Fact>
    Public Sub ConnectionCheck_SucceedsForTheLoginAndFailsForAWrongPassword()
        Dim pwd = Ctl(Of TextBox)("TXT_UserPwd")
        Dim ip = Ctl(Of TextBox)("TXT_IP")
        ' The login and host are saved so that the Finally block can restore them.
        Dim good As String = pwd.Text, host As String = ip.Text
        Dim out As String = ""
        Try
            ' A successful check is reported in a message box.
            Assert.Contains("Connection successful", MessageBoxes(Sub() Click("CMD_04_ConnectionCheck")))
            pwd.Text = "falsch"
            ' A failed check opens no message box; its text is only printed, so it is read from
            ' Click's output.
            Assert.Empty(MessageBoxes(Sub() out = Click("CMD_04_ConnectionCheck")))
            Assert.Contains("Connection failed", out)
            Assert.Contains("password authentication failed", out)
            pwd.Text = good
            ip.Text = "127.0.0.1" ' first check for a server: the database functions are set up on the new connection
            Assert.Contains("Connection successful", MessageBoxes(Sub() Click("CMD_04_ConnectionCheck")))
        Finally
            pwd.Text = good
            ip.Text = host
        End Try
        ' After the original login is restored, a check against the original host must succeed
        ' again.
        Assert.Contains("Connection successful", MessageBoxes(Sub() Click("CMD_04_ConnectionCheck")))
    End Sub

    ''' <summary>A database list that could not be read (wrong password) is read again once the login is right.</summary>
    <Fact>
    Public Sub DbListFailedOnce_IsReadAgainWithTheRightLogin()
        Dim pwd = Ctl(Of TextBox)("TXT_UserPwd")
        Dim ip = Ctl(Of TextBox)("TXT_IP")
        Dim good As String = pwd.Text, host As String = ip.Text
        Try
            ' Called before the list is read with the wrong password.
            HMapValis.VApplication.createValisCommandID()
            ip.Text = "127.0.0.1" ' another server than the list's cache
            pwd.Text = "falsch"
            Click("CMD_01_DbSelect_Refresh")
            ' With the wrong password the database list is left empty.
            Assert.Empty(Items("COMB_01_DbSelect"))
            pwd.Text = good
            Click("CMD_01_DbSelect_Refresh")
            ' With the right password the same server's list is read again rather than kept empty.
            Assert.Equal({"Musterprojekt [1]"}, Items("COMB_01_DbSelect"))
        Finally
            pwd.Text = good
            ip.Text = host
            ' A refresh with the restored login and host refills the list for later tests.
            Click("CMD_01_DbSelect_Refresh")
        End Try
    End Sub

    ' ---- environment, messages, template ----

    <Fact>
    Public Sub EnvironmentDialog_ShowsTheTableFiles()
        Palette()
        Dim f As Form = Nothing
        Try
            ' Force reset is ticked before the dialog is opened and is unticked in Finally.
            Ctl(Of CheckBox)("CHK_11_OpenConfigDialog_ForceReset").Checked = True
            Click("CMD_11_OpenConfigDialog")
            f = OpenForm("F_ValisEnvironment")
            Assert.NotNull(f)
            Dim nodes As New List(Of String)
            ' The lambda is declared as Nothing first so that its body can call itself for child
            ' nodes.
            Dim walk As Action(Of TreeNodeCollection) = Nothing
            walk = Sub(col)
                       For Each n As TreeNode In col
                           nodes.Add(n.Text) : walk(n.Nodes)
                       Next
                   End Sub
            walk(CType(f.Controls.Find("TREE_Environment", True)(0), TreeView).Nodes)
            ' Each table is checked by a substring of a node's text at any depth of the tree.
            Assert.Contains(nodes, Function(n) n.Contains("LAYERTABELLE"))
            Assert.Contains(nodes, Function(n) n.Contains("FONTTABELLE"))
            Assert.Contains(nodes, Function(n) n.Contains("FLAECHENTABELLE"))
        Finally
            Ctl(Of CheckBox)("CHK_11_OpenConfigDialog_ForceReset").Checked = False
            If f IsNot Nothing Then f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub NoEnvironmentFileSet_GivesItsMessage()
        Palette()
        Dim old As Object = TestHost.Setting("VALIS_EnvironmentFile")
        Try
            ' An empty environment path should make the dialog report a missing environment file.
            TestHost.Setting("VALIS_EnvironmentFile") = ""
            Ctl(Of CheckBox)("CHK_11_OpenConfigDialog_ForceReset").Checked = True
            Assert.Contains("ENVIRONMENT-Datei existiert nicht oder nicht angegeben", Click("CMD_11_OpenConfigDialog"))
        Finally
            TestHost.Setting("VALIS_EnvironmentFile") = old
            ' Reopening the dialog while force reset is still ticked reloads the restored
            ' environment before the checkbox is unticked and the dialog closed.
            Click("CMD_11_OpenConfigDialog")
            Ctl(Of CheckBox)("CHK_11_OpenConfigDialog_ForceReset").Checked = False
            Dim f = OpenForm("F_ValisEnvironment")
            If f IsNot Nothing Then f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TableEntriesOneAfterAnother_AllRead()
        Dim nodes As New List(Of String)
        WithEnvironment("ValisEntriesInARow",
                        Sub(tab)
                            ' The edit runs on the copied tab folder, so the sample files stay
                            ' unchanged.
                            Dim lin As String = IO.Path.Combine(tab, "linien.lin"), slin As String = IO.Path.Combine(tab, "slinien.slin")
                            ' Dropping every line that is only "#" leaves the line-type entries
                            ' directly one after another.
                            IO.File.WriteAllLines(lin, IO.File.ReadAllLines(lin).Where(Function(l) l <> "#"))
                            Dim sl As String() = IO.File.ReadAllLines(slin).Take(3).ToArray ' VALIS4.1.1, SL01 and its line
                            ' A second entry, SL02, is appended right after the first, reusing the
                            ' first entry's line sl(2).
                            IO.File.WriteAllLines(slin, sl.Concat({"SL02", sl(2)}))
                        End Sub,
                        Sub()
                            Dim walk As Action(Of TreeNodeCollection) = Nothing
                            walk = Sub(col)
                                       For Each n As TreeNode In col
                                           nodes.Add(n.FullPath) : walk(n.Nodes)
                                       Next
                                   End Sub
                            walk(CType(OpenForm("F_ValisEnvironment").Controls.Find("TREE_Environment", True)(0), TreeView).Nodes)
                        End Sub)
        ' In Like, # matches one digit and * any text, so this counts the line-type nodes under
        ' LINIENTABELLE whose last segment is a digit, "|ALLE (", then anything.
        Assert.Equal(3, nodes.Where(Function(n) n Like "Dateien\LINIENTABELLE\*\#|ALLE (*").Count) ' line types 1, 2 and 4
        ' Both SL01 and SL02 must appear, showing that the appended entry was read as well.
        Assert.Equal(2, nodes.Where(Function(n) n Like "Dateien\SYMBOLLINIENTABELLE\*\SL0# (*").Count)
    End Sub

    ''' <summary>Runs the action with a copy of the sample environment loaded, its table files (folder tab) changed by edit.</summary>
    Private Shared Sub WithEnvironment(ByVal name As String, ByVal edit As Action(Of String), ByVal action As Action)
        ' Copies the sample environment folder under the output folder, overwriting any earlier
        ' copy, and lets edit change its tab folder. The setting then points at the copy's
        ' env\ENVIRONMENT, and the dialog is opened with force reset ticked. Finally restores the
        ' old file, reloads it, unticks force reset and closes the dialog.
        Palette()
        Dim dir As String = IO.Path.Combine(TestHost.OutDir, name)
        ' True overwrites files left by an earlier run under the same name.
        Microsoft.VisualBasic.FileIO.FileSystem.CopyDirectory(IO.Path.Combine(TestHost.OutDir, "Valis"), dir, True)
        edit(IO.Path.Combine(dir, "tab"))
        Dim old As Object = TestHost.Setting("VALIS_EnvironmentFile")
        Ctl(Of CheckBox)("CHK_11_OpenConfigDialog_ForceReset").Checked = True
        Try
            TestHost.Setting("VALIS_EnvironmentFile") = IO.Path.Combine(dir, "env", "ENVIRONMENT")
            Click("CMD_11_OpenConfigDialog")
            action()
        Finally
            TestHost.Setting("VALIS_EnvironmentFile") = old
            Click("CMD_11_OpenConfigDialog")
            Ctl(Of CheckBox)("CHK_11_OpenConfigDialog_ForceReset").Checked = False
            Dim f = OpenForm("F_ValisEnvironment")
            If f IsNot Nothing Then f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ShowMessages_ListsEarlierMessages()
        Palette()
        ' A message is added directly, so that ShowErrMsg has an earlier entry to list.
        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis-Testmeldung G7")
        Assert.Contains("Valis-Testmeldung G7", Click("CMD_04_ShowErrMsg"))
        Dim pwd = Ctl(Of TextBox)("TXT_UserPwd")
        Dim good As String = pwd.Text, out As String = ""
        Try
            pwd.Text = "falsch" ' a failed "Prüfen USER" adds "Connection failed" (type All) and shows it once
            MessageBoxes(Sub() out = Click("CMD_04_ConnectionCheck"))
        Finally
            pwd.Text = good
        End Try
        ' Splitting on the text gives two parts exactly when "Connection failed" occurs once in
        ' the output.
        Assert.Equal(2, out.Split({"Connection failed"}, StringSplitOptions.None).Length)
        ' Showing the messages twice lists the failure both times, so showing them does not clear
        ' the list.
        Assert.Contains("Connection failed", Click("CMD_04_ShowErrMsg"))
        Assert.Contains("Connection failed", Click("CMD_04_ShowErrMsg"))
        ' This check runs with the restored password and must succeed.
        Assert.Contains("Connection successful", MessageBoxes(Sub() Click("CMD_04_ConnectionCheck")))
    End Sub

    <Fact>
    Public Sub NewDrawingFromTemplate_BecomesActiveAndQueryable()
        Palette()
        ' The drawing open before the command is kept so that it can be told apart from the new
        ' one.
        Dim before = TestHost.Open()
        Click("CMD_02_NewFile_Create")
        ' The new drawing from the template must become the active document.
        Dim doc = AcApp.DocumentManager.MdiActiveDocument
        Assert.NotSame(before, doc)
        Assert.EndsWith(".dwg", doc.Name)
        Assert.Equal("Musterprojekt [1]", Ctl(Of ComboBox)("COMB_01_DbSelect").Text)
        Ctl(Of ComboBox)("COMB_02_QueryFunction").SelectedIndex = 1
        Click("CMD_02_QueryFunction_Execute", "900,1900", "1200,2200")
        ' The window query on the new drawing finds the same 8 points as on a plain drawing.
        Assert.Equal(8, OnLayers(doc, "ValisGisBaseGeom_Point").Count)
    End Sub

    ' ---- query, layout, display ----

    <Fact>
    Public Sub WindowQuery_DrawsTheGisObjectsOnTheirBaseLayers()
        Palette()
        Dim doc = TestHost.Open()
        Ctl(Of ComboBox)("COMB_02_QueryFunction").SelectedIndex = 1
        Dim out = Click("CMD_02_QueryFunction_Execute", "900,1900", "1200,2200")
        ' The printed summary gives 8 hits for V_1_PUNKT in query 1.
        Assert.Contains("V_1_PUNKT - Abfrage 1: 8", out)
        Assert.Equal(8, OnLayers(doc, "ValisGisBaseGeom_Point").OfType(Of BlockReference).Count)
        Assert.Equal(2, OnLayers(doc, "ValisGisBaseGeom_Line").OfType(Of Polyline).Count)
        ' The type is not checked for Besch, Flaeche, Hektar and Bemass entities; only their count
        ' on the layer is.
        Assert.Equal(3, OnLayers(doc, "ValisGisBaseGeom_Besch").Count)
        Assert.Single(OnLayers(doc, "ValisGisBaseGeom_Flaeche"))
        Assert.Single(OnLayers(doc, "ValisGisBaseGeom_Hektar"))
        Assert.Single(OnLayers(doc, "ValisGisBaseGeom_Bemass"))
    End Sub

    <Fact>
    Public Sub FilterQuery_DrawsTheObjectWithItsSegments()
        Palette()
        Dim doc = TestHost.Open()
        ' Index 0 queries the whole table with the filter below, so no window is prompted for.
        Ctl(Of ComboBox)("COMB_02_QueryFunction").SelectedIndex = 0 ' Qry:DB gesamt (mit Filter)
        Ctl(Of ComboBox)("COMB_02_QryFilterTablename").Text = "V_1_GRENZE"
        Ctl(Of TextBox)("TXT_02_QueryFilter_Value").Text = "ID = 701"
        Click("CMD_02_QueryFunction_Execute")
        Assert.Single(OnLayers(doc, "ValisGisBaseGeom_Line"))
        ' The point at 1060,2010 is drawn along with the boundary, as one of its segment points.
        Assert.NotNull(GisPoint(doc, 1060, 2010))
    End Sub

    ''' <summary>The sample table's rows, then copies of its first row with the columns given changed (name, value, ...), as a query reads them.</summary>
    Private Shared Function SampleRows(ByVal table As String, ParamArray copies As Object()()) As DataTable
        ' The result is copied, so that rows can be added without touching the table getData
        ' returned. The first row is the template for each copy.
        Dim tb = ValisDbConnect.getData("SELECT * FROM " & table, False, False, table).Copy()
        For Each c In copies
            Dim v = tb.Rows(0).ItemArray
            ' Pairs are read two at a time: for example {"ID", 103, "ANZ", 3} sets ID to 103 and
            ' ANZ to 3 in the copied values.
            For i = 0 To c.Length - 1 Step 2 : v(tb.Columns.IndexOf(CStr(c(i)))) = c(i + 1) : Next
            tb.Rows.Add(v)
        Next
        ' ID is made the primary key, so that the drawing functions can look rows up by ID.
        tb.PrimaryKey = {tb.Columns("ID")}
        Return tb
    End Function

    ''' <summary>Calls the query's drawing function of the drawing (doc, a transaction and model space, then args), commits; returns its result.</summary>
    Private Shared Function DrawRows(ByVal doc As Document, ByVal fn As String, ParamArray args As Object()) As Boolean
        ' The transaction is committed only after the call returns; an exception leaves Using to
        ' dispose it uncommitted.
        Using tr = doc.Database.TransactionManager.StartTransaction()
            Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(doc.Database), OpenMode.ForWrite), BlockTableRecord)
            ' The drawing functions are non-public instance methods of VDocument, so they are
            ' looked up by name and invoked on the active document.
            Dim m = GetType(HMapValis.VDocument).GetMethod(fn, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Dim ok = CBool(m.Invoke(HMapValis.VApplication.activeDocument, New Object() {doc, tr, ms}.Concat(args).ToArray))
            tr.Commit()
            Return ok
        End Using
    End Function

    ''' <summary>Areas whose line or point is in no table are skipped, the next ones drawn; a circle line 1-3-1 is a full circle with diameter 1-3.</summary>
    <Fact>
    Public Sub AreaRows_MissingLineOrPointSkipped_CircleDrawnRound()
        Palette()
        Dim doc = TestHost.Open()
        ' Row 103 has three points 1, 3, 1 with KONSTART 10, which the summary reads as a circle;
        ' row 104 refers to point 998.
        Dim grafik = SampleRows("V_1_GRAFIK", {"ID", 103, "ANZ", 3, "PUNKT_ID", New Integer() {1, 3, 1}, "KONSTART", 10}, {"ID", 104, "PUNKT_ID", New Integer() {1, 2, 998, 1}})
        Dim areas = SampleRows("V_1_FLAECHE", {"ID", 302, "VERB_ID", New Integer() {999}}, {"ID", 304, "VERB_ID", New Integer() {104}}, {"ID", 303, "VERB_ID", New Integer() {103}})
        Assert.True(DrawRows(doc, "createGisFlaechenFromTable", Nothing, doc.Database.Clayer, areas, Nothing, grafik, Nothing))
        Dim regions = Entities(doc).OfType(Of Region).ToList
        ' 302 and 304 are skipped, yet 303 after them is still drawn, which shows that skipping
        ' does not stop the loop.
        Assert.Equal(2, regions.Count) ' 301 and the circle
        Dim circle = regions(1).GeometricExtents ' centre 1020,2015, radius 25
        ' With centre 1020,2015 and radius 25, the extents are 1020 - 25 = 995 and 2015 - 25 =
        ' 1990 at the minimum, and 1045 and 2040 at the maximum.
        Assert.Equal(995, circle.MinPoint.X, 6) : Assert.Equal(1990, circle.MinPoint.Y, 6)
        Assert.Equal(1045, circle.MaxPoint.X, 6) : Assert.Equal(2040, circle.MaxPoint.Y, 6)
    End Sub

    ''' <summary>A dimension or a line whose point is in no table is skipped, the next one drawn.</summary>
    <Fact>
    Public Sub DimensionAndLineRows_MissingPointSkipped_NextDrawn()
        Palette()
        Dim doc = TestHost.Open()
        Dim rows = SampleRows("V_1_BEMASS", {"ID", 602, "PUNKT_ID", New Integer() {1, 997}}, {"ID", 603, "PUNKT_ID", New Integer() {2, 3}})
        ' Row 602 uses point 997, so only the sample row and 603 give polylines.
        Assert.True(DrawRows(doc, "createGisBemassungFromTable", doc.Database.Clayer, rows, Nothing, Nothing))
        Assert.Equal(2, Entities(doc).OfType(Of Polyline).Count)
        Dim lines = SampleRows("V_1_GRAFIK", {"ID", 105, "PUNKT_ID", New Integer() {1, 996}}, {"ID", 106, "PUNKT_ID", New Integer() {2, 3}})
        Assert.True(DrawRows(doc, "createGisLinesFromTable", Nothing, doc.Database.Clayer, lines, Nothing, Nothing))
        Assert.Equal(2 + 3, Entities(doc).OfType(Of Polyline).Count) ' 101, 102 and 106
    End Sub

    <Fact>
    Public Sub FilterQueryAfterAnother_DrawsOnlyItsOwnObject()
        Palette()
        TestHost.Open()
        Ctl(Of ComboBox)("COMB_02_QueryFunction").SelectedIndex = 0
        Ctl(Of ComboBox)("COMB_02_QryFilterTablename").Text = "V_1_GRENZE"
        Ctl(Of TextBox)("TXT_02_QueryFilter_Value").Text = "ID = 701"
        Click("CMD_02_QueryFunction_Execute")
        ' The second query runs in a fresh drawing, so anything the first query carried over would
        ' show there.
        Dim doc = TestHost.Open()
        Ctl(Of ComboBox)("COMB_02_QryFilterTablename").Text = "V_1_BAUM"
        Ctl(Of TextBox)("TXT_02_QueryFilter_Value").Text = "ID = 801"
        Click("CMD_02_QueryFunction_Execute")
        Assert.Single(OnLayers(doc, "ValisGisBaseGeom_Point"))  ' the tree's point, none of the boundary's
        Assert.Empty(OnLayers(doc, "ValisGisBaseGeom_Line"))
    End Sub

    <Fact>
    Public Sub FilterQueryWithoutFilter_GivesItsMessage()
        Palette()
        Dim doc = TestHost.Open()
        Ctl(Of ComboBox)("COMB_02_QueryFunction").SelectedIndex = 0
        Ctl(Of TextBox)("TXT_02_QueryFilter_Value").Text = ""
        Assert.Contains("Keine Filtertabelle bzw. kein Filterkriterium eingegeben", Click("CMD_02_QueryFunction_Execute"))
        ' No entity on any layer starting with Valis is drawn after the message.
        Assert.Empty(OnLayers(doc, "Valis"))
    End Sub

    <Fact>
    Public Sub PlotView_BuildsTheProjectLayout()
        Palette()
        Dim doc = TestHost.Open()
        ' Index 5 runs PlotView, which needs no window answers.
        Ctl(Of ComboBox)("COMB_02_QueryFunction").SelectedIndex = 5 ' PlotView
        Click("CMD_02_QueryFunction_Execute")
        Assert.Equal("Musterprojekt", LayoutManager.Current.CurrentLayout)
        Assert.Equal(8, OnLayers(doc, "ValisGisBaseGeom_Point").Count)
        ' The model layout is made current again before the drawing is saved.
        LayoutManager.Current.CurrentLayout = "Model"
        Dim saved As String = IO.Path.Combine(TestHost.OutDir, "plotview.dxf")
        doc.Database.SaveAs(saved, DwgVersion.Current)
        ' The saved file is opened again, so the assertions read the viewport as it was stored;
        ' LayoutManager.Current then refers to that drawing.
        Using tr = TestHost.Open(saved).Database.TransactionManager.StartTransaction()
            Dim lay = CType(tr.GetObject(LayoutManager.Current.GetLayoutId("Musterprojekt"), OpenMode.ForRead), Layout)
            Dim vp = CType(tr.GetObject(lay.BlockTableRecordId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).Select(Function(i) tr.GetObject(i, OpenMode.ForRead)).OfType(Of Viewport).Single()
            ' the PLA's view "Daten": 400 x 277 mm at 1:500 around model point 1040,2030
            Assert.Equal(New Autodesk.AutoCAD.Geometry.Point2d(1040, 2030), vp.ViewCenter)
            ' 138.5 is 277 × 500 / 1000, the paper height of the view at 1:500.
            Assert.Equal(138.5, vp.ViewHeight, 6)
        End Using
    End Sub

    <Fact>
    Public Sub Scale_MirroredToHMapAndGisPointsRescaled()
        Dim doc = Queried()
        Dim combo = Ctl(Of ComboBox)("COMB_ValisMassStab")
        ' The display count at 1:1000 is recorded so that the count after switching back can be
        ' compared with it.
        Dim at1000 As Integer = OnLayers(doc, "ValisDispRep").Count
        Try
            combo.SelectedItem = "500"
            Assert.Equal("500", HMapLoad.HMapMainUI.Controls.Find("COMB_DWGProperties_MassStab", True)(0).Text)
            ' At 1:500 a point block is scaled to 500 / 1000 = 0.5.
            Assert.Equal(0.5, GisPoint(doc, 1000, 2000).ScaleFactors.X, 6)
            Assert.NotEmpty(OnLayers(doc, "ValisDispRep"))
        Finally
            ' The scale is restored even when an assertion fails, which also tests switching back.
            combo.SelectedItem = "1000"
        End Try
        ' After switching back, the point is at scale 1 again and the display has the same number
        ' of entities as before.
        Assert.Equal(1.0, GisPoint(doc, 1000, 2000).ScaleFactors.X, 6)
        Assert.Equal(at1000, OnLayers(doc, "ValisDispRep").Count)
    End Sub

    ''' <summary>Points, lines, symbols, areas and labels drawn on the layers the environment's LAYERTABELLE names.</summary>
    <Fact>
    Public Sub Regen_DrawsTheDisplayOnTheEnvironmentsLayers()
        Dim doc = Queried()
        Dim disp = OnLayers(doc, "ValisDispRep")
        ' Layers are made distinct and sorted so that the comparison does not depend on drawing
        ' order.
        Assert.Equal({"ValisDispRep_Gebaeude_", "ValisDispRep_Grenzen_", "ValisDispRep_Vegetation_"}, disp.Select(Function(e) e.Layer).Distinct.OrderBy(Function(l) l))
        Dim blocks = disp.OfType(Of BlockReference).Select(Function(b) BlockName(b)).ToList
        Assert.Equal(2, blocks.Where(Function(n) n.StartsWith("ValisP001")).Count)  ' tree symbols
        Assert.Contains("ValisHektarMarke", blocks)
        Assert.Contains("ValisDispRepLabel", blocks)                                   ' labels and point numbers
        Assert.Equal(2, disp.OfType(Of Polyline).Count)                               ' building and boundary lines
        Assert.Single(disp.OfType(Of Hatch).Where(Function(h) h.Layer = "ValisDispRep_Gebaeude_")) ' building area
    End Sub

    <Fact>
    Public Sub Regen_ContinuousSymbolLine_SpacedAlongTheWholeLine()
        Dim symbols As New List(Of BlockReference)
        WithEnvironment("ValisSymbolLineCont",
                        Sub(tab) IO.File.WriteAllText(IO.Path.Combine(tab, "linien.lin"), IO.File.ReadAllText(IO.Path.Combine(tab, "linien.lin")).Replace("SL01" & vbTab & "SEP", "SL01" & vbTab & "CONT")),
                        Sub() symbols = OnLayers(Queried(), "ValisDispRep").OfType(Of BlockReference).Where(Function(b) BlockName(b).StartsWith("ValisLS01")).ToList)
        ' the boundary 2-5-6 (58.4 long) with symbol line SL01 (spacing 5 at 1:1000): 12 symbols, the first at its start
        Assert.Equal(12, symbols.Count)
        ' One symbol lies within 0.001 of 1040,2000, the start of the boundary.
        Assert.Contains(symbols, Function(b) b.Position.DistanceTo(New Autodesk.AutoCAD.Geometry.Point3d(1040, 2000, 0)) < 0.001)
    End Sub

    <Fact>
    Public Sub DeleteDisplay_KeepsTheGisObjects()
        Dim doc = Queried()
        Click("CMD_DispRepItems_Delete")
        Assert.Empty(OnLayers(doc, "ValisDispRep"))
        Assert.Equal(8, OnLayers(doc, "ValisGisBaseGeom_Point").Count)
    End Sub

    <Fact>
    Public Sub GisLayersOnOff_FreezesAndThawsTheBaseLayers()
        Dim doc = Queried()
        Dim frozen = Function()
                         ' Each call opens its own transaction, so it reads the layers' state at
                         ' that moment.
                         Using tr = doc.Database.TransactionManager.StartTransaction()
                             Dim lt = CType(tr.GetObject(doc.Database.LayerTableId, OpenMode.ForRead), LayerTable)
                             Return {"ValisGisBaseGeom_Point", "ValisGisBaseGeom_Line", "ValisGisBaseGeom_Flaeche", "ValisDispRep_Grenzen_"}.Select(Function(n) CType(tr.GetObject(lt(n), OpenMode.ForRead), LayerTableRecord).IsFrozen).ToArray
                         End Using
                     End Function
        Click("CMD_GisLayer_OnOff")
        ' The first click freezes the three base layers while the display layer
        ' ValisDispRep_Grenzen_ stays thawed.
        Assert.Equal({True, True, True, False}, frozen())
        Click("CMD_GisLayer_OnOff")
        ' A second click thaws the base layers again.
        Assert.Equal({False, False, False, False}, frozen())
    End Sub

    <Fact>
    Public Sub RemoveGisData_LeavesAPlainBlock()
        Dim doc = Queried()
        Dim pt = GisPoint(doc, 1000, 2000)
        Assert.Equal("1", GetData(doc, pt.Handle.ToString)("ID"))
        Click("CMD_GisDataRemoveFromGeom", pt.Handle.ToString, "")
        ' After the GIS data is removed, the pick leaves the grid with no selected object, so Grid
        ' returns an empty dictionary.
        Assert.Empty(GetData(doc, pt.Handle.ToString))
        Assert.Empty(Items("COMB_02_SelectedObjects"))
    End Sub

    <Fact>
    Public Sub Background_SwitchesDarkAndLight()
        Palette()
        TestHost.Open()
        ' The preferences are read late-bound through Object.
        Dim display As Object = CType(AcApp.AcadApplication, Object).Preferences.Display
        Dim first As Long = CLng(display.GraphicsWinModelBackgrndColor)
        Click("CMD_DisplayBackgroundBW")
        Dim second As Long = CLng(display.GraphicsWinModelBackgrndColor)
        Click("CMD_DisplayBackgroundBW")
        Dim third As Long = CLng(display.GraphicsWinModelBackgrndColor)
        ' Each click moves the colour to the other side of 8000000, whichever side it started on.
        Assert.Equal(second > 8000000, first <= 8000000)
        Assert.Equal(third > 8000000, second <= 8000000)
        ' Both given colours must occur among the two results after the clicks.
        Assert.Contains(16645883L, {second, third})
        Assert.Contains(1579292L, {second, third})
    End Sub

    ''' <summary>A drawn object picked with HMapGis_GetData shows its database row in the property grid.</summary>
    <Fact>
    Public Sub GetData_ShowsTheRowOfThePickedObject()
        Dim doc = Queried()
        Dim values = GetData(doc, GisPoint(doc, 1040, 2000).Handle.ToString)
        ' The selection list names the table with a count of one picked object.
        Assert.Equal({"V_1_PUNKT (1)"}, Items("COMB_02_SelectedObjects"))
        Assert.Equal("2", values("ID"))
        Assert.Equal("1040", values("X"))
        ' Z is compared as the invariant text Grid produces.
        Assert.Equal("310.4", values("Z"))
        Assert.Equal("V_1_PUNKT", values("TableName"))
    End Sub

    <Fact>
    Public Sub Records_BrowsedAndSelectedInTheDrawing()
        Dim doc = Queried()
        doc.Editor.SetImpliedSelection(New ObjectId() {})
        ' ALL answers the selection prompt, and the empty answer ends it.
        Click("CMD_02_SelectObjects", "ALL", "")
        Dim combo = Ctl(Of ComboBox)("COMB_02_SelectedObjects")
        Assert.Contains("V_1_PUNKT (8)", Items("COMB_02_SelectedObjects"))
        ' Choosing the table entry selects all 8 of its objects in the drawing.
        combo.SelectedItem = "V_1_PUNKT (8)"
        Assert.Equal(8, doc.Editor.SelectImplied().Value.Count)
        Dim scroll = Ctl(Of ScrollBar)("SCROLL_02_RecordUpDown")
        Assert.True(scroll.Enabled)
        scroll.Value = 2
        ' Setting Value does not raise the Scroll event, so OnScroll is invoked by reflection to
        ' make the palette move to record 2.
        scroll.GetType.GetMethod("OnScroll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(scroll, {New ScrollEventArgs(ScrollEventType.SmallIncrement, 2)})
        Dim record = CType(Ctl(Of PropertyGrid)("PG_02_ObjectProperties").SelectedObject, HMapValis.VDbDataRowWrapper)
        ' After scrolling, only the object of the record now shown in the grid is selected.
        Assert.Equal({record.ObjectID}, doc.Editor.SelectImplied().Value.GetObjectIds())
    End Sub

    <Fact>
    Public Sub GridEdit_MovesThePointAndKeepsTheValue()
        Dim doc = Queried()
        Dim pt = GisPoint(doc, 1040, 2000)
        GetData(doc, pt.Handle.ToString)
        ' X is changed from 1040 to 1050.
        GridEdit("X", 1050.0, 1040.0)
        Assert.Equal(1050.0, GisPoint(doc, 1050, 2000).Position.X)
        ' The point's row, read again through the grid, now holds 1050.
        Assert.Equal("1050", GetData(doc, pt.Handle.ToString)("X"))
    End Sub

    <Fact>
    Public Sub SqlForm_ShowsTheRowsOfTheSelectedRecords()
        Dim doc = Queried()
        GetData(doc, GisPoint(doc, 1000, 2000).Handle.ToString)
        Click("CMD_03_ShowSqlForm")
        Dim f = OpenForm("F_SqlStatement")
        Try
            ' The statement selects the picked record by its ID.
            Assert.Contains("WHERE ID", f.Controls.Find("TXT_SqlStatement", True)(0).Text)
            Dim dgv = CType(f.Controls.Find("DGV_Result", True)(0), DataGridView)
            Assert.Equal(1, CType(dgv.DataSource, DataTable).Rows.Count)
            ' The result holds the one row of the point at X 1000.
            Assert.Equal(1000.0, Convert.ToDouble(CType(dgv.DataSource, DataTable).Rows(0)("X")))
        Finally
            f.Close()
        End Try
    End Sub

    ' ---- panels, menus, editing ----

    <Fact>
    Public Sub Panel_CollapsesAndKeepsItsState()
        Dim chk = Ctl(Of CheckBox)("CHK_01_PanVisible_DbSelect")
        Dim pan = Ctl(Of Panel)("PAN_01_DbSelect")
        Dim was As Boolean = chk.Checked
        Try
            ' The panel is opened first so that its open height can be measured.
            chk.Checked = False
            Dim open As Integer = pan.Height
            chk.Checked = True
            Assert.True(pan.Height < open)
            ' Collapsing is stored in the settings as minimized.
            Assert.Equal(True, TestHost.Setting("VALIS_UI_DbSelect_PanelMinimized"))
        Finally
            chk.Checked = was
        End Try
    End Sub

    <Fact>
    Public Sub TargetMenus_StoreTheChoice()
        Try
            ' Each menu item stores its choice as 1 or 0 in its setting.
            Click("TS01_MSn_PSy")
            Assert.Equal(1, TestHost.Setting("VALIS_QRY_Geom_ModelSpacePaperSpace"))
            Click("TS01_GISy_CADy")
            Assert.Equal(1, TestHost.Setting("VALIS_QRY_Geom_GIS_CAD"))
        Finally
            ' The default items are clicked again, and the assertion below checks that the
            ' model-space setting returned to 0.
            Click("TS01_MSy_PSn")
            Click("TS01_GISy_CADn")
        End Try
        Assert.Equal(0, TestHost.Setting("VALIS_QRY_Geom_ModelSpacePaperSpace"))
    End Sub

    <Fact>
    Public Sub PlotViewTicked_TicksItsTables()
        Click("TS01_CMD_Refresh")
        ' The first plot view node is used, and its children are the tables of that view.
        Dim view = Ctl(Of TreeView)("TREE_03_PlotViews").Nodes(0)
        Assert.Contains("V_1_PUNKT", view.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        ' Ticking the view ticks each of its table nodes, and unticking clears them.
        view.Checked = True
        Assert.True(view.Nodes.Cast(Of TreeNode).All(Function(n) n.Checked))
        view.Checked = False
        Assert.True(view.Nodes.Cast(Of TreeNode).All(Function(n) Not n.Checked))
    End Sub

    <Fact>
    Public Sub SelectChanged_SelectsTheGridEditedObjects()
        Dim doc = Queried()
        Dim a = GisPoint(doc, 1040, 2000), b = GisPoint(doc, 1000, 2000)
        ' Before any grid edit, the command reports that no objects were changed.
        Assert.Contains("No objects modified", Click("CMD_Save_SelectChangedItems"))
        ' Both handles are typed at one pick prompt, so the grid edits both objects at once.
        GetData(doc, a.Handle.ToString & " " & b.Handle.ToString)
        ' The height is changed from 310 to 300 for both points.
        GridEdit("Höhe (Z)", 300.0, 310.0)
        doc.Editor.SetImpliedSelection(New ObjectId() {})
        Click("CMD_Save_SelectChangedItems")
        ' Both lists are sorted by handle, because the selection's order is not fixed.
        Assert.Equal({a.ObjectId, b.ObjectId}.OrderBy(Function(i) i.Handle.Value), doc.Editor.SelectImplied().Value.GetObjectIds().OrderBy(Function(i) i.Handle.Value))
    End Sub

    <Fact>
    Public Sub DeleteLines_RemovesOnlyLinesAndTheirDisplay()
        Dim doc = Queried()
        Dim dispBefore As Integer = OnLayers(doc, "ValisDispRep").Count
        ' ALL selects everything, but only the two V_1_GRAFIK lines are deleted.
        Assert.Contains("2 Objekt(e) 'V_1_GRAFIK' gelöscht", Click("CMD_EditAndCreate_LineDelete", "ALL", ""))
        Assert.Empty(OnLayers(doc, "ValisGisBaseGeom_Line"))
        Assert.Equal(8, OnLayers(doc, "ValisGisBaseGeom_Point").Count)
        ' Display items of the deleted lines are removed, so fewer remain.
        Assert.True(OnLayers(doc, "ValisDispRep").Count < dispBefore)
    End Sub

    <Fact>
    Public Sub SelectInDrawing_SelectsTheRecordsObject()
        Dim doc = Queried()
        Dim pt = GisPoint(doc, 1040, 2030)
        GetData(doc, pt.Handle.ToString)
        doc.Editor.SetImpliedSelection(New ObjectId() {})
        ' The record shown in the grid becomes the only selected object in the drawing.
        Click("CMD_03_SelectItemInCAD")
        Assert.Equal({pt.ObjectId}, doc.Editor.SelectImplied().Value.GetObjectIds())
    End Sub

End Class
