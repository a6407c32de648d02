''' <summary>
''' Zeigt den Inhalt der ENVIRONMENT-Datei: Einstellungen und Tabellendateien (mit ihren Einträgen) als
''' Baum, das gewählte Element in der Eigenschaftsanzeige.
''' </summary>
Public Class F_ValisEnvironment

    ''' <summary>Der angezeigte Inhalt (nach "Reset" liest initEnvironment neu ein: dann neu aufbauen).</summary>
    Private pShownContent As ValisEnvironmentContent = Nothing

    ''' <summary>
    ''' Baut den Baum aus dem eingelesenen Inhalt neu auf (Tabellendateien werden dabei gelesen).
    ''' </summary>
    Friend Sub init(ByRef EnvContent As ValisEnvironmentContent)
        pShownContent = EnvContent
        TREE_Environment.BeginUpdate()
        Try
            TREE_Environment.Nodes.Clear()
            PG_Item.SelectedObject = Nothing
            If EnvContent Is Nothing OrElse Not EnvContent.isValid Then
                LBL_EnvFile.Text = "Keine gültige ENVIRONMENT-Datei eingelesen."
                Return
            End If
            LBL_EnvFile.Text = EnvContent.ContentFileName
            For Each item As ValisEnvironmentContent.EnvSettingItem In EnvContent.Content.Values
                Try
                    item.addNode(TREE_Environment)
                Catch ex As Exception
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Anzeigen von '" & item.Name & "'", ex)
                End Try
            Next
            For Each n As TreeNode In TREE_Environment.Nodes
                n.Expand()
            Next
        Finally
            TREE_Environment.EndUpdate()
        End Try
    End Sub

    Private Sub F_ValisEnvironment_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged, MyBase.Activated
        If Me.Visible AndAlso ValisEnvironmentContent.pValisEnvContent IsNot Nothing AndAlso ValisEnvironmentContent.pValisEnvContent IsNot pShownContent Then
            init(ValisEnvironmentContent.pValisEnvContent)
        End If
    End Sub

    Private Sub TREE_Environment_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TREE_Environment.AfterSelect
        PG_Item.SelectedObject = If(e.Node Is Nothing, Nothing, e.Node.Tag)
    End Sub

End Class
