Partial Class UC_HMapMainUI
    Inherits System.Windows.Forms.UserControl

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UC_HMapMainUI))
        Me.PAN_DistTop = New System.Windows.Forms.Panel
        Me.L_Dummy = New System.Windows.Forms.Label
        Me.PAN_Main = New System.Windows.Forms.Panel
        Me.PAN_HMapMain_Properties = New System.Windows.Forms.Panel
        Me.PG_HMapMain = New System.Windows.Forms.PropertyGrid
        Me.CMD_SavePropertiesAsDefaults = New System.Windows.Forms.Button
        Me.Panel14 = New System.Windows.Forms.Panel
        Me.Panel9 = New System.Windows.Forms.Panel
        Me.COMB_HMapProperties_SelectedObjects = New System.Windows.Forms.ComboBox
        Me.CHK_PanVisible_Properties = New System.Windows.Forms.CheckBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.Panel_RandUnten = New System.Windows.Forms.Panel
        Me.PAN_Dist04 = New System.Windows.Forms.Panel
        Me.PAN_HMapMain_VerkehrDB = New System.Windows.Forms.Panel
        Me.Label17 = New System.Windows.Forms.Label
        Me.PAN_HMapSkatDB = New System.Windows.Forms.Panel
        Me.CMD_SkatInt_BmSave = New System.Windows.Forms.Button
        Me.CMD_SkatInt_MsgShow = New System.Windows.Forms.Button
        Me.CMD_VZNotLayerMatching = New System.Windows.Forms.Button
        Me.CMD_SkatInt_VZSelect = New System.Windows.Forms.Button
        Me.CMD_SkatInt_BmDelete = New System.Windows.Forms.Button
        Me.CMD_SkatInt_VzDelete = New System.Windows.Forms.Button
        Me.CMD_SkatInt_VzSave = New System.Windows.Forms.Button
        Me.TXT_SkatInt_DBgetVZ_Date = New System.Windows.Forms.TextBox
        Me.CMD_SkatInt_DBgetVZ = New System.Windows.Forms.Button
        Me.CMD_SkatInt_DBConnect0 = New System.Windows.Forms.Button
        Me.CMD_SkatInt_DBConnect1 = New System.Windows.Forms.Button
        Me.CHK_SkatInt_DBgetVZ_DateCheck = New System.Windows.Forms.CheckBox
        Me.CHK_PanVisible_VerkehrDB = New System.Windows.Forms.CheckBox
        Me.L_HMapMain_VerkehrDatenbank = New System.Windows.Forms.Label
        Me.PAN_Dist03 = New System.Windows.Forms.Panel
        Me.PAN_HMapMain_Verkehr = New System.Windows.Forms.Panel
        Me.Label24 = New System.Windows.Forms.Label
        Me.Panel26 = New System.Windows.Forms.Panel
        Me.Panel27 = New System.Windows.Forms.Panel
        Me.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ = New System.Windows.Forms.ComboBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.CMD_AcadPF_Create = New System.Windows.Forms.Button
        Me.CMD_AcadPF_Explode = New System.Windows.Forms.Button
        Me.Label12 = New System.Windows.Forms.Label
        Me.Panel8 = New System.Windows.Forms.Panel
        Me.CMD_AcadBM_Explode1 = New System.Windows.Forms.Button
        Me.CMD_Verkehr_FlaechenTest0 = New System.Windows.Forms.Button
        Me.CMD_Verkehr_FlaechenTest1 = New System.Windows.Forms.Button
        Me.Panel12 = New System.Windows.Forms.Panel
        Me.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ = New System.Windows.Forms.ComboBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.CMD_Verkehr_LinienTest = New System.Windows.Forms.Button
        Me.Panel11 = New System.Windows.Forms.Panel
        Me.COMB_Verkehr_BodenMarkierungen_Linien_Typ = New System.Windows.Forms.ComboBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Panel10 = New System.Windows.Forms.Panel
        Me.CMD_Verkehr_ConvertBMtoBLOCK = New System.Windows.Forms.Button
        Me.CMD_convertToGrey = New System.Windows.Forms.Button
        Me.CMD_DrawVzGroupEndBlock = New System.Windows.Forms.Button
        Me.CMD_convertToColor = New System.Windows.Forms.Button
        Me.CMD_DrawVzGroupBlock = New System.Windows.Forms.Button
        Me.CMD_DrawVzBackgroundBlock = New System.Windows.Forms.Button
        Me.CMD_Verkehr_VerweisLinieDraw = New System.Windows.Forms.Button
        Me.CMD_Verkehr_InsertBodenText = New System.Windows.Forms.Button
        Me.CMD_Verkehr_BasisPunkt_Zuweisungen = New System.Windows.Forms.Button
        Me.CMD_Verkehr_InsertBetrachtung = New System.Windows.Forms.Button
        Me.CMD_Verkehr_InsertBefestigung = New System.Windows.Forms.Button
        Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ = New System.Windows.Forms.CheckBox
        Me.CHK_PanVisible_Verkehr = New System.Windows.Forms.CheckBox
        Me.L_HMapMain_Verkehr = New System.Windows.Forms.Label
        Me.PAN_Dist02 = New System.Windows.Forms.Panel
        Me.PAN_HMapMain_DGM = New System.Windows.Forms.Panel
        Me.Label10 = New System.Windows.Forms.Label
        Me.PAN_HMapDGM2009 = New System.Windows.Forms.Panel
        Me.CMD_HMapCivilObj_UpdateStyles = New System.Windows.Forms.Button
        Me.Panel22 = New System.Windows.Forms.Panel
        Me.Label22 = New System.Windows.Forms.Label
        Me.CMD_HMapCivilObj_SectionViewStyleImport = New System.Windows.Forms.Button
        Me.Panel23 = New System.Windows.Forms.Panel
        Me.COMB_HMapCivilObj_SectionViewStyle = New System.Windows.Forms.ComboBox
        Me.CMD_HMapCivilObj_SectionViewCreate = New System.Windows.Forms.Button
        Me.Panel20 = New System.Windows.Forms.Panel
        Me.Label21 = New System.Windows.Forms.Label
        Me.CMD_HMapCivilObj_SectionLineStyleImport = New System.Windows.Forms.Button
        Me.Panel21 = New System.Windows.Forms.Panel
        Me.COMB_HMapCivilObj_SectionLineStyle = New System.Windows.Forms.ComboBox
        Me.CMD_HMapCivilObj_SampleLineCreate = New System.Windows.Forms.Button
        Me.Panel18 = New System.Windows.Forms.Panel
        Me.Label20 = New System.Windows.Forms.Label
        Me.CMD_HMapCivilObj_HoehenplanStyleImport = New System.Windows.Forms.Button
        Me.Panel19 = New System.Windows.Forms.Panel
        Me.COMB_HMapCivilObj_ProfileViewStyle = New System.Windows.Forms.ComboBox
        Me.CMD_HMapCivilObj_ProfileViewCreate = New System.Windows.Forms.Button
        Me.Panel16 = New System.Windows.Forms.Panel
        Me.Label19 = New System.Windows.Forms.Label
        Me.CMD_HMapCivilObj_LaengenschnittStyleImport = New System.Windows.Forms.Button
        Me.Panel17 = New System.Windows.Forms.Panel
        Me.COMB_HMapCivilObj_ProfileStyle = New System.Windows.Forms.ComboBox
        Me.CMD_HMapCivilObj_ProfileCreate = New System.Windows.Forms.Button
        Me.PAN_HMapCivilObj_Alignment = New System.Windows.Forms.Panel
        Me.Label13 = New System.Windows.Forms.Label
        Me.CMD_HMapCivilObj_AlignmentStyleImport = New System.Windows.Forms.Button
        Me.Panel13 = New System.Windows.Forms.Panel
        Me.COMB_HMapCivilObj_AlignmentStyle = New System.Windows.Forms.ComboBox
        Me.CMD_HMapCivilObj_AlignmentCreate = New System.Windows.Forms.Button
        Me.CMD_AcadProfil_CreationTools5 = New System.Windows.Forms.Button
        Me.CMD_AcadProfil_CreationTools4 = New System.Windows.Forms.Button
        Me.Label11 = New System.Windows.Forms.Label
        Me.PAN_HMapDGM = New System.Windows.Forms.Panel
        Me.PAN_CrossSectionView = New System.Windows.Forms.Panel
        Me.CMD_AcadCrossSectionView_CreationTools1 = New System.Windows.Forms.Button
        Me.Panel28 = New System.Windows.Forms.Panel
        Me.CMD_DGMSurface0Adelete = New System.Windows.Forms.Button
        Me.CMD_DGMSurface0A = New System.Windows.Forms.Button
        Me.Panel_ProjectPoly = New System.Windows.Forms.Panel
        Me.CMD_DGMSurface_CreateIslandsOfIslands = New System.Windows.Forms.Button
        Me.CMD_DGMSurface_CreateIslands = New System.Windows.Forms.Button
        Me.CMD_DGMSurface0B = New System.Windows.Forms.Button
        Me.CMD_DGMVerschneidung = New System.Windows.Forms.Button
        Me.CMD_ProjectPoly = New System.Windows.Forms.Button
        Me.PAN_Profile = New System.Windows.Forms.Panel
        Me.CMD_AcadProfil_CreationTools_SetMultipleStations = New System.Windows.Forms.Button
        Me.CMD_AcadProfil_CreationTools1A = New System.Windows.Forms.Button
        Me.CMD_AcadProfil_CreationToolsA01 = New System.Windows.Forms.Button
        Me.CMD_AcadProfil_CreationTools9 = New System.Windows.Forms.Button
        Me.CMD_AcadProfil_CreationTools6 = New System.Windows.Forms.Button
        Me.CMD_AcadProfil_CreationTools0 = New System.Windows.Forms.Button
        Me.CMD_AcadProfil_CreationTools8 = New System.Windows.Forms.Button
        Me.CMD_AcadProfil_CreationTools2 = New System.Windows.Forms.Button
        Me.CMD_AcadProfil_CreationTools3 = New System.Windows.Forms.Button
        Me.CMD_AcadProfil_CreationTools1 = New System.Windows.Forms.Button
        Me.CMD_AcadProfil_CreationTools7 = New System.Windows.Forms.Button
        Me.Panel15 = New System.Windows.Forms.Panel
        Me.COMB_DGMName = New System.Windows.Forms.ComboBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.PAN_DGMFunctions = New System.Windows.Forms.Panel
        Me.CMD_DGMBruchkanteDraw_3DHLKnick = New System.Windows.Forms.Button
        Me.CMD_DGMBruchkanteDraw_3D = New System.Windows.Forms.Button
        Me.CMD_DGMBruchkanteDraw_2D = New System.Windows.Forms.Button
        Me.CMD_DGMSurface0 = New System.Windows.Forms.Button
        Me.CMD_DGMSurface6 = New System.Windows.Forms.Button
        Me.CMD_DGMSurface7 = New System.Windows.Forms.Button
        Me.CMD_DGMSurface8 = New System.Windows.Forms.Button
        Me.CMD_DGMSurface1 = New System.Windows.Forms.Button
        Me.CHK_PanVisible_DGM = New System.Windows.Forms.CheckBox
        Me.L_HMapMain_DGM = New System.Windows.Forms.Label
        Me.PAN_Dist01 = New System.Windows.Forms.Panel
        Me.PAN_HMapMain_DrawEdit = New System.Windows.Forms.Panel
        Me.L_SurveyCoding = New System.Windows.Forms.Label
        Me.PAN_SurveyCoding = New System.Windows.Forms.Panel
        Me.Panel25 = New System.Windows.Forms.Panel
        Me.COMB_SurveyCodingFileName = New System.Windows.Forms.ComboBox
        Me.CMD_SurveyCodingDraw_PointAndLine = New System.Windows.Forms.Button
        Me.CMD_SurveyCodingDraw_Line = New System.Windows.Forms.Button
        Me.CMD_SurveyCodingDraw_Point = New System.Windows.Forms.Button
        Me.CHK_PanVisible_DrawEdit = New System.Windows.Forms.CheckBox
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.Label8 = New System.Windows.Forms.Label
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Panel24 = New System.Windows.Forms.Panel
        Me.COMB_AcadBemStil = New System.Windows.Forms.ComboBox
        Me.CMD_AcadBem_RechtWinkelMass = New System.Windows.Forms.Button
        Me.CMD_AcadBem_Laufmass = New System.Windows.Forms.Button
        Me.CMD_AcadBem_Polylinie = New System.Windows.Forms.Button
        Me.CMD_AcadBem_Sperrmass = New System.Windows.Forms.Button
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.CMD_AcadDraw_PlinePointToPoint1 = New System.Windows.Forms.Button
        Me.CMD_AcadDraw_PlinePointToPoint0 = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me.PAN_HMapSignaturen = New System.Windows.Forms.Panel
        Me.CMD_AcadSig_Treppe = New System.Windows.Forms.Button
        Me.CMD_AcadSig_Explode1 = New System.Windows.Forms.Button
        Me.CMD_AcadSig_Explode0 = New System.Windows.Forms.Button
        Me.CMD_AcadSig_Update = New System.Windows.Forms.Button
        Me.CMD_AcadSig_Zaun1 = New System.Windows.Forms.Button
        Me.CMD_AcadSig_Zaun0 = New System.Windows.Forms.Button
        Me.CMD_AcadSig_Mauer1 = New System.Windows.Forms.Button
        Me.CMD_AcadSig_Mauer0 = New System.Windows.Forms.Button
        Me.CMD_AcadSig_Boeschung = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.PAN_HMapPoints = New System.Windows.Forms.Panel
        Me.CMD_PointSearch = New System.Windows.Forms.Button
        Me.CMD_AcadCreatePoints = New System.Windows.Forms.Button
        Me.TXT_Point_VorgabePNr = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.CHK_BlockInsert_DrawBlockOnZ0 = New System.Windows.Forms.CheckBox
        Me.CMD_DKMAttsVisible = New System.Windows.Forms.Button
        Me.CMD_Point_HeightZeroOn = New System.Windows.Forms.Button
        Me.CMD_Point_HeightZeroOff = New System.Windows.Forms.Button
        Me.CHK_Point_KGNrUsed = New System.Windows.Forms.CheckBox
        Me.CHK_BlockInsert_RotAngleToDisplay = New System.Windows.Forms.CheckBox
        Me.CMD_AcadRenumberPoints = New System.Windows.Forms.Button
        Me.CMD_AcadPointsZtoHeight = New System.Windows.Forms.Button
        Me.CMD_Point_InterpolateHeight = New System.Windows.Forms.Button
        Me.CMD_AcadDrawOrder = New System.Windows.Forms.Button
        Me.CMD_Point_Textlesbar = New System.Windows.Forms.Button
        Me.PIC_DWGThumbNail_FileName = New System.Windows.Forms.PictureBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.COMB_AcadBlockCodes = New System.Windows.Forms.ComboBox
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.COMB_AcadBlockCodeGroups = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.PAN_DwgProperties = New System.Windows.Forms.Panel
        Me.CMD_DWGProperties_ScaleListEdit = New System.Windows.Forms.Button
        Me.CMD_DWGProperties_GeomRaster = New System.Windows.Forms.Button
        Me.CMD_DWGProperties_TemplateReimport = New System.Windows.Forms.Button
        Me.CMD_DWGProperties_UpdateSignaturen = New System.Windows.Forms.Button
        Me.CMD_DWGProperties_UpdateMassstab = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.COMB_DWGProperties_MassStab = New System.Windows.Forms.ComboBox
        Me.TXT_DWGProperties_LTScale = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.L_HMapMain_DrawEdit = New System.Windows.Forms.Label
        Me.TTMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.L_HMapMain_VerkehrX = New System.Windows.Forms.Label
        Me.FDLG_ProfileExport_Select = New System.Windows.Forms.SaveFileDialog
        Me.PAN_DistTop.SuspendLayout()
        Me.PAN_Main.SuspendLayout()
        Me.PAN_HMapMain_Properties.SuspendLayout()
        Me.Panel14.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.PAN_HMapMain_VerkehrDB.SuspendLayout()
        Me.PAN_HMapSkatDB.SuspendLayout()
        Me.PAN_HMapMain_Verkehr.SuspendLayout()
        Me.Panel26.SuspendLayout()
        Me.Panel27.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.PAN_HMapMain_DGM.SuspendLayout()
        Me.PAN_HMapDGM2009.SuspendLayout()
        Me.Panel22.SuspendLayout()
        Me.Panel23.SuspendLayout()
        Me.Panel20.SuspendLayout()
        Me.Panel21.SuspendLayout()
        Me.Panel18.SuspendLayout()
        Me.Panel19.SuspendLayout()
        Me.Panel16.SuspendLayout()
        Me.Panel17.SuspendLayout()
        Me.PAN_HMapCivilObj_Alignment.SuspendLayout()
        Me.Panel13.SuspendLayout()
        Me.PAN_HMapDGM.SuspendLayout()
        Me.PAN_CrossSectionView.SuspendLayout()
        Me.Panel28.SuspendLayout()
        Me.Panel_ProjectPoly.SuspendLayout()
        Me.PAN_Profile.SuspendLayout()
        Me.Panel15.SuspendLayout()
        Me.PAN_DGMFunctions.SuspendLayout()
        Me.PAN_HMapMain_DrawEdit.SuspendLayout()
        Me.PAN_SurveyCoding.SuspendLayout()
        Me.Panel25.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel24.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.PAN_HMapSignaturen.SuspendLayout()
        Me.PAN_HMapPoints.SuspendLayout()
        CType(Me.PIC_DWGThumbNail_FileName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.PAN_DwgProperties.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PAN_DistTop
        '
        Me.PAN_DistTop.Controls.Add(Me.L_Dummy)
        Me.PAN_DistTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_DistTop.Location = New System.Drawing.Point(0, 0)
        Me.PAN_DistTop.Margin = New System.Windows.Forms.Padding(0)
        Me.PAN_DistTop.Name = "PAN_DistTop"
        Me.PAN_DistTop.Size = New System.Drawing.Size(425, 5)
        Me.PAN_DistTop.TabIndex = 3
        '
        'L_Dummy
        '
        Me.L_Dummy.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_Dummy.Location = New System.Drawing.Point(0, 0)
        Me.L_Dummy.Name = "L_Dummy"
        Me.L_Dummy.Size = New System.Drawing.Size(425, 8)
        Me.L_Dummy.TabIndex = 14
        '
        'PAN_Main
        '
        Me.PAN_Main.Controls.Add(Me.PAN_HMapMain_Properties)
        Me.PAN_Main.Controls.Add(Me.Panel_RandUnten)
        Me.PAN_Main.Controls.Add(Me.PAN_Dist04)
        Me.PAN_Main.Controls.Add(Me.PAN_HMapMain_VerkehrDB)
        Me.PAN_Main.Controls.Add(Me.PAN_Dist03)
        Me.PAN_Main.Controls.Add(Me.PAN_HMapMain_Verkehr)
        Me.PAN_Main.Controls.Add(Me.PAN_Dist02)
        Me.PAN_Main.Controls.Add(Me.PAN_HMapMain_DGM)
        Me.PAN_Main.Controls.Add(Me.PAN_Dist01)
        Me.PAN_Main.Controls.Add(Me.PAN_HMapMain_DrawEdit)
        Me.PAN_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_Main.Location = New System.Drawing.Point(0, 5)
        Me.PAN_Main.Margin = New System.Windows.Forms.Padding(0)
        Me.PAN_Main.Name = "PAN_Main"
        Me.PAN_Main.Size = New System.Drawing.Size(425, 1018)
        Me.PAN_Main.TabIndex = 4
        '
        'PAN_HMapMain_Properties
        '
        Me.PAN_HMapMain_Properties.AutoSize = True
        Me.PAN_HMapMain_Properties.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_HMapMain_Properties.Controls.Add(Me.PG_HMapMain)
        Me.PAN_HMapMain_Properties.Controls.Add(Me.CMD_SavePropertiesAsDefaults)
        Me.PAN_HMapMain_Properties.Controls.Add(Me.Panel14)
        Me.PAN_HMapMain_Properties.Controls.Add(Me.CHK_PanVisible_Properties)
        Me.PAN_HMapMain_Properties.Controls.Add(Me.Label18)
        Me.PAN_HMapMain_Properties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_HMapMain_Properties.Location = New System.Drawing.Point(0, 812)
        Me.PAN_HMapMain_Properties.MinimumSize = New System.Drawing.Size(2, 150)
        Me.PAN_HMapMain_Properties.Name = "PAN_HMapMain_Properties"
        Me.PAN_HMapMain_Properties.Size = New System.Drawing.Size(425, 201)
        Me.PAN_HMapMain_Properties.TabIndex = 8
        '
        'PG_HMapMain
        '
        Me.PG_HMapMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PG_HMapMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PG_HMapMain.Location = New System.Drawing.Point(0, 44)
        Me.PG_HMapMain.Name = "PG_HMapMain"
        Me.PG_HMapMain.PropertySort = System.Windows.Forms.PropertySort.Categorized
        Me.PG_HMapMain.Size = New System.Drawing.Size(423, 133)
        Me.PG_HMapMain.TabIndex = 18
        Me.PG_HMapMain.ToolbarVisible = False
        '
        'CMD_SavePropertiesAsDefaults
        '
        Me.CMD_SavePropertiesAsDefaults.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_SavePropertiesAsDefaults.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CMD_SavePropertiesAsDefaults.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SavePropertiesAsDefaults.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SavePropertiesAsDefaults.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SavePropertiesAsDefaults.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SavePropertiesAsDefaults.Location = New System.Drawing.Point(0, 177)
        Me.CMD_SavePropertiesAsDefaults.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_SavePropertiesAsDefaults.Name = "CMD_SavePropertiesAsDefaults"
        Me.CMD_SavePropertiesAsDefaults.Size = New System.Drawing.Size(423, 22)
        Me.CMD_SavePropertiesAsDefaults.TabIndex = 21
        Me.CMD_SavePropertiesAsDefaults.Text = "Als Vorgaben speichern"
        Me.TTMain.SetToolTip(Me.CMD_SavePropertiesAsDefaults, "eingestellte Eigenschaften werden als globale Vorgaben gespeichert")
        Me.CMD_SavePropertiesAsDefaults.UseVisualStyleBackColor = False
        '
        'Panel14
        '
        Me.Panel14.Controls.Add(Me.Panel9)
        Me.Panel14.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel14.Location = New System.Drawing.Point(0, 18)
        Me.Panel14.Name = "Panel14"
        Me.Panel14.Size = New System.Drawing.Size(423, 26)
        Me.Panel14.TabIndex = 20
        '
        'Panel9
        '
        Me.Panel9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel9.Controls.Add(Me.COMB_HMapProperties_SelectedObjects)
        Me.Panel9.Location = New System.Drawing.Point(3, 3)
        Me.Panel9.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(417, 20)
        Me.Panel9.TabIndex = 19
        '
        'COMB_HMapProperties_SelectedObjects
        '
        Me.COMB_HMapProperties_SelectedObjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.COMB_HMapProperties_SelectedObjects.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_HMapProperties_SelectedObjects.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_HMapProperties_SelectedObjects.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_HMapProperties_SelectedObjects.FormattingEnabled = True
        Me.COMB_HMapProperties_SelectedObjects.IntegralHeight = False
        Me.COMB_HMapProperties_SelectedObjects.ItemHeight = 13
        Me.COMB_HMapProperties_SelectedObjects.Location = New System.Drawing.Point(0, 0)
        Me.COMB_HMapProperties_SelectedObjects.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.COMB_HMapProperties_SelectedObjects.Name = "COMB_HMapProperties_SelectedObjects"
        Me.COMB_HMapProperties_SelectedObjects.Size = New System.Drawing.Size(415, 21)
        Me.COMB_HMapProperties_SelectedObjects.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_HMapProperties_SelectedObjects, "Linientyp fuer Bodenmarkierungslinie")
        '
        'CHK_PanVisible_Properties
        '
        Me.CHK_PanVisible_Properties.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_PanVisible_Properties.Appearance = System.Windows.Forms.Appearance.Button
        Me.CHK_PanVisible_Properties.BackColor = System.Drawing.SystemColors.ControlDark
        Me.CHK_PanVisible_Properties.FlatAppearance.BorderSize = 0
        Me.CHK_PanVisible_Properties.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlDark
        Me.CHK_PanVisible_Properties.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_PanVisible_Properties.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_PanVisible_Properties.Image = My.Resources.Resources.PANVisible
        Me.CHK_PanVisible_Properties.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CHK_PanVisible_Properties.Location = New System.Drawing.Point(400, -4)
        Me.CHK_PanVisible_Properties.Name = "CHK_PanVisible_Properties"
        Me.CHK_PanVisible_Properties.Size = New System.Drawing.Size(28, 20)
        Me.CHK_PanVisible_Properties.TabIndex = 17
        Me.CHK_PanVisible_Properties.UseVisualStyleBackColor = False
        Me.CHK_PanVisible_Properties.Visible = False
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label18.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label18.Location = New System.Drawing.Point(0, 0)
        Me.Label18.Margin = New System.Windows.Forms.Padding(0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(423, 18)
        Me.Label18.TabIndex = 16
        Me.Label18.Text = "HMap-Eigenschaften"
        '
        'Panel_RandUnten
        '
        Me.Panel_RandUnten.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel_RandUnten.Location = New System.Drawing.Point(0, 1013)
        Me.Panel_RandUnten.Name = "Panel_RandUnten"
        Me.Panel_RandUnten.Size = New System.Drawing.Size(425, 5)
        Me.Panel_RandUnten.TabIndex = 22
        '
        'PAN_Dist04
        '
        Me.PAN_Dist04.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_Dist04.Location = New System.Drawing.Point(0, 808)
        Me.PAN_Dist04.Name = "PAN_Dist04"
        Me.PAN_Dist04.Size = New System.Drawing.Size(425, 4)
        Me.PAN_Dist04.TabIndex = 7
        '
        'PAN_HMapMain_VerkehrDB
        '
        Me.PAN_HMapMain_VerkehrDB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_HMapMain_VerkehrDB.Controls.Add(Me.Label17)
        Me.PAN_HMapMain_VerkehrDB.Controls.Add(Me.PAN_HMapSkatDB)
        Me.PAN_HMapMain_VerkehrDB.Controls.Add(Me.CHK_PanVisible_VerkehrDB)
        Me.PAN_HMapMain_VerkehrDB.Controls.Add(Me.L_HMapMain_VerkehrDatenbank)
        Me.PAN_HMapMain_VerkehrDB.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_HMapMain_VerkehrDB.Location = New System.Drawing.Point(0, 741)
        Me.PAN_HMapMain_VerkehrDB.Name = "PAN_HMapMain_VerkehrDB"
        Me.PAN_HMapMain_VerkehrDB.Size = New System.Drawing.Size(425, 67)
        Me.PAN_HMapMain_VerkehrDB.TabIndex = 6
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(6, 23)
        Me.Label17.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(127, 13)
        Me.Label17.TabIndex = 18
        Me.Label17.Text = "Datenbank - Schnittstelle"
        '
        'PAN_HMapSkatDB
        '
        Me.PAN_HMapSkatDB.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_HMapSkatDB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_HMapSkatDB.Controls.Add(Me.CMD_SkatInt_BmSave)
        Me.PAN_HMapSkatDB.Controls.Add(Me.CMD_SkatInt_MsgShow)
        Me.PAN_HMapSkatDB.Controls.Add(Me.CMD_VZNotLayerMatching)
        Me.PAN_HMapSkatDB.Controls.Add(Me.CMD_SkatInt_VZSelect)
        Me.PAN_HMapSkatDB.Controls.Add(Me.CMD_SkatInt_BmDelete)
        Me.PAN_HMapSkatDB.Controls.Add(Me.CMD_SkatInt_VzDelete)
        Me.PAN_HMapSkatDB.Controls.Add(Me.CMD_SkatInt_VzSave)
        Me.PAN_HMapSkatDB.Controls.Add(Me.TXT_SkatInt_DBgetVZ_Date)
        Me.PAN_HMapSkatDB.Controls.Add(Me.CMD_SkatInt_DBgetVZ)
        Me.PAN_HMapSkatDB.Controls.Add(Me.CMD_SkatInt_DBConnect0)
        Me.PAN_HMapSkatDB.Controls.Add(Me.CMD_SkatInt_DBConnect1)
        Me.PAN_HMapSkatDB.Controls.Add(Me.CHK_SkatInt_DBgetVZ_DateCheck)
        Me.PAN_HMapSkatDB.Location = New System.Drawing.Point(3, 28)
        Me.PAN_HMapSkatDB.Name = "PAN_HMapSkatDB"
        Me.PAN_HMapSkatDB.Size = New System.Drawing.Size(417, 36)
        Me.PAN_HMapSkatDB.TabIndex = 16
        '
        'CMD_SkatInt_BmSave
        '
        Me.CMD_SkatInt_BmSave.BackColor = System.Drawing.Color.Red
        Me.CMD_SkatInt_BmSave.Enabled = False
        Me.CMD_SkatInt_BmSave.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SkatInt_BmSave.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SkatInt_BmSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SkatInt_BmSave.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SkatInt_BmSave.Image = CType(resources.GetObject("CMD_SkatInt_BmSave.Image"), System.Drawing.Image)
        Me.CMD_SkatInt_BmSave.Location = New System.Drawing.Point(252, 54)
        Me.CMD_SkatInt_BmSave.Margin = New System.Windows.Forms.Padding(0, 1, 1, 1)
        Me.CMD_SkatInt_BmSave.Name = "CMD_SkatInt_BmSave"
        Me.CMD_SkatInt_BmSave.Size = New System.Drawing.Size(24, 20)
        Me.CMD_SkatInt_BmSave.TabIndex = 26
        Me.TTMain.SetToolTip(Me.CMD_SkatInt_BmSave, "Bodenmarkierungen in Datenbank speichern")
        Me.CMD_SkatInt_BmSave.UseVisualStyleBackColor = False
        Me.CMD_SkatInt_BmSave.Visible = False
        '
        'CMD_SkatInt_MsgShow
        '
        Me.CMD_SkatInt_MsgShow.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_SkatInt_MsgShow.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_SkatInt_MsgShow.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SkatInt_MsgShow.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SkatInt_MsgShow.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SkatInt_MsgShow.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SkatInt_MsgShow.Image = My.Resources.Resources.HMap_SkatInt_MessageShow_16x16
        Me.CMD_SkatInt_MsgShow.Location = New System.Drawing.Point(387, 12)
        Me.CMD_SkatInt_MsgShow.Margin = New System.Windows.Forms.Padding(0, 1, 1, 1)
        Me.CMD_SkatInt_MsgShow.Name = "CMD_SkatInt_MsgShow"
        Me.CMD_SkatInt_MsgShow.Size = New System.Drawing.Size(24, 20)
        Me.CMD_SkatInt_MsgShow.TabIndex = 25
        Me.CMD_SkatInt_MsgShow.Tag = "HMapSkatDB_Msg"
        Me.TTMain.SetToolTip(Me.CMD_SkatInt_MsgShow, "Anzeigen des Meldungsdialogs (Warn- und Fehlermeldungen)")
        Me.CMD_SkatInt_MsgShow.UseVisualStyleBackColor = False
        '
        'CMD_VZNotLayerMatching
        '
        Me.CMD_VZNotLayerMatching.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_VZNotLayerMatching.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_VZNotLayerMatching.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_VZNotLayerMatching.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_VZNotLayerMatching.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_VZNotLayerMatching.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_VZNotLayerMatching.Image = My.Resources.Resources.HMap_SkatInt_VZnotSelect2_16x16
        Me.CMD_VZNotLayerMatching.Location = New System.Drawing.Point(360, 12)
        Me.CMD_VZNotLayerMatching.Margin = New System.Windows.Forms.Padding(0, 1, 1, 1)
        Me.CMD_VZNotLayerMatching.Name = "CMD_VZNotLayerMatching"
        Me.CMD_VZNotLayerMatching.Size = New System.Drawing.Size(24, 20)
        Me.CMD_VZNotLayerMatching.TabIndex = 24
        Me.CMD_VZNotLayerMatching.Tag = "HMapSkatDB_Msg"
        Me.TTMain.SetToolTip(Me.CMD_VZNotLayerMatching, "Selektieren von Blöcken (Mast, Betrachtung, Verkehrszeichen), die nicht" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "der Layerstruktur zum S" & _
                "peichern in die Datenbank entsprechen.")
        Me.CMD_VZNotLayerMatching.UseVisualStyleBackColor = False
        '
        'CMD_SkatInt_VZSelect
        '
        Me.CMD_SkatInt_VZSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_SkatInt_VZSelect.BackColor = System.Drawing.Color.Red
        Me.CMD_SkatInt_VZSelect.Enabled = False
        Me.CMD_SkatInt_VZSelect.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SkatInt_VZSelect.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SkatInt_VZSelect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SkatInt_VZSelect.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SkatInt_VZSelect.Image = My.Resources.Resources.HMap_SkatInt_VZSelect_16x16
        Me.CMD_SkatInt_VZSelect.Location = New System.Drawing.Point(264, -6)
        Me.CMD_SkatInt_VZSelect.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_SkatInt_VZSelect.Name = "CMD_SkatInt_VZSelect"
        Me.CMD_SkatInt_VZSelect.Size = New System.Drawing.Size(24, 20)
        Me.CMD_SkatInt_VZSelect.TabIndex = 23
        Me.TTMain.SetToolTip(Me.CMD_SkatInt_VZSelect, "Selektieren von Befestigungen (und verbundenen Betrachtungen und Verkehrszeichen)")
        Me.CMD_SkatInt_VZSelect.UseVisualStyleBackColor = False
        Me.CMD_SkatInt_VZSelect.Visible = False
        '
        'CMD_SkatInt_BmDelete
        '
        Me.CMD_SkatInt_BmDelete.BackColor = System.Drawing.Color.Red
        Me.CMD_SkatInt_BmDelete.Enabled = False
        Me.CMD_SkatInt_BmDelete.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SkatInt_BmDelete.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SkatInt_BmDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SkatInt_BmDelete.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SkatInt_BmDelete.Image = CType(resources.GetObject("CMD_SkatInt_BmDelete.Image"), System.Drawing.Image)
        Me.CMD_SkatInt_BmDelete.Location = New System.Drawing.Point(229, 54)
        Me.CMD_SkatInt_BmDelete.Margin = New System.Windows.Forms.Padding(0, 1, 1, 1)
        Me.CMD_SkatInt_BmDelete.Name = "CMD_SkatInt_BmDelete"
        Me.CMD_SkatInt_BmDelete.Size = New System.Drawing.Size(24, 20)
        Me.CMD_SkatInt_BmDelete.TabIndex = 22
        Me.TTMain.SetToolTip(Me.CMD_SkatInt_BmDelete, "Bodenmarkierungen aus Datenbank löschen")
        Me.CMD_SkatInt_BmDelete.UseVisualStyleBackColor = False
        Me.CMD_SkatInt_BmDelete.Visible = False
        '
        'CMD_SkatInt_VzDelete
        '
        Me.CMD_SkatInt_VzDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_SkatInt_VzDelete.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_SkatInt_VzDelete.Enabled = False
        Me.CMD_SkatInt_VzDelete.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SkatInt_VzDelete.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SkatInt_VzDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SkatInt_VzDelete.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SkatInt_VzDelete.Image = CType(resources.GetObject("CMD_SkatInt_VzDelete.Image"), System.Drawing.Image)
        Me.CMD_SkatInt_VzDelete.Location = New System.Drawing.Point(310, 12)
        Me.CMD_SkatInt_VzDelete.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_SkatInt_VzDelete.Name = "CMD_SkatInt_VzDelete"
        Me.CMD_SkatInt_VzDelete.Size = New System.Drawing.Size(24, 20)
        Me.CMD_SkatInt_VzDelete.TabIndex = 21
        Me.TTMain.SetToolTip(Me.CMD_SkatInt_VzDelete, "Verkehrszeichen aus Datenbank löschen")
        Me.CMD_SkatInt_VzDelete.UseVisualStyleBackColor = False
        '
        'CMD_SkatInt_VzSave
        '
        Me.CMD_SkatInt_VzSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_SkatInt_VzSave.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_SkatInt_VzSave.Enabled = False
        Me.CMD_SkatInt_VzSave.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SkatInt_VzSave.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SkatInt_VzSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SkatInt_VzSave.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SkatInt_VzSave.Image = CType(resources.GetObject("CMD_SkatInt_VzSave.Image"), System.Drawing.Image)
        Me.CMD_SkatInt_VzSave.Location = New System.Drawing.Point(333, 12)
        Me.CMD_SkatInt_VzSave.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_SkatInt_VzSave.Name = "CMD_SkatInt_VzSave"
        Me.CMD_SkatInt_VzSave.Size = New System.Drawing.Size(24, 20)
        Me.CMD_SkatInt_VzSave.TabIndex = 20
        Me.TTMain.SetToolTip(Me.CMD_SkatInt_VzSave, "Speichern von Befestigungen/Betrachtungen/Verkehrszeichen")
        Me.CMD_SkatInt_VzSave.UseVisualStyleBackColor = False
        '
        'TXT_SkatInt_DBgetVZ_Date
        '
        Me.TXT_SkatInt_DBgetVZ_Date.BackColor = System.Drawing.Color.Red
        Me.TXT_SkatInt_DBgetVZ_Date.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_SkatInt_DBgetVZ_Date.Enabled = False
        Me.TXT_SkatInt_DBgetVZ_Date.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_SkatInt_DBgetVZ_Date.Location = New System.Drawing.Point(35, 54)
        Me.TXT_SkatInt_DBgetVZ_Date.Name = "TXT_SkatInt_DBgetVZ_Date"
        Me.TXT_SkatInt_DBgetVZ_Date.Size = New System.Drawing.Size(70, 21)
        Me.TXT_SkatInt_DBgetVZ_Date.TabIndex = 18
        Me.TXT_SkatInt_DBgetVZ_Date.Text = "2004-01-01"
        Me.TXT_SkatInt_DBgetVZ_Date.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TTMain.SetToolTip(Me.TXT_SkatInt_DBgetVZ_Date, "Datum, für welches die Abfrage Daten liefern soll (JJJJ-MM-TT)")
        Me.TXT_SkatInt_DBgetVZ_Date.Visible = False
        '
        'CMD_SkatInt_DBgetVZ
        '
        Me.CMD_SkatInt_DBgetVZ.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_SkatInt_DBgetVZ.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_SkatInt_DBgetVZ.Enabled = False
        Me.CMD_SkatInt_DBgetVZ.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SkatInt_DBgetVZ.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SkatInt_DBgetVZ.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SkatInt_DBgetVZ.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SkatInt_DBgetVZ.Image = My.Resources.Resources.HMap_SkatInt_DBtoCAD_16x16
        Me.CMD_SkatInt_DBgetVZ.Location = New System.Drawing.Point(56, 12)
        Me.CMD_SkatInt_DBgetVZ.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_SkatInt_DBgetVZ.Name = "CMD_SkatInt_DBgetVZ"
        Me.CMD_SkatInt_DBgetVZ.Size = New System.Drawing.Size(251, 20)
        Me.CMD_SkatInt_DBgetVZ.TabIndex = 15
        Me.TTMain.SetToolTip(Me.CMD_SkatInt_DBgetVZ, "Holt Daten aus Verkehr-Datenbank und legt die Symbolik in AutoCAD an")
        Me.CMD_SkatInt_DBgetVZ.UseVisualStyleBackColor = False
        '
        'CMD_SkatInt_DBConnect0
        '
        Me.CMD_SkatInt_DBConnect0.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_SkatInt_DBConnect0.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SkatInt_DBConnect0.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SkatInt_DBConnect0.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SkatInt_DBConnect0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SkatInt_DBConnect0.Image = My.Resources.Resources.HMap_SkatInt_DBConnect_16x16
        Me.CMD_SkatInt_DBConnect0.Location = New System.Drawing.Point(6, 12)
        Me.CMD_SkatInt_DBConnect0.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_SkatInt_DBConnect0.Name = "CMD_SkatInt_DBConnect0"
        Me.CMD_SkatInt_DBConnect0.Size = New System.Drawing.Size(24, 20)
        Me.CMD_SkatInt_DBConnect0.TabIndex = 14
        Me.CMD_SkatInt_DBConnect0.Tag = "HMapSkatDB_Login"
        Me.TTMain.SetToolTip(Me.CMD_SkatInt_DBConnect0, "Mit Datenbank verbinden")
        Me.CMD_SkatInt_DBConnect0.UseVisualStyleBackColor = False
        '
        'CMD_SkatInt_DBConnect1
        '
        Me.CMD_SkatInt_DBConnect1.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_SkatInt_DBConnect1.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SkatInt_DBConnect1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SkatInt_DBConnect1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SkatInt_DBConnect1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SkatInt_DBConnect1.Image = My.Resources.Resources.HMap_SkatInt_DBDisConnect_16x16
        Me.CMD_SkatInt_DBConnect1.Location = New System.Drawing.Point(29, 12)
        Me.CMD_SkatInt_DBConnect1.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_SkatInt_DBConnect1.Name = "CMD_SkatInt_DBConnect1"
        Me.CMD_SkatInt_DBConnect1.Size = New System.Drawing.Size(24, 20)
        Me.CMD_SkatInt_DBConnect1.TabIndex = 13
        Me.CMD_SkatInt_DBConnect1.Tag = "HMapSkatDB_Logout"
        Me.TTMain.SetToolTip(Me.CMD_SkatInt_DBConnect1, "Datenbankverbindung trennen")
        Me.CMD_SkatInt_DBConnect1.UseVisualStyleBackColor = False
        '
        'CHK_SkatInt_DBgetVZ_DateCheck
        '
        Me.CHK_SkatInt_DBgetVZ_DateCheck.Enabled = False
        Me.CHK_SkatInt_DBgetVZ_DateCheck.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_SkatInt_DBgetVZ_DateCheck.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_SkatInt_DBgetVZ_DateCheck.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_SkatInt_DBgetVZ_DateCheck.Location = New System.Drawing.Point(110, 54)
        Me.CHK_SkatInt_DBgetVZ_DateCheck.Name = "CHK_SkatInt_DBgetVZ_DateCheck"
        Me.CHK_SkatInt_DBgetVZ_DateCheck.Size = New System.Drawing.Size(166, 18)
        Me.CHK_SkatInt_DBgetVZ_DateCheck.TabIndex = 19
        Me.CHK_SkatInt_DBgetVZ_DateCheck.Text = "auf Datum prüfen"
        Me.TTMain.SetToolTip(Me.CHK_SkatInt_DBgetVZ_DateCheck, "wenn aktiviert, dann wird das eingegebene Datum als Suchkriterium mit einbezogen")
        Me.CHK_SkatInt_DBgetVZ_DateCheck.UseVisualStyleBackColor = True
        '
        'CHK_PanVisible_VerkehrDB
        '
        Me.CHK_PanVisible_VerkehrDB.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_PanVisible_VerkehrDB.Appearance = System.Windows.Forms.Appearance.Button
        Me.CHK_PanVisible_VerkehrDB.BackColor = System.Drawing.SystemColors.ControlDark
        Me.CHK_PanVisible_VerkehrDB.FlatAppearance.BorderSize = 0
        Me.CHK_PanVisible_VerkehrDB.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlDark
        Me.CHK_PanVisible_VerkehrDB.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_PanVisible_VerkehrDB.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_PanVisible_VerkehrDB.Image = My.Resources.Resources.PANVisible
        Me.CHK_PanVisible_VerkehrDB.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CHK_PanVisible_VerkehrDB.Location = New System.Drawing.Point(400, -4)
        Me.CHK_PanVisible_VerkehrDB.Name = "CHK_PanVisible_VerkehrDB"
        Me.CHK_PanVisible_VerkehrDB.Size = New System.Drawing.Size(28, 20)
        Me.CHK_PanVisible_VerkehrDB.TabIndex = 15
        Me.CHK_PanVisible_VerkehrDB.UseVisualStyleBackColor = False
        '
        'L_HMapMain_VerkehrDatenbank
        '
        Me.L_HMapMain_VerkehrDatenbank.BackColor = System.Drawing.SystemColors.ControlDark
        Me.L_HMapMain_VerkehrDatenbank.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_HMapMain_VerkehrDatenbank.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_HMapMain_VerkehrDatenbank.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.L_HMapMain_VerkehrDatenbank.Location = New System.Drawing.Point(0, 0)
        Me.L_HMapMain_VerkehrDatenbank.Margin = New System.Windows.Forms.Padding(0)
        Me.L_HMapMain_VerkehrDatenbank.Name = "L_HMapMain_VerkehrDatenbank"
        Me.L_HMapMain_VerkehrDatenbank.Size = New System.Drawing.Size(423, 18)
        Me.L_HMapMain_VerkehrDatenbank.TabIndex = 1
        Me.L_HMapMain_VerkehrDatenbank.Text = "Verkehr - DatenbankSchnittstelle"
        '
        'PAN_Dist03
        '
        Me.PAN_Dist03.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_Dist03.Location = New System.Drawing.Point(0, 737)
        Me.PAN_Dist03.Name = "PAN_Dist03"
        Me.PAN_Dist03.Size = New System.Drawing.Size(425, 4)
        Me.PAN_Dist03.TabIndex = 5
        '
        'PAN_HMapMain_Verkehr
        '
        Me.PAN_HMapMain_Verkehr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_HMapMain_Verkehr.Controls.Add(Me.Label24)
        Me.PAN_HMapMain_Verkehr.Controls.Add(Me.Panel26)
        Me.PAN_HMapMain_Verkehr.Controls.Add(Me.Label12)
        Me.PAN_HMapMain_Verkehr.Controls.Add(Me.Panel8)
        Me.PAN_HMapMain_Verkehr.Controls.Add(Me.Label14)
        Me.PAN_HMapMain_Verkehr.Controls.Add(Me.Panel10)
        Me.PAN_HMapMain_Verkehr.Controls.Add(Me.CHK_PanVisible_Verkehr)
        Me.PAN_HMapMain_Verkehr.Controls.Add(Me.L_HMapMain_Verkehr)
        Me.PAN_HMapMain_Verkehr.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_HMapMain_Verkehr.Location = New System.Drawing.Point(0, 555)
        Me.PAN_HMapMain_Verkehr.Name = "PAN_HMapMain_Verkehr"
        Me.PAN_HMapMain_Verkehr.Size = New System.Drawing.Size(425, 182)
        Me.PAN_HMapMain_Verkehr.TabIndex = 3
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(6, 141)
        Me.Label24.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(63, 13)
        Me.Label24.TabIndex = 21
        Me.Label24.Text = "Parkflächen"
        '
        'Panel26
        '
        Me.Panel26.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel26.Controls.Add(Me.Panel27)
        Me.Panel26.Controls.Add(Me.Label25)
        Me.Panel26.Controls.Add(Me.CMD_AcadPF_Create)
        Me.Panel26.Controls.Add(Me.CMD_AcadPF_Explode)
        Me.Panel26.Location = New System.Drawing.Point(3, 146)
        Me.Panel26.Name = "Panel26"
        Me.Panel26.Size = New System.Drawing.Size(359, 33)
        Me.Panel26.TabIndex = 20
        '
        'Panel27
        '
        Me.Panel27.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel27.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel27.Controls.Add(Me.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ)
        Me.Panel27.Location = New System.Drawing.Point(48, 8)
        Me.Panel27.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.Panel27.Name = "Panel27"
        Me.Panel27.Size = New System.Drawing.Size(229, 20)
        Me.Panel27.TabIndex = 30
        '
        'COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ
        '
        Me.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ.FormattingEnabled = True
        Me.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ.IntegralHeight = False
        Me.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ.ItemHeight = 13
        Me.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ.Location = New System.Drawing.Point(0, 0)
        Me.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ.Name = "COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ"
        Me.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ.Size = New System.Drawing.Size(227, 21)
        Me.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ, "Linientyp fuer Bodenmarkierungslinie")
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(2, 14)
        Me.Label25.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(38, 13)
        Me.Label25.TabIndex = 31
        Me.Label25.Text = "Linien:"
        '
        'CMD_AcadPF_Create
        '
        Me.CMD_AcadPF_Create.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadPF_Create.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadPF_Create.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadPF_Create.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadPF_Create.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadPF_Create.Image = CType(resources.GetObject("CMD_AcadPF_Create.Image"), System.Drawing.Image)
        Me.CMD_AcadPF_Create.Location = New System.Drawing.Point(302, 8)
        Me.CMD_AcadPF_Create.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadPF_Create.Name = "CMD_AcadPF_Create"
        Me.CMD_AcadPF_Create.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadPF_Create.TabIndex = 29
        Me.TTMain.SetToolTip(Me.CMD_AcadPF_Create, "Boeschung erzeugen (gedrehte SigLinien)")
        Me.CMD_AcadPF_Create.UseVisualStyleBackColor = False
        '
        'CMD_AcadPF_Explode
        '
        Me.CMD_AcadPF_Explode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AcadPF_Explode.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadPF_Explode.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadPF_Explode.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadPF_Explode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadPF_Explode.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadPF_Explode.Image = CType(resources.GetObject("CMD_AcadPF_Explode.Image"), System.Drawing.Image)
        Me.CMD_AcadPF_Explode.Location = New System.Drawing.Point(329, 8)
        Me.CMD_AcadPF_Explode.Margin = New System.Windows.Forms.Padding(0, 1, 1, 4)
        Me.CMD_AcadPF_Explode.Name = "CMD_AcadPF_Explode"
        Me.CMD_AcadPF_Explode.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadPF_Explode.TabIndex = 28
        Me.TTMain.SetToolTip(Me.CMD_AcadPF_Explode, "Bodenmarkierunf-Darstellung auflösen")
        Me.CMD_AcadPF_Explode.UseVisualStyleBackColor = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(6, 69)
        Me.Label12.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(168, 13)
        Me.Label12.TabIndex = 19
        Me.Label12.Text = "Bodenmarkierungslinien / -flächen"
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
        InitializeComponentPart5()

    End Sub

End Class
