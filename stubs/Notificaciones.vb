' Stand-in of the payment notification server: the company's own server that receives the payment
' notices (webhooks) of the payment platforms and keeps the payment logs. The library reaches it
' at the parameter URL_API_NOTIFICACION_PAGOS (here http://127.0.0.1:<port>/notificaciones).
' It keeps the notifications and the logs in memory:
'   POST /pagos/{plataforma}[/{dispositivo}]  a notice from the platform (no token): stored as
'                                             pending, with the raw body as respuesta
'   GET  /pagos/{plataforma}/{usuario}        the notifications of that user (the platform's
'                                             account id); filters estado, dispositivo (0 or none:
'                                             every till) and updated_at (from, local time)
'   PUT  /pagos/{plataforma}/{id}             the checked payment: a body with "status" becomes the
'                                             notification's respuesta and state; other keys are set
'   PagoTIC (plataforma paypertic) sends the payment itself (its id is the key) and the library
'   posts its payment requests too: a notice of a known payment updates its notification, whose
'   respuesta is the payment as JSON; the device is the payment's Clover merchant_id or, for a
'   link, the external_reference of its first detail; procesado starts at 0.
'   GET  /pagos/paypertic/search              filters dispositivo (when given, even empty),
'                                             updated_at (from, local time), estado, procesado
'   GET  /pagos/paypertic/{payment id}        the notification of that payment
'   POST /logs, GET /logs                     payment logs; filters clave, external_reference,
'                                             nivel, evento, notificacion_id, desde, hasta, limit
' Every call but the notices needs a header "Authorization: Bearer <token>".
Namespace Stubs
    Public Class Notificaciones
        Implements IServicio

        Private ReadOnly notificaciones As New List(Of JObject)
        Private ReadOnly logs As New List(Of JObject)
        Private ultimoId As Integer
        Private ultimoLogId As Integer

        Public ReadOnly Property Prefijo As String = "notificaciones" Implements IServicio.Prefijo

        Public Sub Atender(ctx As HttpListenerContext, ruta As String) Implements IServicio.Atender
            Dim metodo = ctx.Request.HttpMethod
            Dim partes = ruta.Trim("/"c).Split("/"c)
            If metodo = "POST" AndAlso partes.Length >= 2 AndAlso partes(0) = "pagos" AndAlso partes(1) = "paypertic" Then
                RecibirPagoTic(ctx, Http.Cuerpo(ctx))
                Return
            ElseIf metodo = "POST" AndAlso partes.Length >= 2 AndAlso partes(0) = "pagos" Then
                Recibir(ctx, partes(1), If(partes.Length > 2, partes(2), ""), Http.Cuerpo(ctx))
                Return
            End If
            Dim auth = If(ctx.Request.Headers("Authorization"), "")
            If Not auth.StartsWith("Bearer ") OrElse auth.Substring(7).Trim() = "" Then
                Http.Json(ctx, 401, New JObject From {{"message", "Unauthorized"}})
            ElseIf metodo = "GET" AndAlso partes.Length = 3 AndAlso partes(0) = "pagos" AndAlso partes(1) = "paypertic" Then
                If partes(2) = "search" Then
                    Buscar(ctx, ctx.Request.QueryString)
                Else
                    Dim n = notificaciones.LastOrDefault(Function(x) CStr(x("plataforma")) = "PAYPERTIC" AndAlso CStr(x("clave")) = partes(2))
                    If n Is Nothing Then
                        Http.Json(ctx, 404, New JObject From {{"message", $"no notification of payment {partes(2)}"}})
                    Else
                        Http.Json(ctx, 200, n)
                    End If
                End If
            ElseIf metodo = "GET" AndAlso partes.Length = 3 AndAlso partes(0) = "pagos" Then
                Listar(ctx, partes(1), partes(2), ctx.Request.QueryString)
            ElseIf metodo = "PUT" AndAlso partes.Length = 3 AndAlso partes(0) = "pagos" Then
                Actualizar(ctx, partes(1), partes(2), Http.Cuerpo(ctx))
            ElseIf metodo = "POST" AndAlso ruta = "/logs" Then
                RegistrarLog(ctx, JObject.Parse(Http.Cuerpo(ctx)))
            ElseIf metodo = "GET" AndAlso ruta = "/logs" Then
                ListarLogs(ctx, ctx.Request.QueryString)
            Else
                Http.Json(ctx, 404, New JObject From {{"message", $"Cannot {metodo} {ruta}"}})
            End If
        End Sub

        Private Shared Function Fecha(d As DateTime) As String
            Return d.ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ssZ")
        End Function

        ''' <summary>A date sent by the ERP (its local time), or Nothing when absent or unreadable.</summary>
        Private Shared Function FechaLocal(texto As String) As DateTime?
            Dim d As DateTime
            If DateTime.TryParse(texto, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AssumeLocal, d) Then Return d.ToUniversalTime()
            Return Nothing
        End Function

        ''' <summary>The body as a JSON object; Nothing, answered with 400, when it is not one.</summary>
        Private Shared Function Objeto(ctx As HttpListenerContext, cuerpo As String) As JObject
            Try
                Return JObject.Parse(cuerpo)
            Catch
                Http.Json(ctx, 400, New JObject From {{"message", "the body is not JSON"}})
                Return Nothing
            End Try
        End Function

        Private Sub Recibir(ctx As HttpListenerContext, plataforma As String, dispositivo As String, cuerpo As String)
            Dim aviso = Objeto(ctx, cuerpo)
            If aviso Is Nothing Then Return
            ultimoId += 1
            Dim clave = If(aviso.SelectToken("data.id"), aviso("id"))
            Dim n As New JObject From {
                {"id", ultimoId}, {"plataforma", plataforma.ToUpperInvariant()}, {"respuesta", cuerpo},
                {"clave", If(clave Is Nothing, "", CStr(clave))}, {"cliente", ""}, {"estado", "pending"},
                {"usuario", If(CStr(aviso("user_id")), "")}, {"dispositivo", dispositivo}, {"updated_at", Fecha(DateTime.Now)}}
            notificaciones.Add(n)
            Http.Json(ctx, 201, New JObject From {{"id", ultimoId}})
        End Sub

        ''' <summary>A PagoTIC payment (a notice or a request of the library): new, or the update of its notification.</summary>
        Private Sub RecibirPagoTic(ctx As HttpListenerContext, cuerpo As String)
            Dim pago = Objeto(ctx, cuerpo)
            If pago Is Nothing Then Return
            If String.IsNullOrEmpty(CStr(pago("id"))) Then
                Http.Json(ctx, 400, New JObject From {{"message", "the payment has no id"}})
                Return
            End If
            Dim n = notificaciones.LastOrDefault(Function(x) CStr(x("plataforma")) = "PAYPERTIC" AndAlso CStr(x("clave")) = CStr(pago("id")))
            If n Is Nothing Then
                ultimoId += 1
                n = New JObject From {{"id", ultimoId}, {"plataforma", "PAYPERTIC"}, {"clave", CStr(pago("id"))}, {"procesado", 0}, {"usuario", If(CStr(pago("collector_id")), "")}}
                notificaciones.Add(n)
            End If
            n("respuesta") = pago
            n("estado") = If(CStr(pago("status")), "")
            n("cliente") = If(CStr(pago.SelectToken("payer.name")), "")
            n("dispositivo") = If(CStr(pago.SelectToken("metadata.clover.merchant_id")), If(CStr(pago.SelectToken("details[0].external_reference")), ""))
            n("updated_at") = Fecha(DateTime.Now)
            Http.Json(ctx, 201, New JObject From {{"id", n("id")}})
        End Sub

        Private Sub Buscar(ctx As HttpListenerContext, q As Specialized.NameValueCollection)
            Dim desde = FechaLocal(q("updated_at"))
            Dim lista = notificaciones.Where(Function(n) CStr(n("plataforma")) = "PAYPERTIC" AndAlso
                                                 (q("dispositivo") Is Nothing OrElse CStr(n("dispositivo")) = q("dispositivo")) AndAlso
                                                 (String.IsNullOrEmpty(q("estado")) OrElse String.Equals(CStr(n("estado")), q("estado"), StringComparison.OrdinalIgnoreCase)) AndAlso
                                                 (String.IsNullOrEmpty(q("procesado")) OrElse CInt(n("procesado")) = CInt(q("procesado"))) AndAlso
                                                 (Not desde.HasValue OrElse DateTime.Parse(CStr(n("updated_at")), Nothing, Globalization.DateTimeStyles.AdjustToUniversal) >= desde.Value))
            Http.Json(ctx, 200, New JArray(lista))
        End Sub

        Private Sub Listar(ctx As HttpListenerContext, plataforma As String, usuario As String, q As Specialized.NameValueCollection)
            Dim desde = FechaLocal(q("updated_at"))
            Dim dispositivo = If(q("dispositivo"), "")
            Dim lista = notificaciones.Where(Function(n) String.Equals(CStr(n("plataforma")), plataforma, StringComparison.OrdinalIgnoreCase) AndAlso
                                                 CStr(n("usuario")) = usuario AndAlso
                                                 (String.IsNullOrEmpty(q("estado")) OrElse String.Equals(CStr(n("estado")), q("estado"), StringComparison.OrdinalIgnoreCase)) AndAlso
                                                 (dispositivo = "" OrElse dispositivo = "0" OrElse CStr(n("dispositivo")) = dispositivo) AndAlso
                                                 (Not desde.HasValue OrElse DateTime.Parse(CStr(n("updated_at")), Nothing, Globalization.DateTimeStyles.AdjustToUniversal) >= desde.Value))
            Http.Json(ctx, 200, New JArray(lista))
        End Sub

        Private Sub Actualizar(ctx As HttpListenerContext, plataforma As String, id As String, cuerpo As String)
            Dim n = notificaciones.FirstOrDefault(Function(x) CStr(x("id")) = id AndAlso String.Equals(CStr(x("plataforma")), plataforma, StringComparison.OrdinalIgnoreCase))
            If n Is Nothing Then
                Http.Json(ctx, 404, New JObject From {{"message", $"notification {id} not found"}})
                Return
            End If
            Dim datos = Objeto(ctx, cuerpo)
            If datos Is Nothing Then Return
            If datos("status") IsNot Nothing Then
                ' The payment as the platform gives it: its state and buyer go to the notification.
                n("respuesta") = cuerpo
                n("estado") = CStr(datos("status"))
                Dim pagador = TryCast(datos("payer"), JObject)
                If pagador IsNot Nothing Then
                    Dim nombre = $"{pagador("first_name")} {pagador("last_name")}".Trim()
                    n("cliente") = If(nombre <> "", nombre, If(CStr(pagador("email")), ""))
                End If
            Else
                For Each p In datos.Properties()
                    If p.Name <> "id" Then n(p.Name) = p.Value
                Next
            End If
            n("updated_at") = Fecha(DateTime.Now)
            Http.Json(ctx, 200, n)
        End Sub

        Private Sub RegistrarLog(ctx As HttpListenerContext, req As JObject)
            ultimoLogId += 1
            Dim notifId = req("notificacion_id")
            Dim tieneNotif = notifId IsNot Nothing AndAlso notifId.Type <> JTokenType.Null
            Dim notif = If(tieneNotif, notificaciones.FirstOrDefault(Function(x) CStr(x("id")) = CStr(notifId)), Nothing)
            ' The key groups the entries of one notification (or of one document): "{id}:{evento}".
            Dim clave = $"{If(tieneNotif, CStr(notifId), CStr(req("external_reference")))}:{req("evento")}"
            Dim log As New JObject From {
                {"id", ultimoLogId}, {"fecha", Fecha(DateTime.Now)}, {"nivel", If(CStr(req("nivel")), "INFO")},
                {"origen", req("origen")}, {"evento", req("evento")}, {"notificacion_id", If(tieneNotif, notifId, Nothing)},
                {"clave", clave}, {"external_reference", req("external_reference")},
                {"pos_id", If(notif Is Nothing, Nothing, notif("dispositivo"))}, {"estado", req("estado")},
                {"http_status", req("http_status")}, {"mensaje", req("mensaje")}, {"detalle", req("detalle")}}
            logs.Add(log)
            Http.Json(ctx, 201, log)
        End Sub

        Private Sub ListarLogs(ctx As HttpListenerContext, q As Specialized.NameValueCollection)
            Dim desde = FechaLocal(q("desde"))
            Dim hasta = FechaLocal(q("hasta"))
            Dim limite = If(Integer.TryParse(q("limit"), Nothing), CInt(q("limit")), 200)
            Dim lista = logs.Where(Function(l)
                                       Dim f = DateTime.Parse(CStr(l("fecha")), Nothing, Globalization.DateTimeStyles.AdjustToUniversal)
                                       Return Igual(l, "clave", q) AndAlso Igual(l, "external_reference", q) AndAlso Igual(l, "nivel", q) AndAlso
                                              Igual(l, "evento", q) AndAlso Igual(l, "notificacion_id", q) AndAlso
                                              (Not desde.HasValue OrElse f >= desde.Value) AndAlso (Not hasta.HasValue OrElse f <= hasta.Value)
                                   End Function).Reverse().Take(limite)
            Http.Json(ctx, 200, New JArray(lista))
        End Sub

        ''' <summary>True when the query has no such filter or the entry's value is the filter's.</summary>
        Private Shared Function Igual(l As JObject, campo As String, q As Specialized.NameValueCollection) As Boolean
            Return String.IsNullOrEmpty(q(campo)) OrElse String.Equals(CStr(l(campo)), q(campo), StringComparison.OrdinalIgnoreCase)
        End Function
    End Class
End Namespace
