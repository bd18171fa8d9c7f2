' Request body for posting a chat message. Token and channel are filled from configuration when an
' instance is built, and are renamed to token and channel.
Imports modEntities
Imports Newtonsoft.Json

Namespace modWebServices.SlackApi
Public Class ChatPostMessage
    <JsonProperty("token")> Public Property _token As String = cfg_Configuracion.Param_SLACK_TOKEN

    <JsonProperty("channel")> Public Property _channel As String = cfg_Configuracion.Param_SLACK_CHANNEL_NAME

    Public Property attachments As List(Of Attachment)

    Public Property text As String
End Class
End Namespace
