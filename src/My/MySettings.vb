Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Reads every setting before saving: Mono's settings provider writes a setting that was never
        ''' read in the process as an empty value, which would blank it for the rest of the session.
        ''' </summary>
        Public Overrides Sub Save()
            For Each setting As Global.System.Configuration.SettingsProperty In Me.Properties
                Dim value As Object = Me(setting.Name)
            Next
            MyBase.Save()
        End Sub
    End Class
End Namespace
