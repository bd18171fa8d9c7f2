' Moves product photos and other files between local foto objects and a SOAP image service,
' reading the service URL from a system parameter on every call. Each public entry point builds a
' wsImg.imagen from the foto's "NOMBRE" and "PATH" extras and then uploads, downloads a thumbnail
' or original, deletes, or checks whether the file exists. The name is lowercased, and
' ArmarUbicacion rebuilds the folder under the configured root. ValidarRespuestaSubida checks each
' upload's JSON reply and throws messages that carry the full remote path. The list methods
' GetWsFotos and GetWsFotosReales run only when the photo web service setting is on, and they
' collect distinct error messages instead of stopping at the first failure.
Imports System.Drawing
Imports System.Windows.Forms
Imports modEntities
Imports modFunciones

Namespace modWebServices
Public Class ClsFoto
    ''' <summary>
    ''' The result starts as True and turns False only when the host resolves to at least one
    ''' address but does not answer a ping, or when the DNS lookup or the ping throws. Only the host
    ''' part of the URL is probed, so the port and path are never tested. The function declares no
    ''' return type, so the Boolean is returned as Object.
    ''' </summary>
    Public Shared Function WebServiceAvailable()
        Dim _ws As New wsImg.ZentanixWsdl
        _ws.Url = parametro.GetValor("FOTOS API ZENTANIX", "http://ws.example/servicio_web/ws_imagen.php", "URL Para la API SOAP de Fotos", ClsEnumerados.Acceso.SYS_ADMIN, "SISTEMA").Trim
        ' The Uri constructor throws when the configured value is not an absolute URL, and this
        ' happens before the Try, so that exception reaches the caller.
        Dim uriWs As New Uri(_ws.Url)
        Dim host As String = uriWs.Host
        WebServiceAvailable = True
        Try
            Dim isAddresInDns = System.Net.Dns.GetHostEntry(host).AddressList.Count() <> 0
            If isAddresInDns Then
                If Not My.Computer.Network.Ping(host) Then
                    WebServiceAvailable = False
                End If
            End If
        Catch ex As Exception
            WebServiceAvailable = False
        End Try

    End Function

    ''' <summary>
    ''' Uploads foto.vArchivoAGuardar. When it is Nothing, the request object is built but nothing
    ''' is sent. Images are decoded and re-encoded in their own RawFormat, then sent through
    ''' subirImagen with the thumbnail width. Other files go through subirArchivo as plain base64.
    ''' The obj parameter is not read.
    ''' </summary>
    Public Shared Sub SetWsFoto(foto As foto, Optional obj As String = Nothing)
        Dim _ws As New wsImg.ZentanixWsdl
        _ws.Url = parametro.GetValor("FOTOS API ZENTANIX", "http://ws.example/servicio_web/ws_imagen.php", "URL Para la API SOAP de Fotos", ClsEnumerados.Acceso.SYS_ADMIN, "SISTEMA").Trim
        Dim imagen As New wsImg.imagen
        With imagen
            ' Every method lowercases the name the same way, so upload, download, delete and
            ' existence checks all address the same remote name whatever case the stored extra
            ' had.
            Dim adicNomreArchivo = foto.getAdicional("NOMBRE").ToLower
            .nombre = FuncUtiles.GetFileNameFromPath(adicNomreArchivo)
            .ubicacion = ArmarUbicacion(foto.getAdicional("PATH"))

            .extension = FuncUtiles.GetExtensionFromPath(adicNomreArchivo)
            .id = foto.id
            .error = False
            If Not foto.vArchivoAGuardar Is Nothing Then
                If foto.vEsImagen Then
                    ' Decoding to an Image first means that bytes which are not a valid image
                    ' throw here, before any network call is made.
                    Using MyImage As Image = FuncUtiles.Bytes2Image(foto.vArchivoAGuardar)
                        .contenido = FuncUtiles.ImageToBase64String(MyImage, MyImage.RawFormat)
                    End Using
                Else
                    .contenido = FuncUtiles.BytesToBase64String(foto.vArchivoAGuardar)
                End If

                With imagen
                    Try
                        Dim vResp As String
                        If foto.vEsImagen Then
                            ' The width comes from a parameter whose default is "100", and it is
                            ' converted implicitly to Integer when assigned.
                            Dim anchoThumb As Integer = parametro.GetValor("ANCHO THUMB IMAGENES", "100", "Propiedad ANCHO para el tamaño de las fotos de los productos", ClsEnumerados.Acceso.SYS_ADMIN, "IMAGENES")
                            vResp = _ws.subirImagen("WS_KEY_PLACEHOLDER", imagen, anchoThumb)
                        Else
                            vResp = _ws.subirArchivo("WS_KEY_PLACEHOLDER", imagen)
                        End If
                        ValidarRespuestaSubida(vResp, imagen)
                        ' The bytes are cleared only after ValidarRespuestaSubida passes. On any
                        ' failure they stay on the foto, so a later call can resend them.
                        foto.vArchivoAGuardar = Nothing
                    Catch ex As Exception
                        ' The exception is rethrown with only its message, so the caller gets the
                        ' server or validation text but loses the original exception type.
                        Throw New Exception(ex.Message)
                    End Try
                End With

            End If
        End With
    End Sub

    ''' <summary>
    ''' An upload counts as successful only when the reply parses, is not Nothing, has Success set
    ''' and reports Size above zero. Each failure throws a message naming the joined path, for
    ''' example "/tmp/prod/a.jpg" for ubicacion "/tmp/prod" and nombre "a.jpg".
    ''' </summary>
    Private Shared Sub ValidarRespuestaSubida(strResp As String, img As wsImg.imagen)
        Dim rutaCompleta = ArmarRutaCompleta(img.ubicacion, img.nombre)
        Dim respuesta As wsImg.ZentanixWsdl.ws_subir_archivo_response = Nothing
        Try
            respuesta = wsImg.ZentanixWsdl.ws_subir_archivo_response.FromJson(strResp)
        Catch ex As Exception
            Throw New Exception($"No se pudo interpretar la respuesta del servidor de imágenes al subir '{rutaCompleta}': {ex.Message}")

        End Try

        If respuesta Is Nothing Then
            Throw New Exception($"El servidor de imágenes no devolvió respuesta al subir '{rutaCompleta}'.")

        End If

        If Not respuesta.Success Then
            ' A blank server message is replaced with fixed text, so the exception never ends with
            ' an empty reason.
            Dim msjSrv = If(String.IsNullOrWhiteSpace(respuesta.Message), "el servidor no informó el motivo", respuesta.Message.Trim)
            Throw New Exception($"El servidor de imágenes no pudo guardar '{rutaCompleta}': {msjSrv}")
        End If

        If respuesta.Size <= 0 Then
            Throw New Exception($"El servidor de imágenes informó que '{rutaCompleta}' se guardó con 0 bytes.")
        End If
    End Sub

    ''' <summary>
    ''' Fills foto.foto with the thumbnail, while GetWsFotoReal fills foto.fotoReal with the
    ''' original. Both delegate to GetFoto and return the same object they received.
    ''' </summary>
    Public Shared Function GetWsFoto(ByRef foto As foto) As foto
        Return GetFoto(foto, False)
    End Function
    Public Shared Function GetWsFotoReal(ByRef foto As foto) As foto
        Return GetFoto(foto, True)
    End Function
    ''' <summary>
    ''' Returns foto unchanged unless the name is non-blank, the rebuilt folder is non-blank and the
    ''' id is positive. ArmarUbicacion leaves the folder blank only when both FOLDER_ROOT and PATH
    ''' are empty.
    ''' </summary>
    Private Shared Function GetFoto(ByRef foto As foto, real As Boolean) As foto
        Dim _ws As New wsImg.ZentanixWsdl
        _ws.Url = parametro.GetValor("FOTOS API ZENTANIX", "http://ws.example/servicio_web/ws_imagen.php", "URL Para la API SOAP de Fotos", ClsEnumerados.Acceso.SYS_ADMIN, "SISTEMA").Trim
        Dim imagen As New wsImg.imagen
        Try
            With imagen
                Dim adicNomreArchivo = foto.getAdicional("NOMBRE").ToLower
                .nombre = FuncUtiles.GetFileNameFromPath(adicNomreArchivo)
                .ubicacion = ArmarUbicacion(foto.getAdicional("PATH"))
                .extension = FuncUtiles.GetExtensionFromPath(adicNomreArchivo)
                .id = foto.id

                If Not String.IsNullOrWhiteSpace(adicNomreArchivo) AndAlso Not String.IsNullOrWhiteSpace(.ubicacion) AndAlso foto.id > 0 Then
                    .error = False
                    If real Then
                        If foto.vEsImagen Then
                            'imagen original
                            .contenido = _ws.obtenerImagenReal("WS_KEY_PLACEHOLDER", imagen)
                        Else
                            .contenido = _ws.obtenerArchivo("WS_KEY_PLACEHOLDER", imagen)
                        End If
                        ' The service returns base64 text, which is decoded here into the bytes
                        ' stored on the foto.
                        foto.fotoReal = FuncUtiles.BytesFromBase64String(imagen.contenido)
                    Else
                        If foto.vEsImagen Then
                            'foto thumb
                            .contenido = _ws.obtenerImagen("WS_KEY_PLACEHOLDER", imagen)
                            foto.foto = FuncUtiles.BytesFromBase64String(imagen.contenido)
                        Else
                            ' For non-image files in thumbnail mode no request is made. The
                            ' preview is an icon chosen from vAdicNombreArchivo and converted to
                            ' bytes.
                            foto.foto = FuncUtiles.Image2Bytes(foto.vIconoArchivo(foto.vAdicNombreArchivo))
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return foto
    End Function

    ''' <summary>
    ''' Each foto is fetched on its own, and a failure is caught so the remaining ones still load.
    ''' Identical messages are kept once and shown joined by " | " when mostrarMje is True;
    ''' otherwise they are discarded. The foto objects are updated in place, and the list itself is
    ''' never replaced.
    ''' </summary>
    Public Shared Sub GetWsFotos(ByRef lstFoto As List(Of foto), Optional mostrarMje As Boolean = True)
        If cfg_Configuracion.Param_USA_WEBSERVICE_FOTOS Then
            Dim listaMsjs As New List(Of String)
            For Each foto In lstFoto
                Try
                    GetWsFoto(foto)
                Catch ex As Exception
                    If Not listaMsjs.Contains(ex.Message) Then
                        listaMsjs.Add(ex.Message)
                    End If
                End Try
            Next

            If listaMsjs.Count > 0 Then
                If mostrarMje Then
                    MessageBox.Show(String.Join(" | ", listaMsjs))
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same flow as GetWsFotos, but it downloads originals through GetWsFotoReal into fotoReal.
    ''' </summary>
    Public Shared Sub GetWsFotosReales(ByRef lstFoto As List(Of foto), Optional mostrarMje As Boolean = True)
        If cfg_Configuracion.Param_USA_WEBSERVICE_FOTOS Then
            Dim listaMsjs As New List(Of String)
            For Each foto In lstFoto
                Try
                    GetWsFotoReal(foto)
                Catch ex As Exception
                    If Not listaMsjs.Contains(ex.Message) Then
                        listaMsjs.Add(ex.Message)
                    End If
                End Try
            Next

            If listaMsjs.Count > 0 Then
                If mostrarMje Then
                    MessageBox.Show(String.Join(" | ", listaMsjs))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns False when the delete request was sent and True when it was skipped because the id
    ''' is not positive, the extension is blank or the folder is blank. Service errors are thrown,
    ''' not returned.
    ''' </summary>
    Public Shared Function EliminarWsFoto(foto As foto) As Boolean
        Dim _ws As New wsImg.ZentanixWsdl
        _ws.Url = parametro.GetValor("FOTOS API ZENTANIX", "http://ws.example/servicio_web/ws_imagen.php", "URL Para la API SOAP de Fotos", ClsEnumerados.Acceso.SYS_ADMIN, "SISTEMA").Trim
        Dim imagen As New wsImg.imagen
        Try
            With imagen
                Dim adicNomreArchivo = foto.getAdicional("NOMBRE").ToLower
                .nombre = FuncUtiles.GetFileNameFromPath(adicNomreArchivo)
                .ubicacion = ArmarUbicacion(foto.getAdicional("PATH"))

                .extension = FuncUtiles.GetExtensionFromPath(adicNomreArchivo)
                .id = foto.id
                ' This guard checks the extension, whereas GetFoto and ExisteWsFoto check the
                ' name. CDbl converts the id before the comparison.
                If CDbl(.id) > 0 AndAlso Not String.IsNullOrWhiteSpace(.extension) AndAlso
                    Not String.IsNullOrWhiteSpace(.ubicacion) Then
                    .error = False

                    _ws.eliminarArchivo("WS_KEY_PLACEHOLDER", imagen)
                Else
                    .error = True
                End If
            End With
        Catch ex As Exception
            imagen.error = True
            Throw New Exception(ex.Message)
        End Try
        Return imagen.error
    End Function

    ''' <summary>
    ''' Anchors PATH under FOLDER_ROOT whether or not the stored path already starts with it.
    ''' Example with root "/tmp/": the root trims to "/tmp". Then "/tmp/prod/" becomes "/prod/" and
    ''' ends as "/tmp/prod". A path of "prod" also gives "/tmp/prod", and Nothing gives "/tmp".
    ''' </summary>
    Private Shared Function ArmarUbicacion(pathAdicional As String) As String
        Dim rootParam As String = parametro.GetValor("FOLDER_ROOT",
                                                     "/tmp",
                                                     "Carpeta raiz de las imagenes",
                                                     ClsEnumerados.Acceso.SYS_ADMIN, "SISTEMA").Trim

        rootParam = rootParam.TrimEnd("/"c)

        Dim ruta As String = If(pathAdicional, "").Trim()
        If ruta.StartsWith(rootParam) Then
            ruta = ruta.Substring(rootParam.Length)
        End If
        ArmarUbicacion = (rootParam & "/" & ruta.TrimStart("/"c)).TrimEnd("/"c)

    End Function

    ''' <summary>
    ''' Joins the two parts with exactly one slash and treats Nothing as empty, so "/tmp/prod/" and
    ''' "/a.jpg" give "/tmp/prod/a.jpg". The result is used only in error messages.
    ''' </summary>
    Private Shared Function ArmarRutaCompleta(ubicacion As String, nombre As String) As String
        ArmarRutaCompleta = If(ubicacion, "").TrimEnd("/"c) & "/" & If(nombre, "").TrimStart("/"c)
    End Function

    ''' <summary>
    ''' Checks existence by downloading the full original image or file and testing whether the
    ''' content is non-blank. It returns False without calling the service when the name, folder or
    ''' id is missing. Service exceptions propagate to the caller.
    ''' </summary>
    Public Shared Function ExisteWsFoto(foto As foto) As Boolean
        Dim _ws As New wsImg.ZentanixWsdl
        _ws.Url = parametro.GetValor("FOTOS API ZENTANIX", "http://ws.example/servicio_web/ws_imagen.php", "URL Para la API SOAP de Fotos", ClsEnumerados.Acceso.SYS_ADMIN, "SISTEMA").Trim
        Dim imagen As New wsImg.imagen
        Dim archivo As String
        With imagen
            Dim adicNomreArchivo = foto.getAdicional("NOMBRE").ToLower
            .nombre = FuncUtiles.GetFileNameFromPath(adicNomreArchivo)
            .ubicacion = ArmarUbicacion(foto.getAdicional("PATH"))

            .extension = FuncUtiles.GetExtensionFromPath(adicNomreArchivo)
            .id = foto.id
            .error = False

            If String.IsNullOrWhiteSpace(.nombre) OrElse
               String.IsNullOrWhiteSpace(.ubicacion) OrElse
               foto.id <= 0 Then
                Return False
            End If

            If foto.vEsImagen Then
                archivo = _ws.obtenerImagenReal("WS_KEY_PLACEHOLDER", imagen)
            Else
                archivo = _ws.obtenerArchivo("WS_KEY_PLACEHOLDER", imagen)
            End If

            Return Not String.IsNullOrWhiteSpace(archivo)

        End With
    End Function

End Class
End Namespace
