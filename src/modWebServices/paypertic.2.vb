' Wraps a payment service's REST API and a separate notification API with RestSharp and Newtonsoft
' JSON, and runs the desktop payment flow around them. Calls to the payment, subscription and
' withdrawal hosts authenticate through the shared Token property, which logs in with a password
' grant on first use and again after the token's lifetime runs out. Calls to the notification API
' use a configured bearer token instead. A payment is created by CrearPago through
' GenerarSolicitudPago, which also forwards the created payment to the notification API;
' notifications are then read back by ConsultarEstadoPago or GetPagosByFilter.
' RealizarPagoDeFactura and RealizarPagoDeRecibo take the list a modal form returns, accept it
' only when every payment is approved, and turn each payment into a pago_digital voucher, while
' the devolution subs mark those notifications unprocessed again and list them for the user.
Imports System.Net
Imports System.Windows.Forms
Imports RestSharp
Imports modEntities
Imports modFunciones

Namespace modWebServices
''' <summary>
''' Most members are Shared, so every instance shares one token and one expiry time. Instance
''' methods hold no state of their own and can be called on a fresh New paypertic, as the shared
''' helpers do.
''' </summary>
Public Class paypertic
    Public Const AdicPAGOTIC_RETIRADO As String = "PAGOTIC_RETIRADO"
    Public Const AdicPAGOTIC_LOTE_RETIRO As String = "PAGOTIC_LOTE_RETIRO"

    ''' <summary>
    ''' Of these statuses, only APROBADO is compared in this class, against the upper-cased
    ''' vEstadoPago of each notification's response.
    ''' </summary>
    Public Const ESTADO_PAGO_APROBADO As String = "APROBADO"
    Public Const ESTADO_PAGO_PENDIENTE As String = "PENDIENTE"
    Public Const ESTADO_PAGO_RECHAZADO As String = "RECHAZADO"
    Public Const ESTADO_PAGO_CANCELADO As String = "CANCELADO"
    Public Const ESTADO_PAGO_VENCIDO As String = "VENCIDO"

    ''' <summary>
    ''' Compared against the upper-cased type of a payment response: CLOVER selects the device
    ''' search in ConsultarEstadoPago, and ONLINE is shown as LINK in the devolution messages.
    ''' </summary>
    Public Const TIPO_PAGO_CLOVER As String = "CLOVER"
    Public Const TIPO_PAGO_ONLINE As String = "ONLINE"


    ''' <summary>
    ''' Cached token and the local time at which it stops being reused; both are written together by
    ''' the getter and the setter of Token.
    ''' </summary>
    Private Shared _token As jstoken
    Private Shared _tokenVence As Date

    ''' <summary>
    ''' Each authenticated method reads Token twice to build its header, once for token_type and
    ''' once for access_token. Only the first read can trigger a login; the second returns the
    ''' cached object.
    ''' </summary>
    Public Shared Property Token As jstoken
        Get
            ' The token is kept in a shared field and fetched again once its lifetime has passed.
            ' Assigning Token also replaces it. A failed login gives a token of no lifetime, so the
            ' next read logs in again.
            If _token Is Nothing OrElse Date.Now >= _tokenVence Then
                _token = New jstoken
                _token = jstoken.Login
                ' expires_in is in seconds. With a lifetime of 300, the token is reused for five
                ' minutes of wall-clock time after this line runs.
                _tokenVence = Date.Now.AddSeconds(_token.expires_in)
            End If
            Return _token
        End Get
        Set(value As jstoken)
            _token = value
            ' A Nothing value or one with no positive lifetime gets Date.MaxValue. Nothing still
            ' forces a login on the next read, because the getter also checks _token Is Nothing. A
            ' non-null token with zero lifetime set here is kept until Token is assigned again.
            _tokenVence = If(value Is Nothing OrElse value.expires_in <= 0, Date.MaxValue, Date.Now.AddSeconds(value.expires_in))
        End Set
    End Property

    ''' <summary>
    ''' Joins the base URL and the prefix with no separator, so a base of "A" and a prefix of "/b"
    ''' give "A/b". The slash has to be in one of the two configured values. The property has no
    ''' declared type, so it returns Object.
    ''' </summary>
    Public Shared ReadOnly Property vUrlNofificacionCompleta()
        Get
            Return String.Format("{0}{1}", vNotificacionURL, vPrefijoNotificacionURL)
        End Get
    End Property

    ''' <summary>
    ''' Used as the request path by RegistrarSolicitudPago. The getters below read cfg_Configuracion
    ''' on every access, so a configuration change applies to the next request.
    ''' </summary>
    Public Shared ReadOnly Property vPrefijoNotificacionURL As String
        Get
            Return cfg_Configuracion.Param_PREFIJO_URL_NOTIFICACION_PAGOS_PAGOTIC
        End Get
    End Property

    Public Shared ReadOnly Property vNotificacionURL As String
        Get
            Return cfg_Configuracion.Param_URL_API_NOTIFICACION_PAGOS
        End Get
    End Property


    Public Shared ReadOnly Property vTokenApiNotificacion
        Get
            Return cfg_Configuracion.Param_TOKEN_API_NOTIFICACION_PAGOS
        End Get
    End Property

    Public Shared ReadOnly Property vCliente_id As String
        Get
            Return cfg_Configuracion.Param_PAGOTIC_CLIENT_ID
        End Get
    End Property

    Public Shared ReadOnly Property vCliente_secret As String
        Get
            Return cfg_Configuracion.Param_PAGOTIC_CLIENT_SECRET
        End Get
    End Property

    Public Shared ReadOnly Property vUsermane As String
        Get
            Return cfg_Configuracion.Param_PAGOTIC_USER
        End Get
    End Property

    Public Shared ReadOnly Property vUserPass As String
        Get
            Return cfg_Configuracion.Param_PAGOTIC_CLAVE
        End Get
    End Property

    Public Shared ReadOnly Property vCollectorID As String
        Get
            Return cfg_Configuracion.Param_PAGOTIC_COLECTOR_ID
        End Get
    End Property

    ''' <summary>
    ''' Holds the shape of the token endpoint's JSON response, plus the base hosts and paths that
    ''' every request in this class is built from.
    ''' </summary>
    Public Class jstoken
        ''' <summary>
        ''' The token host is separate from the API host in vPrefijoUrl and the withdrawal host in
        ''' vPrefijoRetiroUrl. Each method picks one of them as the RestClient base.
        ''' </summary>
        Public Shared ReadOnly Property vPrefijoUrlToken As String = "https://a.paypertic.com"

        Public Shared ReadOnly Property vPrefijoUrl As String = "https://api.paypertic.com"

        Public Shared ReadOnly Property vPrefijoRetiroUrl As String = "https://retiros.paypertic.com"

        Public Shared ReadOnly Property vUrlApiToken As String = "/auth/realms/entidades/protocol/openid-connect/token"

        ''' <summary>
        ''' Filled by Newtonsoft from the identically named JSON fields. An error body with other
        ''' fields leaves access_token Nothing and expires_in 0.
        ''' </summary>
        Public Property access_token As String
        Public Property expires_in As Integer
        Public Property token_type As String
        Public Property scope As String
        Public Property refresh_token As String


        ''' <summary>
        ''' Sends an OAuth password grant as a form post, with client id, secret, user and password
        ''' from configuration. The response body is parsed into a jstoken. No status check is made,
        ''' so a rejected login is only visible as a token without access_token.
        ''' </summary>
        Public Shared Function Login() As jstoken
            Dim _clientToken As New RestClient(vPrefijoUrlToken)
            ' Sets the protocol for the whole process, not just this client. Calls to the payment
            ' hosts read Token before executing, so the first of them sets it through this login.
            Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            Dim _request As New RestRequest(vUrlApiToken, Method.POST)
            _request.AddHeader("Content-Type", "application/x-www-form-urlencoded")

            _request.AddParameter("grant_type", "password")
            _request.AddParameter("client_id", vCliente_id)
            _request.AddParameter("client_secret", vCliente_secret)
            _request.AddParameter("username", vUsermane)
            _request.AddParameter("password", vUserPass)

            Dim _rta As IRestResponse = _clientToken.Execute(_request)

            ' Newtonsoft returns Nothing for empty content; a body that is not JSON makes it
            ' throw, and the exception reaches the caller of Token.
            Dim _jstokenParseado As jstoken = Newtonsoft.Json.JsonConvert.DeserializeObject(Of jstoken)(_rta.Content)

            ' No body gives an empty token, so the call that reads it is refused and reports that.
            Return If(_jstokenParseado, New jstoken)

        End Function


        ''' <summary>
        ''' Resolved through parametro.GetValor on every read. The other methods append subpaths to
        ''' it, as in "{value}/{id}" for a lookup or "{value}/cancelar/{id}" for a cancel.
        ''' </summary>
        Public Shared ReadOnly Property vUrlApiPago As String
            Get
                Return parametro.GetValor("URL API PAGO", "/pagos", "Prefijo de la direccion URL del servicio web.", ClsEnumerados.Acceso.Lectura, "PAYPERTIC")
            End Get
        End Property

        Public Shared ReadOnly Property vUrlApiSuscripcion As String
            Get
                Return parametro.GetValor("URL API SUSCRIPCION", "/suscripciones", "Prefijo de la direccion URL del servicio web.", ClsEnumerados.Acceso.Lectura, "PAYPERTIC")
            End Get
        End Property


        ''' <summary>
        ''' Sent as notification_url by the subscription methods. CrearPago instead sends
        ''' vUrlNofificacionCompleta built from cfg_Configuracion.
        ''' </summary>
        Public Shared ReadOnly Property vNotificationURL As String
            Get
                Return parametro.GetValor("URL NOTIFICATION", "https://www.notificaciones.example/paypertic.php", "URL a la cual se estarán enviado las notificaciones del pago", ClsEnumerados.Acceso.Lectura, "PAYPERTIC")
            End Get
        End Property

        ''' <summary>
        ''' Mirrors the top-level fields that CrearPago puts in its dictionary body: currency,
        ''' transaction id, both due dates and details.
        ''' </summary>
        Public Class pay_pago
            Public Property currency_id As String
            Public Property external_transaction_id As String
            Public Property due_date As Date
            Public Property last_due_date As Date
            Public Property details As Object
        End Class
    End Class

    ''' <summary>
    ''' Posts a subscription of type adhesion for a contract and returns the raw response body
    ''' whatever the status. The single detail takes the contract's first service description, so
    ''' First throws when lstContratoServicio is empty.
    ''' </summary>
    Public Function AdhesionSuscripcion(Co As contrato)
        Dim _clientToken As New RestClient(jstoken.vPrefijoUrl)
        ' Gives a header such as "Bearer xyz". RestSharp adds default headers to every request
        ' executed on this client.
        _clientToken.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))
        _clientToken.AddDefaultHeader("Content-Type", "application/json")
        _clientToken.AddDefaultHeader("Cache-Control", "no-cache")


        Dim _request As New RestRequest(String.Format("{0}", jstoken.vUrlApiSuscripcion), Method.POST)
        Dim _body As New Dictionary(Of String, Object)
        _body.Add("type", "adhesion")
        _body.Add("notification_url", jstoken.vNotificationURL)
        _body.Add("currency_id", "ARS")

        'detail::
        Dim _body_detail As New Dictionary(Of String, String)
        ' Both values go into a Dictionary(Of String, String), so the ids are turned into strings
        ' before serialization.
        _body_detail.Add("external_reference", Co.cliente_id)
        _body_detail.Add("concept_id", Co.id)
        _body_detail.Add("concept_description", Co.lstContratoServicio.First.descripcion)
        ' DecToString swaps a culture comma for a dot, so an amount of 1500,5 is sent as "1500.5".
        _body_detail.Add("amount", DecToString(Co.vTotalImporteContrato)) 'formateo Corregido

        'end detail

        'payer body
        'payer

        Dim _iden As New Dictionary(Of String, String)

        ' Identification always declares an Argentine DNI, whatever document the client has.
        _iden.Add("type", "DNI_ARG")
        _iden.Add("number", Co.Cliente.nro_documento)
        _iden.Add("country", "ARG")


        Dim _payer As New Dictionary(Of String, Object)
        _payer.Add("name", Co.Cliente.ApeyNom)
        _payer.Add("email", Co.Cliente.v_FirstMail)
        _payer.Add("identification", _iden)


        _body.Add("detail", _body_detail)
        _body.Add("payer", _payer)
        Dim _bod As String = Newtonsoft.Json.JsonConvert.SerializeObject(_body)
        ' In RestSharp, a RequestBody parameter uses its name as the content type and its value as
        ' the raw body. The JSON string is therefore sent as-is, not as a form field.
        _request.AddParameter("application/json; charset=utf-8", _bod, ParameterType.RequestBody)

        Dim _rta As IRestResponse = _clientToken.Execute(_request)
        Return _rta.Content

    End Function



    ''' <summary>
    ''' Charges an invoice against the client's existing adhesion, whose id is read from the
    ''' client's additional fields. Without that id no request is made and an empty string is
    ''' returned; otherwise the raw response body is returned.
    ''' </summary>
    Public Function PagoAdhesion(Fc As factura)
        Dim _clientToken As RestClient
        Dim _request As RestRequest
        Dim _bod As String
        Dim _body As Dictionary(Of String, Object)
        Dim _http As IRestResponse

        Dim _suscripcionID As String = Fc.Entidad.Cliente.getAdicional("PAYPERTIC_ADHESION_ID")

        ' getAdicional must return a string here, because calling Length on Nothing would throw
        ' before the Else branch is reached.
        If _suscripcionID.Length > 0 Then
            _clientToken = New RestClient(jstoken.vPrefijoUrl)
            _clientToken.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))
            _clientToken.AddDefaultHeader("Content-Type", "application/json")
            _clientToken.AddDefaultHeader("Cache-Control", "no-cache")


            ' The path becomes "{suscripciones path}/adhesion/{id}/pago" with the client's stored
            ' adhesion id.
            _request = New RestRequest(String.Format("{0}/adhesion/{1}/pago", jstoken.vUrlApiSuscripcion, _suscripcionID), Method.POST)
            _body = New Dictionary(Of String, Object)

            _body.Add("currency_id", "ARS")

            ' "%K" on a local Now gives the local UTC offset, such as "-03:00", and removing the
            ' colon leaves "-0300". The offset is taken from the current moment, not from the due
            ' date it is appended to.
            Dim _fecha As String = Date.Now.ToString("%K").Replace(":", "")
            _body.Add("external_transaction_id", Fc.proceso_id)
            ' Yields "yyyy-MM-ddTHH:mm:ss-0300" in a -03:00 zone, with the invoice due date as the
            ' time part.
            _body.Add("due_date", Fc.vencimiento.ToString("yyyy-MM-dd'T'HH:mm:ss") + _fecha)
            _body.Add("notification_url", jstoken.vNotificationURL)


            Dim lstDetails As New List(Of Object)

            ' Sends one detail per invoice line. Each detail repeats the invoice's proceso_id as
            ' external_reference and carries the line id, description and subtotal.
            For Each Item In Fc.lst_FacturaLinea
                Dim Detalle_body As New Dictionary(Of String, String)
                Detalle_body.Add("external_reference", Fc.proceso_id)
                Detalle_body.Add("concept_id", Item.id)
                Detalle_body.Add("concept_description", Item.descripcion)
                Detalle_body.Add("amount", DecToString(Item.v_Subtotal)) 'formateo Corregido"
                lstDetails.Add(Detalle_body)
            Next

            _body.Add("details", lstDetails)


            _bod = Newtonsoft.Json.JsonConvert.SerializeObject(_body)

            _request.AddParameter("application/json; charset=utf-8", _bod, ParameterType.RequestBody)

            _http = _clientToken.Execute(_request)

            Return _http.Content

        Else

            Return ""

        End If

    End Function

    ''' <summary>
    ''' Posts a subscription of type subscription for a single invoice, with one detail holding the
    ''' invoice total and its line summary. The raw response body is returned unchecked.
    ''' </summary>
    Public Function Suscripcion(Fc As factura)
        Dim _clientToken As New RestClient(jstoken.vPrefijoUrl)
        _clientToken.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))
        _clientToken.AddDefaultHeader("Content-Type", "application/json")
        _clientToken.AddDefaultHeader("Cache-Control", "no-cache")


        Dim _request As New RestRequest(String.Format("{0}", jstoken.vUrlApiSuscripcion), Method.POST)
        Dim _body As New Dictionary(Of String, Object)
        _body.Add("type", "subscription")
        _body.Add("notification_url", jstoken.vNotificationURL)
        _body.Add("currency_id", "ARS")

        'detail::
        Dim _body_detail As New Dictionary(Of String, String)
        ' Here the external reference is the invoice's entity id, whereas AdhesionSuscripcion uses
        ' the contract's client id.
        _body_detail.Add("external_reference", Fc.entidad_id)
        _body_detail.Add("concept_id", Fc.id)
        _body_detail.Add("concept_description", Fc.vDetalleLineas)
        _body_detail.Add("amount", DecToString(Fc.v_TotalFactura)) 'formateo Corregido
        _body.Add("detail", _body_detail)
        'end detail



        'payer body
        'payer

        Dim _iden As New Dictionary(Of String, String)

        _iden.Add("type", "DNI_ARG")
        _iden.Add("number", Fc.Entidad.nro_documento)
        _iden.Add("country", "ARG")


        Dim _payer As New Dictionary(Of String, Object)
        _payer.Add("name", Fc.Entidad.ApeyNom)
        _payer.Add("email", Fc.Entidad.v_FirstMail)
        _payer.Add("identification", _iden)


        _body.Add("payer", _payer)



        Dim _bod As String = Newtonsoft.Json.JsonConvert.SerializeObject(_body)
        _request.AddParameter("application/json; charset=utf-8", _bod, ParameterType.RequestBody)

        Dim _rta As IRestResponse = _clientToken.Execute(_request)
        Return _rta.Content

    End Function

    ''' <summary>
    ''' Creates a one-off payment due now, with a last due date one day later, both carrying the
    ''' local offset. The whole response is returned so that GenerarSolicitudPago can check the
    ''' status and read the body.
    ''' </summary>
    Public Function CrearPago(ByRef Pago As npPagosOnline) As IRestResponse
        Dim _clientToken As New RestClient(jstoken.vPrefijoUrl)
        _clientToken.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))
        _clientToken.AddDefaultHeader("Content-Type", "application/json")
        _clientToken.AddDefaultHeader("Cache-Control", "no-cache")


        Dim _request As New RestRequest(jstoken.vUrlApiPago, Method.POST)
        Dim _bodyPago As New Dictionary(Of String, Object)
        _bodyPago.Add("currency_id", "ARS")

        Dim _fecha As String = Date.Now.ToString("%K").Replace(":", "")
        _bodyPago.Add("external_transaction_id", Pago.externalTransactionId)
        ' Now and Date.Now are the same clock. A call at 10:00 gives a due_date of 10:00 today and
        ' a last_due_date of 10:00 tomorrow.
        _bodyPago.Add("due_date", Now.ToString("yyyy-MM-dd'T'HH:mm:ss") + _fecha)
        _bodyPago.Add("last_due_date", Now.AddDays(1).ToString("yyyy-MM-dd'T'HH:mm:ss") + _fecha)

        Dim lst_detail As New List(Of Object)
        ' CStr follows the current culture, so a montoPago of 150,75 becomes "150.75" after the
        ' comma is replaced.
        Dim _amount As String = CStr(Pago.montoPago).Replace(",", ".").ToString
        Dim _description As String = String.Format("{0} {1}", Pago.descripcionConcepto, Pago.Entidad.AyN)
        ' Only one detail is sent. Its external_reference is the point of sale's Clover id, and
        ' its description is the concept followed by the payer's name.
        lst_detail.Add(New Dictionary(Of String, String) From {
                        {"external_reference", Pago.PtoVta.vAdicPagoticCloverId},
                        {"concept_id", Pago.conceptoId},
                        {"concept_description", _description},
                        {"amount", _amount}
                        })

        _bodyPago.Add("details", lst_detail)


        'payer body
        'payer

        Dim _iden As New Dictionary(Of String, String)

        _iden.Add("type", "DNI_ARG")
        _iden.Add("number", Pago.Entidad.nro_documento)
        _iden.Add("country", "ARG")


        Dim _payer As New Dictionary(Of String, Object)
        _payer.Add("name", Pago.Entidad.ApeyNom)
        ' vFirstMail is dereferenced for v_email, so the entity needs at least a first mail
        ' object.
        _payer.Add("email", Pago.Entidad.vFirstMail.v_email)
        _payer.Add("identification", _iden)


        _bodyPago.Add("payer", _payer)
        'end payer

        _bodyPago.Add("notification_url", vUrlNofificacionCompleta)
        ' Newtonsoft writes each dictionary key verbatim. These become top-level properties whose
        ' names contain dots, placed beside the nested payer object, and only the first phone in
        ' the list is used.
        If Pago.Entidad.lst_Telefono.Any Then
            _bodyPago.Add("payer.phones.description", Pago.Entidad.lst_Telefono.First.tipo)
            _bodyPago.Add("payer.phones.country_code", "+54")

            _bodyPago.Add("payer.phones.area_code", Pago.Entidad.lst_Telefono.First.cod_area)
            _bodyPago.Add("payer.phones.number", Pago.Entidad.lst_Telefono.First.numero)
            _bodyPago.Add("payer.phones.extension", "")
        End If

        Dim _bod As String = Newtonsoft.Json.JsonConvert.SerializeObject(_bodyPago)
        _request.AddParameter("application/json; charset=utf-8", _bod, ParameterType.RequestBody)

        Dim _rta = _clientToken.Execute(_request)
        Return _rta
    End Function

    ''' <summary>
    ''' Fetches one payment by id and returns the raw body whatever the HTTP status. The return type
    ''' is undeclared, so callers receive it as Object.
    ''' </summary>
    Public Function ObtenerPago(PagoID As String)
        Dim _clientToken As New RestClient(jstoken.vPrefijoUrl)
        _clientToken.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))

        Dim _request As New RestRequest(String.Format("{0}/{1}", jstoken.vUrlApiPago, PagoID), Method.GET)
        Dim _rta As IRestResponse = _clientToken.Execute(_request)
        Return _rta.Content
    End Function

    ''' <summary>
    ''' Posts the cancellation reason as status_detail to "{pagos path}/cancelar/{id}" and returns
    ''' the whole response. SolicitarCancelacionPago treats only 200 as success.
    ''' </summary>
    Public Function CancelarPago(PagoID As String, MotivoCancelacion As String) As IRestResponse
        Dim _clientToken As New RestClient(jstoken.vPrefijoUrl)
        _clientToken.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))

        Dim _request As New RestRequest(String.Format("{0}/cancelar/{1}", jstoken.vUrlApiPago, PagoID), Method.POST)
        Dim _body As New Dictionary(Of String, Object)
        _body.Add("status_detail", MotivoCancelacion)
        Dim _bod As String = Newtonsoft.Json.JsonConvert.SerializeObject(_body)
        _request.AddParameter("application/json; charset=utf-8", _bod, ParameterType.RequestBody)

        Dim _rta As IRestResponse = _clientToken.Execute(_request)
        Return _rta
    End Function

    ''' <summary>
    ''' Requests an online refund. The same text goes in both status_detail and reason, and the
    ''' whole response is returned.
    ''' </summary>
    Public Function DevolverPago(PagoID As String, MotivoDevolucion As String) As IRestResponse
        Dim _clientToken As New RestClient(jstoken.vPrefijoUrl)
        _clientToken.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))

        Dim _request As New RestRequest(String.Format("{0}/devolucion/{1}", jstoken.vUrlApiPago, PagoID), Method.POST)
        Dim _body As New Dictionary(Of String, Object)
        _body.Add("type", "online")
        _body.Add("status_detail", MotivoDevolucion)
        _body.Add("reason", MotivoDevolucion)
        Dim _bod As String = Newtonsoft.Json.JsonConvert.SerializeObject(_body)
        _request.AddParameter("application/json; charset=utf-8", _bod, ParameterType.RequestBody)

        Dim _rta As IRestResponse = _clientToken.Execute(_request)
        Return _rta
    End Function

    ''' <summary>
    ''' Posts an already serialized JSON string unchanged to the notification API. No Authorization
    ''' header is added here, unlike the other notification API calls.
    ''' </summary>
    Public Function RegistrarSolicitudPago(params As String) As String
        Dim _clientToken As New RestClient(vNotificacionURL)
        Dim _request As New RestRequest(vPrefijoNotificacionURL, Method.POST)

        _request.AddParameter("application/json; charset=utf-8", params, ParameterType.RequestBody)

        Dim _rta As IRestResponse = _clientToken.Execute(_request)
        Return _rta.Content
    End Function

    ''' <summary>
    ''' Sets the procesado flag of one stored notification with a PUT of {"procesado": status}. Only
    ''' 200 counts as success, so a 204 response returns False.
    ''' </summary>
    Public Shared Function UpdateStatusPocesado(notificacion_pago_id As Integer, status As Integer) As Boolean
        Dim _clientToken As New RestClient(vNotificacionURL)
        _clientToken.AddDefaultHeader("Authorization", String.Format("{0} {1}", "Bearer", vTokenApiNotificacion))

        Dim path As String = String.Format("/pagos/paypertic/{0}", notificacion_pago_id)
        Dim _request As New RestRequest(path, Method.PUT)
        Dim body As New Dictionary(Of String, Integer)
        body.Add("procesado", status)

        Dim bodystring As String = Newtonsoft.Json.JsonConvert.SerializeObject(body)
        _request.AddParameter("application/json; charset=utf-8", bodystring, ParameterType.RequestBody)

        Dim _rta As IRestResponse = _clientToken.Execute(_request)

        If _rta.StatusCode = HttpStatusCode.OK Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Looks up the stored notification for a payment. A CLOVER payment searches by device for
    ''' approved, unprocessed entries updated since fechaDesde and keeps the first match; any other
    ''' type is fetched directly by id. A Nothing type, a non-200 status or an empty search all
    ''' return a blank notificacion_pago rather than Nothing.
    ''' </summary>
    Public Shared Function ConsultarEstadoPago(PagoTicJson As payperticJson, fechaDesde As DateTime) As notificacion_pago
        Dim _clientToken As New RestClient(vNotificacionURL)
        _clientToken.AddDefaultHeader("Authorization", String.Format("{0} {1}", "Bearer", vTokenApiNotificacion))

        Dim path As String = ""
        Dim _body As New Dictionary(Of String, Object)

        Dim retorno As New notificacion_pago
        If Not PagoTicJson.type Is Nothing Then
            If PagoTicJson.type.ToUpper = TIPO_PAGO_CLOVER Then
                path = "/pagos/paypertic/search"
                _body.Add("dispositivo", PagoTicJson.metadata.clover.merchant_id)

                ' Minutes precision only: a fechaDesde of 14:05:59 is sent as "14:05", so entries
                ' updated earlier in that minute also match.
                Dim fecha As String = fechaDesde.ToString("yyyy-MM-dd HH:mm")
                _body.Add("updated_at", fecha)
                _body.Add("estado", "approved")
                ' Searching for procesado 0 only returns notifications not yet consumed. The
                ' devolution subs reset the flag to 0 so that a payment can be found here again.
                _body.Add("procesado", 0)
            Else
                path = String.Format("/pagos/paypertic/{0}", PagoTicJson.id)
            End If

            Dim _request As New RestRequest(path, Method.GET)

            If _body.Any Then
                For Each param In _body
                    ' The dictionary entries become query string parameters, in the order they
                    ' were added.
                    _request.AddParameter(param.Key, param.Value, ParameterType.QueryString)
                Next
            End If

            Dim _rta As IRestResponse = _clientToken.Execute(_request)
            Dim result As New List(Of notificacion_pago)

            Select Case _rta.StatusCode
                Case HttpStatusCode.OK
                    If PagoTicJson.type.ToUpper = TIPO_PAGO_CLOVER Then
                        ' A search returns a JSON array, while the direct lookup returns a single
                        ' object. That is why the two branches deserialize to different types.
                        result = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of notificacion_pago))(_rta.Content)
                    Else
                        retorno = Newtonsoft.Json.JsonConvert.DeserializeObject(Of notificacion_pago)(_rta.Content)
                    End If
            End Select

            ' A body of "null" leaves result as Nothing, so both checks are needed before First is
            ' taken.
            If Not result Is Nothing AndAlso result.Any Then
                retorno = result.First
            End If
        End If

        Return retorno

    End Function

    ''' <summary>
    ''' Searches stored notifications updated since fechaDesde, adding filters only for the
    ''' arguments supplied. Blank dispositivo or estado is left out. procesado True sends 1, False
    ''' sends 0 and Nothing omits the filter. Any non-200 status returns an empty list.
    ''' </summary>
    Public Shared Function GetPagosByFilter(fechaDesde As DateTime, Optional procesado As Boolean? = Nothing, Optional dispositivo As String = "", Optional estado As String = "") As List(Of notificacion_pago)
        Dim _clientToken As New RestClient(vNotificacionURL)
        _clientToken.AddDefaultHeader("Authorization", String.Format("{0} {1}", "Bearer", vTokenApiNotificacion))

        Dim path As String = ""
        Dim _body As New Dictionary(Of String, Object)

        path = "/pagos/paypertic/search"

        If Not String.IsNullOrWhiteSpace(dispositivo) Then
            _body.Add("dispositivo", dispositivo)
        End If

        Dim fecha As String = fechaDesde.ToString("yyyy-MM-dd HH:mm")
        _body.Add("updated_at", fecha)

        If Not String.IsNullOrWhiteSpace(estado) Then
            _body.Add("estado", estado)
        End If

        If procesado.HasValue Then
            ' IIf returns Object, and the assignment converts it back to Integer.
            Dim Nprocesado As Integer = IIf(procesado.Value, 1, 0)
            _body.Add("procesado", Nprocesado)
        End If

        Dim _request As New RestRequest(path, Method.GET)

        If _body.Any Then
            For Each param In _body
                _request.AddParameter(param.Key, param.Value, ParameterType.QueryString)
            Next
        End If

        Dim _rta As IRestResponse = _clientToken.Execute(_request)
        Dim result As New List(Of notificacion_pago)

        Select Case _rta.StatusCode
            Case HttpStatusCode.OK
                result = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of notificacion_pago))(_rta.Content)
        End Select
        Return result
    End Function


    ''' <summary>
    ''' Creates the payment and, on 200, parses the body and also sends the same raw body to the
    ''' notification API, whose answer is not checked. On any other status strErorr gets the
    ''' formatted error and an empty payperticJson is returned, so callers must check the message or
    ''' the returned id.
    ''' </summary>
    Public Shared Function GenerarSolicitudPago(ByRef Pago As npPagosOnline, Optional ByRef strErorr As String = "") As payperticJson
        Dim _pp As New paypertic

        Dim _response As IRestResponse = _pp.CrearPago(Pago)
        Dim PagoTic As New payperticJson

        If _response.StatusCode = HttpStatusCode.OK Then
            PagoTic = Newtonsoft.Json.JsonConvert.DeserializeObject(Of payperticJson)(_response.Content)
            Dim Respuesta As String = _pp.RegistrarSolicitudPago(_response.Content)

        Else
            strErorr = _pp.ArmarMensajeError(_response)
        End If

        Return PagoTic
    End Function

    ''' <summary>
    ''' Takes the notifications the payment form returns for this invoice and succeeds only if the
    ''' list is non-empty and every entry is approved. The first payment fills PagoPagotic itself;
    ''' each further one becomes a clone added to the invoice's payments. With three approved
    ''' payments, the original pago holds the first and two clones are appended. lstNotificacionPago
    ''' is assigned before any check, so callers see it even when False is returned.
    ''' </summary>
    Public Shared Function RealizarPagoDeFactura(ByRef Factura As factura, ByRef PagoPagotic As pago, ByRef lstNotificacionPago As List(Of notificacion_pago)) As Boolean
        lstNotificacionPago = GenerarPago(Factura, PagoPagotic.vImportePeso)
        If Not lstNotificacionPago Is Nothing AndAlso lstNotificacionPago.Any Then
            'Solo si todas estan aprobadas
            If Not lstNotificacionPago.Exists(Function(x) x.respuesta.vEstadoPago.ToUpper <> ESTADO_PAGO_APROBADO) Then
                Dim index = 0
                For Each PagoDigital In lstNotificacionPago
                    'Generar el comprobante del Pago.
                    Dim PagoDigitalComprobante As pago_digital = CargarComprobantePagoDigital(PagoDigital.respuesta)

                    If index > 0 Then
                        ' The clone is taken after index 0 has already written the first voucher
                        ' into PagoPagotic, so PagoDigital and importe are overwritten on each
                        ' clone.
                        Dim NuevoPago As pago = PagoPagotic.Clone
                        NuevoPago.PagoDigital = PagoDigitalComprobante
                        NuevoPago.importe = PagoDigitalComprobante.importe_bruto
                        Factura.lst_Pago.Add(NuevoPago)
                    Else
                        PagoPagotic.PagoDigital = PagoDigitalComprobante
                        PagoPagotic.importe = PagoDigitalComprobante.importe_bruto
                    End If
                    index += 1
                Next
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same flow as RealizarPagoDeFactura, applied to a receipt. Extra payments are appended to
    ''' Recibo.lst_Pago.
    ''' </summary>
    Public Shared Function RealizarPagoDeRecibo(ByRef Recibo As recibo, ByRef PagoPagotic As pago, ByRef lstNotificacionPago As List(Of notificacion_pago)) As Boolean
        lstNotificacionPago = GenerarPago(Recibo, PagoPagotic.vImportePeso)
        If Not lstNotificacionPago Is Nothing AndAlso lstNotificacionPago.Any Then
            'Solo si todas estan aprobadas
            If Not lstNotificacionPago.Exists(Function(x) x.respuesta.vEstadoPago.ToUpper <> ESTADO_PAGO_APROBADO) Then
                Dim index = 0
                For Each PagoDigital In lstNotificacionPago
                    'Generar el comprobante del Pago.
                    Dim PagoDigitalComprobante As pago_digital = CargarComprobantePagoDigital(PagoDigital.respuesta)

                    If index > 0 Then
                        Dim NuevoPago As pago = PagoPagotic.Clone
                        NuevoPago.PagoDigital = PagoDigitalComprobante
                        NuevoPago.importe = PagoDigitalComprobante.importe_bruto
                        Recibo.lst_Pago.Add(NuevoPago)
                    Else
                        PagoPagotic.PagoDigital = PagoDigitalComprobante
                        PagoPagotic.importe = PagoDigitalComprobante.importe_bruto
                    End If
                    index += 1
                Next
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Shows the payment form modally and returns whatever it left in Tag, whatever the dialog
    ''' result. It returns Nothing when the form set no list, which the callers treat as a failed
    ''' payment.
    ''' </summary>
    Public Shared Function GenerarPago(Fc As factura, importePago As Decimal) As List(Of notificacion_pago)
        Dim frm As New FrmPagoPagotic(Fc, importePago)
        Dim d As DialogResult = frm.ShowDialog
        Return frm.Tag
    End Function

    Public Shared Function GenerarPago(Recibo As recibo, importePago As Decimal) As List(Of notificacion_pago)
        Dim frm As New FrmPagoPagotic(Recibo, importePago)
        Dim d As DialogResult = frm.ShowDialog
        Return frm.Tag
    End Function

    ''' <summary>
    ''' Builds a readable error from a failed response. A JSON error body gives three lines of code,
    ''' message and extended_code. An empty body, or one that cannot be parsed, gives only the
    ''' status name, such as "code: BadRequest".
    ''' </summary>
    Public Function ArmarMensajeError(resp As IRestResponse) As String
        Dim strRta As String

        Try
            If Not String.IsNullOrWhiteSpace(resp.Content) Then
                Dim errorResp As code_error_paypertic = Newtonsoft.Json.JsonConvert.DeserializeObject(Of code_error_paypertic)(resp.Content)
                strRta = String.Format("code: {0}{1}message: {2}{3}extended_code: {4}", errorResp.code, vbNewLine, errorResp.message, vbNewLine, errorResp.extended_code)
            Else
                strRta = String.Format("code: {0}", resp.StatusCode)
            End If
        Catch ex As Exception
            strRta = String.Format("code: {0}", resp.StatusCode)
        End Try

        Return strRta
    End Function

    ''' <summary>
    ''' Asks the user for a cancellation reason in a modal input form. The cancel request is sent
    ''' only when the form closes with OK, and True is returned only for a 200 response.
    ''' </summary>
    Public Shared Function SolicitarCancelacionPago(pagoTicJson As payperticJson) As Boolean
        Dim _PayperTic As New paypertic
        Dim frm As New FrmIngresar("Ingrese el motivo por el cual desea cancelar el pago.", "Motivo", "", "S"c, 0D, True, True)
        frm.TopMost = True
        Dim d As DialogResult = frm.ShowDialog
        If d = DialogResult.OK Then
            ' The input form hands back the typed reason through Tag.
            Dim motivo As String = frm.Tag
            Dim _IrestResponse As IRestResponse = _PayperTic.CancelarPago(pagoTicJson.id, motivo)
            If _IrestResponse.StatusCode = HttpStatusCode.OK Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Runs when a paid sale invoice could not be saved. For each of its notifications it adds a
    ''' line with the first detail's amount in the current culture's currency format and the
    ''' channel, and it resets the notification's procesado flag to 0. Invoices of any other
    ''' tipo_factura, or an empty list, show nothing.
    ''' </summary>
    Public Shared Sub RealizarDevolucionPagoFactura(ByRef Factura As factura, ByRef lstNotificacionPagoTic As List(Of notificacion_pago))
        Dim mensaje As String = ""
        If Factura.tipo_factura = "VENTA" Then
            If Not lstNotificacionPagoTic Is Nothing AndAlso lstNotificacionPagoTic.Any Then
                For Each notificacionPagoTic In lstNotificacionPagoTic
                    ' details(0) must exist on every notification in the list, or this line
                    ' throws.
                    mensaje &= String.Format("Pago por {0} realizado por", String.Format("{0:C2}", notificacionPagoTic.respuesta.details(0).amount))
                    ' Any type other than ONLINE is reported as CLOVER.
                    If notificacionPagoTic.respuesta.type.ToUpper = TIPO_PAGO_ONLINE Then
                        mensaje &= " LINK"
                    Else
                        mensaje &= " CLOVER"
                    End If
                    mensaje &= String.Format("{0}", vbNewLine)
                    ' The Boolean result is ignored, so a failed reset still shows the payment in
                    ' the message.
                    UpdateStatusPocesado(notificacionPagoTic.id, 0)
                Next
            End If
        End If
        If Not String.IsNullOrWhiteSpace(mensaje) Then
            MessageBox.Show(String.Format("Ocurrio un Error al guardar la factura. Puede intentarlo nuevamente o realizar la devolución del Pago:{0}{1}", vbNewLine, mensaje), "Error Al Guardar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Receipt version of RealizarDevolucionPagoFactura, with no type condition. After listing the
    ''' payments it sets Recibo.lst_Pago to Nothing, so every payment attached to the receipt is
    ''' dropped, not just the digital ones.
    ''' </summary>
    Public Shared Sub RealizarDevolucionPagoRecibo(ByRef Recibo As recibo, ByRef lstNotificacionPagoTic As List(Of notificacion_pago))
        Dim mensaje As String = ""

        If Not lstNotificacionPagoTic Is Nothing AndAlso lstNotificacionPagoTic.Any Then
            For Each notificacionPagoTic In lstNotificacionPagoTic
                mensaje &= String.Format("Pago por {0} realizado por", String.Format("{0:C2}", notificacionPagoTic.respuesta.details(0).amount))
                If notificacionPagoTic.respuesta.type.ToUpper = TIPO_PAGO_ONLINE Then
                    mensaje &= " LINK"
                Else
                    mensaje &= " CLOVER"
                End If
                mensaje &= String.Format("{0}", vbNewLine)
                UpdateStatusPocesado(notificacionPagoTic.id, 0)
            Next
            Recibo.lst_Pago = Nothing
        End If

        If Not String.IsNullOrWhiteSpace(mensaje) Then
            MessageBox.Show(String.Format("Ocurrio un Error al guardar la factura. Puede intentarlo nuevamente o realizar la devolución del pago:{0}{1}", vbNewLine, mensaje), "Error Al Guardar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Requests a refund with a fixed reason. On failure the formatted error is appended to
    ''' strError rather than replacing it, so repeated calls accumulate messages.
    ''' </summary>
    Public Shared Function SolicitarDevolucionPago(pagoTicJson As payperticJson, Optional ByRef strError As String = "") As Boolean
        Dim _PayperTic As New paypertic
        Dim _IrestResponse As IRestResponse = _PayperTic.DevolverPago(pagoTicJson.id, "No se pudo realizar la operación")
        If _IrestResponse.StatusCode = HttpStatusCode.OK Then
            Return True
        Else
            strError &= _PayperTic.ArmarMensajeError(_IrestResponse)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds a voucher from a payment response. The gross amount comes from the first detail, the
    ''' commission from the first fee, the date from the session's current day and the coupon number
    ''' from the payment id, and the full response is kept as JSON. details and fee_details must not
    ''' be Nothing, because Any is called on both.
    ''' </summary>
    Public Shared Function CargarComprobantePagoDigital(pagoTicJsonRes As payperticJson) As pago_digital
        Dim Comprobante As New pago_digital
        If pagoTicJsonRes.details.Any Then
            Comprobante.importe_bruto = pagoTicJsonRes.details(0).amount
        End If
        If pagoTicJsonRes.fee_details.Any Then
            Comprobante.importe_comision = CDec(pagoTicJsonRes.fee_details(0).amount)
        End If
        Comprobante.fecha_pago = ClsVariablesSesion.Instancia.FechaHoy
        Comprobante.nro_cupon = pagoTicJsonRes.id
        Comprobante.json = Newtonsoft.Json.JsonConvert.SerializeObject(pagoTicJsonRes)
        Return Comprobante
    End Function

    ''' <summary>
    ''' Decimal.ToString follows the current culture, so in a comma-decimal culture 99,90 becomes
    ''' "99.90". No thousands separators are produced, so only the decimal mark needs replacing.
    ''' </summary>
    Private Function DecToString(Valor As Decimal) As String
        Dim Dec As String
        Dec = Valor.ToString.Replace(",", ".")
        Return Dec
    End Function


    ''' <summary>
    ''' Lists withdrawal batches for the configured collector whose start_date lies within the given
    ''' days, newest first, one page at a time. Any non-200 status returns an empty lotesJson.
    ''' </summary>
    Public Function RetirosLotes(Desde As Date, Hasta As Date, Optional Pagina As Integer = 1) As lotesJson
        Dim _clientToken As New RestClient(jstoken.vPrefijoRetiroUrl)
        _clientToken.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))


        Dim path As String = ""
        Dim _body As New Dictionary(Of String, Object)
        path = "/lotes/"

        Dim _request As New RestRequest(path, Method.GET)
        _request.AddParameter("filters[0][field]", "collector_id", ParameterType.QueryString)
        _request.AddParameter("filters[0][value]", vCollectorID, ParameterType.QueryString)
        _request.AddParameter("filters[0][operation]", "EQUAL", ParameterType.QueryString)

        _request.AddParameter("page", String.Format("{0}", Pagina), ParameterType.QueryString)
        'Fechaa
        _request.AddParameter("sorts[0]creation_date", "descending", ParameterType.QueryString)
        _request.AddParameter("filters[1][field]", "start_date", ParameterType.QueryString)
        ' Fixes the offset at -0300 and covers whole days. With Desde and Hasta on the same day,
        ' the range runs from "yyyyMMddT000000-0300" to "yyyyMMddT235959-0300".
        _request.AddParameter("filters[1][value]", String.Format("{0}T000000-0300", Desde.ToString("yyyyMMdd")), ParameterType.QueryString)
        _request.AddParameter("filters[1][operation]", "GREATER_THAN_OR_EQUAL_TO", ParameterType.QueryString)

        _request.AddParameter("filters[2][field]", "start_date", ParameterType.QueryString)
        _request.AddParameter("filters[2][value]", String.Format("{0}T235959-0300", Hasta.ToString("yyyyMMdd")), ParameterType.QueryString)
        _request.AddParameter("filters[2][operation]", "LESS_THAN_OR_EQUAL_TO", ParameterType.QueryString)


        Dim _rta As IRestResponse = _clientToken.Execute(_request)
        Dim _JsonResult As New lotesJson

        Select Case _rta.StatusCode
            Case HttpStatusCode.OK
                _JsonResult = Newtonsoft.Json.JsonConvert.DeserializeObject(Of lotesJson)(_rta.Content)
        End Select
        Return _JsonResult
    End Function


    ''' <summary>
    ''' Asks for a batch's funds to be sent to the given CBU, with a body of
    ''' {"destination":{"type":"cbu","value":...}}. Both 200 and 202 count as success; any other
    ''' status appends the raw response body to strError.
    ''' </summary>
    Public Function SolicitarRetiroLote(ByRef lote As lotesJson.Row, cbuDestino As String, Optional ByRef strError As String = "") As Boolean
        Dim _clientToken As New RestClient(jstoken.vPrefijoRetiroUrl)
        _clientToken.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))
        Dim path As String = ""
        Dim _body As New Dictionary(Of String, Object)

        Dim _detination As New Dictionary(Of String, String)

        path = String.Format("/lotes/retiros/{0}", lote.id)
        Dim _request As New RestRequest(path, Method.POST)
        _detination.Add("type", "cbu")
        _detination.Add("value", cbuDestino)

        _body.Add("destination", _detination)

        Dim _bodystring As String = Newtonsoft.Json.JsonConvert.SerializeObject(_body)

        _request.AddParameter("application/json; charset=utf-8", _bodystring, ParameterType.RequestBody)

        Dim _rta As IRestResponse = _clientToken.Execute(_request)

        Select Case _rta.StatusCode
            Case HttpStatusCode.OK, HttpStatusCode.Accepted
                Return True
            Case Else
                strError &= _rta.Content
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Requests the withdrawable total for a batch and returns the raw body for every status, so an
    ''' error body comes back the same way as a result.
    ''' </summary>
    Public Function GetMontoARetirar(ByRef lote As lotesJson.Row) As String
        Dim _clientToken As New RestClient(jstoken.vPrefijoRetiroUrl)
        _clientToken.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))
        Dim path As String = String.Format("/lotes/retiros/calcular-total/{0}", lote.id)
        Dim _request As New RestRequest(path, Method.GET)
        Dim _rta As IRestResponse = _clientToken.Execute(_request)

        Select Case _rta.StatusCode
            Case HttpStatusCode.OK, HttpStatusCode.Accepted
                Return _rta.Content
            Case Else
                Return _rta.Content
        End Select

    End Function


    ''' <summary>
    ''' Downloads a batch as text. Any non-200 status returns an empty string.
    ''' </summary>
    Public Function DescargaTxtLotes(LoteID As String) As String
        Dim _clientToken As New RestClient(jstoken.vPrefijoRetiroUrl)
        _clientToken.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))

        Dim path As String = ""
        Dim _body As New Dictionary(Of String, Object)

        path = String.Format("/lotes/{0}/descargar/txt", LoteID)

        Dim _request As New RestRequest(path, Method.GET)
        Dim _rta As IRestResponse = _clientToken.Execute(_request)
        Dim _txt As String = ""

        Select Case _rta.StatusCode
            Case HttpStatusCode.OK
                _txt = _rta.Content
        End Select

        Return _txt
    End Function

    ''' <summary>
    ''' Builds a placeholder Clover id from the company name, with special characters removed by
    ''' FuncUtiles and spaces dropped, followed by the point of sale id. A cleaned name of "Mi
    ''' Empresa" with id 7 gives "DEFECTO-MiEmpresa-7".
    ''' </summary>
    Public Shared Function GenerarCloverIdFicticio(PtoVta As pto_vta)
        Dim Nombre As String = FuncUtiles.SinCaracteresEspeciales(PtoVta.Sucursal.v_EmpresaNombre).Replace(" ", "")
        Dim CodigoGenerado As String = String.Format("DEFECTO-{0}-{1}", Nombre, PtoVta.id)
        Return CodigoGenerado
    End Function

    ''' <summary>
    ''' One record from the notification API. respuesta holds the payment service's payment JSON,
    ''' which the approval check, the voucher builder and the devolution messages read.
    ''' </summary>
    Public Class notificacion_pago
        Public Property id As Integer
        Public Property plataforma As String
        Public Property respuesta As payperticJson
        'Agregados con el ws de pagos
        Public Property cliente As String
        Public Property dispositivo As String
        Public Property estado As String
        ''' <summary>
        ''' Nullable so that a record without the flag deserializes as Nothing rather than False.
        ''' </summary>
        Public Property procesado As Boolean?
        Public Property updated_at As Date

    End Class

    ''' <summary>
    ''' Shape of the payment service's error body, parsed by ArmarMensajeError.
    ''' </summary>
    Public Class code_error_paypertic
        Public Property code As String
        Public Property message As String
        Public Property extended_code As String
    End Class
End Class
End Namespace
