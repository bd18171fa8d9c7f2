' Lets the user pick online payment notifications whose amounts must add up exactly to the pending
' operation's montoPago. BuscarPagos runs on load, on refresh and when the processed checkbox
' changes. It fetches approved payments since FechaDesde for the point of sale and binds a
' projection of them to the grid. Every checkbox click recomputes DifPago through
' CalcularTotalPago, and accepting requires DifPago to be zero. Selected payments already linked
' to a pago_digital record block acceptance; otherwise the selection is returned through Tag with
' DialogResult OK.
Imports modEntities
Imports modEstilos
Imports modWebServices.paypertic

Namespace modWebServices
Public Class DlgPagosPagotic

    Private PagoOnline As npPagosOnline
    Private lstNotificacionPago As List(Of notificacion_pago)
    ''' <summary>
    ''' Pending balance: montoPago minus the checked rows' total, rounded to two decimals.
    ''' CalcularTotalPago writes it and importeTotalPagoCorrecto reads it, so zero means an exact
    ''' match.
    ''' </summary>
    Private DifPago As Decimal
    Private FechaDesde As Date

    Public Sub New(ByRef PagoPagotic As npPagosOnline, desde As DateTime)

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        PagoOnline = PagoPagotic
        FechaDesde = desde
    End Sub

    Private Sub DlgPagosOnline_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)

        dgvPagosOnline.AutoGenerateColumns = False

        gbxPagos.Text = String.Format("Pagos Ingresados - Suc. {0} - Pto. Vta. {1}", PagoOnline.PtoVta.Sucursal.nombre, PagoOnline.PtoVta.vNro)

        BuscarPagos()

    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Dim lstPagos As List(Of notificacion_pago)

        If importeTotalPagoCorrecto() Then
            lstPagos = lstPagosSeleccionados()

            'Verifico que no haya comprobantes vinculados
            For Each pag In lstPagos
                ' Checks run in selection order. The first linked payment shows a message and ends
                ' the handler, leaving the dialog open. Only the first linked record is used to
                ' name the invoice or receipt.
                Dim lstPagoDigital As List(Of pago_digital) = pago_digital.FillListByNroCupon(pag.respuesta.id, ClsVariablesSesion.Instancia.getConn)
                If lstPagoDigital IsNot Nothing AndAlso lstPagoDigital.Any Then
                    Dim vDescripcion As String = ""

                    If lstPagoDigital.First.Pago.factura_id > 0 Then
                        vDescripcion = String.Format("Fac. {0}", lstPagoDigital.First.Pago.Factura.nro_factura)
                    ElseIf lstPagoDigital.First.Pago.recibo_id > 0 Then
                        vDescripcion = String.Format("Rec. {0}", lstPagoDigital.First.Pago.Recibo.nro_recibo)
                    End If

                    MessageBox.Show(String.Format("No se puede vincular el pago {0} porque el mismo ya se encuentra vinculado un comprobante {1}", pag.respuesta.id, vDescripcion), "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Exit Sub
                End If
            Next
            ' The caller gets the chosen notification_pago objects from Tag once the dialog
            ' returns OK.
            Me.Tag = lstPagos
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub dgvPagosOnline_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvPagosOnline.CellContentClick

        If e.ColumnIndex = colSelecPago.Index Then
            ' The cell value is inverted and the total recomputed right away, so the pending label
            ' follows each click.
            dgvPagosOnline.Rows(e.RowIndex).Cells(colSelecPago.Index).Value = Not dgvPagosOnline.Rows(e.RowIndex).Cells(colSelecPago.Index).Value
            CalcularTotalPago()
        End If
    End Sub

    Private Sub btnActualizar_Click(sender As Object, e As EventArgs) Handles btnActualizar.Click
        BuscarPagos()
    End Sub

    Private Sub BuscarPagos()

        If chkVerProcesados.Checked Then
            ' Here the processed filter is a Nullable with no value, unlike the False passed in
            ' the other branch.
            lstNotificacionPago = paypertic.GetPagosByFilter(FechaDesde, New Nullable(Of Boolean)(), PagoOnline.PtoVta.vAdicPagoticCloverId, "approved")

            ' This needs the list assigned on the previous line, because ObtenerPagosNoVinculados
            ' reads the field rather than taking a parameter.
            lstNotificacionPago = ObtenerPagosNoVinculados()
        Else
            lstNotificacionPago = paypertic.GetPagosByFilter(FechaDesde, New Nullable(Of Boolean)(False), PagoOnline.PtoVta.vAdicPagoticCloverId, "approved")

        End If

        ' Amount and description come from details(0), so each response needs at least one detail
        ' entry or this projection throws.
        dgvPagosOnline.DataSource = lstNotificacionPago.Select(Function(p) New With {.IdNotificacionPago = p.id, .vFecha = p.updated_at, .vMonto = p.respuesta.details(0).amount, .vRefPago = p.respuesta.id,
                    .vDescripcionPago = p.respuesta.details(0).concept_description,
                 .vProcesado = p.procesado, .vTipo = p.respuesta.type}).ToList()

        ' A single result is pre-checked, so it can be accepted without clicking when its amount
        ' matches.
        If dgvPagosOnline.Rows.Count = 1 Then 'SI HAY UN SOLO ITEM LO CHEQUEO POR DEFECTO
            For Each r As DataGridViewRow In dgvPagosOnline.Rows
                r.Cells(colSelecPago.Index).Value = True
            Next
        End If

        CalcularTotalPago()

    End Sub

    Private Function importeTotalPagoCorrecto() As Boolean

        ' Example: with montoPago 1500.00, checking rows of 1000 and 500 gives DifPago 0 and
        ' passes. Checking only 1000 leaves 500 and puts the error icon beside the accept button.
        If DifPago <> 0 Then

            errpPagos.SetIconAlignment(btnAceptar, ErrorIconAlignment.MiddleLeft)
            errpPagos.SetError(btnAceptar, String.Format("La suma de los pagos seleccionados debe ser igual al importe de la operación {0}", String.Format("{0:C2}", PagoOnline.montoPago)))

            importeTotalPagoCorrecto = False

        Else

            errpPagos.Clear()
            importeTotalPagoCorrecto = True

        End If

        Return importeTotalPagoCorrecto
    End Function

    Private Function ObtenerPagosNoVinculados() As List(Of notificacion_pago)
        Dim lstConCuponNoVinculado As New List(Of notificacion_pago)

        For Each pag In lstNotificacionPago

            ' A payment is kept only when no pago_digital record exists for its response id.
            Dim lstPagoDigital As List(Of pago_digital) = pago_digital.FillListByNroCupon(pag.respuesta.id, ClsVariablesSesion.Instancia.getConn)

            If lstPagoDigital.Count = 0 Then 'SI EL PAGO NO ESTA VINCULADO SE MUESTRA
                lstConCuponNoVinculado.Add(pag)
            End If

        Next

        Return lstConCuponNoVinculado
    End Function

    Private Function lstPagosSeleccionados() As List(Of notificacion_pago)
        Dim lstSeleccionados As New List(Of notificacion_pago)

        ' Checked rows are mapped back to notifications by the id column. A row whose id has no
        ' match in lstNotificacionPago is skipped.
        For Each row In (From r As DataGridViewRow In dgvPagosOnline.Rows Where r.Cells(colSelecPago.Index).Value = True).ToList()

            Dim notificacion As notificacion_pago = lstNotificacionPago.Find(Function(x) x.id = row.Cells(colIdNotificacionPago.Index).Value)

            If notificacion IsNot Nothing Then
                lstSeleccionados.Add(notificacion)
            End If
        Next

        lstPagosSeleccionados = lstSeleccionados
        Return lstPagosSeleccionados
    End Function

    Private Sub CalcularTotalPago()

        Dim TotalPago As Decimal = 0
        DifPago = 0

        If dgvPagosOnline.RowCount > 0 Then
            Dim selected = (From r As DataGridViewRow In dgvPagosOnline.Rows Where r.Cells(colSelecPago.Index).Value = True).ToList()

            ' Example: montoPago 250.00 with checked rows of 100 and 120 gives TotalPago 220 and a
            ' pending 30.00. Checking more than the amount makes DifPago negative, which also
            ' fails acceptance.
            TotalPago = selected.Sum(Function(x) CDec(x.Cells(colImporte.Index).Value))
        End If

        Dim SumaPagos As Decimal = PagoOnline.montoPago - TotalPago
        DifPago = Math.Round(SumaPagos, 2)
        lblImportePendiente.Text = String.Format("Imp. Pago {0} - Pendiente: {1}", String.Format("{0:C2}", PagoOnline.montoPago), String.Format("{0:C2}", DifPago))

        ' The error is only cleared here. Setting it is left to importeTotalPagoCorrecto when
        ' accept is pressed.
        If DifPago = 0 Then
            errpPagos.Clear()
        End If
    End Sub

    Private Sub chkVerProcesados_CheckedChanged(sender As Object, e As EventArgs) Handles chkVerProcesados.CheckedChanged
        BuscarPagos()
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
End Namespace
