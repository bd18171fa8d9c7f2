' Shows a payment QR code for the point of sale and polls for the payment's status until it is
' approved, cancelled or the user closes the form. The Shown handler loops, running each polling
' round on a background task while pumping UI messages, then updates the traffic-light labels from
' the returned status. The polling function, the display method, the timer and the closing handler
' all share flag_consultar_api and NotificacionPago. The caller gets the final NotificacionPago
' through Tag, and the form closes with OK on approval and Cancel otherwise.
Imports modEntities
Imports modEstilos

Namespace modWebServices
Public Class FrmPagoQR
    Private PagoMP As New mp_pago
    Private PtoVta As pto_vta
    Private Cliente As cliente
    Private NroReferenica As String
    Private NotificacionPago As New notificacion_pago
    Private ImportePago As Decimal
    Private PosId As Integer
    Private UserId As UInteger
    ''' <summary>
    ''' Countdown for the auto-close timer, reset to 3 each time a payment is approved.
    ''' </summary>
    Private timerCount = 3
    ''' <summary>
    ''' While true, ActualizarEstadoPago keeps querying. A status change, approval, cancellation or
    ''' a confirmed close clears it, and pending or rejected statuses set it again.
    ''' </summary>
    Private flag_consultar_api As Boolean = True
    ''' <summary>
    ''' Lower time bound for the payment query, set once in the constructor.
    ''' </summary>
    Private FechaDesde As Date

    Public Sub New(PtoVta As pto_vta, Cliente As cliente, importePago As Decimal, nro_referencia As String)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.Cliente = Cliente
        Me.PtoVta = PtoVta
        NroReferenica = nro_referencia
        PosId = PtoVta.vPosIdAdic

        UserId = cfg_Configuracion.Param_MP_USER_ID
        Me.ImportePago = importePago

        ' The margin is in minutes. For example, a margin of 5 with a session time of 10:00 gives
        ' FechaDesde 9:55. Zero or a negative value uses the session time unchanged.
        Dim i As Integer = cfg_Configuracion.Param_MARGEN_DEMORA_RESPUESTA_PAGOS
        If i > 0 Then
            i = i * (-1)
            FechaDesde = ClsVariablesSesion.Instancia.FechaHora.AddMinutes(i)
        Else
            FechaDesde = ClsVariablesSesion.Instancia.FechaHora
        End If

    End Sub

    Private Sub FrmPagoQR_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        modEstilos.ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        lblCliente.Text = $"{Cliente.ApeyNom}"
        lblMontoFactura.Text = $"{String.Format("{0:C2}", ImportePago)}"
        PagoMP.obtenerImagenQR(PtoVta.vPosIdAdic, pbxCodQR)
    End Sub
    Private Sub FrmPagoQR_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Iniciar la tarea de actualización de estado de pago

        Dim estadoPago As String = "pending"
        ' Ends on approval, when a status change clears the flag, or once a close sets the result.
        Do While Not estadoPago.ToLower = "approved" And flag_consultar_api And Me.DialogResult = DialogResult.None
            ' Each pass blocks here until a polling round returns a status.
            estadoPago = ObtenerActualizacionPago(estadoPago)
            MostrarEstadoPago(estadoPago)
        Loop
    End Sub
    ''' <summary>
    ''' Starting from timerCount 3, the first three ticks show 2, 1 and 0, and the fourth tick
    ''' closes the form.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Actualizeel UI del formulario
        If timerCount = 0 Then
            Timer1.Stop()
            ' Tag is set before Close. FormClosing sets it again, and with an approved status it
            ' keeps OK.
            Me.Tag = NotificacionPago
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            timerCount -= 1

            ' Actualize la etiqueta del temporizador
            lblDetalle.Text = $"La ventana se cerrará automáticamente en: {timerCount}"
        End If
    End Sub
    ''' <summary>
    ''' Runs inside the task started by ObtenerActualizacionPago. Every 3 seconds it queries pending
    ''' payments for UserId and PosId since FechaDesde and checks each one against the reference
    ''' number.
    ''' </summary>
    Private Function ActualizarEstadoPago(EstadoPagoAnterior As String) As String
        Dim nroRef As String = NroReferenica
        Dim estadoPago As String = EstadoPagoAnterior

        Do While flag_consultar_api

            Dim pagos = mp_pago.ConsultarEstadoPago(UserId, "pending", PosId, FechaDesde)
            If pagos.Any Then
                For Each n In pagos
                    Dim mensaje As String = ""
                    Dim notificacion = mp_pago.VerificarPago(n, nroRef, mensaje)
                    ' An empty message means the verification succeeded.
                    If String.IsNullOrWhiteSpace(mensaje) Then
                        estadoPago = notificacion.estado
                        NotificacionPago = notificacion
                        ' Comparison ignores case. For example, a previous "pending" and a
                        ' notified "rejected" return "rejected". An unchanged, non-approved status
                        ' goes on to the next payment or the next round.
                        If EstadoPagoAnterior.ToUpper <> estadoPago.ToUpper OrElse estadoPago.ToUpper = "approved".ToUpper Then
                            flag_consultar_api = False
                            Return estadoPago
                        End If
                    Else
                        Dim mensaje2 = $"Ha ocurrido un error al intentar consultar el estado del pago.{vbCrLf}Error: {mensaje}{vbCrLf}¿Desea reintentar nuevamente o cancelar la operación?"
                        Dim result = MessageBox.Show(mensaje2, "Atención", MessageBoxButtons.RetryCancel, MessageBoxIcon.Information)
                        ' Retry keeps polling. Cancel ends polling at once.
                        If result = DialogResult.Cancel Then
                            flag_consultar_api = False
                            estadoPago = "Cancelado"
                            ' FormClosing reads this value and skips its exit confirmation for
                            ' "Cancelado".
                            NotificacionPago.estado = estadoPago
                            Return estadoPago
                        End If

                    End If


                Next
            End If
            Threading.Thread.Sleep(3000) ' Consultar cada 3 segundos
        Loop
        ' Reached when another handler, such as FormClosing, cleared the flag. It returns the last
        ' verified status, or the previous one if none was verified.
        Return estadoPago
    End Function
    ''' <summary>
    ''' Waits for the task by spinning on Application.DoEvents, so the timer and the close button
    ''' still respond. If the task faults, its AggregateException is rethrown.
    ''' </summary>
    Private Function ObtenerActualizacionPago(estadoPagoAnterior As String)

        Dim mensaje As String = ""
        Dim tarea As Task = New Task(Sub() mensaje = ActualizarEstadoPago(estadoPagoAnterior))

        ' Se inicia la tarea
        tarea.Start()

        ' Espera a que se complete la tarea
        While tarea.Status <> TaskStatus.RanToCompletion
            Application.DoEvents()
            If tarea.IsFaulted Then Throw tarea.Exception
        End While

        ' Se puede hacer algo con el resultado de la tarea, si es necesario
        Return mensaje
    End Function
    ''' <summary>
    ''' Select Case matches exact text, so statuses in other casing fall to Case Else.
    ''' </summary>
    Private Sub MostrarEstadoPago(estadoPago As String)

        ' Manejo del estado del pago
        Select Case estadoPago
            Case "pending"
                ' A payment back to pending (the customer retries after a rejection) keeps polling.
                flag_consultar_api = True
                ClsEstilo.AplicarPropiedad(lblColor, "BackColor", "SEMAFORO_AMARILLO")
                lblDetalle.Text = "Pago Pendiente. Esperando la confirmación del pago."
                lblEstadoPago.Text = "Pendiente"
            Case "approved"
                lblEstadoPago.Text = "Aprobado"
                ClsEstilo.AplicarPropiedad(lblColor, "BackColor", "SEMAFORO_VERDE")
                timerCount = 3
                lblDetalle.Text = $"Pago Confirmado. La ventana se cerrará automáticamente en: {timerCount}"
                flag_consultar_api = False
                Timer1.Start()
            Case "rejected"
                ' Setting the flag keeps the Shown loop polling while the customer retries.
                flag_consultar_api = True
                lblEstadoPago.Text = "Rechazado"
                ClsEstilo.AplicarPropiedad(lblColor, "BackColor", "SEMAFORO_ROJO")
                lblDetalle.Text = "Pago Rechadazo. Espere a que el cliente vuelva a intentar realizar el pago o puede salir y cancelar el mismo."

            Case "Cancelado"
                lblEstadoPago.Text = "Cancelado"
                ClsEstilo.AplicarPropiedad(lblColor, "BackColor", "SEMAFORO_ROJO")
                lblDetalle.Text = "Pago Cancelado. La ventana se cerrará automáticamente."
                ' The pause lets the message show before closing. FormClosing then sets
                ' DialogResult.Cancel without asking.
                System.Threading.Thread.Sleep(1000)
                Me.Close()
            ' The flag stays as ActualizarEstadoPago left it, which is cleared after a status
            ' change, so the Shown loop ends.
            Case Else
                lblEstadoPago.Text = estadoPago
                ClsEstilo.AplicarPropiedad(lblColor, "BackColor", "SEMAFORO_NARANJA")
        End Select

    End Sub

    ''' <summary>
    ''' When the status is neither approved nor cancelled, the user must confirm before leaving.
    ''' Answering No keeps the form open. Tag is set in every case, even when the close is
    ''' cancelled.
    ''' </summary>
    Private Sub FrmPagoQR_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Aquí puedes detener el procesamiento antes de que el formulario se cierre
        If NotificacionPago.estado <> "approved" AndAlso NotificacionPago.estado <> "Cancelado" Then
            Dim result = MessageBox.Show("¿Estás seguro de que deseas salir?. La operación sera cancelada.", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If result = DialogResult.No Then
                e.Cancel = True
            Else
                flag_consultar_api = False
                ' Stops polling first, then deletes the order for the external POS id so the QR
                ' can no longer be paid.
                PagoMP.deleteOrder(PtoVta.vExternalPosIdAdic, "")
                Me.DialogResult = DialogResult.Cancel
            End If
        Else
            If NotificacionPago.estado = "Cancelado" Then
                Me.DialogResult = DialogResult.Cancel
            Else
                Me.DialogResult = DialogResult.OK
            End If

        End If
        Me.Tag = NotificacionPago
    End Sub
End Class
End Namespace
