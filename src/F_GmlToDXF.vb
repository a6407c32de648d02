''' <summary>
''' GML → DXF: the triangles of all *.gml files of a folder are written into a DXF file
''' (TORTERIOGeomConvert.TORTERIOGeomToTriangles_importFromGML, which also stores the last folder
''' and file in the settings).
''' </summary>
Public Class F_GmlToDXF

    Private Sub F_GmlToDXF_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TXT_SourceFilesFolder.Text = My.Settings.GMLImport_SourceFolder
        TXT_DestDxfFilename.Text = My.Settings.GMLImport_DestDxfFile
    End Sub

    Private Sub CMD_SourceFilesFolder_Click(sender As Object, e As EventArgs) Handles CMD_SourceFilesFolder.Click
        FBDLG_Source.SelectedPath = TXT_SourceFilesFolder.Text
        If FBDLG_Source.ShowDialog(Me) = DialogResult.OK Then TXT_SourceFilesFolder.Text = FBDLG_Source.SelectedPath
    End Sub

    Private Sub CMD_DestDxfFilename_Click(sender As Object, e As EventArgs) Handles CMD_DestDxfFilename.Click
        FDLG_Dest.FileName = TXT_DestDxfFilename.Text
        If FDLG_Dest.ShowDialog(Me) = DialogResult.OK Then TXT_DestDxfFilename.Text = FDLG_Dest.FileName
    End Sub

    Private Sub CMD_Start_Click(sender As Object, e As EventArgs) Handles CMD_Start.Click
        TORTERIOGeomConvert.TORTERIOGeomToTriangles_importFromGML(Me)
    End Sub

End Class
