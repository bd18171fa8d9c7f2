Imports System.IO
Imports System.Net
Imports System.Drawing
Imports System.Windows.Forms
Imports modEntities
Imports modFunciones
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports RestSharp
Imports RestSharp.Authenticators

Namespace modWebServices
Public Class mp_pago

#Region "FUNCIONES MERCADO PAGO"

    ''' <summary>
    ''' Construye la URL de notificación para un punto de venta, combinando
    ''' los parámetros de configuración de URL base y prefijo con el ID del
    ''' dispositivo.
    ''' </summary>
    Public Shared ReadOnly Property vUrlNoticicaionCompleta(pos_id As Integer) As String
        Get
            ' Base URL and prefix are joined with no separator, so one of them must supply the
            ' slash. For example, base "B/", prefix "mp" and pos_id 7 give "B/mp/7".
            Return String.Format("{0}{1}/{2}",
                          cfg_Configuracion.Param_URL_API_NOTIFICACION_PAGOS,
                          cfg_Configuracion.Param_PREFIJO_URL_NOTIFICACION_PAGOS_MERCADOPAGO,
                          pos_id)
        End Get
    End Property
    ''' <summary>
    ''' Genera una orden de pago para una factura
    ''' </summary>
    ''' <param name="Fc">Factura sobre la cual se generará la orden de pago</param>
    ''' <param name="ImportePago">Importe del pago</param>
    ''' <param name="strError">Salida con mensaje de error</param>
    ''' <returns>Objeto con el response de MercadoPago</returns>
    ''' <remarks>Invoca al servicio de pago y al mostrar el cód. QR a escanear, maneja la respuesta del servicio</remarks>
    Public Shared Function GenerarOrdenPago(ByRef Fc As factura, ImportePago As Decimal, Optional ByRef strError As String = "") As mercadopago_responseJson
        ' Starts as an empty object, so callers always get a non-null result, even when validation
        ' fails, the order is rejected or the dialog is cancelled.
        Dim response As New mercadopago_responseJson
        ' Token renewal and every account, branch and point-of-sale setting are checked before any
        ' request is made. On failure the reasons are already in strError.
        If (DatosCuentaMPValidos(Fc.Pto_vta, strError)) Then
            Dim pago As New mp_pago
            Dim request_mp = pago.newOrders(Fc, ImportePago)
            ' Only 200, 202 and 204 mean the order was placed on the point of sale. Any other
            ' status is read as a Mercado Pago error body.
            If request_mp.StatusCode() = HttpStatusCode.NoContent OrElse request_mp.StatusCode() = HttpStatusCode.OK OrElse request_mp.StatusCode() = HttpStatusCode.Accepted Then
                Dim frm As New FrmPagoQR(Fc.Pto_vta, Fc.Cliente, ImportePago, Fc.nro_factura)
                ' The form must put a notificacion_pago in Tag before closing with OK. Its
                ' respuesta holds the payment JSON that is parsed here.
                If frm.ShowDialog() = DialogResult.OK Then
                    response = mercadopago_responseJson.FromJson(CType(frm.Tag, notificacion_pago).respuesta)
                End If
            Else
                Dim jsonMj_Error As mp.mp_mjs_error = JsonConvert.DeserializeObject(Of mp.mp_mjs_error)(request_mp.Content)
                ' Appended rather than assigned, so earlier messages in strError are kept.
                strError += String.Format("Code: {0}{1}Descripción: {2}", jsonMj_Error?.status, vbCrLf, If(jsonMj_Error?.message, request_mp.ErrorMessage))
            End If
        End If
        Return response
    End Function
    ''' <summary>
    ''' Genera una orden de pago para un recibo de contado
    ''' </summary>
    ''' <param name="Recibo">Recibo sobre el cual se generará la orden de pago</param>
    ''' <param name="ImportePago">Importe del pago</param>
    ''' <param name="strError">Salida con mensaje de error</param>
    ''' <returns>Objeto con el response de MercadoPago</returns>
    ''' <remarks>Invoca al servicio de pago y al mostrar el cód. QR a escanear, maneja la respuesta del servicio</remarks>
    Public Shared Function GenerarOrdenPagoFromRecibo(ByRef Recibo As recibo, ImportePago As Decimal, Optional ByRef strError As String = "") As mercadopago_responseJson
        Dim response As New mercadopago_responseJson
        If DatosCuentaMPValidos(Recibo.PtoVta, strError) Then
            Dim pago As New mp_pago
            Dim request_mp = pago.newOrders(Recibo, ImportePago)
            If request_mp.StatusCode() = HttpStatusCode.NoContent OrElse request_mp.StatusCode() = HttpStatusCode.OK OrElse request_mp.StatusCode() = HttpStatusCode.Accepted Then
                Dim frm As New FrmPagoQR(Recibo.PtoVta, Recibo.Cliente, ImportePago, Recibo.nro_recibo)
                If (frm.ShowDialog() = DialogResult.OK) Then
                    response = mercadopago_responseJson.FromJson(CType(frm.Tag, notificacion_pago).respuesta)
                End If
            Else
                Dim jsonMj_Error As mp.mp_mjs_error = JsonConvert.DeserializeObject(Of mp.mp_mjs_error)(request_mp.Content)
                strError += String.Format("Code: {0}{1}Descripción: {2}", jsonMj_Error?.status, vbCrLf, If(jsonMj_Error?.message, request_mp.ErrorMessage))
            End If
        End If
        Return response
    End Function
    ''' <summary>
    ''' genera la solicitud de pago a traves de la API de mercadopago
    ''' </summary>
    ''' <param name="Fc">factura a incluir en el pago</param>
    ''' <returns>respuesta del servicio de MercadoPago</returns>
    Public Function newOrders(ByVal Fc As factura, importePago As Decimal) As IRestResponse
        Dim client = New RestClient(mp.vPrefijoUrl) With {
            .Authenticator = New OAuth2AuthorizationRequestHeaderAuthenticator(mp.KeyPriv, "Bearer")
                }
        ' Parámetros de ruteo para la URL de la orden de pago
        Dim user_id As String = cfg_Configuracion.Param_MP_USER_ID
        ' These come from the point-of-sale and branch extras that DatosCuentaMPValidos requires
        ' to be non-blank (and pos_id to be non-zero).
        Dim external_pos_id As String = Fc.Pto_vta.vExternalPosIdAdic
        Dim external_store_id As String = Fc.Pto_vta.Sucursal.vExternalStoreIdAdic
        Dim pos_id As Integer = Fc.Pto_vta.vPosIdAdic
        Dim strUrlApiOrden As String = mp.vUrlApiOrden(user_id, external_store_id, external_pos_id)
        ' Single quotes and backticks are removed from the brand before it goes into the title and
        ' description texts.
        Dim titulo_limpio As String = FuncUtiles.SinCaracteresInvalidos(Fc.Pto_vta.Sucursal.Empresa.marca, "'`")

        ' external_reference carries the invoice number. VerificarPago later compares it with the
        ' payment's external_reference, so both sides must hold the same text.
        Dim mpOrder As New mp_order With {
            .external_reference = Fc.nro_factura,
            .title = titulo_limpio,
            .total_amount = Math.Round(importePago, 2, MidpointRounding.AwayFromZero),
            .description = String.Format("Pago por QR realizado a {0}", titulo_limpio),
            .items = New List(Of mp_order.Item)
            }
        Dim mpOrderItem As New mp_order.Item
        With mpOrderItem
            .sku_number = "01"
            .category = "merketplace"
            .title = String.Format("Compra realizada a {0}", titulo_limpio)
            .description = ""
            .quantity = 1
            .unit_price = Math.Round(importePago, 2, MidpointRounding.AwayFromZero)
            .unit_measure = "unit"
            .total_amount = Math.Round(importePago, 2, MidpointRounding.AwayFromZero)
        End With
        mpOrder.items.Add(mpOrderItem)
        ' The sponsor is sent only when set and not equal to the literal placeholder text. CInt
        ' throws if the value is not numeric.
        If Not String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_SPONSOR_ID) AndAlso cfg_Configuracion.Param_MP_SPONSOR_ID <> "<MP_SPONSOR_ID>" Then
            mpOrder.sponsor = New mp_order.Sponsor_()
            mpOrder.sponsor.id = CInt(cfg_Configuracion.Param_MP_SPONSOR_ID)
        End If
        ' Mercado Pago posts payment news for this order to the notification server under this
        ' point of sale's pos_id.
        mpOrder.notification_url = String.Format("{0}?source_news=webhooks", vUrlNoticicaionCompleta(pos_id))
        'Data de control
        Dim mp_request As New RestRequest(strUrlApiOrden, Method.PUT)
        ' The request body is the serialized mp_order. It is sent with PUT to the order URL built
        ' from the user, store and external POS ids.
        Dim strParams = JsonConvert.SerializeObject(mpOrder)
        mp_request.AddParameter("application/json; charset=utf-8", strParams, ParameterType.RequestBody)
        Return client.Execute(mp_request)
    End Function
    ''' <summary>
    ''' genera la solicitud de pago a traves de la API de mercadopago
    ''' </summary>
    ''' <param name="Recibo">recibo a incluir en el pago</param>
    ''' <returns>respuesta del servicio de MercadoPago</returns>
    Public Function newOrders(ByVal Recibo As recibo, importePago As Decimal) As IRestResponse
        Dim client = New RestClient(mp.vPrefijoUrl) With {
            .Authenticator = New OAuth2AuthorizationRequestHeaderAuthenticator(mp.KeyPriv, "Bearer")
                }
        ' Parámetros de ruteo para la URL de la orden de pago
        Dim user_id As String = cfg_Configuracion.Param_MP_USER_ID
        Dim external_pos_id As String = Recibo.PtoVta.vExternalPosIdAdic
        Dim external_store_id As String = Recibo.PtoVta.Sucursal.vExternalStoreIdAdic
        Dim pos_id As Integer = Recibo.PtoVta.vPosIdAdic
        Dim strUrlApiOrden As String = mp.vUrlApiOrden(user_id, external_store_id, external_pos_id)
        Dim titulo_limpio As String = FuncUtiles.SinCaracteresInvalidos(Recibo.PtoVta.Sucursal.Empresa.marca, "'`")
        'Definición de las propiedades del pago
        Dim mpOrder As New mp_order With {
            .external_reference = Recibo.nro_recibo,
            .title = titulo_limpio,
            .total_amount = Math.Round(importePago, 2, MidpointRounding.AwayFromZero),
            .description = String.Format("Pago por QR realizado a {0}", titulo_limpio),
            .items = New List(Of mp_order.Item)
            }
        Dim mpOrderItem As New mp_order.Item
        With mpOrderItem
            .sku_number = "01"
            .category = "merketplace"
            .title = String.Format("Pago realizada a {0}", titulo_limpio)
            .description = ""
            .quantity = 1
            .unit_price = Math.Round(importePago, 2, MidpointRounding.AwayFromZero)
            .unit_measure = "unit"
            .total_amount = Math.Round(importePago, 2, MidpointRounding.AwayFromZero)
        End With
        mpOrder.items.Add(mpOrderItem)
        ' As in the invoice variant, the placeholder text means no sponsor. Any other non-numeric
        ' sponsor id makes CInt throw before any request is sent.
        If Not String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_SPONSOR_ID) AndAlso cfg_Configuracion.Param_MP_SPONSOR_ID <> "<MP_SPONSOR_ID>" Then
            mpOrder.sponsor = New mp_order.Sponsor_()
            mpOrder.sponsor.id = CInt(cfg_Configuracion.Param_MP_SPONSOR_ID)
        End If
        mpOrder.notification_url = String.Format("{0}?source_news=webhooks", vUrlNoticicaionCompleta(pos_id))
        'Data de control
        Dim mp_request As New RestRequest(strUrlApiOrden, Method.PUT)
        Dim strParams = JsonConvert.SerializeObject(mpOrder)
        mp_request.AddParameter("application/json; charset=utf-8", strParams, ParameterType.RequestBody)
        Return client.Execute(mp_request)
    End Function

    ''' <summary>
    ''' Returns True only for 200, 202 or 204. Every other status, including 0 when no answer
    ''' arrives, returns False.
    ''' </summary>
    Public Function deleteOrder(external_pos_id As String, Optional ByRef strError As String = "") As Boolean
        Dim client = New RestClient(mp.vPrefijoUrl) With {
            .Authenticator = New OAuth2AuthorizationRequestHeaderAuthenticator(mp.KeyPriv, "Bearer")
                }
        Dim strUrlApiEliminarOrden As String = mp.vUrlApiEliminarOrden(cfg_Configuracion.Param_MP_USER_ID, external_pos_id)
        Dim request As New RestRequest(strUrlApiEliminarOrden, Method.DELETE)

        Dim response As IRestResponse = client.Execute(request)
        If response.StatusCode = HttpStatusCode.Accepted OrElse response.StatusCode = HttpStatusCode.OK OrElse response.StatusCode = HttpStatusCode.NoContent Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Genera la solicitud de devolución de la operación
    ''' </summary>
    ''' <param name="id">ID identificador de la operación a ser devuelto</param>
    ''' <param name="resultadoIndeterminado">indica si el resultado de la devolución es indeterminado o no</param>
    ''' <returns>true si el pago es devuelto sin inconvenientes y false en caso contrario</returns>
    Public Shared Function refuns(id As String, Optional ByRef strError As String = "", Optional ByRef resultadoIndeterminado As Boolean = False) As Boolean
        ' Reset first, so a caller reusing the variable never sees a value from an earlier call.
        resultadoIndeterminado = False
        Dim client = New RestClient(mp.vPrefijoUrl) With {
            .Authenticator = New OAuth2AuthorizationRequestHeaderAuthenticator(mp.KeyPriv, "Bearer")
                }
        Dim operacionId As String = id
        ' For id "123" the request goes to "/v1/payments/123/refunds".
        Dim prefijoUrl As String = String.Format("v1/payments/{0}/refunds", operacionId)

        Dim request As New RestRequest(String.Format("/{0}", prefijoUrl), Method.POST)
        Dim response As IRestResponse = client.Execute(request)
        ' 201, 202 and 200 all count as a completed refund.
        If response.StatusCode = HttpStatusCode.Created OrElse response.StatusCode = HttpStatusCode.Accepted OrElse response.StatusCode = HttpStatusCode.OK Then
            Return True
        ElseIf CInt(response.StatusCode) = 0 OrElse response.ErrorException IsNot Nothing Then
            resultadoIndeterminado = True
            strError = If(response.ErrorException IsNot Nothing, response.ErrorException.Message, "No se pudo conectar con Mercado Pago.")
            Return False
        Else
            ' Si la respuesta tiene un formato distinto al esperado, evitamos que 
            ' la excepción burbujee y oculte el resultado real del refund.
            Try
                ' A body that is not the expected error JSON, or a null result, throws inside this
                ' Try. It lands in the Catch below.
                Dim jsonMj_Error As mp.mp_mjs_error = JsonConvert.DeserializeObject(Of mp.mp_mjs_error)(response.Content)
                strError = String.Format("Code: {0}{1}Descripción: {2}", jsonMj_Error.status, vbCrLf, jsonMj_Error.message)
            Catch
                ' An unreadable reply cannot prove the refund failed, so it is also treated as
                ' undetermined.
                resultadoIndeterminado = True
                strError = String.Format("No se pudo interpretar la respuesta de Mercado Pago (código {0}).", CInt(response.StatusCode))
            End Try
            Return False
        End If
    End Function
    ''' <summary>
    ''' Controla si el token de acceso debe ser actualizado o no.
    ''' </summary>
    Public Shared Function renovarToken() As Boolean
        ' The stored text must match this exact format, or ParseExact throws and the exception
        ' reaches the payment-order callers. ActualizarParametrosToken writes it in the same
        ' format.
        Dim fechaExpiracion As DateTime = Date.ParseExact(cfg_Configuracion.Param_MP_FECHA_RENOVACION_USER_KEY, "yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
        fechaExpiracion = fechaExpiracion.AddDays(cfg_Configuracion.Param_MP_EXPIRACION_USER_KEY)
        ' The token counts as expired once the session time reaches the stored renewal time plus
        ' the configured number of days. Equal counts as expired.
        If (DateTime.Compare(ClsVariablesSesion.Instancia.FechaHora, fechaExpiracion) >= 0) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Solicita un nuevo token de acceso.
    ''' </summary>
    ''' <param name="strError">Concatena en dicho parámetro los mensajes de error.</param>
    Public Shared Sub obtenerNewToken(ByRef strError As String)
        ' Nothing is requested unless all five credentials are configured. Otherwise their
        ' messages are appended to strError.
        If (CredencialesTokenMPValidos(strError)) Then
            Dim vUrlBase = mp.vPrefijoUrl
            Dim vUrlTokenApi As String = "/oauth/token"
            ' No authenticator here: the client id and secret travel in the JSON body.
            Dim client = New RestClient(vUrlBase)
            Dim request = New RestRequest(vUrlTokenApi, Method.POST)
            Dim Body As New Dictionary(Of String, String)
            Body.Add("client_secret", cfg_Configuracion.Param_MP_CLIENT_SECRET)
            Body.Add("client_id", cfg_Configuracion.Param_MP_CLIENT_ID)
            Body.Add("grant_type", "refresh_token")
            Body.Add("refresh_token", cfg_Configuracion.Param_MP_USER_REFRESH_KEY)
            Body.Add("code", cfg_Configuracion.Param_MP_AUTH_CODE)
            Body.Add("redirect_url", cfg_Configuracion.Param_MP_URL_REDIRECT)
            request.AddParameter("application/json; charset=utf-8", JsonConvert.SerializeObject(Body), ParameterType.RequestBody)
            Dim response = client.Execute(request)
            ' Only 200 and 202 are accepted. Any other status is parsed as an error body and
            ' appended to strError.
            If (response.StatusCode = HttpStatusCode.Accepted Or response.StatusCode = HttpStatusCode.OK) Then
                Dim responseDJson As mp.mp_resp_token = JsonConvert.DeserializeObject(Of mp.mp_resp_token)(response.Content)
                ' A null token body leaves the stored parameters untouched and adds no error text,
                ' so the caller treats it as success.
                If (responseDJson IsNot Nothing) Then
                    'Se actualizan los parámetros de MP_USER_KEY y MP_USER_REFRESH_KEY
                    'se aactualizan los datos en MP_FECHA_RENOVACION_USER_KEY
                    ActualizarParametrosToken(responseDJson)
                End If
            Else
                Dim responseDJson As mp.mp_mjs_error = JsonConvert.DeserializeObject(Of mp.mp_mjs_error)(response.Content)
                strError += String.Format(" - Ocurrio un error al intentar renovar el token de acceso de la cuenta de mercado pago:{0}Code: {1}{2}Descripción: {3}", vbCrLf, responseDJson?.status, vbCrLf, If(responseDJson?.message, response.ErrorMessage))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Actualiza los parámetros generados al renovar el token de acceso de la cuenta de mercado pago.
    ''' </summary>
    Public Shared Sub ActualizarParametrosToken(respToken As mp.mp_resp_token)
        ' Set when at least one parameter row was written. The cached parameter list is dropped
        ' only in that case.
        Dim guardo As Boolean
        ' A blank access_token in the response never overwrites the stored one. The same applies
        ' to refresh_token below.
        If (Not String.IsNullOrWhiteSpace(respToken.access_token)) Then
            Dim ParamKeyToken As parametro = parametro.ObtenerParametro("MP_USER_KEY", 0)
            If (ParamKeyToken IsNot Nothing AndAlso ParamKeyToken.id > 0) Then
                ParamKeyToken.valor = respToken.access_token
                ParamKeyToken.Update(ClsVariablesSesion.Instancia.getConn, Nothing)
                guardo = True
            End If
        End If
        If (Not String.IsNullOrWhiteSpace(respToken.refresh_token)) Then
            Dim ParamKeyFresh As parametro = parametro.ObtenerParametro("MP_USER_REFRESH_KEY", 0)
            If (ParamKeyFresh IsNot Nothing AndAlso ParamKeyFresh.id > 0) Then
                ParamKeyFresh.valor = respToken.refresh_token
                ParamKeyFresh.Update(ClsVariablesSesion.Instancia.getConn, Nothing)
                guardo = True
            End If
        End If
        ' The renewal time is written whenever its row exists, independent of whether either token
        ' was stored above.
        Dim ParamFechaExp As parametro = parametro.ObtenerParametro("MP_FECHA_RENOVACION_USER_KEY", 0)
        If (ParamFechaExp IsNot Nothing AndAlso ParamFechaExp.id > 0) Then
            ' Must stay in the same format that renovarToken parses with ParseExact.
            Dim fechaRenovacion As String = ClsVariablesSesion.Instancia.FechaHora.ToString("yyyy-MM-dd HH:mm:ss")
            ParamFechaExp.valor = fechaRenovacion
            ParamFechaExp.Update(ClsVariablesSesion.Instancia.getConn, Nothing)
            guardo = True
        End If
        'Actualizar los parámetros en memoria
        If (guardo) Then
            ClsEnumerados.Instancia.lstParametros = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Valida si existen los datos de la cuenta de MP para conectar con el servidor y procesar los pagos
    ''' </summary>
    Public Shared Function DatosCuentaMPValidos(PtoVta As pto_vta, ByRef strError As String) As Boolean
        Dim result As Boolean = True
        ' Token renewal runs first. Any text left in strError afterwards marks the account as
        ' invalid, including text the caller passed in. Callers should pass an empty string.
        If (renovarToken()) Then
            obtenerNewToken(strError)
            If (Not String.IsNullOrWhiteSpace(strError)) Then
                result = False
            End If
        End If
        ' Checks do not stop at the first failure, so every missing setting is reported in one
        ' message.
        If (String.IsNullOrWhiteSpace(cfg_Configuracion.Param_URL_API_NOTIFICACION_PAGOS)) Then
            result = False
            strError &= String.Format("- Falta configurar el parametro URL API NOTIFICACION PAGO{0}", vbCrLf)
        End If
        If (String.IsNullOrWhiteSpace(cfg_Configuracion.Param_PREFIJO_URL_NOTIFICACION_PAGOS_MERCADOPAGO)) Then
            result = False
            strError &= String.Format("- Falta configurar el parametro PREFIJO URL NOTIFICACION PAGOS MERCADOPAGO{0}", vbCrLf)
        End If
        If (String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_USER_ID)) Then
            result = False
            strError &= String.Format("- Falta configurar el parametro MP_USER_ID{0}", vbCrLf)
        End If
        If (String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_USER_KEY)) Then
            result = False
            strError &= String.Format("- Falta configurar el parametro MP_USER_KEY{0}", vbCrLf)
        End If
        If (String.IsNullOrWhiteSpace(PtoVta.vExternalPosIdAdic)) Then
            result = False
            strError &= String.Format("- Falta configurar el adicional external_pos_id en el pto_vta {0}{1}", PtoVta.vDescripcionNro, vbCrLf)
        End If
        If (String.IsNullOrWhiteSpace(PtoVta.Sucursal.vExternalStoreIdAdic)) Then
            result = False
            strError &= String.Format("- Falta configurar el adicional external_store_id en la sucursal {0} - {1}{2}", PtoVta.Sucursal.vNro, PtoVta.Sucursal.nombre, vbCrLf)
        End If
        ' A pos_id of 0 is treated as not configured.
        If (PtoVta.vPosIdAdic = 0) Then
            result = False
            strError &= String.Format("- Falta configurar el adicional pos_id en el pto_vta {0}{1}", PtoVta.vDescripcionNro, vbCrLf)
        End If
        Return result
    End Function
    ''' <summary>
    ''' Verifica que estén configurados todos los parámetros necesarios para renovar el token
    ''' </summary>
    ''' <param name="strError">Salida con mensaje de error</param>
    ''' <returns>true si tiene todos los parámetros definidos y false en caso contrario</returns>
    Public Shared Function CredencialesTokenMPValidos(ByRef strError As String) As Boolean
        Dim result As Boolean = True
        If (String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_CLIENT_SECRET)) Then
            result = False
            strError &= String.Format("- Falta configurar el parametro MP_CLIENT_SECRET{0}", vbCrLf)
        End If
        If (String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_CLIENT_ID)) Then
            result = False
            strError &= String.Format("- Falta configurar el parametro MP_CLIENT_ID{0}", vbCrLf)
        End If
        If (String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_USER_REFRESH_KEY)) Then
            result = False
            strError &= String.Format("- Falta configurar el parametro MP_USER_REFRESH_KEY{0}", vbCrLf)
        End If
        If (String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_AUTH_CODE)) Then
            result = False
            strError &= String.Format("- Falta configurar el parametro MP_AUTH_CODE{0}", vbCrLf)
        End If
        If (String.IsNullOrWhiteSpace(cfg_Configuracion.Param_MP_URL_REDIRECT)) Then
            result = False
            strError &= String.Format("- Falta configurar el parametro MP_URL_REDIRECT{0}", vbCrLf)
        End If
        Return result
    End Function

    Public Shared Function ConsultarEstadoPago(UserId As String, estado As String, pos_id As Integer, Optional fechaDesde As Date = Nothing) As List(Of notificacion_pago)
        ' Queries the notification server, not Mercado Pago, using the notification server's own
        ' token.
        Dim client = New RestClient(cfg_Configuracion.Param_URL_API_NOTIFICACION_PAGOS)
        client.AddDefaultHeader("Authorization", String.Format("{0} {1}", "Bearer", notificacion_pago.vToken))
        Dim strUrlEstado As String = String.Format("/pagos/mercadopago/{0}", UserId)
        'Armado de parámetros de ruteo si existen
        Dim request As New RestRequest(strUrlEstado, Method.GET)

        Dim requestParams As New Dictionary(Of String, Object)
        If (Not String.IsNullOrWhiteSpace(estado)) Then
            requestParams.Add("estado", estado)
        End If
        ' The device filter is always sent. The state filter is sent only when given.
        requestParams.Add("dispositivo", pos_id)
        ' A Date parameter left as Nothing equals Date.MinValue, so the default means no time
        ' filter. The filter is sent with minute precision.
        If (fechaDesde <> Nothing) Then
            Dim fechaDesdeFormatProgramacion As String = fechaDesde.ToString("yyyy-MM-dd HH:mm")
            requestParams.Add("updated_at", fechaDesdeFormatProgramacion)
        End If
        If requestParams.Any Then
            For Each requestParam As KeyValuePair(Of String, Object) In requestParams
                request.AddParameter(requestParam.Key, requestParam.Value, ParameterType.QueryString)
            Next
        End If

        Dim response As IRestResponse = client.Execute(request)
        Dim listadoPagos As New List(Of notificacion_pago)
        ' Any status other than 200 yields an empty list, with no error reported.
        If (response.StatusCode = HttpStatusCode.OK) Then
            Dim json_as_list As List(Of Object) = JsonConvert.DeserializeObject(Of List(Of Object))(response.Content)
            For Each obj As Object In json_as_list
                'Se deserializa y se agrega a la lista
                Dim notificacionPago As notificacion_pago = JsonConvert.DeserializeObject(Of notificacion_pago)(JsonConvert.SerializeObject(obj, Formatting.Indented))
                listadoPagos.Add(notificacionPago)
            Next
        End If
        Return listadoPagos
    End Function

    ''' <summary>
    ''' The form with the error message as third argument, as FrmPagoQR calls it.
    ''' </summary>
    Public Shared Function VerificarPago(notificacionPago As notificacion_pago, external_reference As String, ByRef strError As String) As notificacion_pago
        Return VerificarPago(notificacionPago, external_reference, False, strError)
    End Function

    Public Shared Function VerificarPago(notificacionPago As notificacion_pago, external_reference As String, Optional ByRef coincideReferencia As Boolean = False, Optional ByRef strError As String = "") As notificacion_pago
        ' Reset first, so the caller only sees True when the reference matched in this call.
        coincideReferencia = False
        ' The payment is looked up in Mercado Pago by the id carried inside the stored
        ' notification, not by the notification's own id. A notification already checked holds
        ' the payment itself, and is looked up by the payment's id.
        Dim request_mp = ObtenerPagoMP(If(notificacionPago.vNotificacionMercadopago.data?.id, CStr(mercadopago_responseJson.FromJson(notificacionPago.respuesta).Id)))
        Dim registraLogs As Boolean = cfg_Configuracion.Param_REGISTRA_LOG_PAGO_QR_MERCADOPAGO
        If request_mp.StatusCode() = HttpStatusCode.OK OrElse request_mp.StatusCode() = HttpStatusCode.Accepted Then
            Try
                Dim mpResponseJson As mercadopago_responseJson = mercadopago_responseJson.FromJson(request_mp.Content)
                If external_reference = mpResponseJson.external_reference Then
                    ' Set before the notification server is updated. The match stands even if that
                    ' update fails.
                    coincideReferencia = True
                    Dim update_notif_mp As IRestResponse = ActualizarNotificacionPago(notificacionPago, request_mp.Content)
                    If (update_notif_mp.StatusCode = HttpStatusCode.OK) Then
                        ' The caller gets the server's updated copy only when the PUT returns 200.
                        ' Otherwise the notification passed in is returned unchanged.
                        notificacionPago = JsonConvert.DeserializeObject(Of notificacion_pago)(update_notif_mp.Content)
                    Else
                        ' La coincidencia de la referencia se valida contra Mercado Pago
                        ' de manera independiente; el servidor de notificaciones puede
                        ' estar inaccesible (clave de acceso expirada, servidor caído, etc.)
                        ' sin que el pago deje de estar aprobado.
                        strError = String.Format("No se pudo actualizar la notificación de pago (código {0}).", CInt(update_notif_mp.StatusCode))
                        If registraLogs Then
                            RegistrarLog("ERROR", "PUT_NO_OK", strError, update_notif_mp.Content, notificacionPago.id, mpResponseJson.external_reference, mpResponseJson.Status, CInt(update_notif_mp.StatusCode))
                        End If
                    End If
                ElseIf registraLogs Then
                    Dim detalle_logs As String = String.Format("El external_reference no coincide. Esperado: '{0}' / Recibido de MP: '{1}'.", external_reference, mpResponseJson.external_reference)
                    RegistrarLog("WARN", "EXTERNAL_REF_MISMATCH", detalle_logs, request_mp.Content, notificacionPago.id, mpResponseJson.external_reference, mpResponseJson.Status, 0)
                End If
            Catch ex As Exception
                ' Any exception while parsing or updating ends up here. The notification passed in
                ' is still returned.
                strError = String.Format("{0}", ex.Message)
                If registraLogs Then
                    RegistrarLog("ERROR", "EXCEPCION_VERIFICAR", ex.Message, request_mp.Content, notificacionPago.id, external_reference, "", 0)
                End If
            End Try
        Else
            strError = String.Format("No se pudo consultar el estado del pago en Mercado Pago (código {0}).", CInt(request_mp.StatusCode))
            If registraLogs Then
                RegistrarLog("ERROR", "GET_MP_NO_OK", strError, request_mp.Content, notificacionPago.id, external_reference, "", CInt(request_mp.StatusCode))
            End If
        End If
        ' Returns the notification that was passed in, unless the server returned an updated copy.
        Return notificacionPago
    End Function

    ''' <summary>
    ''' Registra una entrada de auditoría en el servidor de notificaciones de pagos.
    ''' Se utiliza para dejar rastro de lo ocurrido durante el flujo de
    ''' pago QR, aun cuando alguno de los pasos no llegue a completarse.
    ''' </summary>
    ''' <param name="nivel">INFO, WARN o ERROR.</param>
    ''' <param name="evento">Código corto del evento (ej: TIMEOUT, PUT_OK, EXCEPCION).</param>
    ''' <param name="mensaje">Mensaje legible.</param>
    ''' <param name="detalle">Detalle adicional (payload/respuesta); opcional.</param>
    ''' <param name="notificacion_id">ID de notificacion_pago relacionado; opcional.</param>
    ''' <param name="external_reference">Referencia externa del pago (nro_factura/nro_recibo); opcional.</param>
    ''' <param name="estado">Estado MP del pago cuando aplique; opcional.</param>
    ''' <param name="http_status">Status HTTP de Mercado Pago cuando aplique; opcional.</param>
    ''' <remarks>
    ''' Esta función "nunca rompe el flujo de cobro": cualquier fallo al registrar
    ''' el log se traga silenciosamente para no afectar el procesamiento del pago.
    ''' </remarks>
    Public Shared Function RegistrarLog(nivel As String, evento As String, mensaje As String, Optional detalle As String = "", Optional notificacion_id As Integer = 0, Optional external_reference As String = "", Optional estado As String = "", Optional http_status As Integer = 0) As IRestResponse
        ' Everything, including building the client, is inside the Try. On any exception the
        ' result is Nothing, so callers must allow for a null response.
        Try
            Dim client = New RestClient(cfg_Configuracion.Param_URL_API_NOTIFICACION_PAGOS)
            client.Authenticator = New OAuth2AuthorizationRequestHeaderAuthenticator(notificacion_pago.vToken, "Bearer")

            Dim request As New RestRequest("/logs", Method.POST)

            Dim logPayload = New With {
                    .nivel = nivel,
                    .origen = "VerificarPago",
                    .evento = evento,
                    .notificacion_id = If(notificacion_id <> 0, notificacion_id, New Integer?()),
                    .external_reference = external_reference,
                    .estado = estado,
                    .http_status = If(http_status <> 0, http_status, New Integer?()),
                    .mensaje = mensaje,
                    .detalle = detalle}
            Dim vParam As String = JsonConvert.SerializeObject(logPayload)
            request.AddParameter("application/json; charset=utf-8", vParam, ParameterType.RequestBody)

            Return client.Execute(request)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Consulta logs en el servidor de notificaciones con filtros opcionales.
    ''' </summary>
    ''' <param name="clave">Clave del log (ej: "78110:TIMEOUT"). Opcional.</param>
    ''' <param name="externalReference">nro_factura o nro_recibo. Opcional.</param>
    ''' <param name="nivel">INFO, WARN o ERROR. Opcional.</param>
    ''' <param name="evento">Nombre del evento (ej: CLICK_MP, TIMEOUT). Opcional.</param>
    ''' <param name="notificacionId">ID de la notificación de pago. Opcional.</param>
    ''' <param name="fechaDesde">Fecha/hora desde la cual filtrar (inclusive).</param>
    ''' <param name="fechaHasta">Fecha/hora hasta la cual filtrar (inclusive).</param>
    ''' <param name="limite">Cantidad máxima de resultados. Por defecto 200.</param>
    ''' <returns>Lista de logs. Vacía si no hay coincidencias o si falló la comunicación.</returns>
    Public Shared Function ConsultarLogs(Optional clave As String = "", Optional externalReference As String = "", Optional nivel As String = "", Optional evento As String = "", Optional notificacionId As Integer = 0, Optional fechaDesde As Date = Nothing, Optional fechaHasta As Date = Nothing, Optional limite As Integer = 200) As List(Of log_pago)
        Dim client = New RestClient(cfg_Configuracion.Param_URL_API_NOTIFICACION_PAGOS)
        client.AddDefaultHeader("Authorization", String.Format("{0} {1}", "Bearer", notificacion_pago.vToken))

        Dim request As New RestRequest("/logs", Method.GET)
        If Not String.IsNullOrWhiteSpace(clave) Then
            request.AddParameter("clave", clave, ParameterType.QueryString)
        End If
        If Not String.IsNullOrWhiteSpace(externalReference) Then
            request.AddParameter("external_reference", externalReference, ParameterType.QueryString)
        End If
        If Not String.IsNullOrWhiteSpace(nivel) Then
            request.AddParameter("nivel", nivel, ParameterType.QueryString)
        End If
        If Not String.IsNullOrWhiteSpace(evento) Then
            request.AddParameter("evento", evento, ParameterType.QueryString)
        End If
        If notificacionId > 0 Then
            request.AddParameter("notificacion_id", notificacionId, ParameterType.QueryString)
        End If
        ' Dates left as Nothing (Date.MinValue) are not sent as filters.
        If fechaDesde <> Nothing Then
            request.AddParameter("desde", fechaDesde.ToString("yyyy-MM-dd HH:mm:ss"), ParameterType.QueryString)
        End If
        If fechaHasta <> Nothing Then
            request.AddParameter("hasta", fechaHasta.ToString("yyyy-MM-dd HH:mm:ss"), ParameterType.QueryString)
        End If
        ' limit is always sent, 200 unless the caller changes it.
        request.AddParameter("limit", limite, ParameterType.QueryString)

        Dim response As IRestResponse = client.Execute(request)
        Dim listadoLogs As New List(Of log_pago)
        ' Any status other than 200 returns an empty list.
        If response.StatusCode = HttpStatusCode.OK Then
            listadoLogs = JsonConvert.DeserializeObject(Of List(Of log_pago))(response.Content)
        End If
        Return listadoLogs
    End Function

    Public Shared Function ObtenerPagoMP(pagoID As String) As IRestResponse
        Dim client = New RestClient(mp.vPrefijoUrl) With {
            .Authenticator = New OAuth2AuthorizationRequestHeaderAuthenticator(mp.KeyPriv, "Bearer")
                }
        Dim request As New RestRequest(mp.vPrefijoPago(pagoID), Method.GET)
        Return client.Execute(request)
    End Function
    ''' <summary>
    ''' Intenta devolver un pago por QR de Mercado Pago y, sea cual sea el resultado,
    ''' informa al usuario con detalle.
    '''
    ''' Si la devolución se efectuó, lo informa. Si no se pudo
    ''' confirmar la devolución (inconveniente de comunicación), advierte que
    ''' verifique en Mercado Pago. Si la devolución no pudo efectuarse, informa
    ''' el error y la necesidad de devolver manualmente.
    ''' </summary>
    ''' <param name="PagoMercadoPagoQr">Datos de la operación pagada con Mercado Pago.</param>
    ''' <param name="motivo">Breve descripción de lo ocurrido (por qué se intenta la devolución).</param>
    Public Shared Sub DevolverPago(PagoMercadoPagoQr As Global.modWebServices.mercadopago_responseJson, Optional motivo As String = "")
        Dim mensaje As String
        ' The amount is only used for the messages. {0:C2} formats it with the current culture's
        ' currency.
        Dim importeOperacion As Double = PagoMercadoPagoQr.TransactionAmount
        Dim strError As String = ""
        Dim resultadoIndeterminado As Boolean = False
        Dim motivoTexto As String = If(String.IsNullOrWhiteSpace(motivo), "no se pudo guardar la operación", motivo)
        ' resultadoIndeterminado is only looked at when refuns returns False.
        If Global.modWebServices.mp_pago.refuns(CStr(PagoMercadoPagoQr.Id), strError, resultadoIndeterminado) Then
            'La devolución se efectuó
            mensaje = String.Format("Se DEVOLVIÓ el pago por QR de Mercado Pago (importe {0}) porque {1}.", String.Format("{0:C2}", importeOperacion), motivoTexto)
            MessageBox.Show(mensaje, "Devolución de pago por QR de Mercado Pago", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ElseIf resultadoIndeterminado Then
            'No se pudo confirmar la devolución (inconveniente de comunicación):
            'se advierte que pudo haberse efectuado y debe verificarse en el sitio de Mercado Pago
            mensaje = String.Format("No se pudo CONFIRMAR si la devolución del pago por QR de Mercado Pago (importe {0}) se realizó, porque {1} y hubo un inconveniente al comunicarse con Mercado Pago.", String.Format("{0:C2}", importeOperacion), motivoTexto) & String.Format("{0}{1}IMPORTANTE: verifique en Mercado Pago si la devolución se realizó. Si NO se realizó, hágala manualmente.", vbCrLf, vbCrLf)
            If Not String.IsNullOrWhiteSpace(strError) Then
                mensaje &= String.Format("{0}{1}Detalle:{2}{3}", vbCrLf, vbCrLf, vbCrLf, strError)
            End If
            MessageBox.Show(mensaje, "Verifique la devolución en Mercado Pago", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            'La devolución no pudo efectuarse: se informa el error y la necesidad de devolver manualmente
            mensaje = String.Format("NO se pudo devolver el pago por QR de Mercado Pago (importe {0}) porque {1}.", String.Format("{0:C2}", importeOperacion), motivoTexto) & String.Format("{0}{1}Realice la devolución manualmente desde Mercado Pago.", vbCrLf, vbCrLf)
            If Not String.IsNullOrWhiteSpace(strError) Then
                mensaje &= String.Format("{0}{1}Error de la devolución:{2}{3}", vbCrLf, vbCrLf, vbCrLf, strError)
            End If
            MessageBox.Show(mensaje, "No se pudo devolver el pago por QR de Mercado Pago", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Public Shared Function ActualizarNotificacionPago(notificacionPago As notificacion_pago, params As String) As IRestResponse
        Dim client = New RestClient(cfg_Configuracion.Param_URL_API_NOTIFICACION_PAGOS)
        client.Authenticator = New OAuth2AuthorizationRequestHeaderAuthenticator(notificacion_pago.vToken, "Bearer")

        ' Same prefix as the notification URL, so the record id is appended to the same route the
        ' webhooks use.
        Dim strUrlActualizar As String = String.Format("{0}/{1}", cfg_Configuracion.Param_PREFIJO_URL_NOTIFICACION_PAGOS_MERCADOPAGO, notificacionPago.id)
        'Data de control
        Dim request As New RestRequest(strUrlActualizar, Method.PUT)
        Dim vParam As String = params
        request.AddParameter("application/json; charset=utf-8", vParam, ParameterType.RequestBody)
        Return client.Execute(request)
    End Function

    ''' <summary>
    ''' Obtiene la imagen QR de la caja de Mercado Pago y la asigna al PictureBox indicado.
    ''' </summary>
    ''' <param name="pos_id">ID de la caja asociada al dispositivo.</param>
    ''' <param name="pictureBox">PictureBox donde se cargará la imagen QR.</param>
    Public Sub obtenerImagenQR(pos_id As Integer, ByRef pictureBox As PictureBox)
        Dim pos_id_txt = CStr(pos_id)
        Dim url As String
        Dim Client As RestClient
        Dim Request As RestRequest
        Dim strError As String = ""

        ' An empty string comes back when the point of sale cannot be read from Mercado Pago.
        url = getUrlImagenQRCaja(pos_id_txt, strError)

        Try
            ' Inside the Try: an empty URL makes RestClient throw, which is shown like any other
            ' download error.
            Client = New RestClient(url)
            ' No resource path: the GET goes to the image URL itself.
            Request = New RestRequest(Method.GET)
            Dim response As IRestResponse = Client.Execute(Request)

            ' Any status other than 200 is shown to the user and leaves the PictureBox unchanged.
            If response.StatusCode = HttpStatusCode.OK Then
                ' Obtener los bytes de la imagen
                Dim imageBytes As Byte() = response.RawBytes

                ' Usar un MemoryStream para crear la imagen y mostrarla en el PictureBox
                Using ms As New MemoryStream(imageBytes)
                    pictureBox.Image = Image.FromStream(ms)
                    pictureBox.SizeMode = PictureBoxSizeMode.Zoom ' Ajustar modo de visualización
                End Using
            Else
                MessageBox.Show("Error al descargar la imagen del Cód. QR: " & response.StatusDescription)
            End If
        Catch ex As Exception
            MessageBox.Show("Error al descargar la imagen del Cód. QR: " & ex.Message)
        End Try
    End Sub


    Public Function getUrlImagenQRCaja(pos_id As String, Optional ByRef strError As String = "") As String
        Dim client = New RestClient(mp.vPrefijoUrl)

        ' The point of sale is read by its numeric pos_id. Its qr.image field holds the URL of the
        ' QR image.
        Dim strUrlRegistroCajaQr As String = String.Format("/pos/{0}", pos_id)
        Dim request As New RestRequest(strUrlRegistroCajaQr, Method.GET)
        client.Authenticator = New OAuth2AuthorizationRequestHeaderAuthenticator(mp.KeyPriv, "Bearer")
        Dim response As IRestResponse = client.Execute(request)
        ' 200 and 202 are accepted. Any other status returns an empty string, and strError is not
        ' written.
        If response.StatusCode = HttpStatusCode.OK OrElse response.StatusCode = HttpStatusCode.Accepted Then
            Dim mpCajas As mp.mp_pos = JsonConvert.DeserializeObject(Of mp.mp_pos)(response.Content)
            Return mpCajas.qr.image
        Else
            Return ""
        End If
    End Function

#End Region

End Class
End Namespace
