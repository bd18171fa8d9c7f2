Imports System.Net
Imports System.Windows.Forms
Imports modEntities
Imports modWebServices
Imports Newtonsoft.Json.Linq

''' <summary>Mercado Pago QR: charge, check, refund, the notifications and the payment logs.</summary>
<Collection("db")>
Public Class MercadoPagoTests

    Private Const USUARIO_MP As String = "123456789"
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test draws its own pos id from 100000 to
    ''' 999999. This keeps references, notifications and logs of different tests apart.
    ''' </summary>
    Private ReadOnly posId As Integer = New Random().Next(100000, 999999)

    ''' <summary>The account, the branch as a store, and a till with its client, as the ERP has them.</summary>
    Private Function Factura(nro As String) As factura
        Db.Limpiar("parametro", "adicional", "pto_vta", "entidad", "cliente")
        Dim mp As String = "MERCADOPAGO"
        ' Every setting is saved under the "MERCADOPAGO" group, and notifications are sent to the
        ' route under Db.Stubs.
        parametro.SetValor("URL_API_NOTIFICACION_PAGOS", Db.Stubs & "/notificaciones", "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, mp)
        parametro.SetValor("MP_USER_ID", USUARIO_MP, "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, mp)
        parametro.SetValor("MP_USER_KEY", "APP_USR-prueba", "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, mp)
        ' A renewal date of now keeps the token within its days.
        ' AccessTokenIsRenewedWhenItsDaysAreOver shows that a date 29 days back, with 30 allowed,
        ' triggers no renewal.
        parametro.SetValor("MP_FECHA_RENOVACION_USER_KEY", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, mp)
        parametro.SetValor("REGISTRA_LOG_PAGO_QR_MERCADOPAGO", "1", "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, mp)
        ClsVariablesSesion.Instancia.Sucursal = New sucursal With {.id = 1, .nro = 1, .nombre = "Central", .Empresa = New empresa With {.marca = "Kiosco L'Amistad"}}
        ClsVariablesSesion.Instancia.Sucursal.setAdicional("external_store_id", "SUC001")
        Dim ptoVta = CInt(Db.Valor("INSERT INTO pto_vta (nro, descripcion) VALUES (3, 'Caja 3'); SELECT LAST_INSERT_ID()"))
        ' The till gets both a pos_id and an external_pos_id. The latter is the store's
        ' external_store_id followed by "POS" and the pos id, e.g. SUC001POS123456.
        Db.Valor("INSERT INTO adicional (tabla, registro_id, clave, valor) VALUES ('pto_vta', @p0, 'pos_id', @p1), ('pto_vta', @p0, 'external_pos_id', @p2)",
                 ptoVta, posId.ToString, "SUC001POS" & posId)
        ' The trailing comma in apellido shows in the window as "Gomez, Ana", i.e. apellido, a
        ' space, then nombre.
        Dim entidad = CInt(Db.Valor("INSERT INTO entidad (apellido, nombre) VALUES ('Gomez,', 'Ana'); SELECT LAST_INSERT_ID()"))
        Dim cliente = CInt(Db.Valor("INSERT INTO cliente (entidad_id) VALUES (@p0); SELECT LAST_INSERT_ID()", entidad))
        ' The pos id is appended to the invoice number so every test has its own payment
        ' reference.
        Return New factura With {.nro_factura = nro & posId, .pto_vta_id = ptoVta, .cliente_id = cliente}
    End Function

    ''' <summary>The buyer pays in the app (approve, reject or pending): the stand-in's test route.</summary>
    Private Shared Function Pagar(referencia As String, accion As String) As JObject
        Using wc As New WebClient
            wc.Headers(HttpRequestHeader.ContentType) = "application/json"
            ' Posts an empty JSON object to the test payment route. The parsed reply holds
            ' payment.id, which other tests compare and refund.
            Return JObject.Parse(wc.UploadString($"{Db.Stubs}/mercadopago/test/payments/{referencia}/{accion}", "{}"))
        End Using
    End Function

    ''' <summary>Places the order on the till and has the buyer pay it.</summary>
    Private Shared Function Cobrar(fc As factura, importe As Decimal) As JObject
        ' A successful order returns 204 No Content. The order must exist before paying, since a
        ' later test shows paying a cancelled order throws WebException.
        Assert.Equal(HttpStatusCode.NoContent, New mp_pago().newOrders(fc, importe).StatusCode)
        Return Pagar(fc.nro_factura, "approve")
    End Function

    Private Function Pendientes() As List(Of notificacion_pago)
        ' Pending notifications for this account and pos from the last five minutes.
        Return mp_pago.ConsultarEstadoPago(USUARIO_MP, "pending", posId, DateTime.Now.AddMinutes(-5))
    End Function

    Private Shared Function Visto(estados As List(Of String), estado As String) As Boolean
        ' Locked because the label handler adds states on the UI thread while the buyer task reads
        ' them.
        SyncLock estados
            Return estados.Contains(estado)
        End SyncLock
    End Function

    <Fact>
    Public Sub InvoiceChargedByQrEndsApprovedWithThePaymentReadBack()
        Dim fc = Factura("A-0003-")
        ' GenerarOrdenPago places the order itself, so the buyer keeps retrying until the order
        ' exists. It tries up to 100 times, 300 ms apart, which is about 30 seconds, and returns
        ' Nothing if every try fails.
        Dim pago = Task.Run(Function()
                                For i = 1 To 100
                                    Try
                                        Return Pagar(fc.nro_factura, "approve")
                                    Catch ex As WebException
                                        Threading.Thread.Sleep(300)
                                    End Try
                                Next
                                Return Nothing
                            End Function)
        Dim strError As String = ""

        ' Runs on the test thread and returns once the payment made by the task resolves.
        Dim respuesta = mp_pago.GenerarOrdenPago(fc, 1500.5D, strError)

        Assert.Equal("", strError)
        Assert.Equal("approved", respuesta.Status)
        Assert.Equal(fc.nro_factura, respuesta.external_reference)
        Assert.Equal(1500.5, respuesta.TransactionAmount)
        Assert.Equal(CLng(pago.Result("payment")("id")), respuesta.Id)
        Dim leido = mercadopago_responseJson.FromJson(mp_pago.ObtenerPagoMP(CStr(respuesta.Id)).Content)
        Assert.Equal("approved", leido.Status)
        ' Once the payment is approved, no pending notification for this pos remains.
        Assert.Empty(Pendientes())
    End Sub

    <Fact>
    Public Sub ReceiptQrWindowWaitsWhilePendingTurnsRedOnARejectionAndClosesApprovedOnTheRetry()
        Dim fc = Factura("A-0003-")
        Dim rc As New recibo With {.nro_recibo = "R-0003-" & posId, .pto_vta_id = fc.pto_vta_id, .cliente_id = fc.cliente_id}
        ' The order is placed before the window opens, so the window only waits on its payment.
        Assert.Equal(HttpStatusCode.NoContent, New mp_pago().newOrders(rc, 99.9D).StatusCode)
        Dim frm As New FrmPagoQR(rc.PtoVta, rc.Cliente, 99.9D, rc.nro_recibo)
        Dim estados As New List(Of String)
        Dim lblEstado = Buscar(Of Label)(frm, "lblEstadoPago")
        ' Records every label text in order, under the same lock that Visto uses.
        AddHandler lblEstado.TextChanged, Sub()
                                              SyncLock estados
                                                  estados.Add(lblEstado.Text)
                                              End SyncLock
                                          End Sub
        Dim comprador = Task.Run(Sub()
                                     ' Paid but still pending: checked once, then listed again holding the payment.
                                     Pagar(rc.nro_recibo, "pending")
                                     ' Eight seconds of pending give the window time to check the
                                     ' notice at least once before the rejection.
                                     Threading.Thread.Sleep(8000)
                                     Pagar(rc.nro_recibo, "reject")
                                     Dim fin = DateTime.Now.AddSeconds(30)
                                     ' Waits up to 30 seconds for the window to show the
                                     ' rejection, so the approval can only be read on a later
                                     ' check.
                                     While DateTime.Now < fin AndAlso Not Visto(estados, "Rechazado")
                                         Threading.Thread.Sleep(100)
                                     End While
                                     Pagar(rc.nro_recibo, "approve")
                                 End Sub)

        Dim avisos As New List(Of String)
        ' A prompt to retry is answered Cancel, which ends the window.
        Using reloj As New Timer With {.Interval = 200}
            ' Any "Atención" box is answered Cancel and its title recorded. The empty list
            ' asserted after the window closes shows that no retry prompt appeared.
            AddHandler reloj.Tick, Sub() ResponderAvisos("Atención", DialogResult.Cancel, avisos)
            reloj.Start()
            frm.Show()
            Assert.Equal("Gomez, Ana", Buscar(Of Label)(frm, "lblCliente").Text)
            Assert.Equal(String.Format("{0:C2}", 99.9D), Buscar(Of Label)(frm, "lblMontoFactura").Text)
            Assert.NotNull(Buscar(Of PictureBox)(frm, "pbxCodQR").Image)
            ' The window is shown modelessly, and the test waits until it disposes itself after
            ' the approval.
            Esperar(Function() frm.IsDisposed)
        End Using

        Assert.Empty(avisos)
        comprador.Wait()
        ' The pending phase puts no other non-empty text on the label. Only the rejection and then
        ' the approval appear, in that order.
        Assert.Equal({"Rechazado", "Aprobado"}, estados.Where(Function(e) e <> "").Distinct)
        Assert.Equal(DialogResult.OK, frm.DialogResult)
        Assert.Equal("approved", CType(frm.Tag, notificacion_pago).estado)
    End Sub

    <Fact>
    Public Sub QrWindowAsksToRetryOnANoticeWithoutDataAndAYesToClosingCancelsTheOrder()
        Dim fc = Factura("A-0003-")
        ' A notice checked while its payment was pending holds the payment: here one with no id.
        Using wc As New WebClient
            ' The notice carries only user_id and a pending status, with no payment id, which
            ' makes the window ask to retry.
            wc.UploadString($"{Db.Stubs}/notificaciones/pagos/mercadopago/{posId}", $"{{""user_id"": ""{USUARIO_MP}"", ""status"": ""pending""}}")
        End Using
        ' After 40 seconds the tick throws, so a window that never closes ends the test instead of
        ' hanging it.
        Dim titulos As New List(Of String), fin = DateTime.Now.AddSeconds(40)
        Using reloj As New Timer With {.Interval = 200}
            AddHandler reloj.Tick, Sub()
                                       If DateTime.Now > fin Then Throw New TimeoutException()
                                       ResponderAvisos("Atención", DialogResult.Retry, titulos)
                                       ' Once a retry prompt has been answered, and only once, the
                                       ' window is closed and the closing confirmation is answered
                                       ' Yes. Both titles are collected.
                                       If titulos.Contains("Atención") AndAlso Not titulos.Contains("Confirmar") Then titulos.AddRange(Dialogos.Responder(Sub() Application.OpenForms.OfType(Of FrmPagoQR).Single.Close(), DialogResult.Yes))
                                   End Sub
            reloj.Start()

            Dim respuesta = mp_pago.GenerarOrdenPago(fc, 75D)

            ' No payment was made, so the response has no status.
            Assert.Null(respuesta.Status)
        End Using
        Assert.Equal({"Atención", "Confirmar"}, titulos.Distinct)
        ' Answering Yes cancelled the order, so paying its reference now fails.
        Assert.Throws(Of WebException)(Sub() Pagar(fc.nro_factura, "approve"))
    End Sub

    <Fact>
    Public Sub QrWindowEndsAtOnceWhenTheFirstRetryPromptOfABatchIsCancelled()
        Dim fc = Factura("A-0003-")
        ' Two notices without data, read in the same check.
        Using wc As New WebClient
            For i = 1 To 2
                wc.UploadString($"{Db.Stubs}/notificaciones/pagos/mercadopago/{posId}", $"{{""user_id"": ""{USUARIO_MP}"", ""status"": ""pending""}}")
            Next
        End Using
        ' A set of forms counts distinct prompt windows, not ticks.
        Dim avisos As New HashSet(Of Form), frm As FrmPagoQR = Nothing, fin = DateTime.Now.AddSeconds(40)
        Using reloj As New Timer With {.Interval = 200}
            AddHandler reloj.Tick, Sub()
                                       If DateTime.Now > fin Then Throw New TimeoutException()
                                       ' The first FrmPagoQR found is kept so its DialogResult can
                                       ' be read after it closes.
                                       frm = If(frm, Application.OpenForms.OfType(Of FrmPagoQR).FirstOrDefault)
                                       avisos.UnionWith(Application.OpenForms.Cast(Of Form).Where(Function(f) f.Text = "Atención"))
                                       ResponderAvisos("Atención", DialogResult.Cancel, New List(Of String))
                                   End Sub
            reloj.Start()

            Dim respuesta = mp_pago.GenerarOrdenPago(fc, 75D)

            Assert.Null(respuesta.Status)
        End Using
        ' Two notices were read in the same check, yet only one prompt appeared. Cancelling the
        ' first ends the window before the second is shown.
        Assert.Single(avisos)
        Assert.Equal(DialogResult.Cancel, frm.DialogResult)
    End Sub

    <Fact>
    Public Sub PaymentOfAnotherReferenceIsLoggedAndNotTaken()
        Dim fc = Factura("A-0003-")
        Cobrar(fc, 250D)
        Dim aviso = Pendientes().Single
        Dim coincide As Boolean = True, strError As String = ""

        ' A wrong reference gives coincide False with no error. The notice stays pending, and one
        ' WARN log records the payment's actual reference.
        Dim n = mp_pago.VerificarPago(aviso, "A-0003-00000999", coincide, strError)

        Assert.False(coincide)
        Assert.Equal("", strError)
        Assert.Equal("pending", n.estado)
        Assert.Single(Pendientes())
        Dim log = mp_pago.ConsultarLogs(notificacionId:=aviso.id).Single
        Assert.Equal("EXTERNAL_REF_MISMATCH", log.evento)
        Assert.Equal("WARN", log.nivel)
        Assert.Equal(fc.nro_factura, log.external_reference)

        ' The same notice with its own reference is approved and carries the paid amount.
        n = mp_pago.VerificarPago(aviso, fc.nro_factura, coincide, strError)

        Assert.True(coincide)
        Assert.Equal("approved", n.estado)
        Assert.Equal(250D, n.vImporte)
        Assert.Empty(Pendientes())
    End Sub

    <Fact>
    Public Sub ApprovedPaymentIsRefundedOnceAndAnUnreachableServiceLeavesItUndetermined()
        Dim fc = Factura("A-0003-")
        Dim id = CStr(Cobrar(fc, 80D)("payment")("id"))
        Dim strError As String = "", indeterminado As Boolean = True

        ' The first refund succeeds, and the result is determined.
        Assert.True(mp_pago.refuns(id, strError, indeterminado))
        Assert.False(indeterminado)
        Assert.Equal("refunded", mercadopago_responseJson.FromJson(mp_pago.ObtenerPagoMP(id).Content).Status)

        ' The server answers the second refund with a refusal, so it fails while still determined,
        ' and strError holds the server's message.
        Assert.False(mp_pago.refuns(id, strError, indeterminado))
        Assert.False(indeterminado)
        Assert.Contains("can not be refunded", strError)

        Dim url = Settings("modWebServices_mp_Url")
        ' Port 1 on the local machine takes no connection. The Finally block restores the URL so
        ' later tests reach the service.
        Settings("modWebServices_mp_Url") = "http://127.0.0.1:1"
        Try
            Assert.False(mp_pago.refuns(id, strError, indeterminado))
            ' With no answer the refund cannot be known to have failed, so it is marked
            ' undetermined.
            Assert.True(indeterminado)

            ' An order that gets no answer reports the connection error.
            strError = ""
            mp_pago.GenerarOrdenPago(fc, 80D, strError)
            ' A connection failure on an order is reported with a "Code: " prefix.
            Assert.StartsWith("Code: ", strError)
        Finally
            Settings("modWebServices_mp_Url") = url
        End Try
    End Sub

    <Fact>
    Public Sub NotificationsScreenListsTheServersNotificationsByStateWithTheirAmount()
        Dim fc = Factura("A-0003-")
        Cobrar(fc, 250D)
        ' Approves the first invoice's notice. The second order below gets a new reference and
        ' stays pending.
        mp_pago.VerificarPago(Pendientes().Single, fc.nro_factura, False, "")
        fc.nro_factura &= "-2"
        Cobrar(fc, 30D)
        Dim frm As New FrmConsultaNotificacionPago
        frm.Show()
        Dim grilla = Buscar(Of DataGridView)(frm, "dgvNotificaciones")
        Dim lblCantidad = Buscar(Of Label)(frm, "lblCantidad")
        ' The user id is filled in from the MP_USER_ID parameter.
        Assert.Equal(USUARIO_MP, Buscar(Of TextBox)(frm, "txtUserId").Text)
        Buscar(Of TextBox)(frm, "txtPosId").Text = posId.ToString

        Buscar(Of ComboBox)(frm, "cboEstado").SelectedValue = "approved"
        Buscar(Of Button)(frm, "btnConsultar").PerformClick()
        ' The query completes asynchronously, so the test waits for the count label instead of
        ' reading the grid at once.
        Esperar(Function() lblCantidad.Text.Contains("encontrada"))

        Assert.Equal(1, grilla.Rows.Count)
        Dim fila = grilla.Rows(0)
        ' Columns 2 to 4 hold the state shown in Spanish, the amount and the provider group.
        Assert.Equal("Aprobado", fila.Cells(2).Value)
        Assert.Equal(250D, fila.Cells(3).Value)
        Assert.Equal("MERCADOPAGO", fila.Cells(4).Value)

        ' Clearing the label makes the next wait see the new result rather than the old count.
        lblCantidad.Text = ""
        ' An empty state lists every state, so both notices appear.
        Buscar(Of ComboBox)(frm, "cboEstado").SelectedValue = ""
        Buscar(Of Button)(frm, "btnConsultar").PerformClick()
        Esperar(Function() lblCantidad.Text.Contains("encontrada"))

        Assert.Equal(2, grilla.Rows.Count)
        frm.Close()
    End Sub

    <Fact>
    Public Sub LogsScreenOpenedForANotificationListsItsLogs()
        Dim fc = Factura("A-0003-")
        Cobrar(fc, 40D)
        Dim aviso = Pendientes().Single
        ' A mismatched reference writes an EXTERNAL_REF_MISMATCH log for this notice.
        mp_pago.VerificarPago(aviso, "otra", False, "")
        mp_pago.RegistrarLog("INFO", "PUT_OK", "Notificacion actualizada", "", aviso.id, fc.nro_factura, "approved", 200)
        ' A log for another notification id must not appear in the window below.
        mp_pago.RegistrarLog("INFO", "PUT_OK", "De otra notificacion", "", aviso.id + 1000, "otra", "approved", 200)

        Dim frm As New FrmConsultaLogsPago("", aviso.id)
        frm.Show()
        Dim lblCantidad = Buscar(Of Label)(frm, "lblCantidad")
        Esperar(Function() lblCantidad.Text.Contains("encontrado"))

        Dim logs = Buscar(Of DataGridView)(frm, "dgvLogs").Rows.Cast(Of DataGridViewRow).Select(Function(r) CType(r.DataBoundItem, log_pago)).ToList
        ' The log written last is listed first. Every row belongs to the notice, and clave is the
        ' notification id and event joined by a colon.
        Assert.Equal({"PUT_OK", "EXTERNAL_REF_MISMATCH"}, logs.Select(Function(l) l.evento))
        Assert.All(logs, Sub(l) Assert.Equal(aviso.id, l.notificacion_id))
        Assert.Equal($"{aviso.id}:PUT_OK", logs(0).clave)
        frm.Close()
    End Sub

    <Fact>
    Public Sub AccessTokenIsRenewedWhenItsDaysAreOver()
        Dim fc = Factura("A-0003-")
        Dim mp As String = "MERCADOPAGO"
        For Each p In {"MP_CLIENT_ID", "MP_CLIENT_SECRET", "MP_AUTH_CODE", "MP_URL_REDIRECT"}
            ' Each OAuth parameter is set to its own name in lower case. The renewed tokens
            ' asserted below start with "mp_client_id", taken from the client id sent.
            parametro.SetValor(p, p.ToLower, "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, mp)
        Next
        parametro.SetValor("MP_USER_REFRESH_KEY", "TG-" & posId, "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, mp)
        parametro.SetValor("MP_EXPIRACION_USER_KEY", "30", "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, mp)
        Dim vencido = DateTime.Now.AddDays(-30).ToString("yyyy-MM-dd HH:mm:ss")
        parametro.SetValor("MP_FECHA_RENOVACION_USER_KEY", DateTime.Now.AddDays(-29).ToString("yyyy-MM-dd HH:mm:ss"), "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, mp)
        ' 29 days since renewal, with 30 allowed, is not yet expired, so no renewal happens.
        Assert.False(mp_pago.renovarToken())
        parametro.SetValor("MP_FECHA_RENOVACION_USER_KEY", vencido, "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, mp)
        ' Exactly 30 days since renewal triggers the renewal.
        Assert.True(mp_pago.renovarToken())
        Dim strError As String = ""

        Assert.True(mp_pago.DatosCuentaMPValidos(fc.Pto_vta, strError), strError)

        Assert.StartsWith("APP_USR-mp_client_id-", cfg_Configuracion.Param_MP_USER_KEY)
        Assert.StartsWith("TG-mp_client_id-", cfg_Configuracion.Param_MP_USER_REFRESH_KEY)
        ' A successful renewal resets the renewal date, so an immediate second call does nothing.
        Assert.False(mp_pago.renovarToken())

        ' A refresh token serves once: with the old one the account is not valid.
        parametro.SetValor("MP_USER_REFRESH_KEY", "TG-" & posId, "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, mp)
        parametro.SetValor("MP_FECHA_RENOVACION_USER_KEY", vencido, "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, mp)
        strError = ""
        Assert.False(mp_pago.DatosCuentaMPValidos(fc.Pto_vta, strError))
        ' The server rejects the reused refresh token, and its invalid_grant error reaches
        ' strError.
        Assert.Contains("invalid_grant", strError)

        ' A renewal that gets no answer reports the connection error.
        Dim url = Settings("modWebServices_mp_Url")
        Settings("modWebServices_mp_Url") = "http://127.0.0.1:1"
        Try
            strError = ""
            Assert.False(mp_pago.DatosCuentaMPValidos(fc.Pto_vta, strError))
            ' With the service unreachable, validation fails with a message about renewing the
            ' token.
            Assert.Contains("renovar el token", strError)
        Finally
            Settings("modWebServices_mp_Url") = url
        End Try
    End Sub

End Class
