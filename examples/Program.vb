Imports modEntities
Imports modWebServices

''' <summary>
''' How the ERP uses the library: it opens its session on the database named by App.config, points
''' the parameters at its services, and opens a screen of the library. Here: the payment logs that
''' the payment notification server holds.
''' </summary>
Module Program
    <STAThread>
    Sub Main(args As String())
        Application.EnableVisualStyles()
        Dim servidor = If(args.Length > 0, args(0), "http://127.0.0.1:18080/notificaciones")

        ClsVariablesSesion.Instancia.Sucursal.nombre = "Casa Central"
        parametro.SetValor("URL_API_NOTIFICACION_PAGOS", servidor, "URL del servidor de notificaciones de pagos.", 0,
                           ClsEnumerados.Acceso.ADMINISTRADOR, "NOTIFICACION PAGOS")

        ' A payment check leaves its trace on the server, as mp_pago.VerificarPago does.
        mp_pago.RegistrarLog("INFO", "PUT_OK", "Notificacion actualizada", "", 1, "FC-0001-00000001", "approved", 200)

        Application.Run(New FrmConsultaLogsPago("", 1))
    End Sub
End Module
