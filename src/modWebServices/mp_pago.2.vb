' Creates QR payment orders for an invoice (factura) or a receipt (recibo) on the payment
' provider's REST API, using a bearer key and routes taken from the imported modules. It then
' waits on a modal FrmPagoQR dialog that hands back the paid notification. Before any order is
' sent, DatosCuentaMPValidos refreshes the access token when renovarToken reports it expired. The
' refresh writes the new token and the renewal time back to the stored parameters. It also checks
' every setting the order needs. The other shared methods query and update a separate notification
' API, re-check a payment against its order's external reference, refund it, and load a point of
' sale's QR image.
Imports System.Runtime.InteropServices
Imports RestSharp
Imports modEntities
Imports modFunciones
Imports modWebServices.mp
Imports modWebServices.MP_ConsultarPagos

Namespace modWebServices
Public Class mp_pago

    ''' <summary>
    ''' Joins the notification API base, the payment-notification prefix and the point-of-sale id
    ''' with no separator between base and prefix; with base "B", prefix "P" and pos_id 7 the result
    ''' is "BP/7".
    ''' </summary>
    Public Shared ReadOnly Property vUrlNoticicaionCompleta(pos_id As Integer) As String
        Get
            Return $"{cfg_Configuracion.Param_URL_API_NOTIFICACION_PAGOS}{cfg_Configuracion.Param_PREFIJO_URL_NOTIFICACION_PAGOS_MERCADOPAGO}/{pos_id}"
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty mercadopago_responseJson when validation fails, when the order call fails,
    ''' or when the dialog is closed without OK. Only an OK dialog fills it. Failure text is
    ''' appended to strError, not replacing what the caller already put there.
    ''' </summary>
    Public Shared Function GenerarOrdenPago(ByRef Fc As modEntities.factura, ImportePago As Decimal, Optional ByRef strError As String = "") As mercadopago_responseJson
        Dim mpResponse As New mercadopago_responseJson
        If DatosCuentaMPValidos(Fc.Pto_vta, strError) Then
            Dim mp_pg As New mp_pago
            Dim result = mp_pg.newOrders(Fc, ImportePago)
            ' Any of 204, 200 or 202 counts as the order having been accepted; every other status,
            ' including a transport failure with status 0, goes to the error branch.
            If result.StatusCode = (Net.HttpStatusCode.NoContent) Or result.StatusCode = (Net.HttpStatusCode.OK) Or result.StatusCode = (Net.HttpStatusCode.Accepted) Then
                ' The dialog blocks until it is closed; the amount and invoice number passed here
                ' are the same ones sent in the order.
                Dim formVisor As New FrmPagoQR(Fc.Pto_vta, Fc.Cliente, ImportePago, Fc.nro_factura)
                Dim result_form = formVisor.ShowDialog()
                If result_form = DialogResult.OK Then
                    ' Aquí capturamos el objeto que devolvimos
                    Dim resultadoNotificacion As notificacion_pago = DirectCast(formVisor.Tag, notificacion_pago)
                    ' The form must put a notificacion_pago in its Tag before returning OK; its
                    ' respuesta field holds the payment JSON that becomes the result.
                    mpResponse = Newtonsoft.Json.JsonConvert.DeserializeObject(Of mercadopago_responseJson)(resultadoNotificacion.respuesta)
                End If
            Else
                ' The null-conditional reads and the fallback to result.ErrorMessage cover a body
                ' that is empty or not error JSON, such as when no HTTP response arrived.
                Dim mp_mjs As mp_mjs_error = Newtonsoft.Json.JsonConvert.DeserializeObject(Of mp_mjs_error)(result.Content)
                strError += $"Code: {mp_mjs?.status}{vbCrLf}" & $"Descripción: {If(mp_mjs?.message, result.ErrorMessage)}"
            End If
        End If
        Return mpResponse
    End Function

    ''' <summary>
    ''' Same flow as GenerarOrdenPago but for a receipt: validation, order creation, QR dialog, then
    ''' reading the payment from the dialog's Tag.
    ''' </summary>
    Public Shared Function GenerarOrdenPagoFromRecibo(ByRef Recibo As modEntities.recibo, ImportePago As Decimal, Optional ByRef strError As String = "") As mercadopago_responseJson
        Dim mpResponse As New mercadopago_responseJson
        If DatosCuentaMPValidos(Recibo.PtoVta, strError) Then
            Dim mp_pg As New mp_pago
            Dim result = mp_pg.newOrders(Recibo, ImportePago)
            If result.StatusCode = (Net.HttpStatusCode.NoContent) Or result.StatusCode = (Net.HttpStatusCode.OK) Or result.StatusCode = (Net.HttpStatusCode.Accepted) Then
                Dim formVisor As New FrmPagoQR(Recibo.PtoVta, Recibo.Cliente, ImportePago, Recibo.nro_recibo)
                Dim result_form = formVisor.ShowDialog()
                If result_form = DialogResult.OK Then
                    ' Aquí capturamos el objeto que devolvimos
                    Dim resultadoNotificacion As notificacion_pago = DirectCast(formVisor.Tag, notificacion_pago)
                    mpResponse = Newtonsoft.Json.JsonConvert.DeserializeObject(Of mercadopago_responseJson)(resultadoNotificacion.respuesta)
                End If
            Else
                Dim mp_mjs As mp_mjs_error = Newtonsoft.Json.JsonConvert.DeserializeObject(Of mp_mjs_error)(result.Content)
                strError += $"Code: {mp_mjs.status}{vbCrLf}" & $"Descripción: {mp_mjs.message}"
            End If
        End If
        Return mpResponse
    End Function

    ''' <summary>
    ''' Builds and sends the order for an invoice with one PUT; the caller reads the returned
    ''' response's status and body. The route is derived from the configured user id plus the
    ''' branch's external store id and the point of sale's external pos id, which
    ''' DatosCuentaMPValidos checks first.
    ''' </summary>
    Function newOrders(Fc As modEntities.factura, importePago As Decimal) As IRestResponse
        Dim MP_client = New RestSharp.RestClient(vPrefijoUrl)
        ' Each call builds its own client and attaches the key as an Authorization bearer header.
        MP_client.Authenticator = New RestSharp.Authenticators.OAuth2AuthorizationRequestHeaderAuthenticator(KeyPriv, "Bearer")
        Dim MP_USER_ID As String = cfg_Configuracion.Param_MP_USER_ID
        Dim MP_EXTERNAL_POS_ID As String = Fc.Pto_vta.vExternalPosIdAdic
        Dim MP_EXTERNAL_STORE_ID As String = Fc.Pto_vta.Sucursal.vExternalStoreIdAdic
        Dim pos_id As Integer = Fc.Pto_vta.vPosIdAdic
        Dim vUrlApiOrden As String = mp.vUrlApiOrden(MP_USER_ID, MP_EXTERNAL_STORE_ID, MP_EXTERNAL_POS_ID)
        ' The brand name is filtered with the characters ' and ` before being used in the title
        ' and both descriptions.
        Dim marca As String = FuncUtiles.SinCaracteresInvalidos(Fc.Pto_vta.Sucursal.Empresa.marca, "'`")
        Dim payload_order As New mp_order
        With payload_order
            ' The invoice number becomes the order's external reference, which VerificarPago later
            ' compares against the payment's external_reference.
            .external_reference = Fc.nro_factura
            .title = marca
            ' Rounds half away from zero to two decimals, so 10.005 becomes 10.01 and 10.004
            ' becomes 10.00; the same rounded value is used for the order total and the item's
            ' unit price and total.
            .total_amount = Math.Round(importePago, 2, MidpointRounding.AwayFromZero)
            .description = $"Pago por QR realizado a {marca}"
            .items = New List(Of mp_order.Item)

            Dim newItem As New mp_order.Item
            With newItem
                .sku_number = "01"
                .category = "merketplace"
                .title = $"Compra realizada a {marca}"
                .description = ""
                .quantity = 1
                .unit_price = Math.Round(importePago, 2, MidpointRounding.AwayFromZero)
                .unit_measure = "unit"
                .total_amount = Math.Round(importePago, 2, MidpointRounding.AwayFromZero)
            End With

            ' The order always carries exactly one item with quantity 1, so the item total equals
            ' the order total.
            .items.Add(newItem)
            ' Condición para incorporar el objeto sponsor
            If Not String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_SPONSOR_ID) AndAlso cfg_Configuracion.Param_MP_SPONSOR_ID <> "SPONSOR_ID_PLACEHOLDER" Then
                .sponsor = New mp_order.Sponsor_()
                ' CInt throws on a non-numeric setting, which would abort the order before any
                ' request is sent.
                .sponsor.id = CInt(cfg_Configuracion.Param_MP_SPONSOR_ID)
            End If
            ' The notification URL targets this point of sale's pos_id and adds the query
            ' source_news=webhooks.
            .notification_url = $"{vUrlNoticicaionCompleta(pos_id)}?source_news=webhooks"
        End With
        ' The serialized order is sent as the raw JSON request body of a PUT.
        Dim restRequest = New RestRequest(vUrlApiOrden, Method.PUT)
        Dim strData As String = Newtonsoft.Json.JsonConvert.SerializeObject(payload_order)
        restRequest.AddParameter("application/json; charset=utf-8", strData, ParameterType.RequestBody)
        Dim result As IRestResponse = MP_client.Execute(restRequest)
        Return result
    End Function

    ''' <summary>
    ''' Receipt version of the order builder: identical route, rounding, single item and sponsor
    ''' rule, with the receipt number as external reference.
    ''' </summary>
    Function newOrders(Recibo As modEntities.recibo, importePago As Decimal) As IRestResponse
        Dim MP_client = New RestSharp.RestClient(vPrefijoUrl)
        MP_client.Authenticator = New RestSharp.Authenticators.OAuth2AuthorizationRequestHeaderAuthenticator(KeyPriv, "Bearer")
        Dim MP_USER_ID As String = cfg_Configuracion.Param_MP_USER_ID
        Dim MP_EXTERNAL_POS_ID As String = Recibo.PtoVta.vExternalPosIdAdic
        Dim MP_EXTERNAL_STORE_ID As String = Recibo.PtoVta.Sucursal.vExternalStoreIdAdic
        Dim pos_id As Integer = Recibo.PtoVta.vPosIdAdic
        Dim vUrlApiOrden As String = mp.vUrlApiOrden(MP_USER_ID, MP_EXTERNAL_STORE_ID, MP_EXTERNAL_POS_ID)
        Dim marca As String = FuncUtiles.SinCaracteresInvalidos(Recibo.PtoVta.Sucursal.Empresa.marca, "'`")
        Dim payload_order As New mp_order
        With payload_order
            .external_reference = Recibo.nro_recibo
            .title = marca
            .total_amount = Math.Round(importePago, 2, MidpointRounding.AwayFromZero)
            .description = $"Pago por QR realizado a {marca}"
            .items = New List(Of mp_order.Item)

            Dim newItem As New mp_order.Item
            With newItem
                .sku_number = "01"
                .category = "merketplace"
                .title = $"Pago realizada a {marca}"
                .description = ""
                .quantity = 1
                .unit_price = Math.Round(importePago, 2, MidpointRounding.AwayFromZero)
                .unit_measure = "unit"
                .total_amount = Math.Round(importePago, 2, MidpointRounding.AwayFromZero)
            End With

            .items.Add(newItem)

            ' Condición para incorporar el objeto sponsor
            If Not String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_SPONSOR_ID) AndAlso cfg_Configuracion.Param_MP_SPONSOR_ID <> "SPONSOR_ID_PLACEHOLDER" Then
                .sponsor = New mp_order.Sponsor_()
                .sponsor.id = CInt(cfg_Configuracion.Param_MP_SPONSOR_ID)
            End If
            .notification_url = $"{vUrlNoticicaionCompleta(pos_id)}?source_news=webhooks"
        End With

        Dim restRequest = New RestRequest(vUrlApiOrden, Method.PUT)
        Dim strData As String = Newtonsoft.Json.JsonConvert.SerializeObject(payload_order)
        restRequest.AddParameter("application/json; charset=utf-8", strData, ParameterType.RequestBody)
        Dim result As IRestResponse = MP_client.Execute(restRequest)
        Return result
    End Function

    ''' <summary>
    ''' Removes the order attached to an external pos id; 200, 202 and 204 return True and every
    ''' other status returns False.
    ''' </summary>
    Function deleteOrder(external_pos_id As String, Optional ByRef strError As String = "") As Boolean
        Dim MP_client = New RestSharp.RestClient(vPrefijoUrl)
        MP_client.Authenticator = New RestSharp.Authenticators.OAuth2AuthorizationRequestHeaderAuthenticator(KeyPriv, "Bearer")
        Dim MP_USER_ID As String = cfg_Configuracion.Param_MP_USER_ID
        Dim vUrlApiOrden As String = vUrlApiEliminarOrden(MP_USER_ID, external_pos_id)
        Dim restRequest = New RestRequest(vUrlApiOrden, Method.DELETE)
        Dim result As IRestResponse = MP_client.Execute(restRequest)
        If result.StatusCode = (Net.HttpStatusCode.OK) Or result.StatusCode = (Net.HttpStatusCode.Accepted) Then
            Return True
        ElseIf result.StatusCode = (Net.HttpStatusCode.NoContent) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Requests a full refund of the payment with the given id by a POST with no body; only 200 or
    ''' 202 return True.
    ''' </summary>
    Public Shared Function refuns(id As String, Optional ByRef strError As String = "") As Boolean
        Dim MP_client = New RestSharp.RestClient(vPrefijoUrl)
        MP_client.Authenticator = New RestSharp.Authenticators.OAuth2AuthorizationRequestHeaderAuthenticator(KeyPriv, "Bearer")
        Dim vUrlApiOrden As String = $"v1/payments/{id}/refunds"
        Dim restRequest = New RestRequest($"/{vUrlApiOrden}", Method.POST)
        Dim result As IRestResponse = MP_client.Execute(restRequest)
        If result.StatusCode = (Net.HttpStatusCode.Accepted) Or result.StatusCode = (Net.HttpStatusCode.OK) Then
            Return True
        Else
            Dim mp_mjs As mp_mjs_error = Newtonsoft.Json.JsonConvert.DeserializeObject(Of mp_mjs_error)(result.Content)
            ' Replaces, rather than appends to, strError with the error JSON's status and message.
            strError = $"Code: {mp_mjs.status}{vbCrLf}" & $"Descripción: {mp_mjs.message}"
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True once the session clock has reached the stored renewal time plus the configured
    ''' number of days. With a 30-day setting it is False up to day 29 after the last renewal and
    ''' True from day 30 onward.
    ''' </summary>
    Public Shared Function renovarToken() As Boolean
        Dim strfecha As String = cfg_Configuracion.Param_MP_FECHA_RENOVACION_USER_KEY
        ' ParseExact throws if the stored value is not exactly in the yyyy-MM-dd HH:mm:ss form
        ' that ActualizarParametrosToken writes.
        Dim fecha_renovacion As DateTime = DateTime.ParseExact(strfecha, "yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
        ' Sumar los días al DateTime en VB.NET
        fecha_renovacion = fecha_renovacion.AddDays(cfg_Configuracion.Param_MP_EXPIRACION_USER_KEY)
        ' Uses the session's time value, not the machine clock, so both the comparison and the
        ' stamp written after renewal share one source.
        If ClsVariablesSesion.Instancia.FechaHora >= fecha_renovacion Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Refreshes the access token only when all client credentials are set. Missing credentials add
    ''' their messages to strError and send no request. On success the returned tokens are persisted
    ''' through ActualizarParametrosToken; on failure an explanatory message is appended to
    ''' strError.
    ''' </summary>
    Public Shared Sub obtenerNewToken(ByRef strError As String)
        If CredencialesTokenMPValidos(strError) = True Then
            Dim MP_client = New RestSharp.RestClient(vPrefijoUrl)
            Dim vUrlApiRefreshToken As String = $"/oauth/token"
            Dim payload_token As New Dictionary(Of String, String)
            payload_token.Add("client_secret", cfg_Configuracion.Param_MP_CLIENT_SECRET)
            payload_token.Add("client_id", cfg_Configuracion.Param_MP_CLIENT_ID)
            ' The body is sent as JSON with grant_type refresh_token, together with the stored
            ' refresh key, auth code and redirect URL.
            payload_token.Add("grant_type", "refresh_token")
            payload_token.Add("refresh_token", cfg_Configuracion.Param_MP_USER_REFRESH_KEY)
            payload_token.Add("code", cfg_Configuracion.Param_MP_AUTH_CODE)
            payload_token.Add("redirect_url", cfg_Configuracion.Param_MP_URL_REDIRECT)
            Dim restRequest = New RestRequest(vUrlApiRefreshToken, Method.POST)
            Dim strData As String = Newtonsoft.Json.JsonConvert.SerializeObject(payload_token)
            restRequest.AddParameter("application/json; charset=utf-8", strData, ParameterType.RequestBody)

            Dim result As IRestResponse = MP_client.Execute(restRequest)
            ' A 200 or 202 body that deserializes to Nothing is ignored silently, leaving strError
            ' untouched.
            If result.StatusCode = (Net.HttpStatusCode.Accepted) Or result.StatusCode = (Net.HttpStatusCode.OK) Then
                Dim mp_Resp_Token = Newtonsoft.Json.JsonConvert.DeserializeObject(Of mp_resp_token)(result.Content)
                If mp_Resp_Token IsNot Nothing Then
                    ActualizarParametrosToken(mp_Resp_Token)
                End If
            Else
                Dim mp_mjs As mp_mjs_error = Newtonsoft.Json.JsonConvert.DeserializeObject(Of mp_mjs_error)(result.Content)
                ' Callers detect a failed refresh only by strError becoming non-blank, as
                ' DatosCuentaMPValidos does.
                strError += $" - Ocurrio un error al intentar renovar el token de acceso de la cuenta de mercado pago:{vbCrLf}" & $"Code: {mp_mjs?.status}{vbCrLf}" & $"Descripción: {If(mp_mjs?.message, result.ErrorMessage)}"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the new access and refresh tokens to their parameter rows when each is non-blank and
    ''' the row exists with id above 0. It then stamps the renewal time. The renewal time is written
    ''' even when neither token field was present, which restarts the expiry count used by
    ''' renovarToken.
    ''' </summary>
    Public Shared Sub ActualizarParametrosToken(ByVal respToken As mp_resp_token)
        Dim bActualizado As Boolean
        Dim oParametro As parametro
        'user key
        If Not String.IsNullOrWhiteSpace(respToken.access_token) Then
            oParametro = parametro.ObtenerParametro("MP_USER_KEY", 0)
            If Not oParametro Is Nothing Then
                If oParametro.id > 0 Then
                    oParametro.valor = respToken.access_token
                    With ClsVariablesSesion.Instancia
                        oParametro.Update(.getConn)
                    End With
                    bActualizado = True
                End If
            End If
        End If

        'user refresh key
        If Not String.IsNullOrWhiteSpace(respToken.refresh_token) Then
            oParametro = parametro.ObtenerParametro("MP_USER_REFRESH_KEY", 0)
            If Not oParametro Is Nothing Then
                If oParametro.id > 0 Then
                    oParametro.valor = respToken.refresh_token
                    With ClsVariablesSesion.Instancia
                        oParametro.Update(.getConn)
                    End With
                    bActualizado = True
                End If
            End If
        End If

        ' The stamp uses the same yyyy-MM-dd HH:mm:ss format that renovarToken parses.
        oParametro = parametro.ObtenerParametro("MP_FECHA_RENOVACION_USER_KEY", 0)
        If Not oParametro Is Nothing Then
            If oParametro.id > 0 Then
                Dim fechaActual As String = ClsVariablesSesion.Instancia.FechaHora.ToString("yyyy-MM-dd HH:mm:ss")
                oParametro.valor = fechaActual
                With ClsVariablesSesion.Instancia
                    oParametro.Update(.getConn)
                End With
                bActualizado = True
            End If
        End If

        ' The cached parameter list is cleared only when at least one row was written.
        If bActualizado Then
            With ClsEnumerados.Instancia
                .lstParametros = Nothing
            End With
        End If
    End Sub

    ''' <summary>
    ''' Checks everything an order needs and collects every problem into strError instead of
    ''' stopping at the first. The token refresh runs first, so a failed refresh and missing
    ''' settings are reported together.
    ''' </summary>
    Public Shared Function DatosCuentaMPValidos(PtoVta As pto_vta, ByRef strError As String) As Boolean
        Dim Resultado As Boolean = True
        'VALIDAR CADUCIDAD DEL TOKEN
        Dim bTokenExpirado As Boolean = renovarToken()
        ' Treats any non-blank strError after the refresh as a failure, which includes text the
        ' caller had already placed in strError before this call.
        If bTokenExpirado Then
            obtenerNewToken(strError)
            If Not String.IsNullOrWhiteSpace(strError) Then
                Resultado = False
            End If
        End If
        ' VALIDAR URL API NOTIFICACION PAGO
        If String.IsNullOrWhiteSpace(cfg_Configuracion.Param_URL_API_NOTIFICACION_PAGOS) Then
            Resultado = False
            strError += $"- Falta configurar el parametro URL API NOTIFICACION PAGO{vbCrLf}"
        End If
        ' VALIDAR PREFIJO URL NOTIFICACION PAGOS
        If String.IsNullOrWhiteSpace(cfg_Configuracion.Param_PREFIJO_URL_NOTIFICACION_PAGOS_MERCADOPAGO) Then
            Resultado = False
            strError += $"- Falta configurar el parametro PREFIJO URL NOTIFICACION PAGOS MERCADOPAGO{vbCrLf}"
        End If
        ' VALIDAR USER ID
        If String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_USER_ID) Then
            Resultado = False
            strError += $"- Falta configurar el parametro MP_USER_ID{vbCrLf}"
        End If
        ' VALIDAR USER KEY
        If String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_USER_KEY) Then
            Resultado = False
            strError += $"- Falta configurar el parametro MP_USER_KEY{vbCrLf}"
        End If

        ' VALIDAR External_Pos_ID
        If String.IsNullOrWhiteSpace(PtoVta.vExternalPosIdAdic) Then
            Resultado = False
            strError += $"- Falta configurar el adicional external_pos_id en el pto_vta {PtoVta.vDescripcionNro}{vbCrLf}"
        End If
        ' VALIDAR External_Store_ID
        If String.IsNullOrWhiteSpace(PtoVta.Sucursal.vExternalStoreIdAdic) Then
            Resultado = False
            strError += $"- Falta configurar el adicional external_store_id en la sucursal {PtoVta.Sucursal.vNro} - {PtoVta.Sucursal.nombre}{vbCrLf}"
        End If
        ' VALIDAR Posid
        If PtoVta.vPosIdAdic = 0 Then
            Resultado = False
            strError += $"- Falta configurar el adicional pos_id en el pto_vta {PtoVta.vDescripcionNro}{vbCrLf}"
        End If
        Return Resultado
    End Function

    ''' <summary>
    ''' Each missing credential adds its own line, so several can be reported at once; the return
    ''' value is True only when all five are set.
    ''' </summary>
    Public Shared Function CredencialesTokenMPValidos(ByRef strError As String) As Boolean
        Dim Resultado As Boolean = True
        ' VALIDAR Param_MP_CLIENT_SECRET
        If String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_CLIENT_SECRET) Then
            Resultado = False
            strError += $"- Falta configurar el parametro MP_CLIENT_SECRET{vbCrLf}"
        End If
        ' VALIDAR Param_MP_CLIENT_ID
        If String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_CLIENT_ID) Then
            Resultado = False
            strError += $"- Falta configurar el parametro MP_CLIENT_ID{vbCrLf}"
        End If
        ' VALIDAR Param_MP_USER_REFRESH_KEY
        If String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_USER_REFRESH_KEY) Then
            Resultado = False
            strError += $"- Falta configurar el parametro MP_USER_REFRESH_KEY{vbCrLf}"
        End If
        ' VALIDAR Param_MP_AUTH_CODE
        If String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_AUTH_CODE) Then
            Resultado = False
            strError += $"- Falta configurar el parametro MP_AUTH_CODE{vbCrLf}"
        End If
        ' VALIDAR Param_MP_URL_REDIRECT
        If String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_URL_REDIRECT) Then
            Resultado = False
            strError += $"- Falta configurar el parametro MP_URL_REDIRECT{vbCrLf}"
        End If
        Return Resultado
    End Function

    ''' <summary>
    ''' Asks the notification API for the notifications of a user filtered by status and device,
    ''' optionally from a given update time. Any status other than 200 yields an empty list rather
    ''' than an error.
    ''' </summary>
    Public Shared Function ConsultarEstadoPago(UserId As String, estado As String, pos_id As Integer, Optional fechaDesde As DateTime = Nothing) As List(Of notificacion_pago)
        Dim API_NOTIFICACIONES As New RestSharp.RestClient(cfg_Configuracion.Param_URL_API_NOTIFICACION_PAGOS)
        ' This API uses its own token from notificacion_pago.vToken, not the key used for the
        ' payment provider.
        API_NOTIFICACIONES.AddDefaultHeader("Authorization", $"{"Bearer"} {notificacion_pago.vToken}")
        Dim restRequest = New RestRequest($"/pagos/mercadopago/{UserId}", Method.GET)
        Dim dictionary = New Dictionary(Of String, Object)()
        dictionary.Add("estado", estado)
        dictionary.Add("dispositivo", pos_id)

        ' An omitted fechaDesde is Nothing, that is DateTime.MinValue, and then no updated_at
        ' filter is sent; otherwise it is formatted to the minute, with seconds dropped.
        If fechaDesde <> Nothing Then
            Dim strFechaUpadate As String = fechaDesde.ToString("yyyy-MM-dd HH:mm")
            dictionary.Add("updated_at", strFechaUpadate)
        End If

        If dictionary.Any() Then

            For Each item In dictionary
                restRequest.AddParameter(item.Key, item.Value, ParameterType.QueryString)
            Next
        End If

        'CONSULTAMOS EL ESTADO DE LOS PAGOS
        Dim resp_API_Notificacion_Pago As IRestResponse = API_NOTIFICACIONES.Execute(restRequest)

        'Corroboramos si hay notificaciones para ese pago
        Dim lstNotificacioens As New List(Of notificacion_pago)
        ' The body is read as a list of untyped objects, and each one is re-serialized and
        ' deserialized into a notificacion_pago to convert it.
        Select Case resp_API_Notificacion_Pago.StatusCode
            Case Net.HttpStatusCode.OK
                Dim lstMP = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of Object))(resp_API_Notificacion_Pago.Content)
                For Each mp As Object In lstMP
                    Dim jsonNotificacion As String = Newtonsoft.Json.JsonConvert.SerializeObject(mp, Newtonsoft.Json.Formatting.Indented)
                    Dim notificacion As notificacion_pago = Newtonsoft.Json.JsonConvert.DeserializeObject(Of notificacion_pago)(jsonNotificacion)
                    lstNotificacioens.Add(notificacion)
                Next
        End Select
        Return lstNotificacioens
    End Function

    ''' <summary>
    ''' Fetches the payment named in the notification and accepts it only if its external_reference
    ''' equals the expected one. If so, the raw payment JSON is sent to the notification API. The
    ''' notification returned by the server replaces the input only on a 200. In every other case,
    ''' including a reference mismatch, the input notification is returned unchanged.
    ''' </summary>
    Public Shared Function VerificarPago(notificacionPago As notificacion_pago, external_reference As String, Optional ByRef strError As String = "") As notificacion_pago
        ' This lookup runs outside the Try, so a failure while reading data.id reaches the caller
        ' instead of strError.
        Dim resp_MercadoPago = ObtenerPagoMP(notificacionPago.vNotificacionMercadopago.data.id)
        If resp_MercadoPago.StatusCode = Net.HttpStatusCode.OK OrElse resp_MercadoPago.StatusCode = Net.HttpStatusCode.Accepted Then
            Try
                Dim respPago As mercadopago_responseJson = Newtonsoft.Json.JsonConvert.DeserializeObject(Of mercadopago_responseJson)(resp_MercadoPago.Content)
                ' The expected reference is the invoice or receipt number that newOrders sent as
                ' external_reference.
                If external_reference = respPago.external_reference Then
                    Dim resp_API_Notificacion_Pago As IRestResponse = ActualizarNotificacionPago(notificacionPago, resp_MercadoPago.Content)
                    If resp_API_Notificacion_Pago.StatusCode = Net.HttpStatusCode.OK Then
                        notificacionPago = Newtonsoft.Json.JsonConvert.DeserializeObject(Of notificacion_pago)(resp_API_Notificacion_Pago.Content)
                    End If
                End If
            Catch ex As Exception
                ' Parse or update errors inside the Try are reported only through strError, and
                ' the original notification is still returned.
                strError = $"{ex.Message}"
            End Try
        End If
        Return notificacionPago
    End Function
    ''' <summary>
    ''' Fetches a single payment by id from the route given by vPrefijoPago; the caller checks the
    ''' status and parses the body.
    ''' </summary>
    Public Shared Function ObtenerPagoMP(pagoID As String) As IRestResponse
        Dim MP_client = New RestSharp.RestClient(vPrefijoUrl)
        MP_client.Authenticator = New RestSharp.Authenticators.OAuth2AuthorizationRequestHeaderAuthenticator(KeyPriv, "Bearer")
        Dim restRequest = New RestRequest(vPrefijoPago(pagoID), Method.GET)
        Dim result As IRestResponse = MP_client.Execute(restRequest)
        Return result
    End Function

    ''' <summary>
    ''' Refunds the payment through refuns and tells the user the result in a message box, adding
    ''' the provider's error text when there is any.
    ''' </summary>
    Public Shared Sub DevolverPago(PagoMercadoPagoQr As mercadopago_responseJson)
        Dim mensaje As String
        ' The amount is shown in the current culture's currency format with two decimals.
        Dim Importe As Double = PagoMercadoPagoQr.TransactionAmount
        Dim strError As String = ""
        If refuns(PagoMercadoPagoQr.Id, strError) = True Then
            mensaje = $"Se realizo la devolución del pago por QR de Mercado Pago con éxito. Importe: {String.Format("{0:C2}", Importe)}."
            MessageBox.Show(mensaje)
        Else
            mensaje = $"No se pudo realizar la devolución del pago por QR de Mercado Pago. Importe: {String.Format("{0:C2}", Importe)}."
            If Not String.IsNullOrWhiteSpace(strError) Then
                mensaje &= $"{vbCrLf}{strError}"
            End If
            MessageBox.Show(mensaje)
        End If
    End Sub


    ''' <summary>
    ''' Sends the given JSON as the body of a PUT to prefix/id on the notification API. Here id is
    ''' the notification's own id, unlike the pos_id used in the notification URL.
    ''' </summary>
    Public Shared Function ActualizarNotificacionPago(notificacionPago As notificacion_pago, params As String) As IRestResponse
        Dim API_NOTIFICACIONES As New RestSharp.RestClient(cfg_Configuracion.Param_URL_API_NOTIFICACION_PAGOS)
        API_NOTIFICACIONES.Authenticator = New RestSharp.Authenticators.OAuth2AuthorizationRequestHeaderAuthenticator(notificacion_pago.vToken, "Bearer")
        Dim ControllerApiNotifPago As String = $"{cfg_Configuracion.Param_PREFIJO_URL_NOTIFICACION_PAGOS_MERCADOPAGO}/{notificacionPago.id}"
        Dim restRequest = New RestRequest(ControllerApiNotifPago, Method.PUT)
        restRequest.AddParameter("application/json; charset=utf-8", params, ParameterType.RequestBody)
        Dim resp_API_Notificacion_Pago As IRestResponse = API_NOTIFICACIONES.Execute(restRequest)
        Return resp_API_Notificacion_Pago
    End Function

    ''' <summary>
    ''' Looks up the point of sale's QR image URL, downloads it, and shows it zoomed in the given
    ''' PictureBox. Request failures and exceptions are shown in a message box instead of being
    ''' raised.
    ''' </summary>
    Sub obtenerImagenQR(pos_id As Integer, ByRef pictureBox As PictureBox)
        Dim pos_idAux As String = pos_id
        Dim strError As String = ""
        ' Any error text from the lookup is left unused here. An empty URL instead surfaces as a
        ' failed download or an exception that the Catch below shows.
        Dim UrlImg = getUrlImagenQRCaja(pos_idAux, strError)
        Try
            Dim client As New RestClient(UrlImg)
            Dim request As New RestRequest(Method.GET)
            ' Ejecutar la solicitud GET y obtener la respuesta
            Dim response As IRestResponse = client.Execute(request)
            If response.StatusCode = Net.HttpStatusCode.OK Then
                ' Obtener los datos de la respuesta como una matriz de bytes
                Dim imageData As Byte() = response.RawBytes

                ' Cargar la imagen en el PictureBox
                Using ms As New IO.MemoryStream(imageData)
                    ' Image.FromStream decodes the downloaded bytes before the Using block
                    ' disposes the stream.
                    pictureBox.Image = Image.FromStream(ms)
                    pictureBox.SizeMode = PictureBoxSizeMode.Zoom
                End Using
            Else
                MessageBox.Show("Error al descargar la imagen del Cód. QR: " & response.StatusDescription)
            End If
        Catch ex As Exception
            MessageBox.Show("Error al descargar la imagen del Cód. QR: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the point of sale record and returns its qr.image URL, or an empty string when the
    ''' status is neither 200 nor 202.
    ''' </summary>
    Public Function getUrlImagenQRCaja(pos_id As String, Optional ByRef strError As String = "") As String
        Dim RestClient = New RestSharp.RestClient(vPrefijoUrl)
        Dim vUrlApiPOS As String = $"/pos/{pos_id}"
        Dim request = New RestRequest(vUrlApiPOS, Method.GET)
        RestClient.Authenticator = New RestSharp.Authenticators.OAuth2AuthorizationRequestHeaderAuthenticator(KeyPriv, "Bearer")
        Dim result As IRestResponse = RestClient.Execute(request)
        If result.StatusCode = (Net.HttpStatusCode.OK) Or result.StatusCode = (Net.HttpStatusCode.Accepted) Then
            Dim resultado = Newtonsoft.Json.JsonConvert.DeserializeObject(Of mp_pos)(result.Content)
            Return resultado.qr.image
        Else
            Return ""
        End If
    End Function

End Class
End Namespace
