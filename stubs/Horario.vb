' Stand-in of the vendor's time service (SOAP RPC/encoded, namespace "localhost", operation
' getDateTime(password) As String), which ClsHorario asks for the date and time of the server.
' It answers this machine's clock, moved by the offset that a test sets through the test-only route
' POST /hora/desfase?minutos=N (0 puts the clock back).
Namespace Stubs
    Public Class Horario
        Implements IServicio

        Private desfase As TimeSpan = TimeSpan.Zero

        Public ReadOnly Property Prefijo As String = "hora" Implements IServicio.Prefijo

        Public Sub Atender(ctx As HttpListenerContext, ruta As String) Implements IServicio.Atender
            If ruta = "/desfase" Then
                desfase = TimeSpan.FromMinutes(CDbl(ctx.Request.QueryString("minutos")))
                Http.Responder(ctx, 200, "text/plain", desfase.ToString)
                Return
            End If
            Dim llamada = XDocument.Parse(Http.Cuerpo(ctx)).Descendants().FirstOrDefault(Function(x) x.Name.LocalName = "getDateTime")
            If llamada Is Nothing Then
                Falla(ctx, "Operacion desconocida")
            ElseIf String.IsNullOrEmpty(llamada.Elements().FirstOrDefault()?.Value) Then
                Falla(ctx, "Clave invalida")
            Else
                Dim ahora = DateTime.Now.Add(desfase).ToString("yyyy-MM-dd HH:mm:ss")
                Http.Responder(ctx, 200, "text/xml", Sobre(
                    $"<ns1:getDateTimeResponse xmlns:ns1=""localhost""><return xsi:type=""xsd:string"">{ahora}</return></ns1:getDateTimeResponse>"))
            End If
        End Sub

        Private Sub Falla(ctx As HttpListenerContext, texto As String)
            Http.Responder(ctx, 500, "text/xml", Sobre($"<SOAP-ENV:Fault><faultcode>SOAP-ENV:Client</faultcode><faultstring>{texto}</faultstring></SOAP-ENV:Fault>"))
        End Sub

        Private Function Sobre(cuerpo As String) As String
            Return "<?xml version=""1.0"" encoding=""UTF-8""?>" &
                "<SOAP-ENV:Envelope xmlns:SOAP-ENV=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:SOAP-ENC=""http://schemas.xmlsoap.org/soap/encoding/"" " &
                "xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" " &
                "SOAP-ENV:encodingStyle=""http://schemas.xmlsoap.org/soap/encoding/""><SOAP-ENV:Body>" & cuerpo & "</SOAP-ENV:Body></SOAP-ENV:Envelope>"
        End Function
    End Class
End Namespace
