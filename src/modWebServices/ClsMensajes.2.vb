' Builds SMS notification texts from configurable parameter fields and calls an SMS web service to
' send messages, read replies and query balance and sent messages. Each text function joins a
' first and second parameter part around a vehicle plate, order number or equipment description,
' then cuts the result to 160 characters. EnviarMensaje first cleans the phone number with
' Depurar. Every service call first installs CertificateValidationCallBack as the process-wide
' certificate callback on ServicePointManager.
Imports modWebServices.SMSMasivosWSIdInterno
Imports modEntities
Namespace modWebServices
Public Class ClsMensajes
    Inherits ClsMain
    ''' <summary>
    ''' These initializers run on each construction, so every instance reads the parameter values
    ''' through parametro.GetValor at that moment, passing a key, a default and a description.
    ''' </summary>
    Public _UsuarioSMS As String = parametro.GetValor("SMS_USUARIO", "SMS_USER_PLACEHOLDER", "Usuario que se utiliza para login en el servicio de SMS")
    Public _ClaveSMS As String = parametro.GetValor("SMS_CLAVE", "SMS_PASSWORD_PLACEHOLDER", "Usuario que se utiliza para login en el servicio de SMS")
    Public _UrlSMS As String = parametro.GetValor("SMS_URL", "https://servicio.smsmasivos.com.ar/", "Usuario que se utiliza para login en el servicio de SMS")
    Public _Texto1OrdenTrabajoSupervisada As String = parametro.GetValor("SMS_TEXTO1_OT_SUPERVISADA", "NORTARIO le informa que el Vehículo", "Primera parte del texto para el aviso de la OT Supervisada")
    Public _Texto2OrdenTrabajoSupervisada As String = parametro.GetValor("SMS_TEXTO2_OT_SUPERVISADA", "se encuentra listo para ser retirado por nuestra sucursal,si recibio responda OK", "Segunda parte del texto que se utiliza para el aviso de la OT Supervisada")

    Public _Texto1OrdenTrabajoIngresada As String = parametro.GetValor("SMS_TEXTO1_OT_INGRESADA", "NORTARIO le informa que la OT N°", "Primera parte del texto para el aviso de la OT Ingresada")
    Public _Texto2OrdenTrabajoIngresada As String = parametro.GetValor("SMS_TEXTO2_OT_INGRESADA", "ha sido ingresada correctamente.", "Segunda parte del texto que se utiliza para el aviso de la OT Ingresada")


    Public _Texto1ProximoServicio As String = parametro.GetValor("SMS_TEXTO1_PROXIMO_SERVICIO", "Nortario informa que es necesaria una revision de su vehiculo", "Primera parte del texto que se utiliza para el aviso del proximo servicio")
    Public _Texto2ProximoServicio As String = parametro.GetValor("SMS_TEXTO2_PROXIMO_SERVICIO", "Lo invitamos a acercarse a una de nuestras sucursales.", "Segunda parte del texto que se utiliza para el aviso del proximo servicio")
    ''' <summary>
    ''' The equipment variants reuse the same keys as the vehicle variants,
    ''' SMS_TEXTO1_PROXIMO_SERVICIO and SMS_TEXTO2_PROXIMO_SERVICIO. Only the default differs, and
    ''' it embeds the current session branch name, so a session with a branch must exist when the
    ''' instance is built.
    ''' </summary>
    Public _Texto1ProximoServicioEquipo As String = parametro.GetValor("SMS_TEXTO1_PROXIMO_SERVICIO", $"{ClsVariablesSesion.Instancia.Sucursal.nombre} informa que es necesaria una revision de su equipo", "Primera parte del texto que se utiliza para el aviso del proximo servicio")
    Public _Texto2ProximoServicioEquipo As String = parametro.GetValor("SMS_TEXTO2_PROXIMO_SERVICIO", "Lo invitamos a acercarse a una de nuestras sucursales.", "Segunda parte del texto que se utiliza para el aviso del proximo servicio")


    Public Function TextoMensajeOrdenTrabajoSupervisada(ByVal Vehiculo As vehiculo) As String
        Dim txt As String = _Texto1OrdenTrabajoSupervisada & " " & Vehiculo.chapa & " " & _Texto2OrdenTrabajoSupervisada
        ' Any text over 160 characters keeps only its first 160. For example, a 175-character
        ' result loses its last 15 characters, which come from the second part.
        If txt.Length > 160 Then
            txt = txt.Substring(0, 160)
        End If
        Return txt

    End Function


    Public Function TextoMensajeOrdenTrabajoIngresada(ByVal Orden As orden) As String
        Dim txt As String = _Texto1OrdenTrabajoIngresada & " " & Orden.nro_orden & " " & _Texto2OrdenTrabajoIngresada
        If txt.Length > 160 Then
            txt = txt.Substring(0, 160)
        End If
        Return txt

    End Function
    ''' <summary>
    ''' The plate is followed by ". " rather than a space, so the second part reads as a new
    ''' sentence.
    ''' </summary>
    Public Function TextoMensajeProximoServicio(ByVal Vehiculo As vehiculo) As String
        Dim txt As String = _Texto1ProximoServicio & " " & Vehiculo.chapa & ". " & _Texto2ProximoServicio
        If txt.Length > 160 Then
            txt = txt.Substring(0, 160)
        End If
        Return txt

    End Function


    Public Function TextoMensajeProximoServicio(ByVal Equipo As equipo) As String
        Dim txt As String = _Texto1ProximoServicioEquipo & " " & Equipo.descripcion & ". " & _Texto2ProximoServicioEquipo
        If txt.Length > 160 Then
            txt = txt.Substring(0, 160)
        End If
        Return txt

    End Function

    Public Shared Property ServerCertificateValidationCallback As Net.Security.RemoteCertificateValidationCallback
    Public Function EnviarMensaje(NroTelefono As String, Texto As String, Optional idInterno As String = "") As String
        Try
            ' Depurar returns an empty string for anything that is not ten numeric characters, and
            ' that empty result is what reaches the exception below.
            NroTelefono = Depurar(NroTelefono)
            If NroTelefono.Length <> 0 Then
                Dim ClientWSsms = New SMSMasivosAPIidinterno
                Net.ServicePointManager.ServerCertificateValidationCallback = New Net.Security.RemoteCertificateValidationCallback(AddressOf CertificateValidationCallBack)

                ' The number is converted to Long only after Depurar has accepted it. The
                ' service's returned string is passed back to the caller unchanged.
                Dim res As String = ClientWSsms.EnviarSMSIdInterno(_UsuarioSMS, _ClaveSMS, CLng(NroTelefono), Texto, idInterno, False)
                Return res
            Else
                Throw New Exception("Nro. de Teléfono inválido")
            End If
        Catch ex As Exception
            ' Callers receive a plain Exception that carries only the original message, including
            ' the invalid-number case raised above.
            Throw New Exception(ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Separators are removed before validation. "381-456-7890" becomes "3814567890" and is kept.
    ''' "(0381) 456-7890" becomes "03814567890", which has 11 digits, so the result is an empty
    ''' string.
    ''' </summary>
    Private Function Depurar(tel As String) As String
        Dim res = tel.Trim.Replace("-", "").Replace("(", "").Replace(")", "").Replace(" ", "").Replace("/", "")

        If Not IsNumeric(res) Or res.Length <> 10 Then
            res = ""

        End If
        Return res
    End Function


    ''' <summary>
    ''' Assigning this to ServicePointManager affects every later HTTPS connection in the process,
    ''' not only the SMS calls.
    ''' </summary>
    Public Function CertificateValidationCallBack(
          ByVal sender As Object,
          ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate,
          ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain,
          ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        ' If the certificate is a valid, signed certificate, return true.
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' Reads replies for the given internal id. Each response is appended as the number, a space
    ''' and the text, followed by CRLF. With no responses the result is an empty string.
    ''' </summary>
    Public Function RecibirMensajes(ByVal idInterno As String) As String
        Dim ClientWSsms = New SMSMasivosAPIidinterno
        Net.ServicePointManager.ServerCertificateValidationCallback = New Net.Security.RemoteCertificateValidationCallback(AddressOf CertificateValidationCallBack)
        Dim respuestas = ClientWSsms.RecibirSMSIdInterno(_UsuarioSMS, _ClaveSMS, "", idInterno, False, False)
        Dim res As String = ""
        For Each R In respuestas
            res = res & R.numero & " " & R.texto & vbCrLf
        Next
        Return res
    End Function

    ''' <summary>
    ''' Sends the credentials in the query string of a plain HTTPS GET. The callback is set before
    ''' GetResponse, which is where the connection is made.
    ''' </summary>
    Public Function ConsutlarSaldoSMS() As String
        Dim Request As System.Net.WebRequest = System.Net.WebRequest.Create("https://servicio.smsmasivos.com.ar/obtener_saldo.asp?usuario=" + _UsuarioSMS + "&clave=" + _ClaveSMS)

        Net.ServicePointManager.ServerCertificateValidationCallback = New Net.Security.RemoteCertificateValidationCallback(AddressOf CertificateValidationCallBack)
        Dim objStreamRequest As System.IO.Stream = Request.GetResponse().GetResponseStream()
        Dim objReader As New System.IO.StreamReader(objStreamRequest)
        Dim Fecha As String = ""
        Dim Consulta As String = ""
        Dim cnt As Integer = 0
        Dim respuesta As String

        ' Only the first line of the response body is read and returned. An empty body gives
        ' Nothing.
        Dim strval As String = objReader.ReadLine

        respuesta = strval

        Return respuesta
    End Function

    ''' <summary>
    ''' Works like the balance query but against the sent-messages endpoint, again returning only
    ''' the first line. Any failure is rethrown as a plain Exception that keeps only its message.
    ''' </summary>
    Public Function ConsultarSMSENviados() As String
        Try
            Dim Request As System.Net.WebRequest = System.Net.WebRequest.Create("https://servicio.smsmasivos.com.ar/obtener_envios.asp?usuario=" + _UsuarioSMS + "&clave=" + _ClaveSMS)

            Net.ServicePointManager.ServerCertificateValidationCallback = New Net.Security.RemoteCertificateValidationCallback(AddressOf CertificateValidationCallBack)

            Dim objStreamRequest As System.IO.Stream = Request.GetResponse().GetResponseStream()
            Dim objReader As New System.IO.StreamReader(objStreamRequest)
            Dim Fecha As String = ""
            Dim Consulta As String = ""
            Dim cnt As Integer = 0

            Dim strval As String = objReader.ReadLine

            Dim respuesta = strval

            Return respuesta
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
End Namespace
