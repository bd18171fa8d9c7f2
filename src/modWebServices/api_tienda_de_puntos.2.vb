' Wraps the points-store REST API with RestSharp: request bodies are serialized with Newtonsoft
' and replies are turned into the model classes of tienda_de_puntos_json. Every call goes through
' ClientRest, which is built lazily and takes the base URL and the x-api-key header from
' configuration the first time it is read. There are two error styles. EnviarPuntosViaEmail,
' CrearQR and AsignarPuntosQRActivo throw through ManejrarErrorResponse on an unexpected status,
' while AsignacionDirectaPuntos, ValidarCanje, ObtenerDatosCanjes and BuscarCliente catch every
' exception and report failure in a Success/Status/Message object. SumarPuntos and QuitarPuntos
' build their request with GetRequestAsigancionDirectaPuntos, and QuitarPuntos first looks the
' client up through BuscarCliente.
Imports Newtonsoft.Json
Imports RestSharp
Imports tienda_de_puntos_json
Imports System.Net

Namespace modWebServices
''' <summary>
''' Each instance keeps its own RestClient and ClientResponse, and no member is Shared.
''' </summary>
Public Class api_tienda_de_puntos

#Region "Configuración"

    ''' <summary>
    ''' TOKEN DE TIENDA DE PUNTOS
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property apiKey As String
        Get
            ' The getter reads configuration on every access, so VerificarConfiguracion sees the
            ' current value, but a ClientRest that is already built keeps the key it was created
            ' with.
            Return modEntities.cfg_Configuracion.Param_TOKEN_TIENDA_DE_PUNTOS
        End Get
    End Property

    ''' <summary>
    ''' LINK DE TIENDA DE PUNTOS
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property baseUrl As String
        Get
            ' The URL is read on every access in the same way as apiKey, but it is fixed into the
            ' RestClient only when ClientRest first creates it.
            Return modEntities.cfg_Configuracion.Param_URL_API_TIEDA_DE_PUNTOS
        End Get
    End Property

    Private Property _clientRest As RestSharp.RestClient
    Public Property ClientRest As RestSharp.RestClient
        Get
            ' The client is built once per instance on the first read, and later reads reuse it.
            ' Configuration changes made after that point reach requests only if the setter
            ' replaces the client or is given Nothing.
            If _clientRest Is Nothing Then

                _clientRest = New RestClient(baseUrl)

                ' The key is sent as the x-api-key header on every request this client executes.
                _clientRest.AddDefaultHeader("x-api-key", apiKey)
                _clientRest.AddDefaultHeader("Content-Type", "application/json")
                Return _clientRest
            Else
                Return _clientRest
            End If
        End Get
        Set(value As RestSharp.RestClient)
            ' A client assigned here is used as it is, because the default headers are added only
            ' when the getter creates a client. Assigning Nothing makes the next read build a new
            ' client from the current configuration.
            _clientRest = value
        End Set
    End Property

#End Region

#Region "Response"

    Private Property _ClientResponse As ClientInfo
    Public Property ClientResponse As tienda_de_puntos_json.ClientInfo
        Get
            ' Creates an empty ClientInfo on first read, so the getter never returns Nothing.
            ' After the setter is given Nothing, the next read creates a new instance.
            If _ClientResponse Is Nothing Then
                _ClientResponse = New ClientInfo
            End If
            Return _ClientResponse
        End Get
        Set(value As tienda_de_puntos_json.ClientInfo)
            _ClientResponse = value
        End Set
    End Property

#End Region

#Region "Enviar Puntos Via Email"

    ''' <summary>
    ''' Envía puntos mediante correo electrónico (Ir a Etiqueta QR)
    ''' </summary>
    Public Function EnviarPuntosViaEmail(email As String, amount As Decimal) As Boolean

        Try

            ' An ArgumentException is caught by the Catch below like any other error, so callers
            ' get a plain Exception whose InnerException is the ArgumentException.
            If String.IsNullOrWhiteSpace(email) Then Throw New ArgumentException("El email es requerido", "email")
            If amount <= 0 Then Throw New ArgumentException("El monto debe ser mayor a cero", "amount")

            ' Uses the same path and verb as CrearQR; only the body differs, carrying Email
            ' instead of Description.
            Dim request As New RestRequest("/external/tags", Method.POST)

            Dim body As New EnviarPuntosEmailRequest With {
                .Email = email,
                .Amount = amount
            }

            ' JSON keys follow the property names declared in EnviarPuntosEmailRequest, so the
            ' body is Email plus Amount.
            Dim jsonData As String = JsonConvert.SerializeObject(body)
            request.AddParameter("application/json", jsonData, ParameterType.RequestBody)

            Dim response As IRestResponse = ClientRest.Execute(request)


            ' Only 201 Created counts as success, and any other status, including 200, goes to
            ' ManejrarErrorResponse.
            If response.StatusCode = HttpStatusCode.Created Then
                Return True
            Else
                ' ManejrarErrorResponse throws on every path, so a rejected request reaches the
                ' caller as the wrapping Exception from the Catch, with the ApiException as its
                ' InnerException.
                ManejrarErrorResponse(response)
                Return False
            End If

        Catch ex As Exception
            ' Every exception is wrapped here, including ApiException, so callers must read
            ' InnerException to get StatusCode or ValidationErrors.
            Throw New Exception($"Error al enviar puntos vía email: {ex.Message}", ex)
        End Try

    End Function

