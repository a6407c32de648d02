Imports Autodesk.AutoCAD.ApplicationServices

Partial Public Class HMapLoad

    Partial Public Class HMapCommands

        ''' <summary>
        ''' AutoCAD quits: HMap is finalized as by HMapUnLoad (settings saved, links closed).
        ''' </summary>
        Private Shared Sub BeginQuit(ByVal sender As Object, ByVal e As EventArgs)
            RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.BeginQuit, AddressOf BeginQuit
            pEventHandler_ApplicationQuit_Active = False
            HMapUnLoad()
        End Sub

    End Class

End Class
