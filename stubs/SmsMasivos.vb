' Stand-in of SMS Masivos (servicio.smsmasivos.com.ar), the SMS gateway of ClsMensajes: the SOAP
' service ws/SMSMasivosAPIidinterno.asmx (EnviarSMSIdInterno: send with an internal id;
' RecibirSMSIdInterno: read the replies) and the pages obtener_saldo.asp (balance) and
' obtener_envios.asp (messages sent, newest first, one "fecha;numero;idinterno;texto" a line).
' An account is opened by its first call, with the password of that call and a balance of 100; each
' message sent takes one credit per 160 characters. A test adds a client's reply with
' POST /smsmasivos/responder?idinterno=...&texto=...: it answers the last message sent with that id.
Imports System.Xml

Namespace Stubs
    Public Class SmsMasivos
        Implements IServicio

        Private Const NS As String = "http://servicio.smsmasivos.com.ar/ws/"
        Private Const SALDO_INICIAL As Integer = 100

        Private Class Cuenta
            Public clave As String
            Public saldo As Integer
        End Class

        Private Class Sms
            Public idsms As Long
            Public usuario As String
            Public numero As String
            Public texto As String
            Public idinterno As String
            Public fecha As DateTime
            Public leido As Boolean
        End Class

        Private ReadOnly cuentas As New Dictionary(Of String, Cuenta)
        Private ReadOnly enviados As New List(Of Sms)
        Private ReadOnly respuestas As New List(Of Sms)
        Private ultimoId As Long

        Public ReadOnly Property Prefijo As String Implements IServicio.Prefijo
            Get
                Return "smsmasivos"
            End Get
        End Property

        Public Sub Atender(ctx As HttpListenerContext, ruta As String) Implements IServicio.Atender
            Dim q = ctx.Request.QueryString
            Select Case ruta.ToLowerInvariant
                Case "/ws/smsmasivosapiidinterno.asmx"
                    AtenderSoap(ctx)
                Case "/obtener_saldo.asp"
                    Dim c = Ingresar(q("usuario"), q("clave"))
                    Http.Responder(ctx, 200, "text/plain", If(c Is Nothing, "ERROR: usuario o clave incorrectos", c.saldo.ToString))
                Case "/obtener_envios.asp"
                    If Ingresar(q("usuario"), q("clave")) Is Nothing Then
                        Http.Responder(ctx, 200, "text/plain", "ERROR: usuario o clave incorrectos")
                    Else
                        Dim lineas = enviados.Where(Function(m) m.usuario = q("usuario")).OrderByDescending(Function(m) m.idsms).
                            Select(Function(m) String.Join(";", m.fecha.ToString("yyyy-MM-dd HH:mm:ss"), m.numero, m.idinterno, m.texto))
                        Http.Responder(ctx, 200, "text/plain", String.Join(vbCrLf, lineas))
                    End If
                Case "/responder"
                    Dim original = enviados.LastOrDefault(Function(m) m.idinterno = q("idinterno"))
                    If original Is Nothing Then
                        Http.Responder(ctx, 404, "text/plain", "no message was sent with the internal id " & q("idinterno"))
                    Else
                        ultimoId += 1
                        respuestas.Add(New Sms With {.idsms = ultimoId, .usuario = original.usuario, .numero = original.numero,
                            .texto = q("texto"), .idinterno = original.idinterno, .fecha = DateTime.Now})
                        Http.Responder(ctx, 200, "text/plain", ultimoId.ToString)
                    End If
                Case Else
                    Http.Responder(ctx, 404, "text/plain", "no page " & ruta)
            End Select
        End Sub

        ''' <summary>The account of the user, opened on its first call; Nothing when the password is wrong.</summary>
        Private Function Ingresar(usuario As String, clave As String) As Cuenta
            If String.IsNullOrEmpty(usuario) Then Return Nothing
            Dim c As Cuenta = Nothing
            ' Here an unknown user gets an account on its first call, with that call's password
            ' and a balance of 100, so any new user and password pair is accepted. The real
            ' service only accepts accounts that are already registered with it.
            If Not cuentas.TryGetValue(usuario, c) Then
                c = New Cuenta With {.clave = If(clave, ""), .saldo = SALDO_INICIAL}
                cuentas(usuario) = c
            End If
            Return If(c.clave = If(clave, ""), c, Nothing)
        End Function

        Private Sub AtenderSoap(ctx As HttpListenerContext)
            Dim sobre = XDocument.Parse(Http.Cuerpo(ctx))
            Dim xsoap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
            Dim x As XNamespace = NS
            Dim op = sobre.Root.Element(xsoap + "Body").Elements.First
            Dim p = Function(nombre As String) CStr(op.Element(x + nombre))
            Dim c = Ingresar(p("usuario"), p("clave"))
            Select Case op.Name.LocalName
                Case "EnviarSMSIdInterno"
                    Dim resultado As String
                    Dim texto = If(p("texto"), "")
                    Dim creditos = Math.Max(1, CInt(Math.Ceiling(texto.Length / 160)))
                    If c Is Nothing Then
                        resultado = "ERROR: usuario o clave incorrectos"
                    ElseIf Not Text.RegularExpressions.Regex.IsMatch(p("numero"), "^\d{10}$") Then
                        resultado = "ERROR: numero invalido " & p("numero")
                    ElseIf p("test") = "true" Then
                        resultado = "OK (prueba, no enviado)"
                    ElseIf c.saldo < creditos Then
                        resultado = "ERROR: saldo insuficiente"
                    Else
                        c.saldo -= creditos
                        ultimoId += 1
                        enviados.Add(New Sms With {.idsms = ultimoId, .usuario = p("usuario"), .numero = p("numero"), .texto = texto,
                            .idinterno = If(p("idinterno"), ""), .fecha = DateTime.Now})
                        resultado = "OK"
                    End If
                    Responder(ctx, New XElement(x + "EnviarSMSIdInternoResponse", New XElement(x + "EnviarSMSIdInternoResult", resultado)))
                Case "RecibirSMSIdInterno"
                    If c Is Nothing Then
                        Falla(ctx, "usuario o clave incorrectos")
                        Return
                    End If
                    Dim lista = respuestas.Where(Function(r) r.usuario = p("usuario") AndAlso
                        (String.IsNullOrEmpty(p("origen")) OrElse r.numero = p("origen")) AndAlso
                        (String.IsNullOrEmpty(p("idinterno")) OrElse r.idinterno = p("idinterno")) AndAlso
                        Not (p("solonoleidos") = "true" AndAlso r.leido)).ToList
                    If p("marcarcomoleidos") = "true" Then lista.ForEach(Sub(r) r.leido = True)
                    Responder(ctx, New XElement(x + "RecibirSMSIdInternoResponse", New XElement(x + "RecibirSMSIdInternoResult",
                        lista.Select(Function(r) New XElement(x + "clsRespuesta",
                            New XElement(x + "numero", r.numero), New XElement(x + "texto", r.texto),
                            New XElement(x + "fecha", XmlConvert.ToString(r.fecha, XmlDateTimeSerializationMode.Unspecified)),
                            New XElement(x + "idsms", r.idsms), New XElement(x + "idinterno", r.idinterno))))))
                Case Else
                    Falla(ctx, "no operation " & op.Name.LocalName)
            End Select
        End Sub

        Private Shared Sub Responder(ctx As HttpListenerContext, respuesta As XElement)
            Dim xsoap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
            Dim sobre = New XElement(xsoap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", xsoap.NamespaceName),
                New XElement(xsoap + "Body", respuesta))
            Http.Responder(ctx, 200, "text/xml", sobre.ToString(SaveOptions.DisableFormatting))
        End Sub

        Private Shared Sub Falla(ctx As HttpListenerContext, mensaje As String)
            Dim xsoap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
            Dim sobre = New XElement(xsoap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", xsoap.NamespaceName),
                New XElement(xsoap + "Body", New XElement(xsoap + "Fault",
                    New XElement("faultcode", "soap:Client"), New XElement("faultstring", mensaje))))
            Http.Responder(ctx, 500, "text/xml", sobre.ToString(SaveOptions.DisableFormatting))
        End Sub
    End Class
End Namespace