#End Region

#Region "Asignar Puntos Etiqueta QR"

    ''' <summary>
    ''' Asignación Directa de Puntos
    ''' </summary>
    Public Function AsignacionDirectaPuntos(request As AsignacionDirectaPuntosRequest) As AsignacionDirectaPuntosResponse
        Try

            ' Unlike the email and QR methods, this method returns input problems as Status 400
            ' results instead of throwing them.
            If request Is Nothing Then
                Return New AsignacionDirectaPuntosResponse With {
                    .Success = False,
                    .Status = 400,
                    .Message = "El request de asignación directa no puede ser nulo"
                }
            End If

            Dim mensajeError As String = ""
            ' The Boolean result is ignored, and a failure is detected from the message that the
            ' ByRef argument fills.
            ValidarAsignacionDirecta(request, mensajeError)

            If Not String.IsNullOrWhiteSpace(mensajeError) Then
                Return New AsignacionDirectaPuntosResponse With {
                    .Success = False,
                    .Status = 400,
                    .Message = mensajeError
                }
            End If

            Dim restRequest As New RestRequest("/external/tags/add", Method.POST)

            ' The whole request is serialized, so the JSON keys are type, client, amount,
            ' externalId, reason and extraData, and client fields left unset are sent as null.
            Dim jsonData As String = JsonConvert.SerializeObject(request)
            restRequest.AddParameter("application/json", jsonData, ParameterType.RequestBody)

            Dim response As IRestResponse = ClientRest.Execute(restRequest)

            ' On a 201 the result's Success comes from the body and not from the status. A body
            ' without a success field gives Success False, and SumarPuntos then reports failure.
            If response.StatusCode = HttpStatusCode.Created Then
                ' Éxito - Deserializar respuesta
                Dim successResponse = JsonConvert.DeserializeObject(Of AsignacionDirectaPuntosResponse)(response.Content)
                Return successResponse
            Else
                ' Error - Manejar respuesta de error
                Dim errorResponse As ErrorResponse = Nothing
                ' The status and message start from the HTTP status and reason phrase, and the
                ' parsed body may then replace them.
                Dim statusCode As Integer = CType(response.StatusCode, Integer)
                Dim statusDescription As String = response.StatusDescription

                ' Intentar parsear el contenido como ErrorResponse
                errorResponse = JsonConvert.DeserializeObject(Of ErrorResponse)(response.Content)

                ' This runs only when the body parsed; content that is not JSON makes the
                ' deserialization throw and ends in the Status 500 result. Example: HTTP 422 with
                ' a body whose message is X and whose statusCode is absent gives Status 422 and
                ' Message "Error al asignar puntos: X".
                If errorResponse IsNot Nothing Then
                    ' ErrorResponse.StatusCode is a String, so this comparison and assignment rely
                    ' on VB's implicit numeric conversion, and a body status other than 0 replaces
                    ' the HTTP code.
                    If errorResponse.StatusCode <> 0 Then statusCode = errorResponse.StatusCode
                    If Not String.IsNullOrWhiteSpace(errorResponse.Message) Then statusDescription = errorResponse.Message
                End If

                Return New AsignacionDirectaPuntosResponse With {
                    .Success = False,
                    .Status = statusCode,
                    .Message = $"Error al asignar puntos: {statusDescription}"
                }
            End If

        Catch ex As Exception
            ' Any exception, including a network or JSON failure, becomes Status 500 carrying the
            ' exception message.
            Return New AsignacionDirectaPuntosResponse With {
                .Success = False,
                .Status = 500,
                .Message = $"Error en asignación directa de puntos: {ex.Message}"
            }
        End Try

    End Function

    ''' <summary>
    ''' Adds points through a request of type integration-add and reduces the outcome to True or
    ''' False. On failure the validation or server message is copied to strError.
    ''' </summary>
    Public Function SumarPuntos(monto As Decimal, email As String, externalId As String, Optional reason As String = "", Optional extraData As String = "", Optional ByRef strError As String = "") As Boolean

        Dim request = GetRequestAsigancionDirectaPuntos("integration-add", monto, email, externalId, reason, extraData)
        Dim resp = AsignacionDirectaPuntos(request)

        If resp.Success Then Return True
        strError = resp.Message
        Return False
    End Function

    Public Function QuitarPuntos(monto As Decimal, email As String, externalId As String, Optional reason As String = "", Optional extraData As String = "", Optional ByRef strError As String = "") As Boolean

        ' A subtraction first needs the client to be found by email. A blank email returns False
        ' without setting strError, and a failed lookup passes its message through.
        If String.IsNullOrWhiteSpace(email) = False Then
            Dim resp0 = Me.BuscarCliente(email)
            If resp0.Success = False Then
                strError = resp0.Message
                Return False
            End If
        Else
            Return False
        End If

        ' The request has type integration-sub, and the rest matches SumarPuntos.
        Dim request = GetRequestAsigancionDirectaPuntos("integration-sub", monto, email, externalId, reason, extraData)
        Dim resp = AsignacionDirectaPuntos(request)

        If resp.Success Then Return True
        strError = resp.Message
        Return False
    End Function

    ''' <summary>
    ''' Only Email is set on the client, so ValidarAsignacionDirecta needs a non-blank email for
    ''' these requests. monto is passed on unchanged with no sign or range check.
    ''' </summary>
    Public Function GetRequestAsigancionDirectaPuntos(Tipo As String, monto As Decimal, email As String, externalId As String, Optional reason As String = "", Optional extraData As String = "") As AsignacionDirectaPuntosRequest

        Dim req = New AsignacionDirectaPuntosRequest With {
            .Type = Tipo,
            .Client = New ClienteInfo With {
                .Email = email,
                .Dni = Nothing,
                .FirstName = Nothing,
                .LastName = Nothing,
                .Phone = Nothing
            },
            .Amount = monto,
            .ExternalId = externalId,
            .Reason = reason,
            .ExtraData = extraData
        }

        Return req
    End Function

    ''' <summary>
    ''' Validar Asignacion Directa
    ''' </summary>
    Private Function ValidarAsignacionDirecta(request As AsignacionDirectaPuntosRequest,
                                              Optional ByRef strError As String = "") As Boolean

        ' Checks run in order on Type, ExternalId and then the client's identity. The first
        ' failure sets strError and stops the checks, and Amount is never checked.
        If String.IsNullOrWhiteSpace(request.Type) Then
            strError = "El tipo es requerido"
            Return False
        End If

        If String.IsNullOrWhiteSpace(request.ExternalId) Then
            strError = "El ID externo es requerido"
            Return False
        End If
        ' A Nothing client passes validation, while a client that is present needs either an email
        ' or a DNI.
        If request.Client IsNot Nothing Then
            If String.IsNullOrWhiteSpace(request.Client.Email) AndAlso
               String.IsNullOrWhiteSpace(request.Client.Dni) Then
                strError = "Se debe proporcionar al menos email o DNI del cliente"
                Return False
            End If
        End If

        Return True
    End Function

