' Stand-in of the OpenAI chat completions API (POST /openai/v1/chat/completions), in place of
' https://api.openai.com/v1, that OpenAIClient (recommended cart) and api_openai (reading a purchase
' invoice) call. No language model answers here: the reply has the shape of OpenAI's, and its
' content is worked out from the request. With a "json_schema" response format it is the invoice
' read from the files sent (LecturaFactura.vb), fitted to the schema sent, or a refusal where no
' invoice is found; otherwise it is a cart in JSON made from the purchase history in the last user
' message: the products bought more than once (or else the three most bought), each with its
' average quantity. The key (Authorization: Bearer) must look like an OpenAI key, "sk-...".
Namespace Stubs
    Public Class OpenAI
        Implements IServicio

        Public ReadOnly Property Prefijo As String = "openai" Implements IServicio.Prefijo

        Public Sub Atender(ctx As HttpListenerContext, ruta As String) Implements IServicio.Atender
            Dim clave = If(ctx.Request.Headers("Authorization"), "").Replace("Bearer", "").Trim()
            If ctx.Request.HttpMethod <> "POST" OrElse ruta <> "/v1/chat/completions" Then
                Fallar(ctx, 404, $"Invalid URL ({ctx.Request.HttpMethod} {ruta})", Nothing)
            ElseIf clave = "" Then
                Fallar(ctx, 401, "You didn't provide an API key.", Nothing)
            ElseIf Not clave.StartsWith("sk-") Then
                Fallar(ctx, 401, $"Incorrect API key provided: {clave}.", "invalid_api_key")
            Else
                Dim req = JObject.Parse(Http.Cuerpo(ctx))
                If String.IsNullOrEmpty(CStr(req("model"))) OrElse req("messages") Is Nothing Then
                    Fallar(ctx, 400, "You must provide a model parameter and messages.", Nothing)
                ElseIf CStr(req.SelectToken("response_format.type")) = "json_schema" Then
                    Factura(ctx, req)
                Else
                    Dim usuario = req("messages").LastOrDefault(Function(m) CStr(m("role")) = "user")
                    Responder(ctx, req, Carrito(If(usuario Is Nothing, "", CStr(usuario("content")))).ToString(Newtonsoft.Json.Formatting.None), Nothing)
                End If
            End If
        End Sub

        Private Sub Fallar(ctx As HttpListenerContext, estado As Integer, mensaje As String, codigo As String)
            Http.Json(ctx, estado, New JObject From {{"error", New JObject From {
                {"message", mensaje}, {"type", "invalid_request_error"}, {"param", Nothing}, {"code", codigo}}}})
        End Sub

        Private Sub Responder(ctx As HttpListenerContext, req As JObject, contenido As String, rechazo As String)
            Dim entrada = req("messages").ToString().Length \ 4
            Dim salida = If(If(contenido, rechazo), "").Length \ 4
            Http.Json(ctx, 200, New JObject From {
                {"id", "chatcmpl-" & Guid.NewGuid.ToString("N")}, {"object", "chat.completion"},
                {"created", DateTimeOffset.UtcNow.ToUnixTimeSeconds()}, {"model", req("model")},
                {"choices", New JArray From {New JObject From {{"index", 0}, {"finish_reason", "stop"},
                    {"message", New JObject From {{"role", "assistant"}, {"content", contenido}, {"refusal", rechazo}}}}}},
                {"usage", New JObject From {{"prompt_tokens", entrada}, {"completion_tokens", salida}, {"total_tokens", entrada + salida}}}})
        End Sub

        ''' <summary>The invoice read from the files of the user message, fitted to the schema sent.</summary>
        Private Sub Factura(ctx As HttpListenerContext, req As JObject)
            Dim textos As New List(Of String)
            For Each parte In req("messages").Where(Function(m) CStr(m("role")) = "user").SelectMany(Function(m) m("content").OfType(Of JObject))
                Dim url = If(CStr(parte.SelectToken("image_url.url")), CStr(parte.SelectToken("file.file_data")))
                If url IsNot Nothing Then
                    textos.Add(LecturaFactura.Texto(Convert.FromBase64String(url.Substring(url.IndexOf(",") + 1))))
                ElseIf parte("text") IsNot Nothing Then
                    textos.Add(LecturaFactura.Texto(Encoding.UTF8.GetBytes(CStr(parte("text")))))
                End If
            Next
            Dim cuit As String = Nothing
            Dim fc = LecturaFactura.Leer(String.Join(vbLf, textos), cuit)
            If fc Is Nothing Then
                Responder(ctx, req, Nothing, "No encuentro una factura en los archivos enviados.")
            Else
                Responder(ctx, req, Ajustar(fc, CType(req.SelectToken("response_format.json_schema.schema"), JObject)).ToString(Newtonsoft.Json.Formatting.None), Nothing)
            End If
        End Sub

        ''' <summary>The value with the properties of the schema and no others (strict output).</summary>
        Private Function Ajustar(valor As JToken, esquema As JObject) As JToken
            Select Case CStr(esquema("type"))
                Case "object"
                    Dim o As New JObject
                    For Each p As JProperty In esquema("properties")
                        o(p.Name) = Ajustar(If(TryCast(valor, JObject)?(p.Name), JValue.CreateNull), CType(p.Value, JObject))
                    Next
                    Return o
                Case "array"
                    Return New JArray(If(TryCast(valor, JArray), New JArray).Select(Function(x) Ajustar(x, CType(esquema("items"), JObject))))
                Case "number"
                    Return If(valor.Type = JTokenType.Null, New JValue(0), valor)
                Case Else
                    Return If(valor.Type = JTokenType.Null, New JValue(""), valor)
            End Select
        End Function

        ''' <summary>
        ''' The cart from the purchase history (JSON) in the message: every object with a quantity
        ''' and a product code or name is one product bought once.
        ''' </summary>
        Private Function Carrito(mensaje As String) As JObject
            Dim inicio = mensaje.IndexOfAny({"["c, "{"c})
            Dim historico = If(inicio < 0, New JArray, CType(JToken.Parse(mensaje.Substring(inicio)), JContainer))
            Dim Campo = Function(o As JObject, nombres As String()) nombres.Select(Function(n) o(n)).FirstOrDefault(Function(v) v IsNot Nothing AndAlso v.Type <> JTokenType.Null)
            Dim items = historico.DescendantsAndSelf().OfType(Of JObject).
                Select(Function(o) New With {.codigo = Campo(o, {"codigo", "sku", "producto_id", "id"}), .nombre = Campo(o, {"descripcion", "nombre", "producto", "name"}),
                                             .cantidad = Campo(o, {"cantidad", "quantity", "qty"})}).
                Where(Function(i) i.cantidad IsNot Nothing AndAlso (i.codigo IsNot Nothing OrElse i.nombre IsNot Nothing)).ToList()
            Dim productos = items.GroupBy(Function(i) CStr(If(i.codigo, i.nombre))).
                Select(Function(g) New With {.codigo = g.Key, .nombre = CStr(g.First().nombre), .veces = g.Count(), .cantidad = g.Sum(Function(i) CDec(i.cantidad))}).
                OrderByDescending(Function(p) p.veces).ThenByDescending(Function(p) p.cantidad).ToList()
            Dim elegidos = If(productos.Any(Function(p) p.veces > 1), productos.Where(Function(p) p.veces > 1), productos.Take(3))
            Return New JObject From {{"carrito", New JArray(elegidos.Select(Function(p) New JObject From {
                {"codigo", p.codigo}, {"descripcion", p.nombre}, {"cantidad", Math.Max(1, Math.Round(p.cantidad / p.veces))}, {"veces_comprado", p.veces}}))}}
        End Function
    End Class
End Namespace
