' An admin screen that lists orders filtered by a numeric status code, and optionally by a date
' range, and shows the line items of the selected order. Load fills the status combo and, when the
' form is built with a status name, preselects that status and searches at once. The search runs
' Cls.BuscarOrders on a task while the UI thread pumps messages, then binds Cls.lstOrder to the
' order grid. Each selection change stores the chosen order in Cls.Order, which the context menu
' and the status-change handlers then read. Both Facturar menu items throw unless a derived form
' overrides btnFacturar_Click.
Imports modEntities
Imports modEntities.dbCOLUMNS
Imports modEstilos.ClsEstilo
Imports modFunciones
Imports modFunciones.FuncUtiles

Namespace modWebServices
Public Class FrmAdmCarritosZalritix
    ''' <summary>
    ''' Shared state: lstOrder holds the last search result and Order holds the current selection.
    ''' It is protected, so derived forms can reach both.
    ''' </summary>
    Protected Cls As New ClsZalritix
    ''' <summary>
    ''' This is a status display name, not an id. An empty value means Load runs no automatic
    ''' search.
    ''' </summary>
    Private estadoABuscar As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(estado As String)
        InitializeComponent()
        estadoABuscar = estado
    End Sub


    Private Sub FrmAdmCarritos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        ' These run after AplicarEstilo, so the filter panels take their parents' styled colours.
        flpFiltros.BackColor = flpFiltros.Parent.BackColor
        pnlFiltroEstado.BackColor = pnlFiltroEstado.Parent.BackColor
        pnlFiltroFechas.BackColor = pnlFiltroFechas.Parent.BackColor

        ' Each id is a status code. The same codes appear as strings ("20", "30", "80") when
        ' compared with orderStatus.
        Dim lstEstados As New List(Of datoEntero)
        lstEstados.Add(New datoEntero(CInt("1"), "Nuevo"))
        lstEstados.Add(New datoEntero(CInt("10"), "En Espera"))
        lstEstados.Add(New datoEntero(CInt("20"), "Pago Pendiente"))
        lstEstados.Add(New datoEntero(CInt("30"), "Pago Confirmado"))
        lstEstados.Add(New datoEntero(CInt("35"), "Pago Rechazado"))
        lstEstados.Add(New datoEntero(CInt("40"), "Facturado"))
        lstEstados.Add(New datoEntero(CInt("50"), "Despachado"))
        lstEstados.Add(New datoEntero(CInt("60"), "Entregado"))
        lstEstados.Add(New datoEntero(CInt("70"), "Completado"))
        lstEstados.Add(New datoEntero(CInt("80"), "Cancelado"))
        lstEstados.Add(New datoEntero(CInt("90"), "Reintegrado"))
        lstEstados.Add(New datoEntero(CInt("100"), "Cerrado"))

        With cbxEstado
            .ValueMember = "id"
            .DisplayMember = "valor"
            .DataSource = lstEstados
        End With

        ' An unknown name falls back to "Nuevo" (id 1). For example, New("Despachado") selects 50
        ' and runs the search before the grids are linked below.
        If estadoABuscar <> "" Then
            If lstEstados.Exists(Function(x) x.valor = estadoABuscar) Then
                cbxEstado.SelectedValue = lstEstados.Find(Function(x) x.valor = estadoABuscar).id
            Else
                cbxEstado.SelectedValue = lstEstados.Find(Function(x) x.valor = "Nuevo").id
            End If
            btnBuscar_Click(Nothing, Nothing)
        End If

        gfOrdenes.Grilla = dgvCarrito
        gfDetalle.Grilla = dgvLineas
    End Sub

    Private Sub cbxEstado_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxEstado.SelectedIndexChanged
        ' SelectedValue is passed as a string, e.g. "30". The resulting panel visibility also
        ' decides whether the search sends dtpDesde and dtpHasta.
        Dim DispFiltroFechas As Boolean = ClsZalritix.lstOrdenesEstadosUsanFecha(CStr(cbxEstado.SelectedValue))
        pnlFiltroFechas.Visible = DispFiltroFechas
    End Sub

    Protected Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Dim frmProg As Form = CargarBarraDeProgreso()

        ' The combo value is read on the UI thread before the task starts.
        Dim EstadoSeleccionado As Object = cbxEstado.SelectedValue

        Dim t As New Task(
            Sub()
                Dim FechaDesde As Date = Nothing
                Dim FechaHasta As Date = Nothing
                If pnlFiltroFechas.Visible Then
                    FechaDesde = dtpDesde.Value
                    FechaHasta = dtpHasta.Value
                Else
                    ' With the date panel hidden, both limits get the same default Date value.
                    FechaDesde = CDate(getDefaultValue(GetType(Date)))
                    FechaHasta = CDate(getDefaultValue(GetType(Date)))
                End If

                Cls.BuscarOrders(CInt(EstadoSeleccionado), FechaDesde, FechaHasta)
            End Sub
        )
        t.Start()
        ' The loop pumps messages so the progress form stays responsive. A faulted task closes the
        ' progress form and rethrows its AggregateException.
        Do Until t.Status = TaskStatus.RanToCompletion
            Application.DoEvents()
            If t.IsFaulted Then
                CerrarBarraDeProgreso(frmProg)
                Throw t.Exception
            End If
        Loop
        dgvCarrito.AutoGenerateColumns = False
        ' The explicit SelectionChanged call refreshes Cls.Order and the line grid for the new
        ' list, even when binding raises no selection event.
        dgvCarrito.DataSource = New SortList(Of ent_zalritix.order)(Cls.lstOrder)
        dgvCarrito_SelectionChanged(Nothing, Nothing)

        lblTitOrder.Text = String.Format("Órdenes en estado: {0}", CType(cbxEstado.SelectedItem, datoEntero).valor)
        lblCantOrders.Text = String.Format("# {0}", Cls.lstOrder.Count)

        CerrarBarraDeProgreso(frmProg)
    End Sub

    Private Sub dgvCarrito_SelectionChanged(sender As Object, e As EventArgs) Handles dgvCarrito.SelectionChanged
        If dgvCarrito.CurrentRow IsNot Nothing Then
            ' The label sums item quantities, not rows. For example, two lines with quantities 3
            ' and 2 show "# 5".
            Cls.Order = dgvCarrito.CurrentRow.DataBoundItem
            lblCantLineas.Text = String.Format("# {0}", Cls.Order.orderItems.Sum(Function(x) x.quantity))
        Else
            Cls.Order = Nothing
            lblCantLineas.Text = "# 0"
        End If
        If Cls.Order IsNot Nothing Then
            dgvLineas.AutoGenerateColumns = False
            dgvLineas.DataSource = Cls.Order.orderItems
        Else
            dgvLineas.DataSource = Nothing
        End If
    End Sub

    Private Sub cmsCarrito_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsCarrito.Opening
        ' With no row there is no Cls.Order to test, so the menu stays closed.
        If dgvCarrito.CurrentRow Is Nothing Then
            e.Cancel = True
            Exit Sub
        End If

        'Cambiar estados
        Dim MostrarCancelado As Boolean = ClsZalritix.OrdenTransicionPermitida(Cls.Order.orderStatus, "80")
        btnCambiarACancelada.Visible = MostrarCancelado
        Dim MostrarPagoPendiente As Boolean = ClsZalritix.OrdenTransicionPermitida(Cls.Order.orderStatus, "20")
        btnCambiarAPagoPendiente.Visible = MostrarPagoPendiente
        ' The parent status-change item appears when either transition is allowed.
        btnCambiarEstado.Visible = (MostrarCancelado Or MostrarPagoPendiente)

        'Otras acciones permitidas para el estado
        Dim EsOrdenFacturable As Boolean = (Cls.Order.orderStatus = "30" Or Cls.Order.orderStatus = "20")
        ' Only orders with status code 20 or 30 show the two Facturar items.
        btnFacturar.Visible = EsOrdenFacturable
        btnFacturarPrueba.Visible = EsOrdenFacturable
        ' The separator needs both the status-change group and the Facturar items. For example,
        ' status 30 with no permitted transition hides it.
        tsSeparador.Visible = If((MostrarCancelado Or MostrarPagoPendiente) = False, False, EsOrdenFacturable)
    End Sub

    Private Sub btnCambiarAPagoPendiente_Click(sender As Object, e As EventArgs) Handles btnCambiarAPagoPendiente.Click
        Try
            ' Errors are only shown to the user. The search reruns in either case, so the grids
            ' reload after the attempt.
            ClsZalritix.CambiarEstadoOrderPagoPendiente(Cls.Order, True)
        Catch ex As Exception
            MessageBox.Show(String.Format("Se produjo un error en el cambio de estado.{0}{1}", vbCrLf, ex.Message))
        End Try
        btnBuscar_Click(Nothing, Nothing)
    End Sub

    Private Sub btnCambiarACancelada_Click(sender As Object, e As EventArgs) Handles btnCambiarACancelada.Click
        Try
            ClsZalritix.CambiarEstadoOrderCancelada(Cls.Order, True)
        Catch ex As Exception
            MessageBox.Show(String.Format("Se produjo un error en el cambio de estado.{0}{1}", vbCrLf, ex.Message))
        End Try
        ' The search reruns after the attempt, whether or not it raised an error.
        btnBuscar_Click(Nothing, Nothing)
    End Sub

    Protected Overridable Sub btnFacturar_Click(sender As Object, e As EventArgs) Handles btnFacturarPrueba.Click, btnFacturar.Click
        ' The base form throws, so a derived form must override this handler.
        Throw New NotImplementedException("Debe implementarse en el formulario heredado.")
    End Sub

    Private Sub FrmAdmCarritosZalritix_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F4 makes both gfDetalle and gfOrdenes visible. This handler never hides them again.
        If e.KeyCode = Keys.F4 Then
            gfDetalle.Visible = True
            gfOrdenes.Visible = True
        End If
    End Sub

End Class
End Namespace
