' Wraps calls to an AI HTTP API whose URL, bearer token and some resource paths come from
' cfg_Configuracion, using RestSharp for transport and Newtonsoft.Json for bodies.
' ExtractDataFromFcCompra and SubmitJobExtractDataFromFcCompra post base64 files with supplier
' data and return the raw response text. GetJobResult fetches a job by id. Each of these three
' reports failure through a ByRef strError. GetSugerenciasCampos validates its input, posts a
' context plus a list of fields, and folds every outcome into a sugerencia_campos_response instead
' of throwing. The private helpers split that same suggestion flow into client setup, request
' building, status mapping and deserialization. No state is kept between calls; every method
' builds its own client.
Imports modEntities
Imports RestSharp
Imports Newtonsoft.Json
Namespace modWebServices
''' <summary>
''' Every member is Shared and the class has no fields, so calls are independent and each one pays
''' for creating its own RestClient.
''' </summary>
Public Class api_ia

    ''' <summary>
    ''' Extraer los datos de la factura enviada en base64 en formato pdf
    ''' </summary>
    ''' <param name="lstFileBase64">Factura en Base64, soporta pdf e imagen</param>
    ''' <param name="strError">Posible error</param>
    ''' <returns>FC en JSON</returns>
    Public Shared Function ExtractDataFromFcCompra(lstFileBase64 As List(Of String), Proveedor As proveedor, Optional lstUltimasFc As List(Of fc_compra_json) = Nothing, Optional strTipoIvas As String = "", Optional strTiposFc As String = "", Optional ByRef strError As String = "") As String
        ' RestSharp's Timeout is in milliseconds, so 360000 allows six minutes for the whole
        ' request.
        Dim restClient As New RestClient(cfg_Configuracion.Param_URL_API_IA_ZENTANIX)
        restClient.Timeout = 360000
        restClient.AddDefaultHeader("Authorization", $"{"Bearer"} {cfg_Configuracion.Param_TOKEN_API_IA_ZENTANIX}")
        Dim resource As String = cfg_Configuracion.Param_PREFIJO_URL_IMPORTAR_FACTURA_IA 'En caso de querer ver lo que se envia cambiarlo the https://httpbin.org/post
        Dim request As New RestRequest(resource, Method.POST)
        Dim body = New Dictionary(Of String, Object)
        Dim dicProveedor As New Dictionary(Of String, String)
        ' Proveedor and its Entidad must be non-null; a missing one raises NullReferenceException
        ' here, which this method does not catch.
        dicProveedor.Add("cuit", Proveedor.Entidad.cuil)
        dicProveedor.Add("nombre", Proveedor.razon_social)

        body.Add("proveedor", dicProveedor)
        ' Blank or whitespace-only type lists are left out of the body entirely rather than sent
        ' as empty strings.
        If Not String.IsNullOrWhiteSpace(strTipoIvas) Then
            body.Add("tipos_iva", strTipoIvas)
        End If
        If Not String.IsNullOrWhiteSpace(strTiposFc) Then
            body.Add("tipos_fc", strTiposFc)
        End If
        ' The files list is always sent; a Nothing list serializes as JSON null.
        body.Add("files", lstFileBase64)
        ' When there are no previous records, the otras_facturas key is omitted rather than sent
        ' as an empty array.
        If lstUltimasFc IsNot Nothing AndAlso lstUltimasFc.Any() Then
            ' The list is serialized to a string first and that string is put in the body, so
            ' otras_facturas arrives as a JSON-encoded string inside the JSON, not as a nested
            ' array.
            Dim strUltimasFc = JsonConvert.SerializeObject(lstUltimasFc)
            body.Add("otras_facturas", strUltimasFc)
        End If
        Dim bodyJson As String = JsonConvert.SerializeObject(body)

        ' With ParameterType.RequestBody, RestSharp uses the parameter name as the content type,
        ' so this sends bodyJson as the raw application/json body.
        request.AddParameter("application/json", bodyJson, ParameterType.RequestBody)
        Dim response As IRestResponse = restClient.Execute(request)

        ' Only 200 counts as success here. On any other status the trimmed body is returned and
        ' put in strError, or a fixed message when the body is blank, so callers tell failure
        ' apart through strError, not the return value.
        If response.StatusCode = Net.HttpStatusCode.OK Then
            Return response.Content
        Else
            strError = response.Content.Trim
            ' This fallback runs only when the body is empty. A transport failure with an
            ' ErrorMessage becomes "Error de conexión: ..."; otherwise ObtenerMensajeError gets
            ' the blank body and yields "Sin detalles del error".
            If strError = "" Then strError = If(String.IsNullOrWhiteSpace(response.ErrorMessage), ObtenerMensajeError(response.Content), $"Error de conexión: {response.ErrorMessage}")
            Return response.Content.Trim
        End If

    End Function
    ''' <summary>
    ''' This builds the same body as ExtractDataFromFcCompra but posts it to the fixed path
    ''' v1/submit_fc_compra_job instead of the configured prefix.
    ''' </summary>
    Public Shared Function SubmitJobExtractDataFromFcCompra(lstFileBase64 As List(Of String), Proveedor As proveedor, Optional lstUltimasFc As List(Of fc_compra_json) = Nothing, Optional strTipoIvas As String = "", Optional strTiposFc As String = "", Optional ByRef strError As String = "") As String
        Dim client As New RestClient(cfg_Configuracion.Param_URL_API_IA_ZENTANIX)
        client.Timeout = 360000
        client.AddDefaultHeader("Authorization", $"{"Bearer"} {cfg_Configuracion.Param_TOKEN_API_IA_ZENTANIX}")
        Dim resource As String = "v1/submit_fc_compra_job" 'En caso de querer ver lo que se envia cambiarlo the https://httpbin.org/post
        Dim request As New RestRequest(resource, Method.POST)
        Dim body = New Dictionary(Of String, Object)
        Dim dicProveedor As New Dictionary(Of String, String)
        dicProveedor.Add("cuit", Proveedor.Entidad.cuil)
        dicProveedor.Add("nombre", Proveedor.razon_social)

        body.Add("proveedor", dicProveedor)
        If Not String.IsNullOrWhiteSpace(strTipoIvas) Then
            body.Add("tipos_iva", strTipoIvas)
        End If
        If Not String.IsNullOrWhiteSpace(strTiposFc) Then
            body.Add("tipos_fc", strTiposFc)
        End If
        body.Add("files", lstFileBase64)
        If lstUltimasFc IsNot Nothing AndAlso lstUltimasFc.Any() Then
            Dim strUltimasFc = JsonConvert.SerializeObject(lstUltimasFc)
            body.Add("otras_facturas", strUltimasFc)
        End If

        Dim bodyJson As String = JsonConvert.SerializeObject(body)

        request.AddParameter("application/json", bodyJson, ParameterType.RequestBody)
        Dim response As IRestResponse = client.Execute(request)

        ' Both 200 and 202 count as success, so an Accepted reply is returned like a finished one;
        ' its body is passed back unparsed.
        If response.StatusCode = Net.HttpStatusCode.OK OrElse response.StatusCode = Net.HttpStatusCode.Accepted Then
            Return response.Content
        Else
            strError = response.Content.Trim
            If strError = "" Then strError = If(String.IsNullOrWhiteSpace(response.ErrorMessage), ObtenerMensajeError(response.Content), $"Error de conexión: {response.ErrorMessage}")
            Return response.Content.Trim
        End If
    End Function

    ''' <summary>
    ''' jobId is placed into the path as given, with no encoding, so it must already be URL-safe.
    ''' </summary>
    Public Shared Function GetJobResult(jobId As String, Optional ByRef strError As String = "") As String
        Dim client As New RestClient(cfg_Configuracion.Param_URL_API_IA_ZENTANIX)
        client.Timeout = 360000
        client.AddDefaultHeader("Authorization", $"{"Bearer"} {cfg_Configuracion.Param_TOKEN_API_IA_ZENTANIX}")
        Dim resource As String = $"v1/check_fc_compra_job/{jobId}"
        Dim request As New RestRequest(resource, Method.GET)
        Dim response As IRestResponse = client.Execute(request)
        ' On failure strError gets only the trimmed body. Unlike the two methods above there is no
        ' fallback, so a failure with an empty body leaves strError empty.
        If response.StatusCode = Net.HttpStatusCode.OK OrElse response.StatusCode = Net.HttpStatusCode.Accepted Then
            Return response.Content
        Else
            strError = response.Content.Trim
            Return response.Content.Trim
        End If
    End Function

    ''' <summary>
    ''' Expects a JSON object whose values can be read as strings and returns its "error" entry. A
    ''' JSON object without that key, or the literal null, gives the unknown-format message. Plain
    ''' text or nested values throw during deserialization and give the cannot-process message.
    ''' </summary>
    Public Shared Function ParseMensajeError(strJson As String) As String
        Try
            Dim dic = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(strJson)
            If dic IsNot Nothing AndAlso dic.ContainsKey("error") Then
                Return dic("error")
            Else
                Return "Error inesperado. El servidor respondió con un formato desconocido."
            End If
        Catch ex As Exception
            Return "Error inesperado. No se pudo procesar la respuesta del servidor."
        End Try
    End Function

    ''' <summary>
    ''' Obtener sugerencias de campos desde la API de IA.
    ''' </summary>
    ''' <param name="contexto">Descripción del contexto de la entidad (ej: "database colors for products")</param>
    ''' <param name="lstCampos">Lista de campos para los cuales se requiere obtener sugerencias</param>
    ''' <returns>sugerencia_campos_response con resultados o información de error</returns>
    Public Shared Function GetSugerenciasCampos(contexto As String, lstCampos As List(Of sugerencia_campos_request)) As sugerencia_campos_response
        ' resultado starts as a failure with status 0 and an empty list, so each branch below only
        ' changes what differs; callers always get a non-null object with a non-null campos list.
        Dim resultado As New sugerencia_campos_response With {
            .success = False,
            .status = 0,
            .message = "",
            .campos = New List(Of sugerencia_campos_response.campo_sugerencia)
        }

        Dim response As IRestResponse = Nothing

        Try
            ' Input checks return status 400 before any network call, reusing the HTTP Bad Request
            ' code to mean invalid arguments.
            If String.IsNullOrWhiteSpace(contexto) Then
                resultado.status = 400
                resultado.message = "El contexto no puede estar vacío"
                Return resultado
            End If

            If lstCampos Is Nothing OrElse Not lstCampos.Any() Then
                resultado.status = 400
                resultado.message = "Debe proporcionar al menos un campo para obtener sugerencias"
                Return resultado
            End If

            ' A single field with a blank nombre_campo rejects the whole list; none are sent.
            For Each campo In lstCampos
                If String.IsNullOrWhiteSpace(campo.nombre_campo) Then
                    resultado.status = 400
                    resultado.message = "Todos los campos deben tener un nombre_campo válido"
                    Return resultado
                End If
            Next

            Dim client As New RestClient(cfg_Configuracion.Param_URL_API_IA_ZENTANIX)
            client.Timeout = 360000
            client.AddDefaultHeader("Authorization", $"Bearer {cfg_Configuracion.Param_TOKEN_API_IA_ZENTANIX}")
            ' The Content-Type default header duplicates what the body parameter below already
            ' sets.
            client.AddDefaultHeader("Content-Type", "application/json")

            Dim strResource As String = cfg_Configuracion.Param_PREFIJO_URL_SUGERENCIA_CAMPOS_IA
            Dim strRequest As New RestRequest(strResource, Method.POST)

            Dim body As New Dictionary(Of String, Object) From {
                {"context", contexto},
                {"campos", lstCampos}
            }

            ' Ignore drops null properties of each sugerencia_campos_request from the payload
            ' instead of sending them as null.
            Dim jsonSerializerSettings As New JsonSerializerSettings With {
                .NullValueHandling = NullValueHandling.Ignore,
                .Formatting = Formatting.None
            }
            Dim bodyJson As String = JsonConvert.SerializeObject(body, jsonSerializerSettings)
            strRequest.AddParameter("application/json", bodyJson, ParameterType.RequestBody)

            response = client.Execute(strRequest)

            ' Checked before the status code because a transport failure (DNS, refused connection,
            ' timeout) leaves no usable HTTP status; status 0 marks these cases.
            If response.ErrorException IsNot Nothing Then
                resultado.status = 0
                resultado.message = $"Error de conexión: {response.ErrorMessage}"
                Return resultado
            End If

            Select Case response.StatusCode
                Case Net.HttpStatusCode.OK
                    ' A 200 with an empty body, or one that FromJson cannot turn into an object,
                    ' keeps success False while status stays 200.
                    If String.IsNullOrWhiteSpace(response.Content) Then
                        resultado.status = 200
                        resultado.message = "La respuesta de la API está vacía"
                        Return resultado
                    End If

                    Dim respuesta = sugerencia_campos_response.FromJson(response.Content)

                    If respuesta Is Nothing Then
                        resultado.status = 200
                        resultado.message = "No se pudo deserializar la respuesta de la API"
                        Return resultado
                    End If

                    ' An OK reply with no suggestions is treated as success with an empty campos
                    ' list. DeserializarRespuesta treats the same case as an error.
                    If respuesta.campos Is Nothing OrElse Not respuesta.campos.Any Then
                        resultado.status = 200
                        resultado.success = True
                        resultado.message = "La respuesta no contiene sugerencias de campos"
                        Return resultado
                    End If

                    resultado.status = 200
                    resultado.success = True
                    resultado.message = "Sugerencias obtenidas exitosamente"
                    ' The list from the API replaces the empty one created at the start.
                    resultado.campos = respuesta.campos
                    Return resultado

                Case Net.HttpStatusCode.BadRequest
                    resultado.status = 400
                    resultado.message = $"Solicitud incorrecta: {ObtenerMensajeError(response.Content)}"
                    Return resultado
                Case Net.HttpStatusCode.Unauthorized
                    resultado.status = 401
                    resultado.message = "Error de autenticación: Token inválido o expirado"
                    Return resultado
                Case Net.HttpStatusCode.InternalServerError
                    resultado.status = 500
                    resultado.message = $"Error interno del servidor: {ObtenerMensajeError(response.Content)}"
                    Return resultado
                Case Else
                    ' Any other code passes through numerically. For example, a 404 with body "not
                    ' found" yields status 404 and "Error HTTP 404: not found".
                    resultado.status = CInt(response.StatusCode)
                    resultado.message = $"Error HTTP {CInt(response.StatusCode)}: {ObtenerMensajeError(response.Content)}"
                    Return resultado
            End Select
        Catch ex As JsonException
            resultado.status = 0
            resultado.message = $"Error al procesar JSON: {ex.Message}"
            Return resultado
        Catch ex As TimeoutException
            resultado.status = 0
            resultado.message = "La solicitud a la API excedió el tiempo de espera. Intente nuevamente."
            Return resultado
        Catch ex As Exception
            resultado.status = 0
            resultado.message = $"Error inesperado: {ex.Message}"
            Return resultado
        Finally
            ' Clearing the local in Finally has no effect on resultado, which was already
            ' returned.
            If response IsNot Nothing Then response = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Configurar y crear una instancia del cliente REST con la configuración estándar
    ''' </summary>
    ''' <returns>RestClient configurado con timeout, autenticación y headers necesarios</returns>
    Private Shared Function ConfigurarClienteRest() As RestClient
        Dim client As New RestClient(cfg_Configuracion.Param_URL_API_IA_ZENTANIX)
        ' Six-second timeout, much shorter than the six minutes the public methods use.
        client.Timeout = 6000
        client.AddDefaultHeader("Authorization", $"{"Bearer"} {cfg_Configuracion.Param_TOKEN_API_IA_ZENTANIX}")
        client.AddDefaultHeader("Content-Type", "application/json")
        Return client
    End Function

    ''' <summary>
    ''' Construir el request HTTP para obtener sugerencias de campos
    ''' </summary>
    ''' <param name="contexto">Descripción del contexto (ej: "database colors for products")</param>
    ''' <param name="lstCampos">Lista de campos sin sugerencias</param>
    ''' <returns>RestRequest configurado con método POST y body JSON</returns>
    Private Shared Function ConstruirRequestGetSugerencias(contexto As String, lstCampos As List(Of sugerencia_campos_request)) As RestRequest
        ' Uses a fixed resource path, whereas GetSugerenciasCampos reads its path from
        ' cfg_Configuracion.Param_PREFIJO_URL_SUGERENCIA_CAMPOS_IA.
        Dim strResource As String = "/get_autocomplete_info"
        Dim strRequest As New RestRequest(strResource, Method.POST)
        Dim body As New Dictionary(Of String, Object) From {
            {"context", contexto},
            {"campos", lstCampos}
        }
        Dim jsonSerializerSettings As New JsonSerializerSettings With {
            .NullValueHandling = NullValueHandling.Ignore,
            .Formatting = Formatting.None
        }
        Dim bodyJson As String = JsonConvert.SerializeObject(body, jsonSerializerSettings)
        strRequest.AddParameter("application/json", bodyJson, ParameterType.RequestBody)
        Return strRequest
    End Function

    ''' <summary>
    ''' Procesar la respuesta HTTP y deserializar el contenido JSON
    ''' </summary>
    ''' <param name="response">Respuesta HTTP de la API</param>
    ''' <param name="strError">Parámetro de salida para mensajes de error detallados</param>
    ''' <returns>sugerencia_campos_response si exitoso, Nothing si hubo error</returns>
    Private Shared Function ProcesarRespuesta(response As IRestResponse, ByRef strError As String) As sugerencia_campos_response
        ' Returns Nothing on every failure and sets strError only then, so a non-null result means
        ' strError was left untouched.
        If response.ErrorException IsNot Nothing Then
            strError = $"Error de conexión: {response.ErrorMessage}"
            Return Nothing
        End If

        Select Case response.StatusCode
            Case Net.HttpStatusCode.OK
                Return DeserializarRespuesta(response.Content, strError)
            Case Net.HttpStatusCode.BadRequest
                ' Same mapping as GetSugerenciasCampos, but the numeric code goes into the message
                ' text, since there is no status field to carry it.
                strError = $"Solicitud incorrecta (400): {ObtenerMensajeError(response.Content)}"
                Return Nothing
            Case Net.HttpStatusCode.Unauthorized
                strError = "Error de autenticación (401): Token inválido o expirado"
                Return Nothing
            Case Net.HttpStatusCode.InternalServerError
                strError = $"Error interno del servidor (500): {ObtenerMensajeError(response.Content)}"
                Return Nothing
            Case Else
                strError = $"Error ({CInt(response.StatusCode)}): {ObtenerMensajeError(response.Content)}"
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Deserializar contenido JSON a objeto sugerencia_campos_response
    ''' </summary>
    ''' <param name="contenidoJson">Contenido JSON de la respuesta</param>
    ''' <param name="strError">Parámetro de salida para mensajes de error</param>
    ''' <returns>sugerencia_campos_response deserializado o Nothing si hubo error</returns>
    Private Shared Function DeserializarRespuesta(contenidoJson As String, ByRef strError As String) As sugerencia_campos_response
        Try
            ' Each rejection returns Nothing with its own message. Any exception from FromJson is
            ' caught and reported the same way, so this method does not throw.
            If String.IsNullOrWhiteSpace(contenidoJson) Then
                strError = "La respuesta de la API está vacía"
                Return Nothing
            End If

            Dim respuesta = sugerencia_campos_response.FromJson(contenidoJson)
            If respuesta Is Nothing Then
                strError = "No se pudo deserializar la respuesta de la API"
                Return Nothing
            End If
            ' Here an empty or missing campos list is a failure. GetSugerenciasCampos accepts it
            ' as a successful empty result.
            If respuesta.campos Is Nothing OrElse Not respuesta.campos.Any Then
                strError = "La respuesta no contiene sugerencias de campos"
                Return Nothing
            End If
            Return respuesta
        Catch ex As Exception
            strError = $"Error al deserializar respuesta: {ex.Message}"
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Extraer mensaje de error de una respuesta con error
    ''' </summary>
    ''' <param name="contenido">Contenido de la respuesta HTTP</param>
    ''' <returns>Mensaje de error limpio</returns>
    Private Shared Function ObtenerMensajeError(contenido As String) As String
        Try
            ' Null, empty or whitespace content gives the fixed "Sin detalles del error"; anything
            ' else is returned trimmed, so callers may receive a full raw response body as the
            ' message.
            If String.IsNullOrWhiteSpace(contenido) Then
                Return "Sin detalles del error"
            End If
            Return contenido.Trim
        Catch ex As Exception
            Return "Error al procesar mensaje de error"
        End Try

    End Function

End Class
End Namespace
