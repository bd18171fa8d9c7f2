' Stand-in of the photo and file service (SOAP 1.1, RPC/encoded, namespace
' http://zentanix.com.ar/wsdl, the ws_imagen.php that the proxy wsImg.ZentanixWsdl and ClsFoto
' call). It keeps the files that it is sent in memory, by folder, name and extension, makes the
' thumbnail of each image at the width asked, and answers subirArchivo, subirImagen,
' obtenerArchivo, obtenerImagen, obtenerImagenReal and eliminarArchivo from them.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Namespace Stubs
    Public Class Fotos
        Implements IServicio

        Private Shared ReadOnly NsSoap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
        Private Shared ReadOnly NsWsdl As XNamespace = "http://zentanix.com.ar/wsdl"

        ''' <summary>The files sent, by their full path: folder/name.extension.</summary>
        Private ReadOnly archivos As New Dictionary(Of String, Byte())
        ''' <summary>The thumbnails of the images, by the same path.</summary>
        Private ReadOnly miniaturas As New Dictionary(Of String, Byte())

        Public ReadOnly Property Prefijo As String Implements IServicio.Prefijo
            Get
                Return "fotos"
            End Get
        End Property

        Public Sub Atender(ctx As HttpListenerContext, ruta As String) Implements IServicio.Atender
            If ctx.Request.HttpMethod <> "POST" Then
                Http.Responder(ctx, 200, "text/plain", "ws_imagen")
                Return
            End If
            Dim body = XDocument.Parse(Http.Cuerpo(ctx)).Root.Element(NsSoap + "Body")
            Dim operacion = body.Elements.First
            Dim archivo = Referencia(body, operacion.Elements.ElementAt(1))
            Dim valor As Func(Of String, String) = Function(n) If(archivo.Elements.FirstOrDefault(Function(e) e.Name.LocalName = n)?.Value, "")
            Dim ruta_archivo = valor("ubicacion").TrimEnd("/"c) & "/" & valor("nombre") & "." & valor("extension")

            Dim tipo = "xsd:string"
            Dim respuesta As String
            Select Case operacion.Name.LocalName
                Case "subirArchivo", "subirImagen"
                    respuesta = Subir(ruta_archivo, valor("contenido"), If(operacion.Name.LocalName = "subirImagen", operacion.Elements.ElementAt(2).Value, Nothing))
                Case "obtenerArchivo", "obtenerImagenReal"
                    respuesta = Obtener(archivos, ruta_archivo)
                Case "obtenerImagen"
                    respuesta = Obtener(miniaturas, ruta_archivo)
                Case "eliminarArchivo"
                    miniaturas.Remove(ruta_archivo)
                    respuesta = archivos.Remove(ruta_archivo).ToString.ToLower
                    tipo = "xsd:boolean"
                Case Else
                    Http.Responder(ctx, 500, "text/xml", Falla("Operacion desconocida: " & operacion.Name.LocalName))
                    Return
            End Select

            Dim xsi As XNamespace = "http://www.w3.org/2001/XMLSchema-instance"
            Dim sobre As New XElement(NsSoap + "Envelope",
                New XAttribute(XNamespace.Xmlns + "SOAP-ENV", NsSoap), New XAttribute(XNamespace.Xmlns + "xsi", xsi),
                New XAttribute(XNamespace.Xmlns + "xsd", "http://www.w3.org/2001/XMLSchema"), New XAttribute(XNamespace.Xmlns + "ns1", NsWsdl),
                New XElement(NsSoap + "Body", New XAttribute(NsSoap + "encodingStyle", "http://schemas.xmlsoap.org/soap/encoding/"),
                    New XElement(NsWsdl + (operacion.Name.LocalName & "Response"),
                        New XElement("return", New XAttribute(xsi + "type", tipo), respuesta))))
            Http.Responder(ctx, 200, "text/xml", sobre.ToString(SaveOptions.DisableFormatting))
        End Sub

        ''' <summary>A parameter sent by reference (href="#id") is the element of the Body with that id.</summary>
        Private Shared Function Referencia(body As XElement, parametro As XElement) As XElement
            Dim href = CStr(parametro.Attribute("href"))
            If href Is Nothing Then Return parametro
            Return body.Elements.First(Function(e) CStr(e.Attribute("id")) = href.TrimStart("#"c))
        End Function

        ''' <summary>
        ''' Stores the file and answers in JSON {success, message, path, size}. An image also gets its
        ''' thumbnail; a content that is not Base64, not an image, or a thumbnail width that is not
        ''' above zero is refused.
        ''' </summary>
        Private Function Subir(ruta As String, contenido As String, anchoMiniatura As String) As String
            Dim bytes As Byte()
            Try
                bytes = Convert.FromBase64String(contenido)
            Catch ex As FormatException
                Return Resultado(False, "El contenido no esta en Base64", ruta, 0)
            End Try
            If anchoMiniatura IsNot Nothing Then
                Dim ancho As Integer
                If Not Integer.TryParse(anchoMiniatura, ancho) OrElse ancho <= 0 Then
                    Return Resultado(False, "Ancho de miniatura invalido: " & anchoMiniatura, ruta, 0)
                End If
                Try
                    miniaturas(ruta) = Miniatura(bytes, ancho)
                Catch ex As Exception
                    Return Resultado(False, "El archivo no es una imagen", ruta, 0)
                End Try
            End If
            archivos(ruta) = bytes
            Return Resultado(True, "Archivo guardado", ruta, bytes.Length)
        End Function

        Private Shared Function Resultado(exito As Boolean, mensaje As String, ruta As String, tamano As Long) As String
            Return New JObject From {{"success", exito}, {"message", mensaje}, {"path", ruta}, {"size", tamano}}.ToString(Newtonsoft.Json.Formatting.None)
        End Function

        ''' <summary>The image scaled to the width asked, its height in proportion, in its own format.</summary>
        Private Shared Function Miniatura(bytes As Byte(), ancho As Integer) As Byte()
            Using original = Image.FromStream(New MemoryStream(bytes))
                Dim alto = Math.Max(1, CInt(Math.Round(original.Height * ancho / original.Width)))
                Using thumb As New Bitmap(ancho, alto)
                    Using g = Graphics.FromImage(thumb)
                        g.InterpolationMode = InterpolationMode.HighQualityBicubic
                        g.DrawImage(original, 0, 0, ancho, alto)
                    End Using
                    Using ms As New MemoryStream
                        thumb.Save(ms, If(original.RawFormat.Guid = ImageFormat.MemoryBmp.Guid, ImageFormat.Png, original.RawFormat))
                        Return ms.ToArray
                    End Using
                End Using
            End Using
        End Function

        ''' <summary>The stored file in Base64, or "" when there is none.</summary>
        Private Shared Function Obtener(lista As Dictionary(Of String, Byte()), ruta As String) As String
            Dim bytes As Byte() = Nothing
            Return If(lista.TryGetValue(ruta, bytes), Convert.ToBase64String(bytes), "")
        End Function

        Private Shared Function Falla(mensaje As String) As String
            Return New XElement(NsSoap + "Envelope", New XElement(NsSoap + "Body", New XElement(NsSoap + "Fault",
                New XElement("faultcode", "SOAP-ENV:Client"), New XElement("faultstring", mensaje)))).ToString(SaveOptions.DisableFormatting)
        End Function
    End Class
End Namespace
