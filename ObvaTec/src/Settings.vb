Namespace My

    Partial Friend NotInheritable Class MySettings

        ' Mono writes a setting still at its default as an empty value, so each is set to itself before a save.
        Private Sub MySettings_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each v As System.Configuration.SettingsPropertyValue In PropertyValues
                v.PropertyValue = v.PropertyValue
            Next
        End Sub
    End Class
End Namespace
