<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_HMapScaleListEdit
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(F_HMapScaleListEdit))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CMD_Cancel = New System.Windows.Forms.Button()
        Me.CMD_OK = New System.Windows.Forms.Button()
        Me.DGV_HMapScales = New System.Windows.Forms.DataGridView()
        Me.IsActive = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ScaleNameHMap = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HMapScaleFactor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CMD_UncheckAll = New System.Windows.Forms.Button()
        Me.CMD_CheckAll = New System.Windows.Forms.Button()
        Me.CHK_HMapScalingActiv = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        CType(Me.DGV_HMapScales, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CMD_Cancel)
        Me.Panel1.Controls.Add(Me.CMD_OK)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 386)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(204, 25)
        Me.Panel1.TabIndex = 2
        '
        'CMD_Cancel
        '
        Me.CMD_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CMD_Cancel.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Cancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightBlue
        Me.CMD_Cancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightBlue
        Me.CMD_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Cancel.Location = New System.Drawing.Point(2, 2)
        Me.CMD_Cancel.Name = "CMD_Cancel"
        Me.CMD_Cancel.Size = New System.Drawing.Size(81, 22)
        Me.CMD_Cancel.TabIndex = 3
        Me.CMD_Cancel.Text = "Abbruch"
        Me.CMD_Cancel.UseVisualStyleBackColor = True
        '
        'CMD_OK
        '
        Me.CMD_OK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_OK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CMD_OK.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_OK.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightBlue
        Me.CMD_OK.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightBlue
        Me.CMD_OK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_OK.Location = New System.Drawing.Point(84, 2)
        Me.CMD_OK.Name = "CMD_OK"
        Me.CMD_OK.Size = New System.Drawing.Size(118, 22)
        Me.CMD_OK.TabIndex = 2
        Me.CMD_OK.Text = "S P E I C H E R N"
        Me.CMD_OK.UseVisualStyleBackColor = True
        '
        'DGV_HMapScales
        '
        Me.DGV_HMapScales.AllowUserToAddRows = False
        Me.DGV_HMapScales.AllowUserToDeleteRows = False
        Me.DGV_HMapScales.AllowUserToOrderColumns = True
        Me.DGV_HMapScales.AllowUserToResizeRows = False
        Me.DGV_HMapScales.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV_HMapScales.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_HMapScales.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.IsActive, Me.ScaleNameHMap, Me.HMapScaleFactor})
        Me.DGV_HMapScales.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DGV_HMapScales.EnableHeadersVisualStyles = False
        Me.DGV_HMapScales.Location = New System.Drawing.Point(2, 25)
        Me.DGV_HMapScales.Name = "DGV_HMapScales"
        Me.DGV_HMapScales.RowHeadersVisible = False
        Me.DGV_HMapScales.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DGV_HMapScales.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV_HMapScales.Size = New System.Drawing.Size(177, 360)
        Me.DGV_HMapScales.TabIndex = 3
        '
        'IsActive
        '
        Me.IsActive.DataPropertyName = "IsActive"
        Me.IsActive.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.IsActive.HeaderText = "Aktiv"
        Me.IsActive.Name = "IsActive"
        Me.IsActive.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.IsActive.ToolTipText = "Nur für aktive Maßstäbe werden Elemente gerechnet (Blöcke, Bemassungen, Signature" & _
    "n)"
        Me.IsActive.Width = 35
        '
        'ScaleNameHMap
        '
        Me.ScaleNameHMap.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ScaleNameHMap.DataPropertyName = "DisplayName"
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.ScaleNameHMap.DefaultCellStyle = DataGridViewCellStyle1
        Me.ScaleNameHMap.HeaderText = "Name"
        Me.ScaleNameHMap.Name = "ScaleNameHMap"
        Me.ScaleNameHMap.ReadOnly = True
        '
        'HMapScaleFactor
        '
        Me.HMapScaleFactor.DataPropertyName = "HMapScale"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle2.Format = "#0.0000"
        DataGridViewCellStyle2.NullValue = "0"
        Me.HMapScaleFactor.DefaultCellStyle = DataGridViewCellStyle2
        Me.HMapScaleFactor.HeaderText = "Skalierung"
        Me.HMapScaleFactor.Name = "HMapScaleFactor"
        Me.HMapScaleFactor.ReadOnly = True
        Me.HMapScaleFactor.Width = 80
        '
        'CMD_UncheckAll
        '
        Me.CMD_UncheckAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_UncheckAll.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_UncheckAll.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_UncheckAll.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_UncheckAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_UncheckAll.Image = CType(resources.GetObject("CMD_UncheckAll.Image"), System.Drawing.Image)
        Me.CMD_UncheckAll.Location = New System.Drawing.Point(180, 47)
        Me.CMD_UncheckAll.Name = "CMD_UncheckAll"
        Me.CMD_UncheckAll.Size = New System.Drawing.Size(22, 20)
        Me.CMD_UncheckAll.TabIndex = 34
        '
        'CMD_CheckAll
        '
        Me.CMD_CheckAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_CheckAll.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_CheckAll.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_CheckAll.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_CheckAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_CheckAll.Image = CType(resources.GetObject("CMD_CheckAll.Image"), System.Drawing.Image)
        Me.CMD_CheckAll.Location = New System.Drawing.Point(180, 25)
        Me.CMD_CheckAll.Name = "CMD_CheckAll"
        Me.CMD_CheckAll.Size = New System.Drawing.Size(22, 20)
        Me.CMD_CheckAll.TabIndex = 33
        '
        'CHK_HMapScalingActiv
        '
        Me.CHK_HMapScalingActiv.AutoSize = True
        Me.CHK_HMapScalingActiv.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_HMapScalingActiv.Location = New System.Drawing.Point(3, 2)
        Me.CHK_HMapScalingActiv.Name = "CHK_HMapScalingActiv"
        Me.CHK_HMapScalingActiv.Size = New System.Drawing.Size(187, 17)
        Me.CHK_HMapScalingActiv.TabIndex = 35
        Me.CHK_HMapScalingActiv.Text = "HMap Maßstabsverwaltung AKTIV"
        Me.CHK_HMapScalingActiv.UseVisualStyleBackColor = True
        '
        'F_HMapScaleListEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(204, 411)
        Me.Controls.Add(Me.CHK_HMapScalingActiv)
        Me.Controls.Add(Me.CMD_UncheckAll)
        Me.Controls.Add(Me.CMD_CheckAll)
        Me.Controls.Add(Me.DGV_HMapScales)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MinimumSize = New System.Drawing.Size(220, 150)
        Me.Name = "F_HMapScaleListEdit"
        Me.ShowInTaskbar = False
        Me.Text = "F_HMapScaleListEdit"
        Me.Panel1.ResumeLayout(False)
        CType(Me.DGV_HMapScales, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CMD_Cancel As System.Windows.Forms.Button
    Friend WithEvents CMD_OK As System.Windows.Forms.Button
    Friend WithEvents DGV_HMapScales As System.Windows.Forms.DataGridView
    Friend WithEvents CMD_UncheckAll As System.Windows.Forms.Button
    Friend WithEvents CMD_CheckAll As System.Windows.Forms.Button
    Friend WithEvents CHK_HMapScalingActiv As System.Windows.Forms.CheckBox
    Friend WithEvents IsActive As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents ScaleNameHMap As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HMapScaleFactor As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
