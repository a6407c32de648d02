' Mono's WinForms bindings do not follow the PropertyChanged event of their data source as .NET's do: when the
' program changes a bound setting (e.g. the next point number after renumbering), the bound control reads it again.
Partial Public Class UC_HMapMainUI

    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        RemoveHandler My.Settings.PropertyChanged, AddressOf Settings_PropertyChanged
        AddHandler My.Settings.PropertyChanged, AddressOf Settings_PropertyChanged
    End Sub

    Private Sub Settings_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        For Each c As Control In New Control() {TXT_Point_VorgabePNr, CHK_Point_KGNrUsed, CHK_BlockInsert_DrawBlockOnZ0, CHK_BlockInsert_RotAngleToDisplay}
            For Each b As Binding In c.DataBindings
                If b.BindingMemberInfo.BindingField = e.PropertyName Then b.ReadValue()
            Next
        Next
    End Sub

End Class
