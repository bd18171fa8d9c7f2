Imports System.Configuration

Namespace My
    ''' <summary>
    ''' The values that the program's .config file gives the library's settings. Mono's settings
    ''' provider drops them (it reads the user-scoped ones and then puts their defaults back, and in
    ''' a host with no entry program it reads another file), so they are read here from the file's
    ''' sections once the settings are loaded.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Private Sub MySettings_SettingsLoaded(sender As Object, e As SettingsLoadedEventArgs) Handles Me.SettingsLoaded
            For Each grupo In {"applicationSettings", "userSettings"}
                Dim seccion = TryCast(ConfigurationManager.GetSection(grupo & "/My.MySettings"), ClientSettingsSection)
                If seccion Is Nothing Then Continue For
                For Each s As SettingElement In seccion.Settings
                    If Me.Properties(s.Name) IsNot Nothing AndAlso s.Value.ValueXml IsNot Nothing Then
                        Me.PropertyValues(s.Name).PropertyValue = Convert.ChangeType(s.Value.ValueXml.InnerText, Me.Properties(s.Name).PropertyType)
                    End If
                Next
            Next
        End Sub
    End Class
End Namespace
