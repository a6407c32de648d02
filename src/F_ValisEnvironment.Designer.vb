<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_ValisEnvironment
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
        Me.LBL_EnvFile = New System.Windows.Forms.Label()
        Me.SPLIT_Main = New System.Windows.Forms.SplitContainer()
        Me.TREE_Environment = New System.Windows.Forms.TreeView()
        Me.PG_Item = New System.Windows.Forms.PropertyGrid()
        CType(Me.SPLIT_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SPLIT_Main.Panel1.SuspendLayout()
        Me.SPLIT_Main.Panel2.SuspendLayout()
        Me.SPLIT_Main.SuspendLayout()
        Me.SuspendLayout()
        '
        'LBL_EnvFile
        '
        Me.LBL_EnvFile.Dock = System.Windows.Forms.DockStyle.Top
        Me.LBL_EnvFile.Location = New System.Drawing.Point(0, 0)
        Me.LBL_EnvFile.Name = "LBL_EnvFile"
        Me.LBL_EnvFile.Padding = New System.Windows.Forms.Padding(4)
        Me.LBL_EnvFile.Size = New System.Drawing.Size(784, 24)
        Me.LBL_EnvFile.TabIndex = 0
        '
        'SPLIT_Main
        '
        Me.SPLIT_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SPLIT_Main.Location = New System.Drawing.Point(0, 24)
        Me.SPLIT_Main.Name = "SPLIT_Main"
        Me.SPLIT_Main.Panel1.Controls.Add(Me.TREE_Environment)
        Me.SPLIT_Main.Panel2.Controls.Add(Me.PG_Item)
        Me.SPLIT_Main.Size = New System.Drawing.Size(784, 437)
        Me.SPLIT_Main.SplitterDistance = 400
        Me.SPLIT_Main.TabIndex = 1
        '
        'TREE_Environment
        '
        Me.TREE_Environment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TREE_Environment.HideSelection = False
        Me.TREE_Environment.Location = New System.Drawing.Point(0, 0)
        Me.TREE_Environment.Name = "TREE_Environment"
        Me.TREE_Environment.Size = New System.Drawing.Size(400, 437)
        Me.TREE_Environment.TabIndex = 0
        '
        'PG_Item
        '
        Me.PG_Item.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PG_Item.HelpVisible = False
        Me.PG_Item.Location = New System.Drawing.Point(0, 0)
        Me.PG_Item.Name = "PG_Item"
        Me.PG_Item.Size = New System.Drawing.Size(380, 437)
        Me.PG_Item.TabIndex = 0
        Me.PG_Item.ToolbarVisible = False
        '
        'F_ValisEnvironment
        '
        Me.ClientSize = New System.Drawing.Size(784, 461)
        Me.Controls.Add(Me.SPLIT_Main)
        Me.Controls.Add(Me.LBL_EnvFile)
        Me.Name = "F_ValisEnvironment"
        Me.ShowInTaskbar = False
        Me.Text = "Valis - Konfigurationsdateien (ENVIRONMENT)"
        Me.SPLIT_Main.Panel1.ResumeLayout(False)
        Me.SPLIT_Main.Panel2.ResumeLayout(False)
        CType(Me.SPLIT_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SPLIT_Main.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LBL_EnvFile As System.Windows.Forms.Label
    Friend WithEvents SPLIT_Main As System.Windows.Forms.SplitContainer
    Friend WithEvents TREE_Environment As System.Windows.Forms.TreeView
    Friend WithEvents PG_Item As System.Windows.Forms.PropertyGrid
End Class