#End Region

#Region "Crear QR"

    ''' <summary>
    ''' Crea un nuevo Qr
    ''' </summary>  
    Public Function CrearQR(description As String, amount As Decimal) As CrearQRResponse
        Try

            If String.IsNullOrWhiteSpace(description) Then Throw New ArgumentException("La descripción es requerida", "description")
            If amount <= 0 Then Throw New ArgumentException("El monto debe ser mayor a cero", "amount")

            Dim request As New RestRequest("/external/tags", Method.POST)

            Dim body As New CrearQRRequest With {
                .Description = description,
                .Amount = amount
            }

            Dim jsonData As String = JsonConvert.SerializeObject(body)
            request.AddParameter("application/json", jsonData, ParameterType.RequestBody)

            Dim response As IRestResponse = ClientRest.Execute(request)

            ' A 201 body is deserialized into CrearQRResponse, which carries qrId, qrContent and
            ' qrBase64.
            If response.StatusCode = HttpStatusCode.Created Then
                Return JsonConvert.DeserializeObject(Of CrearQRResponse)(response.Content)

            Else
                ' ManejrarErrorResponse throws, so a reply other than 201 reaches the caller as
                ' the wrapping Exception from the Catch instead of as Nothing.
                ManejrarErrorResponse(response)
                Return Nothing
            End If

        Catch ex As Exception
            Throw New Exception($"Error al crear QR: {ex.Message}", ex)
        End Try

    End Function

#End Region

#Region "Asignar Puntos QR ACTIVO"

    '''<summary>
    ''' Asigna puntos a un QR activo que está delegado al usuario
    ''' </summary>
    Public Function AsignarPuntosQRActivo(qrId As String, amount As Decimal) As Boolean

        Try

            If String.IsNullOrWhiteSpace(qrId) Then Throw New ArgumentException("El ID del QR es requerido", "qrId")
            If amount <= 0 Then Throw New ArgumentException("El monto debe ser mayor a cero", "amount")

            ' qrId is placed in the path exactly as given. Success here is 200 OK, not the 201
            ' that the POST calls expect.
            Dim request As New RestRequest($"/external/tags/{qrId}", Method.PUT)

            Dim body As New AsignarPuntosQRRequest With {
                .Amount = amount
            }

            Dim jsonData As String = JsonConvert.SerializeObject(body)
            request.AddParameter("application/json", jsonData, ParameterType.RequestBody)

            Dim response As IRestResponse = ClientRest.Execute(request)

            If response.StatusCode = HttpStatusCode.OK Then
                Return True

            Else
                ManejrarErrorResponse(response)
                Return False
            End If

        Catch ex As Exception
            Throw New Exception($"Error al asignar puntos a QR activo: {ex.Message}", ex)
        End Try

    End Function

