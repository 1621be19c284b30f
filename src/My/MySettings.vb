Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Under Mono both user.config files lie on this machine, and Mono reads a Roaming setting back from the
        ''' local one, where it stands without its value: there every setting is kept in the local user.config.
        ''' </summary>
        Public Sub New()
            If Global.System.Type.GetType("Mono.Runtime") Is Nothing Then Return
            For Each setting As Global.System.Configuration.SettingsProperty In Me.Properties
                setting.Attributes.Remove(GetType(Global.System.Configuration.SettingsManageabilityAttribute))
            Next
        End Sub

        ''' <summary>
        ''' Mono's settings provider writes a setting that holds its default (or was never read in the process) as
        ''' an empty value: such a setting is written as its default.
        ''' </summary>
        Public Overrides Sub Save()
            For Each value As Global.System.Configuration.SettingsPropertyValue In Me.PropertyValues
                Dim current As Object = value.PropertyValue ' a setting never read takes its default here
                If value.UsingDefaultValue Then value.SerializedValue = value.Property.DefaultValue
            Next
            MyBase.Save()
        End Sub
    End Class
End Namespace
