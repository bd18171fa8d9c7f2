' Stand-in of Mercado Pago's API (https://api.mercadopago.com; the setting modWebServices_mp_Url
' points the library here: http://127.0.0.1:<port>/mercadopago), for the QR payments at the tills:
'   POST   /oauth/token                         renews the access token (grant refresh_token; a
'                                               refresh token serves once)
'   GET    /pos/{pos_id}                        the till, with the address of its QR image
'   GET    /qr/{pos_id}.png                     the QR image of the till
'   PUT    /instore/qr/seller/collectors/{user}/stores/{store}/pos/{external_pos}/orders
'                                               puts an order on the till; its payment is pending
'   DELETE /instore/qr/seller/collectors/{user}/pos/{external_pos}/orders
'                                               takes the order off the till (its payment is cancelled)
'   GET    /v1/payments/{id}                    a payment
'   POST   /v1/payments/{id}/refunds            refunds an approved payment (all, or {"amount"})
' Billing: nobody pays here. A payment stays pending until a test calls
'   POST   /test/payments/{external_reference}/approve   (or /reject, or /pending: paid, still
'                                               pending; body {"payer": {...}} optional)
' which stands in for the buyer paying with the app (a retry after a rejection is a new payment);
' then the stand-in posts the notice {id, user_id, action, api_version, data {id}, date_created,
' live_mode, type} to the order's notification_url, as Mercado Pago does (127.0.0.1 only).
' Calls but the QR image and the test routes need "Authorization: Bearer <token>".
Imports System.Text.RegularExpressions

Namespace Stubs
    Public Class MercadoPago
        Implements IServicio

        ''' <summary>The open order of each till (key: user/external_pos_id).</summary>
        Private ReadOnly ordenes As New Dictionary(Of String, JObject)
        Private ReadOnly pagos As New Dictionary(Of Long, JObject)
        ''' <summary>The payments of each order, in order of creation.</summary>
        Private ReadOnly pagosDeOrden As New Dictionary(Of String, List(Of Long))
        Private ReadOnly refreshUsados As New HashSet(Of String)
        Private ultimoId As Long = 1000000000L

        Public ReadOnly Property Prefijo As String = "mercadopago" Implements IServicio.Prefijo

        Public Sub Atender(ctx As HttpListenerContext, ruta As String) Implements IServicio.Atender
            Dim metodo = ctx.Request.HttpMethod
            Dim m As Match
            If metodo = "GET" AndAlso Regex.IsMatch(ruta, "^/qr/\d+\.png$") Then
                ImagenQR(ctx, ruta.Substring(4, ruta.Length - 8))
                Return
            End If
            m = Regex.Match(ruta, "^/test/payments/([^/]+)/(approve|reject|pending)$")
            If metodo = "POST" AndAlso m.Success Then
                Pagar(ctx, Uri.UnescapeDataString(m.Groups(1).Value), m.Groups(2).Value, Http.Cuerpo(ctx))
                Return
            End If
            If metodo = "POST" AndAlso ruta = "/oauth/token" Then
                Token(ctx, JObject.Parse(Http.Cuerpo(ctx)))
                Return
            End If
            Dim auth = If(ctx.Request.Headers("Authorization"), "")
            ' Any non-empty bearer token is accepted here, unlike the real API, which answers 401
            ' to a token it did not issue or that has expired.
            If Not auth.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase) OrElse auth.Substring(7).Trim() = "" Then
                Errar(ctx, 401, "invalid_token", "unauthorized")
                Return
            End If
            m = Regex.Match(ruta, "^/instore/qr/seller/collectors/([^/]+)/stores/([^/]+)/pos/([^/]+)/orders$")
            If metodo = "PUT" AndAlso m.Success Then
                PonerOrden(ctx, m.Groups(1).Value, m.Groups(2).Value, m.Groups(3).Value, JObject.Parse(Http.Cuerpo(ctx)))
                Return
            End If
            m = Regex.Match(ruta, "^/instore/qr/seller/collectors/([^/]+)/pos/([^/]+)/orders$")
            If metodo = "DELETE" AndAlso m.Success Then
                QuitarOrden(ctx, m.Groups(1).Value & "/" & m.Groups(2).Value)
                Return
            End If
            m = Regex.Match(ruta, "^/pos/(\d+)$")
            ' Any numeric till id is answered as an active till, whereas the real API answers 404
            ' for a till that does not exist.
            If metodo = "GET" AndAlso m.Success Then
                Dim base = ctx.Request.Url.GetLeftPart(UriPartial.Authority) & "/mercadopago"
                Dim id = m.Groups(1).Value
                Http.Json(ctx, 200, New JObject From {
                    {"id", CLng(id)}, {"name", $"Caja {id}"}, {"status", "active"}, {"fixed_amount", False}, {"category", 621102},
                    {"qr_code", TextoQR(id)}, {"date_created", Fecha(DateTime.Now)}, {"date_last_updated", Fecha(DateTime.Now)},
                    {"qr", New JObject From {{"image", $"{base}/qr/{id}.png"}, {"template_document", $"{base}/qr/{id}.pdf"}, {"template_image", $"{base}/qr/{id}.png"}}}})
                Return
            End If
            m = Regex.Match(ruta, "^/v1/payments/(\d+)(/refunds)?$")
            If m.Success AndAlso (metodo = "GET" AndAlso Not m.Groups(2).Success OrElse metodo = "POST" AndAlso m.Groups(2).Success) Then
                Dim pago As JObject = Nothing
                If Not pagos.TryGetValue(CLng(m.Groups(1).Value), pago) Then
                    Errar(ctx, 404, "not_found", "Payment not found")
                ElseIf metodo = "GET" Then
                    Http.Json(ctx, 200, pago)
                Else
                    Devolver(ctx, pago, Http.Cuerpo(ctx))
                End If
                Return
            End If
            Errar(ctx, 404, "not_found", $"Cannot {metodo} {ruta}")
        End Sub

        Private Shared Sub Errar(ctx As HttpListenerContext, estado As Integer, codigo As String, texto As String)
            Http.Json(ctx, estado, New JObject From {{"message", texto}, {"error", codigo}, {"status", estado}, {"cause", New JArray}})
        End Sub

        Private Shared Function Fecha(d As DateTime) As String
            Return New DateTimeOffset(d).ToString("yyyy-MM-ddTHH:mm:ss.fffzzz")
        End Function

        ''' <summary>What the till's QR holds: the address that the buyer's app opens.</summary>
        Private Shared Function TextoQR(pos_id As String) As String
            Return $"https://mpago.la/pos/{pos_id}"
        End Function

        Private Sub ImagenQR(ctx As HttpListenerContext, pos_id As String)
            Using gen As New QRCoder.QRCodeGenerator, datos = gen.CreateQrCode(TextoQR(pos_id), QRCoder.QRCodeGenerator.ECCLevel.M)
                Dim png = New QRCoder.PngByteQRCode(datos).GetGraphic(8)
                ctx.Response.StatusCode = 200
                ctx.Response.ContentType = "image/png"
                ctx.Response.ContentLength64 = png.Length
                ctx.Response.OutputStream.Write(png, 0, png.Length)
                ctx.Response.OutputStream.Close()
            End Using
        End Sub

        Private Sub Token(ctx As HttpListenerContext, req As JObject)
            Dim falta = {"client_id", "client_secret", "refresh_token"}.FirstOrDefault(Function(k) String.IsNullOrWhiteSpace(CStr(req(k))))
            If CStr(req("grant_type")) <> "refresh_token" Then
                Errar(ctx, 400, "unsupported_grant_type", "grant_type must be refresh_token")
            ElseIf falta IsNot Nothing Then
                Errar(ctx, 400, "invalid_request", $"{falta} is required")
            ElseIf Not refreshUsados.Add(CStr(req("refresh_token"))) Then
                Errar(ctx, 400, "invalid_grant", "invalid_grant: the refresh_token was already used")
            Else
                ' The user_id returned here is a new number on each refresh, drawn from the same
                ' counter as orders, payments and notices, whereas the real API always returns the
                ' account's own fixed user id.
                ultimoId += 1
                Http.Json(ctx, 200, New JObject From {
                    {"access_token", $"APP_USR-{req("client_id")}-{ultimoId}"}, {"token_type", "bearer"}, {"expires_in", 15552000},
                    {"scope", "offline_access read write"}, {"user_id", ultimoId}, {"refresh_token", $"TG-{req("client_id")}-{ultimoId}"},
                    {"public_key", $"APP_USR-{Guid.NewGuid()}"}, {"live_mode", False}})
            End If
        End Sub

        Private Sub PonerOrden(ctx As HttpListenerContext, usuario As String, tienda As String, caja As String, orden As JObject)
            Dim total = CDec(If(orden("total_amount"), 0))
            Dim items = TryCast(orden("items"), JArray)
            If String.IsNullOrWhiteSpace(CStr(orden("external_reference"))) Then
                Errar(ctx, 400, "bad_request", "external_reference is required")
            ElseIf total <= 0 Then
                Errar(ctx, 400, "bad_request", "total_amount must be greater than 0")
            ElseIf items Is Nothing OrElse items.Count = 0 Then
                Errar(ctx, 400, "bad_request", "items is required")
            ElseIf items.Sum(Function(i) CDec(If(i("total_amount"), 0))) <> total Then
                Errar(ctx, 400, "bad_request", "total_amount does not match the sum of the items")
            Else
                ultimoId += 1
                Dim clave = usuario & "/" & caja
                orden("id") = $"ORD-{ultimoId}"
                orden("collector_id") = usuario
                orden("external_store_id") = tienda
                orden("external_pos_id") = caja
                ordenes(clave) = orden
                pagosDeOrden(CStr(orden("id"))) = New List(Of Long)
                NuevoPago(orden)
                ctx.Response.StatusCode = 204
                ctx.Response.OutputStream.Close()
            End If
        End Sub

        Private Sub QuitarOrden(ctx As HttpListenerContext, clave As String)
            Dim orden As JObject = Nothing
            If Not ordenes.TryGetValue(clave, orden) Then
                Errar(ctx, 404, "not_found", "the till has no order")
                Return
            End If
            ordenes.Remove(clave)
            For Each id In pagosDeOrden(CStr(orden("id")))
                If CStr(pagos(id)("status")) = "pending" Then Cambiar(pagos(id), "cancelled", "expired")
            Next
            ctx.Response.StatusCode = 204
            ctx.Response.OutputStream.Close()
        End Sub

        ''' <summary>The pending payment of an order: what the buyer pays when scanning the QR.</summary>
        Private Function NuevoPago(orden As JObject) As JObject
            ultimoId += 1
            Dim total = CDec(orden("total_amount"))
            Dim ahora = Fecha(DateTime.Now)
            Dim pago As New JObject From {
                {"id", ultimoId}, {"date_created", ahora}, {"date_approved", Nothing}, {"date_last_updated", ahora},
                {"money_release_date", Nothing}, {"operation_type", "regular_payment"}, {"payment_method_id", "account_money"},
                {"payment_type_id", "account_money"}, {"status", "pending"}, {"status_detail", "pending_waiting_payment"},
                {"currency_id", "ARS"}, {"description", orden("title")}, {"live_mode", False},
                {"collector_id", If(Long.TryParse(CStr(orden("collector_id")), Nothing), CLng(orden("collector_id")), 0L)},
                {"payer", Nothing}, {"metadata", New JObject}, {"order", New JObject From {{"id", orden("id")}, {"type", "mercadopago"}}},
                {"external_reference", orden("external_reference")}, {"transaction_amount", total},
                {"transaction_amount_refunded", 0}, {"coupon_amount", 0}, {"installments", 1},
                {"transaction_details", New JObject From {{"net_received_amount", 0}, {"total_paid_amount", total}, {"installment_amount", total}, {"overpaid_amount", 0}}},
                {"fee_details", New JArray}, {"captured", True}, {"binary_mode", False}, {"refunds", New JArray},
                {"pos_id", orden("external_pos_id")}, {"store_id", orden("external_store_id")},
                {"notification_url", orden("notification_url")}, {"sponsor_id", orden.SelectToken("sponsor.id")},
                {"processing_mode", "aggregator"}, {"point_of_interaction", New JObject From {{"type", "INSTORE"}}}}
            pagos(ultimoId) = pago
            pagosDeOrden(CStr(orden("id"))).Add(ultimoId)
            Return pago
        End Function

        Private Shared Sub Cambiar(pago As JObject, estado As String, detalle As String)
            pago("status") = estado
            pago("status_detail") = detalle
            pago("date_last_updated") = Fecha(DateTime.Now)
        End Sub

        Private Sub Pagar(ctx As HttpListenerContext, referencia As String, accion As String, cuerpo As String)
            Dim orden = ordenes.Values.LastOrDefault(Function(o) CStr(o("external_reference")) = referencia)
            If orden Is Nothing Then
                Errar(ctx, 404, "not_found", $"no open order with external_reference {referencia}")
                Return
            End If
            Dim pago = pagos(pagosDeOrden(CStr(orden("id"))).Last)
            If CStr(pago("status")) <> "pending" Then pago = NuevoPago(orden)
            Dim req = If(String.IsNullOrWhiteSpace(cuerpo), New JObject, JObject.Parse(cuerpo))
            pago("payer") = If(req("payer"), New JObject From {{"id", CStr(pago("id"))}, {"email", $"test_user_{pago("id")}@testuser.com"}, {"type", "customer"}})
            If accion = "approve" Then
                Cambiar(pago, "approved", "accredited")
                pago("date_approved") = pago("date_last_updated")
                pago("money_release_date") = pago("date_last_updated")
                pago.SelectToken("transaction_details")("net_received_amount") = pago("transaction_amount")
                ' A paid order is closed: the till is free again.
                ordenes.Remove(ordenes.First(Function(kv) kv.Value Is orden).Key)
            ElseIf accion = "reject" Then
                Cambiar(pago, "rejected", "cc_rejected_insufficient_amount")
            End If
            Dim envio = Notificar(orden, pago)
            Http.Json(ctx, 200, New JObject From {{"payment", pago}, {"notification_url", orden("notification_url")}, {"notification_status", envio}})
        End Sub

        ''' <summary>Posts the notice of the payment to the order's notification_url; gives the answer's status (0: not sent).</summary>
        Private Function Notificar(orden As JObject, pago As JObject) As Integer
            Dim url As Uri = Nothing
            If Not Uri.TryCreate(CStr(orden("notification_url")), UriKind.Absolute, url) OrElse Not url.IsLoopback Then Return 0
            ultimoId += 1
            Dim aviso As New JObject From {
                {"id", ultimoId}, {"live_mode", False}, {"type", "payment"}, {"date_created", Fecha(DateTime.Now)},
                {"user_id", orden("collector_id")}, {"api_version", "v1"}, {"action", "payment.updated"},
                {"data", New JObject From {{"id", CStr(pago("id"))}}}}
            Return Http.PostJson(url, aviso)
        End Function

        Private Sub Devolver(ctx As HttpListenerContext, pago As JObject, cuerpo As String)
            Dim req = If(String.IsNullOrWhiteSpace(cuerpo), New JObject, JObject.Parse(cuerpo))
            Dim pendiente = CDec(pago("transaction_amount")) - CDec(pago("transaction_amount_refunded"))
            Dim importe = CDec(If(req("amount"), pendiente))
            If CStr(pago("status")) <> "approved" Then
                Errar(ctx, 400, "invalid_payment_status", $"Payment status {pago("status")} can not be refunded")
            ElseIf importe <= 0 OrElse importe > pendiente Then
                Errar(ctx, 400, "invalid_refund_amount", "the amount exceeds what is left to refund")
            Else
                ultimoId += 1
                Dim devolucion As New JObject From {
                    {"id", ultimoId}, {"payment_id", pago("id")}, {"amount", importe}, {"status", "approved"},
                    {"source", New JObject From {{"type", "collector"}}}, {"date_created", Fecha(DateTime.Now)}}
                CType(pago("refunds"), JArray).Add(devolucion)
                pago("transaction_amount_refunded") = CDec(pago("transaction_amount_refunded")) + importe
                If importe = pendiente Then
                    Cambiar(pago, "refunded", "refunded")
                Else
                    pago("status_detail") = "partially_refunded"
                End If
                Http.Json(ctx, 201, devolucion)
            End If
        End Sub
    End Class
End Namespace