#End Region

#Region "Validar Canje"

    ''' <summary>
    ''' Valida un código de canje o un ID de QR para determinar los puntos disponibles
    ''' </summary>
    Public Function ValidarCanje(code As String) As ValidarCanjeResponse

        Try
            Dim response As New ValidarCanjeResponse
            Dim mensajeError As String = ""
            ' Configuration is checked before the input, so a missing key or URL is reported even
            ' when code is blank. Both of these failures use Status 500.
            VerificarConfiguracion(mensajeError)
            If Not String.IsNullOrWhiteSpace(mensajeError) Then
                response = New ValidarCanjeResponse With {
                    .Success = False,
                    .Status = 500,
                    .Canje = Nothing,
                    .Message = mensajeError
                }
                Return response
            End If

            ' Validar parámetros de entrada
            If String.IsNullOrWhiteSpace(code) Then
                response = New ValidarCanjeResponse With {
                    .Success = False,
                    .Status = 500,
                    .Canje = Nothing,
                    .Message = "El código de canje es requerido"
                }
                Return response
            End If

            ' Crear request POST
            Dim request As New RestRequest($"/external/purchase/redeem/{code}", Method.POST)
            ' Ejecutar request
            Dim responseServer As IRestResponse = ClientRest.Execute(request)

            ' Procesar respuesta
            If responseServer.StatusCode = HttpStatusCode.OK Then
                ' A 200 body is returned exactly as deserialized, so Success and Status are
                ' whatever the body contains.
                Return JsonConvert.DeserializeObject(Of ValidarCanjeResponse)(responseServer.Content)

            Else
                ' Manejar respuesta de error
                If Not String.IsNullOrWhiteSpace(responseServer.Content) Then
                    ' An error body is parsed with the same ValidarCanjeResponse shape. Content
                    ' that is not JSON throws, and the Catch turns it into the Status 500 result.
                    response = JsonConvert.DeserializeObject(Of ValidarCanjeResponse)(responseServer.Content)

                Else
                    response = New ValidarCanjeResponse With {
                       .Success = False,
                       .Status = 500,
                       .Canje = Nothing,
                       .Message = "Error al validar canje"
                   }
                End If
            End If

            Return response

        Catch ex As Exception
            Return New ValidarCanjeResponse With {
                .Success = False,
                .Status = 500,
                .Canje = Nothing,
                .Message = $"Error al validar canje: {ex.Message}"
            }
        End Try

    End Function

#End Region

#Region "Obtener Datos Canjes"

    ''' <summary>
    ''' Searches for one redemption by id among those listed from desde up to the session's
    ''' FechaHoy, using the paging defaults of ObtenerDatosCanjes. Only the first page is searched,
    ''' at most 15 items ordered DESC.
    ''' </summary>
    Public Function ObtenerCanjeById(idCanje As Integer, desde As Date) As ObtenerCanjesResponse
        Dim resltados = ObtenerDatosCanjes(desde, modEntities.ClsVariablesSesion.Instancia.FechaHoy)

        ' A failed fetch is returned unchanged, and so is a successful one whose Data is Nothing.
        If (resltados.Success AndAlso resltados.Data IsNot Nothing) Then

            Dim resultado = resltados.Data.FirstOrDefault(Function(c) c.Id = idCanje)

            If resultado IsNot Nothing Then
                Return New ObtenerCanjesResponse With {
                    .Success = True,
                    .Status = 200,
                    .Data = New List(Of CanjeItem) From {resultado},
                    .Message = "Canje encontrado"
                }
            End If

            ' The listing succeeded but contained no such id, so the result is Status 404.
            Return New ObtenerCanjesResponse With {
                    .Success = False,
                    .Status = 404,
                    .Data = Nothing,
                    .Message = "Canje no encontrado"
                }
        End If

        Return resltados

    End Function

    ''' <summary>
    ''' Obtiene los datos completos de canjes realizados en un período específico
    ''' </summary>
    Public Function ObtenerDatosCanjes(startDate As Date, endDate As Date,
                                           Optional page As Integer = 1,
                                           Optional perPage As Integer = 15,
                                           Optional limit As Integer = 15,
                                           Optional orderBy As String = "DESC") As ObtenerCanjesResponse

        Try
            Dim request As New RestRequest("/external/purchase", Method.GET)

            ' On a GET, RestSharp sends these parameters in the query string.
            request.AddParameter("page", page)
            request.AddParameter("per_page", perPage)
            request.AddParameter("limit", limit)
            request.AddParameter("order_by", orderBy)

            ' Dates are sent as zero-padded year-month-day, and the time of day is dropped.
            request.AddParameter("start_date", startDate.ToString("yyyy-MM-dd"))
            request.AddParameter("end_date", endDate.ToString("yyyy-MM-dd"))
            Dim response As IRestResponse = ClientRest.Execute(request)

            If response.StatusCode = HttpStatusCode.OK Then
                ' Success and Status are forced to True and 200, whatever the body says.
                Dim canjes = JsonConvert.DeserializeObject(Of ObtenerCanjesResponse)(response.Content)
                canjes.Success = True
                canjes.Status = 200
                Return canjes
            Else
                ' Status takes the numeric HTTP code, so a 401 reply gives Status 401, and Message
                ' takes the reason phrase.
                Return New ObtenerCanjesResponse With {
                        .Success = False,
                        .Status = response.StatusCode,
                        .Data = Nothing,
                        .Message = $"Error al obtener datos de canjes: {response.StatusDescription}"
                    }
            End If

        Catch ex As Exception
            Return New ObtenerCanjesResponse With {
                    .Success = False,
                    .Status = 500,
                    .Data = Nothing,
                    .Message = $"Error al obtener datos de canjes: {ex.Message}"
                }
        End Try

    End Function

#End Region

#Region "Buscar Cliente"

    ''' <summary>
    ''' Busca un cliente en el sistema remoto utilizando su email,
    ''' devolviendo el ID de usuario correspondiente
    ''' </summary>
    Public Function BuscarCliente(query As String) As BuscarClienteResponse

        Try
            Dim response As New BuscarClienteResponse
            Dim mensajeError As String = ""

            VerificarConfiguracion(mensajeError)
            If Not String.IsNullOrWhiteSpace(mensajeError) Then
                response = New BuscarClienteResponse With {
                        .Success = False,
                        .Status = 500,
                        .Client = Nothing,
                        .Message = mensajeError
                    }
                Return response
            End If

            ' A blank query returns Status 404 without contacting the server.
            If String.IsNullOrWhiteSpace(query) Then
                response = New BuscarClienteResponse With {
                    .Success = False,
                    .Status = 404,
                    .Client = Nothing,
                    .Message = "El cliente no tiene un email registrado"
                }
                Return response
            End If

            ' Crear request GET con parámetro de búsqueda
            Dim request As New RestRequest("/external/clients/search", Method.GET)
            ' query is sent as given, and any text is accepted, not only an email.
            request.AddParameter("query", query)

            ' Ejecutar request
            Dim responseServer As IRestResponse = ClientRest.Execute(request)

            ' Procesar respuesta
            If responseServer.StatusCode = HttpStatusCode.OK Then
                ' Cliente encontrado
                Return JsonConvert.DeserializeObject(Of BuscarClienteResponse)(responseServer.Content)

            ElseIf responseServer.StatusCode = HttpStatusCode.NotFound Then
                ' The 404 body is parsed, and then Status and Message are overwritten so the
                ' caller sees 404 and a message naming the query.
                response = JsonConvert.DeserializeObject(Of BuscarClienteResponse)(responseServer.Content)

                If response IsNot Nothing Then
                    ' Asegurar que el status y message sean correctos incluso si el JSON viene mal formateado
                    response.Status = 404
                    response.Message = $"No se encontró una cuenta registrada con el email {query}"
                Else
                    ' When the 404 body deserializes to Nothing, the result carries Status 500
                    ' even though the message says not found.
                    Return New BuscarClienteResponse With {
                        .Success = False,
                        .Status = 500,
                        .Client = Nothing,
                        .Message = $"No se encontró una cuenta registrada con el email {query}"
                    }
                End If

                Return response

            Else
                ' Otros errores HTTP
                If Not String.IsNullOrWhiteSpace(responseServer.Content) Then
                    ' Success is forced to False whatever the body says. Content that is not JSON
                    ' throws, and the Catch turns it into the Status 500 result.
                    response = JsonConvert.DeserializeObject(Of BuscarClienteResponse)(responseServer.Content)
                    response.Success = False

                Else
                    response = New BuscarClienteResponse With {
                        .Success = False,
                        .Status = 500,
                        .Client = Nothing,
                        .Message = "Error al buscar cliente"
                    }
                End If
            End If

            Return response

        Catch ex As Exception
            Return New BuscarClienteResponse With {
                .Success = False,
                .Status = 500,
                .Client = Nothing,
                .Message = $"Error al buscar cliente: {ex.Message}"
            }
        End Try

    End Function

#End Region

#Region "Manejo de Errores y Configuración"

    Private Sub ManejrarErrorResponse(response As IRestResponse)
        Try
            ' The numeric code and reason phrase make a message such as "Error HTTP 500: Internal
            ' Server Error".
            Dim statusCode As Integer = CType(response.StatusCode, Integer)
            Dim baseMessage As String = $"Error HTTP {statusCode}: {response.StatusDescription}"

            ' Para errores 422 (validación), intentar extraer mensaje detallado
            If response.StatusCode = 422 AndAlso Not String.IsNullOrWhiteSpace(response.Content) Then
                ' The ApiException thrown inside this Try is not a JsonException, so it passes the
                ' inner Catch and is rethrown by the outer Catch apiEx. Only a JSON parse error
                ' falls back to the generic message.
                Try
                    Dim errorResp = JsonConvert.DeserializeObject(Of ErrorResponse)(response.Content)
                    ' Lanzar ApiException para que el control pueda manejar el error de validación
                    Throw New ApiException(statusCode, errorResp)
                Catch jsonEx As JsonException
                    ' Si no se puede parsear el JSON, usar mensaje genérico
                    Throw New ApiException(statusCode, baseMessage)
                End Try
            End If

            ' Para otros errores, incluir contenido si está disponible
            If Not String.IsNullOrWhiteSpace(response.Content) Then
                ' For every status except 422 the raw body is appended after " - Contenido: ".
                baseMessage &= $" - Contenido: {response.Content}"
            End If

            ' Every path of this Sub ends in a throw, and the calling methods depend on that.
            Throw New ApiException(statusCode, baseMessage)

        Catch apiEx As ApiException
            ' Re-lanzar ApiException para que se propague correctamente
            Throw
        Catch ex As Exception
            ' Any exception other than ApiException that occurs while building the error is
            ' wrapped in a plain Exception.
            Throw New Exception($"Error al procesar respuesta de la API: {ex.Message}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Verifica la configuración de la API antes de hacer requests
    ''' </summary>
    Public Function VerificarConfiguracion(Optional ByRef strError As String = "") As Boolean

        ' The key is checked before the URL, and only the first missing setting is reported.
        ' ValidarCanje and BuscarCliente call this, and the other request methods do not.
        If String.IsNullOrWhiteSpace(apiKey) Then
            strError = "No se encuentra configurada la API KEY"
            Return False
        End If

        If String.IsNullOrWhiteSpace(baseUrl) Then
            strError = "No se encuentra configurada la URL de la API"
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Obtiene información de la configuración actual (sin exponer el API key completo)
    ''' </summary>
    Public Function ObtenerInfoConfiguracion() As String
        Try
            ' The URL is shown in full, but the key appears only as Sí or No.
            Return $"Base URL: {If(String.IsNullOrWhiteSpace(baseUrl), "No configurada", baseUrl)}" & vbCrLf &
                   $"API Key configurada: {If(String.IsNullOrWhiteSpace(apiKey), "No", "Sí")}" & vbCrLf
        Catch ex As Exception
            Return $"Error al obtener información de configuración: {ex.Message}"
        End Try
    End Function

#End Region

End Class
End Namespace
