' Sends and queries SMS messages through a generated web-service proxy. Each shared method fills
' an objsms with number, text, client code and port, then makes a single proxy call.
' EnviarSMSHojaRuta reads the port, client code and message text from stored parameters and sends
' the same text to the client phone of each route-sheet voucher through EnviarMensaje. Phone
' numbers pass through Depurar first. Any failure is rethrown as a plain Exception that carries
' only the original message.
Imports modEntities
Imports modFunciones
Imports modWebServices.wsZentanixSMS


Namespace modWebServices
Public Class sms_zentanix

    Public Sub EnviarSMSHojaRuta(ByVal Hr As hoja_ruta)

        'definir los parámetros
        Dim strPuerto As String = parametro.GetValor("PUERTO SMS GW", "3", "Puerto desde el cual se van a enviar los mensajes", ClsEnumerados.Acceso.Si)
        Dim strCodCli As String = parametro.GetValor("CODIGO CLI ZENTANIX", "100", "Codigo de cliente interno para Zentanix, a los codigos actuales le sume 100", ClsEnumerados.Acceso.Si)
        Dim strTextoPre As String = parametro.GetValor("SMS_TEXTO_ENVIO_COMPRA", "Tu compra esta en camino. Zalritix SA", "Primera parte del texto para el aviso de la OT Supervisada")

        For Each Comprobante In Hr.lstHojaRutaComprobante
            Dim Telefono As String = Comprobante.Cliente_sucursal.Cliente.v_FirstTelefono
            ' Empty phones are skipped. A non-empty number that Depurar rejects makes
            ' EnviarMensaje throw, which ends the loop and leaves the later vouchers unsent. CInt
            ' also throws if a stored port or client code is not numeric.
            If Telefono.Length > 0 Then
                EnviarMensaje(Telefono, strTextoPre, CInt(strPuerto), CInt(strCodCli))
            End If
        Next
    End Sub

    Public Shared Function EnviarMensaje(ByVal NroTelefono As String, ByVal Texto As String, ByVal Puerto As Integer, ByVal CodCli As Integer) As String
        Try
            Dim Res As New ZentanixWsdl
            Dim Sms As New wsZentanixSMS.objsms


            NroTelefono = Depurar(NroTelefono)
            ' Depurar returns an empty string for anything that is not exactly ten digits. A zero
            ' Length converts to False, so such numbers raise 'Nro. de Teléfono inválido'.
            If NroTelefono.Length Then
                'datos del teléfono
                Sms.numero = NroTelefono
                Sms.mensaje = Texto
                Sms.cod_cli = CodCli
                Sms.puerto = Puerto
                'iniciar servicio
                Return Res.EnviarSMS("<USUARIO_SMS>", "<CLAVE_SMS>", Sms)
            Else
                Throw New Exception("Nro. de Teléfono inválido")
            End If
        Catch ex As Exception
            ' Callers receive only the message text; the original exception type and stack trace
            ' are lost.
            Throw New Exception(ex.Message)
        End Try
    End Function

    Public Shared Function EnviarTEST(ByVal NroTelefono As String, ByVal Texto As String, ByVal Puerto As Integer, ByVal CodCli As Integer) As String
        Try
            Dim Res As New ZentanixWsdl
            Dim Sms As New wsZentanixSMS.objsms


            NroTelefono = Depurar(NroTelefono)
            If NroTelefono.Length Then
                'datos del teléfono
                Sms.numero = NroTelefono
                Sms.mensaje = Texto
                Sms.cod_cli = CodCli
                ' Differs from EnviarMensaje in three ways: the port is left blank, the
                ' credentials are different, and it calls EnviarSMSSigec.
                Sms.puerto = ""
                'iniciar servicio
                Return Res.EnviarSMSSigec("<USUARIO_SMS_TEST>", "<CLAVE_SMS_TEST>", Sms)
            Else
                Throw New Exception("Nro. de Teléfono inválido")
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Public Shared Function ConsultarMensajesEnviados(ByVal Puerto As Integer, ByVal CodCli As Integer) As String
        Try
            Dim Res As New ZentanixWsdl
            Dim Sms As New wsZentanixSMS.objsms
            Dim response As String

            Sms.cod_cli = CodCli
            Sms.puerto = Puerto

            response = Res.ConsultarSMSEnv("<USUARIO_SMS>", "<CLAVE_SMS>", Sms)
            Return response
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Public Shared Function ConsultarMensajesRecibidos(ByVal Puerto As Integer, ByVal CodCli As Integer) As String
        Try
            Dim Res As New ZentanixWsdl
            Dim Sms As New wsZentanixSMS.objsms
            Dim response As String

            Sms.cod_cli = CodCli
            Sms.puerto = Puerto
            ' This is the only difference from ConsultarMensajesEnviados: the same ConsultarSMSEnv
            ' call is made, with the flag 'RECIBIDOS'.
            Sms.flag = "RECIBIDOS"

            response = Res.ConsultarSMSEnv("<USUARIO_SMS>", "<CLAVE_SMS>", Sms)
            Return response
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Private Shared Function Depurar(ByVal tel As String) As String
        ' Example: '351-456-7890' becomes '3514567890' and is kept. '(011) 4567-8901' becomes
        ' '01145678901', which is eleven digits, so it is returned as an empty string.
        tel = tel.Trim().Replace("-", "").Replace("(", "").Replace(")", "").Replace(" ", "").Replace("/", "")
        If Not IsNumeric(tel) Or tel.Length <> 10 Then
            tel = ""
        End If
        Return tel
    End Function
End Class
End Namespace
