<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UC_HMapConfig
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PG_Settings = New System.Windows.Forms.PropertyGrid()
        Me.PAN_Bottom = New System.Windows.Forms.Panel()
        Me.CMD_Reload = New System.Windows.Forms.Button()
        Me.CMD_Save = New System.Windows.Forms.Button()
        Me.TTMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.PAN_Bottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PG_Settings
        '
        Me.PG_Settings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PG_Settings.Location = New System.Drawing.Point(0, 0)
        Me.PG_Settings.Name = "PG_Settings"
        Me.PG_Settings.PropertySort = System.Windows.Forms.PropertySort.Categorized
        Me.PG_Settings.Size = New System.Drawing.Size(366, 470)
        Me.PG_Settings.TabIndex = 0
        Me.PG_Settings.ToolbarVisible = False
        '
        'PAN_Bottom
        '
        Me.PAN_Bottom.Controls.Add(Me.CMD_Reload)
        Me.PAN_Bottom.Controls.Add(Me.CMD_Save)
        Me.PAN_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_Bottom.Location = New System.Drawing.Point(0, 470)
        Me.PAN_Bottom.Name = "PAN_Bottom"
        Me.PAN_Bottom.Padding = New System.Windows.Forms.Padding(3)
        Me.PAN_Bottom.Size = New System.Drawing.Size(366, 30)
        Me.PAN_Bottom.TabIndex = 1
        '
        'CMD_Reload
        '
        Me.CMD_Reload.Dock = System.Windows.Forms.DockStyle.Left
        Me.CMD_Reload.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Reload.Location = New System.Drawing.Point(3, 3)
        Me.CMD_Reload.Name = "CMD_Reload"
        Me.CMD_Reload.Size = New System.Drawing.Size(120, 24)
        Me.CMD_Reload.TabIndex = 1
        Me.CMD_Reload.Text = "Verwerfen"
        Me.TTMain.SetToolTip(Me.CMD_Reload, "Gespeicherte Einstellungen wieder laden")
        '
        'CMD_Save
        '
        Me.CMD_Save.Dock = System.Windows.Forms.DockStyle.Right
        Me.CMD_Save.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Save.Location = New System.Drawing.Point(243, 3)
        Me.CMD_Save.Name = "CMD_Save"
        Me.CMD_Save.Size = New System.Drawing.Size(120, 24)
        Me.CMD_Save.TabIndex = 0
        Me.CMD_Save.Text = "Speichern"
        Me.TTMain.SetToolTip(Me.CMD_Save, "Einstellungen speichern (Module wirken beim nächsten Start)")
        '
        'UC_HMapConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PG_Settings)
        Me.Controls.Add(Me.PAN_Bottom)
        Me.Name = "UC_HMapConfig"
        Me.Size = New System.Drawing.Size(366, 500)
        Me.PAN_Bottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PG_Settings As System.Windows.Forms.PropertyGrid
    Friend WithEvents PAN_Bottom As System.Windows.Forms.Panel
    Friend WithEvents CMD_Reload As System.Windows.Forms.Button
    Friend WithEvents CMD_Save As System.Windows.Forms.Button
    Friend WithEvents TTMain As System.Windows.Forms.ToolTip
End Class
