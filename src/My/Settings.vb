Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Mono saves a setting that was never assigned as an empty value, so these three, whose defaults
        ''' are not empty, would read back blank at the next start. Assigned, they are saved as they are.
        ''' </summary>
        Private Sub MySettings_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            AgentId = AgentId
            ZielPvsId = ZielPvsId
            GdtCharset = GdtCharset
        End Sub

    End Class

End Namespace
