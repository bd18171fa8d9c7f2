' Request and reply shapes for Slack's chat message and file upload calls. The token and channel
' properties have configuration values as initializers, so every new instance carries them without
' the caller setting anything. The Slack class reads them for headers and query strings. The reply
' types follow Slack's ok/error envelope.
Imports Newtonsoft.Json
Imports modEntities

Namespace modWebServices.SlackApi
    Public Class ChatPostMessage
        <JsonProperty("token")>
        Public Property _token As String = cfg_Configuracion.Param_SLACK_TOKEN

        <JsonProperty("channel")>
        Public Property _channel As String = cfg_Configuracion.Param_SLACK_CHANNEL_NAME

        Public Property attachments As List(Of Attachment)
        Public Property text As String
    End Class

    Public Class Attachment
        Public Property text As String
        Public Property id As Integer
        Public Property fallback As String
        Public Property pretext As String
    End Class

    Public Class Message
        Public Property text As String
        Public Property username As String
        Public Property bot_id As String
        ''' <summary>
        ''' An array here and a List in ChatPostMessage; both map to JSON arrays.
        ''' </summary>
        Public Property attachments As Attachment()
        Public Property type As String
        Public Property subtype As String
        Public Property ts As String
    End Class

    Public Class ChatPostMessageResponse
        Public Property ok As Boolean
        Public Property warning As String
        Public Property channel As String
        Public Property ts As String
        Public Property message As Message

        <JsonProperty("error")>
        Public Property error_response As String
        Public Property response_metadata As ResponseMetadata
    End Class
    Public Class ResponseMetadata
        Public Property warnings() As String()
    End Class

    Public Class FilesUpload
        <JsonProperty("token")>
        Public Property _token As String = cfg_Configuracion.Param_SLACK_TOKEN

        Public Property initial_comment As String
        Public Property content As String
        Public Property file As String
        Public Property file_name As String

        ''' <summary>
        ''' File upload takes a channels key, filled from the same configured channel name as chat
        ''' messages.
        ''' </summary>
        <JsonProperty("channels")>
        Public Property _channels As String = cfg_Configuracion.Param_SLACK_CHANNEL_NAME
    End Class

End Namespace
