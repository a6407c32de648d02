Partial Class UC_HMapMainUI
    Inherits System.Windows.Forms.UserControl

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart3()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UC_HMapMainUI))
        '
        'Panel16
        '
        Me.Panel16.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel16.Controls.Add(Me.Label19)
        Me.Panel16.Controls.Add(Me.CMD_HMapCivilObj_LaengenschnittStyleImport)
        Me.Panel16.Controls.Add(Me.Panel17)
        Me.Panel16.Controls.Add(Me.CMD_HMapCivilObj_ProfileCreate)
        Me.Panel16.Location = New System.Drawing.Point(2, 31)
        Me.Panel16.Name = "Panel16"
        Me.Panel16.Size = New System.Drawing.Size(387, 23)
        Me.Panel16.TabIndex = 1
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(0, 5)
        Me.Label19.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(77, 13)
        Me.Label19.TabIndex = 25
        Me.Label19.Text = "Längenschnitt:"
        '
        'CMD_HMapCivilObj_LaengenschnittStyleImport
        '
        Me.CMD_HMapCivilObj_LaengenschnittStyleImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_HMapCivilObj_LaengenschnittStyleImport.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_HMapCivilObj_LaengenschnittStyleImport.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_HMapCivilObj_LaengenschnittStyleImport.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_HMapCivilObj_LaengenschnittStyleImport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_HMapCivilObj_LaengenschnittStyleImport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_HMapCivilObj_LaengenschnittStyleImport.Image = CType(resources.GetObject("CMD_HMapCivilObj_LaengenschnittStyleImport.Image"), System.Drawing.Image)
        Me.CMD_HMapCivilObj_LaengenschnittStyleImport.Location = New System.Drawing.Point(362, 1)
        Me.CMD_HMapCivilObj_LaengenschnittStyleImport.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_HMapCivilObj_LaengenschnittStyleImport.Name = "CMD_HMapCivilObj_LaengenschnittStyleImport"
        Me.CMD_HMapCivilObj_LaengenschnittStyleImport.Size = New System.Drawing.Size(24, 20)
        Me.CMD_HMapCivilObj_LaengenschnittStyleImport.TabIndex = 24
        Me.TTMain.SetToolTip(Me.CMD_HMapCivilObj_LaengenschnittStyleImport, "Selektieren einer Vorlagen-Datei (DWG) und eines Stils, der in die" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "aktuelle Zeichnung zu importieren ist.")
        Me.CMD_HMapCivilObj_LaengenschnittStyleImport.UseVisualStyleBackColor = False
        '
        'Panel17
        '
        Me.Panel17.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel17.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel17.Controls.Add(Me.COMB_HMapCivilObj_ProfileStyle)
        Me.Panel17.Location = New System.Drawing.Point(104, 2)
        Me.Panel17.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.Panel17.Name = "Panel17"
        Me.Panel17.Size = New System.Drawing.Size(257, 19)
        Me.Panel17.TabIndex = 18
        Me.TTMain.SetToolTip(Me.Panel17, "Geländename für zu erstellende/zu modifizierende Gelände")
        '
        'COMB_HMapCivilObj_ProfileStyle
        '
        Me.COMB_HMapCivilObj_ProfileStyle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.COMB_HMapCivilObj_ProfileStyle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_HMapCivilObj_ProfileStyle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_HMapCivilObj_ProfileStyle.FormattingEnabled = True
        Me.COMB_HMapCivilObj_ProfileStyle.IntegralHeight = False
        Me.COMB_HMapCivilObj_ProfileStyle.ItemHeight = 13
        Me.COMB_HMapCivilObj_ProfileStyle.Location = New System.Drawing.Point(0, 0)
        Me.COMB_HMapCivilObj_ProfileStyle.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.COMB_HMapCivilObj_ProfileStyle.Name = "COMB_HMapCivilObj_ProfileStyle"
        Me.COMB_HMapCivilObj_ProfileStyle.Size = New System.Drawing.Size(255, 21)
        Me.COMB_HMapCivilObj_ProfileStyle.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_HMapCivilObj_ProfileStyle, "Auswahl des Stils, mit welchem die Achse zu erstellen ist (Darstellung- + Beschrif" &
        "tungsstil)")
        '
        'CMD_HMapCivilObj_ProfileCreate
        '
        Me.CMD_HMapCivilObj_ProfileCreate.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_HMapCivilObj_ProfileCreate.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_HMapCivilObj_ProfileCreate.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_HMapCivilObj_ProfileCreate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_HMapCivilObj_ProfileCreate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_HMapCivilObj_ProfileCreate.Image = CType(resources.GetObject("CMD_HMapCivilObj_ProfileCreate.Image"), System.Drawing.Image)
        Me.CMD_HMapCivilObj_ProfileCreate.Location = New System.Drawing.Point(79, 1)
        Me.CMD_HMapCivilObj_ProfileCreate.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_HMapCivilObj_ProfileCreate.Name = "CMD_HMapCivilObj_ProfileCreate"
        Me.CMD_HMapCivilObj_ProfileCreate.Size = New System.Drawing.Size(24, 20)
        Me.CMD_HMapCivilObj_ProfileCreate.TabIndex = 12
        Me.TTMain.SetToolTip(Me.CMD_HMapCivilObj_ProfileCreate, "Erstellen einer Civil3D-Achse (Alignment)")
        Me.CMD_HMapCivilObj_ProfileCreate.UseVisualStyleBackColor = False
        '
        'PAN_HMapCivilObj_Alignment
        '
        Me.PAN_HMapCivilObj_Alignment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_HMapCivilObj_Alignment.Controls.Add(Me.Label13)
        Me.PAN_HMapCivilObj_Alignment.Controls.Add(Me.CMD_HMapCivilObj_AlignmentStyleImport)
        Me.PAN_HMapCivilObj_Alignment.Controls.Add(Me.Panel13)
        Me.PAN_HMapCivilObj_Alignment.Controls.Add(Me.CMD_HMapCivilObj_AlignmentCreate)
        Me.PAN_HMapCivilObj_Alignment.Location = New System.Drawing.Point(2, 10)
        Me.PAN_HMapCivilObj_Alignment.Name = "PAN_HMapCivilObj_Alignment"
        Me.PAN_HMapCivilObj_Alignment.Size = New System.Drawing.Size(387, 23)
        Me.PAN_HMapCivilObj_Alignment.TabIndex = 0
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(0, 5)
        Me.Label13.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(77, 13)
        Me.Label13.TabIndex = 25
        Me.Label13.Text = "Achse:"
        '
        'CMD_HMapCivilObj_AlignmentStyleImport
        '
        Me.CMD_HMapCivilObj_AlignmentStyleImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_HMapCivilObj_AlignmentStyleImport.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_HMapCivilObj_AlignmentStyleImport.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_HMapCivilObj_AlignmentStyleImport.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_HMapCivilObj_AlignmentStyleImport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_HMapCivilObj_AlignmentStyleImport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_HMapCivilObj_AlignmentStyleImport.Image = CType(resources.GetObject("CMD_HMapCivilObj_AlignmentStyleImport.Image"), System.Drawing.Image)
        Me.CMD_HMapCivilObj_AlignmentStyleImport.Location = New System.Drawing.Point(362, 1)
        Me.CMD_HMapCivilObj_AlignmentStyleImport.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_HMapCivilObj_AlignmentStyleImport.Name = "CMD_HMapCivilObj_AlignmentStyleImport"
        Me.CMD_HMapCivilObj_AlignmentStyleImport.Size = New System.Drawing.Size(24, 20)
        Me.CMD_HMapCivilObj_AlignmentStyleImport.TabIndex = 24
        Me.TTMain.SetToolTip(Me.CMD_HMapCivilObj_AlignmentStyleImport, "Selektieren einer Vorlagen-Datei (DWG) und eines Stils, der in die" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "aktuelle Zeichnung zu importieren ist.")
        Me.CMD_HMapCivilObj_AlignmentStyleImport.UseVisualStyleBackColor = False
        '
        'Panel13
        '
        Me.Panel13.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel13.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel13.Controls.Add(Me.COMB_HMapCivilObj_AlignmentStyle)
        Me.Panel13.Location = New System.Drawing.Point(104, 2)
        Me.Panel13.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(257, 19)
        Me.Panel13.TabIndex = 18
        Me.TTMain.SetToolTip(Me.Panel13, "Geländename für zu erstellende/zu modifizierende Gelände")
        '
        'COMB_HMapCivilObj_AlignmentStyle
        '
        Me.COMB_HMapCivilObj_AlignmentStyle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.COMB_HMapCivilObj_AlignmentStyle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_HMapCivilObj_AlignmentStyle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_HMapCivilObj_AlignmentStyle.FormattingEnabled = True
        Me.COMB_HMapCivilObj_AlignmentStyle.IntegralHeight = False
        Me.COMB_HMapCivilObj_AlignmentStyle.ItemHeight = 13
        Me.COMB_HMapCivilObj_AlignmentStyle.Location = New System.Drawing.Point(0, 0)
        Me.COMB_HMapCivilObj_AlignmentStyle.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.COMB_HMapCivilObj_AlignmentStyle.Name = "COMB_HMapCivilObj_AlignmentStyle"
        Me.COMB_HMapCivilObj_AlignmentStyle.Size = New System.Drawing.Size(255, 21)
        Me.COMB_HMapCivilObj_AlignmentStyle.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_HMapCivilObj_AlignmentStyle, "Auswahl des Stils, mit welchem die Achse zu erstellen ist (Darstellung- + Beschrif" &
        "tungsstil)")
        '
        'CMD_HMapCivilObj_AlignmentCreate
        '
        Me.CMD_HMapCivilObj_AlignmentCreate.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_HMapCivilObj_AlignmentCreate.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_HMapCivilObj_AlignmentCreate.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_HMapCivilObj_AlignmentCreate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_HMapCivilObj_AlignmentCreate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_HMapCivilObj_AlignmentCreate.Image = CType(resources.GetObject("CMD_HMapCivilObj_AlignmentCreate.Image"), System.Drawing.Image)
        Me.CMD_HMapCivilObj_AlignmentCreate.Location = New System.Drawing.Point(79, 1)
        Me.CMD_HMapCivilObj_AlignmentCreate.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_HMapCivilObj_AlignmentCreate.Name = "CMD_HMapCivilObj_AlignmentCreate"
        Me.CMD_HMapCivilObj_AlignmentCreate.Size = New System.Drawing.Size(24, 20)
        Me.CMD_HMapCivilObj_AlignmentCreate.TabIndex = 12
        Me.TTMain.SetToolTip(Me.CMD_HMapCivilObj_AlignmentCreate, "Erstellen einer Civil3D-Achse (Alignment)")
        Me.CMD_HMapCivilObj_AlignmentCreate.UseVisualStyleBackColor = False
        '
        'CMD_AcadProfil_CreationTools5
        '
        Me.CMD_AcadProfil_CreationTools5.BackColor = System.Drawing.Color.Red
        Me.CMD_AcadProfil_CreationTools5.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadProfil_CreationTools5.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadProfil_CreationTools5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadProfil_CreationTools5.Image = My.Resources.Resources.hmap_schnitt_punktmanuell_entfernen
        Me.CMD_AcadProfil_CreationTools5.Location = New System.Drawing.Point(253, 19)
        Me.CMD_AcadProfil_CreationTools5.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_AcadProfil_CreationTools5.Name = "CMD_AcadProfil_CreationTools5"
        Me.CMD_AcadProfil_CreationTools5.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadProfil_CreationTools5.TabIndex = 16
        Me.TTMain.SetToolTip(Me.CMD_AcadProfil_CreationTools5, "Manuelle Punkte im Diagramm entfernen")
        Me.CMD_AcadProfil_CreationTools5.UseVisualStyleBackColor = False
        Me.CMD_AcadProfil_CreationTools5.Visible = False
        '
        'CMD_AcadProfil_CreationTools4
        '
        Me.CMD_AcadProfil_CreationTools4.BackColor = System.Drawing.Color.Red
        Me.CMD_AcadProfil_CreationTools4.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadProfil_CreationTools4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadProfil_CreationTools4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadProfil_CreationTools4.Image = My.Resources.Resources.hmap_schnitt_punktmanuell_hinzufuegen
        Me.CMD_AcadProfil_CreationTools4.Location = New System.Drawing.Point(303, 19)
        Me.CMD_AcadProfil_CreationTools4.Margin = New System.Windows.Forms.Padding(0, 1, 1, 1)
        Me.CMD_AcadProfil_CreationTools4.Name = "CMD_AcadProfil_CreationTools4"
        Me.CMD_AcadProfil_CreationTools4.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadProfil_CreationTools4.TabIndex = 15
        Me.TTMain.SetToolTip(Me.CMD_AcadProfil_CreationTools4, "Manuelle Punkte im Diagramm hinzufuegen/entfernen")
        Me.CMD_AcadProfil_CreationTools4.UseVisualStyleBackColor = False
        Me.CMD_AcadProfil_CreationTools4.Visible = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(6, 23)
        Me.Label11.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(164, 13)
        Me.Label11.TabIndex = 16
        Me.Label11.Text = "Geländeerstellung / -auswertung"
        '
        'PAN_HMapDGM
        '
        Me.PAN_HMapDGM.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_HMapDGM.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_HMapDGM.Controls.Add(Me.PAN_CrossSectionView)
        Me.PAN_HMapDGM.Controls.Add(Me.Panel28)
        Me.PAN_HMapDGM.Controls.Add(Me.Panel_ProjectPoly)
        Me.PAN_HMapDGM.Controls.Add(Me.PAN_Profile)
        Me.PAN_HMapDGM.Controls.Add(Me.CMD_AcadProfil_CreationTools7)
        Me.PAN_HMapDGM.Controls.Add(Me.Panel15)
        Me.PAN_HMapDGM.Controls.Add(Me.Label9)
        Me.PAN_HMapDGM.Controls.Add(Me.PAN_DGMFunctions)
        Me.PAN_HMapDGM.Location = New System.Drawing.Point(3, 29)
        Me.PAN_HMapDGM.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.PAN_HMapDGM.Name = "PAN_HMapDGM"
        Me.PAN_HMapDGM.Size = New System.Drawing.Size(417, 83)
        Me.PAN_HMapDGM.TabIndex = 15
        '
        'PAN_CrossSectionView
        '
        Me.PAN_CrossSectionView.Controls.Add(Me.CMD_AcadCrossSectionView_CreationTools1)
        Me.PAN_CrossSectionView.Location = New System.Drawing.Point(235, 35)
        Me.PAN_CrossSectionView.Name = "PAN_CrossSectionView"
        Me.PAN_CrossSectionView.Size = New System.Drawing.Size(28, 46)
        Me.PAN_CrossSectionView.TabIndex = 25
        '
        'CMD_AcadCrossSectionView_CreationTools1
        '
        Me.CMD_AcadCrossSectionView_CreationTools1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AcadCrossSectionView_CreationTools1.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadCrossSectionView_CreationTools1.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadCrossSectionView_CreationTools1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadCrossSectionView_CreationTools1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadCrossSectionView_CreationTools1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadCrossSectionView_CreationTools1.Image = CType(resources.GetObject("CMD_AcadCrossSectionView_CreationTools1.Image"), System.Drawing.Image)
        Me.CMD_AcadCrossSectionView_CreationTools1.Location = New System.Drawing.Point(3, 2)
        Me.CMD_AcadCrossSectionView_CreationTools1.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadCrossSectionView_CreationTools1.Name = "CMD_AcadCrossSectionView_CreationTools1"
        Me.CMD_AcadCrossSectionView_CreationTools1.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadCrossSectionView_CreationTools1.TabIndex = 12
        Me.TTMain.SetToolTip(Me.CMD_AcadCrossSectionView_CreationTools1, "Querprofilpläne erstellen / Basispunkt setzen (Neue Diagramme erzeugen)")
        Me.CMD_AcadCrossSectionView_CreationTools1.UseVisualStyleBackColor = False
        '
        'Panel28
        '
        Me.Panel28.Controls.Add(Me.CMD_DGMSurface0Adelete)
        Me.Panel28.Controls.Add(Me.CMD_DGMSurface0A)
        Me.Panel28.Location = New System.Drawing.Point(109, 35)
        Me.Panel28.Name = "Panel28"
        Me.Panel28.Size = New System.Drawing.Size(36, 46)
        Me.Panel28.TabIndex = 24
        '
        'CMD_DGMSurface0Adelete
        '
        Me.CMD_DGMSurface0Adelete.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DGMSurface0Adelete.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DGMSurface0Adelete.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DGMSurface0Adelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DGMSurface0Adelete.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DGMSurface0Adelete.Image = CType(resources.GetObject("CMD_DGMSurface0Adelete.Image"), System.Drawing.Image)
        Me.CMD_DGMSurface0Adelete.Location = New System.Drawing.Point(4, 24)
        Me.CMD_DGMSurface0Adelete.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_DGMSurface0Adelete.Name = "CMD_DGMSurface0Adelete"
        Me.CMD_DGMSurface0Adelete.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DGMSurface0Adelete.TabIndex = 13
        Me.TTMain.SetToolTip(Me.CMD_DGMSurface0Adelete, "Löschen eines Raster-Gelaendes aus DWG (auch Blockdefinition)")
        Me.CMD_DGMSurface0Adelete.UseVisualStyleBackColor = False
        '
        'CMD_DGMSurface0A
        '
        Me.CMD_DGMSurface0A.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DGMSurface0A.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DGMSurface0A.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DGMSurface0A.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DGMSurface0A.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DGMSurface0A.Image = My.Resources.Resources.HMapDgm_Dgm_CreateRaster_16x16
        Me.CMD_DGMSurface0A.Location = New System.Drawing.Point(4, 2)
        Me.CMD_DGMSurface0A.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_DGMSurface0A.Name = "CMD_DGMSurface0A"
        Me.CMD_DGMSurface0A.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DGMSurface0A.TabIndex = 12
        Me.TTMain.SetToolTip(Me.CMD_DGMSurface0A, "Erstellen eines Raster-Gelaendes aus HMap-Punkten.")
        Me.CMD_DGMSurface0A.UseVisualStyleBackColor = False
        '
        'Panel_ProjectPoly
        '
        Me.Panel_ProjectPoly.Controls.Add(Me.CMD_DGMSurface_CreateIslandsOfIslands)
        Me.Panel_ProjectPoly.Controls.Add(Me.CMD_DGMSurface_CreateIslands)
        Me.Panel_ProjectPoly.Controls.Add(Me.CMD_DGMSurface0B)
        Me.Panel_ProjectPoly.Controls.Add(Me.CMD_DGMVerschneidung)
        Me.Panel_ProjectPoly.Controls.Add(Me.CMD_ProjectPoly)
        Me.Panel_ProjectPoly.Location = New System.Drawing.Point(148, 35)
        Me.Panel_ProjectPoly.Name = "Panel_ProjectPoly"
        Me.Panel_ProjectPoly.Size = New System.Drawing.Size(64, 46)
        Me.Panel_ProjectPoly.TabIndex = 23
        '
        'CMD_DGMSurface_CreateIslandsOfIslands
        '
        Me.CMD_DGMSurface_CreateIslandsOfIslands.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DGMSurface_CreateIslandsOfIslands.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DGMSurface_CreateIslandsOfIslands.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DGMSurface_CreateIslandsOfIslands.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DGMSurface_CreateIslandsOfIslands.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DGMSurface_CreateIslandsOfIslands.Image = CType(resources.GetObject("CMD_DGMSurface_CreateIslandsOfIslands.Image"), System.Drawing.Image)
        Me.CMD_DGMSurface_CreateIslandsOfIslands.Location = New System.Drawing.Point(26, 24)
        Me.CMD_DGMSurface_CreateIslandsOfIslands.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_DGMSurface_CreateIslandsOfIslands.Name = "CMD_DGMSurface_CreateIslandsOfIslands"
        Me.CMD_DGMSurface_CreateIslandsOfIslands.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DGMSurface_CreateIslandsOfIslands.TabIndex = 16
        Me.TTMain.SetToolTip(Me.CMD_DGMSurface_CreateIslandsOfIslands, "Fügt einem DGM Polylinien als Inseln-von-Inseln hinzu" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(in diesem Bereich " &
        "wird das Dgm wieder dargestellt)")
        Me.CMD_DGMSurface_CreateIslandsOfIslands.UseVisualStyleBackColor = False
        '
        'CMD_DGMSurface_CreateIslands
        '
        Me.CMD_DGMSurface_CreateIslands.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DGMSurface_CreateIslands.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DGMSurface_CreateIslands.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DGMSurface_CreateIslands.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DGMSurface_CreateIslands.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DGMSurface_CreateIslands.Image = CType(resources.GetObject("CMD_DGMSurface_CreateIslands.Image"), System.Drawing.Image)
        Me.CMD_DGMSurface_CreateIslands.Location = New System.Drawing.Point(4, 24)
        Me.CMD_DGMSurface_CreateIslands.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_DGMSurface_CreateIslands.Name = "CMD_DGMSurface_CreateIslands"
        Me.CMD_DGMSurface_CreateIslands.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DGMSurface_CreateIslands.TabIndex = 15
        Me.TTMain.SetToolTip(Me.CMD_DGMSurface_CreateIslands, "Fügt einem DGM Polylinien als Inseln hinzu")
        Me.CMD_DGMSurface_CreateIslands.UseVisualStyleBackColor = False
        '
        'CMD_DGMSurface0B
        '
        Me.CMD_DGMSurface0B.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DGMSurface0B.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DGMSurface0B.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DGMSurface0B.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DGMSurface0B.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DGMSurface0B.Image = My.Resources.Resources.hmap_gel_createpoint
        Me.CMD_DGMSurface0B.Location = New System.Drawing.Point(26, 2)
        Me.CMD_DGMSurface0B.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_DGMSurface0B.Name = "CMD_DGMSurface0B"
        Me.CMD_DGMSurface0B.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DGMSurface0B.TabIndex = 14
        Me.TTMain.SetToolTip(Me.CMD_DGMSurface0B, "Erstellen eines Civil-Geländes aus Blöcken mit Höhenttribut (wählbar)")
        Me.CMD_DGMSurface0B.UseVisualStyleBackColor = False
        '
        'CMD_DGMVerschneidung
        '
        Me.CMD_DGMVerschneidung.BackColor = System.Drawing.Color.Red
        Me.CMD_DGMVerschneidung.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DGMVerschneidung.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DGMVerschneidung.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DGMVerschneidung.Image = CType(resources.GetObject("CMD_DGMVerschneidung.Image"), System.Drawing.Image)
        Me.CMD_DGMVerschneidung.Location = New System.Drawing.Point(48, 24)
        Me.CMD_DGMVerschneidung.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_DGMVerschneidung.Name = "CMD_DGMVerschneidung"
        Me.CMD_DGMVerschneidung.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DGMVerschneidung.TabIndex = 13
        Me.TTMain.SetToolTip(Me.CMD_DGMVerschneidung, "Erstellen eines Verschneidungsobjekts auf Basis einer" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Basispolylinie (die" &
        " auf Gelände gerechnet wird) und " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Bruchkanten innerhalb.")
        Me.CMD_DGMVerschneidung.UseVisualStyleBackColor = False
        Me.CMD_DGMVerschneidung.Visible = False
        '
        'CMD_ProjectPoly
        '
        Me.CMD_ProjectPoly.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_ProjectPoly.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_ProjectPoly.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_ProjectPoly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_ProjectPoly.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_ProjectPoly.Image = My.Resources.Resources.HMapProjectPolyline_16x161
        Me.CMD_ProjectPoly.Location = New System.Drawing.Point(4, 2)
        Me.CMD_ProjectPoly.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_ProjectPoly.Name = "CMD_ProjectPoly"
        Me.CMD_ProjectPoly.Size = New System.Drawing.Size(24, 20)
        Me.CMD_ProjectPoly.TabIndex = 12
        Me.TTMain.SetToolTip(Me.CMD_ProjectPoly, "Projizieren einers Linienzugs von Höhe=0 auf Höhe" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "von Gelände oder auf Basis Verm" &
        "essungspunkt-" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "höhenangaben.")
        Me.CMD_ProjectPoly.UseVisualStyleBackColor = False
        '
        'PAN_Profile
        '
        Me.PAN_Profile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_Profile.Controls.Add(Me.CMD_AcadProfil_CreationTools_SetMultipleStations)
        Me.PAN_Profile.Controls.Add(Me.CMD_AcadProfil_CreationTools1A)
        Me.PAN_Profile.Controls.Add(Me.CMD_AcadProfil_CreationToolsA01)
        Me.PAN_Profile.Controls.Add(Me.CMD_AcadProfil_CreationTools9)
        Me.PAN_Profile.Controls.Add(Me.CMD_AcadProfil_CreationTools6)
        Me.PAN_Profile.Controls.Add(Me.CMD_AcadProfil_CreationTools0)
        Me.PAN_Profile.Controls.Add(Me.CMD_AcadProfil_CreationTools8)
        Me.PAN_Profile.Controls.Add(Me.CMD_AcadProfil_CreationTools2)
        Me.PAN_Profile.Controls.Add(Me.CMD_AcadProfil_CreationTools3)
        Me.PAN_Profile.Controls.Add(Me.CMD_AcadProfil_CreationTools1)
        Me.PAN_Profile.Location = New System.Drawing.Point(264, 35)
        Me.PAN_Profile.Name = "PAN_Profile"
        Me.PAN_Profile.Size = New System.Drawing.Size(148, 46)
        Me.PAN_Profile.TabIndex = 22
        '
        'CMD_AcadProfil_CreationTools_SetMultipleStations
        '
        Me.CMD_AcadProfil_CreationTools_SetMultipleStations.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadProfil_CreationTools_SetMultipleStations.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadProfil_CreationTools_SetMultipleStations.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadProfil_CreationTools_SetMultipleStations.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadProfil_CreationTools_SetMultipleStations.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadProfil_CreationTools_SetMultipleStations.Image = CType(resources.GetObject("CMD_AcadProfil_CreationTools_SetMultipleStations.Image"), System.Drawing.Image)
        Me.CMD_AcadProfil_CreationTools_SetMultipleStations.Location = New System.Drawing.Point(46, 2)
        Me.CMD_AcadProfil_CreationTools_SetMultipleStations.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_AcadProfil_CreationTools_SetMultipleStations.Name = "CMD_AcadProfil_CreationTools_SetMultipleStations"
        Me.CMD_AcadProfil_CreationTools_SetMultipleStations.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadProfil_CreationTools_SetMultipleStations.TabIndex = 23
        Me.TTMain.SetToolTip(Me.CMD_AcadProfil_CreationTools_SetMultipleStations, "Stationierung(en) festlegen")
        Me.CMD_AcadProfil_CreationTools_SetMultipleStations.UseVisualStyleBackColor = False
        '
        'CMD_AcadProfil_CreationTools1A
        '
        Me.CMD_AcadProfil_CreationTools1A.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadProfil_CreationTools1A.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadProfil_CreationTools1A.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadProfil_CreationTools1A.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadProfil_CreationTools1A.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadProfil_CreationTools1A.Image = CType(resources.GetObject("CMD_AcadProfil_CreationTools1A.Image"), System.Drawing.Image)
        Me.CMD_AcadProfil_CreationTools1A.Location = New System.Drawing.Point(1, 24)
        Me.CMD_AcadProfil_CreationTools1A.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadProfil_CreationTools1A.Name = "CMD_AcadProfil_CreationTools1A"
        Me.CMD_AcadProfil_CreationTools1A.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadProfil_CreationTools1A.TabIndex = 22
        Me.TTMain.SetToolTip(Me.CMD_AcadProfil_CreationTools1A, "Schnitt/Profil-Diagramm Basispunkt setzen (Neues Diagramm erzeugen)")
        Me.CMD_AcadProfil_CreationTools1A.UseVisualStyleBackColor = False
        '
        'CMD_AcadProfil_CreationToolsA01
        '
        Me.CMD_AcadProfil_CreationToolsA01.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadProfil_CreationToolsA01.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadProfil_CreationToolsA01.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadProfil_CreationToolsA01.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadProfil_CreationToolsA01.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadProfil_CreationToolsA01.Image = My.Resources.Resources.hmap_schnitt_movediagramm2
        Me.CMD_AcadProfil_CreationToolsA01.Location = New System.Drawing.Point(123, 2)
        Me.CMD_AcadProfil_CreationToolsA01.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadProfil_CreationToolsA01.Name = "CMD_AcadProfil_CreationToolsA01"
        Me.CMD_AcadProfil_CreationToolsA01.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadProfil_CreationToolsA01.TabIndex = 21
        Me.TTMain.SetToolTip(Me.CMD_AcadProfil_CreationToolsA01, "Profil verschieben")
        Me.CMD_AcadProfil_CreationToolsA01.UseVisualStyleBackColor = False
        '
        'CMD_AcadProfil_CreationTools9
        '
        Me.CMD_AcadProfil_CreationTools9.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AcadProfil_CreationTools9.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadProfil_CreationTools9.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadProfil_CreationTools9.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadProfil_CreationTools9.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadProfil_CreationTools9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadProfil_CreationTools9.Image = My.Resources.Resources.hmap_schnitt_asciiexport
        Me.CMD_AcadProfil_CreationTools9.Location = New System.Drawing.Point(100, 24)
        Me.CMD_AcadProfil_CreationTools9.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_AcadProfil_CreationTools9.Name = "CMD_AcadProfil_CreationTools9"
        Me.CMD_AcadProfil_CreationTools9.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadProfil_CreationTools9.TabIndex = 20
        Me.TTMain.SetToolTip(Me.CMD_AcadProfil_CreationTools9, "Profil(e) in Ascii-Datei exportieren")
        Me.CMD_AcadProfil_CreationTools9.UseVisualStyleBackColor = False
        '
        'CMD_AcadProfil_CreationTools6
        '
        Me.CMD_AcadProfil_CreationTools6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AcadProfil_CreationTools6.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadProfil_CreationTools6.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadProfil_CreationTools6.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadProfil_CreationTools6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadProfil_CreationTools6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadProfil_CreationTools6.Image = My.Resources.Resources.hmap_schnitt_eigenschaften_uebernehmen
        Me.CMD_AcadProfil_CreationTools6.Location = New System.Drawing.Point(77, 24)
        Me.CMD_AcadProfil_CreationTools6.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_AcadProfil_CreationTools6.Name = "CMD_AcadProfil_CreationTools6"
        Me.CMD_AcadProfil_CreationTools6.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadProfil_CreationTools6.TabIndex = 17
        Me.TTMain.SetToolTip(Me.CMD_AcadProfil_CreationTools6, "Eigenschaften eines Profils auf andere übertragen")
        Me.CMD_AcadProfil_CreationTools6.UseVisualStyleBackColor = False
        '
        'CMD_AcadProfil_CreationTools0
        '
        Me.CMD_AcadProfil_CreationTools0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AcadProfil_CreationTools0.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadProfil_CreationTools0.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadProfil_CreationTools0.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadProfil_CreationTools0.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadProfil_CreationTools0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadProfil_CreationTools0.Image = My.Resources.Resources.hmap_schnitt_updatediagramm
        Me.CMD_AcadProfil_CreationTools0.Location = New System.Drawing.Point(100, 2)
        Me.CMD_AcadProfil_CreationTools0.Margin = New System.Windows.Forms.Padding(0, 1, 1, 1)
        Me.CMD_AcadProfil_CreationTools0.Name = "CMD_AcadProfil_CreationTools0"
        Me.CMD_AcadProfil_CreationTools0.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadProfil_CreationTools0.TabIndex = 18
        Me.TTMain.SetToolTip(Me.CMD_AcadProfil_CreationTools0, "Profillinie zeichnen/update")
        Me.CMD_AcadProfil_CreationTools0.UseVisualStyleBackColor = False
        '
        'CMD_AcadProfil_CreationTools8
        '
        Me.CMD_AcadProfil_CreationTools8.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AcadProfil_CreationTools8.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadProfil_CreationTools8.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadProfil_CreationTools8.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadProfil_CreationTools8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadProfil_CreationTools8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadProfil_CreationTools8.Image = My.Resources.Resources.hmap_schnitt_explode
        Me.CMD_AcadProfil_CreationTools8.Location = New System.Drawing.Point(123, 24)
        Me.CMD_AcadProfil_CreationTools8.Margin = New System.Windows.Forms.Padding(0, 1, 1, 4)
        Me.CMD_AcadProfil_CreationTools8.Name = "CMD_AcadProfil_CreationTools8"
        Me.CMD_AcadProfil_CreationTools8.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadProfil_CreationTools8.TabIndex = 19
        Me.TTMain.SetToolTip(Me.CMD_AcadProfil_CreationTools8, "Profillinie auflösen, damit ist keine Aktualisierung mehr möglich")
        Me.CMD_AcadProfil_CreationTools8.UseVisualStyleBackColor = False
        '
        'CMD_AcadProfil_CreationTools2
        '
        Me.CMD_AcadProfil_CreationTools2.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadProfil_CreationTools2.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadProfil_CreationTools2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadProfil_CreationTools2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadProfil_CreationTools2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadProfil_CreationTools2.Image = My.Resources.Resources.hmap_schnitt_vermessungspunktwahl_plusminus
        Me.CMD_AcadProfil_CreationTools2.Location = New System.Drawing.Point(73, 2)
        Me.CMD_AcadProfil_CreationTools2.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadProfil_CreationTools2.Name = "CMD_AcadProfil_CreationTools2"
        Me.CMD_AcadProfil_CreationTools2.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadProfil_CreationTools2.TabIndex = 14
        Me.TTMain.SetToolTip(Me.CMD_AcadProfil_CreationTools2, "Vermessungspunkte hinzufügen/entfernen")
        Me.CMD_AcadProfil_CreationTools2.UseVisualStyleBackColor = False
        '
        'CMD_AcadProfil_CreationTools3
        '
        Me.CMD_AcadProfil_CreationTools3.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadProfil_CreationTools3.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadProfil_CreationTools3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadProfil_CreationTools3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadProfil_CreationTools3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadProfil_CreationTools3.Image = My.Resources.Resources.hmap_schnitt_station0
        Me.CMD_AcadProfil_CreationTools3.Location = New System.Drawing.Point(24, 2)
        Me.CMD_AcadProfil_CreationTools3.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_AcadProfil_CreationTools3.Name = "CMD_AcadProfil_CreationTools3"
        Me.CMD_AcadProfil_CreationTools3.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadProfil_CreationTools3.TabIndex = 13
        Me.TTMain.SetToolTip(Me.CMD_AcadProfil_CreationTools3, "Stationierung(en) festlegen")
        Me.CMD_AcadProfil_CreationTools3.UseVisualStyleBackColor = False
        '
        'CMD_AcadProfil_CreationTools1
        '
        Me.CMD_AcadProfil_CreationTools1.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadProfil_CreationTools1.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadProfil_CreationTools1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadProfil_CreationTools1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadProfil_CreationTools1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadProfil_CreationTools1.Image = CType(resources.GetObject("CMD_AcadProfil_CreationTools1.Image"), System.Drawing.Image)
        Me.CMD_AcadProfil_CreationTools1.Location = New System.Drawing.Point(1, 2)
        Me.CMD_AcadProfil_CreationTools1.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadProfil_CreationTools1.Name = "CMD_AcadProfil_CreationTools1"
        Me.CMD_AcadProfil_CreationTools1.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadProfil_CreationTools1.TabIndex = 11
        Me.TTMain.SetToolTip(Me.CMD_AcadProfil_CreationTools1, "Schnitt/Profil-Diagramm Basispunkt setzen (Neues Diagramm erzeugen)")
        Me.CMD_AcadProfil_CreationTools1.UseVisualStyleBackColor = False
        '
        'CMD_AcadProfil_CreationTools7
        '
        Me.CMD_AcadProfil_CreationTools7.BackColor = System.Drawing.Color.Red
        Me.CMD_AcadProfil_CreationTools7.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadProfil_CreationTools7.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadProfil_CreationTools7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadProfil_CreationTools7.Image = My.Resources.Resources.hmap_schnitt_querprofil
        Me.CMD_AcadProfil_CreationTools7.Location = New System.Drawing.Point(220, -11)
        Me.CMD_AcadProfil_CreationTools7.Margin = New System.Windows.Forms.Padding(0, 1, 1, 1)
        Me.CMD_AcadProfil_CreationTools7.Name = "CMD_AcadProfil_CreationTools7"
        Me.CMD_AcadProfil_CreationTools7.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadProfil_CreationTools7.TabIndex = 12
        Me.TTMain.SetToolTip(Me.CMD_AcadProfil_CreationTools7, "Querprofile erzeugen")
        Me.CMD_AcadProfil_CreationTools7.UseVisualStyleBackColor = False
        Me.CMD_AcadProfil_CreationTools7.Visible = False
        '
        'Panel15
        '
        Me.Panel15.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel15.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel15.Controls.Add(Me.COMB_DGMName)
        Me.Panel15.Location = New System.Drawing.Point(69, 11)
        Me.Panel15.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.Panel15.Name = "Panel15"
        Me.Panel15.Size = New System.Drawing.Size(342, 19)
        Me.Panel15.TabIndex = 17
        Me.TTMain.SetToolTip(Me.Panel15, "Geländename für zu erstellende/zu modifizierende Gelände" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(aktuell nicht gü" &
        "ltig für BricsCAD DGM)")
        '
        'COMB_DGMName
        '
        Me.COMB_DGMName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.COMB_DGMName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_DGMName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_DGMName.FormattingEnabled = True
        Me.COMB_DGMName.IntegralHeight = False
        Me.COMB_DGMName.ItemHeight = 13
        Me.COMB_DGMName.Location = New System.Drawing.Point(0, 0)
        Me.COMB_DGMName.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.COMB_DGMName.Name = "COMB_DGMName"
        Me.COMB_DGMName.Size = New System.Drawing.Size(340, 21)
        Me.COMB_DGMName.TabIndex = 0
        Me.COMB_DGMName.Text = "HMapPoints"
        Me.TTMain.SetToolTip(Me.COMB_DGMName, "Name es zu erstellenden DGM's " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(aktuell nicht gültig für BricsCAD DGM)")
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(3, 15)
        Me.Label9.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(64, 13)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "Name-DGM:"
        '
        'PAN_DGMFunctions
        '
        Me.PAN_DGMFunctions.Controls.Add(Me.CMD_DGMBruchkanteDraw_3DHLKnick)
        Me.PAN_DGMFunctions.Controls.Add(Me.CMD_DGMBruchkanteDraw_3D)
        Me.PAN_DGMFunctions.Controls.Add(Me.CMD_DGMBruchkanteDraw_2D)
        Me.PAN_DGMFunctions.Controls.Add(Me.CMD_DGMSurface0)
        Me.PAN_DGMFunctions.Controls.Add(Me.CMD_DGMSurface6)
        Me.PAN_DGMFunctions.Controls.Add(Me.CMD_DGMSurface7)
        Me.PAN_DGMFunctions.Controls.Add(Me.CMD_DGMSurface8)
        Me.PAN_DGMFunctions.Controls.Add(Me.CMD_DGMSurface1)
        Me.PAN_DGMFunctions.Location = New System.Drawing.Point(2, 35)
        Me.PAN_DGMFunctions.Margin = New System.Windows.Forms.Padding(0)
        Me.PAN_DGMFunctions.Name = "PAN_DGMFunctions"
        Me.PAN_DGMFunctions.Size = New System.Drawing.Size(104, 46)
        Me.PAN_DGMFunctions.TabIndex = 21
        '
        'CMD_DGMBruchkanteDraw_3DHLKnick
        '
        Me.CMD_DGMBruchkanteDraw_3DHLKnick.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DGMBruchkanteDraw_3DHLKnick.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DGMBruchkanteDraw_3DHLKnick.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DGMBruchkanteDraw_3DHLKnick.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DGMBruchkanteDraw_3DHLKnick.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DGMBruchkanteDraw_3DHLKnick.Image = CType(resources.GetObject("CMD_DGMBruchkanteDraw_3DHLKnick.Image"), System.Drawing.Image)
        Me.CMD_DGMBruchkanteDraw_3DHLKnick.Location = New System.Drawing.Point(79, 24)
        Me.CMD_DGMBruchkanteDraw_3DHLKnick.Margin = New System.Windows.Forms.Padding(0, 1, 1, 1)
        Me.CMD_DGMBruchkanteDraw_3DHLKnick.Name = "CMD_DGMBruchkanteDraw_3DHLKnick"
        Me.CMD_DGMBruchkanteDraw_3DHLKnick.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DGMBruchkanteDraw_3DHLKnick.TabIndex = 21
        Me.TTMain.SetToolTip(Me.CMD_DGMBruchkanteDraw_3DHLKnick, "Erstellen einer Bruchkante 3D ('echte' Bruchkante), an der Höhenlinien gebrochen " &
        "werden")
        Me.CMD_DGMBruchkanteDraw_3DHLKnick.UseVisualStyleBackColor = False
        '
        'CMD_DGMBruchkanteDraw_3D
        '
        Me.CMD_DGMBruchkanteDraw_3D.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DGMBruchkanteDraw_3D.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DGMBruchkanteDraw_3D.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DGMBruchkanteDraw_3D.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DGMBruchkanteDraw_3D.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DGMBruchkanteDraw_3D.Image = CType(resources.GetObject("CMD_DGMBruchkanteDraw_3D.Image"), System.Drawing.Image)
        Me.CMD_DGMBruchkanteDraw_3D.Location = New System.Drawing.Point(56, 24)
        Me.CMD_DGMBruchkanteDraw_3D.Margin = New System.Windows.Forms.Padding(0, 1, 1, 1)
        Me.CMD_DGMBruchkanteDraw_3D.Name = "CMD_DGMBruchkanteDraw_3D"
        Me.CMD_DGMBruchkanteDraw_3D.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DGMBruchkanteDraw_3D.TabIndex = 20
        Me.TTMain.SetToolTip(Me.CMD_DGMBruchkanteDraw_3D, "Erstellen einer Bruchkante 3D ('echte' Bruchkante)")
        Me.CMD_DGMBruchkanteDraw_3D.UseVisualStyleBackColor = False
        '
        'CMD_DGMBruchkanteDraw_2D
        '
        Me.CMD_DGMBruchkanteDraw_2D.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DGMBruchkanteDraw_2D.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DGMBruchkanteDraw_2D.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DGMBruchkanteDraw_2D.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DGMBruchkanteDraw_2D.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DGMBruchkanteDraw_2D.Image = CType(resources.GetObject("CMD_DGMBruchkanteDraw_2D.Image"), System.Drawing.Image)
        Me.CMD_DGMBruchkanteDraw_2D.Location = New System.Drawing.Point(33, 24)
        Me.CMD_DGMBruchkanteDraw_2D.Margin = New System.Windows.Forms.Padding(0, 1, 1, 1)
        Me.CMD_DGMBruchkanteDraw_2D.Name = "CMD_DGMBruchkanteDraw_2D"
        Me.CMD_DGMBruchkanteDraw_2D.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DGMBruchkanteDraw_2D.TabIndex = 19
        Me.TTMain.SetToolTip(Me.CMD_DGMBruchkanteDraw_2D, "Erstellen einer Bruchkante 2D (angenäherte Bruchkante)")
        Me.CMD_DGMBruchkanteDraw_2D.UseVisualStyleBackColor = False
        '
        'CMD_DGMSurface0
        '
        Me.CMD_DGMSurface0.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DGMSurface0.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DGMSurface0.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DGMSurface0.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DGMSurface0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DGMSurface0.Image = My.Resources.Resources.hmap_gel_createpoint
        Me.CMD_DGMSurface0.Location = New System.Drawing.Point(4, 2)
        Me.CMD_DGMSurface0.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_DGMSurface0.Name = "CMD_DGMSurface0"
        Me.CMD_DGMSurface0.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DGMSurface0.TabIndex = 11
        Me.TTMain.SetToolTip(Me.CMD_DGMSurface0, "Erstellen eines Gelaendes aus HMap-Punkten (nur mit Civil3D bzw. BricsCAD verfügba" &
        "r)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "")
        Me.CMD_DGMSurface0.UseVisualStyleBackColor = False
        '
        'CMD_DGMSurface6
        '
        Me.CMD_DGMSurface6.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DGMSurface6.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DGMSurface6.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DGMSurface6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DGMSurface6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DGMSurface6.Image = My.Resources.Resources.hmap_gel_breaklines
        Me.CMD_DGMSurface6.Location = New System.Drawing.Point(4, 24)
        Me.CMD_DGMSurface6.Margin = New System.Windows.Forms.Padding(0, 1, 1, 1)
        Me.CMD_DGMSurface6.Name = "CMD_DGMSurface6"
        Me.CMD_DGMSurface6.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DGMSurface6.TabIndex = 12
        Me.TTMain.SetToolTip(Me.CMD_DGMSurface6, "Rechnet in das DGM Bruchkanten ein (nur in Civil3D- und BricsCAD-DGM verfügbar)")
        Me.CMD_DGMSurface6.UseVisualStyleBackColor = False
        '
        'CMD_DGMSurface7
        '
        Me.CMD_DGMSurface7.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DGMSurface7.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DGMSurface7.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DGMSurface7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DGMSurface7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DGMSurface7.Image = My.Resources.Resources.hmap_gel_breaklines2hlines
        Me.CMD_DGMSurface7.Location = New System.Drawing.Point(73, 2)
        Me.CMD_DGMSurface7.Margin = New System.Windows.Forms.Padding(0, 1, 1, 1)
        Me.CMD_DGMSurface7.Name = "CMD_DGMSurface7"
        Me.CMD_DGMSurface7.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DGMSurface7.TabIndex = 17
        Me.TTMain.SetToolTip(Me.CMD_DGMSurface7, "Höhenschichtlinien an Bruchkanten brechen")
        Me.CMD_DGMSurface7.UseVisualStyleBackColor = False
        '
        'CMD_DGMSurface8
        '
        Me.CMD_DGMSurface8.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DGMSurface8.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DGMSurface8.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DGMSurface8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DGMSurface8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    End Sub
End Class
