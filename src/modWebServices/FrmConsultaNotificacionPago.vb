' Lists payment notifications for a Mercado Pago user id, filtered by status, an optional
' point-of-sale id and an optional start date, and lets the user act on a selected row. The load
' handler fills the status combo, sets the date defaults and builds a fixed set of read-only grid
' columns before any query runs. Queries and payment lookups run through Task.Run and are awaited,
' so the form stays responsive while the cursor and the status label show progress. Context-menu
' actions find their row through ObtenerNotificacionSeleccionada, which reads the grid's current
' row, so a right-click first moves the current row to the clicked one. One action saves the
' fetched payment JSON to the desktop; another builds a step-by-step deserialization report around
' an update call.
Imports Telerik.WinControls.UI
Imports modEntities
Imports modWebServices.mp
Imports modWebServices.mp_pago
Imports modEstilos
Imports System.Net
Imports System.Text
Imports RestSharp
Imports Newtonsoft.Json

Namespace modWebServices
Public Class FrmConsultaNotificacionPago
    Public Sub New()
        InitializeComponent()

    End Sub
    Private Sub FrmConsultaNotificacionPago_Load(sender As Object, e As EventArgs) Handles Me.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)

        ' The user id starts from configuration. The date filter starts off, so a query run
        ' without ticking the box sends Date.MinValue as the start date.
        txtUserId.Text = cfg_Configuracion.Param_MP_USER_ID

        CargarEstados()

        dtpFecha.Value = ClsVariablesSesion.Instancia.FechaHora
        chkFecha.Checked = False
        dtpFecha.Enabled = False

        ' Auto-generation is turned off in ConfigurarGrilla, so later DataSource assignments only
        ' fill the columns built here.
        ConfigurarGrilla()

    End Sub

    Private Sub chkFecha_CheckedChanged(sender As Object, e As EventArgs) Handles chkFecha.CheckedChanged
        ' ConsultarNotificaciones reads this same checkbox to choose between the picked date and
        ' Date.MinValue.
        dtpFecha.Enabled = chkFecha.Checked

    End Sub
    Private Async Sub btnConsultar_Click(sender As Object, e As EventArgs) Handles btnConsultar.Click
        Await ConsultarNotificaciones()

    End Sub

    Private Sub dgvNotificaciones_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvNotificaciones.CellDoubleClick
        ' Clicks on the header row arrive with RowIndex -1, and that row has no bound item.
        If e.RowIndex < 0 Then Exit Sub

        ' TryCast returns Nothing instead of throwing when the bound item is not a
        ' notificacion_pago, so the message box is simply skipped.
        Dim notificacion = TryCast(dgvNotificaciones.Rows(e.RowIndex).DataBoundItem, notificacion_pago)
        If notificacion IsNot Nothing Then
            MessageBox.Show(notificacion.respuesta, $"Respuesta - Notificación {notificacion.id}", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub
    Private Sub dgvNotificaciones_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgvNotificaciones.CellFormatting
        ' Only the updated_at column is reformatted. The negative-index check runs before Columns
        ' is indexed.
        If e.ColumnIndex < 0 OrElse dgvNotificaciones.Columns(e.ColumnIndex).DataPropertyName <> "updated_at" Then Exit Sub

        If TypeOf e.Value Is Date Then
            Dim fecha As Date = CType(e.Value, Date)
            ' UTC values are shown in local time, and Local or Unspecified values are shown as
            ' stored. For example, 15:00 UTC on a machine at UTC-3 shows as 12:00:00.
            If fecha.Kind = DateTimeKind.Utc Then fecha = fecha.ToLocalTime
            e.Value = fecha.ToString("dd/MM/yyyy HH:mm:ss")
            ' Setting FormattingApplied stops the grid from formatting the replaced string value
            ' again.
            e.FormattingApplied = True
        End If

    End Sub
    Private Sub dgvNotificaciones_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvNotificaciones.CellMouseDown
        ' A right-click does not move the current row on its own. The menu actions read CurrentRow
        ' rather than the selection, so the clicked row's first cell is made current.
        If e.Button = MouseButtons.Right AndAlso e.RowIndex >= 0 Then
            dgvNotificaciones.ClearSelection()
            dgvNotificaciones.Rows(e.RowIndex).Selected = True
            dgvNotificaciones.CurrentCell = dgvNotificaciones.Rows(e.RowIndex).Cells(0)
        End If

    End Sub
    Private Sub tsmiCopiarJson_Click(sender As Object, e As EventArgs) Handles tsmiCopiarJson.Click
        Dim notificacion As notificacion_pago = ObtenerNotificacionSeleccionada()

        If notificacion Is Nothing Then Return

        ' Clipboard.SetText rejects null or empty text, and this check also blocks responses that
        ' are only whitespace.
        If String.IsNullOrWhiteSpace(notificacion.respuesta) Then
            MessageBox.Show("La notificación seleccionada no tiene respuesta para copiar.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Clipboard.SetText(notificacion.respuesta)
        ' The count label also serves as a feedback line for menu actions and replaces the row
        ' count.
        lblCantidad.Text = "JSON de la respuesta copiado al portapapeles."

    End Sub

    Private Async Sub tsmiObtenerPagoMP_Click(sender As Object, e As EventArgs) Handles tsmiObtenerPagoMP.Click
        Await ObtenerPagoEnMP()

    End Sub
    Private Async Sub tsmiObtenerYActualizar_Click(sender As Object, e As EventArgs) Handles tsmiObtenerYActualizar.Click
        Await ObtenerPagoYActualizarNotificacion()

    End Sub
    Private Sub tsmiVerLogs_Click(sender As Object, e As EventArgs) Handles tsmiVerLogs.Click
        Dim notificacion As notificacion_pago = ObtenerNotificacionSeleccionada()

        If notificacion IsNot Nothing Then
            ' Opens a non-modal logs window for the notification id, with an empty string as the
            ' first argument.
            Dim frm As New FrmConsultaLogsPago("", notificacion.id)
            frm.Show()
        End If

    End Sub

    Private Sub CargarEstados()
        ' Keys are sent as the status filter and the Spanish labels are displayed. Index 0 is
        ' selected on load.
        Dim estados As New List(Of KeyValuePair(Of String, String)) From {
            New KeyValuePair(Of String, String)("", "Todas"),
            New KeyValuePair(Of String, String)("pending", "Pendiente"),
            New KeyValuePair(Of String, String)("approved", "Aprobado"),
            New KeyValuePair(Of String, String)("rejected", "Rechazado")
        }

        cboEstado.DisplayMember = "Value"
        cboEstado.ValueMember = "Key"
        ' Display and value members are set before DataSource, so the binding uses them from the
        ' start.
        cboEstado.DataSource = estados
        cboEstado.SelectedIndex = 0

    End Sub
    Private Sub ConfigurarGrilla()
        With dgvNotificaciones
            ' With auto-generation off, the grid shows exactly these seven columns, whatever
            ' properties the bound objects expose.
            .AutoGenerateColumns = False
            .Columns.Clear()

            .Columns.Add(NuevaColumna("id", "ID", 60))
            .Columns.Add(NuevaColumna("cliente", "Cliente", 200))
            .Columns.Add(NuevaColumna("vEstado", "Estado", 100))

            Dim colImporte = NuevaColumna("vImporte", "Importe", 100)
            ' N2 shows two decimals with group separators for the current culture; for example,
            ' 1234.5 displays as 1,234.50 in an English culture.
            colImporte.DefaultCellStyle.Format = "N2"
            colImporte.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns.Add(colImporte)

            .Columns.Add(NuevaColumna("plataforma", "Plataforma", 120))
            ' This DataPropertyName must match the string checked in
            ' dgvNotificaciones_CellFormatting, or the date formatting no longer applies.
            .Columns.Add(NuevaColumna("updated_at", "Actualizado", 140))
            .Columns.Add(NuevaColumna("clave", "Clave", 150))
        End With
    End Sub
    Private Function NuevaColumna(propiedad As String, encabezado As String, ancho As Integer) As DataGridViewTextBoxColumn
        Dim col As New DataGridViewTextBoxColumn()
        col.DataPropertyName = propiedad
        col.HeaderText = encabezado
        col.Width = ancho
        col.ReadOnly = True

        Return col
    End Function

    Private Async Function ConsultarNotificaciones() As Task
        Dim userId As String = txtUserId.Text.Trim()

        If String.IsNullOrWhiteSpace(userId) Then
            MessageBox.Show("Debe ingresar el User Id de Mercado Pago.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtUserId.Focus()
            Exit Function
        End If

        Dim posId As Integer = 0
        ' A blank POS field leaves posId at 0. Text such as "12a" fails TryParse and stops the
        ' query, while " 12 " is trimmed and parsed as 12.
        If Not String.IsNullOrWhiteSpace(txtPosId.Text) AndAlso Not Integer.TryParse(txtPosId.Text.Trim(), posId) Then
            MessageBox.Show("El Pos Id debe ser un valor numérico.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtPosId.Focus()
            Exit Function
        End If

        ' SelectedValue is the key of the chosen status pair. "pending" is used only when nothing
        ' is selected.
        Dim paymentStatus As String = If(cboEstado.SelectedValue IsNot Nothing, cboEstado.SelectedValue.ToString(), "pending")
        Dim fechaDesde As Date = If(chkFecha.Checked, dtpFecha.Value, Date.MinValue)

        Try
            ' The button stays disabled while the query runs, so repeated clicks cannot start
            ' overlapping queries. Finally re-enables it after both success and error.
            Me.Cursor = Cursors.WaitCursor
            btnConsultar.Enabled = False
            lblCantidad.Text = "Consultando..."

            ' The lambda captures the locals read above, so the worker thread never touches
            ' controls.
            Dim lista As List(Of notificacion_pago) = Await Task.Run(Function() ConsultarEstadoPago(userId, paymentStatus, posId, fechaDesde))

            dgvNotificaciones.DataSource = lista
            lblCantidad.Text = $"{lista.Count} notificación(es) encontrada(s)."

        Catch ex As Exception
            lblCantidad.Text = ""
            MessageBox.Show($"Ocurrió un error al consultar las notificaciones de pago.{vbCrLf}Error: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
            btnConsultar.Enabled = True
        End Try

    End Function

    Private Function ObtenerNotificacionSeleccionada() As notificacion_pago
        ' CurrentRow is Nothing when the grid has no current row, and every caller then returns
        ' without doing anything.
        If dgvNotificaciones.CurrentRow Is Nothing Then
            Return Nothing
        End If

        Return TryCast(dgvNotificaciones.CurrentRow.DataBoundItem, notificacion_pago)

    End Function

    Private Async Function ObtenerPagoEnMP() As Task
        Dim notificacion As notificacion_pago = ObtenerNotificacionSeleccionada()
        If notificacion Is Nothing Then Exit Function

        'Mercado Pago identifica al pago en el campo data.id del cuerpo de la notificación
        Dim paymentId As String = ""
        ' Both the parsed notification body and its data section are checked before the id is
        ' read, so a missing body leads to the warning below instead of an exception.
        If notificacion.vNotificacionMercadopago IsNot Nothing AndAlso notificacion.vNotificacionMercadopago.data IsNot Nothing Then
            paymentId = notificacion.vNotificacionMercadopago.data.id
        End If

        If String.IsNullOrWhiteSpace(paymentId) Then
            MessageBox.Show("La notificación seleccionada no tiene un id de pago de Mercado Pago para consultar.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Function
        End If

        Try
            Me.Cursor = Cursors.WaitCursor
            lblCantidad.Text = "Consultando pago en Mercado Pago..."

            Dim resp As IRestResponse = Await Task.Run(Function() ObtenerPagoMP(paymentId))

            ' Only 200 and 202 count as success. Any other status shows the code and raw body, and
            ' nothing is saved.
            If resp.StatusCode <> Net.HttpStatusCode.OK AndAlso resp.StatusCode <> Net.HttpStatusCode.Accepted Then
                lblCantidad.Text = ""
                MessageBox.Show($"No se pudo obtener el pago en Mercado Pago.{vbCrLf}Código: {resp.StatusCode}{vbCrLf}{resp.Content}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Function
            End If

            Dim rutaArchivo As String = GuardarRespuestaEnEscritorio(paymentId, resp.Content)
            lblCantidad.Text = $"Pago obtenido. Respuesta guardada en: {rutaArchivo}"

        Catch ex As Exception
            lblCantidad.Text = ""
            MessageBox.Show($"Ocurrió un error al obtener el pago en Mercado Pago.{vbCrLf}Error: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Function
    Private Function GuardarRespuestaEnEscritorio(paymentId As String, contenido As String) As String
        Dim carpetaEscritorio As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        ' The name follows the pattern Pago_MP_<id>_yyyyMMdd_HHmmss.txt and uses the session
        ' clock. Two saves of the same payment within one second share a name, and WriteAllText
        ' replaces the earlier file.
        Dim nombreArchivo As String = $"Pago_MP_{paymentId}_{ClsVariablesSesion.Instancia.FechaHora:yyyyMMdd_HHmmss}.txt"
        Dim rutaCompleta As String = IO.Path.Combine(carpetaEscritorio, nombreArchivo)

        IO.File.WriteAllText(rutaCompleta, contenido)

        Return rutaCompleta

    End Function
    ''' <summary>
    ''' Fetches the selected notification's payment and, unlike ObtenerPagoEnMP, saves nothing. It
    ''' runs three steps and records each outcome in one text report, so a parse failure does not
    ''' stop the later steps. The status check matches ObtenerPagoEnMP, and the report is shown at
    ''' the end.
    ''' </summary>
    Private Async Function ObtenerPagoYActualizarNotificacion() As Task
        Dim notificacion As notificacion_pago = ObtenerNotificacionSeleccionada()
        If notificacion Is Nothing Then Exit Function

        'Mercado Pago identifica al pago en el campo data.id del cuerpo de la notificación
        Dim paymentId As String = ""
        If notificacion.vNotificacionMercadopago IsNot Nothing AndAlso notificacion.vNotificacionMercadopago.data IsNot Nothing Then
            paymentId = notificacion.vNotificacionMercadopago.data.id
        End If

        If String.IsNullOrWhiteSpace(paymentId) Then
            MessageBox.Show("La notificación seleccionada no tiene un id de pago de Mercado Pago para consultar.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Function
        End If

        Try
            Me.Cursor = Cursors.WaitCursor
            lblCantidad.Text = "Consultando y actualizando en Mercado Pago..."

            Dim resp As IRestResponse = Await Task.Run(Function() ObtenerPagoMP(paymentId))

            If resp.StatusCode <> HttpStatusCode.OK AndAlso resp.StatusCode <> HttpStatusCode.Accepted Then
                lblCantidad.Text = ""
                MessageBox.Show($"No se pudo obtener el pago en Mercado Pago.{vbCrLf}Código: {resp.StatusCode}{vbCrLf}{resp.Content}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Function
            End If

            Dim informe As New StringBuilder()

            'Paso 1: deserializar la respuesta del pago de Mercado Pago
            informe.AppendLine("[1] JsonConvert.DeserializeObject(Of mercadopago_responseJson)(resp.Content)")
            Try
                ' The result is discarded. This step only records whether the payment JSON parses,
                ' and a parse error is written to the report instead of ending the method.
                JsonConvert.DeserializeObject(Of mercadopago_responseJson)(resp.Content)
                informe.AppendLine("    OK: se deserializó correctamente.")
            Catch ex As Exception
                informe.AppendLine($"    ERROR: {ex.Message}")
            End Try
            informe.AppendLine()


            'Paso 2: actualizar la notificación en BD según la respuesta del pago
            Dim respNofifPago As IRestResponse = Await Task.Run(Function() ActualizarNotificacionPago(notificacion, resp.Content))

            ' This step runs whatever step 1 produced and receives the raw payment content. The
            ' report shows the status both as a number and as a name, for example "200 (OK)".
            informe.AppendLine($"[2] ActualizarNotificacionPago -> StatusCode: {CInt(respNofifPago.StatusCode)} ({respNofifPago.StatusCode})")
            informe.AppendLine()

            'Paso 3: si la actualización salió bien, probar deserializar la notificación actualizada
            informe.AppendLine("[3] JsonConvert.DeserializeObject(Of notificacion_pago)(respNofifPago.Content)")
            ' Only 200 leads to parsing here; a 202, which the fetch step accepts, takes the else
            ' branch and the body is shown instead.
            If respNofifPago.StatusCode = HttpStatusCode.OK Then
                Try
                    JsonConvert.DeserializeObject(Of notificacion_pago)(respNofifPago.Content)
                    informe.AppendLine("    OK: se deserializó correctamente.")
                Catch ex As Exception
                    informe.AppendLine($"    ERROR: {ex.Message}")
                End Try
            Else
                informe.AppendLine("    No se ejecutó porque la actualización no devolvió OK.")
                informe.AppendLine($"    Contenido: {respNofifPago.Content}")
            End If

            lblCantidad.Text = "Prueba de deserialización finalizada."
            ' The whole report appears in one message box. An exception outside the inner Try
            ' blocks, for example from the update call, goes to the outer Catch, and the report is
            ' not shown.
            MessageBox.Show(informe.ToString(), "Resultado de deserialización", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            lblCantidad.Text = ""
            MessageBox.Show($"Ocurrió un error inesperado.{vbCrLf}Error: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The cursor is restored on every path, including the early status-code exit inside
            ' the Try.
            Me.Cursor = Cursors.Default
        End Try

    End Function

End Class
End Namespace
