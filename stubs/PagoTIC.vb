' Stand-in of PagoTIC (PayPerTic), the payment platform of the Clover terminals and of the payment
' links. It replaces three hosts, each under its own segment (the settings modWebServices_paypertic_*
' point the library here: http://127.0.0.1:<port>/pagotic/a, /pagotic/api, /pagotic/retiros):
'   a        (https://a.paypertic.com)
'     POST /auth/realms/entidades/protocol/openid-connect/token   password grant: a bearer token
'   api      (https://api.paypertic.com)
'     POST /pagos                          a payment request: issued, with the form_url of its page
'     GET  /pagos/{id}                     a payment
'     POST /pagos/cancelar/{id}            cancels an issued payment ({"status_detail"})
'     POST /pagos/devolucion/{id}          refunds an approved payment ({type, status_detail, reason})
'     POST /suscripciones                  an adhesion or a subscription ({"type"}), with its form_url
'     POST /suscripciones/adhesion/{id}/pago   a payment charged to an adhesion
'   retiros  (https://retiros.paypertic.com)
'     GET  /lotes/                         the settlement batches: filters[i][field|value|operation],
'                                          sorts[i]{field}, page (10 a page)
'     GET  /lotes/retiros/calcular-total/{id}  what a withdrawal of the batch pays
'     POST /lotes/retiros/{id}             withdraws a batch to a CBU ({"destination"})
'     GET  /lotes/{id}/descargar/txt       the payments of the batch, as text
'   GET  /form/{id}                        the page of a form_url
' Billing: nobody pays here. A payment stays issued until a test calls
'   POST /form/{id}                        the buyer pays on the page of the form_url
'   POST /test/clover                      a payment at a Clover terminal: {merchant_id, amount,
'                                          notification_url}, approved
'   POST /test/lotes                       closes a batch with each collector's approved payments
'                                          not yet in one; answers the batches
' Each change of a payment is posted (the payment as JSON) to its notification_url, as PagoTIC
' does (127.0.0.1 only). The api and retiros calls need "Authorization: Bearer <token>".
Imports System.Text.RegularExpressions

