' Sends notices to Slack in three ways. PostChatPostMessage serializes a ChatPostMessage with the
' product name and version and posts it through RestSharp with a Bearer token. PostFileUpload
' uploads a file through WebClient. PostWebhookSlack posts raw JSON to a configured webhook. URLs,
' token and channel come from cfg_Configuracion statics.
Imports System.IO
Imports System.Net
Imports modEntities
Imports modWebServices.SlackApi
Imports Newtonsoft.Json
Imports RestSharp

Imports System.Text
Imports System.Collections.Specialized

Namespace modWebServices.SlackApi
Public Class Slack
    ''' <summary>
    ''' This is read once, when the shared members are first initialized. Later configuration
    ''' changes don't reach PostChatPostMessage.
    ''' </summary>
    Public Shared Property _baseUrl As String = cfg_Configuracion.Param_SLACK_URL_BASE

    ''' <summary>
    ''' Newtonsoft ignores reply keys that aren't declared here.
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

    Shared Function PostChatPostMessage() As Boolean
        Dim servicio As String = cfg_Configuracion.Param_SLACK_SERVICE_POSTMESSAGE

#Region "BODY"
        Dim oBodySlack As New modWebServices.SlackApi.ChatPostMessage

        Dim oClient As New RestClient(_baseUrl)

        ' The token is taken from the body object just built, which also carries it in the JSON.
        oClient.AddDefaultHeader("Authorization", String.Format("{0} {1}", "Bearer", oBodySlack._token))
        oClient.AddDefaultHeader("Content-Type", "application/json")
        oClient.AddDefaultHeader("Content-Type", "application/x-www-form-urlencoded")

        Dim oReq As New RestRequest(servicio, Method.POST)

        Dim sistema As String = "Sistema:      " & My.Application.Info.ProductName
        Dim versionDesc As String = "Version:   " & My.Application.Info.Version.ToString

        With oBodySlack
            .text = "Error en " & sistema

            Dim oAttachment As New SlackApi.Attachment
            oAttachment.text = versionDesc
            oAttachment.pretext = ""

            .attachments = New List(Of SlackApi.Attachment)
            .attachments.Add(oAttachment)
        End With

        ' With default settings, the unset fallback is written as null and id as 0.
        Dim sJsonBody As String = JsonConvert.SerializeObject(oBodySlack)

        oReq.AddParameter("application/json", sJsonBody, ParameterType.RequestBody)
#End Region

        Try
            Dim resp As IRestResponse = oClient.Execute(oReq)
            ' Any of these ends in the Catch and returns False: a network error, content that
            ' isn't JSON, or an empty reply (which deserializes to Nothing, and then oRespJson.ok
            ' throws).
            Dim oRespJson As SlackApi.ChatPostMessageResponse = JsonConvert.DeserializeObject(Of SlackApi.ChatPostMessageResponse)(resp.Content)

            ' ok is a Boolean, so the string "true" is converted and the test holds exactly when
            ' Slack reported ok.
            If oRespJson.ok = "true" Then
                'todo bien
                Return True
            Else
                'hay errores
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    Shared Function PostFileUpload(path As String, pathFile As String, fileString As String, img As System.Drawing.Image) As Boolean
#Region "BODY"
        Dim oBodySlack As New modWebServices.SlackApi.FilesUpload
        ' The token and channels travel as query-string values, with the token repeated as a
        ' Bearer header. UploadFile posts the file as a multipart body.
        Dim _nvc As New NameValueCollection
        _nvc("token") = oBodySlack._token
        _nvc("channels") = oBodySlack._channels

        Dim _wc As New WebClient()
        _wc.QueryString = _nvc
        _wc.Headers.Add("Authorization", $"{"Bearer"} {oBodySlack._token}")

        Dim responseBytes = _wc.UploadFile("https://slack.com/api/files.upload", "D:\Downloads\test.jpeg")
        Dim responseJson = Encoding.UTF8.GetString(responseBytes)

        Dim responseObject = JsonConvert.DeserializeObject(Of SlackFileResponse)(responseJson)
#End Region

    End Function

    Private Sub PostWebhookSlack()
        Dim oSetup As New cfg_Configuracion
        Dim URL As String = cfg_Configuracion.Param_SLACK_WEBHOOK

        Dim request As HttpWebRequest
        Dim utf8 As UTF8Encoding
        Dim postBytes As Byte()
        Dim response As WebResponse
        request = WebRequest.Create(URL)
        utf8 = New UTF8Encoding

        Dim dict1 As New Dictionary(Of String, Object)
        Dim dict2 As New Dictionary(Of String, Object)
        dict2.Add("type", "mrkdwn")
        dict2.Add("text", "ERROR")
        dict1.Add("type", "section")
        dict1.Add("text", dict2)
        Dim json As String = JsonConvert.SerializeObject(dict1)
        json = "{""text"":""" + "ERROR me quiero matar!!!" + """}"

        postBytes = utf8.GetBytes(json)
        request.Method = "POST"
        request.ContentType = "application/json"
        ' ContentLength counts bytes, not characters, because UTF-8 may use several bytes per
        ' character.
        request.ContentLength = postBytes.Length

        Using requestStream As Stream = request.GetRequestStream()
            'escribir los Bytes en el Requesd
            requestStream.Write(postBytes, 0, postBytes.Length)
        End Using

        'leer la respuesta
        response = request.GetResponse()
    End Sub

End Class
End Namespace
