Namespace My
    Partial Friend NotInheritable Class MySettings
        ''' <summary>
        ''' Mono's settings provider writes a value that is still its default as an empty text, and the
        ''' next start reads that empty text back. Each value is set again before saving, so that its
        ''' own text is written.
        ''' </summary>
        Private Sub WriteDefaultValues(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each value As System.Configuration.SettingsPropertyValue In PropertyValues
                value.PropertyValue = value.PropertyValue
            Next
        End Sub
    End Class
End Namespace
