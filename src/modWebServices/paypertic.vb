' Wraps two REST services behind one class: a payment gateway (payments, subscriptions, adhesions,
' cancellations, refunds and withdrawal batches) and a notification API that stores the gateway's
' payment notifications. Each gateway call builds its own RestClient and reads the Shared Token
' property for its Authorization header, so the first such call, or the first after expiry, runs
' jstoken.Login. Calls to the notification API instead send a bearer value read from
' configuration. GenerarSolicitudPago creates a payment and forwards the gateway's reply to the
' notification API. RealizarPagoDeFactura and RealizarPagoDeRecibo open a modal form whose Tag
' returns the notifications, and turn each approved one into a pago_digital on the invoice or
' receipt. If saving then fails, the RealizarDevolucionPago methods set those notifications back
' to unprocessed and list for the user the payments to refund.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports RestSharp
Imports modEntities.ClsEnumerados
Namespace modWebServices
    Public Class paypertic
        ''' <summary>
        ''' The cached gateway token. Every paypertic instance and every thread of the process
        ''' shares it through the Token property, and no lock guards it.
        ''' </summary>
        Private Shared _token As jstoken
        ''' <summary>
        ''' The local moment at which _token counts as expired. The getter sets it from expires_in,
        ''' and the setter sets it from the assigned value.
        ''' </summary>
        Private Shared _tokenVence As Date
        Public Const AdicPAGOTIC_RETIRADO As String = "PAGOTIC_RETIRADO"
        Public Const AdicPAGOTIC_LOTE_RETIRO As String = "PAGOTIC_LOTE_RETIRO"
        ''' <summary>
        ''' The payment state values are upper case because callers compare them with
        ''' vEstadoPago.ToUpper, for example in RealizarPagoDeFactura.
        ''' </summary>
        Public Const ESTADO_PAGO_APROBADO As String = "APROBADO"
        Public Const ESTADO_PAGO_PENDIENTE As String = "PENDIENTE"
        Public Const ESTADO_PAGO_RECHAZADO As String = "RECHAZADO"
        Public Const ESTADO_PAGO_CANCELADO As String = "CANCELADO"
        Public Const ESTADO_PAGO_VENCIDO As String = "VENCIDO"
        ''' <summary>
        ''' The type values are compared with payperticJson.type.ToUpper. CLOVER selects the device
        ''' search in ConsultarEstadoPago, and ONLINE is printed as LINK in the refund messages.
        ''' </summary>
        Public Const TIPO_PAGO_CLOVER As String = "CLOVER"
        Public Const TIPO_PAGO_ONLINE As String = "ONLINE"
        Public Shared Property Token As jstoken
            Get
                ' The token is shared by every instance through the Shared field and fetched again
                ' once its lifetime has passed. Assigning Nothing through the setter makes the next
                ' read sign in again. A failed login gives a token of no lifetime, so the next read
                ' retries.
                If _token Is Nothing OrElse Date.Now >= _tokenVence Then
                    _token = jstoken.Login()
                    _tokenVence = Date.Now.AddSeconds(_token.expires_in)
                End If
                Return _token
            End Get
            Set(ByVal Value As jstoken)
                _token = Value
                ' A token assigned with no positive lifetime gets Date.MaxValue, so the getter
                ' keeps it until something else is assigned. For Nothing the value of _tokenVence
                ' does not matter, because the getter's Nothing check triggers a login first.
                _tokenVence = If(Value Is Nothing OrElse Value.expires_in <= 0, Date.MaxValue, Date.Now.AddSeconds(Value.expires_in))
            End Set
        End Property

        ''' <summary>
        ''' The full notification endpoint is the base URL plus the prefix, joined with no
        ''' separator. If the base ends in "/api" and the prefix is "/pagos", the result is
        ''' "/api/pagos". CrearPago sends this as notification_url, and RegistrarSolicitudPago posts
        ''' to the same pair.
        ''' </summary>
        Public Shared ReadOnly Property vUrlNofificacionCompleta
            Get
                Return String.Format("{0}{1}", vNotificacionURL, vPrefijoNotificacionURL)
            End Get
        End Property

        Public Shared ReadOnly Property vPrefijoNotificacionURL As String
            Get
                Return modEntities.cfg_Configuracion.Param_PREFIJO_URL_NOTIFICACION_PAGOS_PAGOTIC
            End Get
        End Property
        Public Shared ReadOnly Property vNotificacionURL As String
            Get
                Return modEntities.cfg_Configuracion.Param_URL_API_NOTIFICACION_PAGOS
            End Get
        End Property
        ''' <summary>
        ''' The bearer value that UpdateStatusPocesado, ConsultarEstadoPago and GetPagosByFilter
        ''' send to the notification API. RegistrarSolicitudPago sends no Authorization header.
        ''' </summary>
        Public Shared ReadOnly Property vTokenApiNotificacion
            Get
                Return modEntities.cfg_Configuracion.Param_TOKEN_API_NOTIFICACION_PAGOS
            End Get
        End Property

        ''' <summary>
        ''' The client id, secret, user and password below are read only by jstoken.Login, for the
        ''' password grant.
        ''' </summary>
        Public Shared ReadOnly Property vCliente_id As String
            Get
                Return modEntities.cfg_Configuracion.Param_PAGOTIC_CLIENT_ID
            End Get
        End Property
        Public Shared ReadOnly Property vCliente_secret As String
            Get
                Return modEntities.cfg_Configuracion.Param_PAGOTIC_CLIENT_SECRET
            End Get
        End Property

        Public Shared ReadOnly Property vUsermane As String
            Get
                Return modEntities.cfg_Configuracion.Param_PAGOTIC_USER
            End Get
        End Property
        Public Shared ReadOnly Property vUserPass As String
            Get
                Return modEntities.cfg_Configuracion.Param_PAGOTIC_CLAVE
            End Get
        End Property
        ''' <summary>
        ''' Used as the collector_id filter value when RetirosLotes lists withdrawal batches.
        ''' </summary>
        Public Shared ReadOnly Property vCollectorID As String
            Get
                Return modEntities.cfg_Configuracion.Param_PAGOTIC_COLECTOR_ID
            End Get
        End Property

        ''' <summary>
        ''' Registers an adhesion for the contract's client and returns the raw response body
        ''' whatever the HTTP status, so the caller has to parse it to tell success from error. The
        ''' detail's external_reference is the client id and concept_id is the contract id.
        ''' </summary>
        Public Function AdhesionSuscripcion(Co As modEntities.contrato)
            Dim client = New RestClient(jstoken.vPrefijoUrl)
            ' Reading Token here is what triggers a login when no token is cached or the cached
            ' one has expired. The same header line opens every gateway method below.
            client.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))
            client.AddDefaultHeader("Content-Type", "application/json")
            client.AddDefaultHeader("Cache-Control", "no-cache")

            Dim request = New RestRequest(String.Format("{0}", jstoken.vUrlApiSuscripcion), Method.POST)

            Dim body = New Dictionary(Of String, Object) From {
                {"type", "adhesion"},
                {"notification_url", jstoken.vNotificationURL},
                {"currency_id", "ARS"}
            }

            Dim Det = New Dictionary(Of String, String) From {
                {"external_reference", Co.cliente_id},
                {"concept_id", Co.id},
                {"concept_description", Co.lstContratoServicio.First().descripcion},
                {"amount", DecToString(Co.vTotalImporteContrato)}
            }
            body.Add("detail", Det)

            ' The payer is always identified by document number as an Argentine DNI. The same
            ' shape is repeated in Suscripcion and CrearPago.
            Dim IdentCliente = New Dictionary(Of String, String) From {
                {"type", "DNI_ARG"},
                {"number", Co.Cliente.nro_documento},
                {"country", "ARG"}
            }

            Dim Cliente = New Dictionary(Of String, Object) From {
                {"name", Co.Cliente.ApeyNom},
                {"email", Co.Cliente.v_FirstMail},
                {"identification", IdentCliente}
            }
            body.Add("payer", Cliente)

            Dim json = JsonConvert.SerializeObject(body)
            request.AddParameter("application/json; charset=utf-8", json, ParameterType.RequestBody)

            Dim response As IRestResponse = client.Execute(request)
            Return response.Content
        End Function
        ''' <summary>
        ''' Charges an existing adhesion for an invoice. The adhesion id is read from the client's
        ''' additional value "PAYPERTIC_ADHESION_ID". When that value is empty the method returns an
        ''' empty string and sends nothing, so "" means "no adhesion" and not an API reply.
        ''' </summary>
        Public Function PagoAdhesion(Fc As modEntities.factura)
            Dim AdhesionID As String = Fc.Entidad.Cliente.getAdicional("PAYPERTIC_ADHESION_ID")
            If AdhesionID.Length > 0 Then
                Dim client = New RestClient(jstoken.vPrefijoUrl)
                client.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))
                client.AddDefaultHeader("Content-Type", "application/json")
                client.AddDefaultHeader("Cache-Control", "no-cache")

                Dim request = New RestRequest(String.Format("{0}/adhesion/{1}/pago", jstoken.vUrlApiSuscripcion, AdhesionID), Method.POST)

                Dim body = New Dictionary(Of String, Object)
                body.Add("currency_id", "ARS")

                ' The "%K" specifier gives the local UTC offset of the current moment, such as
                ' "-03:00", and removing the colon gives "-0300". That offset is appended to the
                ' invoice's due date, which is formatted without one.
                Dim shortTimeZone As String = DateTime.Now.ToString("%K").Replace(":", "")
                body.Add("external_transaction_id", Fc.proceso_id)
                body.Add("due_date", Fc.vencimiento.ToString("yyyy-MM-dd'T'HH:mm:ss") + shortTimeZone)
                body.Add("notification_url", jstoken.vNotificationURL)

                Dim lDet As New List(Of Object)
                ' Each invoice line becomes one detail with its own subtotal. Every detail carries
                ' the invoice's proceso_id as external_reference, so the gateway receives the
                ' lines and not a single total.
                For Each fcLin As modEntities.factura_linea In Fc.lst_FacturaLinea
                    lDet.Add(New Dictionary(Of String, String) From {
                    {"external_reference", Fc.proceso_id},
                    {"concept_id", fcLin.id},
                    {"concept_description", fcLin.descripcion},
                    {"amount", DecToString(fcLin.v_Subtotal)}
                    })
                Next


                body.Add("details", lDet)


                Dim json = JsonConvert.SerializeObject(body)
                request.AddParameter("application/json; charset=utf-8", json, ParameterType.RequestBody)

                Dim response As IRestResponse = client.Execute(request)

                Return response.Content
            Else
                Return ""
            End If

        End Function
        ''' <summary>
        ''' Creates a subscription covering the whole invoice as one detail: the invoice total, with
        ''' the lines' combined description from vDetalleLineas. The payer is the invoice's Entidad,
        ''' and the raw response body is returned unchecked.
        ''' </summary>
        Public Function Suscripcion(Fc As modEntities.factura)
            Dim client = New RestClient(jstoken.vPrefijoUrl)
            client.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))
            client.AddDefaultHeader("Content-Type", "application/json")
            client.AddDefaultHeader("Cache-Control", "no-cache")

            Dim request = New RestRequest(String.Format("{0}", jstoken.vUrlApiSuscripcion), Method.POST)

            Dim body = New Dictionary(Of String, Object) From {
                    {"type", "subscription"},
                    {"notification_url", jstoken.vNotificationURL},
                    {"currency_id", "ARS"}
                }

            Dim Det = New Dictionary(Of String, String) From {
                    {"external_reference", Fc.entidad_id},
                    {"concept_id", Fc.id},
                    {"concept_description", Fc.vDetalleLineas},
                    {"amount", DecToString(Fc.v_TotalFactura)}
                }
            body.Add("detail", Det)

            Dim IdentCliente = New Dictionary(Of String, String) From {
                {"type", "DNI_ARG"},
                {"number", Fc.Entidad.nro_documento},
                {"country", "ARG"}
            }

            Dim Cliente = New Dictionary(Of String, Object) From {
                {"name", Fc.Entidad.ApeyNom},
                {"email", Fc.Entidad.v_FirstMail},
                {"identification", IdentCliente}
            }
            body.Add("payer", Cliente)


            Dim json = JsonConvert.SerializeObject(body)
            request.AddParameter("application/json; charset=utf-8", json, ParameterType.RequestBody)

            Dim response As IRestResponse = client.Execute(request)

            Return response.Content
        End Function
        ''' <summary>
        ''' Creates a single payment request and returns the whole response, so GenerarSolicitudPago
        ''' can check the status and keep the body. The payment falls due now and its last due date
        ''' is one day later, both written with the current local offset.
        ''' </summary>
        Public Function CrearPago(ByRef Pago As npPagosOnline) As IRestResponse
            Dim client = New RestClient(jstoken.vPrefijoUrl)
            client.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))
            client.AddDefaultHeader("Content-Type", "application/json")
            client.AddDefaultHeader("Cache-Control", "no-cache")

            Dim request = New RestRequest(jstoken.vUrlApiPago, Method.POST)

            Dim body = New Dictionary(Of String, Object)
            body.Add("currency_id", "ARS")

            Dim shortTimeZone As String = DateTime.Now.ToString("%K").Replace(":", "")
            body.Add("external_transaction_id", Pago.externalTransactionId)
            body.Add("due_date", Now.ToString("yyyy-MM-dd'T'HH:mm:ss") + shortTimeZone)
            body.Add("last_due_date", Now().AddDays(1).ToString("yyyy-MM-dd'T'HH:mm:ss") + shortTimeZone)

            Dim lDet As New List(Of Object)
            ' The amount goes through CStr with comma replaced by dot, not through DecToString,
            ' and gives the same dot-decimal text.
            Dim amount = CStr(Pago.montoPago).Replace(",", ".").ToString
            ' The concept description is the payment's concept followed by the entity's AyN,
            ' separated by a space.
            Dim concepto = String.Format("{0} {1}", Pago.descripcionConcepto, Pago.Entidad.AyN)

            lDet.Add(New Dictionary(Of String, String) From {
                      {"external_reference", Pago.PtoVta.vAdicPagoticCloverId},
                      {"concept_id", Pago.conceptoId},
                      {"concept_description", concepto},
                      {"amount", amount}
                  })
            body.Add("details", lDet)

            Dim IdentCliente = New Dictionary(Of String, String) From {
                      {"type", "DNI_ARG"},
                      {"number", Pago.Entidad.nro_documento},
                      {"country", "ARG"}
                  }

            Dim Cliente = New Dictionary(Of String, Object) From {
                      {"name", Pago.Entidad.ApeyNom},
                      {"email", Pago.Entidad.vFirstMail.v_email},
                      {"identification", IdentCliente}
                  }
            body.Add("payer", Cliente)

            ' The notification URL here is the configured base-plus-prefix, not the
            ' jstoken.vNotificationURL used by the subscription methods.
            body.Add("notification_url", vUrlNofificacionCompleta)

            ' Only the first phone is sent. Its fields are added as top-level keys whose names
            ' contain dots, outside the payer dictionary, and with no phones these keys are left
            ' out.
            If Pago.Entidad.lst_Telefono.Any Then
                body.Add("payer.phones.description", Pago.Entidad.lst_Telefono.First.tipo)
                body.Add("payer.phones.country_code", "+54")
                body.Add("payer.phones.area_code", Pago.Entidad.lst_Telefono.First.cod_area)
                body.Add("payer.phones.number", Pago.Entidad.lst_Telefono.First.numero)
                body.Add("payer.phones.extension", "")
            End If
            Dim json = JsonConvert.SerializeObject(body)
            request.AddParameter("application/json; charset=utf-8", json, ParameterType.RequestBody)

            Dim response As IRestResponse = client.Execute(request)

            Return response
        End Function
        ''' <summary>
        ''' Fetches one payment by gateway id with a GET on the payments path and returns the raw
        ''' body, whatever the status.
        ''' </summary>
        Public Function ObtenerPago(PagoID As String)
            Dim client = New RestClient(jstoken.vPrefijoUrl)
            client.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))

            Dim request = New RestRequest(String.Format("{0}/{1}", jstoken.vUrlApiPago, PagoID), Method.GET)

            Dim response As IRestResponse = client.Execute(request)


            Return response.Content
        End Function
        ''' <summary>
        ''' Cancels a payment and passes the reason as status_detail. The full response is returned
        ''' so SolicitarCancelacionPago can test for 200.
        ''' </summary>
        Public Function CancelarPago(PagoID As String, MotivoCancelacion As String) As IRestResponse
            Dim client = New RestClient(jstoken.vPrefijoUrl)
            client.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))

            Dim request = New RestRequest(String.Format("{0}/cancelar/{1}", jstoken.vUrlApiPago, PagoID), Method.POST)

            Dim body = New Dictionary(Of String, Object) From {
                {"status_detail", MotivoCancelacion}
            }
            Dim json = JsonConvert.SerializeObject(body)
            request.AddParameter("application/json; charset=utf-8", json, ParameterType.RequestBody)


            Dim response As IRestResponse = client.Execute(request)

            Return response
        End Function
        ''' <summary>
        ''' Asks for an online refund, sending the same reason text as both status_detail and
        ''' reason. The caller decides success from the returned status code.
        ''' </summary>
        Public Function DevolverPago(PagoID As String, MotivoDevolucion As String) As IRestResponse
            Dim client = New RestClient(jstoken.vPrefijoUrl)
            client.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))

            Dim request = New RestRequest(String.Format("{0}/devolucion/{1}", jstoken.vUrlApiPago, PagoID), Method.POST)

            Dim body = New Dictionary(Of String, Object) From {
                {"type", "online"},
                {"status_detail", MotivoDevolucion},
                {"reason", MotivoDevolucion}
            }
            Dim json = JsonConvert.SerializeObject(body)
            request.AddParameter("application/json; charset=utf-8", json, ParameterType.RequestBody)


            Dim response As IRestResponse = client.Execute(request)

            Return response
        End Function
        ''' <summary>
        ''' Posts the caller's JSON text unchanged to the notification API. GenerarSolicitudPago
        ''' passes the gateway's creation reply here, so the notification store holds a copy of
        ''' every payment created. The returned body is ignored there.
        ''' </summary>
        Public Function RegistrarSolicitudPago(params As String) As String
            Dim client = New RestClient(vNotificacionURL)

            Dim request = New RestRequest(vPrefijoNotificacionURL, Method.POST)
            request.AddParameter("application/json; charset=utf-8", params, ParameterType.RequestBody)

            Dim response As IRestResponse = client.Execute(request)

            Return response.Content
        End Function

        ''' <summary>
        ''' Sets the procesado flag of one stored notification with a PUT of {"procesado": status}.
        ''' It returns True only for status 200, so any other success code, such as 204, reads as
        ''' failure. The refund methods pass 0, which marks the notification as unprocessed again.
        ''' </summary>
        Public Shared Function UpdateStatusPocesado(notificacion_pago_id As Integer, status As Integer) As Boolean
            Dim client = New RestClient(vNotificacionURL)
            client.AddDefaultHeader("Authorization", String.Format("{0} {1}", "Bearer", vTokenApiNotificacion))

            Dim strURL = String.Format("/pagos/paypertic/{0}", notificacion_pago_id)
            Dim request = New RestRequest(strURL, Method.PUT)
            Dim body = New Dictionary(Of String, Integer) From {
                {"procesado", status}
            }
            Dim json = JsonConvert.SerializeObject(body)
            request.AddParameter("application/json; charset=utf-8", json, ParameterType.RequestBody)

            Dim response As IRestResponse = client.Execute(request)

            If response.StatusCode = 200 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Looks up the stored notification for a gateway payment. For the CLOVER type it searches
        ''' by the device's merchant id for approved, unprocessed notifications updated since
        ''' fechaDesde, and takes the first match. For any other type it fetches the notification by
        ''' the payment id. A missing type, a status other than 200 or no match all return an empty
        ''' notificacion_pago and not Nothing.
        ''' </summary>
        Public Shared Function ConsultarEstadoPago(PagoTicJson As payperticJson, fechaDesde As DateTime) As notificacion_pago
            Dim client = New RestClient(vNotificacionURL)
            client.AddDefaultHeader("Authorization", String.Format("{0} {1}", "Bearer", vTokenApiNotificacion))
            Dim strURL As String = ""
            Dim request As RestRequest

            Dim dicParametros = New Dictionary(Of String, Object)
            Dim response As IRestResponse
            Dim pagoRes As New notificacion_pago
            If PagoTicJson.type IsNot Nothing Then
                If PagoTicJson.type.ToUpper = TIPO_PAGO_CLOVER Then
                    strURL = "/pagos/paypertic/search"
                    Dim deviceId = PagoTicJson.metadata.clover.merchant_id
                    dicParametros.Add("dispositivo", deviceId)
                    ' The search API takes the date down to the minute in "yyyy-MM-dd HH:mm", so
                    ' seconds in fechaDesde are dropped.
                    Dim fechaHoraDesdeFormateada = fechaDesde.ToString("yyyy-MM-dd HH:mm")
                    dicParametros.Add("updated_at", fechaHoraDesdeFormateada)
                    dicParametros.Add("estado", "approved")
                    dicParametros.Add("procesado", 0)
                Else
                    strURL = String.Format("/pagos/paypertic/{0}", PagoTicJson.id)
                End If
                request = New RestRequest(strURL, Method.GET)
                ' Only the CLOVER branch fills dicParametros, so the lookup by id goes out with no
                ' query string.
                If dicParametros.Any Then
                    For Each item In dicParametros
                        request.AddParameter(item.Key, item.Value, ParameterType.QueryString)
                    Next
                End If
                response = client.Execute(request)

                Dim PagoresLst As New List(Of notificacion_pago)
                If response.StatusCode = System.Net.HttpStatusCode.OK Then
                    If PagoTicJson.type.ToUpper = TIPO_PAGO_CLOVER Then
                        PagoresLst = JsonConvert.DeserializeObject(Of List(Of notificacion_pago))(response.Content)
                    Else
                        pagoRes = JsonConvert.DeserializeObject(Of notificacion_pago)(response.Content)
                    End If
                End If
                ' On the lookup by id PagoresLst stays an empty list, so pagoRes keeps the single
                ' deserialized record. The Nothing check covers a search whose body deserializes
                ' to Nothing.
                If PagoresLst IsNot Nothing Then
                    If PagoresLst.Any Then
                        pagoRes = PagoresLst.First
                    End If
                End If
            End If

            Return pagoRes
        End Function
        ''' <summary>
        ''' A general notification search. Device and state are sent only when not blank, and
        ''' updated_at is always sent, cut to the minute. procesado is left out when it has no value
        ''' and otherwise sent as 1 or 0. Any status other than 200 gives an empty list.
        ''' </summary>
        Public Shared Function GetPagosByFilter(fechaDesde As DateTime, Optional procesado As Boolean? = Nothing, Optional dispositivo As String = "", Optional estado As String = "") As List(Of notificacion_pago)
            Dim client = New RestClient(vNotificacionURL)
            client.AddDefaultHeader("Authorization", String.Format("{0} {1}", "Bearer", vTokenApiNotificacion))
            Dim strURL As String = ""
            Dim request As RestRequest

            Dim dicParametros = New Dictionary(Of String, Object)
            Dim response As IRestResponse

            strURL = "/pagos/paypertic/search"
            If Not String.IsNullOrWhiteSpace(dispositivo) Then
                dicParametros.Add("dispositivo", dispositivo)
            End If
            Dim fechaHoraDesdeFormateada = fechaDesde.ToString("yyyy-MM-dd HH:mm")
            dicParametros.Add("updated_at", fechaHoraDesdeFormateada)
            If Not String.IsNullOrWhiteSpace(estado) Then
                dicParametros.Add("estado", estado)
            End If
            If procesado.HasValue Then
                Dim procsdo As Integer = IIf(procesado.Value = True, 1, 0)
                dicParametros.Add("procesado", procsdo)
            End If

            request = New RestRequest(strURL, Method.GET)
            If dicParametros.Any Then
                For Each item In dicParametros
                    request.AddParameter(item.Key, item.Value, ParameterType.QueryString)
                Next
            End If
            response = client.Execute(request)

            Dim PagoresLst As New List(Of notificacion_pago)
            If response.StatusCode = System.Net.HttpStatusCode.OK Then
                PagoresLst = JsonConvert.DeserializeObject(Of List(Of notificacion_pago))(response.Content)
            End If


            Return PagoresLst
        End Function

        ''' <summary>
        ''' Creates a payment and returns the parsed gateway reply. On success the raw reply is also
        ''' registered with the notification API. On failure the result is an empty payperticJson,
        ''' and strErorr receives ArmarMensajeError's text, so callers must check either the text or
        ''' the returned object's fields.
        ''' </summary>
        Public Shared Function GenerarSolicitudPago(ByRef Pago As npPagosOnline, Optional ByRef strErorr As String = "") As payperticJson
            Dim paypertic As New paypertic
            Dim response As IRestResponse = paypertic.CrearPago(Pago)
            Dim pagoTicRes As New payperticJson
            If response.StatusCode = System.Net.HttpStatusCode.OK Then
                pagoTicRes = JsonConvert.DeserializeObject(Of payperticJson)(response.Content)
                paypertic.RegistrarSolicitudPago(response.Content)
            Else
                strErorr = paypertic.ArmarMensajeError(response)
            End If

            Return pagoTicRes
        End Function
        ''' <summary>
        ''' Returns True only when the payment form returned at least one notification and every one
        ''' of them is APROBADO. A rejection happens before any pago is changed. lstNotificacionPago
        ''' is assigned before any check, so even on False the caller receives the notifications and
        ''' can hand them to RealizarDevolucionPagoFactura.
        ''' </summary>
        Public Shared Function RealizarPagoDeFactura(ByRef Factura As modEntities.factura, ByRef PagoPagotic As modEntities.pago, ByRef lstNotificacionPago As List(Of notificacion_pago)) As Boolean
            lstNotificacionPago = GenerarPago(Factura, PagoPagotic.vImportePeso)
            If lstNotificacionPago IsNot Nothing AndAlso lstNotificacionPago.Any Then
                If lstNotificacionPago.Exists(Function(x) x.respuesta.vEstadoPago.ToUpper <> ESTADO_PAGO_APROBADO) Then
                    Return False
                End If
                Dim i As Integer = 0
                ' The first notification fills the pago passed in. Each later one goes into a
                ' Clone added to Factura.lst_Pago. With three approved notifications the given
                ' pago takes the first, and two clones are added. Each pago's importe is replaced
                ' by the gross amount the gateway reported, not the amount asked for.
                For Each notPago In lstNotificacionPago
                    Dim comprobantePagoDigital As modEntities.pago_digital = CargarComprobantePagoDigital(notPago.respuesta)
                    If i > 0 Then
                        Dim PagoPAgoTic2 As modEntities.pago = PagoPagotic.Clone
                        PagoPAgoTic2.PagoDigital = comprobantePagoDigital
                        PagoPAgoTic2.importe = comprobantePagoDigital.importe_bruto
                        Factura.lst_Pago.Add(PagoPAgoTic2)
                    Else
                        PagoPagotic.PagoDigital = comprobantePagoDigital
                        PagoPagotic.importe = comprobantePagoDigital.importe_bruto
                    End If
                    i = i + 1
                Next

                Return True
            Else
                Return False
            End If

        End Function
        ''' <summary>
        ''' Same flow as RealizarPagoDeFactura, applied to a receipt: rejection if any notification
        ''' is not APROBADO, and extra notifications become clones added to Recibo.lst_Pago.
        ''' </summary>
        Public Shared Function RealizarPagoDeRecibo(ByRef Recibo As modEntities.recibo, ByRef PagoPagotic As modEntities.pago, ByRef lstNotificacionPago As List(Of notificacion_pago)) As Boolean
            lstNotificacionPago = GenerarPago(Recibo, PagoPagotic.vImportePeso)
            If lstNotificacionPago IsNot Nothing AndAlso lstNotificacionPago.Any Then
                If lstNotificacionPago.Exists(Function(x) x.respuesta.vEstadoPago.ToUpper <> ESTADO_PAGO_APROBADO) Then
                    Return False
                End If
                Dim i As Integer = 0
                For Each notPago In lstNotificacionPago
                    Dim comprobantePagoDigital As modEntities.pago_digital = CargarComprobantePagoDigital(notPago.respuesta)
                    If i > 0 Then
                        Dim pago2 As modEntities.pago = PagoPagotic.Clone
                        pago2.PagoDigital = comprobantePagoDigital
                        pago2.importe = comprobantePagoDigital.importe_bruto
                        Recibo.lst_Pago.Add(pago2)
                    Else
                        PagoPagotic.PagoDigital = comprobantePagoDigital
                        PagoPagotic.importe = comprobantePagoDigital.importe_bruto
                    End If
                    i = i + 1
                Next

                Return True
            Else
                Return False
            End If

        End Function
        ''' <summary>
        ''' Opens FrmPagoPagotic modally and returns its Tag as the notification list. The method
        ''' blocks until the form closes, and when the form leaves Tag empty the callers receive
        ''' Nothing and report failure.
        ''' </summary>
        Public Shared Function GenerarPago(Fc As modEntities.factura, importePago As Decimal) As List(Of notificacion_pago)
            Dim pagoTicFrm = New FrmPagoPagotic(Fc, importePago)
            pagoTicFrm.ShowDialog()

            Return pagoTicFrm.Tag
        End Function
        Public Shared Function GenerarPago(Recibo As modEntities.recibo, importePago As Decimal) As List(Of notificacion_pago)
            Dim pagoTicFrm = New FrmPagoPagotic(Recibo, importePago)
            pagoTicFrm.ShowDialog()

            Return pagoTicFrm.Tag
        End Function

        ''' <summary>
        ''' Holds the gateway's token response, whose property names match the JSON keys of the
        ''' token endpoint, together with the base URLs and paths shared by all gateway requests.
        ''' </summary>
        Public Class jstoken
            ''' <summary>
            ''' The three base URLs are read from application settings once, when the class is first
            ''' used. Changes made to the settings afterwards are not picked up.
            ''' </summary>
            Private Shared _vPrefijoUrlToken As String = My.Settings.modWebServices_paypertic_UrlToken
            Private Shared _vPrefijoUrl As String = My.Settings.modWebServices_paypertic_Url
            Private Shared _vPrefijoRetiroUrl As String = My.Settings.modWebServices_paypertic_UrlRetiros
            Private Shared _vUrlApiToken As String = "/auth/realms/entidades/protocol/openid-connect/token"

            Public Property access_token As String
            Public Property expires_in As Integer
            Public Property token_type As String
            Public Property scope As String
            Public Property refresh_token As String
            Public Shared ReadOnly Property vPrefijoUrlToken As String
                Get
                    Return _vPrefijoUrlToken
                End Get
            End Property
            Public Shared ReadOnly Property vPrefijoUrl As String
                Get
                    Return _vPrefijoUrl
                End Get
            End Property
            Public Shared ReadOnly Property vPrefijoRetiroUrl As String
                Get
                    Return _vPrefijoRetiroUrl
                End Get
            End Property
            Public Shared ReadOnly Property vUrlApiToken As String
                Get
                    Return _vUrlApiToken
                End Get
            End Property

            ''' <summary>
            ''' Runs an OAuth password grant against the token endpoint, sending client and user
            ''' credentials as form fields.
            ''' </summary>
            Public Shared Function Login() As jstoken
                Dim client = New RestClient(vPrefijoUrlToken)
                ' The Tls12 setting applies to the whole process from this point on, not only to
                ' this request.
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                Dim request = New RestRequest(vUrlApiToken, Method.POST)
                request.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                request.AddParameter("grant_type", "password")
                request.AddParameter("client_id", paypertic.vCliente_id)
                request.AddParameter("client_secret", paypertic.vCliente_secret)
                request.AddParameter("username", paypertic.vUsermane)
                request.AddParameter("password", paypertic.vUserPass)

                Dim response As IRestResponse = client.Execute(request)

                ' The status code is not checked. Whatever body comes back is deserialized and
                ' handed to the Token getter. No body gives an empty token, so the call that reads
                ' it is refused and reports that.
                Dim JsonToken = JsonConvert.DeserializeObject(Of jstoken)(response.Content)
                Return If(JsonToken, New jstoken)

            End Function
            ''' <summary>
            ''' The payments path is read through modEntities.parametro.GetValor under the PAYPERTIC
            ''' group, with "/pagos" passed alongside the name. ObtenerPago, CancelarPago and
            ''' DevolverPago append "/{id}", "/cancelar/{id}" and "/devolucion/{id}" to it.
            ''' </summary>
            Public Shared ReadOnly Property vUrlApiPago As String
                Get
                    Return modEntities.parametro.GetValor(
                    "URL API PAGO", "/pagos", "Prefijo de la direccion URL del servicio web.", Acceso.Lectura, "PAYPERTIC")
                End Get
            End Property
            ''' <summary>
            ''' The subscriptions path, read the same way. PagoAdhesion appends
            ''' "/adhesion/{id}/pago" to it.
            ''' </summary>
            Public Shared ReadOnly Property vUrlApiSuscripcion As String
                Get
                    Return modEntities.parametro.GetValor(
                    "URL API SUSCRIPCION", "/suscripciones", "Prefijo de la direccion URL del servicio web.", Acceso.Lectura, "PAYPERTIC")
                End Get
            End Property
            ''' <summary>
            ''' Sent as notification_url by the subscription and adhesion requests. CrearPago uses
            ''' vUrlNofificacionCompleta instead.
            ''' </summary>
            Public Shared ReadOnly Property vNotificationURL As String
                Get
                    Return modEntities.parametro.GetValor(
                   "URL NOTIFICATION",
                   "https://www.zentanix.com.ar/paypertic.php",
                   "URL a la cual se estarán enviado las notificaciones del pago",
                   Acceso.Lectura,
                   "PAYPERTIC")

                End Get
            End Property
            Public Class pay_pago
                Public Property currency_id As String
                Public Property external_transaction_id As String
                Public Property due_date As DateTime
                Public Property last_due_date As DateTime
                Public Property details As Object
            End Class
        End Class

        ''' <summary>
        ''' One stored notification as the notification API returns it. respuesta holds the full
        ''' gateway payment, which CargarComprobantePagoDigital reads, and id is the notification's
        ''' own key, which UpdateStatusPocesado uses.
        ''' </summary>
        Public Class notificacion_pago
            Public Property id As Integer
            Public Property plataforma As String
            Public Property respuesta As payperticJson
            Public Property cliente As String
            Public Property dispositivo As String
            Public Property estado As String
            Public Property procesado As Boolean?
            Public Property updated_at As DateTime
        End Class

        ''' <summary>
        ''' The shape of a gateway error body, parsed by ArmarMensajeError.
        ''' </summary>
        Public Class code_error_paypertic
            Public Property code As String
            Public Property message As String
            Public Property extended_code As String

            '{"code":"PAY-004","message":"Pay operation forbidden","extended_code":null}
        End Class

        ''' <summary>
        ''' Asks the user for a reason, then cancels the payment. Closing the dialog without OK
        ''' returns False and sends no request. True requires a 200 reply.
        ''' </summary>
        Public Shared Function SolicitarCancelacionPago(pagoTicJson As payperticJson) As Boolean
            Dim pagoTic As New paypertic
            Dim pFrm = New modFunciones.FrmIngresar("Ingrese el motivo por el cual desea cancelar el pago.", "Motivo", "", "S"c, 0, True, True)
            ' TopMost keeps the reason dialog above the payment form that may still be open.
            pFrm.TopMost = True
            If pFrm.ShowDialog() = DialogResult.OK Then
                Dim MotivoCancelacion As String = pFrm.Tag
                Dim RespCancelar As IRestResponse = pagoTic.CancelarPago(pagoTicJson.id, MotivoCancelacion)
                If RespCancelar.StatusCode = System.Net.HttpStatusCode.OK Then
                    Return True
                End If

            End If
            Return False
        End Function

        ''' <summary>
        ''' Does not refund anything itself. For VENTA invoices it sets each notification back to
        ''' unprocessed and tells the user which payments to refund, one line each, with the first
        ''' detail's amount as currency and LINK for ONLINE payments or CLOVER otherwise. Other
        ''' invoice types, or an empty list, show nothing.
        ''' </summary>
        Public Shared Sub RealizarDevolucionPagoFactura(ByRef Factura As modEntities.factura, ByRef lstNotificacionPagoTic As List(Of notificacion_pago))
            Dim StrPago As String = ""
            If Factura.tipo_factura = "VENTA" Then
                If lstNotificacionPagoTic IsNot Nothing AndAlso lstNotificacionPagoTic.Any Then
                    For Each Pago In lstNotificacionPagoTic
                        StrPago &= String.Format("Pago por {0} realizado por", String.Format("{0:C2}", Pago.respuesta.details(0).amount))
                        If Pago.respuesta.type.ToUpper = TIPO_PAGO_ONLINE Then
                            StrPago &= " LINK"
                        Else
                            StrPago &= " CLOVER"
                        End If
                        StrPago &= String.Format("{0}", Chr(13) & Chr(10))
                        ' The result of UpdateStatusPocesado is not checked here, so a failed
                        ' reset still appears in the message.
                        UpdateStatusPocesado(Pago.id, 0)
                    Next
                End If

            End If

            If Not String.IsNullOrWhiteSpace(StrPago) Then
                MessageBox.Show("Ocurrio un Error al guardar la factura. " &
                                     "Puede intentarlo nuevamente o " &
                                     String.Format("realizar la devolución del Pago:{0}{1}",
                                     Chr(13) & Chr(10), StrPago), "Error Al Guardar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Sub

        ''' <summary>
        ''' Receipt version of the refund notice. It runs for every receipt, has no type check, and
        ''' clears Recibo.lst_Pago when there are notifications, which drops both the original pago
        ''' and any clones added by RealizarPagoDeRecibo.
        ''' </summary>
        Public Shared Sub RealizarDevolucionPagoRecibo(ByRef Recibo As modEntities.recibo, ByRef lstNotificacionPagoTic As List(Of notificacion_pago))
            Dim StrPago As String = ""
            If lstNotificacionPagoTic IsNot Nothing AndAlso lstNotificacionPagoTic.Any Then
                For Each Pago In lstNotificacionPagoTic
                    StrPago &= String.Format("Pago por {0} realizado por", String.Format("{0:C2}", Pago.respuesta.details(0).amount))
                    If Pago.respuesta.type.ToUpper = TIPO_PAGO_ONLINE Then
                        StrPago &= " LINK"
                    Else
                        StrPago &= " CLOVER"
                    End If
                    StrPago &= String.Format("{0}", Chr(13) & Chr(10))
                    UpdateStatusPocesado(Pago.id, 0)
                Next

                Recibo.lst_Pago = Nothing
            End If

            If Not String.IsNullOrWhiteSpace(StrPago) Then
                MessageBox.Show("Ocurrio un Error al guardar la factura. " &
                                     "Puede intentarlo nuevamente o " &
                                     String.Format("realizar la devolución del pago:{0}{1}",
                                     Chr(13) & Chr(10), StrPago), "Error Al Guardar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Sub
        ''' <summary>
        ''' Requests an online refund with a fixed reason text. On any status other than 200 the
        ''' error text is appended to strError, not assigned, so messages from several calls build
        ''' up in one string.
        ''' </summary>
        Public Shared Function SolicitarDevolucionPago(pagoTicJson As payperticJson, Optional ByRef strError As String = "") As Boolean
            Dim pagoTic As New paypertic
            Dim RespDevolver As IRestResponse = pagoTic.DevolverPago(pagoTicJson.id, "No se pudo realizar la operación")
            If RespDevolver.StatusCode = System.Net.HttpStatusCode.OK Then
                Return True
            Else
                strError &= pagoTic.ArmarMensajeError(RespDevolver)
            End If
            Return False

        End Function

        ''' <summary>
        ''' Turns a failed response into text. A JSON error body gives three lines: code, message
        ''' and extended_code. An empty body, a body that is not JSON or a body that parses to
        ''' Nothing leaves only the status enum name, such as "code: Forbidden", because the
        ''' resulting exception is caught.
        ''' </summary>
        Public Function ArmarMensajeError(resp As IRestResponse) As String
            Dim pErr As code_error_paypertic
            Try
                If Not String.IsNullOrWhiteSpace(resp.Content) Then
                    pErr = JsonConvert.DeserializeObject(Of code_error_paypertic)(resp.Content)
                    Return String.Format("code: {0}{1}message: {2}{3}extended_code: {4}",
                                         pErr.code, vbCrLf, pErr.message, vbCrLf, pErr.extended_code)
                Else
                    Return String.Format("code: {0}", resp.StatusCode)
                End If
            Catch ex As Exception
                Return String.Format("code: {0}", resp.StatusCode)
            End Try

        End Function

        ''' <summary>
        ''' Builds the local payment record from a gateway payment. Gross amount and commission come
        ''' from the first detail and the first fee detail only, the payment date is the session's
        ''' current date and not the gateway's, and the coupon number is the gateway id. The whole
        ''' response is kept as JSON.
        ''' </summary>
        Public Shared Function CargarComprobantePagoDigital(pagoTicJsonRes As payperticJson) As modEntities.pago_digital
            Dim pagoDigital As New modEntities.pago_digital
            If pagoTicJsonRes.details.Any Then
                pagoDigital.importe_bruto = pagoTicJsonRes.details(0).amount
            End If

            If pagoTicJsonRes.fee_details.Any Then
                pagoDigital.importe_comision = pagoTicJsonRes.fee_details(0).amount
            End If

            pagoDigital.fecha_pago = modEntities.ClsVariablesSesion.Instancia.FechaHoy
            pagoDigital.nro_cupon = pagoTicJsonRes.id
            pagoDigital.json = JsonConvert.SerializeObject(pagoTicJsonRes)

            Return pagoDigital
        End Function


        ''' <summary>
        ''' Decimal.ToString without a format uses no group separators, so swapping the comma for a
        ''' dot is enough to produce dot-decimal text under a comma culture.
        ''' </summary>
        Private Function DecToString(Valor As Decimal) As String
            Return Valor.ToString.Replace(",", ".")
        End Function

        ''' <summary>
        ''' Lists this collector's withdrawal batches one page at a time, newest first, filtered to
        ''' start dates between the first second of Desde and the last second of Hasta. A status
        ''' other than 200 returns an empty lotesJson.
        ''' </summary>
        Public Function RetirosLotes(Desde As DateTime, Hasta As DateTime, Optional Pagina As Integer = 1) As lotesJson
            Dim client = New RestClient(jstoken.vPrefijoRetiroUrl)
            client.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))


            Dim strURL As String = ""
            Dim dicParametros = New Dictionary(Of String, Object)
            strURL = "/lotes/"
            Dim request As New RestRequest(strURL, Method.GET)
            request.AddParameter("filters[0][field]", "collector_id", ParameterType.QueryString)
            request.AddParameter("filters[0][value]", vCollectorID, ParameterType.QueryString)
            request.AddParameter("filters[0][operation]", "EQUAL", ParameterType.QueryString)
            request.AddParameter("page", String.Format("{0}", Pagina), ParameterType.QueryString)
            request.AddParameter("sorts[0]creation_date", "descending", ParameterType.QueryString)
            request.AddParameter("filters[1][field]", "start_date", ParameterType.QueryString)
            ' Only the date parts of Desde and Hasta are used. The times are fixed to 000000 and
            ' 235959 with a constant -0300 offset, whatever the machine's time zone.
            request.AddParameter("filters[1][value]", String.Format("{0}T000000-0300", Desde.ToString("yyyyMMdd")), ParameterType.QueryString)
            request.AddParameter("filters[1][operation]", "GREATER_THAN_OR_EQUAL_TO", ParameterType.QueryString)
            request.AddParameter("filters[2][field]", "start_date", ParameterType.QueryString)
            request.AddParameter("filters[2][value]", String.Format("{0}T235959-0300", Hasta.ToString("yyyyMMdd")), ParameterType.QueryString)
            request.AddParameter("filters[2][operation]", "LESS_THAN_OR_EQUAL_TO", ParameterType.QueryString)
            Dim responseLot As IRestResponse = client.Execute(request)
            Dim lotes As New lotesJson
            If responseLot.StatusCode = System.Net.HttpStatusCode.OK Then
                lotes = JsonConvert.DeserializeObject(Of lotesJson)(responseLot.Content)
            End If


            Return lotes

        End Function
        ''' <summary>
        ''' Asks for a batch to be paid out to a CBU, with the body
        ''' {"destination":{"type":"cbu","value":…}}. Both 200 and 202 count as success. Any other
        ''' status appends the raw response body to strError and returns False. The lote passed
        ''' ByRef is only read.
        ''' </summary>
        Public Function SolicitarRetiroLote(ByRef lote As lotesJson.Row, cbuDestino As String, Optional ByRef strError As String = "") As Boolean
            Dim client = New RestClient(jstoken.vPrefijoRetiroUrl)
            client.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))
            Dim strURL As String
            Dim dicParametros = New Dictionary(Of String, Object)
            Dim Det = New Dictionary(Of String, String)
            strURL = String.Format("/lotes/retiros/{0}", lote.id)
            Dim request As New RestRequest(strURL, Method.POST)
            Det.Add("type", "cbu")
            Det.Add("value", cbuDestino)

            dicParametros.Add("destination", Det)

            Dim json = JsonConvert.SerializeObject(dicParametros)
            request.AddParameter("application/json; charset=utf-8", json, ParameterType.RequestBody)
            Dim responseLot As IRestResponse = client.Execute(request)
            Select Case responseLot.StatusCode
                Case Net.HttpStatusCode.OK, Net.HttpStatusCode.Accepted
                    Return True
                Case Else
                    strError &= responseLot.Content
                    Return False
            End Select

        End Function

        ''' <summary>
        ''' Returns the raw body of the total-to-withdraw calculation whatever the status. The
        ''' status only decides which word goes to the debug output, so callers must tell an amount
        ''' from an error body themselves.
        ''' </summary>
        Public Function GetMontoARetirar(ByRef lote As lotesJson.Row) As String
            Dim client = New RestClient(jstoken.vPrefijoRetiroUrl)
            client.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))
            Dim strURL As String = String.Format("/lotes/retiros/calcular-total/{0}", lote.id)
            Dim request As New RestRequest(strURL, Method.GET)
            Dim responseLot As IRestResponse = client.Execute(request)
            Select Case responseLot.StatusCode
                Case Net.HttpStatusCode.OK : Debug.Print("Bien")
                Case Else : Debug.Print("Mal")
            End Select

            Return responseLot.Content
        End Function

        ''' <summary>
        ''' Downloads a batch's text file and returns it, or an empty string on any status other
        ''' than 200. An empty file and a failed download therefore look the same.
        ''' </summary>
        Public Function DescargaTxtLotes(LoteID As String) As String
            Dim client = New RestClient(jstoken.vPrefijoRetiroUrl)
            client.AddDefaultHeader("Authorization", String.Format("{0} {1}", Token.token_type, Token.access_token))


            Dim strURL As String = ""
            Dim dicParametros = New Dictionary(Of String, Object)
            strURL = String.Format("/lotes/{0}/descargar/txt", LoteID)
            Dim request As New RestRequest(strURL, Method.GET)
            Dim responseLot As IRestResponse = client.Execute(request)
            Dim txtLote As String = ""
            If responseLot.StatusCode = System.Net.HttpStatusCode.OK Then
                txtLote = responseLot.Content
            End If


            Return txtLote

        End Function
        ''' <summary>
        ''' Builds a placeholder Clover id for a point of sale from its company name and id. The
        ''' name is cleaned by SinCaracteresEspeciales and its spaces are removed. If the cleaned
        ''' name is "Mi Empresa" and the id is 7, the result is "DEFECTO-MiEmpresa-7".
        ''' </summary>
        Public Shared Function GenerarCloverIdFicticio(PtoVta As modEntities.pto_vta)
            Dim nombre As String = modFunciones.FuncUtiles.SinCaracteresEspeciales(PtoVta.Sucursal.v_EmpresaNombre)
            nombre = nombre.Replace(" ", "")
            Return String.Format("DEFECTO-{0}-{1}", nombre, PtoVta.id)
        End Function
    End Class
End Namespace
