' Stand-in of Slack's Web API (slack.com/api/) for SlackApi.Slack: chat.postMessage (JSON body) and
' files.upload (multipart form, channels in the query string), with conversations.history and
' files.list to read back what they stored. Every method checks the Bearer token of its
' Authorization header against the tokens of the installed app and answers, like Slack, HTTP 200
' with {"ok": true, ...} or {"ok": false, "error": "not_authed" | "invalid_auth" | ...}. A test
' installs the app with a token by POST /slack/alta_token?token=...
Namespace Stubs
    Public Class Slack
        Implements IServicio

        Private Class Archivo
            Public id As String
            Public name As String
            Public size As Integer
            Public channel As String
        End Class

        Private ReadOnly tokens As New HashSet(Of String)
        Private ReadOnly mensajes As New List(Of JObject)
        Private ReadOnly archivos As New List(Of Archivo)
        Private ts As Long = 1700000000L

        Public ReadOnly Property Prefijo As String Implements IServicio.Prefijo
            Get
                Return "slack"
            End Get
        End Property

        Public Sub Atender(ctx As HttpListenerContext, ruta As String) Implements IServicio.Atender
            If ruta = "/alta_token" Then
                tokens.Add(ctx.Request.QueryString("token"))
                Http.Json(ctx, 200, New JObject From {{"ok", True}})
                Return
            End If

            Dim auth = If(ctx.Request.Headers("Authorization"), "")
            ' Only this header is read; a token passed as a token argument, which Slack also
            ' accepts, gets not_authed here.
            If Not auth.StartsWith("Bearer ") OrElse auth.Length = 7 Then
                Http.Json(ctx, 200, Errores("not_authed"))
                Return
            End If
            If Not tokens.Contains(auth.Substring(7)) Then
                Http.Json(ctx, 200, Errores("invalid_auth"))
                Return
            End If

            Select Case ruta
                Case "/chat.postMessage"
                    Dim cuerpo = LeerArgumentos(ctx)
                    If cuerpo Is Nothing Then
                        Http.Json(ctx, 200, Errores("invalid_json"))
                        Return
                    End If
                    Dim canal = CStr(cuerpo("channel"))
                    ' Any non-empty channel is accepted, where Slack answers channel_not_found for
                    ' an unknown one.
                    If String.IsNullOrEmpty(canal) Then
                        Http.Json(ctx, 200, Errores("channel_not_found"))
                    ElseIf String.IsNullOrEmpty(CStr(cuerpo("text"))) AndAlso cuerpo("attachments") Is Nothing Then
                        Http.Json(ctx, 200, Errores("no_text"))
                    Else
                        ' ts counts up from a fixed value, whereas Slack's holds the posting time.
                        ts += 1
                        Dim mensaje As New JObject From {{"type", "message"}, {"text", cuerpo("text")}, {"ts", ts & ".000100"}}
                        If cuerpo("attachments") IsNot Nothing Then mensaje("attachments") = cuerpo("attachments")
                        mensajes.Add(New JObject From {{"channel", canal}, {"message", mensaje}})
                        Http.Json(ctx, 200, New JObject From {{"ok", True}, {"channel", canal}, {"ts", mensaje("ts")}, {"message", mensaje}})
                    End If
                Case "/files.upload"
                    Dim canal = ctx.Request.QueryString("channels")
                    Dim archivo = LeerArchivo(ctx)
                    If archivo Is Nothing Then
                        Http.Json(ctx, 200, Errores("no_file_data"))
                    Else
                        archivo.id = "F" & (archivos.Count + 1).ToString("D6")
                        archivo.channel = canal
                        archivos.Add(archivo)
                        Http.Json(ctx, 200, New JObject From {{"ok", True}, {"file", Json(archivo)}})
                    End If
                Case "/conversations.history"
                    Dim canal = ctx.Request.QueryString("channel")
                    Http.Json(ctx, 200, New JObject From {{"ok", True},
                        {"messages", New JArray(mensajes.Where(Function(m) CStr(m("channel")) = canal).Reverse.Select(Function(m) m("message")))}})
                Case "/files.list"
                    Dim canal = ctx.Request.QueryString("channel")
                    Http.Json(ctx, 200, New JObject From {{"ok", True},
                        {"files", New JArray(archivos.Where(Function(a) canal Is Nothing OrElse a.channel = canal).Select(Function(a) Json(a)))}})
                Case Else
                    Http.Json(ctx, 200, Errores("unknown_method"))
            End Select
        End Sub

        ''' <summary>
        ''' The arguments of a method, read as Slack reads them: a JSON body only with Content-Type
        ''' application/json, otherwise form fields (attachments as a JSON text). Nothing for bad JSON.
        ''' </summary>
        Private Shared Function LeerArgumentos(ctx As HttpListenerContext) As JObject
            Dim texto = Http.Cuerpo(ctx)
            Try
                If If(ctx.Request.ContentType, "").StartsWith("application/json") Then Return JObject.Parse(texto)
                Dim campos = Web.HttpUtility.ParseQueryString(texto)
                Dim args As New JObject
                For Each k In campos.AllKeys.Where(Function(x) x IsNot Nothing)
                    args(k) = campos(k)
                Next
                If args("attachments") IsNot Nothing Then args("attachments") = JArray.Parse(CStr(args("attachments")))
                Return args
            Catch
                Return Nothing
            End Try
        End Function

        Private Shared Function Errores(codigo As String) As JObject
            Return New JObject From {{"ok", False}, {"error", codigo}}
        End Function

        Private Shared Function Json(a As Archivo) As JObject
            Return New JObject From {{"id", a.id}, {"name", a.name}, {"size", a.size}, {"channels", New JArray(a.channel)}}
        End Function

        ''' <summary>The part of the multipart/form-data body that carries a file name, or Nothing.</summary>
        Private Shared Function LeerArchivo(ctx As HttpListenerContext) As Archivo
            Dim tipo = If(ctx.Request.ContentType, "")
            Dim i = tipo.IndexOf("boundary=")
            If i < 0 Then Return Nothing
            Dim limite = "--" & tipo.Substring(i + 9).Trim(""""c)
            ' Latin-1 keeps one character per byte, so the file's bytes are counted as sent.
            Dim latin1 = Encoding.GetEncoding(28591)
            Dim cuerpo As String
            Using r As New StreamReader(ctx.Request.InputStream, latin1)
                cuerpo = r.ReadToEnd()
            End Using
            For Each parte In cuerpo.Split({limite}, StringSplitOptions.None)
                Dim fin = parte.IndexOf(vbCrLf & vbCrLf)
                If fin < 0 Then Continue For
                Dim cabecera = parte.Substring(0, fin)
                Dim m = Text.RegularExpressions.Regex.Match(cabecera, "filename=""([^""]*)""")
                If Not m.Success Then Continue For
                Dim contenido = parte.Substring(fin + 4)
                If contenido.EndsWith(vbCrLf) Then contenido = contenido.Substring(0, contenido.Length - 2)
                Return New Archivo With {.name = m.Groups(1).Value, .size = contenido.Length}
            Next
            Return Nothing
        End Function
    End Class
End Namespace
