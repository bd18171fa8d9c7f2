' A Windows Forms screen that searches payment log records by key, notification id, level, event
' and optional date bounds, and lists up to 200 of them in a read-only grid. The constructors
' store an initial key and notification id. On Load the form styles itself, fills the level list,
' sets date defaults and builds the grid columns, then searches at once if either initial value
' was given. ConsultarLogs reads the filters, calls mp_pago.ConsultarLogs on a worker thread and
' binds the returned list to the grid. Double-clicking a row shows its detail text, and a context
' menu copies that detail, as indented JSON when it parses as such.
Imports System.Threading.Tasks
Imports modEstilos
Imports modEntities
Imports modFunciones

Namespace modWebServices
Public Class FrmConsultaLogsPago

    ''' <summary>
    ''' First entry of the level list; ConsultarLogs turns it into an empty level filter.
    ''' </summary>
    Private Const NIVEL_TODOS As String = "(Todos)"

    ''' <summary>
    ''' Set only by the constructors and read once in Load to prefill the filters; a blank key or a
    ''' non-positive id means no prefill.
    ''' </summary>
    Private ReadOnly _claveInicial As String
    Private ReadOnly _notificacionIdInicial As Integer

    Public Sub New()
        InitializeComponent()
        _claveInicial = ""
        _notificacionIdInicial = 0
    End Sub

    Public Sub New(claveInicial As String, notificacionIdInicial As Integer)
        InitializeComponent()
        ' A Nothing argument is stored as an empty string, so the field is never Nothing.
        _claveInicial = If(claveInicial, "")
        _notificacionIdInicial = notificacionIdInicial
    End Sub

    Private Async Sub FrmConsultaLogsPago_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        CargarNiveles()
        ' The "from" date starts at midnight of the session date and the "to" date at the session
        ' time. Both pickers stay disabled until their checkbox is ticked, so a first search has
        ' no date bounds.
        dtpDesde.Value = ClsVariablesSesion.Instancia.FechaHora.Date
        dtpHasta.Value = ClsVariablesSesion.Instancia.FechaHora
        chkDesde.Checked = False
        chkHasta.Checked = False
        dtpDesde.Enabled = False
        dtpHasta.Enabled = False

        ' AutoGenerateColumns is turned off here, so the columns must exist before the automatic
        ' search below binds data.
        ConfigurarGrilla()

        Dim deseaConsultar As Boolean = False
        If Not String.IsNullOrWhiteSpace(_claveInicial) Then
            txtClave.Text = _claveInicial
            deseaConsultar = True
        End If
        If _notificacionIdInicial > 0 Then
            txtNotifId.Text = _notificacionIdInicial.ToString()
            deseaConsultar = True
        End If

        ' Runs a single search even when both the key and the id were given.
        If deseaConsultar Then
            Await ConsultarLogs()
        End If
    End Sub

    Private Sub chkDesde_CheckedChanged(sender As Object, e As EventArgs) Handles chkDesde.CheckedChanged
        dtpDesde.Enabled = chkDesde.Checked
    End Sub

    Private Sub chkHasta_CheckedChanged(sender As Object, e As EventArgs) Handles chkHasta.CheckedChanged
        dtpHasta.Enabled = chkHasta.Checked
    End Sub

    Private Async Sub btnConsultar_Click(sender As Object, e As EventArgs) Handles btnConsultar.Click
        Await ConsultarLogs()
    End Sub

    Private Sub dgvLogs_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvLogs.CellDoubleClick
        ' The header row reports index -1 and has no bound item.
        If e.RowIndex < 0 Then Exit Sub

        Dim log As log_pago = TryCast(dgvLogs.Rows(e.RowIndex).DataBoundItem, log_pago)
        If log Is Nothing Then Exit Sub

        MessageBox.Show(If(String.IsNullOrWhiteSpace(log.detalle), "(sin detalle)", log.detalle),
                        $"Detalle - Log {log.id} ({log.evento})",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub dgvLogs_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgvLogs.CellFormatting
        If e.ColumnIndex < 0 Then Exit Sub

        If dgvLogs.Columns(e.ColumnIndex).DataPropertyName = "fecha" AndAlso
           TypeOf e.Value Is Date Then
            Dim fecha As Date = CDate(e.Value)
            ' Only UTC values are converted; Local and Unspecified values are shown as stored.
            If fecha.Kind = DateTimeKind.Utc Then fecha = fecha.ToLocalTime()
            e.Value = fecha.ToString("dd/MM/yyyy HH:mm:ss")
            e.FormattingApplied = True
        End If
    End Sub

    Private Sub dgvLogs_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvLogs.CellMouseDown
        ' Right-clicking makes the clicked row current, so the context menu's
        ' ObtenerLogSeleccionado reads the row under the mouse, not the one selected before.
        If e.Button = MouseButtons.Right AndAlso e.RowIndex >= 0 Then
            dgvLogs.ClearSelection()
            dgvLogs.Rows(e.RowIndex).Selected = True
            dgvLogs.CurrentCell = dgvLogs.Rows(e.RowIndex).Cells(0)
        End If
    End Sub

    Private Sub tsmiCopiarDetalle_Click(sender As Object, e As EventArgs) Handles tsmiCopiarDetalle.Click
        Dim log As log_pago = ObtenerLogSeleccionado()
        If log Is Nothing Then Exit Sub

        If String.IsNullOrWhiteSpace(log.detalle) Then
            MessageBox.Show("El log seleccionado no tiene detalle para copiar.",
                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Clipboard.SetText(FormatearJsonSiCorresponde(log.detalle))
        lblCantidad.Text = "Detalle del log copiado al portapapeles."
    End Sub

    Private Function FormatearJsonSiCorresponde(texto As String) As String
        Dim trimmed As String = texto.Trim()
        ' Only text starting with { or [ is parsed. Any other text, or JSON that fails to parse,
        ' comes back unchanged and untrimmed. For example, ' {"a":1}' is returned indented, while
        ' 'OK' is returned as is.
        If Not trimmed.StartsWith("{") AndAlso Not trimmed.StartsWith("[") Then
            Return texto
        End If

        Try
            Return Newtonsoft.Json.Linq.JToken.Parse(trimmed).ToString(Newtonsoft.Json.Formatting.Indented)
        Catch ex As Exception
            Return texto
        End Try
    End Function

    Private Sub CargarNiveles()
        cboNivel.Items.Clear()
        ' The sentinel must stay at index 0, because SelectedIndex = 0 picks it as the default.
        cboNivel.Items.AddRange(New Object() {NIVEL_TODOS, "INFO", "WARN", "ERROR"})
        cboNivel.SelectedIndex = 0
    End Sub

    Private Sub ConfigurarGrilla()
        With dgvLogs
            .AutoGenerateColumns = False
            .Columns.Clear()

            .Columns.Add(NuevaColumna("fecha", "Fecha", 140))
            .Columns.Add(NuevaColumna("nivel", "Nivel", 70))
            .Columns.Add(NuevaColumna("evento", "Evento", 160))
            .Columns.Add(NuevaColumna("notificacion_id", "Notif. ID", 70))
            .Columns.Add(NuevaColumna("clave", "Clave", 130))
            .Columns.Add(NuevaColumna("external_reference", "Ext. Ref.", 130))
            .Columns.Add(NuevaColumna("estado", "Estado", 90))
            .Columns.Add(NuevaColumna("http_status", "HTTP", 55))
            .Columns.Add(NuevaColumna("mensaje", "Mensaje", 320))
        End With
    End Sub

    Private Function NuevaColumna(propiedad As String, encabezado As String, ancho As Integer) As DataGridViewTextBoxColumn
        Return New DataGridViewTextBoxColumn With {
            .DataPropertyName = propiedad,
            .HeaderText = encabezado,
            .Width = ancho,
            .ReadOnly = True
        }
    End Function

    Private Async Function ConsultarLogs() As Task
        Dim notificacionId As Integer = 0
        If Not String.IsNullOrWhiteSpace(txtNotifId.Text) Then
            ' A blank box leaves the id at 0. Non-numeric text such as "12a" ends the search
            ' before the cursor or button changes.
            If Not Integer.TryParse(txtNotifId.Text.Trim(), notificacionId) Then
                MessageBox.Show("El Notif. ID debe ser un valor numérico.",
                                "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtNotifId.Focus()
                Exit Function
            End If
        End If

        Dim clave As String = txtClave.Text.Trim()
        Dim evento As String = txtEvento.Text.Trim()
        Dim nivel As String = If(cboNivel.SelectedItem IsNot Nothing AndAlso
                                 cboNivel.SelectedItem.ToString() <> NIVEL_TODOS,
                                 cboNivel.SelectedItem.ToString(), "")
        ' An unticked bound is passed as Date.MinValue.
        Dim desde As Date = If(chkDesde.Checked, dtpDesde.Value, Date.MinValue)
        Dim hasta As Date = If(chkHasta.Checked, dtpHasta.Value, Date.MinValue)

        Try
            ' The button is disabled so searches cannot overlap; Finally re-enables it even when
            ' the query throws.
            Cursor = Cursors.WaitCursor
            btnConsultar.Enabled = False
            lblCantidad.Text = "Consultando..."

            ' The filters are copied into locals first, so the worker thread never reads the
            ' controls. The second argument is always empty and the limit is 200. Await resumes on
            ' the UI thread, so binding the result there is allowed.
            Dim resultados As List(Of log_pago) = Await Task.Run(
                Function()
                    Return mp_pago.ConsultarLogs(clave, "", nivel, evento, notificacionId, desde, hasta, 200)
                End Function)

            dgvLogs.DataSource = resultados
            lblCantidad.Text = $"{resultados.Count} log(s) encontrado(s)."

        Catch ex As Exception
            ' On failure the grid keeps its previous results; only the count label is cleared.
            lblCantidad.Text = ""
            MessageBox.Show($"Ocurrió un error al consultar los logs de pago.{vbCrLf}Error: {ex.Message}",
                            "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
            btnConsultar.Enabled = True
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when there is no current row or its bound item is not a log_pago.
    ''' </summary>
    Private Function ObtenerLogSeleccionado() As log_pago
        If dgvLogs.CurrentRow Is Nothing Then Return Nothing
        Return TryCast(dgvLogs.CurrentRow.DataBoundItem, log_pago)
    End Function

End Class
End Namespace
