' Uploads, downloads and deletes the files attached to foto entities through a SOAP image service
' whose URL is read from the parametro table, with a default if unset. Each method creates its own
' service proxy and fills a wsImg.imagen request from the foto's NOMBRE and PATH extras and its
' id. The PATH is combined with the FOLDER_ROOT parameter to form the remote location. Downloads
' decode the returned Base64 content into the same foto object. The list variants run only when
' the USA_WEBSERVICE_FOTOS setting is on, and they gather distinct error messages instead of
' stopping at the first failure.
Imports modEntities
Imports modFunciones

Namespace modWebServices
Public Class ClsFoto

#Region "WEB SERVICE"

    ''' <summary>   
    ''' Determines whether the photo web service is available.
    ''' </summary>
    ''' <returns>
    ''' True if URL Web Service existe.
    ''' </returns>
    Public Shared Function WebServiceAvailable()
        ' Obtener la URL del archivo WSDL en el web service
        Dim objetoWS As New wsImg.ZentanixWsdl
        ' The value is trimmed before the Uri constructor parses it. That constructor sits outside
        ' the Try, so a malformed URL raises an exception rather than returning False.
        objetoWS.Url = parametro.GetValor("FOTOS API ZENTANIX", "http://ws.example/servicio_web/ws_imagen.php", "URL Para la API SOAP de Fotos", ClsEnumerados.Acceso.PRIVADO, "SISTEMA").Trim

        ' Crear un objeto Uri para analizar la URL
        Dim uri As New Uri(objetoWS.Url)
        Dim host As String = uri.Host

        ' Intentar obtener la dirección IP del host
        Try
            ' A failed DNS lookup throws into the Catch and yields False. If the lookup succeeds
            ' with an empty address list, no ping is made and the function returns True.
            Dim ipHostEntry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(host)
            If (ipHostEntry.AddressList.Count <> 0) Then
                ' A ping that fails returns False, and a ping that throws is also caught and
                ' returns False.
                If Not My.Computer.Network.Ping(host) Then
                    Return False
                End If
            End If
        Catch
            Return False
        End Try
        Return True
    End Function

    Public Shared Sub SetWsFoto(ByVal foto As foto, Optional ByVal obj As String = Nothing)
        Dim objetoWS As New wsImg.ZentanixWsdl
        objetoWS.Url = parametro.GetValor("FOTOS API ZENTANIX", "http://ws.example/servicio_web/ws_imagen.php", "URL Para la API SOAP de Fotos", ClsEnumerados.Acceso.PRIVADO, "SISTEMA").Trim

        Dim imgWS As New wsImg.imagen
        With imgWS
            ' The name and, below, the extension are both taken from the lowercased NOMBRE extra,
            ' so the service always receives lowercase file names.
            .nombre = FuncUtiles.GetFileNameFromPath(foto.getAdicional("NOMBRE").ToLower)

            Dim _rootFolder As String = parametro.GetValor("FOLDER_ROOT", "/tmp/", "Carpeta raiz de las imagenes", ClsEnumerados.Acceso.PRIVADO, "SISTEMA").Trim
            .ubicacion = foto.getAdicional("PATH")
            ' The root is prepended only when it is missing. For example, root "/tmp/" with PATH
            ' "img/a" gives "/tmp/img/a", while "/tmp/img/a" stays as it is.
            If Not .ubicacion.StartsWith(_rootFolder) Then .ubicacion = _rootFolder & .ubicacion

            .extension = FuncUtiles.GetExtensionFromPath(foto.getAdicional("NOMBRE").ToLower)
            .id = foto.id
            .error = False

            ' With nothing pending to save, the sub returns before any service call and leaves the
            ' foto unchanged.
            If foto.vArchivoAGuardar Is Nothing Then
                Exit Sub
            Else
                ' Images are decoded and re-encoded in their own RawFormat before the Base64
                ' conversion. Other files are sent as Base64 of the raw bytes.
                If foto.vEsImagen Then
                    Dim _img As Image = FuncUtiles.Bytes2Image(foto.vArchivoAGuardar)
                    .contenido = FuncUtiles.ImageToBase64String(_img, _img.RawFormat)
                Else
                    .contenido = FuncUtiles.BytesToBase64String(foto.vArchivoAGuardar)
                End If
            End If
        End With

        Try
            Dim returnThumb As String

            If foto.vEsImagen Then
                ' The thumbnail width comes from a parameter with a default of 100 and is passed
                ' to subirImagen.
                Dim _anchoThumb As Integer = parametro.GetValor("ANCHO THUMB IMAGENES", "100", "Propiedad ANCHO para el tamaño de las fotos de los productos", ClsEnumerados.Acceso.PRIVADO, "IMAGENES")
                returnThumb = objetoWS.subirImagen("ws-key-placeholder", imgWS, _anchoThumb)
                ' Parsing the reply as JSON means a malformed response raises inside this Try,
                ' just as a failed call does.
                Dim _resp As wsImg.ZentanixWsdl.ws_subir_archivo_response = wsImg.ZentanixWsdl.ws_subir_archivo_response.FromJson(returnThumb)
            Else
                returnThumb = objetoWS.subirArchivo("ws-key-placeholder", imgWS)
                Dim _resp As wsImg.ZentanixWsdl.ws_subir_archivo_response = wsImg.ZentanixWsdl.ws_subir_archivo_response.FromJson(returnThumb)
            End If
            ' The pending bytes are cleared only after the call and the parse succeed. On failure
            ' they stay set, so a later call can upload them again.
            foto.vArchivoAGuardar = Nothing
        Catch ex As System.Exception
            ' Only the message is kept. GetWsFotos and GetWsFotosReales rely on that message to
            ' drop duplicate errors.
            Throw New System.Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills foto.foto with the preview content, and returns the same foto object it receives.
    ''' </summary>
    Public Shared Function GetWsFoto(ByRef foto As foto) As foto
        Return GetFoto(foto, False)
    End Function

    ''' <summary>
    ''' Fills foto.fotoReal with the full-size content, and returns the same foto object it
    ''' receives.
    ''' </summary>
    Public Shared Function GetWsFotoReal(ByRef foto As foto) As foto
        Return GetFoto(foto, True)
    End Function

    Private Shared Function GetFoto(ByRef foto As foto, real As Boolean) As foto
        Dim objetoWS As New wsImg.ZentanixWsdl
        objetoWS.Url = parametro.GetValor("FOTOS API ZENTANIX", "http://ws.example/servicio_web/ws_imagen.php", "URL Para la API SOAP de Fotos", ClsEnumerados.Acceso.PRIVADO, "SISTEMA").Trim

        Dim imgWS As New wsImg.imagen

        Try
            With imgWS
                .nombre = FuncUtiles.GetFileNameFromPath(foto.getAdicional("NOMBRE").ToLower)
                Dim _rootFolder As String = parametro.GetValor("FOLDER_ROOT", "/tmp", "Carpeta raiz de las imagenes", ClsEnumerados.Acceso.PRIVADO, "SISTEMA").Trim
                .ubicacion = foto.getAdicional("PATH")
                ' Stripping and then re-adding the root yields exactly one root prefix. For
                ' example, root "/tmp" with PATH "/tmp/img/a" gives "/img/a", then "/tmp/img/a".
                If .ubicacion.StartsWith(_rootFolder) Then
                    .ubicacion = .ubicacion.Substring(_rootFolder.Length)
                End If
                .ubicacion = _rootFolder & .ubicacion
                ' Collapses the double slash produced when the root ends with "/" and the path
                ' starts with one, so "/tmp/" plus "/img" becomes "/tmp/img".
                .ubicacion = .ubicacion.Replace("//", "/")
                .extension = FuncUtiles.GetExtensionFromPath(foto.getAdicional("NOMBRE").ToLower)
                .id = foto.id

                ' If the name or location is blank, or the id is not positive, no request is made
                ' and the foto is returned untouched.
                If Not String.IsNullOrWhiteSpace(.nombre) AndAlso Not String.IsNullOrWhiteSpace(.ubicacion) AndAlso foto.id > 0 Then
                    .error = False

                    If real Then
                        If foto.vEsImagen Then
                            .contenido = objetoWS.obtenerImagenReal("ws-key-placeholder", imgWS)
                        Else
                            .contenido = objetoWS.obtenerArchivo("ws-key-placeholder", imgWS)
                        End If
                        foto.fotoReal = FuncUtiles.BytesFromBase64String(imgWS.contenido)
                    Else
                        If foto.vEsImagen Then
                            .contenido = objetoWS.obtenerImagen("ws-key-placeholder", imgWS)
                            foto.foto = FuncUtiles.BytesFromBase64String(imgWS.contenido)
                        Else
                            ' Non-image previews never call the service. They use a local icon
                            ' chosen from the file name and converted to bytes.
                            foto.foto = FuncUtiles.Image2Bytes(foto.vIconoArchivo(foto.vAdicNombreArchivo))
                        End If
                    End If
                Else
                    ' la foto no esta actualmente guardada en el webservice
                End If
            End With
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try

        Return foto
    End Function

    ''' <summary>
    ''' Each foto is fetched on its own, so one failure does not stop the rest. Repeated messages
    ''' are shown once, joined with " | ", and only when mostrarMje is true.
    ''' </summary>
    Public Shared Sub GetWsFotos(ByRef lstFoto As List(Of foto), Optional mostrarMje As Boolean = True)
        ' Permite conectarse al web service / si el pagina / detalle tiene configuracion webservice
        If cfg_Configuracion.Param_USA_WEBSERVICE_FOTOS Then
            Dim listaErrores As New List(Of String)

            For Each foto As foto In lstFoto
                Try
                    GetWsFoto(foto)
                Catch ex As Exception
                    If Not listaErrores.Contains(ex.Message) Then listaErrores.Add(ex.Message)
                End Try
            Next

            If listaErrores.Count > 0 Then
                If (mostrarMje) Then MessageBox.Show(String.Join(" | ", listaErrores))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as GetWsFotos, but it fills fotoReal through GetWsFotoReal.
    ''' </summary>
    Public Shared Sub GetWsFotosReales(ByRef lstFoto As List(Of foto), Optional mostrarMje As Boolean = True)
        ' Permite conectarse al web service / si el pagina / detalle tiene configuracion webservice
        If cfg_Configuracion.Param_USA_WEBSERVICE_FOTOS Then
            Dim listaErrores As New List(Of String)

            For Each foto As foto In lstFoto
                Try
                    GetWsFotoReal(foto)
                Catch ex As Exception
                    If Not listaErrores.Contains(ex.Message) Then listaErrores.Add(ex.Message)
                End Try
            Next

            If listaErrores.Count > 0 Then
                If (mostrarMje) Then MessageBox.Show(String.Join(" | ", listaErrores))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False when the delete request was sent and True when required data was missing.
    ''' Exceptions are rethrown rather than returned as True.
    ''' </summary>
    Public Shared Function EliminarWsFoto(foto As foto) As Boolean
        Dim objetoWS As New wsImg.ZentanixWsdl
        objetoWS.Url = parametro.GetValor("FOTOS API ZENTANIX", "http://ws.example/servicio_web/ws_imagen.php", "URL Para la API SOAP de Fotos", ClsEnumerados.Acceso.PRIVADO, "SISTEMA").Trim

        Dim imgWS As New wsImg.imagen

        Try
            With imgWS
                .nombre = FuncUtiles.GetFileNameFromPath(foto.getAdicional("NOMBRE").ToLower)
                ' Unlike GetFoto, the root is not trimmed here and double slashes are not
                ' collapsed.
                Dim _rootFolder As String = parametro.GetValor("FOLDER_ROOT", "/tmp", "Carpeta raiz de las imagenes", ClsEnumerados.Acceso.PRIVADO, "SISTEMA")
                .ubicacion = foto.getAdicional("PATH")
                If .ubicacion.StartsWith(_rootFolder) Then
                    .ubicacion = .ubicacion.Substring(_rootFolder.Length)
                End If
                .ubicacion = _rootFolder & .ubicacion
                .extension = FuncUtiles.GetExtensionFromPath(foto.getAdicional("NOMBRE").ToLower)
                .id = foto.id

                ' The check here requires a non-blank extension, whereas GetFoto checks the name.
                If .id > 0 AndAlso Not String.IsNullOrWhiteSpace(.extension) AndAlso Not String.IsNullOrWhiteSpace(.ubicacion) Then
                    .error = False

                    objetoWS.eliminarArchivo("ws-key-placeholder", imgWS)
                Else
                    .error = True
                End If
            End With
        Catch ex As System.Exception
            imgWS.error = True
            Throw New System.Exception(ex.Message)
        End Try
        Return imgWS.error
    End Function

#End Region

End Class
End Namespace
