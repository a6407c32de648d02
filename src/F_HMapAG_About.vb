''' <summary>
''' Programminfo (AG_PROGINFO): product, version and date of the plug-in. The caller puts the product
''' name ("Autograf"/"HMap") in front of the title.
''' </summary>
Public Class F_HMapAG_About

    Private Sub F_HMapAG_About_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim asmFile As New System.IO.FileInfo(GetType(F_HMapAG_About).Assembly.Location)
        L_ProductName.Text = HMapLoad.ProductDisplayName
        L_Version.Text = "Version " & My.Application.Info.Version.ToString & "  (" & asmFile.LastWriteTime.ToString("dd.MM.yyyy") & ")"
        L_Copyright.Text = My.Application.Info.Copyright
    End Sub

End Class
