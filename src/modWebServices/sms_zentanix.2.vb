' Sends and queries SMS messages through the web-service proxy imported above, each call filling
' an objsms with number, text, client code and port. EnviarSMSHojaRuta reads the port, client code
' and message text from stored parameters and sends that same text to the first phone of each
' client on a route sheet. The Shared methods create a new proxy on every call. EnviarMensaje and
' EnviarTEST normalize the number with Depurar and reject anything that does not come out as ten
' characters. Every Shared method rethrows failures as a plain Exception that carries only the
' message.
Imports modEntities
Imports modWebServices.wsZentanixSMS

Namespace modWebServices
Public Class sms_zentanix

    Public Sub EnviarSMSHojaRuta(ByVal Hr As hoja_ruta)
        ' The settings are Strings and are converted implicitly to Integer when passed to
        ' EnviarMensaje, so a non-numeric value throws at that point.
        Dim Puerto As String = parametro.GetValor("PUERTO SMS GW", "3", "Puerto desde el cual se van a enviar los mensajes", ClsEnumerados.Acceso.Publico)
        Dim CodCli As String = parametro.GetValor("CODIGO CLI ZENTANIX", "100", "Codigo de cliente interno para Zentanix, a los codigos actuales le sume 100", ClsEnumerados.Acceso.Publico)
        Dim MsjPreprogramado As String = parametro.GetValor("SMS_TEXTO_ENVIO_COMPRA", _
                                                           "Tu compra esta en camino. Zalritix SA", _
                                                           "Primera parte del texto para el aviso de la OT Supervisada")

        ' One message is sent per voucher, so a client on several vouchers gets several texts. An
        ' exception from any send ends the loop and propagates.
        For Each hrc In Hr.lstHojaRutaComprobante
            Dim NroCelular As String = hrc.Cliente_sucursal.Cliente.v_FirstTelefono
            ' Empty phones are skipped here, while invalid phones that are not empty throw inside
            ' EnviarMensaje.
            If NroCelular.Length > 0 Then _
                EnviarMensaje(NroCelular, MsjPreprogramado, Puerto, CodCli)
        Next
    End Sub

    Public Shared Function EnviarMensaje(ByVal NroTelefono As String, ByVal Texto As String, ByVal Puerto As Integer, ByVal CodCli As Integer) As String
        Try
            Dim ZentanixWs As New ZentanixWsdl
            Dim DatosMsj As New objsms

            ' The number is normalized before use; for example "(351) 555-1234" becomes
            ' "3515551234", ten digits, and is sent.
            NroTelefono = Depurar(NroTelefono)
            If NroTelefono.Length = 0 Then _
                Throw New Exception("Nro. de Teléfono inválido")

            DatosMsj.numero = NroTelefono
            DatosMsj.mensaje = Texto
            DatosMsj.cod_cli = CodCli
            DatosMsj.puerto = Puerto
            ' The server's reply string is returned unchanged.
            Dim respserver As String = ZentanixWs.EnviarSMS("<SMS_USUARIO>", "<SMS_CLAVE>", DatosMsj)

            Return respserver
            
        Catch ex As Exception
            ' The exception is rethrown as a new Exception with only the message, so the original
            ' type and stack are lost.
            Throw New Exception(ex.Message)
        End Try
    End Function

    Public Shared Function EnviarTEST(ByVal NroTelefono As String, ByVal Texto As String, ByVal Puerto As Integer, ByVal CodCli As Integer) As String
        Try
            Dim ZentanixWs As New ZentanixWsdl
            Dim DatosMsj As New objsms
            NroTelefono = Depurar(NroTelefono)
            If NroTelefono.Length = 0 Then _
                Throw New Exception("Nro. de Teléfono inválido")
            DatosMsj.numero = NroTelefono
            DatosMsj.mensaje = Texto
            DatosMsj.cod_cli = CodCli
            ' puerto is sent as an empty string, and the call goes to EnviarSMSSigec with its own
            ' credentials.
            DatosMsj.puerto = ""
            Dim respserver As String = ZentanixWs.EnviarSMSSigec("<SMS_TEST_USUARIO>", "<SMS_TEST_CLAVE>", DatosMsj)
            Return respserver
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Public Shared Function ConsultarMensajesEnviados(ByVal Puerto As Integer, ByVal CodCli As Integer) As String
        Try
            Dim ZentanixWs As New ZentanixWsdl
            Dim DatosMsj As New objsms

            DatosMsj.cod_cli = CodCli
            DatosMsj.puerto = Puerto
            ' Only client code and port are set on the message object.
            Dim respserver As String = ZentanixWs.ConsultarSMSEnv("<SMS_USUARIO>", "<SMS_CLAVE>", DatosMsj)

            Return respserver

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Public Shared Function ConsultarMensajesRecibidos(ByVal Puerto As Integer, ByVal CodCli As Integer) As String
        Try
            Dim ZentanixWs As New ZentanixWsdl
            Dim DatosMsj As New objsms

            DatosMsj.cod_cli = CodCli
            DatosMsj.puerto = Puerto
            ' The flag is the only thing that separates this query from ConsultarMensajesEnviados.
            DatosMsj.flag = "RECIBIDOS"
            Dim respserver As String = ZentanixWs.ConsultarSMSEnv("<SMS_USUARIO>", "<SMS_CLAVE>", DatosMsj)

            Return respserver

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Private Shared Function Depurar(ByVal tel As String) As String
        ' Dashes, parentheses, spaces and slashes are removed. The result is kept only if
        ' IsNumeric accepts it and it has exactly ten characters, and an empty string is returned
        ' otherwise. For example, "351-555-12345" has eleven digits and yields an empty string.
        Dim res As String = tel.Trim.Replace("-", "").Replace("(", "").Replace(")", "").Replace(" ", "").Replace("/", "")
        If Not IsNumeric(res) Or res.Length <> 10 Then res = ""
        Return res
    End Function

End Class
End Namespace
