<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_BenuetzungsArten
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
        Me.L_TeilungNr = New System.Windows.Forms.Label()
        Me.TXT_TeilungNr = New System.Windows.Forms.TextBox()
        Me.L_AUS = New System.Windows.Forms.Label()
        Me.L_DKMSymbAUS = New System.Windows.Forms.Label()
        Me.COMB_GDBCodeAUS = New System.Windows.Forms.ComboBox()
        Me.L_ZU = New System.Windows.Forms.Label()
        Me.L_DKMSymbZU = New System.Windows.Forms.Label()
        Me.COMB_GDBCodeZU = New System.Windows.Forms.ComboBox()
        Me.CMD_OK = New System.Windows.Forms.Button()
        Me.CMD_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'L_TeilungNr
        '
        Me.L_TeilungNr.Location = New System.Drawing.Point(12, 15)
        Me.L_TeilungNr.Name = "L_TeilungNr"
        Me.L_TeilungNr.Size = New System.Drawing.Size(110, 16)
        Me.L_TeilungNr.Text = "Trennstück-Nr.:"
        '
        'TXT_TeilungNr
        '
        Me.TXT_TeilungNr.Location = New System.Drawing.Point(128, 12)
        Me.TXT_TeilungNr.Name = "TXT_TeilungNr"
        Me.TXT_TeilungNr.Size = New System.Drawing.Size(60, 20)
        Me.TXT_TeilungNr.TabIndex = 0
        '
        'L_AUS
        '
        Me.L_AUS.Location = New System.Drawing.Point(12, 45)
        Me.L_AUS.Name = "L_AUS"
        Me.L_AUS.Size = New System.Drawing.Size(110, 16)
        Me.L_AUS.Text = "Benützung AUS:"
        '
        'L_DKMSymbAUS
        '
        Me.L_DKMSymbAUS.ForeColor = System.Drawing.Color.Gray
        Me.L_DKMSymbAUS.Location = New System.Drawing.Point(128, 45)
        Me.L_DKMSymbAUS.Name = "L_DKMSymbAUS"
        Me.L_DKMSymbAUS.Size = New System.Drawing.Size(220, 16)
        '
        'COMB_GDBCodeAUS
        '
        Me.COMB_GDBCodeAUS.Location = New System.Drawing.Point(12, 64)
        Me.COMB_GDBCodeAUS.Name = "COMB_GDBCodeAUS"
        Me.COMB_GDBCodeAUS.Size = New System.Drawing.Size(336, 21)
        Me.COMB_GDBCodeAUS.TabIndex = 1
        '
        'L_ZU
        '
        Me.L_ZU.Location = New System.Drawing.Point(12, 97)
        Me.L_ZU.Name = "L_ZU"
        Me.L_ZU.Size = New System.Drawing.Size(110, 16)
        Me.L_ZU.Text = "Benützung ZU:"
        '
        'L_DKMSymbZU
        '
        Me.L_DKMSymbZU.ForeColor = System.Drawing.Color.Gray
        Me.L_DKMSymbZU.Location = New System.Drawing.Point(128, 97)
        Me.L_DKMSymbZU.Name = "L_DKMSymbZU"
        Me.L_DKMSymbZU.Size = New System.Drawing.Size(220, 16)
        '
        'COMB_GDBCodeZU
        '
        Me.COMB_GDBCodeZU.Location = New System.Drawing.Point(12, 116)
        Me.COMB_GDBCodeZU.Name = "COMB_GDBCodeZU"
        Me.COMB_GDBCodeZU.Size = New System.Drawing.Size(336, 21)
        Me.COMB_GDBCodeZU.TabIndex = 2
        '
        'CMD_OK
        '
        Me.CMD_OK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_OK.Location = New System.Drawing.Point(192, 152)
        Me.CMD_OK.Name = "CMD_OK"
        Me.CMD_OK.Size = New System.Drawing.Size(75, 23)
        Me.CMD_OK.TabIndex = 3
        Me.CMD_OK.Text = "OK"
        '
        'CMD_Cancel
        '
        Me.CMD_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CMD_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Cancel.Location = New System.Drawing.Point(273, 152)
        Me.CMD_Cancel.Name = "CMD_Cancel"
        Me.CMD_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.CMD_Cancel.TabIndex = 4
        Me.CMD_Cancel.Text = "Abbrechen"
        '
        'F_BenuetzungsArten
        '
        Me.AcceptButton = Me.CMD_OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CMD_Cancel
        Me.ClientSize = New System.Drawing.Size(360, 187)
        Me.Controls.Add(Me.L_TeilungNr)
        Me.Controls.Add(Me.TXT_TeilungNr)
        Me.Controls.Add(Me.L_AUS)
        Me.Controls.Add(Me.L_DKMSymbAUS)
        Me.Controls.Add(Me.COMB_GDBCodeAUS)
        Me.Controls.Add(Me.L_ZU)
        Me.Controls.Add(Me.L_DKMSymbZU)
        Me.Controls.Add(Me.COMB_GDBCodeZU)
        Me.Controls.Add(Me.CMD_OK)
        Me.Controls.Add(Me.CMD_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "F_BenuetzungsArten"
        Me.ShowInTaskbar = False
        Me.Text = "Trennstück - Benützungsarten"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents L_TeilungNr As System.Windows.Forms.Label
    Friend WithEvents TXT_TeilungNr As System.Windows.Forms.TextBox
    Friend WithEvents L_AUS As System.Windows.Forms.Label
    Friend WithEvents L_DKMSymbAUS As System.Windows.Forms.Label
    Friend WithEvents COMB_GDBCodeAUS As System.Windows.Forms.ComboBox
    Friend WithEvents L_ZU As System.Windows.Forms.Label
    Friend WithEvents L_DKMSymbZU As System.Windows.Forms.Label
    Friend WithEvents COMB_GDBCodeZU As System.Windows.Forms.ComboBox
    Friend WithEvents CMD_OK As System.Windows.Forms.Button
    Friend WithEvents CMD_Cancel As System.Windows.Forms.Button
End Class
