' Wraps a REST points API in one class. Each public method builds a RestSharp request against the
' configured base URL, sends it through the shared ClientRest, and turns the HTTP reply into
' either a typed response object or an exception. EnviarPuntosViaEmail, CrearQR and
' AsignarPuntosQRActivo throw on failure through ManejrarErrorResponse. AsignacionDirectaPuntos,
' ValidarCanje, ObtenerDatosCanjes and BuscarCliente catch everything and report failure in
' Success, Status and Message instead. SumarPuntos and QuitarPuntos build a request with
' GetRequestAsigancionDirectaPuntos and hand it to AsignacionDirectaPuntos; QuitarPuntos first
' confirms the account with BuscarCliente. ObtenerCanjeById pages through ObtenerDatosCanjes.
Imports System.Diagnostics.CodeAnalysis
Imports RestSharp
Imports Newtonsoft.Json
Imports modEntities
Imports modWebServices.tienda_de_puntos_json
Imports System.Net
Imports System.Runtime.InteropServices

Namespace modWebServices
Public Class api_tienda_de_puntos

#Region "Properties"
    ''' <summary>
    ''' apiKey and baseUrl re-read the configuration on every access. ClientRest copies them only
    ''' when it is first built, so later configuration changes show up in VerificarConfiguracion and
    ''' ObtenerInfoConfiguracion but not in the requests that are sent.
    ''' </summary>
    Private ReadOnly Property apiKey As String
        Get
            Return cfg_Configuracion.Param_TOKEN_TIENDA_DE_PUNTOS
        End Get
    End Property
    Private ReadOnly Property baseUrl As String
        Get
            Return cfg_Configuracion.Param_URL_API_TIEDA_DE_PUNTOS
        End Get
    End Property
    Private Property _clientRest As RestSharp.RestClient
    ''' <summary>
    ''' The first get builds the client from baseUrl and adds the key header and the JSON content
    ''' type as default headers, so every request sent through it carries both. Later gets reuse
    ''' that same instance. A client assigned through the setter is returned as it is, without these
    ''' headers being added.
    ''' </summary>
    Public Property ClientRest As RestSharp.RestClient
        Get
            If _clientRest Is Nothing Then
                _clientRest = New RestSharp.RestClient(baseUrl)
                _clientRest.AddDefaultHeader("x-api-key", apiKey)
                _clientRest.AddDefaultHeader("Content-Type", "application/json")
                Return _clientRest
            Else
                Return _clientRest
            End If
        End Get
        Set(value As RestSharp.RestClient)
            _clientRest = value
        End Set
    End Property
    Private Property _ClientResponse As tienda_de_puntos_json.ClientInfo
    ''' <summary>
    ''' The getter creates an empty ClientInfo on first read, and again after Nothing is assigned,
    ''' so it never returns Nothing.
    ''' </summary>
    Public Property ClientResponse As tienda_de_puntos_json.ClientInfo
        Get
            If _ClientResponse Is Nothing Then
                _ClientResponse = New tienda_de_puntos_json.ClientInfo()
            End If
            Return _ClientResponse
        End Get
        Set(value As tienda_de_puntos_json.ClientInfo)
            _ClientResponse = value
        End Set
    End Property
#End Region

#Region "Métodos Públicos - CRUD"

    ''' <summary>
    ''' Envía puntos vía email
    ''' Endpoint: POST /external/tags
    ''' </summary>
    ''' <param name="email">Email del destinatario</param>
    ''' <param name="amount">Monto de puntos</param>
    ''' <returns>True si se envió exitosamente</returns>
    Public Function EnviarPuntosViaEmail(email As String, amount As Decimal) As Boolean
        ' The argument checks run inside the Try. An empty email or a non-positive amount
        ' therefore reaches the caller as a plain Exception prefixed 'Error al enviar puntos vía
        ' email', with the ArgumentException as its InnerException.
        Try
            If String.IsNullOrWhiteSpace(email) Then
                Throw New ArgumentException("El email es requerido", NameOf(email))
            End If

            If amount <= 0 Then
                Throw New ArgumentException("El monto debe ser mayor a cero", NameOf(amount))
            End If

            Dim request = New RestSharp.RestRequest("/external/tags", Method.POST)
            Dim requestBody As New EnviarPuntosEmailRequest() With {.Email = email, .Amount = amount}
            Dim jsonBody = JsonConvert.SerializeObject(requestBody)
            request.AddParameter("application/json", jsonBody, ParameterType.RequestBody)
            Dim response = ClientRest.Execute(request)

            ' Only 201 Created counts as success. Any other status goes to ManejrarErrorResponse,
            ' which throws on every path, and the Catch below wraps that exception with this
            ' method's prefix.
            If response.StatusCode = HttpStatusCode.Created Then
                Return True
            Else
                ManejrarErrorResponse(response)
                Return False
            End If

        Catch ex As Exception
            Throw New Exception($"Error al enviar puntos vía email: {ex.Message}", ex)
        End Try
    End Function

    ''' <summary>
    ''' Asigna puntos directamente a un cliente
    ''' Endpoint: POST /external/tags/add
    ''' </summary>
    ''' <param name="request">Información para asignación directa</param>
    ''' <returns>Respuesta de la asignación como AsignacionDirectaPuntosResponse</returns>
    Public Function AsignacionDirectaPuntos(request As tienda_de_puntos_json.AsignacionDirectaPuntosRequest) As tienda_de_puntos_json.AsignacionDirectaPuntosResponse
        ' Never throws. A null request or a failed validation comes back with Status 400, an HTTP
        ' failure with the server's status, and any exception, including unreadable JSON, with
        ' Status 500.
        Try
            If request Is Nothing Then
                Return New tienda_de_puntos_json.AsignacionDirectaPuntosResponse() With {
                    .Success = False,
                    .Status = 400,
                    .Message = "El request de asignación directa no puede ser nulo"
                }
            End If

            ' ValidarAsignacionDirecta reports its outcome here only through the ByRef string; a
            ' non-empty message is what marks the request as invalid.
            Dim validationError As String = ""
            ValidarAsignacionDirecta(request, validationError)
            If Not String.IsNullOrWhiteSpace(validationError) Then
                Return New tienda_de_puntos_json.AsignacionDirectaPuntosResponse() With {
                    .Success = False,
                    .Status = 400,
                    .Message = validationError
                }
            End If

            Dim restRequest = New RestSharp.RestRequest("/external/tags/add", Method.POST)
            ' The request object is serialized as it is, so its own serialization decides the body
            ' that is sent.
            Dim jsonBody = JsonConvert.SerializeObject(request)
            restRequest.AddParameter("application/json", jsonBody, ParameterType.RequestBody)
            Dim response = ClientRest.Execute(restRequest)

            If response.StatusCode = HttpStatusCode.Created Then
                ' The 201 body is returned exactly as deserialized; its Success and Status are
                ' whatever the server sent.
                Dim responseData = JsonConvert.DeserializeObject(Of tienda_de_puntos_json.AsignacionDirectaPuntosResponse)(response.Content)
                Return responseData
            Else
                ' Status and message start from the HTTP reply and are replaced by the body's
                ' StatusCode and Message when those are set. Example: a 409 whose body has
                ' StatusCode 0 and an empty Message yields Status 409 and 'Error al asignar
                ' puntos: ' plus the status description. A body that is not valid JSON makes the
                ' deserializer throw, and the Catch then returns Status 500.
                Dim errorResponse = JsonConvert.DeserializeObject(Of tienda_de_puntos_json.ErrorResponse)(response.Content)
                Dim statusCode As Integer = CInt(response.StatusCode)
                Dim message As String = response.StatusDescription

                If errorResponse IsNot Nothing Then
                    If errorResponse.StatusCode <> 0 Then
                        statusCode = CInt(errorResponse.StatusCode)
                    End If
                    If Not String.IsNullOrWhiteSpace(errorResponse.Message) Then
                        message = errorResponse.Message
                    End If
                End If

                Return New tienda_de_puntos_json.AsignacionDirectaPuntosResponse() With {
                    .Success = False,
                    .Status = statusCode,
                    .Message = $"Error al asignar puntos: {message}"
                }
            End If

        Catch ex As Exception
            Return New tienda_de_puntos_json.AsignacionDirectaPuntosResponse() With {
                .Success = False,
                .Status = 500,
                .Message = $"Error en asignación directa de puntos: {ex.Message}"
            }
        End Try
    End Function

    ''' <summary>
    ''' Método simplificado para asignar puntos (SumarPuntos)
    ''' </summary>
    ''' <param name="monto">Monto de puntos</param>
    ''' <param name="email">Email del cliente</param>
    ''' <param name="externalId">ID externo</param>
    ''' <param name="reason">Motivo opcional</param>
    ''' <param name="extraData">Datos extra opcionales</param>
    ''' <returns>True si la operación fue exitosa</returns>
    Public Function SumarPuntos(monto As Decimal, email As String, externalId As String, Optional reason As String = "", Optional extraData As String = "", Optional ByRef strError As String = "") As Boolean
        ' Uses type 'integration-add' and does no account lookup. On failure strError receives the
        ' message built by AsignacionDirectaPuntos.
        Dim requestPuntos As AsignacionDirectaPuntosRequest = GetRequestAsigancionDirectaPuntos("integration-add", monto, email, externalId, reason, extraData)
        Dim response As AsignacionDirectaPuntosResponse = AsignacionDirectaPuntos(requestPuntos)
        If response.Success Then
            Return True
        Else
            strError = response.Message
            Return False
        End If
    End Function


    ''' <summary>
    ''' Unlike SumarPuntos, this checks that the account exists through BuscarCliente before sending
    ''' an 'integration-sub' request. A blank email returns False without setting strError, so a
    ''' caller can get False with an empty message.
    ''' </summary>
    Public Function QuitarPuntos(monto As Decimal, email As String, externalId As String, Optional reason As String = "", Optional extraData As String = "", Optional ByRef strError As String = "") As Boolean
        If Not String.IsNullOrWhiteSpace(email) Then
            Dim response As BuscarClienteResponse = BuscarCliente(email)
            ' Any lookup failure stops here with the lookup's own message. That covers not found
            ' (404), missing configuration (500) and transport errors.
            If Not response.Success Then
                strError = response.Message
                Return False
            End If
            Dim requestPuntos As AsignacionDirectaPuntosRequest = GetRequestAsigancionDirectaPuntos("integration-sub", monto, email, externalId, reason, extraData)
            Dim responseAsignacion As AsignacionDirectaPuntosResponse = AsignacionDirectaPuntos(requestPuntos)
            If responseAsignacion.Success Then
                Return True
            Else
                strError = responseAsignacion.Message
                Return False
            End If
        End If
        Return False
    End Function

    Public Function GetRequestAsigancionDirectaPuntos(Tipo As String, monto As Decimal, email As String, externalId As String, Optional reason As String = "", Optional extraData As String = "") As tienda_de_puntos_json.AsignacionDirectaPuntosRequest
        ' Identifies the client by email alone; DNI, names and phone are sent as Nothing.
        ' ValidarAsignacionDirecta therefore accepts these requests only when the email is not
        ' blank.
        Return New tienda_de_puntos_json.AsignacionDirectaPuntosRequest() With {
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
    End Function

    ''' <summary>
    ''' Valida los datos para asignación directa
    ''' </summary>
    ''' <param name="request">Información a validar</param>
    ''' <returns>True si es válido</returns>
    Private Function ValidarAsignacionDirecta(request As tienda_de_puntos_json.AsignacionDirectaPuntosRequest, Optional ByRef strError As String = "") As Boolean

        ' Checks run in a fixed order: type, external ID, then client identity. They stop at the
        ' first failure, so only one message is reported. The identity check applies only when
        ' Client is set, so a request whose Client is Nothing passes it.
        If String.IsNullOrWhiteSpace(request.Type) Then
            strError = "El tipo es requerido"
            Return False
        End If

        If String.IsNullOrWhiteSpace(request.ExternalId) Then
            strError = "El ID externo es requerido"
            Return False
        End If

        If request.Client IsNot Nothing AndAlso 
       String.IsNullOrWhiteSpace(request.Client.Email) AndAlso 
       String.IsNullOrWhiteSpace(request.Client.Dni) Then
            strError = "Se debe proporcionar al menos email o DNI del cliente"
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Crea un QR para asignar puntos
    ''' Endpoint: POST /external/tags
    ''' </summary>
    ''' <param name="description">Descripción del QR</param>
    ''' <param name="amount">Monto de puntos</param>
    ''' <returns>ID del QR creado</returns>
    Public Function CrearQR(description As String, amount As Decimal) As tienda_de_puntos_json.CrearQRResponse
        ' Follows the same throwing pattern as EnviarPuntosViaEmail. On 201 it returns the
        ' deserialized body; argument errors and other statuses surface as an Exception prefixed
        ' 'Error al crear QR'.
        Try
            If String.IsNullOrWhiteSpace(description) Then
                Throw New ArgumentException("La descripción es requerida", NameOf(description))
            End If

            If amount <= 0 Then
                Throw New ArgumentException("El monto debe ser mayor a cero", NameOf(amount))
            End If

            Dim request = New RestSharp.RestRequest("/external/tags", Method.POST)
            Dim requestBody As New CrearQRRequest() With {.Description = description, .Amount = amount}
            Dim jsonBody = JsonConvert.SerializeObject(requestBody)
            request.AddParameter("application/json", jsonBody, ParameterType.RequestBody)

            Dim response = ClientRest.Execute(request)

            If response.StatusCode = HttpStatusCode.Created Then
                Dim responseData = JsonConvert.DeserializeObject(Of tienda_de_puntos_json.CrearQRResponse)(response.Content)
                Return responseData
            Else
                ManejrarErrorResponse(response)
                Return Nothing
            End If

        Catch ex As Exception
            Throw New Exception($"Error al crear QR: {ex.Message}", ex)
        End Try
    End Function
    ''' <summary>
    ''' Asigna puntos a un QR activo
    ''' Endpoint: PUT /external/tags/{id}
    ''' </summary>
    ''' <param name="qrId">ID del QR</param>
    ''' <param name="amount">Monto de puntos</param>
    ''' <returns>True si la operación fue exitosa</returns>
    Public Function AsignarPuntosQRActivo(qrId As String, amount As Decimal) As Boolean
        Try
            If String.IsNullOrWhiteSpace(qrId) Then
                Throw New ArgumentException("El ID del QR es requerido", NameOf(qrId))
            End If

            If amount <= 0 Then
                Throw New ArgumentException("El monto debe ser mayor a cero", NameOf(amount))
            End If

            ' The QR id goes into the path. Success here is 200 OK, not the 201 expected by the
            ' POST calls.
            Dim request = New RestSharp.RestRequest($"/external/tags/{qrId}", Method.PUT)
            Dim requestBody As New AsignarPuntosQRRequest() With {.Amount = amount}

            Dim jsonBody = JsonConvert.SerializeObject(requestBody)
            request.AddParameter("application/json", jsonBody, ParameterType.RequestBody)

            Dim response = ClientRest.Execute(request)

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
    ''' <summary>
    ''' Valida un código de canje
    ''' Endpoint: POST /external/purchase/redeem/{code}
    ''' </summary>
    ''' <param name="code">Código de canje a validar</param>
    ''' <returns>Información del canje validado</returns>
    Public Function ValidarCanje(code As String) As tienda_de_puntos_json.ValidarCanjeResponse
        Try
            Dim errorValidacion As New tienda_de_puntos_json.ValidarCanjeResponse()
            Dim strError As String = ""
            ' Configuration is checked before the code, so a missing key or URL is reported even
            ' when a valid code is given. Both this failure and an empty code are returned with
            ' Status 500, not thrown.
            VerificarConfiguracion(strError)
            If Not String.IsNullOrWhiteSpace(strError) Then
                errorValidacion = New tienda_de_puntos_json.ValidarCanjeResponse() With {
                        .Success = False,
                        .Status = 500,
                        .Canje = Nothing,
                        .Message = strError
                    }
                Return errorValidacion
            End If

            If String.IsNullOrWhiteSpace(code) Then
                errorValidacion = New tienda_de_puntos_json.ValidarCanjeResponse() With {
                        .Success = False,
                        .Status = 500,
                        .Canje = Nothing,
                        .Message = "El código de canje es requerido"
                    }
                Return errorValidacion
            End If

            ' A POST with no body; the code itself travels in the path.
            Dim request = New RestSharp.RestRequest($"/external/purchase/redeem/{code}", RestSharp.Method.POST)

            Dim response = ClientRest.Execute(request)

            If response.StatusCode = HttpStatusCode.OK Then
                Dim responseData = JsonConvert.DeserializeObject(Of tienda_de_puntos_json.ValidarCanjeResponse)(response.Content)
                Return responseData
            Else
                ' A failed reply with a non-empty body is returned exactly as deserialized,
                ' keeping its own Success, Status and Message. Only an empty body gets the generic
                ' 500 response.
                If Not String.IsNullOrWhiteSpace(response.Content) Then
                    errorValidacion = JsonConvert.DeserializeObject(Of tienda_de_puntos_json.ValidarCanjeResponse)(response.Content)
                Else
                    errorValidacion = New tienda_de_puntos_json.ValidarCanjeResponse() With {
                        .Success = False,
                        .Status = 500,
                        .Canje = Nothing,
                        .Message = "Error al validar canje"
                    }
                End If
                Return errorValidacion
            End If

        Catch ex As Exception
            Return New tienda_de_puntos_json.ValidarCanjeResponse() With {
                .Success = False,
                .Status = 500,
                .Canje = Nothing,
                .Message = $"Error al validar canje: {ex.Message}"
            }
        End Try
    End Function

    Public Function ObtenerCanjeById(idCanje As Integer, desde As DateTime) As tienda_de_puntos_json.ObtenerCanjesResponse
        ' The search window runs from desde to the session's current date taken from
        ' ClsVariablesSesion.Instancia.FechaHoy.
        Dim hasta = ClsVariablesSesion.Instancia.FechaHoy
        ' Pages of 15 results are searched in turn until the redemption is found or a page with
        ' fewer than 15 results is reached.
        Dim pagina As Integer = 0
        Dim response As tienda_de_puntos_json.ObtenerCanjesResponse
        Dim canje As tienda_de_puntos_json.CanjeItem = Nothing
        Do
            pagina += 1
            response = ObtenerDatosCanjes(desde, hasta, pagina, 15, 15, "DESC")
            ' A failed page, or a reply without Data, ends the search; that reply is then returned
            ' unchanged by the Else branch below.
            If Not response.Success OrElse response.Data Is Nothing Then Exit Do
            canje = response.Data.FirstOrDefault(Function(c) c.Id = idCanje)
        Loop Until canje IsNot Nothing OrElse response.Data.Count() < 15

        ' Example: with 40 redemptions in range and the target on page 3, pages 1 and 2 (15 items
        ' each) miss and page 3 (10 items) hits, so a one-item list is returned with Status 200.
        ' Had page 3 missed too, its count of 10 < 15 would end the loop and Status 404 would be
        ' returned. A total that is an exact multiple of 15 costs one extra request for an empty
        ' page.
        If response.Success AndAlso response.Data IsNot Nothing Then
            If canje IsNot Nothing Then
                Return New tienda_de_puntos_json.ObtenerCanjesResponse() With {
                        .Success = True,
                        .Status = 200,
                        .Data = {canje}.ToList(),
                        .Message = "Canje encontrado"
                    }
            Else
                Return New tienda_de_puntos_json.ObtenerCanjesResponse() With {
                        .Success = False,
                        .Status = 404,
                        .Data = Nothing,
                        .Message = "Canje no encontrado"
                    }
            End If
        Else
            Return response
        End If
    End Function

    ''' <summary>
    ''' Obtiene los datos de canjes en un rango de fechas
    ''' Endpoint: GET /external/purchase
    ''' </summary>
    ''' <param name="startDate">Fecha de inicio</param>
    ''' <param name="endDate">Fecha de fin</param>
    ''' <param name="page">Número de página (por defecto 1)</param>
    ''' <param name="perPage">Items por página (por defecto 15)</param>
    ''' <param name="limit">Límite de resultados (por defecto 15)</param>
    ''' <param name="orderBy">Orden de resultados (por defecto DESC)</param>
    ''' <returns>Lista de canjes en el rango de fechas</returns>
    Public Function ObtenerDatosCanjes(startDate As DateTime, endDate As DateTime,
                                       Optional page As Integer = 1,
                                       Optional perPage As Integer = 15,
                                       Optional limit As Integer = 15,
                                       Optional orderBy As String = "DESC") As tienda_de_puntos_json.ObtenerCanjesResponse
        ' Paging, ordering and the date range are added as parameters, which RestSharp sends in
        ' the query string for a GET. Dates are sent as yyyy-MM-dd, so any time of day is dropped.
        Try
            Dim request = New RestSharp.RestRequest("/external/purchase", RestSharp.Method.GET)
            request.AddParameter("page", page)
            request.AddParameter("per_page", perPage)
            request.AddParameter("limit", limit)
            request.AddParameter("order_by", orderBy)
            request.AddParameter("start_date", startDate.ToString("yyyy-MM-dd"))
            request.AddParameter("end_date", endDate.ToString("yyyy-MM-dd"))

            Dim response = ClientRest.Execute(request)

            If response.StatusCode = HttpStatusCode.OK Then
                Dim responseData = JsonConvert.DeserializeObject(Of tienda_de_puntos_json.ObtenerCanjesResponse)(response.Content)
                ' Success and Status are set here rather than taken from the body. Callers such as
                ' ObtenerCanjeById can therefore test Success on any 200 reply.
                responseData.Success = True
                responseData.Status = 200
                Return responseData
            Else
                ' Non-200 replies carry the HTTP status and description with Data set to Nothing;
                ' the body is not read.
                Return New tienda_de_puntos_json.ObtenerCanjesResponse() With {
                    .Success = False,
                    .Status = CInt(response.StatusCode),
                    .Data = Nothing,
                    .Message = $"Error al obtener datos de canjes: {response.StatusDescription}"
                }
            End If

        Catch ex As Exception
            Return New tienda_de_puntos_json.ObtenerCanjesResponse() With {
                .Success = False,
                .Status = 500,
                .Data = Nothing,
                .Message = $"Error al obtener datos de canjes: {ex.Message}"
            }
        End Try
    End Function

    ''' <summary>
    ''' Busca clientes en el sistema
    ''' Endpoint: GET /external/clients/search
    ''' </summary>
    ''' <param name="query">Término de búsqueda (email, teléfono, DNI)</param>
    ''' <returns>Resultado de la búsqueda de clientes</returns>
    Public Function BuscarCliente(query As String) As tienda_de_puntos_json.BuscarClienteResponse
        Try
            Dim response As tienda_de_puntos_json.BuscarClienteResponse = New tienda_de_puntos_json.BuscarClienteResponse()
            Dim strError As String = ""
            VerificarConfiguracion(strError)
            If Not String.IsNullOrWhiteSpace(strError) Then
                response = New tienda_de_puntos_json.BuscarClienteResponse() With {
                    .Success = False,
                    .Status = 500,
                    .Client = Nothing,
                    .Message = strError
                }
                Return response
            End If

            ' An empty query is reported as not found (404) with a message about a missing email,
            ' without calling the API.
            If String.IsNullOrWhiteSpace(query) Then
                response = New tienda_de_puntos_json.BuscarClienteResponse() With {
                    .Success = False,
                    .Status = 404,
                    .Client = Nothing,
                    .Message = "El cliente no tiene un email registrado"
                }
                Return response
            End If

            Dim request = New RestSharp.RestRequest("/external/clients/search", RestSharp.Method.GET)
            request.AddParameter("query", query)

            Dim restResponse = ClientRest.Execute(request)

            If restResponse.StatusCode = HttpStatusCode.OK Then
                Dim responseData = JsonConvert.DeserializeObject(Of tienda_de_puntos_json.BuscarClienteResponse)(restResponse.Content)
                Return responseData
            ElseIf restResponse.StatusCode = HttpStatusCode.NotFound Then
                ' On 404 the body is kept, but its Status and Message are replaced with a text
                ' that names the query. If the body deserializes to Nothing, for example because
                ' it is empty, a fresh response with Status 500 is returned instead.
                response = JsonConvert.DeserializeObject(Of tienda_de_puntos_json.BuscarClienteResponse)(restResponse.Content)
                If response IsNot Nothing Then
                    response.Status = 404
                    response.Message = $"No se encontró una cuenta registrada con el email {query}"
                Else
                    Return New tienda_de_puntos_json.BuscarClienteResponse() With {
                        .Success = False,
                        .Status = 500,
                        .Client = Nothing,
                        .Message = $"No se encontró una cuenta registrada con el email {query}"
                    }
                End If
                Return response
            Else
                ' Other statuses keep the body's Status and Message but force Success to False. An
                ' empty body yields a generic 500 response.
                If Not String.IsNullOrWhiteSpace(restResponse.Content) Then
                    response = JsonConvert.DeserializeObject(Of tienda_de_puntos_json.BuscarClienteResponse)(restResponse.Content)
                    response.Success = False
                Else
                    response =  New tienda_de_puntos_json.BuscarClienteResponse() With {
                        .Success = False,
                        .Status = 500,
                        .Client = Nothing,
                        .Message = "Error al buscar cliente"
                    }
                End If
                Return response
            End If

        Catch ex As Exception
            Return New tienda_de_puntos_json.BuscarClienteResponse() With {
                .Success = False,
                .Status = 500,
                .Client = Nothing,
                .Message = $"Error al buscar cliente: {ex.Message}"
            }
        End Try
    End Function

#End Region


    ''' <summary>
    ''' Throws on every path and never returns normally. A 422 with a body becomes an ApiException
    ''' built from the parsed ErrorResponse, or from the plain status message if the JSON cannot be
    ''' parsed. Any other status becomes an ApiException whose message includes the raw body.
    ''' Example: a 404 'Not Found' with body X gives 'Error HTTP 404: Not Found - Contenido: X'.
    ''' </summary>
    Private Sub ManejrarErrorResponse(response As RestSharp.IRestResponse)
        Try
            Dim statusCode As Integer = CInt(response.StatusCode)
            Dim message As String = $"Error HTTP {statusCode}: {response.StatusDescription}"

            If response.StatusCode = CType(422, HttpStatusCode) AndAlso Not String.IsNullOrWhiteSpace(response.Content) Then
                Try
                    Dim errorResponse = JsonConvert.DeserializeObject(Of tienda_de_puntos_json.ErrorResponse)(response.Content)
                    ' This is thrown inside the inner Try, but that Catch handles only
                    ' JsonException, so the exception goes on to the outer ApiException handler.
                    Throw New tienda_de_puntos_json.ApiException(statusCode, errorResponse)
                Catch ex As JsonException
                    Throw New tienda_de_puntos_json.ApiException(statusCode, message)
                End Try
            End If

            If Not String.IsNullOrWhiteSpace(response.Content) Then
                message &= $" - Contenido: {response.Content}"
            End If

            Throw New tienda_de_puntos_json.ApiException(statusCode, message)

        Catch ex As tienda_de_puntos_json.ApiException
            ' ApiException is rethrown untouched so the 422 details survive; only unexpected
            ' errors are wrapped in a new Exception.
            Throw
        Catch ex As Exception
            Throw New Exception($"Error al procesar respuesta de la API: {ex.Message}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The key is checked before the URL, so when both are missing only the key message is set.
    ''' ValidarCanje and BuscarCliente read strError rather than the Boolean result.
    ''' </summary>
    Public Function VerificarConfiguracion(Optional ByRef strError As String = "") As Boolean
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
    ''' Shows the URL text but only whether a key exists, never the key itself.
    ''' </summary>
    Public Function ObtenerInfoConfiguracion() As String
        Try
            Dim info As String = ""
            info &= $"Base URL: {If(String.IsNullOrWhiteSpace(baseUrl), "No configurada", baseUrl)}" & vbCrLf
            info &= $"API Key configurada: {If(String.IsNullOrWhiteSpace(apiKey), "No", "Sí")}" & vbCrLf
            Return info

        Catch ex As Exception
            Return $"Error al obtener información de configuración: {ex.Message}"
        End Try
    End Function

End Class


End Namespace
