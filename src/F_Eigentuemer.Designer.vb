<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_Eigentuemer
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_GstToEZ = New System.Windows.Forms.Label()
        Me.TXT_GstToEZ = New System.Windows.Forms.TextBox()
        Me.CMD_GstToEZ = New System.Windows.Forms.Button()
        Me.L_EzToEigentuemer = New System.Windows.Forms.Label()
        Me.TXT_EzToEigentuemer = New System.Windows.Forms.TextBox()
        Me.CMD_EzToEigentuemer = New System.Windows.Forms.Button()
        Me.CMD_Read = New System.Windows.Forms.Button()
        Me.TREE_Items = New System.Windows.Forms.TreeView()
        Me.L_LayerName = New System.Windows.Forms.Label()
        Me.TXT_LayerName = New System.Windows.Forms.TextBox()
        Me.L_BlockName = New System.Windows.Forms.Label()
        Me.TXT_BlockName = New System.Windows.Forms.TextBox()
        Me.L_BlockPosRelative = New System.Windows.Forms.Label()
        Me.TXT_BlockPosRelative = New System.Windows.Forms.TextBox()
        Me.CHK_BlockPosReassign = New System.Windows.Forms.CheckBox()
        Me.CMD_OK = New System.Windows.Forms.Button()
        Me.CMD_Cancel = New System.Windows.Forms.Button()
        Me.FDLG_Open = New System.Windows.Forms.OpenFileDialog()
        Me.SuspendLayout()
        '
        'L_GstToEZ
        '
        Me.L_GstToEZ.Location = New System.Drawing.Point(8, 10)
        Me.L_GstToEZ.Name = "L_GstToEZ"
        Me.L_GstToEZ.Size = New System.Drawing.Size(130, 16)
        Me.L_GstToEZ.Text = "Datei Grundstück → EZ:"
        '
        'TXT_GstToEZ
        '
        Me.TXT_GstToEZ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_GstToEZ.Location = New System.Drawing.Point(140, 7)
        Me.TXT_GstToEZ.Name = "TXT_GstToEZ"
        Me.TXT_GstToEZ.Size = New System.Drawing.Size(300, 20)
        Me.TXT_GstToEZ.TabIndex = 0
        '
        'CMD_GstToEZ
        '
        Me.CMD_GstToEZ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_GstToEZ.Location = New System.Drawing.Point(444, 6)
        Me.CMD_GstToEZ.Name = "CMD_GstToEZ"
        Me.CMD_GstToEZ.Size = New System.Drawing.Size(28, 22)
        Me.CMD_GstToEZ.TabIndex = 1
        Me.CMD_GstToEZ.Text = "..."
        '
        'L_EzToEigentuemer
        '
        Me.L_EzToEigentuemer.Location = New System.Drawing.Point(8, 36)
        Me.L_EzToEigentuemer.Name = "L_EzToEigentuemer"
        Me.L_EzToEigentuemer.Size = New System.Drawing.Size(130, 16)
        Me.L_EzToEigentuemer.Text = "Datei EZ → Eigentümer:"
        '
        'TXT_EzToEigentuemer
        '
        Me.TXT_EzToEigentuemer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_EzToEigentuemer.Location = New System.Drawing.Point(140, 33)
        Me.TXT_EzToEigentuemer.Name = "TXT_EzToEigentuemer"
        Me.TXT_EzToEigentuemer.Size = New System.Drawing.Size(300, 20)
        Me.TXT_EzToEigentuemer.TabIndex = 2
        '
        'CMD_EzToEigentuemer
        '
        Me.CMD_EzToEigentuemer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_EzToEigentuemer.Location = New System.Drawing.Point(444, 32)
        Me.CMD_EzToEigentuemer.Name = "CMD_EzToEigentuemer"
        Me.CMD_EzToEigentuemer.Size = New System.Drawing.Size(28, 22)
        Me.CMD_EzToEigentuemer.TabIndex = 3
        Me.CMD_EzToEigentuemer.Text = "..."
        '
        'CMD_Read
        '
        Me.CMD_Read.Location = New System.Drawing.Point(140, 59)
        Me.CMD_Read.Name = "CMD_Read"
        Me.CMD_Read.Size = New System.Drawing.Size(120, 23)
        Me.CMD_Read.TabIndex = 4
        Me.CMD_Read.Text = "Dateien einlesen"
        '
        'TREE_Items
        '
        Me.TREE_Items.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TREE_Items.CheckBoxes = True
        Me.TREE_Items.Location = New System.Drawing.Point(8, 88)
        Me.TREE_Items.Name = "TREE_Items"
        Me.TREE_Items.Size = New System.Drawing.Size(464, 220)
        Me.TREE_Items.TabIndex = 5
        '
        'L_LayerName
        '
        Me.L_LayerName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.L_LayerName.Location = New System.Drawing.Point(8, 317)
        Me.L_LayerName.Name = "L_LayerName"
        Me.L_LayerName.Size = New System.Drawing.Size(130, 16)
        Me.L_LayerName.Text = "Layer:"
        '
        'TXT_LayerName
        '
        Me.TXT_LayerName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TXT_LayerName.Location = New System.Drawing.Point(140, 314)
        Me.TXT_LayerName.Name = "TXT_LayerName"
        Me.TXT_LayerName.Size = New System.Drawing.Size(200, 20)
        Me.TXT_LayerName.TabIndex = 6
        '
        'L_BlockName
        '
        Me.L_BlockName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.L_BlockName.Location = New System.Drawing.Point(8, 343)
        Me.L_BlockName.Name = "L_BlockName"
        Me.L_BlockName.Size = New System.Drawing.Size(130, 16)
        Me.L_BlockName.Text = "Beschriftungsblock:"
        '
        'TXT_BlockName
        '
        Me.TXT_BlockName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TXT_BlockName.Location = New System.Drawing.Point(140, 340)
        Me.TXT_BlockName.Name = "TXT_BlockName"
        Me.TXT_BlockName.Size = New System.Drawing.Size(200, 20)
        Me.TXT_BlockName.TabIndex = 7
        '
        'L_BlockPosRelative
        '
        Me.L_BlockPosRelative.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.L_BlockPosRelative.Location = New System.Drawing.Point(8, 369)
        Me.L_BlockPosRelative.Name = "L_BlockPosRelative"
        Me.L_BlockPosRelative.Size = New System.Drawing.Size(130, 16)
        Me.L_BlockPosRelative.Text = "Abstand zu GNR (dX,dY):"
        '
        'TXT_BlockPosRelative
        '
        Me.TXT_BlockPosRelative.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TXT_BlockPosRelative.Location = New System.Drawing.Point(140, 366)
        Me.TXT_BlockPosRelative.Name = "TXT_BlockPosRelative"
        Me.TXT_BlockPosRelative.Size = New System.Drawing.Size(100, 20)
        Me.TXT_BlockPosRelative.TabIndex = 8
        '
        'CHK_BlockPosReassign
        '
        Me.CHK_BlockPosReassign.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CHK_BlockPosReassign.Location = New System.Drawing.Point(250, 366)
        Me.CHK_BlockPosReassign.Name = "CHK_BlockPosReassign"
        Me.CHK_BlockPosReassign.Size = New System.Drawing.Size(190, 20)
        Me.CHK_BlockPosReassign.TabIndex = 9
        Me.CHK_BlockPosReassign.Text = "alle Beschriftungen verschieben"
        '
        'CMD_OK
        '
        Me.CMD_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_OK.Location = New System.Drawing.Point(316, 396)
        Me.CMD_OK.Name = "CMD_OK"
        Me.CMD_OK.Size = New System.Drawing.Size(75, 23)
        Me.CMD_OK.TabIndex = 10
        Me.CMD_OK.Text = "OK"
        '
        'CMD_Cancel
        '
        Me.CMD_Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CMD_Cancel.Location = New System.Drawing.Point(397, 396)
        Me.CMD_Cancel.Name = "CMD_Cancel"
        Me.CMD_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.CMD_Cancel.TabIndex = 11
        Me.CMD_Cancel.Text = "Abbrechen"
        '
        'FDLG_Open
        '
        Me.FDLG_Open.Filter = "Textdateien (*.csv;*.txt)|*.csv;*.txt|Alle Dateien (*.*)|*.*"
        '
        'F_Eigentuemer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CMD_Cancel
        Me.ClientSize = New System.Drawing.Size(480, 428)
        Me.Controls.Add(Me.L_GstToEZ)
        Me.Controls.Add(Me.TXT_GstToEZ)
        Me.Controls.Add(Me.CMD_GstToEZ)
        Me.Controls.Add(Me.L_EzToEigentuemer)
        Me.Controls.Add(Me.TXT_EzToEigentuemer)
        Me.Controls.Add(Me.CMD_EzToEigentuemer)
        Me.Controls.Add(Me.CMD_Read)
        Me.Controls.Add(Me.TREE_Items)
        Me.Controls.Add(Me.L_LayerName)
        Me.Controls.Add(Me.TXT_LayerName)
        Me.Controls.Add(Me.L_BlockName)
        Me.Controls.Add(Me.TXT_BlockName)
        Me.Controls.Add(Me.L_BlockPosRelative)
        Me.Controls.Add(Me.TXT_BlockPosRelative)
        Me.Controls.Add(Me.CHK_BlockPosReassign)
        Me.Controls.Add(Me.CMD_OK)
        Me.Controls.Add(Me.CMD_Cancel)
        Me.MinimumSize = New System.Drawing.Size(400, 300)
        Me.Name = "F_Eigentuemer"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Grundstücksbeschriftung - Eigentümer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents L_GstToEZ As System.Windows.Forms.Label
    Friend WithEvents TXT_GstToEZ As System.Windows.Forms.TextBox
    Friend WithEvents CMD_GstToEZ As System.Windows.Forms.Button
    Friend WithEvents L_EzToEigentuemer As System.Windows.Forms.Label
    Friend WithEvents TXT_EzToEigentuemer As System.Windows.Forms.TextBox
    Friend WithEvents CMD_EzToEigentuemer As System.Windows.Forms.Button
    Friend WithEvents CMD_Read As System.Windows.Forms.Button
    Friend WithEvents TREE_Items As System.Windows.Forms.TreeView
    Friend WithEvents L_LayerName As System.Windows.Forms.Label
    Friend WithEvents TXT_LayerName As System.Windows.Forms.TextBox
    Friend WithEvents L_BlockName As System.Windows.Forms.Label
    Friend WithEvents TXT_BlockName As System.Windows.Forms.TextBox
    Friend WithEvents L_BlockPosRelative As System.Windows.Forms.Label
    Friend WithEvents TXT_BlockPosRelative As System.Windows.Forms.TextBox
    Friend WithEvents CHK_BlockPosReassign As System.Windows.Forms.CheckBox
    Friend WithEvents CMD_OK As System.Windows.Forms.Button
    Friend WithEvents CMD_Cancel As System.Windows.Forms.Button
    Friend WithEvents FDLG_Open As System.Windows.Forms.OpenFileDialog
End Class
