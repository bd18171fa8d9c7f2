' Shows approved online payments fetched through paypertic for the point of sale's configured id
' since a given date, lets the user tick rows, and hands the ticked notifications back to the
' caller in Tag with DialogResult OK. Loading, the refresh button and the processed checkbox all
' run BuscarPagos, which rebinds the grid and then calls CalcularTotalPago. CalcularTotalPago
' keeps the shared DifPago field up to date, and btnAceptar reads it through
' importeTotalPagoCorrecto before accepting. Each selected coupon is also looked up in
' pago_digital, and acceptance stops at the first one already linked to a document.
Imports modEntities

Namespace modWebServices
Public Class DlgPagosPagotic

    Private PagoOnline As npPagosOnline
    Private lstNotificacionPago As List(Of paypertic.notificacion_pago)
    ''' <summary>
    ''' Amount still pending: montoPago minus the amounts of the ticked rows, rounded to two
    ''' decimals; acceptance needs it to be exactly zero. For example, with montoPago 1000, ticking
    ''' 600 and 400 gives 0, while ticking only 600 leaves 400 pending.
    ''' </summary>
    Private DifPago As Decimal
    Private FechaDesde As Date

    ''' <summary>
    ''' PagoPagotic supplies the point of sale and the amount to be matched, and desde is the lower
    ''' date bound for every search.
    ''' </summary>
    Sub New(ByRef PagoPagotic As npPagosOnline, desde As Date)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        PagoOnline = PagoPagotic
        FechaDesde = desde
    End Sub

    Private Sub DlgPagosOnline_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        modEstilos.ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)

        dgvPagosOnline.AutoGenerateColumns = False
        ' Columns are not generated from the data source, so only the grid's own columns bound to
        ' the projected property names are shown.
        gbxPagos.Text = String.Format("Pagos Ingresados - Suc. {0} - Pto. Vta. {1}", PagoOnline.PtoVta.Sucursal.nombre, PagoOnline.PtoVta.vNro)

        BuscarPagos()

    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        If importeTotalPagoCorrecto() Then
            Dim seleccionados = lstPagosSeleccionados()
            ' For each selected payment, the coupon id is checked against pago_digital. If a
            ' record exists, the invoice or receipt number is named, or left empty when neither id
            ' is positive, and the dialog stays open.
            For Each pag In seleccionados
                Dim nro_cupon As String = pag.respuesta.id
                Dim lstPagosPagoTic As List(Of pago_digital) = Nothing
                lstPagosPagoTic = pago_digital.FillListByNroCupon(nro_cupon, ClsVariablesSesion.Instancia.getConn)
                If lstPagosPagoTic IsNot Nothing AndAlso lstPagosPagoTic.Any Then
                    Dim doc As String = ""
                    If lstPagosPagoTic.First.Pago.factura_id > 0 Then
                        doc = String.Format("Fac. {0}", lstPagosPagoTic.First.Pago.Factura.nro_factura)
                    ElseIf lstPagosPagoTic.First.Pago.recibo_id > 0 Then
                        doc = String.Format("Rec. {0}", lstPagosPagoTic.First.Pago.Recibo.nro_recibo)
                    End If
                    MessageBox.Show(String.Format("No se puede vincular el pago {0} porque el mismo ya se encuentra vinculado un comprobante {1}", pag.respuesta.id, doc), "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Next
            ' The caller reads the selected notifications from Tag.
            Me.Tag = seleccionados
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub dgvPagosOnline_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvPagosOnline.CellContentClick
        If e.ColumnIndex = colSelecPago.Index AndAlso e.RowIndex >= 0 Then
            ' The cell value is flipped here so the pending amount can be recomputed on the same
            ' click.
            dgvPagosOnline.Rows(e.RowIndex).Cells(colSelecPago.Index).Value = Not dgvPagosOnline.Rows(e.RowIndex).Cells(colSelecPago.Index).Value
            CalcularTotalPago()
        End If
    End Sub

    Private Sub btnActualizar_Click(sender As Object, e As EventArgs) Handles btnActualizar.Click
        BuscarPagos()
    End Sub

    Private Sub BuscarPagos()
        ' When checked, Nothing is passed instead of False as the processed filter.
        ' ObtenerPagosNoVinculados then reads the field just filled, so it must run second.
        If chkVerProcesados.Checked Then
            lstNotificacionPago = paypertic.GetPagosByFilter(FechaDesde, Nothing, PagoOnline.PtoVta.vAdicPagoticCloverId, "approved")
            lstNotificacionPago = ObtenerPagosNoVinculados()
        Else
            lstNotificacionPago = paypertic.GetPagosByFilter(FechaDesde, False, PagoOnline.PtoVta.vAdicPagoticCloverId, "approved")
        End If
        ' Amount and description come only from the first detail entry of each notification.
        dgvPagosOnline.DataSource = lstNotificacionPago.ToList.Select(Function(p) New With {.IdNotificacionPago = p.id, .vFecha = p.updated_at, .vMonto = p.respuesta.details.Item(0).amount, .vRefPago = p.respuesta.id, .vDescripcionPago = p.respuesta.details.Item(0).concept_description, .vProcesado = p.procesado, .vTipo = p.respuesta.type}).ToList

        ' A single result is ticked automatically so it can be accepted at once.
        If dgvPagosOnline.Rows.Count = 1 Then
            For Each r As DataGridViewRow In dgvPagosOnline.Rows
                r.Cells(colSelecPago.Index).Value = True
            Next
        End If
        ' Rebinding drops earlier ticks, so the pending amount is recomputed.
        CalcularTotalPago()
    End Sub

    Private Function importeTotalPagoCorrecto() As Boolean
        If DifPago <> 0 Then
            errpPagos.SetIconAlignment(btnAceptar, ErrorIconAlignment.MiddleLeft)
            errpPagos.SetError(btnAceptar, String.Format("La suma de los pagos seleccionados debe ser igual al importe de la operación {0}", String.Format("{0:C2}", PagoOnline.montoPago)))
            Return False
        Else
            errpPagos.Clear()
            Return True
        End If
    End Function

    Private Function ObtenerPagosNoVinculados() As List(Of paypertic.notificacion_pago)
        Dim lstNoVinculados As New List(Of paypertic.notificacion_pago)
        For Each p As paypertic.notificacion_pago In lstNotificacionPago
            Dim nro_cupon As String = p.respuesta.id
            Dim lstPagosPagoTic As List(Of pago_digital) = pago_digital.FillListByNroCupon(nro_cupon, ClsVariablesSesion.Instancia.getConn)
            ' A notification is kept only when no pago_digital row uses its coupon id.
            If lstPagosPagoTic.Count = 0 Then
                lstNoVinculados.Add(p)
            End If
        Next
        Return lstNoVinculados
    End Function

    Private Function lstPagosSeleccionados() As List(Of paypertic.notificacion_pago)
        Dim lstSeleccionados As New List(Of paypertic.notificacion_pago)
        ' Ticked rows are matched back to notifications by the id in colIdNotificacionPago, and
        ' rows with no match are skipped.
        Dim selected = (From row As DataGridViewRow In dgvPagosOnline.Rows
                        Select row Where row.Cells(colSelecPago.Index).Value = True).ToList()

        For Each row In selected
            Dim nPago = lstNotificacionPago.Find(Function(x) x.id = row.Cells(colIdNotificacionPago.Index).Value)
            If nPago IsNot Nothing Then lstSeleccionados.Add(nPago)
        Next
        Return lstSeleccionados
    End Function

    Private Sub CalcularTotalPago()
        Dim TotalPagos As Decimal = 0
        DifPago = 0
        If dgvPagosOnline.RowCount > 0 Then
            ' With no rows the total stays 0, so DifPago equals montoPago.
            TotalPagos = (From r As DataGridViewRow In dgvPagosOnline.Rows
                          Where r.Cells(colSelecPago.Index).Value = True Select r).ToList().Sum(Function(x) CDec(x.Cells(colImporte.Index).Value))
        End If
        DifPago = Math.Round(PagoOnline.montoPago - TotalPagos, 2)
        lblImportePendiente.Text = String.Format("Imp. Pago {0} - Pendiente: {1}", String.Format("{0:C2}", PagoOnline.montoPago), String.Format("{0:C2}", DifPago))
        ' The error is cleared only once balanced. A non-zero difference leaves any shown error
        ' until the next accept attempt.
        If DifPago = 0 Then
            errpPagos.Clear()
        End If
    End Sub

    Private Sub chkVerProcesados_CheckedChanged(sender As Object, e As EventArgs) Handles chkVerProcesados.CheckedChanged
        BuscarPagos()
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
