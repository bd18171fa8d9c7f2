' Stand-in of the company's own SMS gateway (send_sms.php, SOAP RPC/encoded, namespace
' http://zentanix.com.ar/wsdl) that sms_zentanix calls through wsZentanixSMS.ZentanixWsdl:
' EnviarSMS sends from a port (a modem line) for a client code; EnviarSMSSigec is the test send,
' kept apart; ConsultarSMSEnv lists the messages sent from a port for a client code, or the ones
' received on it when objsms.flag is "RECIBIDOS", one "fecha;numero;mensaje" a line. Every call
' needs a user and a password. A test puts a message received on a port with
' POST /smsgw/recibir?numero=...&mensaje=...&puerto=...&cod_cli=...
Imports System.Xml

Namespace Stubs
    Public Class SmsGateway
        Implements IServicio

        Private Const NS As String = "http://zentanix.com.ar/wsdl"

        Private Class Sms
            Public id As Integer
            Public numero As String
            Public mensaje As String
            Public puerto As String
            Public cod_cli As String
            Public flag As String
            Public recibido As Boolean
            Public fecha As DateTime
        End Class

        Private ReadOnly mensajes As New List(Of Sms)
        Private ReadOnly pruebas As New List(Of Sms)

        Public ReadOnly Property Prefijo As String Implements IServicio.Prefijo
            Get
                Return "smsgw"
            End Get
        End Property

        Public Sub Atender(ctx As HttpListenerContext, ruta As String) Implements IServicio.Atender
            If ruta = "/recibir" Then
                Dim q = ctx.Request.QueryString
                mensajes.Add(New Sms With {.id = mensajes.Count + 1, .numero = q("numero"), .mensaje = q("mensaje"), .puerto = q("puerto"),
                    .cod_cli = q("cod_cli"), .recibido = True, .fecha = DateTime.Now})
                Http.Responder(ctx, 200, "text/plain", mensajes.Count.ToString)
                Return
            End If

            Dim sobre = XDocument.Parse(Http.Cuerpo(ctx))
            Dim xsoap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
            Dim cuerpo = sobre.Root.Element(xsoap + "Body")
            Dim op = cuerpo.Elements.First
            Dim usuario = CStr(op.Elements.FirstOrDefault(Function(e) e.Name.LocalName = "usuario"))
            Dim password = CStr(op.Elements.FirstOrDefault(Function(e) e.Name.LocalName = "password"))
            Dim sms = LeerObjSms(cuerpo, op.Elements.FirstOrDefault(Function(e) e.Name.LocalName = "objsms"))

            Dim resultado As String
            ' Any non-empty user and password are accepted here, unlike the real gateway, which
            ' checks them against its own users.
            If String.IsNullOrEmpty(usuario) OrElse String.IsNullOrEmpty(password) Then
                resultado = "ERROR: usuario o clave incorrectos"
            ElseIf sms Is Nothing Then
                resultado = "ERROR: falta objsms"
            Else
                Select Case op.Name.LocalName
                    Case "EnviarSMS", "EnviarSMSSigec"
                        Dim lista = If(op.Name.LocalName = "EnviarSMS", mensajes, pruebas)
                        If Not Text.RegularExpressions.Regex.IsMatch(If(sms.numero, ""), "^\d{10}$") Then
                            resultado = "ERROR: numero invalido " & sms.numero
                        ElseIf String.IsNullOrEmpty(sms.mensaje) Then
                            resultado = "ERROR: mensaje vacio"
                        Else
                            sms.id = lista.Count + 1
                            sms.fecha = DateTime.Now
                            lista.Add(sms)
                            resultado = String.Format("OK {0} enviado a {1} por el puerto {2}", sms.id, sms.numero, If(sms.puerto = "", "de prueba", sms.puerto))
                        End If
                    Case "ConsultarSMSEnv"
                        Dim recibidos = (sms.flag = "RECIBIDOS")
                        resultado = String.Join(vbLf, mensajes.Where(Function(m) m.recibido = recibidos AndAlso m.puerto = sms.puerto AndAlso m.cod_cli = sms.cod_cli).
                            Select(Function(m) String.Join(";", m.fecha.ToString("yyyy-MM-dd HH:mm:ss"), m.numero, m.mensaje)))
                    Case Else
                        resultado = "ERROR: no existe la operacion " & op.Name.LocalName
                End Select
            End If

            Dim x As XNamespace = NS
            Dim xsi As XNamespace = "http://www.w3.org/2001/XMLSchema-instance"
            Dim respuesta = New XElement(xsoap + "Envelope",
                New XAttribute(XNamespace.Xmlns + "SOAP-ENV", xsoap.NamespaceName),
                New XAttribute(XNamespace.Xmlns + "xsd", "http://www.w3.org/2001/XMLSchema"),
                New XAttribute(XNamespace.Xmlns + "xsi", xsi.NamespaceName),
                New XAttribute(xsoap + "encodingStyle", "http://schemas.xmlsoap.org/soap/encoding/"),
                New XElement(xsoap + "Body",
                    New XElement(x + (op.Name.LocalName & "Response"), New XAttribute(XNamespace.Xmlns + "ns1", NS),
                        New XElement("return", New XAttribute(xsi + "type", "xsd:string"), resultado))))
            Http.Responder(ctx, 200, "text/xml", respuesta.ToString(SaveOptions.DisableFormatting))
        End Sub

        ''' <summary>The objsms parameter, written in place or as a reference (href="#id") to an element of the body.</summary>
        Private Shared Function LeerObjSms(cuerpo As XElement, parametro As XElement) As Sms
            If parametro Is Nothing Then Return Nothing
            Dim href = CStr(parametro.Attribute("href"))
            If href IsNot Nothing Then
                parametro = cuerpo.Descendants.FirstOrDefault(Function(e) CStr(e.Attribute("id")) = href.TrimStart("#"c))
                If parametro Is Nothing Then Return Nothing
            End If
            Dim campo = Function(nombre As String) CStr(parametro.Elements.FirstOrDefault(Function(e) e.Name.LocalName = nombre))
            Return New Sms With {.mensaje = campo("mensaje"), .numero = campo("numero"), .puerto = If(campo("puerto"), ""),
                .cod_cli = If(campo("cod_cli"), ""), .flag = If(campo("flag"), "")}
        End Function
    End Class
End Namespace
