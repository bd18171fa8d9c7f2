' Upload settings whose token and channels default from configuration. PostFileUpload copies those
' two into its query string and Authorization header.
Imports modEntities
Imports Newtonsoft.Json

Namespace modWebServices.SlackApi
Public Class FilesUpload
    <JsonProperty("token")> Public Property _token As String = cfg_Configuracion.Param_SLACK_TOKEN
    Public Property initial_comment As String
    Public Property content As String
    Public Property file As String
    Public Property file_name As String
    <JsonProperty("channels")> Public Property _channels As String = cfg_Configuracion.Param_SLACK_CHANNEL_NAME
End Class
End Namespace
