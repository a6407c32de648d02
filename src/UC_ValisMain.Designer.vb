Partial Class UC_ValisMain
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UC_ValisMain))
        Me.PAN_01ALL = New System.Windows.Forms.Panel()
        Me.PAN03_CreateEdit = New System.Windows.Forms.Panel()
        Me.PAN03a_CreateEditRight = New System.Windows.Forms.Panel()
        Me.PG_02_ObjectProperties = New System.Windows.Forms.PropertyGrid()
        Me.Panel21 = New System.Windows.Forms.Panel()
        Me.CMD_03_SelectItemInCAD = New System.Windows.Forms.Button()
        Me.CMD_03_ShowSqlForm = New System.Windows.Forms.Button()
        Me.Panel22 = New System.Windows.Forms.Panel()
        Me.SCROLL_02_RecordUpDown = New System.Windows.Forms.HScrollBar()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel20 = New System.Windows.Forms.Panel()
        Me.COMB_02_SelectedObjects = New System.Windows.Forms.ComboBox()
        Me.CMD_02_SelectObjects = New System.Windows.Forms.Button()
        Me.SPLIT03a_CreateEditVertical = New System.Windows.Forms.Splitter()
        Me.PAN03a_CreateEditLeft = New System.Windows.Forms.Panel()
        Me.Panel35 = New System.Windows.Forms.Panel()
        Me.TS01_Main = New System.Windows.Forms.ToolStrip()
        Me.TS01_CMD_Refresh = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.TS01_ModelSpacePaperSpace = New System.Windows.Forms.ToolStripDropDownButton()
        Me.TS01_MSy_PSn = New System.Windows.Forms.ToolStripMenuItem()
        Me.TS01_MSn_PSy = New System.Windows.Forms.ToolStripMenuItem()
        Me.TS01_MSy_PSy = New System.Windows.Forms.ToolStripMenuItem()
        Me.TS01_GIS_CAD = New System.Windows.Forms.ToolStripDropDownButton()
        Me.TS01_GISy_CADn = New System.Windows.Forms.ToolStripMenuItem()
        Me.TS01_GISy_CADy = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Panel48 = New System.Windows.Forms.Panel()
        Me.Panel46 = New System.Windows.Forms.Panel()
        Me.TTCreateAndEdit_Symbol = New System.Windows.Forms.ToolStrip()
        Me.CMD_EditAndCreate_SymbolCreate = New System.Windows.Forms.ToolStripButton()
        Me.CMD_EditAndCreate_SymbolDelete = New System.Windows.Forms.ToolStripButton()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Panel47 = New System.Windows.Forms.Panel()
        Me.Panel44 = New System.Windows.Forms.Panel()
        Me.TTCreateAndEdit_Raster = New System.Windows.Forms.ToolStrip()
        Me.CMD_EditAndCreate_RasterCreate = New System.Windows.Forms.ToolStripButton()
        Me.CMD_EditAndCreate_RasterDelete = New System.Windows.Forms.ToolStripButton()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Panel45 = New System.Windows.Forms.Panel()
        Me.Panel42 = New System.Windows.Forms.Panel()
        Me.TTCreateAndEdit_Hektar = New System.Windows.Forms.ToolStrip()
        Me.CMD_EditAndCreate_HektarCreate = New System.Windows.Forms.ToolStripButton()
        Me.CMD_EditAndCreate_HektarDelete = New System.Windows.Forms.ToolStripButton()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Panel43 = New System.Windows.Forms.Panel()
        Me.Panel40 = New System.Windows.Forms.Panel()
        Me.TTCreateAndEdit_Beschriftung = New System.Windows.Forms.ToolStrip()
        Me.CMD_EditAndCreate_BeschriftungCreate = New System.Windows.Forms.ToolStripButton()
        Me.CMD_EditAndCreate_BeschriftungDelete = New System.Windows.Forms.ToolStripButton()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Panel41 = New System.Windows.Forms.Panel()
        Me.Panel38 = New System.Windows.Forms.Panel()
        Me.TTCreateAndEdit_Bemassung = New System.Windows.Forms.ToolStrip()
        Me.CMD_EditAndCreate_BemassungCreate = New System.Windows.Forms.ToolStripButton()
        Me.CMD_EditAndCreate_BemassungDelete = New System.Windows.Forms.ToolStripButton()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Panel39 = New System.Windows.Forms.Panel()
        Me.Panel32 = New System.Windows.Forms.Panel()
        Me.TTCreateAndEdit_Polygon = New System.Windows.Forms.ToolStrip()
        Me.CMD_EditAndCreate_PolygonCreate = New System.Windows.Forms.ToolStripButton()
        Me.CMD_EditAndCreate_PolygonDelete = New System.Windows.Forms.ToolStripButton()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Panel37 = New System.Windows.Forms.Panel()
        Me.Panel34 = New System.Windows.Forms.Panel()
        Me.TTCreateAndEdit_Line = New System.Windows.Forms.ToolStrip()
        Me.CMD_EditAndCreate_LineCreate = New System.Windows.Forms.ToolStripButton()
        Me.CMD_EditAndCreate_LineDelete = New System.Windows.Forms.ToolStripButton()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Panel33 = New System.Windows.Forms.Panel()
        Me.Panel31 = New System.Windows.Forms.Panel()
        Me.TTCreateAndEdit_Point = New System.Windows.Forms.ToolStrip()
        Me.CMD_EditAndCreate_PointCreate = New System.Windows.Forms.ToolStripButton()
        Me.CMD_EditAndCreate_PointDelete = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.CMD_EditAndCreate_PointMove = New System.Windows.Forms.ToolStripButton()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Panel36 = New System.Windows.Forms.Panel()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.PAN_Dist03 = New System.Windows.Forms.Panel()
        Me.PAN_02_DbQuery = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel19 = New System.Windows.Forms.Panel()
        Me.COMB_ValisMassStab = New System.Windows.Forms.ComboBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.CMD_Query_FromDbALL = New System.Windows.Forms.ToolStripButton()
        Me.CMD_Query_FromDbWINDOW = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.CMD_DispRepItems_Regen = New System.Windows.Forms.ToolStripButton()
        Me.CMD_DispRepItems_Delete = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.CMD_GisLayer_OnOff = New System.Windows.Forms.ToolStripButton()
        Me.CMD_GisDataRemoveFromGeom = New System.Windows.Forms.ToolStripButton()
        Me.CMD_DisplayBackgroundBW = New System.Windows.Forms.ToolStripButton()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.Panel18 = New System.Windows.Forms.Panel()
        Me.COMB_02_QryFilterTablename = New System.Windows.Forms.ComboBox()
        Me.TXT_02_QueryFilter_Value = New System.Windows.Forms.TextBox()
        Me.CMD_02_QueryFunction_Execute = New System.Windows.Forms.Button()
        Me.Panel17 = New System.Windows.Forms.Panel()
        Me.COMB_02_QueryFunction = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.CMD_02_NewFile_Create = New System.Windows.Forms.Button()
        Me.Panel14 = New System.Windows.Forms.Panel()
        Me.COMB_02_NewTemplateFile = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.PAN_03_DbConnectionDetails = New System.Windows.Forms.Panel()
        Me.CHK_SidAsService = New System.Windows.Forms.CheckBox()
        Me.CHK_03_PanVisible_DbConnectionDetails = New System.Windows.Forms.CheckBox()
        Me.CMD_04_ConnectionCheck = New System.Windows.Forms.Button()
        Me.TXT_IPSID = New System.Windows.Forms.TextBox()
        Me.TXT_IPPort = New System.Windows.Forms.TextBox()
        Me.TXT_UserPwd = New System.Windows.Forms.TextBox()
        Me.TXT_UserName = New System.Windows.Forms.TextBox()
        Me.TXT_IP = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.L_03_DbConnectionDetails = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PAN_04_AsciiConfigDetails = New System.Windows.Forms.Panel()
        Me.CHK_04_PanVisible_AsciiConfigDetails = New System.Windows.Forms.CheckBox()
        Me.CMD_04_ShowErrMsg = New System.Windows.Forms.Button()
        Me.CHK_11_OpenConfigDialog_ForceReset = New System.Windows.Forms.CheckBox()
        Me.CMD_11_OpenConfigDialog = New System.Windows.Forms.Button()
        Me.L_04_AsciiConfigDetails = New System.Windows.Forms.Label()
        Me.PAN_Dist02 = New System.Windows.Forms.Panel()
        Me.PAN_01_DbSelect = New System.Windows.Forms.Panel()
        Me.CHK_01_PanVisible_DbSelect = New System.Windows.Forms.CheckBox()
        Me.TXT_01_DbSelect_Filter = New System.Windows.Forms.TextBox()
        Me.CMD_01_DbSelect_SqlStatement = New System.Windows.Forms.Button()
        Me.CMD_01_DbSelect_Refresh = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PAN_03_PlotViewSelect = New System.Windows.Forms.Panel()
        Me.TREE_03_PlotViews = New System.Windows.Forms.TreeView()
        Me.CMD_Save_SelectChangedItems = New System.Windows.Forms.Button()
        Me.COMB_01_DbSelect = New System.Windows.Forms.ComboBox()
        Me.L_01_DbSelect = New System.Windows.Forms.Label()
        Me.PAN_Dist00 = New System.Windows.Forms.Panel()
        Me.TT_Main = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel_RandUnten = New System.Windows.Forms.Panel()
        Me.PAN_01ALL.SuspendLayout()
        Me.PAN03_CreateEdit.SuspendLayout()
        Me.PAN03a_CreateEditRight.SuspendLayout()
        Me.Panel21.SuspendLayout()
        Me.Panel22.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel20.SuspendLayout()
        Me.PAN03a_CreateEditLeft.SuspendLayout()
        Me.Panel35.SuspendLayout()
        Me.TS01_Main.SuspendLayout()
        Me.Panel46.SuspendLayout()
        Me.TTCreateAndEdit_Symbol.SuspendLayout()
        Me.Panel44.SuspendLayout()
        Me.TTCreateAndEdit_Raster.SuspendLayout()
        Me.Panel42.SuspendLayout()
        Me.TTCreateAndEdit_Hektar.SuspendLayout()
        Me.Panel40.SuspendLayout()
        Me.TTCreateAndEdit_Beschriftung.SuspendLayout()
        Me.Panel38.SuspendLayout()
        Me.TTCreateAndEdit_Bemassung.SuspendLayout()
        Me.Panel32.SuspendLayout()
        Me.TTCreateAndEdit_Polygon.SuspendLayout()
        Me.Panel34.SuspendLayout()
        Me.TTCreateAndEdit_Line.SuspendLayout()
        Me.Panel31.SuspendLayout()
        Me.TTCreateAndEdit_Point.SuspendLayout()
        Me.PAN_02_DbQuery.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel19.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.Panel18.SuspendLayout()
        Me.Panel17.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel14.SuspendLayout()
        Me.PAN_03_DbConnectionDetails.SuspendLayout()
        Me.PAN_04_AsciiConfigDetails.SuspendLayout()
        Me.PAN_01_DbSelect.SuspendLayout()
        Me.PAN_03_PlotViewSelect.SuspendLayout()
        Me.SuspendLayout()
        '
        'PAN_01ALL
        '
        Me.PAN_01ALL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_01ALL.Controls.Add(Me.PAN03_CreateEdit)
        Me.PAN_01ALL.Controls.Add(Me.Panel13)
        Me.PAN_01ALL.Controls.Add(Me.PAN_Dist03)
        Me.PAN_01ALL.Controls.Add(Me.PAN_02_DbQuery)
        Me.PAN_01ALL.Controls.Add(Me.PAN_03_DbConnectionDetails)
        Me.PAN_01ALL.Controls.Add(Me.Panel1)
        Me.PAN_01ALL.Controls.Add(Me.PAN_04_AsciiConfigDetails)
        Me.PAN_01ALL.Controls.Add(Me.PAN_Dist02)
        Me.PAN_01ALL.Controls.Add(Me.PAN_01_DbSelect)
        Me.PAN_01ALL.Controls.Add(Me.PAN_Dist00)
        Me.PAN_01ALL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_01ALL.Location = New System.Drawing.Point(0, 0)
        Me.PAN_01ALL.Name = "PAN_01ALL"
        Me.PAN_01ALL.Size = New System.Drawing.Size(548, 656)
        Me.PAN_01ALL.TabIndex = 0
        '
        'PAN03_CreateEdit
        '
        Me.PAN03_CreateEdit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN03_CreateEdit.Controls.Add(Me.PAN03a_CreateEditRight)
        Me.PAN03_CreateEdit.Controls.Add(Me.SPLIT03a_CreateEditVertical)
        Me.PAN03_CreateEdit.Controls.Add(Me.PAN03a_CreateEditLeft)
        Me.PAN03_CreateEdit.Controls.Add(Me.Label20)
        Me.PAN03_CreateEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN03_CreateEdit.Location = New System.Drawing.Point(0, 173)
        Me.PAN03_CreateEdit.Name = "PAN03_CreateEdit"
        Me.PAN03_CreateEdit.Size = New System.Drawing.Size(546, 300)
        Me.PAN03_CreateEdit.TabIndex = 21
        '
        'PAN03a_CreateEditRight
        '
        Me.PAN03a_CreateEditRight.Controls.Add(Me.PG_02_ObjectProperties)
        Me.PAN03a_CreateEditRight.Controls.Add(Me.Panel21)
        Me.PAN03a_CreateEditRight.Controls.Add(Me.Panel6)
        Me.PAN03a_CreateEditRight.Controls.Add(Me.Panel3)
        Me.PAN03a_CreateEditRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN03a_CreateEditRight.Location = New System.Drawing.Point(200, 18)
        Me.PAN03a_CreateEditRight.Name = "PAN03a_CreateEditRight"
        Me.PAN03a_CreateEditRight.Size = New System.Drawing.Size(344, 280)
        Me.PAN03a_CreateEditRight.TabIndex = 24
        '
        'PG_02_ObjectProperties
        '
        Me.PG_02_ObjectProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PG_02_ObjectProperties.Location = New System.Drawing.Point(0, 26)
        Me.PG_02_ObjectProperties.Name = "PG_02_ObjectProperties"
        Me.PG_02_ObjectProperties.PropertySort = System.Windows.Forms.PropertySort.Categorized
        Me.PG_02_ObjectProperties.Size = New System.Drawing.Size(344, 230)
        Me.PG_02_ObjectProperties.TabIndex = 8
        Me.PG_02_ObjectProperties.ToolbarVisible = False
        '
        'Panel21
        '
        Me.Panel21.Controls.Add(Me.CMD_03_SelectItemInCAD)
        Me.Panel21.Controls.Add(Me.CMD_03_ShowSqlForm)
        Me.Panel21.Controls.Add(Me.Panel22)
        Me.Panel21.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel21.Location = New System.Drawing.Point(0, 256)
        Me.Panel21.Name = "Panel21"
        Me.Panel21.Size = New System.Drawing.Size(344, 24)
        Me.Panel21.TabIndex = 27
        '
        'CMD_03_SelectItemInCAD
        '
        Me.CMD_03_SelectItemInCAD.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_03_SelectItemInCAD.BackgroundImage = My.Resources.Resources.SelectChangedObjects_64x64
        Me.CMD_03_SelectItemInCAD.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CMD_03_SelectItemInCAD.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_03_SelectItemInCAD.Location = New System.Drawing.Point(315, 2)
        Me.CMD_03_SelectItemInCAD.Name = "CMD_03_SelectItemInCAD"
        Me.CMD_03_SelectItemInCAD.Size = New System.Drawing.Size(27, 20)
        Me.CMD_03_SelectItemInCAD.TabIndex = 52
        Me.TT_Main.SetToolTip(Me.CMD_03_SelectItemInCAD, "Element in Graphik selektieren/highlighten")
        Me.CMD_03_SelectItemInCAD.UseVisualStyleBackColor = True
        '
        'CMD_03_ShowSqlForm
        '
        Me.CMD_03_ShowSqlForm.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_03_ShowSqlForm.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CMD_03_ShowSqlForm.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_03_ShowSqlForm.Location = New System.Drawing.Point(287, 2)
        Me.CMD_03_ShowSqlForm.Name = "CMD_03_ShowSqlForm"
        Me.CMD_03_ShowSqlForm.Size = New System.Drawing.Size(27, 20)
        Me.CMD_03_ShowSqlForm.TabIndex = 51
        Me.TT_Main.SetToolTip(Me.CMD_03_ShowSqlForm, "Dialog mit Daten der selektierten Objekte von Valis-Datenbank anzeigen")
        Me.CMD_03_ShowSqlForm.UseVisualStyleBackColor = True
        '
        'Panel22
        '
        Me.Panel22.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel22.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel22.Controls.Add(Me.SCROLL_02_RecordUpDown)
        Me.Panel22.Location = New System.Drawing.Point(2, 2)
        Me.Panel22.Name = "Panel22"
        Me.Panel22.Size = New System.Drawing.Size(284, 20)
        Me.Panel22.TabIndex = 27
        '
        'SCROLL_02_RecordUpDown
        '
        Me.SCROLL_02_RecordUpDown.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCROLL_02_RecordUpDown.LargeChange = 5
        Me.SCROLL_02_RecordUpDown.Location = New System.Drawing.Point(0, 0)
        Me.SCROLL_02_RecordUpDown.Name = "SCROLL_02_RecordUpDown"
        Me.SCROLL_02_RecordUpDown.Size = New System.Drawing.Size(282, 18)
        Me.SCROLL_02_RecordUpDown.TabIndex = 26
        Me.TT_Main.SetToolTip(Me.SCROLL_02_RecordUpDown, "Zeiger für einzelne Datensätze/Objekte")
        '
        'Panel6
        '
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(0, 24)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(344, 2)
        Me.Panel6.TabIndex = 25
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Panel20)
        Me.Panel3.Controls.Add(Me.CMD_02_SelectObjects)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(344, 24)
        Me.Panel3.TabIndex = 7
        '
        'Panel20
        '
        Me.Panel20.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel20.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel20.Controls.Add(Me.COMB_02_SelectedObjects)
        Me.Panel20.Location = New System.Drawing.Point(1, 1)
        Me.Panel20.Name = "Panel20"
        Me.Panel20.Size = New System.Drawing.Size(312, 20)
        Me.Panel20.TabIndex = 51
        '
        'COMB_02_SelectedObjects
        '
        Me.COMB_02_SelectedObjects.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COMB_02_SelectedObjects.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_02_SelectedObjects.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_02_SelectedObjects.FormattingEnabled = True
        Me.COMB_02_SelectedObjects.Location = New System.Drawing.Point(-1, -2)
        Me.COMB_02_SelectedObjects.Name = "COMB_02_SelectedObjects"
        Me.COMB_02_SelectedObjects.Size = New System.Drawing.Size(313, 21)
        Me.COMB_02_SelectedObjects.TabIndex = 0
        Me.TT_Main.SetToolTip(Me.COMB_02_SelectedObjects, "List of PlotViews inside database." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "If the list is empty the login failed or the list is not up-t" & _
        "o-date, in that case please seleect refresh button (right side).")
        '
        'CMD_02_SelectObjects
        '
        Me.CMD_02_SelectObjects.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_02_SelectObjects.BackgroundImage = My.Resources.Resources.VALIS_SelectChangedObjects_64x64
        Me.CMD_02_SelectObjects.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CMD_02_SelectObjects.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_02_SelectObjects.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CMD_02_SelectObjects.Location = New System.Drawing.Point(314, 1)
        Me.CMD_02_SelectObjects.Name = "CMD_02_SelectObjects"
        Me.CMD_02_SelectObjects.Size = New System.Drawing.Size(27, 20)
        Me.CMD_02_SelectObjects.TabIndex = 50
        Me.TT_Main.SetToolTip(Me.CMD_02_SelectObjects, "Eigenschaften von selektierten Objekten anzeigen")
        Me.CMD_02_SelectObjects.UseVisualStyleBackColor = True
        '
        'SPLIT03a_CreateEditVertical
        '
        Me.SPLIT03a_CreateEditVertical.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SPLIT03a_CreateEditVertical.Location = New System.Drawing.Point(196, 18)
        Me.SPLIT03a_CreateEditVertical.Name = "SPLIT03a_CreateEditVertical"
        Me.SPLIT03a_CreateEditVertical.Size = New System.Drawing.Size(4, 280)
        Me.SPLIT03a_CreateEditVertical.TabIndex = 23
        Me.SPLIT03a_CreateEditVertical.TabStop = False
        '
        'PAN03a_CreateEditLeft
        '
        Me.PAN03a_CreateEditLeft.Controls.Add(Me.Panel35)
        Me.PAN03a_CreateEditLeft.Controls.Add(Me.Panel46)
        Me.PAN03a_CreateEditLeft.Controls.Add(Me.Panel44)
        Me.PAN03a_CreateEditLeft.Controls.Add(Me.Panel42)
        Me.PAN03a_CreateEditLeft.Controls.Add(Me.Panel40)
        Me.PAN03a_CreateEditLeft.Controls.Add(Me.Panel38)
        Me.PAN03a_CreateEditLeft.Controls.Add(Me.Panel32)
        Me.PAN03a_CreateEditLeft.Controls.Add(Me.Panel34)
        Me.PAN03a_CreateEditLeft.Controls.Add(Me.Panel33)
        Me.PAN03a_CreateEditLeft.Controls.Add(Me.Panel31)
        Me.PAN03a_CreateEditLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PAN03a_CreateEditLeft.Location = New System.Drawing.Point(0, 18)
        Me.PAN03a_CreateEditLeft.Name = "PAN03a_CreateEditLeft"
        Me.PAN03a_CreateEditLeft.Size = New System.Drawing.Size(196, 280)
        Me.PAN03a_CreateEditLeft.TabIndex = 22
        '
        'Panel35
        '
        Me.Panel35.Controls.Add(Me.TREE_03_PlotViews)
        Me.Panel35.Controls.Add(Me.CMD_Save_SelectChangedItems)
        Me.Panel35.Controls.Add(Me.TS01_Main)
        Me.Panel35.Controls.Add(Me.Panel48)
        Me.Panel35.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel35.Location = New System.Drawing.Point(0, 242)
        Me.Panel35.Name = "Panel35"
        Me.Panel35.Size = New System.Drawing.Size(196, 38)
        Me.Panel35.TabIndex = 34
        '
        'TS01_Main
        '
        Me.TS01_Main.Dock = System.Windows.Forms.DockStyle.Right
        Me.TS01_Main.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.TS01_Main.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TS01_CMD_Refresh, Me.ToolStripSeparator1, Me.TS01_ModelSpacePaperSpace, Me.TS01_GIS_CAD, Me.ToolStripSeparator2})
        Me.TS01_Main.Location = New System.Drawing.Point(187, 2)
        Me.TS01_Main.Name = "TS01_Main"
        Me.TS01_Main.Size = New System.Drawing.Size(38, 108)
        Me.TS01_Main.TabIndex = 13
        Me.TS01_Main.Visible = False
        '
        'TS01_CMD_Refresh
        '
        Me.TS01_CMD_Refresh.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.TS01_CMD_Refresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TS01_CMD_Refresh.Image = My.Resources.Resources.update
        Me.TS01_CMD_Refresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TS01_CMD_Refresh.Name = "TS01_CMD_Refresh"
        Me.TS01_CMD_Refresh.Size = New System.Drawing.Size(35, 28)
        Me.TS01_CMD_Refresh.ToolTipText = "Update Tree für aktuelle Datenbank"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(35, 6)
        '
        'TS01_ModelSpacePaperSpace
        '
        Me.TS01_ModelSpacePaperSpace.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TS01_ModelSpacePaperSpace.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TS01_MSy_PSn, Me.TS01_MSn_PSy, Me.TS01_MSy_PSy})
        Me.TS01_ModelSpacePaperSpace.Image = CType(resources.GetObject("TS01_ModelSpacePaperSpace.Image"), System.Drawing.Image)
        Me.TS01_ModelSpacePaperSpace.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TS01_ModelSpacePaperSpace.Name = "TS01_ModelSpacePaperSpace"
        Me.TS01_ModelSpacePaperSpace.Size = New System.Drawing.Size(35, 28)
        Me.TS01_ModelSpacePaperSpace.ToolTipText = "Abfrage nur Modelbereich oder nur Layoutbereich oder beides"
        '
        'TS01_MSy_PSn
        '
        Me.TS01_MSy_PSn.Image = My.Resources.Resources.TORTERIO_MSy_PSn_64x64
        Me.TS01_MSy_PSn.Name = "TS01_MSy_PSn"
        Me.TS01_MSy_PSn.Size = New System.Drawing.Size(139, 22)
        Me.TS01_MSy_PSn.Text = "ModelSpace"
        Me.TS01_MSy_PSn.ToolTipText = "Abfrage nur Modellbereichselemente" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(geographische Daten)"
        '
        'TS01_MSn_PSy
        '
        Me.TS01_MSn_PSy.Image = My.Resources.Resources.TORTERIO_MSn_PSy_64x64
        Me.TS01_MSn_PSy.Name = "TS01_MSn_PSy"
        Me.TS01_MSn_PSy.Size = New System.Drawing.Size(139, 22)
        Me.TS01_MSn_PSy.Text = "PaperSpace"
        Me.TS01_MSn_PSy.ToolTipText = "Abfrage nur Papierbereichselemente" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(nicht-geographische Daten wie Schriftkopf)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'TS01_MSy_PSy
        '
        Me.TS01_MSy_PSy.Image = My.Resources.Resources.TORTERIO_MSy_PSy_64x64
        Me.TS01_MSy_PSy.Name = "TS01_MSy_PSy"
        Me.TS01_MSy_PSy.Size = New System.Drawing.Size(139, 22)
        Me.TS01_MSy_PSy.Text = "Both"
        Me.TS01_MSy_PSy.ToolTipText = "Abfrage beides"
        '
        'TS01_GIS_CAD
        '
        Me.TS01_GIS_CAD.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TS01_GIS_CAD.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TS01_GISy_CADn, Me.TS01_GISy_CADy})
        Me.TS01_GIS_CAD.Image = CType(resources.GetObject("TS01_GIS_CAD.Image"), System.Drawing.Image)
        Me.TS01_GIS_CAD.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TS01_GIS_CAD.Name = "TS01_GIS_CAD"
        Me.TS01_GIS_CAD.Size = New System.Drawing.Size(37, 28)
        Me.TS01_GIS_CAD.Text = "ToolStripDropDownButton1"
        Me.TS01_GIS_CAD.ToolTipText = "Abfrage nur GIS-Daten oder auch Darstellung dazu."
        '
        'TS01_GISy_CADn
        '
        Me.TS01_GISy_CADn.Image = My.Resources.Resources.TORTERIO_GISy_CADn_64x64
        Me.TS01_GISy_CADn.Name = "TS01_GISy_CADn"
        Me.TS01_GISy_CADn.Size = New System.Drawing.Size(141, 22)
        Me.TS01_GISy_CADn.Text = "GIS only"
        '
        'TS01_GISy_CADy
        '
        Me.TS01_GISy_CADy.Image = My.Resources.Resources.TORTERIO_GISy_CADy_64x64
        Me.TS01_GISy_CADy.Name = "TS01_GISy_CADy"
        Me.TS01_GISy_CADy.Size = New System.Drawing.Size(141, 22)
        Me.TS01_GISy_CADy.Text = "GIS and CAD"
        Me.TS01_GISy_CADy.ToolTipText = "Abfrage GIS-Daten und CAD/Darstellung"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(35, 6)
        '
        'TREE_03_PlotViews
        '
        Me.TREE_03_PlotViews.CheckBoxes = True
        Me.TREE_03_PlotViews.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TREE_03_PlotViews.Name = "TREE_03_PlotViews"
        Me.TT_Main.SetToolTip(Me.TREE_03_PlotViews, "PlotView und ihre Tabellen")
        '
        'CMD_Save_SelectChangedItems
        '
        Me.CMD_Save_SelectChangedItems.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CMD_Save_SelectChangedItems.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Save_SelectChangedItems.Name = "CMD_Save_SelectChangedItems"
        Me.CMD_Save_SelectChangedItems.Size = New System.Drawing.Size(196, 24)
        Me.CMD_Save_SelectChangedItems.Text = "Geänderte Objekte wählen"
        Me.TT_Main.SetToolTip(Me.CMD_Save_SelectChangedItems, "Geänderte GIS-Objekte in der Graphik selektieren")
        '
        'Panel48
        '
        Me.Panel48.BackColor = System.Drawing.Color.DarkSlateBlue
        Me.Panel48.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel48.Location = New System.Drawing.Point(0, 0)
        Me.Panel48.Name = "Panel48"
        Me.Panel48.Size = New System.Drawing.Size(196, 2)
        Me.Panel48.TabIndex = 26
        '
        'Panel46
        '
        Me.Panel46.Controls.Add(Me.TTCreateAndEdit_Symbol)
        Me.Panel46.Controls.Add(Me.Label19)
        Me.Panel46.Controls.Add(Me.Panel47)
        Me.Panel46.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel46.Location = New System.Drawing.Point(0, 212)
        Me.Panel46.Name = "Panel46"
        Me.Panel46.Size = New System.Drawing.Size(196, 30)
        Me.Panel46.TabIndex = 33
        '
        'TTCreateAndEdit_Symbol
        '
        Me.TTCreateAndEdit_Symbol.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TTCreateAndEdit_Symbol.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.TTCreateAndEdit_Symbol.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CMD_EditAndCreate_SymbolCreate, Me.CMD_EditAndCreate_SymbolDelete})
        Me.TTCreateAndEdit_Symbol.Location = New System.Drawing.Point(92, 2)
        Me.TTCreateAndEdit_Symbol.Name = "TTCreateAndEdit_Symbol"
        Me.TTCreateAndEdit_Symbol.Size = New System.Drawing.Size(104, 28)
        Me.TTCreateAndEdit_Symbol.TabIndex = 18
        Me.TTCreateAndEdit_Symbol.Text = "Punkt"
        '
        'CMD_EditAndCreate_SymbolCreate
        '
        Me.CMD_EditAndCreate_SymbolCreate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_EditAndCreate_SymbolCreate.Image = My.Resources.Resources.Letter_N_64x64
        Me.CMD_EditAndCreate_SymbolCreate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_EditAndCreate_SymbolCreate.Name = "CMD_EditAndCreate_SymbolCreate"
        Me.CMD_EditAndCreate_SymbolCreate.Size = New System.Drawing.Size(28, 25)
        Me.CMD_EditAndCreate_SymbolCreate.ToolTipText = "Bemassung neu"
        '
        'CMD_EditAndCreate_SymbolDelete
        '
        Me.CMD_EditAndCreate_SymbolDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_EditAndCreate_SymbolDelete.Image = My.Resources.Resources.Letter_D_64x64
        Me.CMD_EditAndCreate_SymbolDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_EditAndCreate_SymbolDelete.Name = "CMD_EditAndCreate_SymbolDelete"
        Me.CMD_EditAndCreate_SymbolDelete.Size = New System.Drawing.Size(28, 25)
        Me.CMD_EditAndCreate_SymbolDelete.ToolTipText = "Bemassung löschen"
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label19.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label19.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label19.Location = New System.Drawing.Point(0, 2)
        Me.Label19.Margin = New System.Windows.Forms.Padding(0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(92, 28)
        Me.Label19.TabIndex = 17
        Me.Label19.Text = "Symbol:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel47
        '
        Me.Panel47.BackColor = System.Drawing.Color.DarkSlateBlue
        Me.Panel47.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel47.Location = New System.Drawing.Point(0, 0)
        Me.Panel47.Name = "Panel47"
        Me.Panel47.Size = New System.Drawing.Size(196, 2)
        Me.Panel47.TabIndex = 25
        '
        'Panel44
        '
        Me.Panel44.Controls.Add(Me.TTCreateAndEdit_Raster)
        Me.Panel44.Controls.Add(Me.Label18)
        Me.Panel44.Controls.Add(Me.Panel45)
        Me.Panel44.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel44.Location = New System.Drawing.Point(0, 182)
        Me.Panel44.Name = "Panel44"
        Me.Panel44.Size = New System.Drawing.Size(196, 30)
        Me.Panel44.TabIndex = 32
        '
        'TTCreateAndEdit_Raster
        '
        Me.TTCreateAndEdit_Raster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TTCreateAndEdit_Raster.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.TTCreateAndEdit_Raster.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CMD_EditAndCreate_RasterCreate, Me.CMD_EditAndCreate_RasterDelete})
        Me.TTCreateAndEdit_Raster.Location = New System.Drawing.Point(92, 2)
        Me.TTCreateAndEdit_Raster.Name = "TTCreateAndEdit_Raster"
        Me.TTCreateAndEdit_Raster.Size = New System.Drawing.Size(104, 28)
        Me.TTCreateAndEdit_Raster.TabIndex = 18
        Me.TTCreateAndEdit_Raster.Text = "Punkt"
        '
        'CMD_EditAndCreate_RasterCreate
        '
        Me.CMD_EditAndCreate_RasterCreate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_EditAndCreate_RasterCreate.Image = My.Resources.Resources.Letter_N_64x64
        Me.CMD_EditAndCreate_RasterCreate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_EditAndCreate_RasterCreate.Name = "CMD_EditAndCreate_RasterCreate"
        Me.CMD_EditAndCreate_RasterCreate.Size = New System.Drawing.Size(28, 25)
        Me.CMD_EditAndCreate_RasterCreate.ToolTipText = "Bemassung neu"
        '
        'CMD_EditAndCreate_RasterDelete
        '
        Me.CMD_EditAndCreate_RasterDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_EditAndCreate_RasterDelete.Image = My.Resources.Resources.Letter_D_64x64
        Me.CMD_EditAndCreate_RasterDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_EditAndCreate_RasterDelete.Name = "CMD_EditAndCreate_RasterDelete"
        Me.CMD_EditAndCreate_RasterDelete.Size = New System.Drawing.Size(28, 25)
        Me.CMD_EditAndCreate_RasterDelete.ToolTipText = "Bemassung löschen"
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label18.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label18.Location = New System.Drawing.Point(0, 2)
        Me.Label18.Margin = New System.Windows.Forms.Padding(0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(92, 28)
        Me.Label18.TabIndex = 17
        Me.Label18.Text = "Rasterdaten:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel45
        '
        Me.Panel45.BackColor = System.Drawing.Color.DarkSlateBlue
        Me.Panel45.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel45.Location = New System.Drawing.Point(0, 0)
        Me.Panel45.Name = "Panel45"
        Me.Panel45.Size = New System.Drawing.Size(196, 2)
        Me.Panel45.TabIndex = 25
        '
        'Panel42
        '
        Me.Panel42.BackColor = System.Drawing.SystemColors.Control
        Me.Panel42.Controls.Add(Me.TTCreateAndEdit_Hektar)
        Me.Panel42.Controls.Add(Me.Label17)
        Me.Panel42.Controls.Add(Me.Panel43)
        Me.Panel42.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel42.Location = New System.Drawing.Point(0, 152)
        Me.Panel42.Name = "Panel42"
        Me.Panel42.Size = New System.Drawing.Size(196, 30)
        Me.Panel42.TabIndex = 31
        '
        'TTCreateAndEdit_Hektar
        '
        Me.TTCreateAndEdit_Hektar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TTCreateAndEdit_Hektar.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.TTCreateAndEdit_Hektar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CMD_EditAndCreate_HektarCreate, Me.CMD_EditAndCreate_HektarDelete})
        Me.TTCreateAndEdit_Hektar.Location = New System.Drawing.Point(92, 2)
        Me.TTCreateAndEdit_Hektar.Name = "TTCreateAndEdit_Hektar"
        Me.TTCreateAndEdit_Hektar.Size = New System.Drawing.Size(104, 28)
        Me.TTCreateAndEdit_Hektar.TabIndex = 18
        Me.TTCreateAndEdit_Hektar.Text = "Punkt"
        '
        'CMD_EditAndCreate_HektarCreate
        '
        Me.CMD_EditAndCreate_HektarCreate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_EditAndCreate_HektarCreate.Image = My.Resources.Resources.Letter_N_64x64
        Me.CMD_EditAndCreate_HektarCreate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_EditAndCreate_HektarCreate.Name = "CMD_EditAndCreate_HektarCreate"
        Me.CMD_EditAndCreate_HektarCreate.Size = New System.Drawing.Size(28, 25)
        Me.CMD_EditAndCreate_HektarCreate.ToolTipText = "Bemassung neu"
        '
        'CMD_EditAndCreate_HektarDelete
        '
        Me.CMD_EditAndCreate_HektarDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_EditAndCreate_HektarDelete.Image = My.Resources.Resources.Letter_D_64x64
        Me.CMD_EditAndCreate_HektarDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_EditAndCreate_HektarDelete.Name = "CMD_EditAndCreate_HektarDelete"
        Me.CMD_EditAndCreate_HektarDelete.Size = New System.Drawing.Size(28, 25)
        Me.CMD_EditAndCreate_HektarDelete.ToolTipText = "Bemassung löschen"
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label17.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label17.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label17.Location = New System.Drawing.Point(0, 2)
        Me.Label17.Margin = New System.Windows.Forms.Padding(0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(92, 28)
        Me.Label17.TabIndex = 17
        Me.Label17.Text = "Hektarmark.:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel43
        '
        Me.Panel43.BackColor = System.Drawing.Color.DarkSlateBlue
        Me.Panel43.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel43.Location = New System.Drawing.Point(0, 0)
        Me.Panel43.Name = "Panel43"
        Me.Panel43.Size = New System.Drawing.Size(196, 2)
        Me.Panel43.TabIndex = 25
        '
        'Panel40
        '
        Me.Panel40.Controls.Add(Me.TTCreateAndEdit_Beschriftung)
        Me.Panel40.Controls.Add(Me.Label16)
        Me.Panel40.Controls.Add(Me.Panel41)
        Me.Panel40.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel40.Location = New System.Drawing.Point(0, 122)
        Me.Panel40.Name = "Panel40"
        Me.Panel40.Size = New System.Drawing.Size(196, 30)
        Me.Panel40.TabIndex = 30
        '
        'TTCreateAndEdit_Beschriftung
        '
        Me.TTCreateAndEdit_Beschriftung.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TTCreateAndEdit_Beschriftung.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.TTCreateAndEdit_Beschriftung.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CMD_EditAndCreate_BeschriftungCreate, Me.CMD_EditAndCreate_BeschriftungDelete})
        Me.TTCreateAndEdit_Beschriftung.Location = New System.Drawing.Point(92, 2)
        Me.TTCreateAndEdit_Beschriftung.Name = "TTCreateAndEdit_Beschriftung"
        Me.TTCreateAndEdit_Beschriftung.Size = New System.Drawing.Size(104, 28)
        Me.TTCreateAndEdit_Beschriftung.TabIndex = 18
        Me.TTCreateAndEdit_Beschriftung.Text = "Punkt"
        '
        'CMD_EditAndCreate_BeschriftungCreate
        '
        Me.CMD_EditAndCreate_BeschriftungCreate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_EditAndCreate_BeschriftungCreate.Image = My.Resources.Resources.Letter_N_64x64
        Me.CMD_EditAndCreate_BeschriftungCreate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_EditAndCreate_BeschriftungCreate.Name = "CMD_EditAndCreate_BeschriftungCreate"
        Me.CMD_EditAndCreate_BeschriftungCreate.Size = New System.Drawing.Size(28, 25)
        Me.CMD_EditAndCreate_BeschriftungCreate.ToolTipText = "Bemassung neu"
        '
        'CMD_EditAndCreate_BeschriftungDelete
        '
        Me.CMD_EditAndCreate_BeschriftungDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_EditAndCreate_BeschriftungDelete.Image = My.Resources.Resources.Letter_D_64x64
        Me.CMD_EditAndCreate_BeschriftungDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_EditAndCreate_BeschriftungDelete.Name = "CMD_EditAndCreate_BeschriftungDelete"
        Me.CMD_EditAndCreate_BeschriftungDelete.Size = New System.Drawing.Size(28, 25)
        Me.CMD_EditAndCreate_BeschriftungDelete.ToolTipText = "Bemassung löschen"
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label16.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label16.Location = New System.Drawing.Point(0, 2)
        Me.Label16.Margin = New System.Windows.Forms.Padding(0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(92, 28)
        Me.Label16.TabIndex = 17
        Me.Label16.Text = "Beschriftung:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel41
        '
        Me.Panel41.BackColor = System.Drawing.Color.DarkSlateBlue
        Me.Panel41.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel41.Location = New System.Drawing.Point(0, 0)
        Me.Panel41.Name = "Panel41"
        Me.Panel41.Size = New System.Drawing.Size(196, 2)
        Me.Panel41.TabIndex = 25
        '
        'Panel38
        '
        Me.Panel38.Controls.Add(Me.TTCreateAndEdit_Bemassung)
        Me.Panel38.Controls.Add(Me.Label15)
        Me.Panel38.Controls.Add(Me.Panel39)
        Me.Panel38.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel38.Location = New System.Drawing.Point(0, 92)
        Me.Panel38.Name = "Panel38"
        Me.Panel38.Size = New System.Drawing.Size(196, 30)
        Me.Panel38.TabIndex = 29
        '
        'TTCreateAndEdit_Bemassung
        '
        Me.TTCreateAndEdit_Bemassung.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TTCreateAndEdit_Bemassung.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.TTCreateAndEdit_Bemassung.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CMD_EditAndCreate_BemassungCreate, Me.CMD_EditAndCreate_BemassungDelete})
        Me.TTCreateAndEdit_Bemassung.Location = New System.Drawing.Point(92, 2)
        Me.TTCreateAndEdit_Bemassung.Name = "TTCreateAndEdit_Bemassung"
        Me.TTCreateAndEdit_Bemassung.Size = New System.Drawing.Size(104, 28)
        Me.TTCreateAndEdit_Bemassung.TabIndex = 18
        Me.TTCreateAndEdit_Bemassung.Text = "Punkt"
        '
        'CMD_EditAndCreate_BemassungCreate
        '
        Me.CMD_EditAndCreate_BemassungCreate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_EditAndCreate_BemassungCreate.Image = My.Resources.Resources.Letter_N_64x64
        Me.CMD_EditAndCreate_BemassungCreate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_EditAndCreate_BemassungCreate.Name = "CMD_EditAndCreate_BemassungCreate"
        Me.CMD_EditAndCreate_BemassungCreate.Size = New System.Drawing.Size(28, 25)
        Me.CMD_EditAndCreate_BemassungCreate.ToolTipText = "Bemassung neu"
        '
        'CMD_EditAndCreate_BemassungDelete
        '
        Me.CMD_EditAndCreate_BemassungDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_EditAndCreate_BemassungDelete.Image = My.Resources.Resources.Letter_D_64x64
        Me.CMD_EditAndCreate_BemassungDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_EditAndCreate_BemassungDelete.Name = "CMD_EditAndCreate_BemassungDelete"
        Me.CMD_EditAndCreate_BemassungDelete.Size = New System.Drawing.Size(28, 25)
        Me.CMD_EditAndCreate_BemassungDelete.ToolTipText = "Bemassung löschen"
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label15.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label15.Location = New System.Drawing.Point(0, 2)
        Me.Label15.Margin = New System.Windows.Forms.Padding(0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(92, 28)
        Me.Label15.TabIndex = 17
        Me.Label15.Text = "Bemassung:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel39
        '
        Me.Panel39.BackColor = System.Drawing.Color.DarkSlateBlue
        Me.Panel39.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel39.Location = New System.Drawing.Point(0, 0)
        Me.Panel39.Name = "Panel39"
        Me.Panel39.Size = New System.Drawing.Size(196, 2)
        Me.Panel39.TabIndex = 25
        '
        'Panel32
        '
        Me.Panel32.Controls.Add(Me.TTCreateAndEdit_Polygon)
        Me.Panel32.Controls.Add(Me.Label10)
        Me.Panel32.Controls.Add(Me.Panel37)
        Me.Panel32.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel32.Location = New System.Drawing.Point(0, 62)
        Me.Panel32.Name = "Panel32"
        Me.Panel32.Size = New System.Drawing.Size(196, 30)
        Me.Panel32.TabIndex = 28
        '
        'TTCreateAndEdit_Polygon
        '
        Me.TTCreateAndEdit_Polygon.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TTCreateAndEdit_Polygon.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.TTCreateAndEdit_Polygon.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CMD_EditAndCreate_PolygonCreate, Me.CMD_EditAndCreate_PolygonDelete})
        Me.TTCreateAndEdit_Polygon.Location = New System.Drawing.Point(92, 2)
        Me.TTCreateAndEdit_Polygon.Name = "TTCreateAndEdit_Polygon"
        Me.TTCreateAndEdit_Polygon.Size = New System.Drawing.Size(104, 28)
        Me.TTCreateAndEdit_Polygon.TabIndex = 18
        Me.TTCreateAndEdit_Polygon.Text = "Punkt"
        '
        'CMD_EditAndCreate_PolygonCreate
        '
        Me.CMD_EditAndCreate_PolygonCreate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_EditAndCreate_PolygonCreate.Image = My.Resources.Resources.Letter_N_64x64
        Me.CMD_EditAndCreate_PolygonCreate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_EditAndCreate_PolygonCreate.Name = "CMD_EditAndCreate_PolygonCreate"
        Me.CMD_EditAndCreate_PolygonCreate.Size = New System.Drawing.Size(28, 25)
        Me.CMD_EditAndCreate_PolygonCreate.ToolTipText = "Polygon neu"
        '
        'CMD_EditAndCreate_PolygonDelete
        '
        Me.CMD_EditAndCreate_PolygonDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_EditAndCreate_PolygonDelete.Image = My.Resources.Resources.Letter_D_64x64
        Me.CMD_EditAndCreate_PolygonDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_EditAndCreate_PolygonDelete.Name = "CMD_EditAndCreate_PolygonDelete"
        Me.CMD_EditAndCreate_PolygonDelete.Size = New System.Drawing.Size(28, 25)
        Me.CMD_EditAndCreate_PolygonDelete.ToolTipText = "Polygon löschen"
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label10.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label10.Location = New System.Drawing.Point(0, 2)
        Me.Label10.Margin = New System.Windows.Forms.Padding(0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(92, 28)
        Me.Label10.TabIndex = 17
        Me.Label10.Text = "Polygon:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel37
        '
        Me.Panel37.BackColor = System.Drawing.Color.DarkSlateBlue
        Me.Panel37.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel37.Location = New System.Drawing.Point(0, 0)
        Me.Panel37.Name = "Panel37"
        Me.Panel37.Size = New System.Drawing.Size(196, 2)
        Me.Panel37.TabIndex = 25
        '
        'Panel34
        '
        Me.Panel34.Controls.Add(Me.TTCreateAndEdit_Line)
        Me.Panel34.Controls.Add(Me.Label9)
        Me.Panel34.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel34.Location = New System.Drawing.Point(0, 32)
        Me.Panel34.Name = "Panel34"
        Me.Panel34.Size = New System.Drawing.Size(196, 30)
        Me.Panel34.TabIndex = 27
        '
        'TTCreateAndEdit_Line
        '
        Me.TTCreateAndEdit_Line.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TTCreateAndEdit_Line.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.TTCreateAndEdit_Line.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CMD_EditAndCreate_LineCreate, Me.CMD_EditAndCreate_LineDelete})
        Me.TTCreateAndEdit_Line.Location = New System.Drawing.Point(92, 0)
        Me.TTCreateAndEdit_Line.Name = "TTCreateAndEdit_Line"
        Me.TTCreateAndEdit_Line.Size = New System.Drawing.Size(104, 30)
        Me.TTCreateAndEdit_Line.TabIndex = 17
        Me.TTCreateAndEdit_Line.Text = "Punkt"
        '
        'CMD_EditAndCreate_LineCreate
        '
        Me.CMD_EditAndCreate_LineCreate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_EditAndCreate_LineCreate.Image = My.Resources.Resources.Letter_N_64x64
        Me.CMD_EditAndCreate_LineCreate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_EditAndCreate_LineCreate.Name = "CMD_EditAndCreate_LineCreate"
        Me.CMD_EditAndCreate_LineCreate.Size = New System.Drawing.Size(28, 27)
        Me.CMD_EditAndCreate_LineCreate.ToolTipText = "Linie neu"
        '
        'CMD_EditAndCreate_LineDelete
        '
        Me.CMD_EditAndCreate_LineDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_EditAndCreate_LineDelete.Image = My.Resources.Resources.Letter_D_64x64
        Me.CMD_EditAndCreate_LineDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_EditAndCreate_LineDelete.Name = "CMD_EditAndCreate_LineDelete"
        Me.CMD_EditAndCreate_LineDelete.Size = New System.Drawing.Size(28, 27)
        Me.CMD_EditAndCreate_LineDelete.ToolTipText = "Linie löschen"
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label9.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label9.Location = New System.Drawing.Point(0, 0)
        Me.Label9.Margin = New System.Windows.Forms.Padding(0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(92, 30)
        Me.Label9.TabIndex = 16
        Me.Label9.Text = "Linie:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel33
        '
        Me.Panel33.BackColor = System.Drawing.Color.DarkSlateBlue
        Me.Panel33.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel33.Location = New System.Drawing.Point(0, 30)
        Me.Panel33.Name = "Panel33"
        Me.Panel33.Size = New System.Drawing.Size(196, 2)
        Me.Panel33.TabIndex = 26
        '
        'Panel31
        '
        Me.Panel31.Controls.Add(Me.TTCreateAndEdit_Point)
        Me.Panel31.Controls.Add(Me.Label8)
        Me.Panel31.Controls.Add(Me.Panel36)
        Me.Panel31.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel31.Location = New System.Drawing.Point(0, 0)
        Me.Panel31.Name = "Panel31"
        Me.Panel31.Size = New System.Drawing.Size(196, 30)
        Me.Panel31.TabIndex = 16
        '
        'TTCreateAndEdit_Point
        '
        Me.TTCreateAndEdit_Point.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TTCreateAndEdit_Point.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.TTCreateAndEdit_Point.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CMD_EditAndCreate_PointCreate, Me.CMD_EditAndCreate_PointDelete, Me.ToolStripSeparator3, Me.CMD_EditAndCreate_PointMove})
        Me.TTCreateAndEdit_Point.Location = New System.Drawing.Point(92, 2)
        Me.TTCreateAndEdit_Point.Name = "TTCreateAndEdit_Point"
        Me.TTCreateAndEdit_Point.Size = New System.Drawing.Size(104, 28)
        Me.TTCreateAndEdit_Point.TabIndex = 16
        Me.TTCreateAndEdit_Point.Text = "Punkt"
        '
        'CMD_EditAndCreate_PointCreate
        '
        Me.CMD_EditAndCreate_PointCreate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_EditAndCreate_PointCreate.Image = My.Resources.Resources.Letter_N_64x64
        Me.CMD_EditAndCreate_PointCreate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_EditAndCreate_PointCreate.Name = "CMD_EditAndCreate_PointCreate"
        Me.CMD_EditAndCreate_PointCreate.Size = New System.Drawing.Size(28, 25)
        Me.CMD_EditAndCreate_PointCreate.ToolTipText = "Punkt neu"
        '
        'CMD_EditAndCreate_PointDelete
        '
        Me.CMD_EditAndCreate_PointDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_EditAndCreate_PointDelete.Image = My.Resources.Resources.Letter_D_64x64
        Me.CMD_EditAndCreate_PointDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_EditAndCreate_PointDelete.Name = "CMD_EditAndCreate_PointDelete"
        Me.CMD_EditAndCreate_PointDelete.Size = New System.Drawing.Size(28, 25)
        Me.CMD_EditAndCreate_PointDelete.ToolTipText = "Punkt löschen"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 28)
        '
        'CMD_EditAndCreate_PointMove
        '
        Me.CMD_EditAndCreate_PointMove.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_EditAndCreate_PointMove.Image = My.Resources.Resources.Letter_M_64x64
        Me.CMD_EditAndCreate_PointMove.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_EditAndCreate_PointMove.Name = "CMD_EditAndCreate_PointMove"
        Me.CMD_EditAndCreate_PointMove.Size = New System.Drawing.Size(28, 25)
        Me.CMD_EditAndCreate_PointMove.ToolTipText = "Punkt schieben"
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label8.Location = New System.Drawing.Point(0, 2)
        Me.Label8.Margin = New System.Windows.Forms.Padding(0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(92, 28)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "Punkt:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel36
        '
        Me.Panel36.BackColor = System.Drawing.Color.DarkSlateBlue
        Me.Panel36.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel36.Location = New System.Drawing.Point(0, 0)
        Me.Panel36.Name = "Panel36"
        Me.Panel36.Size = New System.Drawing.Size(196, 2)
        Me.Panel36.TabIndex = 27
        '
        'Label20
        '
        Me.Label20.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label20.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label20.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label20.Location = New System.Drawing.Point(0, 0)
        Me.Label20.Margin = New System.Windows.Forms.Padding(0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(544, 18)
        Me.Label20.TabIndex = 21
        Me.Label20.Text = "Erstellen und Bearbeiten"
        '
        'Panel13
        '
        Me.Panel13.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Panel13.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel13.Location = New System.Drawing.Point(0, 473)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(546, 3)
        Me.Panel13.TabIndex = 19
        '
        'PAN_Dist03
        '
        Me.PAN_Dist03.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.PAN_Dist03.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_Dist03.Location = New System.Drawing.Point(0, 170)
        Me.PAN_Dist03.Name = "PAN_Dist03"
        Me.PAN_Dist03.Size = New System.Drawing.Size(546, 3)
        Me.PAN_Dist03.TabIndex = 17
        '
        'PAN_02_DbQuery
        '
        Me.PAN_02_DbQuery.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_02_DbQuery.Controls.Add(Me.Panel4)
        Me.PAN_02_DbQuery.Controls.Add(Me.Panel12)
        Me.PAN_02_DbQuery.Controls.Add(Me.Panel2)
        Me.PAN_02_DbQuery.Controls.Add(Me.Panel11)
        Me.PAN_02_DbQuery.Controls.Add(Me.Label11)
        Me.PAN_02_DbQuery.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_02_DbQuery.Location = New System.Drawing.Point(0, 50)
        Me.PAN_02_DbQuery.Name = "PAN_02_DbQuery"
        Me.PAN_02_DbQuery.Size = New System.Drawing.Size(546, 120)
        Me.PAN_02_DbQuery.TabIndex = 18
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.Panel19)
        Me.Panel4.Controls.Add(Me.Label27)
        Me.Panel4.Controls.Add(Me.ToolStrip1)
        Me.Panel4.Controls.Add(Me.Label26)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(0, 89)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(544, 31)
        Me.Panel4.TabIndex = 28
        '
        'Panel19
        '
        Me.Panel19.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel19.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel19.Controls.Add(Me.COMB_ValisMassStab)
        Me.Panel19.Location = New System.Drawing.Point(455, 4)
        Me.Panel19.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.Panel19.Name = "Panel19"
        Me.Panel19.Size = New System.Drawing.Size(87, 20)
        Me.Panel19.TabIndex = 20
        '
        'COMB_ValisMassStab
        '
        Me.COMB_ValisMassStab.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COMB_ValisMassStab.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_ValisMassStab.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_ValisMassStab.FormattingEnabled = True
        Me.COMB_ValisMassStab.IntegralHeight = False
        Me.COMB_ValisMassStab.ItemHeight = 13
        Me.COMB_ValisMassStab.Items.AddRange(New Object() {"10", "20", "25", "50", "100", "200", "250", "500", "1000", "2000", "2500", "5000", "10000"})
        Me.COMB_ValisMassStab.Location = New System.Drawing.Point(0, 0)
        Me.COMB_ValisMassStab.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.COMB_ValisMassStab.Name = "COMB_ValisMassStab"
        Me.COMB_ValisMassStab.Size = New System.Drawing.Size(85, 21)
        Me.COMB_ValisMassStab.TabIndex = 0
        '
        'Label27
        '
        Me.Label27.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(396, 8)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(61, 13)
        Me.Label27.TabIndex = 21
        Me.Label27.Text = "Maßstab 1:"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CMD_Query_FromDbALL, Me.CMD_Query_FromDbWINDOW, Me.ToolStripSeparator4, Me.CMD_DispRepItems_Regen, Me.CMD_DispRepItems_Delete, Me.ToolStripSeparator5, Me.CMD_GisLayer_OnOff, Me.CMD_GisDataRemoveFromGeom, Me.CMD_DisplayBackgroundBW})
        Me.ToolStrip1.Location = New System.Drawing.Point(92, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(450, 29)
        Me.ToolStrip1.TabIndex = 19
        Me.ToolStrip1.Text = "Punkt"
        '
        'CMD_Query_FromDbALL
        '
        Me.CMD_Query_FromDbALL.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_Query_FromDbALL.Image = My.Resources.Resources.DATA_RestoreFromDB_ALL_64x64
        Me.CMD_Query_FromDbALL.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_Query_FromDbALL.Name = "CMD_Query_FromDbALL"
        Me.CMD_Query_FromDbALL.Size = New System.Drawing.Size(28, 26)
        Me.CMD_Query_FromDbALL.ToolTipText = "Abfrage von DB gesamt"
        Me.CMD_Query_FromDbALL.Visible = False
        '
        'CMD_Query_FromDbWINDOW
        '
        Me.CMD_Query_FromDbWINDOW.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_Query_FromDbWINDOW.Image = My.Resources.Resources.DATA_RestoreFromDB_WINDOW_64x64
        Me.CMD_Query_FromDbWINDOW.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_Query_FromDbWINDOW.Name = "CMD_Query_FromDbWINDOW"
        Me.CMD_Query_FromDbWINDOW.Size = New System.Drawing.Size(28, 26)
        Me.CMD_Query_FromDbWINDOW.ToolTipText = "Abfrage von DB - Bereich/Fenster"
        Me.CMD_Query_FromDbWINDOW.Visible = False
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 29)
        Me.ToolStripSeparator4.Visible = False
        '
        'CMD_DispRepItems_Regen
        '
        Me.CMD_DispRepItems_Regen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_DispRepItems_Regen.Image = CType(resources.GetObject("CMD_DispRepItems_Regen.Image"), System.Drawing.Image)
        Me.CMD_DispRepItems_Regen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_DispRepItems_Regen.Name = "CMD_DispRepItems_Regen"
        Me.CMD_DispRepItems_Regen.Size = New System.Drawing.Size(28, 26)
        Me.CMD_DispRepItems_Regen.ToolTipText = "Regenerieren Darstellungselemente"
        '
        'CMD_DispRepItems_Delete
        '
        Me.CMD_DispRepItems_Delete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_DispRepItems_Delete.Image = CType(resources.GetObject("CMD_DispRepItems_Delete.Image"), System.Drawing.Image)
        Me.CMD_DispRepItems_Delete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_DispRepItems_Delete.Name = "CMD_DispRepItems_Delete"
        Me.CMD_DispRepItems_Delete.Size = New System.Drawing.Size(28, 26)
        Me.CMD_DispRepItems_Delete.ToolTipText = "Löschen Darstellungselemente"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 29)
        '
        'CMD_GisLayer_OnOff
        '
        Me.CMD_GisLayer_OnOff.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_GisLayer_OnOff.Image = CType(resources.GetObject("CMD_GisLayer_OnOff.Image"), System.Drawing.Image)
        Me.CMD_GisLayer_OnOff.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_GisLayer_OnOff.Name = "CMD_GisLayer_OnOff"
        Me.CMD_GisLayer_OnOff.Size = New System.Drawing.Size(28, 26)
        '
        'CMD_GisDataRemoveFromGeom
        '
        Me.CMD_GisDataRemoveFromGeom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_GisDataRemoveFromGeom.Image = CType(resources.GetObject("CMD_GisDataRemoveFromGeom.Image"), System.Drawing.Image)
        Me.CMD_GisDataRemoveFromGeom.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_GisDataRemoveFromGeom.Name = "CMD_GisDataRemoveFromGeom"
        Me.CMD_GisDataRemoveFromGeom.Size = New System.Drawing.Size(28, 26)
        Me.CMD_GisDataRemoveFromGeom.ToolTipText = resources.GetString("CMD_GisDataRemoveFromGeom.ToolTipText")
        '
        'CMD_DisplayBackgroundBW
        '
        Me.CMD_DisplayBackgroundBW.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CMD_DisplayBackgroundBW.Image = My.Resources.Resources.VALIS_ScreenBackgroundBW_64x64
        Me.CMD_DisplayBackgroundBW.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CMD_DisplayBackgroundBW.Name = "CMD_DisplayBackgroundBW"
        Me.CMD_DisplayBackgroundBW.Size = New System.Drawing.Size(28, 26)
        '
        'Label26
        '
        Me.Label26.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label26.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label26.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label26.Location = New System.Drawing.Point(0, 0)
        Me.Label26.Margin = New System.Windows.Forms.Padding(0)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(92, 29)
        Me.Label26.TabIndex = 17
        Me.Label26.Text = "Darstellung:"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel12
        '
        Me.Panel12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel12.Controls.Add(Me.Panel18)
        Me.Panel12.Controls.Add(Me.TXT_02_QueryFilter_Value)
        Me.Panel12.Controls.Add(Me.CMD_02_QueryFunction_Execute)
        Me.Panel12.Controls.Add(Me.Panel17)
        Me.Panel12.Controls.Add(Me.Label12)
        Me.Panel12.Controls.Add(Me.Label25)
        Me.Panel12.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel12.Location = New System.Drawing.Point(0, 44)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(544, 45)
        Me.Panel12.TabIndex = 26
        '
        'Panel18
        '
        Me.Panel18.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel18.Controls.Add(Me.COMB_02_QryFilterTablename)
        Me.Panel18.Location = New System.Drawing.Point(140, 22)
        Me.Panel18.Name = "Panel18"
        Me.Panel18.Size = New System.Drawing.Size(121, 20)
        Me.Panel18.TabIndex = 52
        '
        'COMB_02_QryFilterTablename
        '
        Me.COMB_02_QryFilterTablename.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COMB_02_QryFilterTablename.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_02_QryFilterTablename.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_02_QryFilterTablename.FormattingEnabled = True
        Me.COMB_02_QryFilterTablename.Location = New System.Drawing.Point(1, -1)
        Me.COMB_02_QryFilterTablename.Name = "COMB_02_QryFilterTablename"
        Me.COMB_02_QryFilterTablename.Size = New System.Drawing.Size(119, 21)
        Me.COMB_02_QryFilterTablename.TabIndex = 0
        Me.TT_Main.SetToolTip(Me.COMB_02_QryFilterTablename, "Tabellenname, aus dem gefiltert werden soll")
        '
        'TXT_02_QueryFilter_Value
        '
        Me.TXT_02_QueryFilter_Value.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_02_QueryFilter_Value.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_02_QueryFilter_Value.Location = New System.Drawing.Point(262, 22)
        Me.TXT_02_QueryFilter_Value.Name = "TXT_02_QueryFilter_Value"
        Me.TXT_02_QueryFilter_Value.Size = New System.Drawing.Size(251, 20)
        Me.TXT_02_QueryFilter_Value.TabIndex = 51
        Me.TT_Main.SetToolTip(Me.TXT_02_QueryFilter_Value, "Parameter zu QueryFilter:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "- entweder der ID Wert dieser Tabelle" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "- oder ein WHERE Ausdruck" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(j" & _
        "e nach QRY-Funktion)")
        '
        'CMD_02_QueryFunction_Execute
        '
        Me.CMD_02_QueryFunction_Execute.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_02_QueryFunction_Execute.BackgroundImage = My.Resources.Resources.DATA_RestoreFromDB_WINDOW_64x64
        Me.CMD_02_QueryFunction_Execute.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CMD_02_QueryFunction_Execute.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_02_QueryFunction_Execute.Location = New System.Drawing.Point(514, 1)
        Me.CMD_02_QueryFunction_Execute.Name = "CMD_02_QueryFunction_Execute"
        Me.CMD_02_QueryFunction_Execute.Size = New System.Drawing.Size(27, 20)
        Me.CMD_02_QueryFunction_Execute.TabIndex = 50
        Me.TT_Main.SetToolTip(Me.CMD_02_QueryFunction_Execute, "Abfrage gemäß der selektierten " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Funktion (und ggf. Parameter) starten.")
        Me.CMD_02_QueryFunction_Execute.UseVisualStyleBackColor = True
        '
        'Panel17
        '
        Me.Panel17.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel17.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel17.Controls.Add(Me.COMB_02_QueryFunction)
        Me.Panel17.Location = New System.Drawing.Point(140, 1)
        Me.Panel17.Name = "Panel17"
        Me.Panel17.Size = New System.Drawing.Size(373, 20)
        Me.Panel17.TabIndex = 44
        '
        'COMB_02_QueryFunction
        '
        Me.COMB_02_QueryFunction.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COMB_02_QueryFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_02_QueryFunction.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_02_QueryFunction.FormattingEnabled = True
        Me.COMB_02_QueryFunction.Location = New System.Drawing.Point(-1, -1)
        Me.COMB_02_QueryFunction.Name = "COMB_02_QueryFunction"
        Me.COMB_02_QueryFunction.Size = New System.Drawing.Size(374, 21)
        Me.COMB_02_QueryFunction.TabIndex = 0
        Me.TT_Main.SetToolTip(Me.COMB_02_QueryFunction, "Liste der Vorlagedateien für neue DWG.")
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label12.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label12.Location = New System.Drawing.Point(0, 0)
        Me.Label12.Margin = New System.Windows.Forms.Padding(0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(92, 43)
        Me.Label12.TabIndex = 16
        Me.Label12.Text = "Abfragen:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(90, 4)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(86, 15)
        Me.Label25.TabIndex = 45
        Me.Label25.Text = "Funktion:"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.CMD_02_NewFile_Create)
        Me.Panel2.Controls.Add(Me.Panel14)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.Label24)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 20)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(544, 24)
        Me.Panel2.TabIndex = 27
        '
        'CMD_02_NewFile_Create
        '
        Me.CMD_02_NewFile_Create.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_02_NewFile_Create.BackgroundImage = My.Resources.Resources.VALIS_ImportLayout_64x64
        Me.CMD_02_NewFile_Create.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CMD_02_NewFile_Create.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_02_NewFile_Create.Location = New System.Drawing.Point(514, 1)
        Me.CMD_02_NewFile_Create.Name = "CMD_02_NewFile_Create"
        Me.CMD_02_NewFile_Create.Size = New System.Drawing.Size(27, 20)
        Me.CMD_02_NewFile_Create.TabIndex = 49
        Me.TT_Main.SetToolTip(Me.CMD_02_NewFile_Create, "Neue Datei basierend auf diese Vorlage erstellen")
        Me.CMD_02_NewFile_Create.UseVisualStyleBackColor = True
        '
        'Panel14
        '
        Me.Panel14.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel14.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel14.Controls.Add(Me.COMB_02_NewTemplateFile)
        Me.Panel14.Location = New System.Drawing.Point(140, 1)
        Me.Panel14.Name = "Panel14"
        Me.Panel14.Size = New System.Drawing.Size(373, 20)
        Me.Panel14.TabIndex = 42
        '
        'COMB_02_NewTemplateFile
        '
        Me.COMB_02_NewTemplateFile.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COMB_02_NewTemplateFile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_02_NewTemplateFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_02_NewTemplateFile.FormattingEnabled = True
        Me.COMB_02_NewTemplateFile.Location = New System.Drawing.Point(-1, -1)
        Me.COMB_02_NewTemplateFile.Name = "COMB_02_NewTemplateFile"
        Me.COMB_02_NewTemplateFile.Size = New System.Drawing.Size(374, 21)
        Me.COMB_02_NewTemplateFile.TabIndex = 0
        Me.TT_Main.SetToolTip(Me.COMB_02_NewTemplateFile, "Liste der Vorlagedateien für neue DWG.")
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Margin = New System.Windows.Forms.Padding(0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 22)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Neu:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(90, 4)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(86, 15)
        Me.Label24.TabIndex = 43
        Me.Label24.Text = "Vorlage:"
        '
        'Panel11
        '
        Me.Panel11.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel11.Location = New System.Drawing.Point(0, 18)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(544, 2)
        Me.Panel11.TabIndex = 25
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label11.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label11.Location = New System.Drawing.Point(0, 0)
        Me.Label11.Margin = New System.Windows.Forms.Padding(0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(544, 18)
        Me.Label11.TabIndex = 15
        Me.Label11.Text = "Neu / Abfrage von DB"
        '
        'PAN_03_DbConnectionDetails
        '
        Me.PAN_03_DbConnectionDetails.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_03_DbConnectionDetails.Controls.Add(Me.CHK_SidAsService)
        Me.PAN_03_DbConnectionDetails.Controls.Add(Me.CHK_03_PanVisible_DbConnectionDetails)
        Me.PAN_03_DbConnectionDetails.Controls.Add(Me.CMD_04_ConnectionCheck)
        Me.PAN_03_DbConnectionDetails.Controls.Add(Me.TXT_IPSID)
        Me.PAN_03_DbConnectionDetails.Controls.Add(Me.TXT_IPPort)
        Me.PAN_03_DbConnectionDetails.Controls.Add(Me.TXT_UserPwd)
        Me.PAN_03_DbConnectionDetails.Controls.Add(Me.TXT_UserName)
        Me.PAN_03_DbConnectionDetails.Controls.Add(Me.TXT_IP)
        Me.PAN_03_DbConnectionDetails.Controls.Add(Me.Label7)
        Me.PAN_03_DbConnectionDetails.Controls.Add(Me.Label6)
        Me.PAN_03_DbConnectionDetails.Controls.Add(Me.Label5)
        Me.PAN_03_DbConnectionDetails.Controls.Add(Me.Label4)
        Me.PAN_03_DbConnectionDetails.Controls.Add(Me.Label3)
        Me.PAN_03_DbConnectionDetails.Controls.Add(Me.L_03_DbConnectionDetails)
        Me.PAN_03_DbConnectionDetails.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_03_DbConnectionDetails.Location = New System.Drawing.Point(0, 476)
        Me.PAN_03_DbConnectionDetails.Name = "PAN_03_DbConnectionDetails"
        Me.PAN_03_DbConnectionDetails.Size = New System.Drawing.Size(546, 129)
        Me.PAN_03_DbConnectionDetails.TabIndex = 0
        '
        'CHK_SidAsService
        '
        Me.CHK_SidAsService.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_SidAsService.Checked = My.MySettings.Default.VALIS_ORA_SIDasSERVICE
        Me.CHK_SidAsService.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "VALIS_ORA_SIDasSERVICE", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.CHK_SidAsService.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_SidAsService.Location = New System.Drawing.Point(474, 62)
        Me.CHK_SidAsService.Name = "CHK_SidAsService"
        Me.CHK_SidAsService.Size = New System.Drawing.Size(73, 17)
        Me.CHK_SidAsService.TabIndex = 39
        Me.CHK_SidAsService.Text = "as Service"
        Me.TT_Main.SetToolTip(Me.CHK_SidAsService, "wenn markiert, dann bedeutet dieses Feld = 'SERVICE' statt 'SID'")
        Me.CHK_SidAsService.UseVisualStyleBackColor = True
        '
        'CHK_03_PanVisible_DbConnectionDetails
        '
        Me.CHK_03_PanVisible_DbConnectionDetails.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_03_PanVisible_DbConnectionDetails.Appearance = System.Windows.Forms.Appearance.Button
        Me.CHK_03_PanVisible_DbConnectionDetails.BackColor = System.Drawing.SystemColors.ControlDark
        Me.CHK_03_PanVisible_DbConnectionDetails.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CHK_03_PanVisible_DbConnectionDetails.FlatAppearance.BorderSize = 0
        Me.CHK_03_PanVisible_DbConnectionDetails.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlDark
        Me.CHK_03_PanVisible_DbConnectionDetails.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_03_PanVisible_DbConnectionDetails.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_03_PanVisible_DbConnectionDetails.Image = My.Resources.Resources.PANVisible
        Me.CHK_03_PanVisible_DbConnectionDetails.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CHK_03_PanVisible_DbConnectionDetails.Location = New System.Drawing.Point(518, -4)
        Me.CHK_03_PanVisible_DbConnectionDetails.Name = "CHK_03_PanVisible_DbConnectionDetails"
        Me.CHK_03_PanVisible_DbConnectionDetails.Size = New System.Drawing.Size(28, 20)
        Me.CHK_03_PanVisible_DbConnectionDetails.TabIndex = 14
        Me.CHK_03_PanVisible_DbConnectionDetails.UseVisualStyleBackColor = False
        '
        'CMD_04_ConnectionCheck
        '
        Me.CMD_04_ConnectionCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_04_ConnectionCheck.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_04_ConnectionCheck.Location = New System.Drawing.Point(486, 85)
        Me.CMD_04_ConnectionCheck.Name = "CMD_04_ConnectionCheck"
        Me.CMD_04_ConnectionCheck.Size = New System.Drawing.Size(57, 41)
        Me.CMD_04_ConnectionCheck.TabIndex = 38
        Me.CMD_04_ConnectionCheck.Text = "Prüfen USER"
        Me.TT_Main.SetToolTip(Me.CMD_04_ConnectionCheck, "Verify Login with these Settings")
        Me.CMD_04_ConnectionCheck.UseVisualStyleBackColor = True
        '
        'TXT_IPSID
        '
        Me.TXT_IPSID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_IPSID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_IPSID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "VALIS_ORA_SID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TXT_IPSID.Location = New System.Drawing.Point(92, 61)
        Me.TXT_IPSID.Name = "TXT_IPSID"
        Me.TXT_IPSID.Size = New System.Drawing.Size(377, 20)
        Me.TXT_IPSID.TabIndex = 36
        Me.TXT_IPSID.Text = My.MySettings.Default.VALIS_ORA_SID
        Me.TT_Main.SetToolTip(Me.TXT_IPSID, "SID")
        '
        'TXT_IPPort
        '
        Me.TXT_IPPort.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_IPPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_IPPort.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "VALIS_ORA_ConnPort", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TXT_IPPort.Location = New System.Drawing.Point(92, 40)
        Me.TXT_IPPort.Name = "TXT_IPPort"
        Me.TXT_IPPort.Size = New System.Drawing.Size(451, 20)
        Me.TXT_IPPort.TabIndex = 34
        Me.TXT_IPPort.Text = My.MySettings.Default.VALIS_ORA_ConnPort
        Me.TT_Main.SetToolTip(Me.TXT_IPPort, "Port")
        '
        'TXT_UserPwd
        '
        Me.TXT_UserPwd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_UserPwd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_UserPwd.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "VALIS_ORA_LoginPwd", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TXT_UserPwd.Location = New System.Drawing.Point(92, 106)
        Me.TXT_UserPwd.Name = "TXT_UserPwd"
        Me.TXT_UserPwd.Size = New System.Drawing.Size(393, 20)
        Me.TXT_UserPwd.TabIndex = 32
        Me.TXT_UserPwd.Tag = "Password"
        Me.TXT_UserPwd.Text = My.MySettings.Default.VALIS_ORA_LoginPwd
        Me.TXT_UserPwd.UseSystemPasswordChar = True
        '
        'TXT_UserName
        '
        Me.TXT_UserName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_UserName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_UserName.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "VALIS_ORA_LoginUser", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TXT_UserName.Location = New System.Drawing.Point(92, 85)
        Me.TXT_UserName.Name = "TXT_UserName"
        Me.TXT_UserName.Size = New System.Drawing.Size(393, 20)
        Me.TXT_UserName.TabIndex = 30
        Me.TXT_UserName.Text = My.MySettings.Default.VALIS_ORA_LoginUser
        Me.TT_Main.SetToolTip(Me.TXT_UserName, "Username")
        '
        'TXT_IP
        '
        Me.TXT_IP.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_IP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_IP.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "VALIS_ORA_ConnIP", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TXT_IP.Location = New System.Drawing.Point(92, 19)
        Me.TXT_IP.Name = "TXT_IP"
        Me.TXT_IP.Size = New System.Drawing.Size(451, 20)
        Me.TXT_IP.TabIndex = 26
        Me.TXT_IP.Text = My.MySettings.Default.VALIS_ORA_ConnIP
        Me.TT_Main.SetToolTip(Me.TXT_IP, "IP Address of Server")
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(-2, 64)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(94, 15)
        Me.Label7.TabIndex = 37
        Me.Label7.Text = "SID/SERVICE"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(-2, 43)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(66, 15)
        Me.Label6.TabIndex = 35
        Me.Label6.Text = "Port"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(-2, 109)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(70, 15)
        Me.Label5.TabIndex = 33
        Me.Label5.Text = "User-PWD"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(-2, 89)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(70, 15)
        Me.Label4.TabIndex = 31
        Me.Label4.Text = "Username"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(-2, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(66, 15)
        Me.Label3.TabIndex = 27
        Me.Label3.Text = "IP/Server"
        '
        'L_03_DbConnectionDetails
        '
        Me.L_03_DbConnectionDetails.BackColor = System.Drawing.SystemColors.ControlDark
        Me.L_03_DbConnectionDetails.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_03_DbConnectionDetails.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_03_DbConnectionDetails.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.L_03_DbConnectionDetails.Location = New System.Drawing.Point(0, 0)
        Me.L_03_DbConnectionDetails.Margin = New System.Windows.Forms.Padding(0)
        Me.L_03_DbConnectionDetails.Name = "L_03_DbConnectionDetails"
        Me.L_03_DbConnectionDetails.Size = New System.Drawing.Size(544, 18)
        Me.L_03_DbConnectionDetails.TabIndex = 3
        Me.L_03_DbConnectionDetails.Text = "DB Verbindungseinstellungen"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 605)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(546, 3)
        Me.Panel1.TabIndex = 5
        '
        'PAN_04_AsciiConfigDetails
        '
        Me.PAN_04_AsciiConfigDetails.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_04_AsciiConfigDetails.Controls.Add(Me.CHK_04_PanVisible_AsciiConfigDetails)
        Me.PAN_04_AsciiConfigDetails.Controls.Add(Me.CMD_04_ShowErrMsg)
        Me.PAN_04_AsciiConfigDetails.Controls.Add(Me.CHK_11_OpenConfigDialog_ForceReset)
        Me.PAN_04_AsciiConfigDetails.Controls.Add(Me.CMD_11_OpenConfigDialog)
        Me.PAN_04_AsciiConfigDetails.Controls.Add(Me.L_04_AsciiConfigDetails)
        Me.PAN_04_AsciiConfigDetails.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_04_AsciiConfigDetails.Location = New System.Drawing.Point(0, 608)
        Me.PAN_04_AsciiConfigDetails.Name = "PAN_04_AsciiConfigDetails"
        Me.PAN_04_AsciiConfigDetails.Size = New System.Drawing.Size(546, 46)
        Me.PAN_04_AsciiConfigDetails.TabIndex = 3
        '
        'CHK_04_PanVisible_AsciiConfigDetails
        '
        Me.CHK_04_PanVisible_AsciiConfigDetails.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_04_PanVisible_AsciiConfigDetails.Appearance = System.Windows.Forms.Appearance.Button
        Me.CHK_04_PanVisible_AsciiConfigDetails.BackColor = System.Drawing.SystemColors.ControlDark
        Me.CHK_04_PanVisible_AsciiConfigDetails.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CHK_04_PanVisible_AsciiConfigDetails.FlatAppearance.BorderSize = 0
        Me.CHK_04_PanVisible_AsciiConfigDetails.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlDark
        Me.CHK_04_PanVisible_AsciiConfigDetails.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_04_PanVisible_AsciiConfigDetails.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_04_PanVisible_AsciiConfigDetails.Image = My.Resources.Resources.PANVisible
        Me.CHK_04_PanVisible_AsciiConfigDetails.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CHK_04_PanVisible_AsciiConfigDetails.Location = New System.Drawing.Point(518, -4)
        Me.CHK_04_PanVisible_AsciiConfigDetails.Name = "CHK_04_PanVisible_AsciiConfigDetails"
        Me.CHK_04_PanVisible_AsciiConfigDetails.Size = New System.Drawing.Size(28, 20)
        Me.CHK_04_PanVisible_AsciiConfigDetails.TabIndex = 33
        Me.CHK_04_PanVisible_AsciiConfigDetails.UseVisualStyleBackColor = False
        '
        'CMD_04_ShowErrMsg
        '
        Me.CMD_04_ShowErrMsg.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_04_ShowErrMsg.BackgroundImage = My.Resources.Resources.TORTERIO_MsgErrShow
        Me.CMD_04_ShowErrMsg.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CMD_04_ShowErrMsg.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_04_ShowErrMsg.Location = New System.Drawing.Point(515, 19)
        Me.CMD_04_ShowErrMsg.Name = "CMD_04_ShowErrMsg"
        Me.CMD_04_ShowErrMsg.Size = New System.Drawing.Size(28, 24)
        Me.CMD_04_ShowErrMsg.TabIndex = 32
        Me.TT_Main.SetToolTip(Me.CMD_04_ShowErrMsg, "Show Error Message Dialog" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.CMD_04_ShowErrMsg.UseVisualStyleBackColor = True
        '
        'CHK_11_OpenConfigDialog_ForceReset
        '
        Me.CHK_11_OpenConfigDialog_ForceReset.AutoSize = True
        Me.CHK_11_OpenConfigDialog_ForceReset.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_11_OpenConfigDialog_ForceReset.Location = New System.Drawing.Point(2, 23)
        Me.CHK_11_OpenConfigDialog_ForceReset.Name = "CHK_11_OpenConfigDialog_ForceReset"
        Me.CHK_11_OpenConfigDialog_ForceReset.Size = New System.Drawing.Size(51, 17)
        Me.CHK_11_OpenConfigDialog_ForceReset.TabIndex = 6
        Me.CHK_11_OpenConfigDialog_ForceReset.Text = "Reset"
        Me.TT_Main.SetToolTip(Me.CHK_11_OpenConfigDialog_ForceReset, "Reset current loaded settings." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "All files will be evalutated again, even if already in cache.")
        Me.CHK_11_OpenConfigDialog_ForceReset.UseVisualStyleBackColor = True
        '
        'CMD_11_OpenConfigDialog
        '
        Me.CMD_11_OpenConfigDialog.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_11_OpenConfigDialog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_11_OpenConfigDialog.Location = New System.Drawing.Point(92, 19)
        Me.CMD_11_OpenConfigDialog.Name = "CMD_11_OpenConfigDialog"
        Me.CMD_11_OpenConfigDialog.Size = New System.Drawing.Size(422, 24)
        Me.CMD_11_OpenConfigDialog.TabIndex = 5
        Me.CMD_11_OpenConfigDialog.Text = "Öffnen Konfig-Dateien-Dialog"
        Me.TT_Main.SetToolTip(Me.CMD_11_OpenConfigDialog, "Start Dialog for ASCII-configuration content")
        Me.CMD_11_OpenConfigDialog.UseVisualStyleBackColor = True
        '
        'L_04_AsciiConfigDetails
        '
        Me.L_04_AsciiConfigDetails.BackColor = System.Drawing.SystemColors.ControlDark
        Me.L_04_AsciiConfigDetails.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_04_AsciiConfigDetails.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_04_AsciiConfigDetails.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.L_04_AsciiConfigDetails.Location = New System.Drawing.Point(0, 0)
        Me.L_04_AsciiConfigDetails.Margin = New System.Windows.Forms.Padding(0)
        Me.L_04_AsciiConfigDetails.Name = "L_04_AsciiConfigDetails"
        Me.L_04_AsciiConfigDetails.Size = New System.Drawing.Size(544, 18)
        Me.L_04_AsciiConfigDetails.TabIndex = 4
        Me.L_04_AsciiConfigDetails.Text = "ASCII Konfigurationsdateien"
        '
        'PAN_Dist02
        '
        Me.PAN_Dist02.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.PAN_Dist02.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_Dist02.Location = New System.Drawing.Point(0, 47)
        Me.PAN_Dist02.Name = "PAN_Dist02"
        Me.PAN_Dist02.Size = New System.Drawing.Size(546, 3)
        Me.PAN_Dist02.TabIndex = 9
        '
        'PAN_01_DbSelect
        '
        Me.PAN_01_DbSelect.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_01_DbSelect.Controls.Add(Me.CHK_01_PanVisible_DbSelect)
        Me.PAN_01_DbSelect.Controls.Add(Me.TXT_01_DbSelect_Filter)
        Me.PAN_01_DbSelect.Controls.Add(Me.CMD_01_DbSelect_SqlStatement)
        Me.PAN_01_DbSelect.Controls.Add(Me.CMD_01_DbSelect_Refresh)
        Me.PAN_01_DbSelect.Controls.Add(Me.Label2)
        Me.PAN_01_DbSelect.Controls.Add(Me.PAN_03_PlotViewSelect)
        Me.PAN_01_DbSelect.Controls.Add(Me.L_01_DbSelect)
        Me.PAN_01_DbSelect.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_01_DbSelect.Location = New System.Drawing.Point(0, 5)
        Me.PAN_01_DbSelect.Name = "PAN_01_DbSelect"
        Me.PAN_01_DbSelect.Size = New System.Drawing.Size(546, 42)
        Me.PAN_01_DbSelect.TabIndex = 2
        '
        'CHK_01_PanVisible_DbSelect
        '
        Me.CHK_01_PanVisible_DbSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_01_PanVisible_DbSelect.Appearance = System.Windows.Forms.Appearance.Button
        Me.CHK_01_PanVisible_DbSelect.BackColor = System.Drawing.SystemColors.ControlDark
        Me.CHK_01_PanVisible_DbSelect.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CHK_01_PanVisible_DbSelect.FlatAppearance.BorderSize = 0
        Me.CHK_01_PanVisible_DbSelect.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlDark
        Me.CHK_01_PanVisible_DbSelect.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_01_PanVisible_DbSelect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_01_PanVisible_DbSelect.Image = My.Resources.Resources.PANVisible
        Me.CHK_01_PanVisible_DbSelect.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CHK_01_PanVisible_DbSelect.Location = New System.Drawing.Point(518, -4)
        Me.CHK_01_PanVisible_DbSelect.Name = "CHK_01_PanVisible_DbSelect"
        Me.CHK_01_PanVisible_DbSelect.Size = New System.Drawing.Size(28, 20)
        Me.CHK_01_PanVisible_DbSelect.TabIndex = 45
        Me.CHK_01_PanVisible_DbSelect.UseVisualStyleBackColor = False
        '
        'TXT_01_DbSelect_Filter
        '
        Me.TXT_01_DbSelect_Filter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_01_DbSelect_Filter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_01_DbSelect_Filter.Location = New System.Drawing.Point(410, 19)
        Me.TXT_01_DbSelect_Filter.Name = "TXT_01_DbSelect_Filter"
        Me.TXT_01_DbSelect_Filter.Size = New System.Drawing.Size(75, 20)
        Me.TXT_01_DbSelect_Filter.TabIndex = 41
        Me.TT_Main.SetToolTip(Me.TXT_01_DbSelect_Filter, "Filter für DB-Liste")
        '
        'CMD_01_DbSelect_SqlStatement
        '
        Me.CMD_01_DbSelect_SqlStatement.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_01_DbSelect_SqlStatement.BackgroundImage = My.Resources.Resources.File
        Me.CMD_01_DbSelect_SqlStatement.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CMD_01_DbSelect_SqlStatement.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_01_DbSelect_SqlStatement.Location = New System.Drawing.Point(515, 19)
        Me.CMD_01_DbSelect_SqlStatement.Name = "CMD_01_DbSelect_SqlStatement"
        Me.CMD_01_DbSelect_SqlStatement.Size = New System.Drawing.Size(28, 20)
        Me.CMD_01_DbSelect_SqlStatement.TabIndex = 30
        Me.TT_Main.SetToolTip(Me.CMD_01_DbSelect_SqlStatement, "Bearbeiten generelles SQL-Statement zum Update der Liste der Datenbanken (bzw. Pl" & _
                "otViews)")
        Me.CMD_01_DbSelect_SqlStatement.UseVisualStyleBackColor = True
        '
        'CMD_01_DbSelect_Refresh
        '
        Me.CMD_01_DbSelect_Refresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_01_DbSelect_Refresh.BackgroundImage = My.Resources.Resources.update
        Me.CMD_01_DbSelect_Refresh.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CMD_01_DbSelect_Refresh.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_01_DbSelect_Refresh.Location = New System.Drawing.Point(486, 19)
        Me.CMD_01_DbSelect_Refresh.Name = "CMD_01_DbSelect_Refresh"
        Me.CMD_01_DbSelect_Refresh.Size = New System.Drawing.Size(28, 20)
        Me.CMD_01_DbSelect_Refresh.TabIndex = 29
        Me.TT_Main.SetToolTip(Me.CMD_01_DbSelect_Refresh, "Refresh/Update Liste der Datenbanken" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.CMD_01_DbSelect_Refresh.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(-2, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(71, 15)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "DB:"
        '
        'PAN_03_PlotViewSelect
        '
        Me.PAN_03_PlotViewSelect.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_03_PlotViewSelect.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_03_PlotViewSelect.Controls.Add(Me.COMB_01_DbSelect)
        Me.PAN_03_PlotViewSelect.Location = New System.Drawing.Point(92, 19)
        Me.PAN_03_PlotViewSelect.Name = "PAN_03_PlotViewSelect"
        Me.PAN_03_PlotViewSelect.Size = New System.Drawing.Size(317, 20)
        Me.PAN_03_PlotViewSelect.TabIndex = 5
        '
        'COMB_01_DbSelect
        '
        Me.COMB_01_DbSelect.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COMB_01_DbSelect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_01_DbSelect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_01_DbSelect.FormattingEnabled = True
        Me.COMB_01_DbSelect.Location = New System.Drawing.Point(1, -1)
        Me.COMB_01_DbSelect.Name = "COMB_01_DbSelect"
        Me.COMB_01_DbSelect.Size = New System.Drawing.Size(315, 21)
        Me.COMB_01_DbSelect.TabIndex = 0
        Me.TT_Main.SetToolTip(Me.COMB_01_DbSelect, "Liste der Datenbanken in DB-Server." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Wenn diese Liste leer wäre oder der Login nicht möglich w" & _
        "ar, dann entweder Button ""Refresh"" (rechts) klicken oder gesamt neu starten.")
        '
        'L_01_DbSelect
        '
        Me.L_01_DbSelect.BackColor = System.Drawing.SystemColors.ControlDark
        Me.L_01_DbSelect.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_01_DbSelect.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_01_DbSelect.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.L_01_DbSelect.Location = New System.Drawing.Point(0, 0)
        Me.L_01_DbSelect.Margin = New System.Windows.Forms.Padding(0)
        Me.L_01_DbSelect.Name = "L_01_DbSelect"
        Me.L_01_DbSelect.Size = New System.Drawing.Size(544, 18)
        Me.L_01_DbSelect.TabIndex = 4
        Me.L_01_DbSelect.Text = "DB Auswahl"
        '
        'PAN_Dist00
        '
        Me.PAN_Dist00.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.PAN_Dist00.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_Dist00.Location = New System.Drawing.Point(0, 0)
        Me.PAN_Dist00.Name = "PAN_Dist00"
        Me.PAN_Dist00.Size = New System.Drawing.Size(546, 5)
        Me.PAN_Dist00.TabIndex = 11
        '
        'TT_Main
        '
        '
        'Panel_RandUnten
        '
        Me.Panel_RandUnten.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel_RandUnten.Location = New System.Drawing.Point(0, 656)
        Me.Panel_RandUnten.Name = "Panel_RandUnten"
        Me.Panel_RandUnten.Size = New System.Drawing.Size(548, 3)
        Me.Panel_RandUnten.TabIndex = 1
        '
        'UC_ValisMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.PAN_01ALL)
        Me.Controls.Add(Me.Panel_RandUnten)
        Me.Name = "UC_ValisMain"
        Me.Size = New System.Drawing.Size(548, 659)
        Me.PAN_01ALL.ResumeLayout(False)
        Me.PAN03_CreateEdit.ResumeLayout(False)
        Me.PAN03a_CreateEditRight.ResumeLayout(False)
        Me.Panel21.ResumeLayout(False)
        Me.Panel22.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel20.ResumeLayout(False)
        Me.PAN03a_CreateEditLeft.ResumeLayout(False)
        Me.Panel35.ResumeLayout(False)
        Me.Panel35.PerformLayout()
        Me.TS01_Main.ResumeLayout(False)
        Me.TS01_Main.PerformLayout()
        Me.Panel46.ResumeLayout(False)
        Me.Panel46.PerformLayout()
        Me.TTCreateAndEdit_Symbol.ResumeLayout(False)
        Me.TTCreateAndEdit_Symbol.PerformLayout()
        Me.Panel44.ResumeLayout(False)
        Me.Panel44.PerformLayout()
        Me.TTCreateAndEdit_Raster.ResumeLayout(False)
        Me.TTCreateAndEdit_Raster.PerformLayout()
        Me.Panel42.ResumeLayout(False)
        Me.Panel42.PerformLayout()
        Me.TTCreateAndEdit_Hektar.ResumeLayout(False)
        Me.TTCreateAndEdit_Hektar.PerformLayout()
        Me.Panel40.ResumeLayout(False)
        Me.Panel40.PerformLayout()
        Me.TTCreateAndEdit_Beschriftung.ResumeLayout(False)
        Me.TTCreateAndEdit_Beschriftung.PerformLayout()
        Me.Panel38.ResumeLayout(False)
        Me.Panel38.PerformLayout()
        Me.TTCreateAndEdit_Bemassung.ResumeLayout(False)
        Me.TTCreateAndEdit_Bemassung.PerformLayout()
        Me.Panel32.ResumeLayout(False)
        Me.Panel32.PerformLayout()
        Me.TTCreateAndEdit_Polygon.ResumeLayout(False)
        Me.TTCreateAndEdit_Polygon.PerformLayout()
        Me.Panel34.ResumeLayout(False)
        Me.Panel34.PerformLayout()
        Me.TTCreateAndEdit_Line.ResumeLayout(False)
        Me.TTCreateAndEdit_Line.PerformLayout()
        Me.Panel31.ResumeLayout(False)
        Me.Panel31.PerformLayout()
        Me.TTCreateAndEdit_Point.ResumeLayout(False)
        Me.TTCreateAndEdit_Point.PerformLayout()
        Me.PAN_02_DbQuery.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel19.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Panel12.ResumeLayout(False)
        Me.Panel12.PerformLayout()
        Me.Panel18.ResumeLayout(False)
        Me.Panel17.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel14.ResumeLayout(False)
        Me.PAN_03_DbConnectionDetails.ResumeLayout(False)
        Me.PAN_03_DbConnectionDetails.PerformLayout()
        Me.PAN_04_AsciiConfigDetails.ResumeLayout(False)
        Me.PAN_04_AsciiConfigDetails.PerformLayout()
        Me.PAN_01_DbSelect.ResumeLayout(False)
        Me.PAN_01_DbSelect.PerformLayout()
        Me.PAN_03_PlotViewSelect.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
