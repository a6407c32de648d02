<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_GmlToDXF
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
        Me.L_SourceFilesFolder = New System.Windows.Forms.Label()
        Me.TXT_SourceFilesFolder = New System.Windows.Forms.TextBox()
        Me.CMD_SourceFilesFolder = New System.Windows.Forms.Button()
        Me.L_DestDxfFilename = New System.Windows.Forms.Label()
        Me.TXT_DestDxfFilename = New System.Windows.Forms.TextBox()
        Me.CMD_DestDxfFilename = New System.Windows.Forms.Button()
        Me.L_EraseExistingTriangles = New System.Windows.Forms.Label()
        Me.PROG_EraseExistingTriangles = New System.Windows.Forms.ProgressBar()
        Me.L_ImportNewTriangles = New System.Windows.Forms.Label()
        Me.PROG_ImportNewTriangles = New System.Windows.Forms.ProgressBar()
        Me.L_CurrentFileName = New System.Windows.Forms.Label()
        Me.CMD_Start = New System.Windows.Forms.Button()
        Me.CMD_Close = New System.Windows.Forms.Button()
        Me.FBDLG_Source = New System.Windows.Forms.FolderBrowserDialog()
        Me.FDLG_Dest = New System.Windows.Forms.SaveFileDialog()
        Me.SuspendLayout()
        '
        'L_SourceFilesFolder
        '
        Me.L_SourceFilesFolder.Location = New System.Drawing.Point(8, 10)
        Me.L_SourceFilesFolder.Name = "L_SourceFilesFolder"
        Me.L_SourceFilesFolder.Size = New System.Drawing.Size(110, 16)
        Me.L_SourceFilesFolder.Text = "GML-Verzeichnis:"
        '
        'TXT_SourceFilesFolder
        '
        Me.TXT_SourceFilesFolder.Location = New System.Drawing.Point(120, 7)
        Me.TXT_SourceFilesFolder.Name = "TXT_SourceFilesFolder"
        Me.TXT_SourceFilesFolder.Size = New System.Drawing.Size(300, 20)
        Me.TXT_SourceFilesFolder.TabIndex = 0
        '
        'CMD_SourceFilesFolder
        '
        Me.CMD_SourceFilesFolder.Location = New System.Drawing.Point(424, 6)
        Me.CMD_SourceFilesFolder.Name = "CMD_SourceFilesFolder"
        Me.CMD_SourceFilesFolder.Size = New System.Drawing.Size(28, 22)
        Me.CMD_SourceFilesFolder.TabIndex = 1
        Me.CMD_SourceFilesFolder.Text = "..."
        '
        'L_DestDxfFilename
        '
        Me.L_DestDxfFilename.Location = New System.Drawing.Point(8, 36)
        Me.L_DestDxfFilename.Name = "L_DestDxfFilename"
        Me.L_DestDxfFilename.Size = New System.Drawing.Size(110, 16)
        Me.L_DestDxfFilename.Text = "DXF-Zieldatei:"
        '
        'TXT_DestDxfFilename
        '
        Me.TXT_DestDxfFilename.Location = New System.Drawing.Point(120, 33)
        Me.TXT_DestDxfFilename.Name = "TXT_DestDxfFilename"
        Me.TXT_DestDxfFilename.Size = New System.Drawing.Size(300, 20)
        Me.TXT_DestDxfFilename.TabIndex = 2
        '
        'CMD_DestDxfFilename
        '
        Me.CMD_DestDxfFilename.Location = New System.Drawing.Point(424, 32)
        Me.CMD_DestDxfFilename.Name = "CMD_DestDxfFilename"
        Me.CMD_DestDxfFilename.Size = New System.Drawing.Size(28, 22)
        Me.CMD_DestDxfFilename.TabIndex = 3
        Me.CMD_DestDxfFilename.Text = "..."
        '
        'L_EraseExistingTriangles
        '
        Me.L_EraseExistingTriangles.Location = New System.Drawing.Point(8, 66)
        Me.L_EraseExistingTriangles.Name = "L_EraseExistingTriangles"
        Me.L_EraseExistingTriangles.Size = New System.Drawing.Size(110, 16)
        Me.L_EraseExistingTriangles.Text = "Bestand löschen:"
        '
        'PROG_EraseExistingTriangles
        '
        Me.PROG_EraseExistingTriangles.Location = New System.Drawing.Point(120, 64)
        Me.PROG_EraseExistingTriangles.Name = "PROG_EraseExistingTriangles"
        Me.PROG_EraseExistingTriangles.Size = New System.Drawing.Size(332, 18)
        '
        'L_ImportNewTriangles
        '
        Me.L_ImportNewTriangles.Location = New System.Drawing.Point(8, 92)
        Me.L_ImportNewTriangles.Name = "L_ImportNewTriangles"
        Me.L_ImportNewTriangles.Size = New System.Drawing.Size(110, 16)
        Me.L_ImportNewTriangles.Text = "Dreiecke einlesen:"
        '
        'PROG_ImportNewTriangles
        '
        Me.PROG_ImportNewTriangles.Location = New System.Drawing.Point(120, 90)
        Me.PROG_ImportNewTriangles.Name = "PROG_ImportNewTriangles"
        Me.PROG_ImportNewTriangles.Size = New System.Drawing.Size(332, 18)
        '
        'L_CurrentFileName
        '
        Me.L_CurrentFileName.Location = New System.Drawing.Point(120, 112)
        Me.L_CurrentFileName.Name = "L_CurrentFileName"
        Me.L_CurrentFileName.Size = New System.Drawing.Size(332, 16)
        '
        'CMD_Start
        '
        Me.CMD_Start.Location = New System.Drawing.Point(296, 136)
        Me.CMD_Start.Name = "CMD_Start"
        Me.CMD_Start.Size = New System.Drawing.Size(75, 23)
        Me.CMD_Start.TabIndex = 4
        Me.CMD_Start.Text = "Start"
        '
        'CMD_Close
        '
        Me.CMD_Close.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CMD_Close.Location = New System.Drawing.Point(377, 136)
        Me.CMD_Close.Name = "CMD_Close"
        Me.CMD_Close.Size = New System.Drawing.Size(75, 23)
        Me.CMD_Close.TabIndex = 5
        Me.CMD_Close.Text = "Schließen"
        '
        'FDLG_Dest
        '
        Me.FDLG_Dest.DefaultExt = "dxf"
        Me.FDLG_Dest.Filter = "DXF-Dateien (*.dxf)|*.dxf"
        Me.FDLG_Dest.OverwritePrompt = False
        '
        'F_GmlToDXF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CMD_Close
        Me.ClientSize = New System.Drawing.Size(460, 168)
        Me.Controls.Add(Me.L_SourceFilesFolder)
        Me.Controls.Add(Me.TXT_SourceFilesFolder)
        Me.Controls.Add(Me.CMD_SourceFilesFolder)
        Me.Controls.Add(Me.L_DestDxfFilename)
        Me.Controls.Add(Me.TXT_DestDxfFilename)
        Me.Controls.Add(Me.CMD_DestDxfFilename)
        Me.Controls.Add(Me.L_EraseExistingTriangles)
        Me.Controls.Add(Me.PROG_EraseExistingTriangles)
        Me.Controls.Add(Me.L_ImportNewTriangles)
        Me.Controls.Add(Me.PROG_ImportNewTriangles)
        Me.Controls.Add(Me.L_CurrentFileName)
        Me.Controls.Add(Me.CMD_Start)
        Me.Controls.Add(Me.CMD_Close)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "F_GmlToDXF"
        Me.ShowInTaskbar = False
        Me.Text = "GML → DXF (Dreiecke)"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents L_SourceFilesFolder As System.Windows.Forms.Label
    Friend WithEvents TXT_SourceFilesFolder As System.Windows.Forms.TextBox
    Friend WithEvents CMD_SourceFilesFolder As System.Windows.Forms.Button
    Friend WithEvents L_DestDxfFilename As System.Windows.Forms.Label
    Friend WithEvents TXT_DestDxfFilename As System.Windows.Forms.TextBox
    Friend WithEvents CMD_DestDxfFilename As System.Windows.Forms.Button
    Friend WithEvents L_EraseExistingTriangles As System.Windows.Forms.Label
    Friend WithEvents PROG_EraseExistingTriangles As System.Windows.Forms.ProgressBar
    Friend WithEvents L_ImportNewTriangles As System.Windows.Forms.Label
    Friend WithEvents PROG_ImportNewTriangles As System.Windows.Forms.ProgressBar
    Friend WithEvents L_CurrentFileName As System.Windows.Forms.Label
    Friend WithEvents CMD_Start As System.Windows.Forms.Button
    Friend WithEvents CMD_Close As System.Windows.Forms.Button
    Friend WithEvents FBDLG_Source As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents FDLG_Dest As System.Windows.Forms.SaveFileDialog
End Class
