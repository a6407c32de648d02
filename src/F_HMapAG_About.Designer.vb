<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_HMapAG_About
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
        Me.L_ProductName = New System.Windows.Forms.Label()
        Me.L_Version = New System.Windows.Forms.Label()
        Me.L_Copyright = New System.Windows.Forms.Label()
        Me.CMD_OK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'L_ProductName
        '
        Me.L_ProductName.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.L_ProductName.Location = New System.Drawing.Point(12, 12)
        Me.L_ProductName.Name = "L_ProductName"
        Me.L_ProductName.Size = New System.Drawing.Size(300, 24)
        Me.L_ProductName.TabIndex = 0
        '
        'L_Version
        '
        Me.L_Version.Location = New System.Drawing.Point(12, 44)
        Me.L_Version.Name = "L_Version"
        Me.L_Version.Size = New System.Drawing.Size(300, 18)
        Me.L_Version.TabIndex = 1
        '
        'L_Copyright
        '
        Me.L_Copyright.Location = New System.Drawing.Point(12, 66)
        Me.L_Copyright.Name = "L_Copyright"
        Me.L_Copyright.Size = New System.Drawing.Size(300, 36)
        Me.L_Copyright.TabIndex = 2
        '
        'CMD_OK
        '
        Me.CMD_OK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CMD_OK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_OK.Location = New System.Drawing.Point(237, 108)
        Me.CMD_OK.Name = "CMD_OK"
        Me.CMD_OK.Size = New System.Drawing.Size(75, 23)
        Me.CMD_OK.TabIndex = 3
        Me.CMD_OK.Text = "OK"
        '
        'F_HMapAG_About
        '
        Me.AcceptButton = Me.CMD_OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CMD_OK
        Me.ClientSize = New System.Drawing.Size(324, 141)
        Me.Controls.Add(Me.L_ProductName)
        Me.Controls.Add(Me.L_Version)
        Me.Controls.Add(Me.L_Copyright)
        Me.Controls.Add(Me.CMD_OK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "F_HMapAG_About"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Programminfo"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents L_ProductName As System.Windows.Forms.Label
    Friend WithEvents L_Version As System.Windows.Forms.Label
    Friend WithEvents L_Copyright As System.Windows.Forms.Label
    Friend WithEvents CMD_OK As System.Windows.Forms.Button
End Class
