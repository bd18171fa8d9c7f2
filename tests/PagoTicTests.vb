Imports System.Net
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports modEntities
Imports modWebServices
Imports Newtonsoft.Json.Linq

''' <summary>PagoTIC: charge by terminal or payment link, linking by hand, cancel and refund, subscriptions, batches.</summary>
<Collection("db")>
Public Class PagoTicTests

    ''' <summary>
    ''' Shared across tests; it only feeds the eight-digit number after the till prefix, so repeated
    ''' runs get differing invoice numbers without keeping a counter.
    ''' </summary>
    Private Shared ReadOnly azar As New Random()

    ''' <summary>The accounts, a till of the branch and an invoice of a client with mail and phone, as the ERP has them.</summary>
    Private Function Factura() As factura
        ' Empties these tables first, so each test starts from the same rows whatever ran before
        ' it.
        Db.Limpiar("parametro", "adicional", "pto_vta", "entidad", "cliente", "mail", "telefono", "proceso", "factura", "pago", "pago_digital", "contrato", "contrato_servicio")
        ' The six settings get predictable values: the one whose name starts with URL points at
        ' the local notification server, and each other one stores its own name in lower case,
        ' which the batch test later writes back to restore the password.
        For Each p In {"URL_API_NOTIFICACION_PAGOS", "TOKEN_API_NOTIFICACION_PAGOS", "PAGOTIC_CLIENT_ID", "PAGOTIC_CLIENT_SECRET", "PAGOTIC_USER", "PAGOTIC_CLAVE"}
            parametro.SetValor(p, If(p.StartsWith("URL"), Db.Stubs & "/notificaciones", p.ToLower), "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "PAYPERTIC")
        Next
        ' The session branch carries the company name that the terminal id built by the payment
        ' window is expected to contain.
        ClsVariablesSesion.Instancia.Sucursal = New sucursal With {.id = 1, .nro = 1, .nombre = "Central", .Empresa = New empresa With {.nombre = "Kiosco Sur"}}
        ' Each insert returns LAST_INSERT_ID from the same call, so the ids feed the next rows
        ' without a lookup.
        Dim ptoVta = CInt(Db.Valor("INSERT INTO pto_vta (nro, descripcion) VALUES (2, 'Caja 2'); SELECT LAST_INSERT_ID()"))
        Dim entidad = CInt(Db.Valor("INSERT INTO entidad (apellido, nombre, nro_documento) VALUES ('Perez', 'Juan', '30111222'); SELECT LAST_INSERT_ID()"))
        ' One call inserts both the mail and the phone, reusing @p0 for the entity id; the mail is
        ' stored as name and domain, which later payloads join with an at sign.
        Db.Valor("INSERT INTO mail (entidad_id, direccion, dominio) VALUES (@p0, 'juan', 'example.com'); INSERT INTO telefono (entidad_id, cod_area, numero, tipo) VALUES (@p0, '11', '45556666', 'CELULAR')", entidad)
        Dim cliente = CInt(Db.Valor("INSERT INTO cliente (entidad_id) VALUES (@p0); SELECT LAST_INSERT_ID()", entidad))
        Dim proceso = CInt(Db.Valor("INSERT INTO proceso (proceso_cat_id) VALUES (4); SELECT LAST_INSERT_ID()"))
        ' The invoice is only built in memory, not inserted; the random part keeps nro_factura
        ' distinct between tests, and it falls due ten days ahead.
        Return New factura With {.nro_factura = "0002-" & azar.Next(10000000, 99999999), .tipo = "B", .tipo_factura = "VENTA", .pto_vta_id = ptoVta,
                                 .cliente_id = cliente, .entidad_id = entidad, .proceso_id = proceso, .vencimiento = DateTime.Today.AddDays(10)}
    End Function

    Private Shared Function Post(url As String, Optional cuerpo As JObject = Nothing) As JToken
        Using wc As New WebClient
            wc.Headers(HttpRequestHeader.ContentType) = "application/json"
            ' A missing body is sent as an empty JSON object rather than as nothing.
            Return JToken.Parse(wc.UploadString(url, If(cuerpo, New JObject).ToString))
        End Using
    End Function

    ''' <summary>A card payment at the Clover terminal of that id; PagoTIC notices the notification server.</summary>
    Private Shared Function PagarEnClover(clover As String, importe As Decimal) As JToken
        Return Post(Db.Stubs & "/pagotic/test/clover", New JObject From {
                    {"merchant_id", clover}, {"amount", importe}, {"notification_url", Db.Stubs & "/notificaciones/pagos/paypertic"}})("payment")
    End Function

    ''' <summary>
    ''' Approved notifications of one terminal from the last five minutes, split by whether they
    ''' have been marked processed.
    ''' </summary>
    Private Shared Function Aprobados(clover As String, procesado As Boolean) As List(Of paypertic.notificacion_pago)
        Return paypertic.GetPagosByFilter(DateTime.Now.AddMinutes(-5), procesado, clover, "approved")
    End Function

    Private Shared Sub Clic(lnk As LinkLabel)
        ' Raises LinkClicked by calling the protected OnLinkClicked through reflection, as a user
        ' click would; a label with no links gets an empty Link so the event args can still be
        ' built.
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(lnk, {New LinkLabelLinkClickedEventArgs(If(lnk.Links.Count > 0, lnk.Links(0), New LinkLabel.Link))})
    End Sub

    ''' <summary>Ticks the check box of the row, as a click on it does.</summary>
    Private Shared Sub Marcar(grilla As DataGridView, fila As Integer)
        ' Calls the protected OnCellContentClick through reflection for the colSelecPago cell of
        ' that row; the manual link test expects a second call on the same row to clear the tick
        ' again.
        GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(grilla, {New DataGridViewCellEventArgs(grilla.Columns("colSelecPago").Index, fila)})
    End Sub

    ''' <summary>Closes the payment windows still open after that many seconds, so that a failing test does not hang.</summary>
    Private Shared Function Vigia(segundos As Integer) As Timer
        ' Interval is in milliseconds, so 60 seconds becomes 60000.
        Dim reloj As New Timer With {.Interval = segundos * 1000}
        ' The Windows Forms timer ticks on the UI thread, so the handler may close forms directly;
        ' it keeps firing until the caller disposes it, closing any payment window that is open at
        ' each tick.
        AddHandler reloj.Tick, Sub()
                                   ' ToList copies the open forms first, since closing one changes
                                   ' Application.OpenForms during the loop.
                                   For Each f In Application.OpenForms.OfType(Of FrmPagoPagotic).ToList()
                                       f.Close()
                                   Next
                               End Sub
        reloj.Start()
        Return reloj
    End Function

    ''' <summary>Runs the call, typing the text into the box that asks for one and accepting it.</summary>
    Private Shared Function Ingresar(Of T)(texto As String, llamada As Func(Of T)) As T
        ' Polls every 200 ms for the input box; a Windows Forms timer only ticks while a message
        ' loop runs, such as the one of the modal box the call opens.
        Using reloj As New Timer With {.Interval = 200}
            AddHandler reloj.Tick, Sub()
                                       Dim frm = Application.OpenForms.OfType(Of modFunciones.FrmIngresar).FirstOrDefault
                                       ' Until the box appears each tick does nothing, so the
                                       ' timer just waits.
                                       If frm Is Nothing Then Return
                                       Buscar(Of TextBox)(frm, "txtValor").Text = texto
                                       Buscar(Of Button)(frm, "btnAceptar").PerformClick()
                                   End Sub
            reloj.Start()
            ' The Using block disposes the timer once the call returns, so the text is not typed
            ' into a box opened later.
            Return llamada()
        End Using
    End Function

    <Fact>
    Public Sub InvoicePaidThroughTheLinksQrGetsItsDigitalPayment()
        Dim fc = Factura()
        Dim pago As New pago With {.importe = 1500.5D}
        Dim lst As List(Of paypertic.notificacion_pago) = Nothing
        Dim codigo As Telerik.WinControls.UI.RadBarcode = Nothing
        ' These are written by the UI timer handler and read by the background buyer task and the
        ' asserts, so they live outside both lambdas.
        Dim qr As String = "", oscuros As Integer, rechazado As Boolean
        ' The watchdog closes the window after 60 seconds if approval never comes; the second
        ' timer finds the payment window once RealizarPagoDeFactura shows it.
        Using vigilante = Vigia(60), reloj As New Timer With {.Interval = 200}
            AddHandler reloj.Tick, Sub()
                                       Dim frm = Application.OpenForms.OfType(Of FrmPagoPagotic).FirstOrDefault
                                       If frm Is Nothing Then Return
                                       ' Stopped at once so the handler runs a single time, even
                                       ' though the click below keeps the message loop turning.
                                       reloj.Stop()
                                       codigo = Buscar(Of Telerik.WinControls.UI.RadBarcode)(frm, "CodigoQR")
                                       Dim lblEstado = Buscar(Of Label)(frm, "lblEstadoPago")
                                       ' Latches: once the status label has read Rechazado the
                                       ' flag stays true, even after the window changes the text
                                       ' again.
                                       AddHandler lblEstado.TextChanged, Sub() rechazado = rechazado OrElse lblEstado.Text = "Rechazado"
                                       ' The buyer task below only acts once the QR holds an http
                                       ' link, which the test expects after this click.
                                       Clic(Buscar(Of LinkLabel)(frm, "lklLinkPago"))
                                       ' Back here once the payment is approved: the window counts down to close.
                                       qr = codigo.Value
                                       Using bmp As New Bitmap(codigo.Width, codigo.Height)
                                           codigo.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
                                           ' Counts dark pixels over the whole bitmap by walking
                                           ' one flat index, x = i Mod width and y = i \ width;
                                           ' with a width of 200, i = 450 is the pixel at (50, 2);
                                           ' brightness under 0.5 counts as dark.
                                           oscuros = Enumerable.Range(0, bmp.Width * bmp.Height).Count(Function(i) bmp.GetPixel(i Mod bmp.Width, i \ bmp.Width).GetBrightness < 0.5)
                                       End Using
                                   End Sub
            reloj.Start()
            ' The buyer scans the QR, is rejected first, and pays on its page once the window shows the rejection.
            Dim comprador = Task.Run(Function()
                                         ' The buyer gives up waiting after 60 seconds, matching
                                         ' the watchdog.
                                         Dim fin = DateTime.Now.AddSeconds(60)
                                         While (codigo Is Nothing OrElse Not codigo.Value.StartsWith("http")) AndAlso DateTime.Now < fin
                                             Threading.Thread.Sleep(200)
                                         End While
                                         ' The payment id is the last path segment of the QR link;
                                         ' this rejected notification goes straight to the local
                                         ' notification server.
                                         Post(Db.Stubs & "/notificaciones/pagos/paypertic", New JObject From {
                                              {"id", codigo.Value.Split("/"c).Last}, {"type", "online"}, {"status", "rejected"}})
                                         ' Waits for the window to show the rejection, so the
                                         ' approval arrives after it, which the rechazado assert
                                         ' checks.
                                         While Not rechazado AndAlso DateTime.Now < fin
                                             Threading.Thread.Sleep(200)
                                         End While
                                         Return Post(codigo.Value)("payment")
                                     End Function)

            ' Runs on the test thread; both timers tick inside the message loop it keeps while the
            ' window is shown.
            Assert.True(paypertic.RealizarPagoDeFactura(fc, pago, lst))

            ' Result blocks until the buyer task has ended.
            Dim pagado = comprador.Result
            Assert.True(rechazado)
            ' The QR must encode exactly the link that was paid.
            Assert.Equal(CStr(pagado("form_url")), qr)
            ' More than 100 dark pixels shows the barcode was actually drawn, not just given a
            ' value.
            Assert.True(oscuros > 100, "the QR is not drawn")
            ' lst comes back through the argument holding the one notification that settled the
            ' invoice.
            Assert.Equal(CStr(pagado("id")), lst.Single.respuesta.id)
            ' The digital payment is filled from the approved payment: its id as coupon, the gross
            ' amount, a commission and today's date, while pago.importe stays as given.
            Assert.Equal(CStr(pagado("id")), pago.PagoDigital.nro_cupon)
            Assert.Equal(1500.5D, pago.PagoDigital.importe_bruto)
            Assert.Equal(44.86D, pago.PagoDigital.importe_comision)
            Assert.Equal(DateTime.Today, pago.PagoDigital.fecha_pago)
            Assert.Equal(1500.5D, pago.importe)
            ' The payment is filled on the pago passed in, not added to the invoice's own list.
            Assert.Empty(fc.lst_Pago)
            ' The same notification is now marked processed, so it is no longer offered for
            ' linking.
            Assert.Equal(lst.Single.id, Aprobados(fc.Pto_vta.vAdicPagoticCloverId, True).Single.id)
        End Using
    End Sub

    <Fact>
    Public Sub CloverPaymentOfAnotherAmountIsNotTaken()
        Dim fc = Factura()
        ' Built directly for 800, so the window runs without RealizarPagoDeFactura.
        Dim frm As New FrmPagoPagotic(fc, 800D)
        Dim estados As New List(Of String)
        Dim lblEstado = Buscar(Of Label)(frm, "lblEstadoPago")
        ' Keeps every status the label shows, since the final text alone would hide a passing
        ' Aprobado.
        AddHandler lblEstado.TextChanged, Sub() estados.Add(lblEstado.Text)

        ' The terminal is paid for less; the window, which polls while it is shown, finds that payment.
        Dim clover = $"DEFECTO-KioscoSur-{fc.pto_vta_id}"
        ' 80 against an expected 800: the terminal payment is approved but for another amount.
        Dim pagado = PagarEnClover(clover, 80D)
        Dim titulos As List(Of String)
        Using Vigia(30)
            ' The list Responder returns is compared below with the expected box titles; the
            ' watchdog closes the window after 30 seconds should it never reach Aprobado.
            titulos = Dialogos.Responder(Sub()
                                             frm.Show()
                                             ' Holds until the label has shown Aprobado at least
                                             ' once.
                                             Esperar(Function() estados.Contains("Aprobado"))
                                         End Sub)
        End Using

        ' The till had no Clover id: it was made and saved before the terminal's payments were looked for.
        Assert.Equal(clover, fc.Pto_vta.vAdicPagoticCloverId)
        ' The terminal id is expected both on the till in memory and stored as a PAGOTIC_CLOVER_ID
        ' row of adicional for that till.
        Assert.Equal(clover, Db.Valor("SELECT valor FROM adicional WHERE tabla = 'pto_vta' AND registro_id = @p0 AND clave = 'PAGOTIC_CLOVER_ID'", fc.pto_vta_id))
        ' One Atención box, then the status goes back to Pendiente and the window stays open
        ' because the amount differs.
        Assert.Equal({"Atención"}, titulos)
        Assert.Equal("Pendiente", lblEstado.Text)
        Assert.False(frm.IsDisposed)
        ' The mismatched payment is left unprocessed, so it can still be linked elsewhere.
        Assert.Equal(CStr(pagado("id")), Aprobados(clover, False).Single.respuesta.id)
        frm.Close()
        ' Tag holds the notifications the window took; closing it without a match leaves an empty
        ' list rather than Nothing.
        Assert.Empty(CType(frm.Tag, List(Of paypertic.notificacion_pago)))
    End Sub

    <Fact>
    Public Sub ManualLinkTakesPaymentsNotLinkedYetThatAddUpToTheAmount()
        Dim fc = Factura()
        Dim clover = "CLOVER-" & fc.pto_vta_id
        ' Setting the terminal id up front lets the dialog find these payments without making one.
        fc.Pto_vta.vAdicPagoticCloverId = clover
        ' Three approved payments: 1500.5, which is then tied to another invoice, and 1000 plus
        ' 500.5, which together give the same amount.
        Dim vinculado = PagarEnClover(clover, 1500.5D)
        Dim p1 = PagarEnClover(clover, 1000D)
        Dim p2 = PagarEnClover(clover, 500.5D)
        ' A pago_digital whose nro_cupon is the first payment's id marks that payment as already
        ' linked, here to an unrelated invoice.
        Db.Valor("INSERT INTO factura (nro_factura) VALUES ('0002-00000077'); INSERT INTO pago (factura_id, importe) VALUES (LAST_INSERT_ID(), 1500.5);" &
                 "INSERT INTO pago_digital (pago_id, nro_cupon) VALUES (LAST_INSERT_ID(), @p0)", CStr(vinculado("id")))
        ' The dialog looks for payments from five minutes back and needs 1500.5 in total.
        Dim dlg As New DlgPagosPagotic(New npPagosOnline With {.PtoVta = fc.Pto_vta, .montoPago = 1500.5D}, DateTime.Now.AddMinutes(-5))
        dlg.Show()
        Dim grilla = Buscar(Of DataGridView)(dlg, "dgvPagosOnline")
        Dim btnAceptar = Buscar(Of Button)(dlg, "btnAceptar")
        ' All three appear in the order they were paid, the linked one included; it is refused on
        ' accepting, not hidden from the list.
        Assert.Equal({vinculado("id"), p1("id"), p2("id")}.Select(Function(x) CStr(x)), grilla.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("colCodReferencia").Value)))

        ' The amount matches, but the payment belongs to another invoice.
        Marcar(grilla, 0)
        ' Row 0 alone has the right amount, yet accepting it raises one Error box and the dialog
        ' stays open.
        Assert.Equal({"Error"}, Dialogos.Responder(Sub() btnAceptar.PerformClick()))
        Assert.Equal(DialogResult.None, dlg.DialogResult)

        ' Ticking row 0 again clears it; with only row 1 the selection is 1000, leaving 500.5
        ' pending, which the label shows and the ErrorProvider reports on the accept button.
        Marcar(grilla, 0)
        Marcar(grilla, 1)
        btnAceptar.PerformClick()
        Assert.Contains("500", Buscar(Of Label)(dlg, "lblImportePendiente").Text.Split(":"c).Last)
        ' The error text is read from the dialog's non-public ErrorProvider property through
        ' reflection.
        Dim errores = CType(GetType(DlgPagosPagotic).GetProperty("errpPagos", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dlg), ErrorProvider)
        Assert.Contains("debe ser igual", errores.GetError(btnAceptar))
        Assert.Equal(DialogResult.None, dlg.DialogResult)

        ' Row 2 adds 500.5, so 1000 + 500.5 = 1500.5 matches and the dialog closes with OK.
        Marcar(grilla, 2)
        btnAceptar.PerformClick()
        Assert.Equal(DialogResult.OK, dlg.DialogResult)
        ' Tag lists the chosen notifications in row order.
        Assert.Equal({p1("id"), p2("id")}.Select(Function(x) CStr(x)), CType(dlg.Tag, List(Of paypertic.notificacion_pago)).Select(Function(n) n.respuesta.id))
    End Sub

    <Fact>
    Public Sub LinkPaymentIsCancelledWithTheReasonTypedAndAPaidOneIsRefundedOnce()
        Dim fc = Factura()
        ' An instance is needed for ObtenerPago, whose JSON answer is parsed to read back status
        ' and status_detail.
        Dim pt As New paypertic
        Dim np As New npPagosOnline With {.Entidad = fc.Entidad, .PtoVta = fc.Pto_vta, .descripcionConcepto = "Fc B " & fc.nro_factura, .conceptoId = 4, .montoPago = 200D,
                                          .externalTransactionId = fc.vNroComprobante & "-1"}
        Dim strError As String = ""
        ' strError stays empty when the request succeeds.
        Dim link = paypertic.GenerarSolicitudPago(np, strError)
        Assert.Equal("", strError)
        Assert.Equal("Pendiente", link.vEstadoPago)

        ' The cancellation asks for a reason in an input box; Ingresar types it, and the service
        ' is expected to keep it as status_detail.
        Assert.True(Ingresar("Pagó en efectivo", Function() paypertic.SolicitarCancelacionPago(link)))
        Dim leido = JObject.Parse(pt.ObtenerPago(link.id))
        Assert.Equal("cancelled", CStr(leido("status")))
        Assert.Equal("Pagó en efectivo", CStr(leido("status_detail")))
        ' A link already cancelled cannot be cancelled again, so the second request returns False.
        Assert.False(Ingresar("Otra vez", Function() paypertic.SolicitarCancelacionPago(link)))

        np.externalTransactionId = fc.vNroComprobante & "-2"
        Dim pagado = paypertic.GenerarSolicitudPago(np, strError)
        ' Posting to the form URL pays the second link as a buyer would.
        Post(pagado.form_url)
        ' strError is the assert message, so a failed refund shows why.
        Assert.True(paypertic.SolicitarDevolucionPago(pagado, strError), strError)
        Assert.Equal("refunded", CStr(JObject.Parse(pt.ObtenerPago(pagado.id))("status")))
        ' A second refund of the same payment fails, and the service's PAY-004 code reaches
        ' strError.
        Assert.False(paypertic.SolicitarDevolucionPago(pagado, strError))
        Assert.Contains("PAY-004", strError)
    End Sub

    <Fact>
    Public Sub PaymentsOfAnInvoiceThatFailedToSaveAreLeftToLinkAgain()
        Dim fc = Factura()
        Dim clover = "CLOVER-" & fc.pto_vta_id
        ' One approved terminal payment, marked processed by hand as if an invoice had already
        ' taken it.
        PagarEnClover(clover, 300D)
        paypertic.UpdateStatusPocesado(Aprobados(clover, False).Single.id, 1)
        Dim lst = Aprobados(clover, True)

        ' For a purchase invoice nothing is shown and the notification stays processed.
        fc.tipo_factura = "COMPRA"
        Assert.Empty(Dialogos.Responder(Sub() paypertic.RealizarDevolucionPagoFactura(fc, lst)))
        Assert.Single(Aprobados(clover, True))

        fc.tipo_factura = "VENTA"
        ' For a sale invoice the call reports Error Al Guardar and releases the notification: it
        ' leaves the processed list and returns to the unprocessed one.
        Assert.Equal({"Error Al Guardar"}, Dialogos.Responder(Sub() paypertic.RealizarDevolucionPagoFactura(fc, lst)))
        Assert.Empty(Aprobados(clover, True))
        Assert.Single(Aprobados(clover, False))
    End Sub

    <Fact>
    Public Sub ContractAdhesionChargesTheInvoiceLinesAndASubscriptionTheInvoiceTotal()
        Dim fc = Factura()
        ' Points the notification URL setting at the local server before any subscription request
        ' is built.
        parametro.SetValor("URL NOTIFICATION", Db.Stubs & "/notificaciones/pagos/paypertic", "", 0, ClsEnumerados.Acceso.Lectura, "PAYPERTIC")
        Dim contrato = CInt(Db.Valor("INSERT INTO contrato (cliente_id) VALUES (@p0); SELECT LAST_INSERT_ID()", fc.cliente_id))
        ' Two contract services, 3000 + 500 = 3500, the amount the adhesion is expected to carry.
        Db.Valor("INSERT INTO contrato_servicio (contrato_id, descripcion, importe) VALUES (@p0, 'Internet 100 MB', 3000), (@p0, 'Telefonia', 500)", contrato)
        ' The invoice lines add up differently, 1 × 3000 + 2 × 250.25 = 3500.5, which the later
        ' charge and subscription must use instead of the contract.
        fc.lst_FacturaLinea = New List(Of factura_linea) From {
            New factura_linea With {.id = 1, .descripcion = "Internet 100 MB", .cantidad = 1, .precio_unitario = 3000},
            New factura_linea With {.id = 2, .descripcion = "Telefonia", .cantidad = 2, .precio_unitario = 250.25D}}
        Dim pt As New paypertic

        Dim adhesion = JObject.Parse(pt.AdhesionSuscripcion(New contrato With {.id = contrato, .cliente_id = fc.cliente_id}))
        Assert.Equal("adhesion", CStr(adhesion("type")))
        Assert.Equal(3500D, CDec(adhesion("detail")("amount")))
        ' The adhesion's description is the first service only.
        Assert.Equal("Internet 100 MB", CStr(adhesion("detail")("concept_description")))
        ' The adhesion call leaves a URL API SUSCRIPCION setting with read access.
        Assert.Equal(ClsEnumerados.Acceso.Lectura, parametro.ObtenerParametro("URL API SUSCRIPCION", 0).acceso)
        Assert.Equal("30111222", CStr(adhesion.SelectToken("payer.identification.number")))
        ' The payer mail is the stored name and domain joined with an at sign.
        Assert.Equal("juan@example.com", CStr(adhesion.SelectToken("payer.email")))

        ' Without an adhesion id on the client there is nothing to charge, so an empty string
        ' comes back.
        Assert.Equal("", pt.PagoAdhesion(fc))
        ' Stores the adhesion id as an additional of the client, where the charge looks for it.
        fc.Entidad.Cliente.setAdicional("PAYPERTIC_ADHESION_ID", CStr(adhesion("id")))
        Dim cobro = JObject.Parse(pt.PagoAdhesion(fc))
        Assert.Equal(3500.5D, CDec(cobro("amount")))
        ' One detail per invoice line.
        Assert.Equal(2, cobro("details").Count)
        ' The charge is tied to the invoice's process id, not its number.
        Assert.Equal(fc.proceso_id.ToString, CStr(cobro("external_transaction_id")))
        ' The charge is created but not paid, so the service reports it as issued.
        Assert.Equal("issued", CStr(JObject.Parse(pt.ObtenerPago(CStr(cobro("id"))))("status")))

        Dim suscripcion = JObject.Parse(pt.Suscripcion(fc))
        Assert.Equal("subscription", CStr(suscripcion("type")))
        Assert.Equal(3500.5D, CDec(suscripcion("detail")("amount")))
        ' The subscription joins all line descriptions with a comma and a space.
        Assert.Equal("Internet 100 MB, Telefonia", CStr(suscripcion("detail")("concept_description")))
    End Sub

    <Fact>
    Public Sub SettledBatchIsListedDownloadedAndWithdrawnOnce()
        Dim fc = Factura()
        Dim pagado = PagarEnClover("CLOVER-" & fc.pto_vta_id, 1000D)
        Dim cerrado = Post(Db.Stubs & "/pagotic/test/lotes").Single
        ' The collector id is taken from the batch so the listing queries the same collector.
        parametro.SetValor("PAGOTIC_COLECTOR_ID", CStr(cerrado("collector_id")), "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "PAYPERTIC")
        Dim pt As New paypertic

        ' A window from yesterday to tomorrow covers today's batch whatever the time of day.
        Dim lote = pt.RetirosLotes(DateTime.Today.AddDays(-1), DateTime.Today.AddDays(1)).rows.Single(Function(r) r.id = CStr(cerrado("id")))
        ' balance is a Double on the listing row, hence the conversion.
        Assert.Equal(CDbl(cerrado("balance")), lote.balance)
        Assert.Contains(CStr(pagado("id")), pt.DescargaTxtLotes(lote.id))
        ' Before withdrawing, the amount to withdraw equals the batch balance.
        Assert.Equal(CDec(cerrado("balance")), CDec(JObject.Parse(pt.GetMontoARetirar(lote))("total")))

        Assert.True(pt.SolicitarRetiroLote(lote, "0170099220000067797370"))
        Dim strError As String = ""
        ' The overload with strError returns the service's WIT-001 code once the batch has been
        ' withdrawn.
        Assert.False(pt.SolicitarRetiroLote(lote, "0170099220000067797370", strError))
        Assert.Contains("WIT-001", strError)
        ' After the withdrawal the listing shows its id on the batch and nothing is left to
        ' withdraw.
        Assert.NotNull(pt.RetirosLotes(DateTime.Today.AddDays(-1), DateTime.Today.AddDays(1)).rows.Single(Function(r) r.id = lote.id).withdrawal_id)
        Assert.Equal(0D, CDec(JObject.Parse(pt.GetMontoARetirar(lote))("total")))

        ' A login that gets no answer leaves the listing empty.
        Dim urlToken = GetType(paypertic.jstoken).GetField("_vPrefijoUrlToken", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' Keeps the non-public shared token URL prefix so the Finally can restore it.
        Dim anterior = urlToken.GetValue(Nothing)
        ' Points logins at a port where nothing answers.
        urlToken.SetValue(Nothing, "http://127.0.0.1:1")
        ' Clearing the cached token forces a new login on the next call.
        paypertic.Token = Nothing
        Try
            ' With no token the listing's rows are Nothing, not an empty list.
            Assert.Null(pt.RetirosLotes(DateTime.Today.AddDays(-1), DateTime.Today.AddDays(1)).rows)
        Finally
            urlToken.SetValue(Nothing, anterior)
            paypertic.Token = Nothing
        End Try

        ' A refused login is not kept: with the password right again the listing comes back.
        parametro.SetValor("PAGOTIC_CLAVE", "", "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "PAYPERTIC")
        ' A blank password is refused, which also leaves rows Nothing.
        Assert.Null(pt.RetirosLotes(DateTime.Today.AddDays(-1), DateTime.Today.AddDays(1)).rows)
        ' Writes back the password value Factura set.
        parametro.SetValor("PAGOTIC_CLAVE", "pagotic_clave", "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "PAYPERTIC")
        Assert.NotEmpty(pt.RetirosLotes(DateTime.Today.AddDays(-1), DateTime.Today.AddDays(1)).rows)
    End Sub
End Class
