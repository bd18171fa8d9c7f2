' Takes payment for one invoice or receipt through paypertic, polls until the payment is approved,
' and returns the approved notifications to the caller. The constructor fills PagoOnline. Load
' prepares PagoTicJson for the "CLOVER" type. Shown then loops, and each pass waits on
' ObtenerActualizacionPago, which runs ActualizarEstadoPago on a Task while the UI keeps pumping
' messages. The shared ContinuarConsultandoApi flag stops both loops. An approval with a matching
' amount starts Timer1, which closes the form with OK. Generating a link switches to "ONLINE" and
' restarts polling, and manual linking uses DlgPagosPagotic. On close, Tag holds
' lstPagosPaypertic.
Imports modEntities
Imports modEntities.ClsEnumerados
Imports modEstilos
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json

Namespace modWebServices
Public Class FrmPagoPagotic

    ''' <summary>
    ''' Builds the request from an invoice, with the amount rounded to two decimals.
    ''' externalTransactionId adds a random suffix from 100 to 999, because the upper bound of Next
    ''' is exclusive. For example, vNroComprobante 123 could give "123-457".
    ''' </summary>
    Sub New(Fc As modEntities.factura, importePago As Decimal)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        Dim rnd As New Random
        With PagoOnline
            .Entidad = Fc.Entidad
            .PtoVta = Fc.Pto_vta
            .descripcionConcepto = "Fc " & Fc.tipo & " " & Fc.nro_factura
            .conceptoId = Fc.Proceso.proceso_cat_id
            .montoPago = Math.Round(importePago, 2)
            .nroComprobante = Fc.nro_factura
            .externalTransactionId = $"{Fc.vNroComprobante}-{rnd.Next(100, 1000)}"
            pnlLinkPago.Visible = False
        End With

        TipoPago = "CLOVER"
        ' FechaDesde is the lower date bound that ActualizarEstadoPago sends with every status
        ' query.
        Me.FechaDesde = ClsVariablesSesion.Instancia.FechaHora

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Same setup from a receipt. Here the description has no space after "Rec", and the
    ''' transaction id is built from nro_recibo.
    ''' </summary>
    Sub New(Recibo As modEntities.recibo, importePago As Decimal)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        Dim rnd As New Random
        With PagoOnline
            .Entidad = Recibo.Cliente.Entidad
            .PtoVta = Recibo.PtoVta
            .descripcionConcepto = "Rec" & Recibo.tipo & " " & Recibo.nro_recibo
            .conceptoId = Recibo.Proceso.proceso_cat_id
            .montoPago = Math.Round(importePago, 2)
            .nroComprobante = Recibo.nro_recibo
            .externalTransactionId = $"{Recibo.nro_recibo}-{rnd.Next(100, 1000)}"
            pnlLinkPago.Visible = False
        End With
        TipoPago = "CLOVER"
        Me.FechaDesde = ClsVariablesSesion.Instancia.FechaHora
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
    Private PagoTicJson As New payperticJson
    Private NotificacionPago As New paypertic.notificacion_pago
    Private lstPagosPaypertic As New List(Of paypertic.notificacion_pago)
    Private PagoOnline As New npPagosOnline
    ''' <summary>
    ''' Countdown value for Timer1_Tick. It starts at 3 and is lowered on each tick until it reaches
    ''' 0.
    ''' </summary>
    Private timerCount = 3
    Private TipoPago As String
    ''' <summary>
    ''' Shared stop flag, read by the background poll and by the Shown loop. It is cleared on
    ''' approval, on closing, on link generation and on manual linking.
    ''' </summary>
    Private ContinuarConsultandoApi As Boolean = True
    Private FechaDesde As Date
    ''' <summary>
    ''' Keeps the latest poll task so that link generation and manual linking can wait for it to end
    ''' after the flag is cleared.
    ''' </summary>
    Private TareaConsulta As Task
    Private SoloGenerarLinkPago As Boolean = False 'Esta variable se realizó para poder utilizar este formulario desde el formulario de pagos 
                                                   'solo para generar un link 
    Private Sub MostrarEstadoPago(estadoPago As String)

        UpdateLabels(estadoPago)

    End Sub
    ''' <summary>
    ''' Once the label reads APROBADO (in any case), later calls change neither the label nor
    ''' PagoOnline.estadoPago, so a later poll cannot hide an approval. DoEvents repaints the form,
    ''' because this method is called from loops on the UI thread.
    ''' </summary>
    Public Sub UpdateLabels(estadoPago As String)

        If lblEstadoPago.Text.ToUpper <> "APROBADO" Then

            PagoOnline.estadoPago = estadoPago
            Me.lblEstadoPago.Text = estadoPago

            Select Case estadoPago.ToUpper
                Case "PENDIENTE"
                    lblEstadoPago.BackColor = Color.Gold
                    lblDetalle.Text = $"Pago Pendiente. Esperando la confirmación del pago."
                Case "APROBADO"
                    lblEstadoPago.BackColor = Color.LightGreen
                Case "RECHAZADO"
                    lblEstadoPago.BackColor = Color.Salmon
                    lblDetalle.Text = $"Pago Rechazado. Esperando confirmación del pago. No cierre la ventana a menos que desee cancelar el pago."
                Case Else
                    lblEstadoPago.BackColor = Color.Silver
            End Select

        End If

        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' For "CLOVER", this sets a pending request with the point of sale's merchant id and an empty
    ''' id. It also disables cancellation, which only applies to link payments. Other types only
    ''' reset the status.
    ''' </summary>
    Private Sub SettearPagoJson()

        If TipoPago = "CLOVER" Then
            PagoTicJson.type = "clover"
            PagoTicJson.status = "pending"
            PagoTicJson.metadata.clover.merchant_id = PagoOnline.PtoVta.vAdicPagoticCloverId
            PagoTicJson.id = ""
            btnCancelarPago.Enabled = False
            ToolTip1.SetToolTip(btnCancelarPago, "Solo se puede cancelar un pago que fue generado a través del link de pago y si este esta pendiente")
        Else
            PagoTicJson.status = "pending"

        End If

    End Sub
    ''' <summary>
    ''' Runs on the background task and queries every 3000 ms while the flag is set. It returns when
    ''' a notification with id &gt; 0 has a state that differs from EstadoPagoAnterior, or is
    ''' approved. For example, if the previous state is PENDIENTE, a PENDIENTE reply keeps it
    ''' waiting, while RECHAZADO returns at once. If the flag is cleared from outside, it returns
    ''' the last state it saw.
    ''' </summary>
    Private Function ActualizarEstadoPago(EstadoPagoAnterior As String) As String

        Dim EstadoPago As String = EstadoPagoAnterior

        Do While ContinuarConsultandoApi
            NotificacionPago = paypertic.ConsultarEstadoPago(PagoTicJson, Me.FechaDesde)

            If NotificacionPago.id > 0 Then

                EstadoPago = NotificacionPago.respuesta.vEstadoPago

                If Not EstadoPagoAnterior.ToUpper = EstadoPago.ToUpper OrElse EstadoPago.ToUpper = "APROBADO" Then

                    ' The server response replaces PagoTicJson, so the amount check and the cancel
                    ' request work on the latest data.
                    PagoTicJson = NotificacionPago.respuesta
                    If EstadoPago.ToUpper = "APROBADO" Then ContinuarConsultandoApi = False
                    Return EstadoPago

                End If

            End If

            Threading.Thread.Sleep(3000)
        Loop

        Return EstadoPago

    End Function
    ''' <summary>
    ''' Starts the poll on a Task and spins on the UI thread with DoEvents until the task completes,
    ''' so buttons and links stay usable. A faulted task is rethrown as its AggregateException.
    ''' </summary>
    Private Function ObtenerActualizacionPago(estadoPagoAnterior As String)

        Dim resultado As String = ""
        Dim tarea As New Task(Sub() resultado = ActualizarEstadoPago(estadoPagoAnterior))
        TareaConsulta = tarea

        tarea.Start()

        While Not tarea.Status = TaskStatus.RanToCompletion
            Application.DoEvents()
            If tarea.IsFaulted Then Throw tarea.Exception
        End While

        Return resultado

    End Function
    ''' <summary>
    ''' The order matters. In link-only mode the link is generated before SettearPagoJson runs. A
    ''' point of sale with no Clover id gets a generated one, which is saved through the session
    ''' connection and transaction.
    ''' </summary>
    Private Sub FrmPagoQR_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)

        pnlLinkPago.BackColor = Me.BackColor
        pnlPagoClover.BackColor = Me.BackColor
        gbxQR.BackColor = Me.BackColor

        Me.lblCliente.Text = $"{PagoOnline.Entidad.ApeyNom}"
        Me.lblMontoFactura.Text = $"{String.Format("{0:C2}", PagoOnline.montoPago)}"

        If SoloGenerarLinkPago = True Then

            lblLinkVincularPago.Visible = False
            btnCancelarPago.Visible = False
            lblDetalle.Visible = False

            generarLinkdePago()

        End If
        If String.IsNullOrWhiteSpace(PagoOnline.PtoVta.vAdicPagoticCloverId) Then

            Dim clover_id As Object = paypertic.GenerarCloverIdFicticio(PagoOnline.PtoVta)
            PagoOnline.PtoVta.vAdicPagoticCloverId = clover_id
            'actualizo el pto de vta
            PagoOnline.PtoVta.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)

        End If

        ' After a link has been generated, TipoPago is "ONLINE", so this only resets the status.
        SettearPagoJson()
        PagoOnline.estadoPago = PagoTicJson.vEstadoPago
        MostrarEstadoPago(PagoTicJson.vEstadoPago)

    End Sub
    Private Sub btnCopiar_Click(sender As Object, e As EventArgs) Handles btnCopiar.Click
        ' Clipboard.SetText rejects a null or empty string, so it needs form_url from a generated
        ' link.
        My.Computer.Clipboard.SetText(PagoTicJson.form_url)
    End Sub
    ''' <summary>
    ''' Loops until the state is approved, canceled or expired, or the flag is cleared.
    ''' generarLinkdePago and a canceled manual link also call this directly, nested inside their
    ''' own handlers, to restart polling.
    ''' </summary>
    Private Sub FrmPagoQR_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        If SoloGenerarLinkPago = False Then

            Dim EstadoPago As String = PagoOnline.estadoPago

            Do While Not EstadoPago.ToUpper = "APROBADO" AndAlso Not EstadoPago.ToUpper = "CANCELADO" AndAlso Not EstadoPago.ToUpper = "VENCIDO" AndAlso ContinuarConsultandoApi

                EstadoPago = ObtenerActualizacionPago(EstadoPago)

                If Not PagoOnline.vincularPagoManuealmente Then MostrarEstadoPago(EstadoPago)

                If EstadoPago.ToUpper = "APROBADO" Then

                    ContinuarConsultandoApi = False
                    Dim Monto As Decimal = 0

                    ' The paid amount comes from the first detail, or 0 when there is none. For
                    ' example, an operation of 1500.004 rounds to 1500.00: a detail of 1500.00
                    ' matches, while 1499.99 goes to the mismatch branch.
                    If PagoTicJson.details.Any Then Monto = PagoTicJson.details(0).amount

                    Dim MontoOperacion As Decimal = Math.Round(PagoOnline.montoPago, 2)

                    If Monto = MontoOperacion Then

                        btnCancelarPago.Enabled = False
                        ToolTip1.SetToolTip(btnCancelarPago, "Solo se puede cancelar un pago que fue generado a través del link de pago y si este esta pendiente")
                        ' The notification is kept for the caller and marked with processed status
                        ' 1 before the countdown starts.
                        lstPagosPaypertic.Add(NotificacionPago)
                        paypertic.UpdateStatusPocesado(NotificacionPago.id, 1)
                        Timer1.Start()
                        lblDetalle.Text = $"Pago Aprobado. Esta ventana se cerrara automaticamente en {timerCount}."

                    Else

                        ' TopMost is turned off so the message box can show above the form.
                        Me.TopMost = False
                        MessageBox.Show($"Se encontró un pago aprobado, pero el monto del mimso {String.Format("{0:C2}", Monto)} no coincide con el de la operación realizada {String.Format("{0:C2}", MontoOperacion)}.{vbCrLf}Realice la devolución del mismo y vuelva a realizar el pago por el importe correcto.{vbCrLf}Cod. Pago: {PagoTicJson.id}", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ' Clearing the label lets the guard in UpdateLabels accept the pending
                        ' state again. The response is then serialized and sent to
                        ' RegistrarSolicitudPago, and polling stops.
                        lblEstadoPago.Text = ""
                        PagoOnline.estadoPago = "pending"
                        MostrarEstadoPago(PagoOnline.vEstadoPago)
                        Dim ptic As New paypertic
                        Dim pplclover As String = JsonConvert.SerializeObject(PagoTicJson)
                        ptic.RegistrarSolicitudPago(pplclover)
                        ContinuarConsultandoApi = False
                        Me.TopMost = True

                    End If

                Else

                    If Not PagoOnline.vincularPagoManuealmente Then MostrarEstadoPago(EstadoPago)

                End If

            Loop

        End If

    End Sub
    ''' <summary>
    ''' With timerCount at 3, the ticks show 2, 1 and 0, and the next tick closes the form with OK
    ''' and the list in Tag.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        If timerCount = 0 Then
            Timer1.Stop()
            Me.Tag = lstPagosPaypertic
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else

            timerCount -= 1
            MostrarEstadoPago(PagoOnline.vEstadoPago)
            lblDetalle.Text = $"La ventana se cerrará automáticamente en: {timerCount}"

        End If

    End Sub
    ''' <summary>
    ''' Clearing the flag ends any running poll loop. Setting Tag gives the caller the approved
    ''' notifications even when the window is closed by hand.
    ''' </summary>
    Private Sub FrmPagoQR_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        ContinuarConsultandoApi = False
        Me.Tag = lstPagosPaypertic

    End Sub
    Private Sub btnCancelarPago_Click(sender As Object, e As EventArgs) Handles btnCancelarPago.Click

        Dim resultado As DialogResult = MessageBox.Show("¿Estás seguro de que desea cancelar el pago?", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

        If resultado = DialogResult.Yes Then

            ' The form closes with Cancel only if SolicitarCancelacionPago reports success.
            ' Otherwise it stays open.
            If paypertic.SolicitarCancelacionPago(PagoTicJson) Then

                Me.DialogResult = DialogResult.Cancel
                Me.Close()

            End If

        End If

    End Sub
    Private Sub generarLinkdePago()
        Dim mensajeErrorLink As String = ""
        If TipoPago = "CLOVER" OrElse SoloGenerarLinkPago Then
            ' The Clover poll is stopped first, and its running task is awaited before the link
            ' state is applied.
            ContinuarConsultandoApi = False
            lklLinkPago.Enabled = False
            Dim jsonLInkPago As payperticJson = paypertic.GenerarSolicitudPago(PagoOnline, mensajeErrorLink)
            ' mensajeErrorLink is read after this call, and an empty or blank message is treated
            ' as success.
            If TareaConsulta IsNot Nothing Then Task.WaitAny(TareaConsulta)
            lklLinkPago.Enabled = True
            ' The QR code is cleared first, so a failed request leaves no old code on screen.
            Me.CodigoQR.Value = ""

            If String.IsNullOrWhiteSpace(mensajeErrorLink) Then
                pnlPagoClover.Visible = False
                lblPagoClover.Visible = False
                pnlLinkPago.Visible = True
                gbxQR.Visible = True
                ' From here on the type is "ONLINE". The link response becomes PagoTicJson, its
                ' type falls back to "ONLINE" when missing, and cancellation becomes possible.
                Me.TipoPago = "ONLINE"

                PagoTicJson = jsonLInkPago
                If PagoTicJson.type Is Nothing Then
                    PagoTicJson.type = "ONLINE"
                End If

                Me.CodigoQR.Value = PagoTicJson.form_url
                btnCancelarPago.Enabled = True
                ToolTip1.SetToolTip(btnCancelarPago, "")
                MostrarEstadoPago(PagoTicJson.vEstadoPago)
                ' Outside link-only mode, polling restarts by re-entering the Shown handler with
                ' the flag set again.
                If SoloGenerarLinkPago = False Then
                    ContinuarConsultandoApi = True
                    FrmPagoQR_Shown(Nothing, Nothing)
                End If

            Else
                Me.TopMost = False
                MessageBox.Show($"Se ha producido un error al intentar solicitar el pago por PAGO TIC:{vbCrLf}{mensajeErrorLink}", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub
    Private Sub lklLinkPago_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lklLinkPago.LinkClicked
        generarLinkdePago()
    End Sub
    ''' <summary>
    ''' Stops polling and opens the dialog for unlinked payments. Its search start is the session
    ''' time minus the configured days. For example, "10" becomes -10, and a non-numeric value
    ''' leaves 0, so the search starts at the current session time.
    ''' </summary>
    Private Sub lblLinkVincularPago_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblLinkVincularPago.LinkClicked

        ContinuarConsultandoApi = False
        Me.TopMost = False
        PagoOnline.vincularPagoManuealmente = True

        Dim vDIAS As String = parametro.GetValor("DIAS BUSQUEDA PAGOS PAGOTIC", "10", "Cantidad de dias hacia atras que se puede realizar la busqueda de los pagos no vinculados de PagoTic", Acceso.Administrador, "PAYPERTIC")

        Dim DiasHaciaAtras As Integer

        If IsNumeric(vDIAS) Then DiasHaciaAtras = CInt(vDIAS) * -1

        Dim FechaDesdeApi As Date = ClsVariablesSesion.Instancia.FechaHora.AddDays(DiasHaciaAtras)
        Dim dlgPagos As New DlgPagosPagotic(PagoOnline, FechaDesdeApi)

        ' On OK, every returned notification is marked processed, added to the list, and the
        ' payment is shown as approved before the countdown starts. On cancel, it waits for the
        ' poll task, resets the flags and FechaDesde, and polls again.
        If dlgPagos.ShowDialog = DialogResult.OK Then

            Dim lst As List(Of paypertic.notificacion_pago) = CType(dlgPagos.Tag, List(Of paypertic.notificacion_pago))
            For Each np In lst
                paypertic.UpdateStatusPocesado(np.id, 1)
            Next

            lstPagosPaypertic.AddRange(lst)

            PagoOnline.estadoPago = "approved"

            MostrarEstadoPago(PagoOnline.vEstadoPago)

            Timer1.Start()
            lblDetalle.Text = $"Pago Aprobado. Esta ventana se cerrara automaticamente en {timerCount}."

        Else

            'vuelvo a actualizar la consulta al api
            If TareaConsulta IsNot Nothing Then Task.WaitAny(TareaConsulta)
            ContinuarConsultandoApi = True
            PagoOnline.vincularPagoManuealmente = False
            Me.FechaDesde = ClsVariablesSesion.Instancia.FechaHora
            FrmPagoQR_Shown(Nothing, Nothing)

        End If

        ' The dialog is disposed, and the form goes back on top after any of the paths above.
        dlgPagos.Dispose()
        Me.TopMost = True

    End Sub


End Class
End Namespace
