' Builds SMS texts about work orders, vehicles and equipment from configurable prefix and suffix
' fields. It also sends, receives and queries messages through a bulk SMS web service. Each field
' gets its value from parametro.GetValor, with a key, a default and a description, when the
' instance is created. Each network method sets the shared ServicePointManager certificate
' callback to CertificateValidationCallBack before its request is answered. This affects every
' other connection in the process too.
Imports modEntities
Imports System.Net
Imports System.IO

Namespace modWebServices
Public Class ClsMensajes
    Inherits ClsMain
    ''' <summary>
    ''' The credentials and base URL are read from parameters. The URL needs a trailing slash,
    ''' because the endpoint names are appended directly in ConsutlarSaldoSMS and
    ''' ConsultarSMSENviados.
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
    ''' The default text embeds the current session branch name.
    ''' ClsVariablesSesion.Instancia.Sucursal must therefore be set when this object is constructed,
    ''' even if the parameter already exists.
    ''' </summary>
    Public _Texto1ProximoServicioEquipo As String = parametro.GetValor("SMS_TEXTO1_PROXIMO_SERVICIO_EQUIPO", String.Format("{0} informa que es necesaria una revision de su equipo", ClsVariablesSesion.Instancia.Sucursal.nombre), "Primera parte del texto que se utiliza para el aviso del proximo servicio")
    Public _Texto2ProximoServicioEquipo As String = parametro.GetValor("SMS_TEXTO2_PROXIMO_SERVICIO_EQUIPO", "Lo invitamos a acercarse a una de nuestras sucursales.", "Segunda parte del texto que se utiliza para el aviso del proximo servicio")

    ''' <summary>
    ''' Joins the prefix, plate and suffix with single spaces and cuts the result to 160 characters,
    ''' the length of one standard SMS. A 170-character join keeps its first 160 characters and
    ''' loses the last ten of the suffix.
    ''' </summary>
    Public Function TextoMensajeOrdenTrabajoSupervisada(Vehiculo As vehiculo) As String
        Dim Texto As String = _Texto1OrdenTrabajoSupervisada & " " & Vehiculo.chapa & " " & _Texto2OrdenTrabajoSupervisada
        If Texto.Length > 160 Then
            Texto = Texto.Substring(0, 160)
        End If
        Return Texto
    End Function
    ''' <summary>
    ''' Applies the same 160-character cut, with the order number placed between the two texts.
    ''' </summary>
    Public Function TextoMensajeOrdenTrabajoIngresada(Orden As orden) As String
        Dim Texto As String = _Texto1OrdenTrabajoIngresada & " " & Orden.nro_orden & " " & _Texto2OrdenTrabajoIngresada
        If Texto.Length > 160 Then
            Texto = Texto.Substring(0, 160)
        End If
        Return Texto
    End Function
    ''' <summary>
    ''' Overloaded by vehicle or equipment. Both versions put a period after the plate or
    ''' description before the suffix, then apply the same 160-character cut.
    ''' </summary>
    Public Function TextoMensajeProximoServicio(Vehiculo As vehiculo) As String
        Dim Texto As String = _Texto1ProximoServicio & " " & Vehiculo.chapa & ". " & _Texto2ProximoServicio
        If Texto.Length > 160 Then
            Texto = Texto.Substring(0, 160)
        End If
        Return Texto
    End Function
    Public Function TextoMensajeProximoServicio(Equipo As equipo) As String
        Dim Texto As String = _Texto1ProximoServicioEquipo & " " & Equipo.descripcion & ". " & _Texto2ProximoServicioEquipo
        If Texto.Length > 160 Then
            Texto = Texto.Substring(0, 160)
        End If
        Return Texto
    End Function

    Public Shared Property ServerCertificateValidationCallback As System.Net.Security.RemoteCertificateValidationCallback

    ''' <summary>
    ''' Cleans the number with Depurar and throws if it is not exactly ten digits. The service's
    ''' string reply is returned unchanged. Failures are rethrown as a new Exception that carries
    ''' only the message, so the original type and stack trace are not kept.
    ''' </summary>
    Public Function EnviarMensaje(NroTelefono As String, Texto As String, Optional idInterno As String = "") As String
        Try
            NroTelefono = Depurar(NroTelefono)
            If NroTelefono.Length = 0 Then Throw New Exception("Nro. de Teléfono inválido")

            Dim Servicio As New SMSMasivosWSIdInterno.SMSMasivosAPIidinterno
            ServicePointManager.ServerCertificateValidationCallback = AddressOf CertificateValidationCallBack

            ' When the caller gives no idInterno, an empty string is sent.
            Return Servicio.EnviarSMSIdInterno(_UsuarioSMS, _ClaveSMS, NroTelefono, Texto, idInterno, False)

        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
    End Function
    ''' <summary>
    ''' Strips spaces, dashes, parentheses and slashes, then keeps the result only if it is numeric
    ''' and exactly ten characters long. For example, "(11) 4555-1234" becomes "1145551234" and is
    ''' kept. An eleven-digit result becomes an empty string, which EnviarMensaje rejects.
    ''' </summary>
    Private Function Depurar(tel As String) As String
        Dim Valor As String = tel.Trim.Replace("-", "").Replace("(", "").Replace(")", "").Replace(" ", "").Replace("/", "")
        If Not IsNumeric(Valor) Or Not Valor.Length = 10 Then
            Valor = ""
        End If
        Return Valor
    End Function
    Public Function CertificateValidationCallBack(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        ' Accepts the server certificate only when the TLS check reported no policy errors.
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function
    ''' <summary>
    ''' Joins each received message as number, space and text, one per line. An empty reply array
    ''' yields an empty string.
    ''' </summary>
    Public Function RecibirMensajes(idInterno As String) As String
        Dim Resultado As String = ""
        Dim SMS As New SMSMasivosWSIdInterno.SMSMasivosAPIidinterno
        ServicePointManager.ServerCertificateValidationCallback = AddressOf CertificateValidationCallBack
        Dim Respuesta() As SMSMasivosWSIdInterno.clsRespuesta = SMS.RecibirSMSIdInterno(_UsuarioSMS, _ClaveSMS, "", idInterno, False, False)
        For Each Mensaje As SMSMasivosWSIdInterno.clsRespuesta In Respuesta
            Resultado = Resultado & Mensaje.numero & " " & Mensaje.texto & ControlChars.NewLine
        Next
        Return Resultado
    End Function

    ''' <summary>
    ''' Reads only the first line of the balance response. The user and password travel as
    ''' query-string parameters, and any exception from GetResponse reaches the caller unwrapped.
    ''' </summary>
    Public Function ConsutlarSaldoSMS() As String
        Dim WR As WebRequest
        WR = WebRequest.Create(_UrlSMS & "obtener_saldo.asp?usuario=" & _UsuarioSMS & "&clave=" & _ClaveSMS)
        ServicePointManager.ServerCertificateValidationCallback = AddressOf CertificateValidationCallBack
        Using sr As StreamReader = New StreamReader(WR.GetResponse.GetResponseStream)
            Return sr.ReadLine
        End Using
    End Function
    ''' <summary>
    ''' Performs the same single-line read as ConsutlarSaldoSMS against the sent-messages endpoint.
    ''' Here exceptions are rethrown as a plain Exception with the original message.
    ''' </summary>
    Public Function ConsultarSMSENviados() As String
        Try
            Dim WR As WebRequest
            WR = WebRequest.Create(_UrlSMS & "obtener_envios.asp?usuario=" & _UsuarioSMS & "&clave=" & _ClaveSMS)
            ServicePointManager.ServerCertificateValidationCallback = AddressOf CertificateValidationCallBack
            Using sr As StreamReader = New StreamReader(WR.GetResponse.GetResponseStream)
                Return sr.ReadLine
            End Using
        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
    End Function
End Class
End Namespace
