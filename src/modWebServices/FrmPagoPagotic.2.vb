' A payment window that charges an invoice or receipt amount through the paypertic service and
' returns the approved payment notifications to its caller. A constructor fills PagoOnline, Load
' builds PagoTicJson for the Clover flow, and Shown polls the service on a background task until
' the payment reaches a final status. The link-label handlers can replace that flow with an online
' payment link or with manual linking of earlier payments, then restart polling. An approved
' payment with a matching amount starts Timer1, which closes the form with DialogResult.OK and
' lstPagosPaypertic in Tag.
Namespace modWebServices
Public Class FrmPagoPagotic
    Private PagoTicJson As payperticJson = New payperticJson
    Private NotificacionPago As New paypertic.notificacion_pago
    Private lstPagosPaypertic As New List(Of paypertic.notificacion_pago)
    Private PagoOnline As New npPagosOnline
    ''' <summary>
    ''' Countdown for the automatic close; it is an Object, so Timer1_Tick decrements it through
    ''' late binding.
    ''' </summary>
    Private timerCount As Object = 3
    Private TipoPago As String
    Private ContinuarConsultandoApi As Boolean = True
    ''' <summary>
    ''' Counts generation requests; a polling loop that took an older value stops at its next check.
    ''' </summary>
    Private ConsultaActual As Integer = 0
    Private FechaDesde As DateTime

    Private SoloGenerarLinkPago As Boolean = False

    Public Sub New(ByVal Fc As modEntities.factura, ByVal importePago As Decimal)

        ' This call is required by the designer.
        InitializeComponent()
        Dim rnd = New Random
        With PagoOnline
            .Entidad = Fc.Entidad
            .PtoVta = Fc.Pto_vta
            .descripcionConcepto = "Fc " & Fc.tipo & " " & Fc.nro_factura
            .conceptoId = Fc.Proceso.proceso_cat_id
            .montoPago = Math.Round(importePago, 2)
            .nroComprobante = Fc.nro_factura
            ' rnd.Next(100, 1000) yields a three-digit suffix from 100 to 999, so repeated
            ' attempts for the same voucher get different external ids.
            .externalTransactionId = $"{Fc.vNroComprobante}-{rnd.Next(100, 1000)}"
        End With
        pnlLinkPago.Visible = False
        TipoPago = "CLOVER"

        FechaDesde = modEntities.ClsVariablesSesion.Instancia.FechaHora

    End Sub
    Public Sub New(ByVal Recibo As modEntities.recibo, ByVal importePago As Decimal)

        ' This call is required by the designer.
        InitializeComponent()
        Dim rnd = New Random
        With PagoOnline
            .Entidad = Recibo.Cliente.Entidad
            .PtoVta = Recibo.PtoVta
            .descripcionConcepto = "Rec" & Recibo.tipo & " " & Recibo.nro_recibo
            .conceptoId = Recibo.Proceso.proceso_cat_id
            .montoPago = Math.Round(importePago, 2)
            .nroComprobante = Recibo.nro_recibo
            .externalTransactionId = $"{Recibo.nro_recibo}-{rnd.Next(100, 1000)}"
        End With
        pnlLinkPago.Visible = False
        TipoPago = "CLOVER"

        FechaDesde = modEntities.ClsVariablesSesion.Instancia.FechaHora

    End Sub


    Private Sub MostrarEstadoPago(estadoPago As String)
        UpdateLabels(estadoPago)
    End Sub
    ''' <summary>
    ''' Once the label reads APROBADO, later calls change nothing, so an approval cannot be
    ''' overwritten; code that must show another status clears lblEstadoPago.Text first.
    ''' </summary>
    Public Sub UpdateLabels(estadoPago As String)
        ' Método para actualizar el estado del pago en el Label lblEstadoPago
        If lblEstadoPago.Text.ToUpper = "APROBADO" Then
        Else
            PagoOnline.estadoPago = estadoPago
            lblEstadoPago.Text = estadoPago


            Select Case estadoPago.ToUpper
                Case "PENDIENTE"
                    lblEstadoPago.BackColor = System.Drawing.Color.Gold
                    lblDetalle.Text = "Pago Pendiente. Esperando la confirmación del pago."
                Case "APROBADO"
                    lblEstadoPago.BackColor = System.Drawing.Color.LightGreen
                Case "RECHAZADO"
                    lblEstadoPago.BackColor = System.Drawing.Color.Salmon
                    lblDetalle.Text = "Pago Rechazado. Esperando confirmación del pago. No cierre la ventana a menos que desee cancelar el pago."
                Case Else
                    lblEstadoPago.BackColor = System.Drawing.Color.Silver
            End Select

        End If
        ' Repaints the form, because this is also called from inside the Shown polling loop while
        ' it blocks the normal message flow.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Must run before any polling, because ActualizarEstadoPago queries with PagoTicJson; the
    ''' Clover merchant id copied here may still be empty, which Load handles afterwards.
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
    ''' Runs on a worker thread and polls every three seconds. It returns when a notification (id
    ''' &gt; 0) shows a status different from the previous one, or shows APROBADO. It also returns
    ''' when the UI thread clears ContinuarConsultandoApi or bumps ConsultaActual, and then it
    ''' yields the previous status.
    ''' </summary>
    Private Function ActualizarEstadoPago(EstadoPagoAnterior As String) As String
        Dim estadoPago As String = EstadoPagoAnterior
        ' Snapshot of the generation counter, so that generating a new link ends this loop.
        Dim consulta As Integer = ConsultaActual
        While ContinuarConsultandoApi AndAlso consulta = ConsultaActual
            NotificacionPago = paypertic.ConsultarEstadoPago(PagoTicJson, FechaDesde)
            If NotificacionPago.id > 0 Then
                estadoPago = NotificacionPago.respuesta.vEstadoPago
                If EstadoPagoAnterior.ToUpper <> estadoPago.ToUpper OrElse estadoPago.ToUpper = "APROBADO" Then
                    ' Replaces the request with the service's answer, which Shown later reads for
                    ' details and id.
                    PagoTicJson = NotificacionPago.respuesta
                    If estadoPago.ToUpper = "APROBADO" Then ContinuarConsultandoApi = False
                    Return estadoPago
                End If
            End If
            ' Esperar tres segundos antes de la próxima llamada
            System.Threading.Thread.Sleep(3000)
        End While
        Return estadoPago
    End Function
    ''' <summary>
    ''' Starts ActualizarEstadoPago on a Task and pumps UI messages until it finishes, so button and
    ''' link handlers can still run and stop or restart polling while the wait goes on. A fault is
    ''' rethrown here on the UI thread.
    ''' </summary>
    Private Function ObtenerActualizacionPago(estadoPagoAnterior As String)
        Dim estadoPago As String = ""
        Dim obtenerEstadoTask As New Task(Sub() estadoPago = ActualizarEstadoPago(estadoPagoAnterior))
        obtenerEstadoTask.Start()

        ' Mantener la interfaz de usuario receptiva
        While obtenerEstadoTask.Status <> TaskStatus.RanToCompletion
            Application.DoEvents()

            If obtenerEstadoTask.IsFaulted Then
                Throw obtenerEstadoTask.Exception
            End If
        End While
        Return estadoPago
    End Function
    Private Sub FrmPagoQR_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        modEstilos.ClsEstilo.AplicarEstilo(Me, modEntities.ClsVariablesSesion.Instancia)
        pnlLinkPago.BackColor = BackColor
        pnlPagoClover.BackColor = BackColor
        gbxQR.BackColor = BackColor
        lblCliente.Text = $"{PagoOnline.Entidad.ApeyNom}"
        lblMontoFactura.Text = $"{String.Format("{0:C2}", PagoOnline.montoPago)}"

        If SoloGenerarLinkPago Then
            lblLinkVincularPago.Visible = False
            btnCancelarPago.Visible = False
            lblDetalle.Visible = False
            generarLinkdePago()
        End If

        SettearPagoJson()
        PagoOnline.estadoPago = PagoTicJson.vEstadoPago
        MostrarEstadoPago(PagoTicJson.vEstadoPago)

        ' SettearPagoJson already copied an empty id, so a generated id is set on both PtoVta and
        ' the Clover metadata and then saved with the session connection and transaction.
        If String.IsNullOrWhiteSpace(PagoOnline.PtoVta.vAdicPagoticCloverId) Then
            Dim clover_id As Object = paypertic.GenerarCloverIdFicticio(PagoOnline.PtoVta)
            PagoOnline.PtoVta.vAdicPagoticCloverId = clover_id
            If TipoPago = "CLOVER" Then PagoTicJson.metadata.clover.merchant_id = PagoOnline.PtoVta.vAdicPagoticCloverId
            PagoOnline.PtoVta.Update(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
        End If

    End Sub
    Private Sub btnCopiar_Click(sender As Object, e As EventArgs) Handles btnCopiar.Click
        My.Computer.Clipboard.SetText(PagoTicJson.form_url)
    End Sub
    ''' <summary>
    ''' Also called directly by generarLinkdePago and by the manual-link handler to restart polling.
    ''' Such a nested call runs its own loop inside the outer one.
    ''' </summary>
    Private Sub FrmPagoQR_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        If Not SoloGenerarLinkPago Then
            Dim estadoPago As String = PagoOnline.estadoPago
            ' CANCELADO and VENCIDO end the loop as well as APROBADO, and so does clearing
            ' ContinuarConsultandoApi.
            While estadoPago.ToUpper <> "APROBADO" AndAlso estadoPago.ToUpper <> "CANCELADO" AndAlso estadoPago.ToUpper <> "VENCIDO" AndAlso ContinuarConsultandoApi

                estadoPago = ObtenerActualizacionPago(estadoPago)
                If Not PagoOnline.vincularPagoManuealmente Then
                    MostrarEstadoPago(estadoPago)

                End If
                If estadoPago.ToUpper = "APROBADO" Then
                    ContinuarConsultandoApi = False

                    Dim montoPagoPagoTic As Decimal = 0
                    ' Without details the compared amount stays 0, so an approval then counts as a
                    ' mismatch unless the charged amount is also 0.
                    If PagoTicJson.details.Any Then
                        montoPagoPagoTic = PagoTicJson.details(0).amount
                    End If
                    Dim montoPaoPaperTic = Math.Round(PagoOnline.montoPago, 2)
                    ' Both sides are rounded to two decimals, so 1500.00 requested and 1500
                    ' approved match.
                    If montoPagoPagoTic = montoPaoPaperTic Then
                        btnCancelarPago.Enabled = False
                        ToolTip1.SetToolTip(btnCancelarPago, "Solo se puede cancelar un pago que fue generado a través del link de pago y si este esta pendiente")
                        lstPagosPaypertic.Add(NotificacionPago)
                        Dim ActualizoStatus As Boolean = paypertic.UpdateStatusPocesado(NotificacionPago.id, 1)
                        Timer1.Start()
                        lblDetalle.Text = $"Pago Aprobado. Esta ventana se cerrara automaticamente en {timerCount}."
                    Else
                        ' Drops TopMost so the message box is not hidden behind the form; it is
                        ' restored after the request is registered again.
                        TopMost = False
                        MessageBox.Show($"Se encontró un pago aprobado, pero el monto del mimso {String.Format("{0:C2}", montoPagoPagoTic)} no coincide con el de la operación realizada {String.Format("{0:C2}", montoPaoPaperTic)}.{vbCrLf}Realice la devolución del mismo y vuelva a realizar el pago por el importe correcto.{vbCrLf}Cod. Pago: {PagoTicJson.id}", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        PagoOnline.estadoPago = "pending"
                        ' Clears the label so UpdateLabels accepts a non-approved status after
                        ' APROBADO was shown.
                        lblEstadoPago.Text = ""
                        MostrarEstadoPago(PagoOnline.vEstadoPago)
                        Dim pagotic As New paypertic
                        Dim json As String = Newtonsoft.Json.JsonConvert.SerializeObject(PagoTicJson)
                        Dim notificacionRaw = pagotic.RegistrarSolicitudPago(json)
                        ContinuarConsultandoApi = False
                        TopMost = True
                    End If

                Else
                    If Not PagoOnline.vincularPagoManuealmente Then
                        MostrarEstadoPago(estadoPago)
                    End If
                End If
            End While
        End If
    End Sub
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Starting from 3, ticks one to three show 2, 1 and 0, and the fourth tick closes the
        ' form.
        If timerCount = 0 Then
            Timer1.Stop()
            ' The caller reads the approved notifications from Tag.
            Tag = lstPagosPaypertic
            DialogResult = DialogResult.OK
            Me.Close()
        Else
            timerCount -= 1
            MostrarEstadoPago(PagoOnline.vEstadoPago)
            lblDetalle.Text = $"La ventana se cerrará automáticamente en: {timerCount}"
        End If

    End Sub
    Private Sub FrmPagoQR_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Stops any running poll loop so the worker task ends after its current wait.
        ContinuarConsultandoApi = False
        Tag = lstPagosPaypertic
    End Sub

    Private Sub btnCancelarPago_Click(sender As Object, e As EventArgs) Handles btnCancelarPago.Click
        Dim result As DialogResult = MessageBox.Show(
        "¿Estás seguro de que desea cancelar el pago?",
        "Confirmar",
        MessageBoxButtons.YesNo,
        MessageBoxIcon.Question,
        MessageBoxDefaultButton.Button2)

        If result = DialogResult.Yes Then
            ' The form closes with Cancel only when the service confirms the cancellation;
            ' otherwise it stays open.
            Dim cancelarPago As Boolean = paypertic.SolicitarCancelacionPago(PagoTicJson)
            If cancelarPago Then
                DialogResult = DialogResult.Cancel
                Me.Close()
            End If

        End If
    End Sub

    Private Sub generarLinkdePago()
        ' After a successful request TipoPago becomes ONLINE, so a later click does nothing unless
        ' SoloGenerarLinkPago is set.
        If TipoPago = "CLOVER" OrElse SoloGenerarLinkPago Then
            Dim errorMessage As String = ""
            ' Stopping and bumping ConsultaActual makes any poll already running end, so it cannot
            ' apply a Clover status to the new request.
            ContinuarConsultandoApi = False
            ConsultaActual += 1
            ' Disabled during the request so a second click cannot send a duplicate.
            lklLinkPago.Enabled = False
            Dim GenerarSolicitudPago = paypertic.GenerarSolicitudPago(PagoOnline, errorMessage)
            lklLinkPago.Enabled = True
            CodigoQR.Value = ""
            If String.IsNullOrWhiteSpace(errorMessage) Then
                pnlPagoClover.Visible = False
                lblPagoClover.Visible = False
                pnlLinkPago.Visible = True
                gbxQR.Visible = True
                TipoPago = "ONLINE"
                PagoTicJson = GenerarSolicitudPago
                If PagoTicJson.type Is Nothing Then
                    PagoTicJson.type = "ONLINE"
                End If
                CodigoQR.Value = PagoTicJson.form_url
                btnCancelarPago.Enabled = True
                ToolTip1.SetToolTip(btnCancelarPago, "")

                MostrarEstadoPago(PagoTicJson.vEstadoPago)
                If Not SoloGenerarLinkPago Then
                    ' Polling restarts only when a full payment flow is wanted; in link-only mode
                    ' the form just shows the link.
                    ContinuarConsultandoApi = True
                    FrmPagoQR_Shown(Nothing, Nothing)

                End If
            Else
                TopMost = False
                MessageBox.Show($"Se ha producido un error al intentar solicitar el pago por PAGO TIC:{vbCrLf}{errorMessage}", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub
    Private Sub lklLinkPago_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lklLinkPago.LinkClicked

        generarLinkdePago()

    End Sub

    Private Sub lblLinkVincularPago_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblLinkVincularPago.LinkClicked
        ' Stops polling while the user picks earlier payments in the dialog.
        ContinuarConsultandoApi = False
        TopMost = False
        PagoOnline.vincularPagoManuealmente = True

        Dim diasAtras As String = modEntities.parametro.GetValor("DIAS BUSQUEDA PAGOS PAGOTIC", "10", "Cantidad de dias hacia atras que se puede realizar la busqueda de los pagos no vinculados de PagoTic", modEntities.ClsEnumerados.Acceso.Arquitectura, "PAYPERTIC")
        Dim dias As Integer
        ' A non-numeric parameter leaves dias at 0, so the search starts at the current session
        ' time; the default "10" searches ten days back.
        If IsNumeric(diasAtras) Then
            dias = (CInt(diasAtras) * -1)
        End If
        Dim fechaBusqueda As DateTime = modEntities.ClsVariablesSesion.Instancia.FechaHora.AddDays(dias)
        Dim DlgPagosPagotic As New DlgPagosPagotic(PagoOnline, fechaBusqueda)
        Dim opcion As DialogResult = DlgPagosPagotic.ShowDialog()

        If opcion = DialogResult.OK Then
            ' The dialog returns the chosen notifications in Tag; each is marked processed before
            ' being added to the result list.
            Dim lstNotificaciones As List(Of paypertic.notificacion_pago) = DlgPagosPagotic.Tag

            For Each item In lstNotificaciones
                Dim ActualizoStatus As Boolean = paypertic.UpdateStatusPocesado(item.id, 1)
            Next

            lstPagosPaypertic.AddRange(lstNotificaciones)
            PagoOnline.estadoPago = "approved"
            MostrarEstadoPago(PagoOnline.vEstadoPago)

            ' aca se aprobo el pago
            Timer1.Start()
            lblDetalle.Text = $"Pago Aprobado. Esta ventana se cerrara automaticamente en {timerCount}."

        Else
            ContinuarConsultandoApi = True
            PagoOnline.vincularPagoManuealmente = False
            ' Polling resumes from the current session time instead of the construction time.
            FechaDesde = modEntities.ClsVariablesSesion.Instancia.FechaHora
            FrmPagoQR_Shown(Nothing, Nothing)

        End If

        TopMost = True


    End Sub

End Class
End Namespace
