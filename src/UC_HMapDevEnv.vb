''' <summary>
''' Palette "DevEnv" (developer tab). The program calls nothing on it but its construction and
''' myFinalize, so it carries no controls.
''' </summary>
Public Class UC_HMapDevEnv
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Disposes the control. It must not be used afterwards.
    ''' </summary>
    Public Sub myFinalize()
        MyBase.Dispose()
    End Sub
End Class