Namespace Stubs
    Public Class PagoTIC
        Implements IServicio

        ''' <summary>The tokens given, with the user that logged in.</summary>
        Private ReadOnly tokens As New Dictionary(Of String, String)
        ''' <summary>The collector (account) of each user.</summary>
        Private ReadOnly colectores As New Dictionary(Of String, Integer)
        Private ReadOnly pagos As New Dictionary(Of String, JObject)
        Private ReadOnly suscripciones As New Dictionary(Of String, JObject)
        Private ReadOnly lotes As New List(Of JObject)
        ''' <summary>The payments already settled in a batch, and the batch of each.</summary>
        Private ReadOnly loteDePago As New Dictionary(Of String, String)

        Public ReadOnly Property Prefijo As String = "pagotic" Implements IServicio.Prefijo

        Public Sub Atender(ctx As HttpListenerContext, ruta As String) Implements IServicio.Atender
            Dim metodo = ctx.Request.HttpMethod
            Dim m As Match
            If metodo = "POST" AndAlso ruta = "/a/auth/realms/entidades/protocol/openid-connect/token" Then
                Login(ctx, Web.HttpUtility.ParseQueryString(Http.Cuerpo(ctx)))
                Return
            End If
            m = Regex.Match(ruta, "^/form/([^/]+)$")
            If m.Success Then
                Formulario(ctx, metodo, m.Groups(1).Value)
                Return
            End If
            If metodo = "POST" AndAlso ruta = "/test/clover" Then
                PagoClover(ctx, JObject.Parse(Http.Cuerpo(ctx)))
                Return
            End If
            If metodo = "POST" AndAlso ruta = "/test/lotes" Then
                CerrarLotes(ctx)
                Return
            End If
            Dim auth = If(ctx.Request.Headers("Authorization"), "")
            Dim usuario As String = Nothing
            If Not auth.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase) OrElse Not tokens.TryGetValue(auth.Substring(7).Trim(), usuario) Then
                Errar(ctx, 401, "AUTH-001", "Unauthorized")
                Return
            End If
            Dim colector = colectores(usuario)
            If metodo = "POST" AndAlso ruta = "/api/pagos" Then
                CrearPago(ctx, colector, JObject.Parse(Http.Cuerpo(ctx)))
                Return
            End If
            m = Regex.Match(ruta, "^/api/pagos/(cancelar/|devolucion/)?([^/]+)$")
            If m.Success AndAlso (metodo = "POST") = m.Groups(1).Success Then
                Dim pago As JObject = Nothing
                If Not pagos.TryGetValue(m.Groups(2).Value, pago) OrElse CInt(pago("collector_id")) <> colector Then
                    Errar(ctx, 404, "PAY-001", "Pay not found")
                ElseIf metodo = "GET" Then
                    Http.Json(ctx, 200, pago)
                Else
                    Dim req = JObject.Parse(Http.Cuerpo(ctx))
                    If m.Groups(1).Value = "cancelar/" Then Cancelar(ctx, pago, req) Else Devolver(ctx, pago, req)
                End If
                Return
            End If
            If metodo = "POST" AndAlso ruta = "/api/suscripciones" Then
                Suscribir(ctx, colector, JObject.Parse(Http.Cuerpo(ctx)))
                Return
            End If
            m = Regex.Match(ruta, "^/api/suscripciones/adhesion/([^/]+)/pago$")
            If metodo = "POST" AndAlso m.Success Then
                Dim adhesion As JObject = Nothing
                If Not suscripciones.TryGetValue(m.Groups(1).Value, adhesion) OrElse CStr(adhesion("type")) <> "adhesion" OrElse CInt(adhesion("collector_id")) <> colector Then
                    Errar(ctx, 404, "SUB-001", "Adhesion not found")
                Else
                    CrearPago(ctx, colector, JObject.Parse(Http.Cuerpo(ctx)), adhesion)
                End If
                Return
            End If
            If metodo = "GET" AndAlso ruta = "/retiros/lotes/" Then
                ListarLotes(ctx, ctx.Request.QueryString)
                Return
            End If
            m = Regex.Match(ruta, "^/retiros/lotes/(retiros/calcular-total/|retiros/)?([^/]+)(/descargar/txt)?$")
            If m.Success Then
                Dim lote = lotes.FirstOrDefault(Function(l) CStr(l("id")) = m.Groups(2).Value AndAlso CInt(l("collector_id")) = colector)
                If lote Is Nothing Then
                    Errar(ctx, 404, "LOT-001", "Lote not found")
                ElseIf metodo = "GET" AndAlso m.Groups(1).Value = "retiros/calcular-total/" Then
                    Http.Json(ctx, 200, New JObject From {{"lote_id", lote("id")}, {"currency_id", "ARS"}, {"total", If(lote("withdrawal_id").Type = JTokenType.Null, lote("balance"), 0)}})
                ElseIf metodo = "POST" AndAlso m.Groups(1).Value = "retiros/" Then
                    Retirar(ctx, lote, JObject.Parse(Http.Cuerpo(ctx)))
                ElseIf metodo = "GET" AndAlso m.Groups(3).Success Then
                    Http.Responder(ctx, 200, "text/plain", TextoLote(lote))
                Else
                    Errar(ctx, 404, "NOT-FOUND", $"Cannot {metodo} {ruta}")
                End If
                Return
            End If
            Errar(ctx, 404, "NOT-FOUND", $"Cannot {metodo} {ruta}")
        End Sub

        Private Shared Sub Errar(ctx As HttpListenerContext, estado As Integer, codigo As String, texto As String)
            Http.Json(ctx, estado, New JObject From {{"code", codigo}, {"message", texto}, {"extended_code", Nothing}})
        End Sub

        Private Shared Function Fecha(d As DateTime) As String
            Return New DateTimeOffset(d).ToString("yyyy-MM-ddTHH:mm:sszzz")
        End Function

        Private Shared Function Importe(valor As JToken) As Decimal
            Dim d As Decimal
            If valor Is Nothing OrElse Not Decimal.TryParse(CStr(valor), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, d) Then Return 0
            Return d
        End Function

        ''' <summary>
        ''' Any non-blank client_id, client_secret, username and password are accepted and none of
        ''' them is checked, unlike a real OAuth 2.0 password-grant token endpoint, which rejects
        ''' unknown credentials with invalid_grant.
        ''' </summary>
        Private Sub Login(ctx As HttpListenerContext, form As Specialized.NameValueCollection)
            Dim falta = {"client_id", "client_secret", "username", "password"}.FirstOrDefault(Function(k) String.IsNullOrWhiteSpace(form(k)))
            ' Only the password grant is served here, so a refresh_token grant gets
            ' unsupported_grant_type, whereas an OAuth 2.0 server that issues refresh tokens
            ' accepts that grant in exchange for a new access token.
            If form("grant_type") <> "password" Then
                Http.Json(ctx, 400, New JObject From {{"error", "unsupported_grant_type"}, {"error_description", "Unsupported grant type"}})
            ElseIf falta IsNot Nothing Then
                Http.Json(ctx, 401, New JObject From {{"error", "invalid_grant"}, {"error_description", $"Invalid user credentials: {falta} missing"}})
            Else
                ' The token is stored with no expiry, so it keeps working after the 300 seconds
                ' that expires_in announces, while an OAuth 2.0 server rejects an expired access
                ' token; the refresh_token sent back is a new GUID that is never kept.
                Dim token = Guid.NewGuid().ToString("N")
                tokens(token) = form("username")
                If Not colectores.ContainsKey(form("username")) Then colectores(form("username")) = 7001 + colectores.Count
                Http.Json(ctx, 200, New JObject From {
                    {"access_token", token}, {"expires_in", 300}, {"refresh_expires_in", 1800}, {"refresh_token", Guid.NewGuid().ToString("N")},
                    {"token_type", "Bearer"}, {"not-before-policy", 0}, {"session_state", Guid.NewGuid().ToString()}, {"scope", "profile email"}})
            End If
        End Sub

        Private Function UrlFormulario(ctx As HttpListenerContext, id As String) As String
            Return $"{ctx.Request.Url.GetLeftPart(UriPartial.Authority)}/pagotic/form/{id}"
        End Function

        ''' <summary>A payment request of the collector (of an adhesion, when given).</summary>
        Private Sub CrearPago(ctx As HttpListenerContext, colector As Integer, req As JObject, Optional adhesion As JObject = Nothing)
            Dim detalles = TryCast(req("details"), JArray)
            Dim externo = CStr(req("external_transaction_id"))
            If CStr(req("currency_id")) <> "ARS" Then
                Errar(ctx, 400, "PAY-010", "currency_id must be ARS")
            ElseIf String.IsNullOrWhiteSpace(externo) Then
                Errar(ctx, 400, "PAY-011", "external_transaction_id is required")
            ElseIf pagos.Values.Any(Function(p) CInt(p("collector_id")) = colector AndAlso CStr(p("external_transaction_id")) = externo) Then
                Errar(ctx, 409, "PAY-012", $"external_transaction_id {externo} already used")
            ElseIf detalles Is Nothing OrElse detalles.Count = 0 OrElse detalles.Any(Function(d) Importe(d("amount")) <= 0) Then
                Errar(ctx, 400, "PAY-013", "details with an amount are required")
            Else
                Dim id = Guid.NewGuid().ToString()
                Dim ahora = Fecha(DateTime.Now)
                For Each d In detalles
                    d("amount") = Importe(d("amount"))
                Next
                Dim pago As New JObject From {
                    {"id", id}, {"type", If(adhesion Is Nothing, "online", "debit")}, {"status", "issued"}, {"status_detail", Nothing},
                    {"collector_id", colector}, {"collector_detail", New JObject From {{"name", colectores.First(Function(c) c.Value = colector).Key}, {"public_email", Nothing}}},
                    {"currency_id", "ARS"}, {"external_transaction_id", externo}, {"notification_url", req("notification_url")},
                    {"form_url", UrlFormulario(ctx, id)}, {"due_date", req("due_date")}, {"last_due_date", req("last_due_date")},
                    {"details", detalles}, {"payer", If(req("payer"), adhesion?("payer"))}, {"amount", detalles.Sum(Function(d) CDec(d("amount")))},
                    {"request_date", ahora}, {"last_update_date", ahora}, {"payment_methods", New JArray}, {"fee_details", New JArray}}
                If adhesion IsNot Nothing Then pago("metadata") = New JObject From {{"adhesion_id", adhesion("id")}}
                pagos(id) = pago
                Http.Json(ctx, 200, pago)
            End If
        End Sub

        Private Sub Suscribir(ctx As HttpListenerContext, colector As Integer, req As JObject)
            Dim tipo = CStr(req("type"))
            If tipo <> "adhesion" AndAlso tipo <> "subscription" Then
                Errar(ctx, 400, "SUB-010", "type must be adhesion or subscription")
            ElseIf Importe(req.SelectToken("detail.amount")) <= 0 Then
                Errar(ctx, 400, "SUB-011", "detail with an amount is required")
            ElseIf String.IsNullOrWhiteSpace(CStr(req.SelectToken("payer.identification.number"))) Then
                Errar(ctx, 400, "SUB-012", "payer identification is required")
            Else
                Dim id = Guid.NewGuid().ToString()
                req("detail")("amount") = Importe(req.SelectToken("detail.amount"))
                req("id") = id
                req("status") = "pending"
                req("collector_id") = colector
                req("form_url") = UrlFormulario(ctx, id)
                req("request_date") = Fecha(DateTime.Now)
                suscripciones(id) = req
                Http.Json(ctx, 200, req)
            End If
        End Sub

        ''' <summary>The page of a form_url (GET); a POST is the buyer paying there (or adhering, for a subscription).</summary>
        Private Sub Formulario(ctx As HttpListenerContext, metodo As String, id As String)
            Dim pago As JObject = Nothing
            Dim suscripcion As JObject = Nothing
            If pagos.TryGetValue(id, pago) Then
                If metodo = "GET" Then
                    Http.Responder(ctx, 200, "text/html", $"<html><body><h1>{WebUtility.HtmlEncode(CStr(pago.SelectToken("details[0].concept_description")))}</h1><p>ARS {pago("amount")}</p><p>{pago("status")}</p></body></html>")
                ElseIf CStr(pago("status")) <> "issued" AndAlso CStr(pago("status")) <> "pending" Then
                    Errar(ctx, 400, "PAY-004", "Pay operation forbidden")
                Else
                    Aprobar(pago, CDec(pago("amount")), "online")
                    Http.Json(ctx, 200, New JObject From {{"payment", pago}, {"notification_status", Notificar(pago)}})
                End If
            ElseIf suscripciones.TryGetValue(id, suscripcion) Then
                If metodo = "POST" Then suscripcion("status") = "active"
                Http.Json(ctx, 200, suscripcion)
            Else
                Errar(ctx, 404, "PAY-001", "Pay not found")
            End If
        End Sub

        ''' <summary>The payment is approved for that amount: its method and PagoTIC's fee.</summary>
        Private Shared Sub Aprobar(pago As JObject, monto As Decimal, medio As String)
            Dim ahora = Fecha(DateTime.Now)
            pago("status") = "approved"
            pago("status_detail") = "approved"
            pago("last_update_date") = ahora
            ' Every approval reports the same VISA card, first six 450799 and last four 4242,
            ' whatever the buyer used, unlike a card platform, which reports the card actually
            ' charged.
            pago("payment_methods") = New JArray From {New JObject From {
                {"type", If(medio = "clover", "debit_card", "credit_card")}, {"amount", monto}, {"final_amount", monto}, {"media_payment_id", 1},
                {"media_payment_detail", "VISA"}, {"last_four_digits", "4242"}, {"first_six_digits", "450799"}, {"authorization_code", Guid.NewGuid().ToString("N").Substring(0, 6)},
                {"gateway", New JObject From {{"status", "approved"}, {"transaction_id", Guid.NewGuid().ToString("N")}, {"ppt_owner", True}}},
                {"payment_method_id", 1}, {"currency_id", "ARS"}}}
            pago("fee_details") = New JArray From {New JObject From {
                {"type", "commission"}, {"description", "Comisión PagoTIC"}, {"amount", Math.Round(monto * 0.0299D, 2)},
                {"fee_payer", "collector"}, {"fee_recipient", "paypertic"}}}
            pago("approved_date") = ahora
        End Sub

        ''' <summary>A card payment at a Clover terminal: the amount typed there, approved at once.</summary>
        Private Sub PagoClover(ctx As HttpListenerContext, req As JObject)
            Dim comercio = CStr(req("merchant_id"))
            Dim monto = Importe(req("amount"))
            If String.IsNullOrWhiteSpace(comercio) OrElse monto <= 0 Then
                Errar(ctx, 400, "PAY-013", "merchant_id and amount are required")
                Return
            End If
            Dim id = Guid.NewGuid().ToString()
            Dim colector = If(colectores.Any, colectores.Values.First, 7001)
            Dim pago As New JObject From {
                {"id", id}, {"type", "clover"}, {"collector_id", colector}, {"currency_id", "ARS"},
                {"external_transaction_id", "CLOVER-" & id.Substring(0, 8)}, {"notification_url", req("notification_url")},
                {"details", New JArray From {New JObject From {{"amount", monto}, {"external_reference", comercio}, {"concept_id", "clover"}, {"concept_description", "Cobro en terminal"}}}},
                {"payer", New JObject From {{"name", "Tarjeta 4242"}}}, {"amount", monto}, {"request_date", Fecha(DateTime.Now)},
                {"metadata", New JObject From {{"clover", New JObject From {{"merchant_id", comercio}, {"terminal_id", "T" & Math.Abs(comercio.GetHashCode() Mod 10000)}, {"terminal_serial", "C0" & Math.Abs(comercio.GetHashCode() Mod 1000000)}}}}}}
            Aprobar(pago, monto, "clover")
            pagos(id) = pago
            Http.Json(ctx, 200, New JObject From {{"payment", pago}, {"notification_status", Notificar(pago)}})
        End Sub

        Private Sub Cancelar(ctx As HttpListenerContext, pago As JObject, req As JObject)
            If CStr(pago("status")) <> "issued" AndAlso CStr(pago("status")) <> "pending" Then
                Errar(ctx, 400, "PAY-004", "Pay operation forbidden")
                Return
            End If
            pago("status") = "cancelled"
            pago("status_detail") = req("status_detail")
            pago("last_update_date") = Fecha(DateTime.Now)
            Notificar(pago)
            Http.Json(ctx, 200, pago)
        End Sub

        Private Sub Devolver(ctx As HttpListenerContext, pago As JObject, req As JObject)
            If CStr(pago("status")) <> "approved" Then
                Errar(ctx, 400, "PAY-004", "Pay operation forbidden")
                Return
            End If
            pago("status") = "refunded"
            pago("status_detail") = req("status_detail")
            pago("refund") = New JObject From {{"type", req("type")}, {"reason", req("reason")}, {"amount", pago("amount")}, {"date", Fecha(DateTime.Now)}}
            pago("last_update_date") = Fecha(DateTime.Now)
            Notificar(pago)
            Http.Json(ctx, 200, pago)
        End Sub

        ''' <summary>Posts the payment to its notification_url; gives the answer's status (0: not sent).</summary>
        Private Function Notificar(pago As JObject) As Integer
            Dim url As Uri = Nothing
            If Not Uri.TryCreate(CStr(pago("notification_url")), UriKind.Absolute, url) OrElse Not url.IsLoopback Then Return 0
            Return Http.PostJson(url, pago)
        End Function

        ''' <summary>Settles each collector's approved payments that no batch holds yet into a new batch.</summary>
        Private Sub CerrarLotes(ctx As HttpListenerContext)
            Dim nuevos As New JArray
            For Each grupo In pagos.Values.Where(Function(p) CStr(p("status")) = "approved" AndAlso Not loteDePago.ContainsKey(CStr(p("id")))).GroupBy(Function(p) CInt(p("collector_id")))
                Dim id = Guid.NewGuid().ToString()
                Dim neto = grupo.Sum(Function(p) CDec(p("amount")) - CType(p("fee_details"), JArray).Sum(Function(f) CDec(f("amount"))))
                Dim lote As New JObject From {
                    {"id", id}, {"status", "closed"}, {"version", "1"}, {"creation_date", Fecha(DateTime.Now)},
                    {"start_date", grupo.Select(Function(p) DateTimeOffset.Parse(CStr(p("approved_date")))).Min().ToString("yyyy-MM-ddTHH:mm:sszzz")},
                    {"end_date", Fecha(DateTime.Now)}, {"collector_id", CStr(grupo.Key)},
                    {"collector_detail", New JObject From {{"name", colectores.FirstOrDefault(Function(c) c.Value = grupo.Key).Key}}},
                    {"record_count", grupo.Count}, {"balance", neto}, {"withdrawal_id", Nothing}}
                For Each p In grupo
                    loteDePago(CStr(p("id"))) = id
                Next
                lotes.Add(lote)
                nuevos.Add(lote)
            Next
            Http.Json(ctx, 200, nuevos)
        End Sub

        ''' <summary>A filter value: a date as yyyyMMddTHHmmss-0300, a number or a text.</summary>
        Private Shared Function Comparar(valor As JToken, filtro As String) As Integer
            Dim f = Regex.Match(filtro, "^(\d{8}T\d{6})([+-]\d{2})(\d{2})$")
            If f.Success Then
                Dim d = DateTimeOffset.ParseExact(f.Groups(1).Value & f.Groups(2).Value & ":" & f.Groups(3).Value, "yyyyMMdd'T'HHmmsszzz", Globalization.CultureInfo.InvariantCulture)
                Return DateTimeOffset.Parse(CStr(valor), Globalization.CultureInfo.InvariantCulture).CompareTo(d)
            End If
            Return String.Compare(CStr(valor), filtro, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Sub ListarLotes(ctx As HttpListenerContext, q As Specialized.NameValueCollection)
            Dim filtros As New JArray
            Dim lista As IEnumerable(Of JObject) = lotes
            For i = 0 To 9
                Dim campo = q($"filters[{i}][field]")
                If campo Is Nothing Then Exit For
                Dim valor = If(q($"filters[{i}][value]"), "")
                Dim operacion = If(q($"filters[{i}][operation]"), "EQUAL")
                filtros.Add(New JObject From {{"field", campo}, {"operation", operacion}, {"value", valor}})
                lista = lista.Where(Function(l)
                                        Dim c = Comparar(l(campo), valor)
                                        Select Case operacion
                                            Case "GREATER_THAN_OR_EQUAL_TO" : Return c >= 0
                                            Case "LESS_THAN_OR_EQUAL_TO" : Return c <= 0
                                            Case Else : Return c = 0
                                        End Select
                                    End Function).ToList()
            Next
            Dim orden As New JArray
            For Each k In q.AllKeys.Where(Function(x) x IsNot Nothing AndAlso x.StartsWith("sorts["))
                Dim campo = k.Substring(k.IndexOf("]"c) + 1)
                orden.Add(New JObject From {{"field", campo}, {"order_type", q(k)}})
                lista = If(q(k) = "descending", lista.OrderByDescending(Function(l) CStr(l(campo))), lista.OrderBy(Function(l) CStr(l(campo)))).ToList()
            Next
            Dim pagina = Math.Max(1, If(Integer.TryParse(q("page"), Nothing), CInt(q("page")), 1))
            Const LIMITE As Integer = 10
            Http.Json(ctx, 200, New JObject From {
                {"page", pagina}, {"limit", LIMITE}, {"size", lista.Count}, {"rows", New JArray(lista.Skip((pagina - 1) * LIMITE).Take(LIMITE))},
                {"sorts", orden}, {"filters", filtros}})
        End Sub

        Private Sub Retirar(ctx As HttpListenerContext, lote As JObject, req As JObject)
            Dim cbu = CStr(req.SelectToken("destination.value"))
            If CStr(req.SelectToken("destination.type")) <> "cbu" OrElse cbu Is Nothing OrElse Not Regex.IsMatch(cbu, "^\d{22}$") Then
                Errar(ctx, 400, "WIT-002", "destination must be a cbu of 22 digits")
            ElseIf lote("withdrawal_id").Type <> JTokenType.Null Then
                Errar(ctx, 400, "WIT-001", "the lote was already withdrawn")
            Else
                Dim retiro As New JObject From {
                    {"id", Guid.NewGuid().ToString()}, {"lote_id", lote("id")}, {"amount", lote("balance")}, {"currency_id", "ARS"},
                    {"destination", req("destination")}, {"status", "pending"}, {"creation_date", Fecha(DateTime.Now)}}
                lote("withdrawal_id") = retiro("id")
                lote("status") = "withdrawn"
                Http.Json(ctx, 202, retiro)
            End If
        End Sub

        ''' <summary>One line per payment of the batch: id;external_transaction_id;date;amount;fee;net.</summary>
        Private Function TextoLote(lote As JObject) As String
            Dim sb As New StringBuilder
            sb.AppendLine("id;external_transaction_id;fecha;importe;comision;neto")
            For Each p In pagos.Values.Where(Function(x) loteDePago.ContainsKey(CStr(x("id"))) AndAlso loteDePago(CStr(x("id"))) = CStr(lote("id")))
                Dim monto = CDec(p("amount"))
                Dim comision = CType(p("fee_details"), JArray).Sum(Function(f) CDec(f("amount")))
                sb.AppendLine(String.Join(";", p("id"), p("external_transaction_id"), p("approved_date"),
                                          monto.ToString(Globalization.CultureInfo.InvariantCulture), comision.ToString(Globalization.CultureInfo.InvariantCulture),
                                          (monto - comision).ToString(Globalization.CultureInfo.InvariantCulture)))
            Next
            Return sb.ToString()
        End Function
    End Class
End Namespace
