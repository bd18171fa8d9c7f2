' Stand-in of the points store's external API (the loyalty store that api_tienda_de_puntos calls
' under the parameter URL_API_TIEDA_DE_PUNTOS). It keeps clients and their points, tags (points
' sent by e-mail, QR codes) and redemptions in memory. Every call needs the header
' x-api-key: clave-tienda-prueba. One point is given per unit of amount.
' The store's own site, where a client redeems points for a product, is stood in for by the
' test-only route POST /tienda/prueba/canje {email, points, product}.
Namespace Stubs
    ''' <summary>
    ''' Serves the points store's routes from three in-memory lists of JSON objects: Atender answers
    ''' 401 unless the x-api-key header equals CLAVE, then dispatches on method and path. NuevoId is
    ''' one counter shared by tags, clients, point operations, redemptions and their products, so no
    ''' two of them get the same id within one instance. A client exists only after an
    ''' integration-add in AsignarPuntos, which floors the amount to whole points (12.9 gives 12);
    ''' Buscar then finds it by e-mail, dni or phone, ignoring case, and its score is what
    ''' integration-sub and Canjear check and spend. Canjear issues an eight-character code, valid
    ''' for 30 days, that ValidarCanje accepts once by moving it from delivered to used, while
    ''' ListarCanjes filters by creation day, sorts by id and pages the result. Every validation
    ''' failure shares the 422 shape built by Invalido, keyed by the failing field.
    ''' </summary>
    Public Class TiendaDePuntos
        Implements IServicio

        Public Const CLAVE As String = "clave-tienda-prueba"

        Private ReadOnly clientes As New List(Of JObject)
        Private ReadOnly tags As New List(Of JObject)
        Private ReadOnly canjes As New List(Of JObject)
        Private ultimoId As Integer

        Public ReadOnly Property Prefijo As String = "tienda" Implements IServicio.Prefijo

        Public Sub Atender(ctx As HttpListenerContext, ruta As String) Implements IServicio.Atender
            If ctx.Request.Headers("x-api-key") <> CLAVE Then
                Http.Json(ctx, 401, New JObject From {{"statusCode", 401}, {"message", "Unauthorized"}})
                Return
            End If
            Dim metodo = ctx.Request.HttpMethod
            Dim q = ctx.Request.QueryString
            If metodo = "POST" AndAlso ruta = "/external/tags" Then
                CrearTag(ctx, JObject.Parse(Http.Cuerpo(ctx)))
            ElseIf metodo = "PUT" AndAlso ruta.StartsWith("/external/tags/") Then
                ActivarTag(ctx, ruta.Substring("/external/tags/".Length), JObject.Parse(Http.Cuerpo(ctx)))
            ElseIf metodo = "POST" AndAlso ruta = "/external/tags/add" Then
                AsignarPuntos(ctx, JObject.Parse(Http.Cuerpo(ctx)))
            ElseIf metodo = "GET" AndAlso ruta = "/external/clients/search" Then
                Dim c = Buscar(q("query"))
                If c Is Nothing Then
                    Http.Json(ctx, 404, New JObject From {{"success", False}, {"status", 404}, {"message", "Client not found"}, {"data", Nothing}})
                Else
                    Http.Json(ctx, 200, New JObject From {{"success", True}, {"status", 200}, {"message", "OK"}, {"data", c}})
                End If
            ElseIf metodo = "POST" AndAlso ruta.StartsWith("/external/purchase/redeem/") Then
                ValidarCanje(ctx, ruta.Substring("/external/purchase/redeem/".Length))
            ElseIf metodo = "GET" AndAlso ruta = "/external/purchase" Then
                ListarCanjes(ctx, q)
            ElseIf metodo = "POST" AndAlso ruta = "/prueba/canje" Then
                Canjear(ctx, JObject.Parse(Http.Cuerpo(ctx)))
            Else
                Http.Json(ctx, 404, New JObject From {{"statusCode", 404}, {"message", $"Cannot {metodo} {ruta}"}})
            End If
        End Sub

        Private Function NuevoId() As Integer
            ultimoId += 1
            Return ultimoId
        End Function

        Private Sub Invalido(ctx As HttpListenerContext, campo As String, texto As String)
            Http.Json(ctx, 422, New JObject From {{"statusCode", "422"}, {"message", texto},
                                                  {"errors", New JObject From {{campo, New JArray(texto)}}}})
        End Sub

        ''' <summary>The client whose e-mail, dni or phone is the query, or Nothing.</summary>
        Private Function Buscar(query As String) As JObject
            If String.IsNullOrWhiteSpace(query) Then Return Nothing
            Return clientes.FirstOrDefault(Function(c) {"email", "dni", "phone"}.Any(Function(k) String.Equals(CStr(c(k)), query, StringComparison.OrdinalIgnoreCase)))
        End Function

        ''' <summary>type "email": points sent to an address; type "print": a QR code to print.</summary>
        Private Sub CrearTag(ctx As HttpListenerContext, req As JObject)
            Dim tipo = CStr(req("type"))
            If CDec(If(req("amount"), 0)) <= 0 Then
                Invalido(ctx, "amount", "amount must be greater than 0")
            ElseIf tipo = "email" AndAlso String.IsNullOrWhiteSpace(CStr(req("email"))) Then
                Invalido(ctx, "email", "email is required")
            ElseIf tipo <> "email" AndAlso tipo <> "print" Then
                Invalido(ctx, "type", "type must be email or print")
            Else
                Dim id = NuevoId().ToString
                Dim base = ctx.Request.Url.GetLeftPart(UriPartial.Authority) & "/tienda"
                Dim tag As New JObject From {{"id", id}, {"type", tipo}, {"amount", req("amount")}, {"status", "pending"},
                    {"email", req("email")}, {"description", req("description")},
                    {"url", $"{base}/claim/{id}"}, {"image", $"{base}/claim/{id}/qr.png"}}
                tags.Add(tag)
                Http.Json(ctx, 201, tag)
            End If
        End Sub

        Private Sub ActivarTag(ctx As HttpListenerContext, id As String, req As JObject)
            Dim tag = tags.FirstOrDefault(Function(t) CStr(t("id")) = id AndAlso CStr(t("type")) = "print")
            If tag Is Nothing Then
                Http.Json(ctx, 404, New JObject From {{"statusCode", 404}, {"message", "Tag not found"}})
            ElseIf CStr(req("status")) <> "active" OrElse CDec(If(req("amount"), 0)) <= 0 Then
                Invalido(ctx, "status", "status must be active and amount greater than 0")
            Else
                tag("status") = "active"
                tag("amount") = req("amount")
                Http.Json(ctx, 200, tag)
            End If
        End Sub

        ''' <summary>integration-add gives points to the client (made if missing), integration-sub takes them.</summary>
        Private Sub AsignarPuntos(ctx As HttpListenerContext, req As JObject)
            Dim tipo = CStr(req("type"))
            Dim datos = If(TryCast(req("client"), JObject), New JObject)
            Dim c = If(Buscar(CStr(datos("email"))), Buscar(CStr(datos("dni"))))
            Dim puntos = CInt(Math.Floor(CDec(If(req("amount"), 0))))
            If tipo <> "integration-add" AndAlso tipo <> "integration-sub" Then
                Invalido(ctx, "type", "type must be integration-add or integration-sub")
            ElseIf puntos <= 0 Then
                Invalido(ctx, "amount", "amount must be greater than 0")
            ElseIf String.IsNullOrWhiteSpace(CStr(req("external_id"))) Then
                Invalido(ctx, "external_id", "external_id is required")
            ElseIf c Is Nothing AndAlso (tipo = "integration-sub" OrElse CBool(If(req("ignoreCreateClient")?.Type = JTokenType.Boolean, req("ignoreCreateClient"), False))) Then
                Http.Json(ctx, 404, New JObject From {{"statusCode", "404"}, {"message", "Client not found"}})
            ElseIf tipo = "integration-sub" AndAlso CInt(c("score")) < puntos Then
                Invalido(ctx, "amount", "the client has not enough points")
            Else
                If c Is Nothing Then
                    c = New JObject From {{"id", NuevoId()}, {"email", datos("email")}, {"dni", datos("dni")},
                        {"first_name", datos("first_name")}, {"last_name", datos("last_name")}, {"phone", datos("phone")},
                        {"name", Trim(CStr(datos("first_name")) & " " & CStr(datos("last_name")))}, {"gender", 0},
                        {"affiliate_card", Nothing}, {"score", 0}, {"description", Nothing}, {"birthday", Nothing}, {"status", "active"},
                        {"created_at", DateTime.Now}, {"last_transaction", Nothing}, {"purchases_counter", 0}, {"reads_counter", 0}}
                    clientes.Add(c)
                End If
                c("score") = CInt(c("score")) + If(tipo = "integration-add", puntos, -puntos)
                c("last_transaction") = DateTime.Now
                c("purchases_counter") = CInt(c("purchases_counter")) + 1
                Dim detalle As New JObject From {{"initialPointsToGive", puntos}, {"totalPointsToGive", puntos}, {"amount", CStr(req("amount"))},
                    {"selectedRewardType", "points"}, {"levelBonusPoints", 0}, {"pointRulesBonusPoints", 0}}
                Http.Json(ctx, 201, New JObject From {{"success", True}, {"status", 201}, {"message", "Points assigned"},
                    {"data", New JObject From {{"pointOperationId", NuevoId().ToString}, {"clientId", CStr(c("id"))}, {"points", detalle}}}})
            End If
        End Sub

        ''' <summary>A client redeems points for a product on the store's site: a code to show at the counter.</summary>
        Private Sub Canjear(ctx As HttpListenerContext, req As JObject)
            Dim c = Buscar(CStr(req("email")))
            Dim puntos = CInt(If(req("points"), 0))
            If c Is Nothing Then
                Http.Json(ctx, 404, New JObject From {{"statusCode", 404}, {"message", "Client not found"}})
            ElseIf puntos <= 0 OrElse CInt(c("score")) < puntos Then
                Invalido(ctx, "points", "the client has not enough points")
            Else
                c("score") = CInt(c("score")) - puntos
                Dim id = NuevoId()
                Dim ahora = DateTime.Now
                Dim canje As New JObject From {{"id", id.ToString}, {"type", "product"}, {"moneyAmount", Nothing},
                    {"code", Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper}, {"imageQrUrl", Nothing}, {"status", "delivered"},
                    {"points", puntos}, {"externalUrl", Nothing}, {"externalId", Nothing}, {"metadata", Nothing},
                    {"expirationDate", ahora.AddDays(30)}, {"createdAt", ahora}, {"updatedAt", ahora},
                    {"clientId", c("id")},
                    {"product", New JObject From {{"id", NuevoId().ToString}, {"name", CStr(req("product"))}, {"isEnabled", 1}}}}
                canjes.Add(canje)
                Http.Json(ctx, 201, canje)
            End If
        End Sub

        ''' <summary>A code shown at the counter is good once: it turns from delivered to used.</summary>
        Private Sub ValidarCanje(ctx As HttpListenerContext, code As String)
            Dim canje = canjes.FirstOrDefault(Function(x) String.Equals(CStr(x("code")), code, StringComparison.OrdinalIgnoreCase))
            If canje Is Nothing Then
                Http.Json(ctx, 404, New JObject From {{"success", False}, {"statusCode", 404}, {"message", "Redemption code not found"}})
            ElseIf CStr(canje("status")) <> "delivered" Then
                Http.Json(ctx, 409, New JObject From {{"success", False}, {"statusCode", 409}, {"message", "Redemption code already used"}})
            ElseIf CDate(canje("expirationDate")) <= DateTime.Now Then
                Http.Json(ctx, 410, New JObject From {{"success", False}, {"statusCode", 410}, {"message", "Redemption code expired"}})
            Else
                canje("status") = "used"
                canje("updatedAt") = DateTime.Now
                Dim datos = CType(canje.DeepClone, JObject)
                datos.Remove("product")
                datos.Remove("clientId")
                Http.Json(ctx, 200, New JObject From {{"success", True}, {"statusCode", 200}, {"message", "Redemption validated"}, {"data", datos}})
            End If
        End Sub

        Private Sub ListarCanjes(ctx As HttpListenerContext, q As Specialized.NameValueCollection)
            Dim desde = Date.Parse(If(q("start_date"), "1900-01-01"))
            Dim hasta = Date.Parse(If(q("end_date"), "9999-12-31"))
            Dim pagina = CInt(If(q("page"), "1"))
            Dim porPagina = CInt(If(q("per_page"), "15"))
            Dim lista = canjes.Where(Function(x) CDate(x("createdAt")).Date >= desde AndAlso CDate(x("createdAt")).Date <= hasta).
                OrderBy(Function(x) CInt(x("id"))).ToList()
            If String.Equals(q("order_by"), "DESC", StringComparison.OrdinalIgnoreCase) Then lista.Reverse()
            Dim items = lista.Skip((pagina - 1) * porPagina).Take(porPagina).ToList()
            Dim paginas = CInt(Math.Ceiling(lista.Count / porPagina))
            Dim ruta = ctx.Request.Url.GetLeftPart(UriPartial.Path)
            Http.Json(ctx, 200, New JObject From {
                {"data", New JArray(items)},
                {"meta", New JObject From {{"totalItems", lista.Count}, {"itemCount", items.Count}, {"itemsPerPage", porPagina},
                    {"totalPages", paginas}, {"currentPage", pagina}, {"from", If(items.Any, (pagina - 1) * porPagina + 1, 0)},
                    {"to", (pagina - 1) * porPagina + items.Count}}},
                {"links", New JObject From {{"first", $"{ruta}?page=1"}, {"previous", If(pagina > 1, $"{ruta}?page={pagina - 1}", "")},
                    {"next", If(pagina < paginas, $"{ruta}?page={pagina + 1}", "")}, {"last", $"{ruta}?page={Math.Max(paginas, 1)}"}, {"path", ruta}}}})
        End Sub
    End Class
End Namespace
