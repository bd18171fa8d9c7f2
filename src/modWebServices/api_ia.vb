' Calls a REST AI service, authenticated with a bearer token from configuration, to extract data
' from purchase invoices and to suggest values for form fields. Invoice extraction has a
' synchronous form and a job form. In the job form, SubmitJobExtractDataFromFcCompra posts the
' same payload, and GetJobResult is then polled with the job id. Both forms report failure through
' the ByRef strError and return the trimmed body, from which ParseMensajeError pulls the "error"
' property. GetSugerenciasCampos validates its input, posts the context and fields, and maps every
' outcome into a sugerencia_campos_response. The private helpers split the same suggestion request
' and reply handling into steps, using a much shorter timeout.
Imports RestSharp
Imports Newtonsoft.Json
Imports modEntities

Namespace modWebServices
Public Class api_ia


    ''' <summary>
    ''' Sends the invoice files and waits for the extraction. On 200 it returns the body as is. On
    ''' any other status it returns the trimmed body and copies it into strError, or a connection
    ''' message when no response was received. strError is left
    ''' untouched on success, so callers can pass an empty string and test it afterwards.
    ''' </summary>
    Public Shared Function ExtractDataFromFcCompra(lstFileBase64 As List(Of String), Proveedor As proveedor,
                                                   Optional lstUltimasFc As List(Of fc_compra_json) = Nothing,
                                                   Optional strTipoIvas As String = "",
                                                   Optional strTiposFc As String = "",
                                                   Optional ByRef strError As String = "") As String

        ' The RestSharp timeout is in milliseconds, so 360000 is six minutes. A new client is
        ' built on each call, so changes to the URL or token configuration apply to the next
        ' request.
        Dim client = New RestClient(cfg_Configuracion.Param_URL_API_IA_ZENTANIX) With {.Timeout = 360000}
        client.AddDefaultHeader("Authorization", String.Format("{0} {1}", "Bearer", cfg_Configuracion.Param_TOKEN_API_IA_ZENTANIX))
        ExtractDataFromFcCompra = ""

        Dim strResource As String = (cfg_Configuracion.Param_PREFIJO_URL_IMPORTAR_FACTURA_IA)
        Dim request = New RestRequest(strResource, Method.POST)
        Dim dictJson As New Dictionary(Of String, Object)

        Dim dictProveedor As New Dictionary(Of String, String)
        ' The body sent is {"proveedor":{"cuit","nombre"}, optional "tipos_iva", optional
        ' "tipos_fc", "files":[base64...], optional "otras_facturas"}. Proveedor.Entidad must not
        ' be Nothing.
        dictProveedor.Add("cuit", Proveedor.Entidad.cuil)
        dictProveedor.Add("nombre", Proveedor.razon_social)
        dictJson.Add("proveedor", dictProveedor)

        If Not String.IsNullOrWhiteSpace(strTipoIvas) Then
            dictJson.Add("tipos_iva", strTipoIvas)
        End If

        If Not String.IsNullOrWhiteSpace(strTiposFc) Then
            dictJson.Add("tipos_fc", strTiposFc)
        End If

        dictJson.Add("files", lstFileBase64)

        If Not lstUltimasFc Is Nothing AndAlso lstUltimasFc.Any Then
            ' The previous invoices are serialized separately, so "otras_facturas" arrives as a
            ' JSON string holding an array, not as a nested array.
            Dim lstUltimasFcJson As String = JsonConvert.SerializeObject(lstUltimasFc)
            dictJson.Add("otras_facturas", lstUltimasFcJson)
        End If

        Dim strJson As String = JsonConvert.SerializeObject(dictJson)
        request.AddParameter("application/json", strJson, ParameterType.RequestBody)

        Dim response As IRestResponse = client.Execute(request)

        If response.StatusCode = System.Net.HttpStatusCode.OK Then
            Return response.Content
        Else
            ' ErrorException is set when no HTTP answer arrived, such as a network failure or
            ' timeout, and then strError gets the connection text. Otherwise strError gets the
            ' server body.
            strError = If(response.ErrorException IsNot Nothing, $"Error de conexión: {response.ErrorMessage}", response.Content.Trim)
            Return response.Content.Trim
        End If

    End Function
    ''' <summary>
    ''' Builds the same payload as ExtractDataFromFcCompra but posts it to the fixed resource
    ''' "v1/submit_fc_compra_job". Both 200 and 202 count as success. The body is returned as is,
    ''' and the caller takes the job id from it.
    ''' </summary>
    Public Shared Function SubmitJobExtractDataFromFcCompra(lstFileBase64 As List(Of String), Proveedor As proveedor,
                                                   Optional lstUltimasFc As List(Of fc_compra_json) = Nothing,
                                                   Optional strTipoIvas As String = "",
                                                   Optional strTiposFc As String = "",
                                                   Optional ByRef strError As String = "") As String
        Dim client = New RestClient(cfg_Configuracion.Param_URL_API_IA_ZENTANIX) With {.Timeout = 360000}
        client.AddDefaultHeader("Authorization", String.Format("{0} {1}", "Bearer", cfg_Configuracion.Param_TOKEN_API_IA_ZENTANIX))
        SubmitJobExtractDataFromFcCompra = ""

        Dim strResource As String = "v1/submit_fc_compra_job"
        Dim request = New RestRequest(strResource, Method.POST)
        Dim dictJson As New Dictionary(Of String, Object)

        Dim dictProveedor As New Dictionary(Of String, String)
        dictProveedor.Add("cuit", Proveedor.Entidad.cuil)
        dictProveedor.Add("nombre", Proveedor.razon_social)
        dictJson.Add("proveedor", dictProveedor)

        If Not String.IsNullOrWhiteSpace(strTipoIvas) Then
            dictJson.Add("tipos_iva", strTipoIvas)
        End If

        If Not String.IsNullOrWhiteSpace(strTiposFc) Then
            dictJson.Add("tipos_fc", strTiposFc)
        End If

        dictJson.Add("files", lstFileBase64)

        If Not lstUltimasFc Is Nothing AndAlso lstUltimasFc.Any Then
            Dim lstUltimasFcJson As String = JsonConvert.SerializeObject(lstUltimasFc)
            dictJson.Add("otras_facturas", lstUltimasFcJson)
        End If

        Dim strJson As String = JsonConvert.SerializeObject(dictJson)
        request.AddParameter("application/json", strJson, ParameterType.RequestBody)

        Dim response As IRestResponse = client.Execute(request)

        If response.StatusCode = System.Net.HttpStatusCode.OK OrElse response.StatusCode = System.Net.HttpStatusCode.Accepted Then
            Return response.Content
        Else
            strError = If(response.ErrorException IsNot Nothing, $"Error de conexión: {response.ErrorMessage}", response.Content.Trim)
            Return response.Content.Trim
        End If

    End Function

    ''' <summary>
    ''' The job id is placed unescaped into the path. Both 200 and 202 count as success, so the
    ''' caller must tell a pending job from a finished one by reading the body. strError is written
    ''' only for other statuses or when no response arrived.
    ''' </summary>
    Public Shared Function GetJobResult(jobId As String, Optional ByRef strError As String = "") As String
        Dim client = New RestClient(cfg_Configuracion.Param_URL_API_IA_ZENTANIX) With {.Timeout = 360000}
        client.AddDefaultHeader("Authorization", String.Format("{0} {1}", "Bearer", cfg_Configuracion.Param_TOKEN_API_IA_ZENTANIX))
        GetJobResult = ""

        Dim strResource As String = $"v1/check_fc_compra_job/{jobId}"
        Dim request = New RestRequest(strResource, Method.GET)

        Dim response As IRestResponse = client.Execute(request)

        If response.StatusCode = System.Net.HttpStatusCode.OK OrElse response.StatusCode = System.Net.HttpStatusCode.Accepted Then
            Return response.Content
        Else
            strError = If(response.ErrorException IsNot Nothing, $"Error de conexión: {response.ErrorMessage}", response.Content.Trim)
            Return response.Content.Trim
        End If

    End Function

    ''' <summary>
    ''' Expects a flat JSON object, for example {"error":"CUIT inválido"} returns "CUIT inválido".
    ''' An object without "error" returns the unknown-format text. A body that is not an object, or
    ''' has object or array values, makes deserialization throw and returns the processing text.
    ''' </summary>
    Public Shared Function ParseMensajeError(strJson As String) As String
        Try
            Dim objError As Dictionary(Of String, String) = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(strJson)
            If Not objError Is Nothing AndAlso objError.ContainsKey("error") Then
                Return objError("error")
            Else
                Return "Error inesperado. El servidor respondió con un formato desconocido."
            End If
        Catch ex As Exception
            Return "Error inesperado. No se pudo procesar la respuesta del servidor."
        End Try
    End Function

    ''' <summary>
    ''' Never returns Nothing. success is True only for a 200 with a parseable body. status holds
    ''' the HTTP code, 400 for local validation failures, and 0 for connection failures or caught
    ''' exceptions.
    ''' </summary>
    Public Shared Function GetSugerenciasCampos(contexto As String, lstCampos As List(Of sugerencia_campos_request)) As sugerencia_campos_response
        Dim resultado As New sugerencia_campos_response() With {
            .success = False,
            .status = 0,
            .message = "",
            .campos = New List(Of sugerencia_campos_response.campo_sugerencia)()
        }

        Dim response As IRestResponse = Nothing

        Try
            ' The checks run in order: context, then a non-empty list, then each nombre_campo. The
            ' first failure returns at once, so no request is sent.
            If String.IsNullOrWhiteSpace(contexto) Then
                resultado.status = 400
                resultado.message = "El contexto no puede estar vacío"
                Return resultado
            End If

            If lstCampos Is Nothing OrElse Not lstCampos.Any Then
                resultado.status = 400
                resultado.message = "Debe proporcionar al menos un campo para obtener sugerencias"
                Return resultado
            End If

            For Each campo In lstCampos


                If String.IsNullOrWhiteSpace(campo.nombre_campo) Then
                    resultado.status = 400
                    resultado.message = "Todos los campos deben tener un nombre_campo válido"
                    Return resultado
                End If

            Next

            Dim client = New RestClient(cfg_Configuracion.Param_URL_API_IA_ZENTANIX) With {.Timeout = 360000}
            client.AddDefaultHeader("Authorization", String.Format("{0} {1}", "Bearer", cfg_Configuracion.Param_TOKEN_API_IA_ZENTANIX))
            ' Content-Type is added as a default header even though the body parameter below
            ' already names application/json.
            client.AddDefaultHeader("Content-Type", "application/json")

            Dim strResource As String = cfg_Configuracion.Param_PREFIJO_URL_SUGERENCIA_CAMPOS_IA
            Dim request = New RestRequest(strResource, Method.POST)

            Dim dictJson As New Dictionary(Of String, Object)
            dictJson.Add("context", contexto)
            dictJson.Add("campos", lstCampos)

            Dim jsonSerializerSettings = New Newtonsoft.Json.JsonSerializerSettings()
            ' Null properties of each sugerencia_campos_request are left out of the JSON instead
            ' of being sent as null.
            jsonSerializerSettings.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
            jsonSerializerSettings.Formatting = Newtonsoft.Json.Formatting.None

            Dim strJson As String = JsonConvert.SerializeObject(dictJson, jsonSerializerSettings)

            request.AddParameter("application/json", strJson, ParameterType.RequestBody)

            response = client.Execute(request)

            ' This is checked before the status, because when no response arrived the StatusCode
            ' is 0 and not a server answer.
            If response.ErrorException IsNot Nothing Then
                resultado.status = 0
                resultado.message = $"Error de conexión: {response.ErrorMessage}"
                Return resultado
            End If

            Select Case response.StatusCode
                Case System.Net.HttpStatusCode.OK
                    If String.IsNullOrWhiteSpace(response.Content) Then
                        resultado.status = 200
                        resultado.message = "La respuesta de la API está vacía"
                        Return resultado
                    End If

                    Dim respuestaDeserializada As sugerencia_campos_response = sugerencia_campos_response.FromJson(response.Content)

                    If respuestaDeserializada Is Nothing Then
                        resultado.status = 200
                        resultado.message = "No se pudo deserializar la respuesta de la API"
                        Return resultado
                    End If

                    ' An empty suggestion list still counts as success, and campos stays the empty
                    ' list created above, so callers can iterate it without a null check.
                    If respuestaDeserializada.campos Is Nothing OrElse Not respuestaDeserializada.campos.Any Then
                        resultado.status = 200
                        resultado.success = True
                        resultado.message = "La respuesta no contiene sugerencias de campos"
                        Return resultado
                    End If

                    resultado.status = 200
                    resultado.success = True
                    resultado.message = "Sugerencias obtenidas exitosamente"
                    resultado.campos = respuestaDeserializada.campos

                Case System.Net.HttpStatusCode.BadRequest
                    resultado.status = 400
                    resultado.message = $"Solicitud incorrecta: {ObtenerMensajeError(response.Content)}"

                Case System.Net.HttpStatusCode.Unauthorized
                    resultado.status = 401
                    resultado.message = "Error de autenticación: Token inválido o expirado"

                Case System.Net.HttpStatusCode.InternalServerError
                    resultado.status = 500
                    resultado.message = $"Error interno del servidor: {ObtenerMensajeError(response.Content)}"

                ' Any other code is passed through. For example, a 403 gives status 403 and the
                ' message "Error HTTP 403: " followed by the trimmed body, or "Sin detalles del
                ' error" when the body is blank.
                Case Else
                    resultado.status = CInt(response.StatusCode)
                    resultado.message = $"Error HTTP {CInt(response.StatusCode)}: {ObtenerMensajeError(response.Content)}"
            End Select

        Catch ex As JsonException
            resultado.status = 0
            resultado.message = $"Error al procesar JSON: {ex.Message}"

        Catch ex As TimeoutException
            resultado.status = 0
            resultado.message = "La solicitud a la API excedió el tiempo de espera. Intente nuevamente."

        Catch ex As Exception
            resultado.status = 0
            resultado.message = $"Error inesperado: {ex.Message}"

        Finally
            If response IsNot Nothing Then
                response = Nothing
            End If
        End Try

        Return resultado
    End Function


    ''' <summary>
    ''' Uses the same base URL and token as the public methods, but with a 6000 ms timeout, sixty
    ''' times shorter than their 360000 ms.
    ''' </summary>
    Private Shared Function ConfigurarClienteRest() As RestClient
        Dim client = New RestClient(cfg_Configuracion.Param_URL_API_IA_ZENTANIX) With {.Timeout = 6000}
        client.AddDefaultHeader("Authorization", String.Format("{0} {1}", "Bearer", cfg_Configuracion.Param_TOKEN_API_IA_ZENTANIX))
        client.AddDefaultHeader("Content-Type", "application/json")
        Return client
    End Function

    ''' <summary>
    ''' Builds the same body as GetSugerenciasCampos, with nulls omitted, but posts it to the fixed
    ''' resource "/get_autocomplete_info" instead of the configured prefix.
    ''' </summary>
    Private Shared Function ConstruirRequestGetSugerencias(contexto As String, lstCampos As List(Of sugerencia_campos_request)) As RestRequest
        Dim strResource As String = "/get_autocomplete_info"
        Dim request = New RestRequest(strResource, Method.POST)

        Dim dictJson As New Dictionary(Of String, Object)
        dictJson.Add("context", contexto)
        dictJson.Add("campos", lstCampos)

        Dim jsonSerializerSettings = New Newtonsoft.Json.JsonSerializerSettings()
        jsonSerializerSettings.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
        jsonSerializerSettings.Formatting = Newtonsoft.Json.Formatting.None

        Dim strJson As String = JsonConvert.SerializeObject(dictJson, jsonSerializerSettings)

        request.AddParameter("application/json", strJson, ParameterType.RequestBody)
        Return request
    End Function

    ''' <summary>
    ''' Returns Nothing on every failure and puts the reason in strError. Only a 200 whose body
    ''' parses into a non-empty campos list yields an object. Unlike GetSugerenciasCampos, an empty
    ''' suggestion list is treated as an error here.
    ''' </summary>
    Private Shared Function ProcesarRespuesta(response As IRestResponse, ByRef strError As String) As sugerencia_campos_response


        If response.ErrorException IsNot Nothing Then
            strError = $"Error de conexión: {response.ErrorMessage}"
            Return Nothing
        End If

        ' Procesar según código de estado
        Select Case response.StatusCode
            Case System.Net.HttpStatusCode.OK
                Return DeserializarRespuesta(response.Content, strError)

            Case System.Net.HttpStatusCode.BadRequest
                strError = $"Solicitud incorrecta (400): {ObtenerMensajeError(response.Content)}"

            Case System.Net.HttpStatusCode.Unauthorized
                strError = "Error de autenticación (401): Token inválido o expirado"

            Case System.Net.HttpStatusCode.InternalServerError
                strError = $"Error interno del servidor (500): {ObtenerMensajeError(response.Content)}"

            Case Else
                strError = $"Error ({CInt(response.StatusCode)}): {ObtenerMensajeError(response.Content)}"
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Checks for a blank body, a Nothing result and an empty campos list, in that order. Parse
    ''' exceptions are caught and reported through strError instead of being thrown.
    ''' </summary>
    Private Shared Function DeserializarRespuesta(contenidoJson As String, ByRef strError As String) As sugerencia_campos_response


        Try
            If String.IsNullOrWhiteSpace(contenidoJson) Then
                strError = "La respuesta de la API está vacía"
                Return Nothing
            End If

            Dim respuestaDeserializada As sugerencia_campos_response = sugerencia_campos_response.FromJson(contenidoJson)

            If respuestaDeserializada Is Nothing Then
                strError = "No se pudo deserializar la respuesta de la API"
                Return Nothing
            End If

            If respuestaDeserializada.campos Is Nothing OrElse Not respuestaDeserializada.campos.Any Then
                strError = "La respuesta no contiene sugerencias de campos"
                Return Nothing
            End If

            Return respuestaDeserializada

        Catch ex As Exception
            strError = $"Error al deserializar respuesta: {ex.Message}"
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns fixed text for a blank body and the trimmed body otherwise, so server details can be
    ''' appended to the status messages above.
    ''' </summary>
    Private Shared Function ObtenerMensajeError(contenido As String) As String
        Try
            If String.IsNullOrWhiteSpace(contenido) Then
                Return "Sin detalles del error"
            End If

            Return contenido.Trim()

        Catch ex As Exception
            Return "Error al procesar mensaje de error"
        End Try
    End Function

End Class
End Namespace
