<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_SqlStatement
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
        Me.TXT_SqlStatement = New System.Windows.Forms.TextBox()
        Me.LBL_HelpText = New System.Windows.Forms.Label()
        Me.DGV_Result = New System.Windows.Forms.DataGridView()
        Me.PAN_Buttons = New System.Windows.Forms.Panel()
        Me.LBL_Status = New System.Windows.Forms.Label()
        Me.CMD_Execute = New System.Windows.Forms.Button()
        Me.CMD_Default = New System.Windows.Forms.Button()
        Me.CMD_OK = New System.Windows.Forms.Button()
        Me.CMD_Cancel = New System.Windows.Forms.Button()
        CType(Me.DGV_Result, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PAN_Buttons.SuspendLayout()
        Me.SuspendLayout()
        '
        'LBL_HelpText
        '
        Me.LBL_HelpText.Dock = System.Windows.Forms.DockStyle.Top
        Me.LBL_HelpText.Location = New System.Drawing.Point(0, 0)
        Me.LBL_HelpText.Name = "LBL_HelpText"
        Me.LBL_HelpText.Padding = New System.Windows.Forms.Padding(4)
        Me.LBL_HelpText.Size = New System.Drawing.Size(684, 44)
        Me.LBL_HelpText.TabIndex = 0
        '
        'TXT_SqlStatement
        '
        Me.TXT_SqlStatement.Dock = System.Windows.Forms.DockStyle.Top
        Me.TXT_SqlStatement.Font = New System.Drawing.Font("Courier New", 9.0!)
        Me.TXT_SqlStatement.Location = New System.Drawing.Point(0, 44)
        Me.TXT_SqlStatement.Multiline = True
        Me.TXT_SqlStatement.Name = "TXT_SqlStatement"
        Me.TXT_SqlStatement.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TXT_SqlStatement.Size = New System.Drawing.Size(684, 110)
        Me.TXT_SqlStatement.TabIndex = 1
        '
        'DGV_Result
        '
        Me.DGV_Result.AllowUserToAddRows = False
        Me.DGV_Result.AllowUserToDeleteRows = False
        Me.DGV_Result.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_Result.Location = New System.Drawing.Point(0, 154)
        Me.DGV_Result.Name = "DGV_Result"
        Me.DGV_Result.ReadOnly = True
        Me.DGV_Result.Size = New System.Drawing.Size(684, 227)
        Me.DGV_Result.TabIndex = 2
        '
        'PAN_Buttons
        '
        Me.PAN_Buttons.Controls.Add(Me.LBL_Status)
        Me.PAN_Buttons.Controls.Add(Me.CMD_Execute)
        Me.PAN_Buttons.Controls.Add(Me.CMD_Default)
        Me.PAN_Buttons.Controls.Add(Me.CMD_OK)
        Me.PAN_Buttons.Controls.Add(Me.CMD_Cancel)
        Me.PAN_Buttons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_Buttons.Location = New System.Drawing.Point(0, 381)
        Me.PAN_Buttons.Name = "PAN_Buttons"
        Me.PAN_Buttons.Size = New System.Drawing.Size(684, 36)
        Me.PAN_Buttons.TabIndex = 3
        '
        'LBL_Status
        '
        Me.LBL_Status.AutoSize = True
        Me.LBL_Status.Location = New System.Drawing.Point(230, 11)
        Me.LBL_Status.Name = "LBL_Status"
        Me.LBL_Status.Size = New System.Drawing.Size(0, 13)
        Me.LBL_Status.TabIndex = 4
        '
        'CMD_Execute
        '
        Me.CMD_Execute.Location = New System.Drawing.Point(6, 6)
        Me.CMD_Execute.Name = "CMD_Execute"
        Me.CMD_Execute.Size = New System.Drawing.Size(100, 24)
        Me.CMD_Execute.TabIndex = 0
        Me.CMD_Execute.Text = "Ausführen"
        Me.CMD_Execute.UseVisualStyleBackColor = True
        '
        'CMD_Default
        '
        Me.CMD_Default.Location = New System.Drawing.Point(112, 6)
        Me.CMD_Default.Name = "CMD_Default"
        Me.CMD_Default.Size = New System.Drawing.Size(100, 24)
        Me.CMD_Default.TabIndex = 1
        Me.CMD_Default.Text = "Standard"
        Me.CMD_Default.UseVisualStyleBackColor = True
        '
        'CMD_OK
        '
        Me.CMD_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_OK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CMD_OK.Location = New System.Drawing.Point(496, 6)
        Me.CMD_OK.Name = "CMD_OK"
        Me.CMD_OK.Size = New System.Drawing.Size(88, 24)
        Me.CMD_OK.TabIndex = 2
        Me.CMD_OK.Text = "OK"
        Me.CMD_OK.UseVisualStyleBackColor = True
        '
        'CMD_Cancel
        '
        Me.CMD_Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CMD_Cancel.Location = New System.Drawing.Point(590, 6)
        Me.CMD_Cancel.Name = "CMD_Cancel"
        Me.CMD_Cancel.Size = New System.Drawing.Size(88, 24)
        Me.CMD_Cancel.TabIndex = 3
        Me.CMD_Cancel.Text = "Abbrechen"
        Me.CMD_Cancel.UseVisualStyleBackColor = True
        '
        'F_SqlStatement
        '
        Me.AcceptButton = Me.CMD_OK
        Me.CancelButton = Me.CMD_Cancel
        Me.ClientSize = New System.Drawing.Size(684, 417)
        Me.Controls.Add(Me.DGV_Result)
        Me.Controls.Add(Me.TXT_SqlStatement)
        Me.Controls.Add(Me.LBL_HelpText)
        Me.Controls.Add(Me.PAN_Buttons)
        Me.MinimizeBox = False
        Me.Name = "F_SqlStatement"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Valis - SQL-Statement"
        CType(Me.DGV_Result, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PAN_Buttons.ResumeLayout(False)
        Me.PAN_Buttons.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TXT_SqlStatement As System.Windows.Forms.TextBox
    Friend WithEvents LBL_HelpText As System.Windows.Forms.Label
    Friend WithEvents DGV_Result As System.Windows.Forms.DataGridView
    Friend WithEvents PAN_Buttons As System.Windows.Forms.Panel
    Friend WithEvents LBL_Status As System.Windows.Forms.Label
    Friend WithEvents CMD_Execute As System.Windows.Forms.Button
    Friend WithEvents CMD_Default As System.Windows.Forms.Button
    Friend WithEvents CMD_OK As System.Windows.Forms.Button
    Friend WithEvents CMD_Cancel As System.Windows.Forms.Button
End Class
