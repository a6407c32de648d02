<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UC_HMapAGMainUI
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
        Me.PAN_Top = New System.Windows.Forms.Panel()
        Me.COMB_Actions = New System.Windows.Forms.ComboBox()
        Me.TXT_Command = New System.Windows.Forms.TextBox()
        Me.PGMain = New System.Windows.Forms.PropertyGrid()
        Me.PAN_Bottom = New System.Windows.Forms.Panel()
        Me.CMD_Start = New System.Windows.Forms.Button()
        Me.TTMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.PAN_Top.SuspendLayout()
        Me.PAN_Bottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PAN_Top
        '
        Me.PAN_Top.Controls.Add(Me.TXT_Command)
        Me.PAN_Top.Controls.Add(Me.COMB_Actions)
        Me.PAN_Top.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_Top.Location = New System.Drawing.Point(0, 0)
        Me.PAN_Top.Name = "PAN_Top"
        Me.PAN_Top.Padding = New System.Windows.Forms.Padding(3)
        Me.PAN_Top.Size = New System.Drawing.Size(366, 50)
        Me.PAN_Top.TabIndex = 0
        '
        'COMB_Actions
        '
        Me.COMB_Actions.Dock = System.Windows.Forms.DockStyle.Top
        Me.COMB_Actions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_Actions.Location = New System.Drawing.Point(3, 3)
        Me.COMB_Actions.MaxDropDownItems = 30
        Me.COMB_Actions.Name = "COMB_Actions"
        Me.COMB_Actions.Size = New System.Drawing.Size(360, 21)
        Me.COMB_Actions.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_Actions, "Aktion wählen")
        '
        'TXT_Command
        '
        Me.TXT_Command.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TXT_Command.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TXT_Command.Location = New System.Drawing.Point(3, 34)
        Me.TXT_Command.Name = "TXT_Command"
        Me.TXT_Command.ReadOnly = True
        Me.TXT_Command.Size = New System.Drawing.Size(360, 13)
        Me.TXT_Command.TabIndex = 1
        Me.TXT_Command.TabStop = False
        Me.TXT_Command.Tag = "Befehl:"
        '
        'PGMain
        '
        Me.PGMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PGMain.Location = New System.Drawing.Point(0, 50)
        Me.PGMain.Name = "PGMain"
        Me.PGMain.Size = New System.Drawing.Size(366, 420)
        Me.PGMain.TabIndex = 1
        Me.PGMain.ToolbarVisible = False
        '
        'PAN_Bottom
        '
        Me.PAN_Bottom.Controls.Add(Me.CMD_Start)
        Me.PAN_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_Bottom.Location = New System.Drawing.Point(0, 470)
        Me.PAN_Bottom.Name = "PAN_Bottom"
        Me.PAN_Bottom.Padding = New System.Windows.Forms.Padding(3)
        Me.PAN_Bottom.Size = New System.Drawing.Size(366, 30)
        Me.PAN_Bottom.TabIndex = 2
        '
        'CMD_Start
        '
        Me.CMD_Start.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CMD_Start.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Start.Location = New System.Drawing.Point(3, 3)
        Me.CMD_Start.Name = "CMD_Start"
        Me.CMD_Start.Size = New System.Drawing.Size(360, 24)
        Me.CMD_Start.TabIndex = 0
        Me.CMD_Start.Text = "Start / OK"
        Me.TTMain.SetToolTip(Me.CMD_Start, "Gewählte Aktion mit den Einstellungen starten")
        '
        'UC_HMapAGMainUI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PGMain)
        Me.Controls.Add(Me.PAN_Bottom)
        Me.Controls.Add(Me.PAN_Top)
        Me.Name = "UC_HMapAGMainUI"
        Me.Size = New System.Drawing.Size(366, 500)
        Me.PAN_Top.ResumeLayout(False)
        Me.PAN_Top.PerformLayout()
        Me.PAN_Bottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PAN_Top As System.Windows.Forms.Panel
    Friend WithEvents COMB_Actions As System.Windows.Forms.ComboBox
    Friend WithEvents TXT_Command As System.Windows.Forms.TextBox
    Friend WithEvents PGMain As System.Windows.Forms.PropertyGrid
    Friend WithEvents PAN_Bottom As System.Windows.Forms.Panel
    Friend WithEvents CMD_Start As System.Windows.Forms.Button
    Friend WithEvents TTMain As System.Windows.Forms.ToolTip
End Class
