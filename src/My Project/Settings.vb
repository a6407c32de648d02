' User code of My.Settings (the generated part is Settings.Designer.vb).
Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Mono's settings provider writes every setting to user.config, and a setting that was not
        ''' changed in this session is written empty (a String then reloads as ""). Marking every
        ''' value as changed before the save writes the real values. On .NET this only means that
        ''' all settings are stored, not just the changed ones.
        ''' </summary>
        Private Sub MySettings_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each value As System.Configuration.SettingsPropertyValue In Me.PropertyValues
                value.PropertyValue = value.PropertyValue
            Next
        End Sub

    End Class

End Namespace
