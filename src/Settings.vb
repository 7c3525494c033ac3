Namespace My

    'This class allows you to handle specific events on the settings class:
    ' The SettingsSaving event is raised before the setting values are saved.
    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Mono writes a setting that was only read, never set, as an empty value. Setting each
        ''' value to itself has every setting written as it stands.
        ''' </summary>
        Private Sub MySettings_SettingsSaving(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each value As System.Configuration.SettingsPropertyValue In PropertyValues
                value.PropertyValue = value.PropertyValue
            Next
        End Sub

    End Class

End Namespace
