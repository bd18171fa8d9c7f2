' Sends notifications and files to Slack. PostChatPostMessage builds a ChatPostMessage, whose
' token and channel come from configuration, and adds the product name and version. It posts the
' message as JSON through RestSharp and turns the reply's ok flag into the result; any exception
' becomes False. PostFileUpload sends a file from disk with WebClient, with the token and channels
' in the query string and a bearer header, and returns the ok flag. It has no Try, so network or
' parse errors reach the caller. PostWebhookSlack posts JSON to the configured webhook with
' HttpWebRequest. The nested types describe the upload reply.
Imports RestSharp
Imports Newtonsoft.Json
Imports System.Drawing
Imports modEntities

Namespace modWebServices.SlackApi
    Public Class Slack

        ''' <summary>
        ''' Shared, and set from configuration when the class is first used. A later change to the
        ''' setting is not seen unless this property is assigned again.
        ''' </summary>
        Public Shared Property _baseUrl As String = cfg_Configuracion.Param_SLACK_URL_BASE

        Public Shared Function PostChatPostMessage() As Boolean
            Dim serviceUrl As String = cfg_Configuracion.Param_SLACK_SERVICE_POSTMESSAGE

            Dim obj As New ChatPostMessage

            Dim client As New RestClient(_baseUrl)

            ' The same configured token goes both in the bearer header and in the serialized
            ' body's token field.
            client.AddDefaultHeader("Authorization", String.Format("{0} {1}", "Bearer", obj._token))
            client.AddDefaultHeader("Content-Type", "application/json")

            Dim request As New RestRequest(serviceUrl, Method.POST)

            ' Both strings come from the running assembly's info, so they report whichever
            ' application hosts this code.
            Dim info As String = "Sistema:      " & My.Application.Info.ProductName
            Dim version As String = "Version:   " & My.Application.Info.Version.ToString

            obj.text = "Error en " + info

            With obj
                .attachments = New List(Of Attachment)
                ' The system name goes in the message text and the version in a single attachment
                ' with an empty pretext.
                .attachments.Add(New Attachment With {.text = version, .pretext = ""})

            End With

            ' token and channel are written under their JsonProperty names. attachments and text
            ' keep their property names.
            Dim json As String = JsonConvert.SerializeObject(obj)

            request.AddParameter("application/json", json, ParameterType.RequestBody)

            Try

                ' An empty or unreadable reply body raises an exception in the lines below. The
                ' Catch turns that into False, as it does for any other failure.
                Dim response As IRestResponse = client.Execute(request)

                Dim objResponse As ChatPostMessageResponse = JsonConvert.DeserializeObject(Of ChatPostMessageResponse)(response.Content)
                If objResponse.ok = "true" Then
                    Return True
                Else
                    Return False
                End If


            Catch ex As Exception
                Return False
            End Try


        End Function
        ''' <summary>
        ''' Only pathFile is read, as the file to send. The upload address comes from My.Settings.
        ''' </summary>
        Public Shared Function PostFileUpload(ByVal path As String, ByVal pathFile As String, ByVal fileString As String, img As Image) As Boolean
            '-- ESTE SERVICIO ES PARA ENVIAR IMAGENES --'

            Dim obj As New FilesUpload

            Dim nvc As New Specialized.NameValueCollection

            nvc("token") = obj._token
            nvc("channels") = obj._channels

            Dim webClient As New Net.WebClient()
            webClient.QueryString = nvc
            webClient.Headers.Add("Authorization", String.Format("{0} {1}", "Bearer", obj._token))
            ' UploadFile posts the file as multipart form data and blocks until the reply arrives.
            Dim responseArray As Byte() = webClient.UploadFile(My.Settings.modWebServices_SlackApi_FilesUpload, pathFile)

            ' The reply bytes are decoded as UTF-8 before parsing into SlackFileResponse.
            Dim objResponse As SlackFileResponse = JsonConvert.DeserializeObject(Of SlackFileResponse)(System.Text.Encoding.UTF8.GetString(responseArray))
            Return objResponse.ok
        End Function

        Private Sub PostWebhookSlack()

            Dim conf As New cfg_Configuracion
            Dim request As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(cfg_Configuracion.Param_SLACK_WEBHOOK), System.Net.HttpWebRequest)
            Dim encoding As System.Text.UTF8Encoding = New System.Text.UTF8Encoding()

            Dim dic As New Dictionary(Of String, Object)
            Dim data As String

            Dim innerv As New Dictionary(Of String, Object)


            innerv.Add("type", "mrkdwn")
            innerv.Add("text", "ERROR")

            dic.Add("type", "section")
            dic.Add("text", innerv)

            data = JsonConvert.SerializeObject(dic)
            data = "{""text"":""ERROR me quiero matar!!!""}"


            ' ContentLength must be the byte count, not the character count, because non-ASCII
            ' characters take more than one byte in UTF-8.
            Dim dataBytes() As Byte = encoding.GetBytes(data)

            ' Method, ContentType and ContentLength must be set before GetRequestStream is called,
            ' or the request cannot be configured any more.
            request.Method = "POST"
            request.ContentType = "application/json"
            request.ContentLength = dataBytes.Length

            Using requestStream As System.IO.Stream = request.GetRequestStream()
                requestStream.Write(dataBytes, 0, dataBytes.Length)
            End Using

            ' The request is only sent and answered here. A non-success status makes GetResponse
            ' throw a WebException.
            Dim response As System.Net.WebResponse = request.GetResponse()
        End Sub

        ''' <summary>
        ''' Shape of the file upload reply. When ok is False, error holds Slack's error code.
        ''' </summary>
        Public Class SlackFileResponse
            Public Property ok As Boolean
            Public Property [error] As String
            Public Property file As SlackFile
        End Class
        Public Class SlackFile
            Public Property id As String
            Public Property name As String

        End Class
    End Class
End Namespace
