Partial Public Class UC_HMapAsciiInOut
    Inherits System.Windows.Forms.UserControl

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PAN_DistTop = New System.Windows.Forms.Panel()
        Me.PAN_Main = New System.Windows.Forms.Panel()
        Me.PAN_AsciiInOut_File = New System.Windows.Forms.Panel()
        Me.L_AsciiInOut_File = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TXT_AsciiFile_Name = New System.Windows.Forms.TextBox()
        Me.CMD_AsciiFile_Select = New System.Windows.Forms.Button()
        Me.PAN_AsciiInOut_Format = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.COMB_AsciiInOut_FileFormat = New System.Windows.Forms.ComboBox()
        Me.PAN_Dist01 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TXT_PNrFrom = New System.Windows.Forms.TextBox()
        Me.TXT_PNrTo = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TXT_XFrom = New System.Windows.Forms.TextBox()
        Me.TXT_XTo = New System.Windows.Forms.TextBox()
        Me.TXT_AsciiInOut_DecSepX = New System.Windows.Forms.TextBox()
        Me.TXT_AsciiInOut_MultiplikatorX = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TXT_YFrom = New System.Windows.Forms.TextBox()
        Me.TXT_YTo = New System.Windows.Forms.TextBox()
        Me.TXT_AsciiInOut_DecSepY = New System.Windows.Forms.TextBox()
        Me.TXT_AsciiInOut_MultiplikatorY = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TXT_ZFrom = New System.Windows.Forms.TextBox()
        Me.TXT_ZTo = New System.Windows.Forms.TextBox()
        Me.TXT_AsciiInOut_DecSepZ = New System.Windows.Forms.TextBox()
        Me.TXT_AsciiInOut_MultiplikatorZ = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TXT_DescFrom = New System.Windows.Forms.TextBox()
        Me.TXT_DescTo = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TXT_CodeFrom = New System.Windows.Forms.TextBox()
        Me.TXT_CodeTo = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TXT_KGNrFrom = New System.Windows.Forms.TextBox()
        Me.TXT_KGNrTo = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TXT_VHWFrom = New System.Windows.Forms.TextBox()
        Me.TXT_VHWTo = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TXT_IndFrom = New System.Windows.Forms.TextBox()
        Me.TXT_IndTo = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TXT_LCodeFrom = New System.Windows.Forms.TextBox()
        Me.TXT_LCodeTo = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TXT_AsciiPntDatumFrom = New System.Windows.Forms.TextBox()
        Me.TXT_AsciiPntDatumTo = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TXT_AsciiPntLayerNameFrom = New System.Windows.Forms.TextBox()
        Me.TXT_AsciiPntLayerNameTo = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TXT_AsciiInOut_DecPlacesCoordiantes = New System.Windows.Forms.TextBox()
        Me.TXT_AsciiInOut_RemovableLeadingChars = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TXT_AsciiInOut_DecPlacesHeight = New System.Windows.Forms.TextBox()
        Me.CHK_AsciiPntImport_IsCSV = New System.Windows.Forms.CheckBox()
        Me.TXT_AsciiPntImport_CsvSeparator = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TXT_AsciiInOut_FormatName = New System.Windows.Forms.TextBox()
        Me.CMD_AsciiInOut_FormatSave = New System.Windows.Forms.Button()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TXT_AsciiImport_DefaultSymbolName = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TXT_AsciiImport_DefaultLayerName = New System.Windows.Forms.TextBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.COMB_LayerSourceToUseForImport = New System.Windows.Forms.ComboBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.CHK_AsciiImport_ToCombinedLayer = New System.Windows.Forms.CheckBox()
        Me.COMB_AsciiImport_LayerFieldName = New System.Windows.Forms.ComboBox()
        Me.CHK_AsciiImport_UseBlockNameFromList = New System.Windows.Forms.CheckBox()
        Me.PAN_AsciiImport_UseBlockNameFromList = New System.Windows.Forms.Panel()
        Me.COMB_AsciiImport_UseBlockNameFromList = New System.Windows.Forms.ComboBox()
        Me.CHK_AsciiIn_ExcludeNoPNR = New System.Windows.Forms.CheckBox()
        Me.CMD_AsciiFile_Import = New System.Windows.Forms.Button()
        Me.CMD_Filter = New System.Windows.Forms.Button()
        Me.CHK_AsciiOut_ExcludeNoPNR = New System.Windows.Forms.CheckBox()
        Me.CHK_AsciiOut_WriteZ0as0 = New System.Windows.Forms.CheckBox()
        Me.CMD_AsciiFile_Export = New System.Windows.Forms.Button()
        Me.CMD_AcadPnts_to_HMapSymb = New System.Windows.Forms.Button()
        Me.TTMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.FDLG_AsciiFile_Select = New System.Windows.Forms.OpenFileDialog()
        Me.PAN_DistTop.SuspendLayout()
        Me.PAN_Main.SuspendLayout()
        Me.PAN_AsciiInOut_File.SuspendLayout()
        Me.PAN_AsciiInOut_Format.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PAN_Dist01.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.PAN_AsciiImport_UseBlockNameFromList.SuspendLayout()
        Me.SuspendLayout()
        '
        'PAN_DistTop
        '
        Me.PAN_DistTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_DistTop.Size = New System.Drawing.Size(366, 4)
        Me.PAN_DistTop.Name = "PAN_DistTop"
        '
        'PAN_Main
        '
        Me.PAN_Main.Controls.Add(Me.Panel6)
        Me.PAN_Main.Controls.Add(Me.PAN_AsciiInOut_Format)
        Me.PAN_Main.Controls.Add(Me.PAN_AsciiInOut_File)
        Me.PAN_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_Main.AutoScroll = True
        Me.PAN_Main.Name = "PAN_Main"
        '
        'PAN_AsciiInOut_File
        '
        Me.PAN_AsciiInOut_File.Controls.Add(Me.CMD_AsciiFile_Select)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.TXT_AsciiFile_Name)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.Label5)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.L_AsciiInOut_File)
        Me.PAN_AsciiInOut_File.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_AsciiInOut_File.Size = New System.Drawing.Size(366, 52)
        Me.PAN_AsciiInOut_File.Name = "PAN_AsciiInOut_File"
        '
        'L_AsciiInOut_File
        '
        Me.L_AsciiInOut_File.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.L_AsciiInOut_File.BackColor = System.Drawing.Color.LightSteelBlue
        Me.L_AsciiInOut_File.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.L_AsciiInOut_File.Location = New System.Drawing.Point(4, 2)
        Me.L_AsciiInOut_File.Size = New System.Drawing.Size(336, 16)
        Me.L_AsciiInOut_File.Name = "L_AsciiInOut_File"
        Me.L_AsciiInOut_File.Text = "ASCII-Datei"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(4, 26)
        Me.Label5.Size = New System.Drawing.Size(40, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Datei:"
        '
        'TXT_AsciiFile_Name
        '
        Me.TXT_AsciiFile_Name.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_AsciiFile_Name.Location = New System.Drawing.Point(48, 23)
        Me.TXT_AsciiFile_Name.Size = New System.Drawing.Size(258, 20)
        Me.TXT_AsciiFile_Name.Name = "TXT_AsciiFile_Name"
        Me.TXT_AsciiFile_Name.TabIndex = 0
        Me.TTMain.SetToolTip(Me.TXT_AsciiFile_Name, "ASCII-Datei für Import/Export")
        '
        'CMD_AsciiFile_Select
        '
        Me.CMD_AsciiFile_Select.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AsciiFile_Select.Location = New System.Drawing.Point(312, 22)
        Me.CMD_AsciiFile_Select.Size = New System.Drawing.Size(28, 22)
        Me.CMD_AsciiFile_Select.Name = "CMD_AsciiFile_Select"
        Me.CMD_AsciiFile_Select.TabIndex = 1
        Me.CMD_AsciiFile_Select.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AsciiFile_Select.Text = "..."
        Me.TTMain.SetToolTip(Me.CMD_AsciiFile_Select, "ASCII-Datei wählen")
        '
        'PAN_AsciiInOut_Format
        '
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.CMD_AsciiInOut_FormatSave)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_FormatName)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label15)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiPntImport_CsvSeparator)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.CHK_AsciiPntImport_IsCSV)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_DecPlacesHeight)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label18)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_RemovableLeadingChars)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_DecPlacesCoordiantes)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label17)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiPntLayerNameTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiPntLayerNameFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label20)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiPntDatumTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiPntDatumFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label21)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_LCodeTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_LCodeFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label14)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_IndTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_IndFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label13)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_VHWTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_VHWFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label12)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_KGNrTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_KGNrFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label11)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_CodeTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_CodeFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label10)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_DescTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_DescFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label9)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_MultiplikatorZ)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_DecSepZ)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_ZTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_ZFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label8)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_MultiplikatorY)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_DecSepY)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_YTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_YFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label7)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_MultiplikatorX)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_DecSepX)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_XTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_XFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label6)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_PNrTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_PNrFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label2)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label4)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label3)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.PAN_Dist01)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Panel1)
        Me.PAN_AsciiInOut_Format.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_AsciiInOut_Format.Size = New System.Drawing.Size(366, 392)
        Me.PAN_AsciiInOut_Format.Name = "PAN_AsciiInOut_Format"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.COMB_AsciiInOut_FileFormat)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Size = New System.Drawing.Size(340, 26)
        Me.Panel1.Name = "Panel1"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 5)
        Me.Label1.Size = New System.Drawing.Size(60, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Format:"
        '
        'COMB_AsciiInOut_FileFormat
        '
        Me.COMB_AsciiInOut_FileFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_AsciiInOut_FileFormat.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COMB_AsciiInOut_FileFormat.Location = New System.Drawing.Point(66, 2)
        Me.COMB_AsciiInOut_FileFormat.Size = New System.Drawing.Size(274, 21)
        Me.COMB_AsciiInOut_FileFormat.Name = "COMB_AsciiInOut_FileFormat"
        Me.COMB_AsciiInOut_FileFormat.TabIndex = 2
        Me.TTMain.SetToolTip(Me.COMB_AsciiInOut_FileFormat, "Formate aus AsciiFormats.dat")
        '
        'PAN_Dist01
        '
        Me.PAN_Dist01.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_Dist01.Location = New System.Drawing.Point(0, 26)
        Me.PAN_Dist01.Size = New System.Drawing.Size(340, 4)
        Me.PAN_Dist01.Name = "PAN_Dist01"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(90, 32)
        Me.Label3.Size = New System.Drawing.Size(50, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "von"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(144, 32)
        Me.Label4.Size = New System.Drawing.Size(50, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "bis"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(4, 53)
        Me.Label2.Size = New System.Drawing.Size(84, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Punktnummer"
        '
        'TXT_PNrFrom
        '
        Me.TXT_PNrFrom.Location = New System.Drawing.Point(90, 50)
        Me.TXT_PNrFrom.Size = New System.Drawing.Size(50, 20)
        Me.TXT_PNrFrom.Name = "TXT_PNrFrom"
        Me.TXT_PNrFrom.TabIndex = 3
        Me.TTMain.SetToolTip(Me.TXT_PNrFrom, "Spalte von (CSV: Feldnummer, 0 = nicht vorhanden)")
        '
        'TXT_PNrTo
        '
        Me.TXT_PNrTo.Location = New System.Drawing.Point(144, 50)
        Me.TXT_PNrTo.Size = New System.Drawing.Size(50, 20)
        Me.TXT_PNrTo.Name = "TXT_PNrTo"
        Me.TXT_PNrTo.TabIndex = 4
        Me.TTMain.SetToolTip(Me.TXT_PNrTo, "Spalte bis (nur bei fester Spaltenbreite)")
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(4, 76)
        Me.Label6.Size = New System.Drawing.Size(84, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "X (Rechtswert)"
        '
        'TXT_XFrom
        '
        Me.TXT_XFrom.Location = New System.Drawing.Point(90, 73)
        Me.TXT_XFrom.Size = New System.Drawing.Size(50, 20)
        Me.TXT_XFrom.Name = "TXT_XFrom"
        Me.TXT_XFrom.TabIndex = 5
        Me.TTMain.SetToolTip(Me.TXT_XFrom, "Spalte von (CSV: Feldnummer, 0 = nicht vorhanden)")
        '
        'TXT_XTo
        '
        Me.TXT_XTo.Location = New System.Drawing.Point(144, 73)
        Me.TXT_XTo.Size = New System.Drawing.Size(50, 20)
        Me.TXT_XTo.Name = "TXT_XTo"
        Me.TXT_XTo.TabIndex = 6
        Me.TTMain.SetToolTip(Me.TXT_XTo, "Spalte bis (nur bei fester Spaltenbreite)")
        '
        'TXT_AsciiInOut_DecSepX
        '
        Me.TXT_AsciiInOut_DecSepX.Location = New System.Drawing.Point(198, 73)
        Me.TXT_AsciiInOut_DecSepX.Size = New System.Drawing.Size(30, 20)
        Me.TXT_AsciiInOut_DecSepX.Name = "TXT_AsciiInOut_DecSepX"
        Me.TXT_AsciiInOut_DecSepX.TabIndex = 7
        Me.TTMain.SetToolTip(Me.TXT_AsciiInOut_DecSepX, "Dezimaltrennzeichen X")
        '
        'TXT_AsciiInOut_MultiplikatorX
        '
        Me.TXT_AsciiInOut_MultiplikatorX.Location = New System.Drawing.Point(232, 73)
        Me.TXT_AsciiInOut_MultiplikatorX.Size = New System.Drawing.Size(60, 20)
        Me.TXT_AsciiInOut_MultiplikatorX.Name = "TXT_AsciiInOut_MultiplikatorX"
        Me.TXT_AsciiInOut_MultiplikatorX.TabIndex = 8
        Me.TTMain.SetToolTip(Me.TXT_AsciiInOut_MultiplikatorX, "Multiplikator X (z.B. 0.001 für mm)")
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(4, 99)
        Me.Label7.Size = New System.Drawing.Size(84, 16)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Y (Hochwert)"
        '
        'TXT_YFrom
        '
        Me.TXT_YFrom.Location = New System.Drawing.Point(90, 96)
        Me.TXT_YFrom.Size = New System.Drawing.Size(50, 20)
        Me.TXT_YFrom.Name = "TXT_YFrom"
        Me.TXT_YFrom.TabIndex = 9
        Me.TTMain.SetToolTip(Me.TXT_YFrom, "Spalte von (CSV: Feldnummer, 0 = nicht vorhanden)")
        '
        'TXT_YTo
        '
        Me.TXT_YTo.Location = New System.Drawing.Point(144, 96)
        Me.TXT_YTo.Size = New System.Drawing.Size(50, 20)
        Me.TXT_YTo.Name = "TXT_YTo"
        Me.TXT_YTo.TabIndex = 10
        Me.TTMain.SetToolTip(Me.TXT_YTo, "Spalte bis (nur bei fester Spaltenbreite)")
        '
        'TXT_AsciiInOut_DecSepY
        '
        Me.TXT_AsciiInOut_DecSepY.Location = New System.Drawing.Point(198, 96)
        Me.TXT_AsciiInOut_DecSepY.Size = New System.Drawing.Size(30, 20)
        Me.TXT_AsciiInOut_DecSepY.Name = "TXT_AsciiInOut_DecSepY"
        Me.TXT_AsciiInOut_DecSepY.TabIndex = 11
        Me.TTMain.SetToolTip(Me.TXT_AsciiInOut_DecSepY, "Dezimaltrennzeichen Y")
        '
        'TXT_AsciiInOut_MultiplikatorY
        '
        Me.TXT_AsciiInOut_MultiplikatorY.Location = New System.Drawing.Point(232, 96)
        Me.TXT_AsciiInOut_MultiplikatorY.Size = New System.Drawing.Size(60, 20)
        Me.TXT_AsciiInOut_MultiplikatorY.Name = "TXT_AsciiInOut_MultiplikatorY"
        Me.TXT_AsciiInOut_MultiplikatorY.TabIndex = 12
        Me.TTMain.SetToolTip(Me.TXT_AsciiInOut_MultiplikatorY, "Multiplikator Y (z.B. 0.001 für mm)")
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(4, 122)
        Me.Label8.Size = New System.Drawing.Size(84, 16)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "Z (Höhe)"
        '
        'TXT_ZFrom
        '
        Me.TXT_ZFrom.Location = New System.Drawing.Point(90, 119)
        Me.TXT_ZFrom.Size = New System.Drawing.Size(50, 20)
        Me.TXT_ZFrom.Name = "TXT_ZFrom"
        Me.TXT_ZFrom.TabIndex = 13
        Me.TTMain.SetToolTip(Me.TXT_ZFrom, "Spalte von (CSV: Feldnummer, 0 = nicht vorhanden)")
        '
        'TXT_ZTo
        '
        Me.TXT_ZTo.Location = New System.Drawing.Point(144, 119)
        Me.TXT_ZTo.Size = New System.Drawing.Size(50, 20)
        Me.TXT_ZTo.Name = "TXT_ZTo"
        Me.TXT_ZTo.TabIndex = 14
        Me.TTMain.SetToolTip(Me.TXT_ZTo, "Spalte bis (nur bei fester Spaltenbreite)")
        '
        'TXT_AsciiInOut_DecSepZ
        '
        Me.TXT_AsciiInOut_DecSepZ.Location = New System.Drawing.Point(198, 119)
        Me.TXT_AsciiInOut_DecSepZ.Size = New System.Drawing.Size(30, 20)
        Me.TXT_AsciiInOut_DecSepZ.Name = "TXT_AsciiInOut_DecSepZ"
        Me.TXT_AsciiInOut_DecSepZ.TabIndex = 15
        Me.TTMain.SetToolTip(Me.TXT_AsciiInOut_DecSepZ, "Dezimaltrennzeichen Z")
        '
        'TXT_AsciiInOut_MultiplikatorZ
        '
        Me.TXT_AsciiInOut_MultiplikatorZ.Location = New System.Drawing.Point(232, 119)
        Me.TXT_AsciiInOut_MultiplikatorZ.Size = New System.Drawing.Size(60, 20)
        Me.TXT_AsciiInOut_MultiplikatorZ.Name = "TXT_AsciiInOut_MultiplikatorZ"
        Me.TXT_AsciiInOut_MultiplikatorZ.TabIndex = 16
        Me.TTMain.SetToolTip(Me.TXT_AsciiInOut_MultiplikatorZ, "Multiplikator Z (z.B. 0.001 für mm)")
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(4, 145)
        Me.Label9.Size = New System.Drawing.Size(84, 16)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "Bezeichnung"
        '
        'TXT_DescFrom
        '
        Me.TXT_DescFrom.Location = New System.Drawing.Point(90, 142)
        Me.TXT_DescFrom.Size = New System.Drawing.Size(50, 20)
        Me.TXT_DescFrom.Name = "TXT_DescFrom"
        Me.TXT_DescFrom.TabIndex = 17
        Me.TTMain.SetToolTip(Me.TXT_DescFrom, "Spalte von (CSV: Feldnummer, 0 = nicht vorhanden)")
        '
        'TXT_DescTo
        '
        Me.TXT_DescTo.Location = New System.Drawing.Point(144, 142)
        Me.TXT_DescTo.Size = New System.Drawing.Size(50, 20)
        Me.TXT_DescTo.Name = "TXT_DescTo"
        Me.TXT_DescTo.TabIndex = 18
        Me.TTMain.SetToolTip(Me.TXT_DescTo, "Spalte bis (nur bei fester Spaltenbreite)")
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(4, 168)
        Me.Label10.Size = New System.Drawing.Size(84, 16)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "Code"
        '
        'TXT_CodeFrom
        '
        Me.TXT_CodeFrom.Location = New System.Drawing.Point(90, 165)
        Me.TXT_CodeFrom.Size = New System.Drawing.Size(50, 20)
        Me.TXT_CodeFrom.Name = "TXT_CodeFrom"
        Me.TXT_CodeFrom.TabIndex = 19
        Me.TTMain.SetToolTip(Me.TXT_CodeFrom, "Spalte von (CSV: Feldnummer, 0 = nicht vorhanden)")
        '
        'TXT_CodeTo
        '
        Me.TXT_CodeTo.Location = New System.Drawing.Point(144, 165)
        Me.TXT_CodeTo.Size = New System.Drawing.Size(50, 20)
        Me.TXT_CodeTo.Name = "TXT_CodeTo"
        Me.TXT_CodeTo.TabIndex = 20
        Me.TTMain.SetToolTip(Me.TXT_CodeTo, "Spalte bis (nur bei fester Spaltenbreite)")
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(4, 191)
        Me.Label11.Size = New System.Drawing.Size(84, 16)
        Me.Label11.Name = "Label11"
        Me.Label11.Text = "KG-Nr."
        '
        'TXT_KGNrFrom
        '
        Me.TXT_KGNrFrom.Location = New System.Drawing.Point(90, 188)
        Me.TXT_KGNrFrom.Size = New System.Drawing.Size(50, 20)
        Me.TXT_KGNrFrom.Name = "TXT_KGNrFrom"
        Me.TXT_KGNrFrom.TabIndex = 21
        Me.TTMain.SetToolTip(Me.TXT_KGNrFrom, "Spalte von (CSV: Feldnummer, 0 = nicht vorhanden)")
        '
        'TXT_KGNrTo
        '
        Me.TXT_KGNrTo.Location = New System.Drawing.Point(144, 188)
        Me.TXT_KGNrTo.Size = New System.Drawing.Size(50, 20)
        Me.TXT_KGNrTo.Name = "TXT_KGNrTo"
        Me.TXT_KGNrTo.TabIndex = 22
        Me.TTMain.SetToolTip(Me.TXT_KGNrTo, "Spalte bis (nur bei fester Spaltenbreite)")
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(4, 214)
        Me.Label12.Size = New System.Drawing.Size(84, 16)
        Me.Label12.Name = "Label12"
        Me.Label12.Text = "VHW"
        '
        'TXT_VHWFrom
        '
        Me.TXT_VHWFrom.Location = New System.Drawing.Point(90, 211)
        Me.TXT_VHWFrom.Size = New System.Drawing.Size(50, 20)
        Me.TXT_VHWFrom.Name = "TXT_VHWFrom"
        Me.TXT_VHWFrom.TabIndex = 23
        Me.TTMain.SetToolTip(Me.TXT_VHWFrom, "Spalte von (CSV: Feldnummer, 0 = nicht vorhanden)")
        '
        'TXT_VHWTo
        '
        Me.TXT_VHWTo.Location = New System.Drawing.Point(144, 211)
        Me.TXT_VHWTo.Size = New System.Drawing.Size(50, 20)
        Me.TXT_VHWTo.Name = "TXT_VHWTo"
        Me.TXT_VHWTo.TabIndex = 24
        Me.TTMain.SetToolTip(Me.TXT_VHWTo, "Spalte bis (nur bei fester Spaltenbreite)")
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(4, 237)
        Me.Label13.Size = New System.Drawing.Size(84, 16)
        Me.Label13.Name = "Label13"
        Me.Label13.Text = "Index"
        '
        'TXT_IndFrom
        '
        Me.TXT_IndFrom.Location = New System.Drawing.Point(90, 234)
        Me.TXT_IndFrom.Size = New System.Drawing.Size(50, 20)
        Me.TXT_IndFrom.Name = "TXT_IndFrom"
        Me.TXT_IndFrom.TabIndex = 25
        Me.TTMain.SetToolTip(Me.TXT_IndFrom, "Spalte von (CSV: Feldnummer, 0 = nicht vorhanden)")
        '
        'TXT_IndTo
        '
        Me.TXT_IndTo.Location = New System.Drawing.Point(144, 234)
        Me.TXT_IndTo.Size = New System.Drawing.Size(50, 20)
        Me.TXT_IndTo.Name = "TXT_IndTo"
        Me.TXT_IndTo.TabIndex = 26
        Me.TTMain.SetToolTip(Me.TXT_IndTo, "Spalte bis (nur bei fester Spaltenbreite)")
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(4, 260)
        Me.Label14.Size = New System.Drawing.Size(84, 16)
        Me.Label14.Name = "Label14"
        Me.Label14.Text = "Linien-Code"
        '
        'TXT_LCodeFrom
        '
        Me.TXT_LCodeFrom.Location = New System.Drawing.Point(90, 257)
        Me.TXT_LCodeFrom.Size = New System.Drawing.Size(50, 20)
        Me.TXT_LCodeFrom.Name = "TXT_LCodeFrom"
        Me.TXT_LCodeFrom.TabIndex = 27
        Me.TTMain.SetToolTip(Me.TXT_LCodeFrom, "Spalte von (CSV: Feldnummer, 0 = nicht vorhanden)")
        '
        'TXT_LCodeTo
        '
        Me.TXT_LCodeTo.Location = New System.Drawing.Point(144, 257)
        Me.TXT_LCodeTo.Size = New System.Drawing.Size(50, 20)
        Me.TXT_LCodeTo.Name = "TXT_LCodeTo"
        Me.TXT_LCodeTo.TabIndex = 28
        Me.TTMain.SetToolTip(Me.TXT_LCodeTo, "Spalte bis (nur bei fester Spaltenbreite)")
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(4, 283)
        Me.Label21.Size = New System.Drawing.Size(84, 16)
        Me.Label21.Name = "Label21"
        Me.Label21.Text = "Datum"
        '
        'TXT_AsciiPntDatumFrom
        '
        Me.TXT_AsciiPntDatumFrom.Location = New System.Drawing.Point(90, 280)
        Me.TXT_AsciiPntDatumFrom.Size = New System.Drawing.Size(50, 20)
        Me.TXT_AsciiPntDatumFrom.Name = "TXT_AsciiPntDatumFrom"
        Me.TXT_AsciiPntDatumFrom.TabIndex = 29
        Me.TTMain.SetToolTip(Me.TXT_AsciiPntDatumFrom, "Spalte von (CSV: Feldnummer, 0 = nicht vorhanden)")
        '
        'TXT_AsciiPntDatumTo
        '
        Me.TXT_AsciiPntDatumTo.Location = New System.Drawing.Point(144, 280)
        Me.TXT_AsciiPntDatumTo.Size = New System.Drawing.Size(50, 20)
        Me.TXT_AsciiPntDatumTo.Name = "TXT_AsciiPntDatumTo"
        Me.TXT_AsciiPntDatumTo.TabIndex = 30
        Me.TTMain.SetToolTip(Me.TXT_AsciiPntDatumTo, "Spalte bis (nur bei fester Spaltenbreite)")
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(4, 306)
        Me.Label20.Size = New System.Drawing.Size(84, 16)
        Me.Label20.Name = "Label20"
        Me.Label20.Text = "Layername"
        '
        'TXT_AsciiPntLayerNameFrom
        '
        Me.TXT_AsciiPntLayerNameFrom.Location = New System.Drawing.Point(90, 303)
        Me.TXT_AsciiPntLayerNameFrom.Size = New System.Drawing.Size(50, 20)
        Me.TXT_AsciiPntLayerNameFrom.Name = "TXT_AsciiPntLayerNameFrom"
        Me.TXT_AsciiPntLayerNameFrom.TabIndex = 31
        Me.TTMain.SetToolTip(Me.TXT_AsciiPntLayerNameFrom, "Spalte von (CSV: Feldnummer, 0 = nicht vorhanden)")
        '
        'TXT_AsciiPntLayerNameTo
        '
        Me.TXT_AsciiPntLayerNameTo.Location = New System.Drawing.Point(144, 303)
        Me.TXT_AsciiPntLayerNameTo.Size = New System.Drawing.Size(50, 20)
        Me.TXT_AsciiPntLayerNameTo.Name = "TXT_AsciiPntLayerNameTo"
        Me.TXT_AsciiPntLayerNameTo.TabIndex = 32
        Me.TTMain.SetToolTip(Me.TXT_AsciiPntLayerNameTo, "Spalte bis (nur bei fester Spaltenbreite)")
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(4, 329)
        Me.Label17.Size = New System.Drawing.Size(140, 16)
        Me.Label17.Name = "Label17"
        Me.Label17.Text = "Dezimalstellen Koord.:"
        '
        'TXT_AsciiInOut_DecPlacesCoordiantes
        '
        Me.TXT_AsciiInOut_DecPlacesCoordiantes.Location = New System.Drawing.Point(144, 326)
        Me.TXT_AsciiInOut_DecPlacesCoordiantes.Size = New System.Drawing.Size(50, 20)
        Me.TXT_AsciiInOut_DecPlacesCoordiantes.Name = "TXT_AsciiInOut_DecPlacesCoordiantes"
        Me.TXT_AsciiInOut_DecPlacesCoordiantes.TabIndex = 33
        Me.TTMain.SetToolTip(Me.TXT_AsciiInOut_DecPlacesCoordiantes, "Dezimalstellen der Koordinaten (Export)")
        '
        'TXT_AsciiInOut_RemovableLeadingChars
        '
        Me.TXT_AsciiInOut_RemovableLeadingChars.Location = New System.Drawing.Point(232, 326)
        Me.TXT_AsciiInOut_RemovableLeadingChars.Size = New System.Drawing.Size(60, 20)
        Me.TXT_AsciiInOut_RemovableLeadingChars.Name = "TXT_AsciiInOut_RemovableLeadingChars"
        Me.TXT_AsciiInOut_RemovableLeadingChars.TabIndex = 34
        Me.TTMain.SetToolTip(Me.TXT_AsciiInOut_RemovableLeadingChars, "Zeichen, die am Zeilenanfang entfernt werden")
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(4, 352)
        Me.Label18.Size = New System.Drawing.Size(140, 16)
        Me.Label18.Name = "Label18"
        Me.Label18.Text = "Dezimalstellen Höhe:"
        '
        'TXT_AsciiInOut_DecPlacesHeight
        '
        Me.TXT_AsciiInOut_DecPlacesHeight.Location = New System.Drawing.Point(144, 349)
        Me.TXT_AsciiInOut_DecPlacesHeight.Size = New System.Drawing.Size(50, 20)
        Me.TXT_AsciiInOut_DecPlacesHeight.Name = "TXT_AsciiInOut_DecPlacesHeight"
        Me.TXT_AsciiInOut_DecPlacesHeight.TabIndex = 35
        Me.TTMain.SetToolTip(Me.TXT_AsciiInOut_DecPlacesHeight, "Dezimalstellen der Höhe (Export)")
        '
        'CHK_AsciiPntImport_IsCSV
        '
        Me.CHK_AsciiPntImport_IsCSV.Location = New System.Drawing.Point(198, 349)
        Me.CHK_AsciiPntImport_IsCSV.Size = New System.Drawing.Size(60, 20)
        Me.CHK_AsciiPntImport_IsCSV.Name = "CHK_AsciiPntImport_IsCSV"
        Me.CHK_AsciiPntImport_IsCSV.TabIndex = 36
        Me.CHK_AsciiPntImport_IsCSV.Text = "CSV"
        Me.TTMain.SetToolTip(Me.CHK_AsciiPntImport_IsCSV, "Felder durch Trennzeichen getrennt (statt fester Spalten)")
        '
        'TXT_AsciiPntImport_CsvSeparator
        '
        Me.TXT_AsciiPntImport_CsvSeparator.Location = New System.Drawing.Point(262, 349)
        Me.TXT_AsciiPntImport_CsvSeparator.Size = New System.Drawing.Size(30, 20)
        Me.TXT_AsciiPntImport_CsvSeparator.Name = "TXT_AsciiPntImport_CsvSeparator"
        Me.TXT_AsciiPntImport_CsvSeparator.TabIndex = 37
        Me.TTMain.SetToolTip(Me.TXT_AsciiPntImport_CsvSeparator, "CSV-Trennzeichen (TAB für Tabulator)")
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(4, 378)
        Me.Label15.Size = New System.Drawing.Size(84, 16)
        Me.Label15.Name = "Label15"
        Me.Label15.Text = "Formatname:"
        '
        'TXT_AsciiInOut_FormatName
        '
        Me.TXT_AsciiInOut_FormatName.Location = New System.Drawing.Point(90, 375)
        Me.TXT_AsciiInOut_FormatName.Size = New System.Drawing.Size(138, 20)
        Me.TXT_AsciiInOut_FormatName.Name = "TXT_AsciiInOut_FormatName"
        Me.TXT_AsciiInOut_FormatName.TabIndex = 38
        Me.TTMain.SetToolTip(Me.TXT_AsciiInOut_FormatName, "Name, unter dem das Format gespeichert wird")
        '
        'CMD_AsciiInOut_FormatSave
        '
        Me.CMD_AsciiInOut_FormatSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AsciiInOut_FormatSave.Location = New System.Drawing.Point(232, 374)
        Me.CMD_AsciiInOut_FormatSave.Size = New System.Drawing.Size(80, 22)
        Me.CMD_AsciiInOut_FormatSave.Name = "CMD_AsciiInOut_FormatSave"
        Me.CMD_AsciiInOut_FormatSave.TabIndex = 39
        Me.CMD_AsciiInOut_FormatSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AsciiInOut_FormatSave.Text = "Speichern"
        Me.TTMain.SetToolTip(Me.CMD_AsciiInOut_FormatSave, "Format unter dem Namen in AsciiFormats.dat speichern")
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.CMD_AcadPnts_to_HMapSymb)
        Me.Panel6.Controls.Add(Me.CMD_AsciiFile_Export)
        Me.Panel6.Controls.Add(Me.CHK_AsciiOut_WriteZ0as0)
        Me.Panel6.Controls.Add(Me.CHK_AsciiOut_ExcludeNoPNR)
        Me.Panel6.Controls.Add(Me.CMD_Filter)
        Me.Panel6.Controls.Add(Me.CMD_AsciiFile_Import)
        Me.Panel6.Controls.Add(Me.CHK_AsciiIn_ExcludeNoPNR)
        Me.Panel6.Controls.Add(Me.PAN_AsciiImport_UseBlockNameFromList)
        Me.Panel6.Controls.Add(Me.CHK_AsciiImport_UseBlockNameFromList)
        Me.Panel6.Controls.Add(Me.Panel2)
        Me.Panel6.Controls.Add(Me.Panel3)
        Me.Panel6.Controls.Add(Me.TXT_AsciiImport_DefaultLayerName)
        Me.Panel6.Controls.Add(Me.Label19)
        Me.Panel6.Controls.Add(Me.TXT_AsciiImport_DefaultSymbolName)
        Me.Panel6.Controls.Add(Me.Label16)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Size = New System.Drawing.Size(366, 262)
        Me.Panel6.Name = "Panel6"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(4, 5)
        Me.Label16.Size = New System.Drawing.Size(100, 16)
        Me.Label16.Name = "Label16"
        Me.Label16.Text = "Standardsymbol:"
        '
        'TXT_AsciiImport_DefaultSymbolName
        '
        Me.TXT_AsciiImport_DefaultSymbolName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_AsciiImport_DefaultSymbolName.Location = New System.Drawing.Point(106, 2)
        Me.TXT_AsciiImport_DefaultSymbolName.Size = New System.Drawing.Size(234, 20)
        Me.TXT_AsciiImport_DefaultSymbolName.Name = "TXT_AsciiImport_DefaultSymbolName"
        Me.TXT_AsciiImport_DefaultSymbolName.TabIndex = 40
        Me.TTMain.SetToolTip(Me.TXT_AsciiImport_DefaultSymbolName, "Symbol für Punkte ohne Symbol aus Code-Liste")
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(4, 28)
        Me.Label19.Size = New System.Drawing.Size(100, 16)
        Me.Label19.Name = "Label19"
        Me.Label19.Text = "Standardlayer:"
        '
        'TXT_AsciiImport_DefaultLayerName
        '
        Me.TXT_AsciiImport_DefaultLayerName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_AsciiImport_DefaultLayerName.Location = New System.Drawing.Point(106, 25)
        Me.TXT_AsciiImport_DefaultLayerName.Size = New System.Drawing.Size(234, 20)
        Me.TXT_AsciiImport_DefaultLayerName.Name = "TXT_AsciiImport_DefaultLayerName"
        Me.TXT_AsciiImport_DefaultLayerName.TabIndex = 41
        Me.TTMain.SetToolTip(Me.TXT_AsciiImport_DefaultLayerName, "Layer der importierten Punkte")
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.COMB_LayerSourceToUseForImport)
        Me.Panel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.Location = New System.Drawing.Point(0, 48)
        Me.Panel3.Size = New System.Drawing.Size(340, 24)
        Me.Panel3.Name = "Panel3"
        '
        'COMB_LayerSourceToUseForImport
        '
        Me.COMB_LayerSourceToUseForImport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_LayerSourceToUseForImport.Items.AddRange(New Object() {"Standardlayer", "Layer aus Punktfeld", "Layer aus Datei (Spalte Layername)", "Layer aus Code-Liste"})
        Me.COMB_LayerSourceToUseForImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COMB_LayerSourceToUseForImport.Location = New System.Drawing.Point(106, 1)
        Me.COMB_LayerSourceToUseForImport.Size = New System.Drawing.Size(234, 21)
        Me.COMB_LayerSourceToUseForImport.Name = "COMB_LayerSourceToUseForImport"
        Me.COMB_LayerSourceToUseForImport.TabIndex = 42
        Me.TTMain.SetToolTip(Me.COMB_LayerSourceToUseForImport, "Herkunft des Layers beim Import")
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.COMB_AsciiImport_LayerFieldName)
        Me.Panel2.Controls.Add(Me.CHK_AsciiImport_ToCombinedLayer)
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Location = New System.Drawing.Point(0, 72)
        Me.Panel2.Size = New System.Drawing.Size(340, 24)
        Me.Panel2.Name = "Panel2"
        '
        'CHK_AsciiImport_ToCombinedLayer
        '
        Me.CHK_AsciiImport_ToCombinedLayer.Location = New System.Drawing.Point(4, 2)
        Me.CHK_AsciiImport_ToCombinedLayer.Size = New System.Drawing.Size(100, 20)
        Me.CHK_AsciiImport_ToCombinedLayer.Name = "CHK_AsciiImport_ToCombinedLayer"
        Me.CHK_AsciiImport_ToCombinedLayer.TabIndex = 43
        Me.CHK_AsciiImport_ToCombinedLayer.Text = "kombiniert"
        Me.TTMain.SetToolTip(Me.CHK_AsciiImport_ToCombinedLayer, "Layer = Standardlayer + ""_"" + Wert des Punktfelds")
        '
        'COMB_AsciiImport_LayerFieldName
        '
        Me.COMB_AsciiImport_LayerFieldName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_AsciiImport_LayerFieldName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COMB_AsciiImport_LayerFieldName.Location = New System.Drawing.Point(106, 1)
        Me.COMB_AsciiImport_LayerFieldName.Size = New System.Drawing.Size(234, 21)
        Me.COMB_AsciiImport_LayerFieldName.Name = "COMB_AsciiImport_LayerFieldName"
        Me.COMB_AsciiImport_LayerFieldName.TabIndex = 44
        Me.TTMain.SetToolTip(Me.COMB_AsciiImport_LayerFieldName, "Punktfeld, das den Layer liefert")
        '
        'CHK_AsciiImport_UseBlockNameFromList
        '
        Me.CHK_AsciiImport_UseBlockNameFromList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_AsciiImport_UseBlockNameFromList.Location = New System.Drawing.Point(4, 98)
        Me.CHK_AsciiImport_UseBlockNameFromList.Size = New System.Drawing.Size(336, 20)
        Me.CHK_AsciiImport_UseBlockNameFromList.Name = "CHK_AsciiImport_UseBlockNameFromList"
        Me.CHK_AsciiImport_UseBlockNameFromList.TabIndex = 45
        Me.CHK_AsciiImport_UseBlockNameFromList.Text = "Symbolnamen aus Code-Liste"
        Me.TTMain.SetToolTip(Me.CHK_AsciiImport_UseBlockNameFromList, "Symbol (und Layer) je Code aus der Code-Liste")
        '
        'PAN_AsciiImport_UseBlockNameFromList
        '
        Me.PAN_AsciiImport_UseBlockNameFromList.Controls.Add(Me.COMB_AsciiImport_UseBlockNameFromList)
        Me.PAN_AsciiImport_UseBlockNameFromList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_AsciiImport_UseBlockNameFromList.Location = New System.Drawing.Point(0, 120)
        Me.PAN_AsciiImport_UseBlockNameFromList.Size = New System.Drawing.Size(340, 24)
        Me.PAN_AsciiImport_UseBlockNameFromList.Name = "PAN_AsciiImport_UseBlockNameFromList"
        '
        'COMB_AsciiImport_UseBlockNameFromList
        '
        Me.COMB_AsciiImport_UseBlockNameFromList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_AsciiImport_UseBlockNameFromList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COMB_AsciiImport_UseBlockNameFromList.Location = New System.Drawing.Point(106, 1)
        Me.COMB_AsciiImport_UseBlockNameFromList.Size = New System.Drawing.Size(234, 21)
        Me.COMB_AsciiImport_UseBlockNameFromList.Name = "COMB_AsciiImport_UseBlockNameFromList"
        Me.COMB_AsciiImport_UseBlockNameFromList.TabIndex = 46
        Me.TTMain.SetToolTip(Me.COMB_AsciiImport_UseBlockNameFromList, "Code-Liste (HMapNET\HMapCodeLists)")
        '
        'CHK_AsciiIn_ExcludeNoPNR
        '
        Me.CHK_AsciiIn_ExcludeNoPNR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_AsciiIn_ExcludeNoPNR.Location = New System.Drawing.Point(4, 146)
        Me.CHK_AsciiIn_ExcludeNoPNR.Size = New System.Drawing.Size(336, 20)
        Me.CHK_AsciiIn_ExcludeNoPNR.Name = "CHK_AsciiIn_ExcludeNoPNR"
        Me.CHK_AsciiIn_ExcludeNoPNR.TabIndex = 47
        Me.CHK_AsciiIn_ExcludeNoPNR.Text = "Import: Punkte ohne Punktnummer auslassen"
        '
        'CMD_AsciiFile_Import
        '
        Me.CMD_AsciiFile_Import.Location = New System.Drawing.Point(4, 168)
        Me.CMD_AsciiFile_Import.Size = New System.Drawing.Size(172, 24)
        Me.CMD_AsciiFile_Import.Name = "CMD_AsciiFile_Import"
        Me.CMD_AsciiFile_Import.TabIndex = 48
        Me.CMD_AsciiFile_Import.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AsciiFile_Import.Text = "Import"
        Me.TTMain.SetToolTip(Me.CMD_AsciiFile_Import, "Punkte der Datei als HMap-Symbole einfügen")
        '
        'CMD_Filter
        '
        Me.CMD_Filter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_Filter.Location = New System.Drawing.Point(184, 168)
        Me.CMD_Filter.Size = New System.Drawing.Size(156, 24)
        Me.CMD_Filter.Name = "CMD_Filter"
        Me.CMD_Filter.TabIndex = 49
        Me.CMD_Filter.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Filter.Text = "Import gefiltert ..."
        Me.TTMain.SetToolTip(Me.CMD_Filter, "Nur Punkte mit passendem Code importieren")
        '
        'CHK_AsciiOut_ExcludeNoPNR
        '
        Me.CHK_AsciiOut_ExcludeNoPNR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_AsciiOut_ExcludeNoPNR.Location = New System.Drawing.Point(4, 196)
        Me.CHK_AsciiOut_ExcludeNoPNR.Size = New System.Drawing.Size(336, 20)
        Me.CHK_AsciiOut_ExcludeNoPNR.Name = "CHK_AsciiOut_ExcludeNoPNR"
        Me.CHK_AsciiOut_ExcludeNoPNR.TabIndex = 50
        Me.CHK_AsciiOut_ExcludeNoPNR.Text = "Export: Punkte ohne Punktnummer auslassen"
        '
        'CHK_AsciiOut_WriteZ0as0
        '
        Me.CHK_AsciiOut_WriteZ0as0.Location = New System.Drawing.Point(4, 216)
        Me.CHK_AsciiOut_WriteZ0as0.Size = New System.Drawing.Size(172, 20)
        Me.CHK_AsciiOut_WriteZ0as0.Name = "CHK_AsciiOut_WriteZ0as0"
        Me.CHK_AsciiOut_WriteZ0as0.TabIndex = 51
        Me.CHK_AsciiOut_WriteZ0as0.Text = "Höhe 0 als 0 schreiben"
        Me.TTMain.SetToolTip(Me.CHK_AsciiOut_WriteZ0as0, "Sonst bleibt die Höhe von Punkten mit Z = 0 leer")
        '
        'CMD_AsciiFile_Export
        '
        Me.CMD_AsciiFile_Export.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AsciiFile_Export.Location = New System.Drawing.Point(184, 214)
        Me.CMD_AsciiFile_Export.Size = New System.Drawing.Size(156, 24)
        Me.CMD_AsciiFile_Export.Name = "CMD_AsciiFile_Export"
        Me.CMD_AsciiFile_Export.TabIndex = 52
        Me.CMD_AsciiFile_Export.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AsciiFile_Export.Text = "Export"
        Me.TTMain.SetToolTip(Me.CMD_AsciiFile_Export, "HMap-Punkte in die Datei schreiben")
        '
        'CMD_AcadPnts_to_HMapSymb
        '
        Me.CMD_AcadPnts_to_HMapSymb.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AcadPnts_to_HMapSymb.Location = New System.Drawing.Point(4, 240)
        Me.CMD_AcadPnts_to_HMapSymb.Size = New System.Drawing.Size(336, 20)
        Me.CMD_AcadPnts_to_HMapSymb.Name = "CMD_AcadPnts_to_HMapSymb"
        Me.CMD_AcadPnts_to_HMapSymb.TabIndex = 53
        Me.CMD_AcadPnts_to_HMapSymb.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadPnts_to_HMapSymb.Text = "AutoCAD-Punkte → HMap-Symbole"
        Me.TTMain.SetToolTip(Me.CMD_AcadPnts_to_HMapSymb, "Gewählte AutoCAD-Punkte durch das Standardsymbol ersetzen")
        '
        'FDLG_AsciiFile_Select
        '
        Me.FDLG_AsciiFile_Select.CheckFileExists = False
        Me.FDLG_AsciiFile_Select.Filter = "ASCII-Dateien (*.txt;*.asc;*.csv;*.dat)|*.txt;*.asc;*.csv;*.dat|Alle Dateien (*.*)|*.*"
        Me.FDLG_AsciiFile_Select.Title = "ASCII-Datei wählen"
        '
        'UC_HMapAsciiInOut
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PAN_Main)
        Me.Controls.Add(Me.PAN_DistTop)
        Me.Name = "UC_HMapAsciiInOut"
        Me.Size = New System.Drawing.Size(366, 720)
        Me.PAN_AsciiImport_UseBlockNameFromList.ResumeLayout(False)
        Me.PAN_AsciiImport_UseBlockNameFromList.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.PAN_Dist01.ResumeLayout(False)
        Me.PAN_Dist01.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PAN_AsciiInOut_Format.ResumeLayout(False)
        Me.PAN_AsciiInOut_Format.PerformLayout()
        Me.PAN_AsciiInOut_File.ResumeLayout(False)
        Me.PAN_AsciiInOut_File.PerformLayout()
        Me.PAN_Main.ResumeLayout(False)
        Me.PAN_Main.PerformLayout()
        Me.PAN_DistTop.ResumeLayout(False)
        Me.PAN_DistTop.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
