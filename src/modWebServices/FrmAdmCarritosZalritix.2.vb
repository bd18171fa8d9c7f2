' Windows Forms screen that lists shop orders by status code, fetches them through a ClsZalritix
' instance and shows the selected order's line items. On load the status combo is filled with
' fixed code and label pairs. If a status label was passed to the constructor, it is preselected
' and searched at once. The search runs on a background task while the UI thread pumps messages,
' then binds Cls.lstOrder to the orders grid. Changing the selection sets Cls.Order, which the
' context menu and the status-change handlers read. Invoicing is left to a derived form that
' overrides btnFacturar_Click.
Imports System.ComponentModel
Imports modEstilos
Imports modEntities
Imports modFunciones
Imports modFunciones.FuncUtiles
Imports ent_Zalritix

Namespace modWebServices
Public Class FrmAdmCarritosZalritix

    ''' <summary>
    ''' Shared state: the search fills lstOrder, and the selection handler sets Order for the menu
    ''' and status-change actions.
    ''' </summary>
    Protected Cls As New ClsZalritix
    ''' <summary>
    ''' Empty means no automatic search on load; only the second constructor sets it.
    ''' </summary>
    Dim estadoABuscar As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub
    Public Sub New(ByVal estado As String)
        InitializeComponent()
        estadoABuscar = estado
    End Sub

    Private Sub FrmAdmCarritos_Load(sender As Object, e As EventArgs) Handles Me.Load
        AplicarEstilo(Me, ClsVariablesSesion.Instancia)

        flpFiltros.BackColor = flpFiltros.Parent.BackColor
        pnlFiltroEstado.BackColor = pnlFiltroEstado.Parent.BackColor
        pnlFiltroFechas.BackColor = pnlFiltroFechas.Parent.BackColor

        ' Codes are strings, so SelectedValue is a string code. The menu compares against "20" and
        ' "80", and invoicing against "20" and "30".
        Dim vLista As New List(Of datoEntero)
        vLista.Add(New datoEntero("1", "Nuevo"))
        vLista.Add(New datoEntero("10", "En Espera"))
        vLista.Add(New datoEntero("20", "Pago Pendiente"))
        vLista.Add(New datoEntero("30", "Pago Confirmado"))
        vLista.Add(New datoEntero("35", "Pago Rechazado"))
        vLista.Add(New datoEntero("40", "Facturado"))
        vLista.Add(New datoEntero("50", "Despachado"))
        vLista.Add(New datoEntero("60", "Entregado"))
        vLista.Add(New datoEntero("70", "Completado"))
        vLista.Add(New datoEntero("80", "Cancelado"))
        vLista.Add(New datoEntero("90", "Reintegrado"))
        vLista.Add(New datoEntero("100", "Cerrado"))

        With cbxEstado
            .ValueMember = "id"
            .DisplayMember = "valor"
            .DataSource = vLista
        End With

        ' Matched against the display label, not the code. For example, "Facturado" selects "40",
        ' while an unknown label falls back to "Nuevo" ("1"). The search then runs before the grid
        ' filters are attached below.
        If estadoABuscar <> "" Then
            If vLista.Exists(Function(x) x.valor = estadoABuscar) Then
                cbxEstado.SelectedValue = vLista.Find(Function(x) x.valor = estadoABuscar).id
            Else
                cbxEstado.SelectedValue = vLista.Find(Function(x) x.valor = "Nuevo").id
            End If

            btnBuscar_Click(Nothing, Nothing)
        End If

        ' These stay hidden until F4 is pressed.
        gfOrdenes.Grilla = dgvCarrito
        gfDetalle.Grilla = dgvLineas
    End Sub

    Private Sub cbxEstado_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxEstado.SelectedIndexChanged
        Dim strEstadoABuscar As String = cbxEstado.SelectedValue

        ' Only statuses that lstOrdenesEstadosUsanFecha accepts show the date pickers. The search
        ' handler reads this panel's visibility to decide whether to send the picker dates.
        Dim BuscaPorFechas As Boolean = ClsZalritix.lstOrdenesEstadosUsanFecha(strEstadoABuscar)

        pnlFiltroFechas.Visible = BuscaPorFechas

    End Sub

    Protected Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Dim frmBar As Form = CargarBarraDeProgreso()

        ' Captured before the task starts and passed unchanged to BuscarOrders.
        Dim vEstado = cbxEstado.SelectedValue

        'Rehace la consulta desde API
        Dim t = New Task(Sub()
                             Dim vFechaDesde As Date
                             Dim vFechaHasta As Date

                             If pnlFiltroFechas.Visible = True Then
                                 vFechaDesde = dtpDesde.Value
                                 vFechaHasta = dtpHasta.Value
                             Else
                                 ' With the date panel hidden, both bounds get the default Date
                                 ' value from dbCOLUMNS.getDefaultValue.
                                 vFechaDesde = dbCOLUMNS.getDefaultValue(GetType(Date))
                                 vFechaHasta = dbCOLUMNS.getDefaultValue(GetType(Date))
                             End If

                             Cls.BuscarOrders(vEstado, vFechaDesde, vFechaHasta)
                         End Sub)
        t.Start()
        ' Pumps UI messages until the search finishes; a failed search closes the progress form
        ' and is rethrown here, before the grids and labels are refreshed.
        While t.Status <> TaskStatus.RanToCompletion
            Application.DoEvents()
            If t.IsFaulted Then
                CerrarBarraDeProgreso(frmBar)
                Throw t.Exception
            End If
        End While

        ' After rebinding, the selection handler is called directly. This makes Cls.Order and the
        ' lines grid follow the new rows, and it clears them when the result is empty.
        dgvCarrito.DataSource = New SortList(Of ent_Zalritix.order)(Cls.lstOrder)

        'Carga detalles en grilla
        dgvCarrito_SelectionChanged(Nothing, Nothing)

        lblTitOrder.Text = String.Format("Órdenes en estado: {0}", DirectCast(cbxEstado.SelectedItem, datoEntero).valor)
        lblCantOrders.Text = String.Format("# {0}", Cls.lstOrder.Count)

        CerrarBarraDeProgreso(frmBar)
    End Sub

    Private Sub dgvCarrito_SelectionChanged(sender As Object, e As EventArgs) Handles dgvCarrito.SelectionChanged
        If dgvCarrito.CurrentRow IsNot Nothing Then
            Cls.Order = DirectCast(dgvCarrito.CurrentRow.DataBoundItem, order)
            ' Shows total units, not line count. For example, two lines with quantities 2 and 3
            ' show "# 5".
            lblCantLineas.Text = String.Format("# {0}", Cls.Order.orderItems.Sum(Function(x) x.quantity))
        Else
            Cls.Order = Nothing
            lblCantLineas.Text = "# 0"
        End If

        dgvLineas.DataSource = If(Cls.Order IsNot Nothing, Cls.Order.orderItems, Nothing)
    End Sub

    Private Sub cmsCarrito_Opening(sender As Object, e As CancelEventArgs) Handles cmsCarrito.Opening
        ' With no row selected there is no Cls.Order to act on, so the menu does not open.
        If dgvCarrito.CurrentRow Is Nothing Then
            e.Cancel = True
        Else
            ' Cancel ("80") and pending payment ("20") are offered only when ClsZalritix allows
            ' moving from the order's current status.
            Dim TransicionAnuladaPermitida As Boolean = ClsZalritix.OrdenTransicionPermitida(Cls.Order.orderStatus, "80")
            btnCambiarACancelada.Visible = TransicionAnuladaPermitida

            Dim TransicionConfirmadaPermitida As Boolean = ClsZalritix.OrdenTransicionPermitida(Cls.Order.orderStatus, "20")
            btnCambiarAPagoPendiente.Visible = TransicionConfirmadaPermitida

            btnCambiarEstado.Visible = TransicionAnuladaPermitida Or TransicionConfirmadaPermitida

            ' Both invoice items appear only for statuses "20" and "30".
            Dim vVisibilidadFacturarPermitido As Boolean = Cls.Order.orderStatus = "30" Or Cls.Order.orderStatus = "20"

            btnFacturar.Visible = vVisibilidadFacturarPermitido
            btnFacturarPrueba.Visible = vVisibilidadFacturarPermitido

            ' The separator shows only when at least one status item and the invoice items are
            ' both visible.
            tsSeparador.Visible = If(TransicionAnuladaPermitida Or TransicionConfirmadaPermitida, vVisibilidadFacturarPermitido, False)
        End If
    End Sub

    Private Sub btnCambiarAPagoPendiente_Click(sender As Object, e As EventArgs) Handles btnCambiarAPagoPendiente.Click
        Try
            ' Errors are only reported. The search then reruns either way, so the grid shows the
            ' order's actual status.
            ClsZalritix.CambiarEstadoOrderPagoPendiente(Cls.Order, True)
        Catch ex As Exception
            MessageBox.Show($"Se produjo un error en el cambio de estado.{vbNewLine}{ex.Message}")
        End Try

        btnBuscar_Click(Nothing, Nothing)
    End Sub

    Private Sub btnCambiarACancelada_Click(sender As Object, e As EventArgs) Handles btnCambiarACancelada.Click
        Try
            ClsZalritix.CambiarEstadoOrderCancelada(Cls.Order, True)
        Catch ex As Exception
            MessageBox.Show($"Se produjo un error en el cambio de estado.{vbNewLine}{ex.Message}")
        End Try

        btnBuscar_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Both invoice buttons share this handler. The base form throws, so a derived form must
    ''' override it and can tell the buttons apart by sender.
    ''' </summary>
    Protected Overridable Sub btnFacturar_Click(sender As Object, e As EventArgs) Handles btnFacturar.Click, btnFacturarPrueba.Click
        Throw New NotImplementedException("Debe implementarse en el formulario heredado.")
    End Sub

    Private Sub FrmAdmCarritosZalritix_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F4 reveals both grid filters, and nothing here hides them again.
        If e.KeyCode = Keys.F4 Then
            gfDetalle.Visible = True
            gfOrdenes.Visible = True
        End If
    End Sub
End Class
End Namespace
