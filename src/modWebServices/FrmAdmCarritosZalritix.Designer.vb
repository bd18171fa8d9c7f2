Namespace modWebServices
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAdmCarritosZalritix
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.spcTodo = New System.Windows.Forms.SplitContainer()
        Me.gfOrdenes = New modFunciones.GridFinder()
        Me.lblCantOrders = New System.Windows.Forms.Label()
        Me.lblTitOrder = New System.Windows.Forms.Label()
        Me.dgvCarrito = New System.Windows.Forms.DataGridView()
        Me.cmsCarrito = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnCambiarEstado = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCambiarAPagoPendiente = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCambiarACancelada = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsSeparador = New System.Windows.Forms.ToolStripSeparator()
        Me.btnFacturar = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnFacturarPrueba = New System.Windows.Forms.ToolStripMenuItem()
        Me.gfDetalle = New modFunciones.GridFinder()
        Me.lblCantLineas = New System.Windows.Forms.Label()
        Me.dgvLineas = New System.Windows.Forms.DataGridView()
        Me.colLinProductId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinQuantity = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinProductName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinProductPrice = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinTaxPercent = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinDiscountAmount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblTitLineas = New System.Windows.Forms.Label()
        Me.gbxBuscar = New System.Windows.Forms.GroupBox()
        Me.flpFiltros = New System.Windows.Forms.FlowLayoutPanel()
        Me.pnlFiltroEstado = New System.Windows.Forms.Panel()
        Me.cbxEstado = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pnlFiltroFechas = New System.Windows.Forms.Panel()
        Me.dtpHasta = New System.Windows.Forms.DateTimePicker()
        Me.dtpDesde = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.ColId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FechaEnvioSeleccionada = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFranjaHoraria = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOrderTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColCustomerName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colcustomerNroDocumento = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCustomerEmail = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colcustomerPhoneNumber = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDiscountAmount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCoupon = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTordatiasUsados = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colShippingAmount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPaymentMethod = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOrderNote = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcTodo.Panel1.SuspendLayout()
        Me.spcTodo.Panel2.SuspendLayout()
        Me.spcTodo.SuspendLayout()
        CType(Me.dgvCarrito, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsCarrito.SuspendLayout()
        CType(Me.dgvLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxBuscar.SuspendLayout()
        Me.flpFiltros.SuspendLayout()
        Me.pnlFiltroEstado.SuspendLayout()
        Me.pnlFiltroFechas.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(684, 481)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.spcTodo)
        Me.TabPage1.Controls.Add(Me.gbxBuscar)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(676, 455)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Ventas OnLine"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'spcTodo
        '
        Me.spcTodo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcTodo.Location = New System.Drawing.Point(9, 63)
        Me.spcTodo.Name = "spcTodo"
        Me.spcTodo.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcTodo.Panel1
        '
        Me.spcTodo.Panel1.Controls.Add(Me.gfOrdenes)
        Me.spcTodo.Panel1.Controls.Add(Me.lblCantOrders)
        Me.spcTodo.Panel1.Controls.Add(Me.lblTitOrder)
        Me.spcTodo.Panel1.Controls.Add(Me.dgvCarrito)
        '
        'spcTodo.Panel2
        '
        Me.spcTodo.Panel2.Controls.Add(Me.gfDetalle)
        Me.spcTodo.Panel2.Controls.Add(Me.lblCantLineas)
        Me.spcTodo.Panel2.Controls.Add(Me.dgvLineas)
        Me.spcTodo.Panel2.Controls.Add(Me.lblTitLineas)
        Me.spcTodo.Size = New System.Drawing.Size(659, 384)
        Me.spcTodo.SplitterDistance = 240
        Me.spcTodo.SplitterWidth = 8
        Me.spcTodo.TabIndex = 2
        '
        'gfOrdenes
        '
        Me.gfOrdenes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gfOrdenes.Location = New System.Drawing.Point(417, 24)
        Me.gfOrdenes.Name = "gfOrdenes"
        Me.gfOrdenes.Size = New System.Drawing.Size(242, 61)
        Me.gfOrdenes.TabIndex = 3
        '
        'lblCantOrders
        '
        Me.lblCantOrders.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCantOrders.AutoEllipsis = True
        Me.lblCantOrders.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCantOrders.Location = New System.Drawing.Point(546, 8)
        Me.lblCantOrders.Name = "lblCantOrders"
        Me.lblCantOrders.Size = New System.Drawing.Size(113, 13)
        Me.lblCantOrders.TabIndex = 2
        Me.lblCantOrders.Text = "# 0"
        Me.lblCantOrders.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTitOrder
        '
        Me.lblTitOrder.AutoSize = True
        Me.lblTitOrder.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitOrder.Location = New System.Drawing.Point(0, 8)
        Me.lblTitOrder.Name = "lblTitOrder"
        Me.lblTitOrder.Size = New System.Drawing.Size(54, 13)
        Me.lblTitOrder.TabIndex = 2
        Me.lblTitOrder.Text = "Órdenes"
        '
        'dgvCarrito
        '
        Me.dgvCarrito.AllowUserToAddRows = False
        Me.dgvCarrito.AllowUserToDeleteRows = False
        Me.dgvCarrito.AllowUserToResizeRows = False
        Me.dgvCarrito.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvCarrito.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvCarrito.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvCarrito.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColId, Me.FechaEnvioSeleccionada, Me.colFranjaHoraria, Me.colOrderTotal, Me.ColCustomerName, Me.colcustomerNroDocumento, Me.colCustomerEmail, Me.colcustomerPhoneNumber, Me.colDiscountAmount, Me.colCoupon, Me.colTordatiasUsados, Me.colShippingAmount, Me.colPaymentMethod, Me.colOrderNote})
        Me.dgvCarrito.ContextMenuStrip = Me.cmsCarrito
        Me.dgvCarrito.Location = New System.Drawing.Point(0, 24)
        Me.dgvCarrito.MultiSelect = False
        Me.dgvCarrito.Name = "dgvCarrito"
        Me.dgvCarrito.ReadOnly = True
        Me.dgvCarrito.RowHeadersVisible = False
        Me.dgvCarrito.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvCarrito.Size = New System.Drawing.Size(659, 216)
        Me.dgvCarrito.TabIndex = 1
        '
        'cmsCarrito
        '
        Me.cmsCarrito.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnCambiarEstado, Me.tsSeparador, Me.btnFacturar, Me.btnFacturarPrueba})
        Me.cmsCarrito.Name = "cmsCarrito"
        Me.cmsCarrito.Size = New System.Drawing.Size(166, 76)
        '
        'btnCambiarEstado
        '
        Me.btnCambiarEstado.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnCambiarAPagoPendiente, Me.btnCambiarACancelada})
        Me.btnCambiarEstado.Name = "btnCambiarEstado"
        Me.btnCambiarEstado.Size = New System.Drawing.Size(165, 22)
        Me.btnCambiarEstado.Text = "Cambiar Estado"
        '
        'btnCambiarAPagoPendiente
        '
        Me.btnCambiarAPagoPendiente.Name = "btnCambiarAPagoPendiente"
        Me.btnCambiarAPagoPendiente.Size = New System.Drawing.Size(180, 22)
        Me.btnCambiarAPagoPendiente.Text = "Pago Pendiente"
        '
        'btnCambiarACancelada
        '
        Me.btnCambiarACancelada.Name = "btnCambiarACancelada"
        Me.btnCambiarACancelada.Size = New System.Drawing.Size(180, 22)
        Me.btnCambiarACancelada.Text = "Cancelada"
        '
        'tsSeparador
        '
        Me.tsSeparador.Name = "tsSeparador"
        Me.tsSeparador.Size = New System.Drawing.Size(162, 6)
        '
        'btnFacturar
        '
        Me.btnFacturar.Name = "btnFacturar"
        Me.btnFacturar.Size = New System.Drawing.Size(165, 22)
        Me.btnFacturar.Text = "Facturar"
        '
        'btnFacturarPrueba
        '
        Me.btnFacturarPrueba.Name = "btnFacturarPrueba"
        Me.btnFacturarPrueba.Size = New System.Drawing.Size(165, 22)
        Me.btnFacturarPrueba.Text = "Facturar (Prueba)"
        '
        'gfDetalle
        '
        Me.gfDetalle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gfDetalle.Location = New System.Drawing.Point(417, 23)
        Me.gfDetalle.Name = "gfDetalle"
        Me.gfDetalle.Size = New System.Drawing.Size(242, 61)
        Me.gfDetalle.TabIndex = 3
        '
        'lblCantLineas
        '
        Me.lblCantLineas.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCantLineas.AutoEllipsis = True
        Me.lblCantLineas.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCantLineas.Location = New System.Drawing.Point(546, 7)
        Me.lblCantLineas.Name = "lblCantLineas"
        Me.lblCantLineas.Size = New System.Drawing.Size(113, 13)
        Me.lblCantLineas.TabIndex = 2
        Me.lblCantLineas.Text = "# 0"
        Me.lblCantLineas.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'dgvLineas
        '
        Me.dgvLineas.AllowUserToAddRows = False
        Me.dgvLineas.AllowUserToDeleteRows = False
        Me.dgvLineas.AllowUserToResizeRows = False
        Me.dgvLineas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvLineas.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvLineas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLineas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colLinProductId, Me.colLinQuantity, Me.colLinProductName, Me.colLinProductPrice, Me.colLinTaxPercent, Me.colLinDiscountAmount, Me.colLinTotal})
        Me.dgvLineas.Location = New System.Drawing.Point(0, 23)
        Me.dgvLineas.MultiSelect = False
        Me.dgvLineas.Name = "dgvLineas"
        Me.dgvLineas.ReadOnly = True
        Me.dgvLineas.RowHeadersVisible = False
        Me.dgvLineas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvLineas.Size = New System.Drawing.Size(659, 101)
        Me.dgvLineas.TabIndex = 2
        '
        'colLinProductId
        '
        Me.colLinProductId.DataPropertyName = "productId"
        Me.colLinProductId.HeaderText = "Id Prod"
        Me.colLinProductId.Name = "colLinProductId"
        Me.colLinProductId.ReadOnly = True
        Me.colLinProductId.Width = 66
        '
        'colLinQuantity
        '
        Me.colLinQuantity.DataPropertyName = "quantity"
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.colLinQuantity.DefaultCellStyle = DataGridViewCellStyle5
        Me.colLinQuantity.HeaderText = "Cant"
        Me.colLinQuantity.Name = "colLinQuantity"
        Me.colLinQuantity.ReadOnly = True
        Me.colLinQuantity.Width = 54
        '
        'colLinProductName
        '
        Me.colLinProductName.DataPropertyName = "productName"
        Me.colLinProductName.HeaderText = "Detalle"
        Me.colLinProductName.Name = "colLinProductName"
        Me.colLinProductName.ReadOnly = True
        Me.colLinProductName.Width = 65
        '
        'colLinProductPrice
        '
        Me.colLinProductPrice.DataPropertyName = "productPrice"
        DataGridViewCellStyle6.Format = "C2"
        Me.colLinProductPrice.DefaultCellStyle = DataGridViewCellStyle6
        Me.colLinProductPrice.HeaderText = "P.U."
        Me.colLinProductPrice.Name = "colLinProductPrice"
        Me.colLinProductPrice.ReadOnly = True
        Me.colLinProductPrice.Width = 53
        '
        'colLinTaxPercent
        '
        Me.colLinTaxPercent.DataPropertyName = "taxPercent"
        Me.colLinTaxPercent.HeaderText = "Iva"
        Me.colLinTaxPercent.Name = "colLinTaxPercent"
        Me.colLinTaxPercent.ReadOnly = True
        Me.colLinTaxPercent.Width = 47
        '
        'colLinDiscountAmount
        '
        Me.colLinDiscountAmount.DataPropertyName = "discountAmount"
        DataGridViewCellStyle1.Format = "C2"
        Me.colLinDiscountAmount.DefaultCellStyle = DataGridViewCellStyle1
        Me.colLinDiscountAmount.HeaderText = "Descuento"
        Me.colLinDiscountAmount.Name = "colLinDiscountAmount"
        Me.colLinDiscountAmount.ReadOnly = True
        Me.colLinDiscountAmount.Width = 84
        '
        'colLinTotal
        '
        Me.colLinTotal.DataPropertyName = "total"
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.Format = "C2"
        Me.colLinTotal.DefaultCellStyle = DataGridViewCellStyle2
        Me.colLinTotal.HeaderText = "SubTotal"
        Me.colLinTotal.Name = "colLinTotal"
        Me.colLinTotal.ReadOnly = True
        Me.colLinTotal.Width = 75
        '
        'lblTitLineas
        '
        Me.lblTitLineas.AutoSize = True
        Me.lblTitLineas.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitLineas.Location = New System.Drawing.Point(0, 7)
        Me.lblTitLineas.Name = "lblTitLineas"
        Me.lblTitLineas.Size = New System.Drawing.Size(47, 13)
        Me.lblTitLineas.TabIndex = 2
        Me.lblTitLineas.Text = "Detalle"
        '
        'gbxBuscar
        '
        Me.gbxBuscar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxBuscar.Controls.Add(Me.flpFiltros)
        Me.gbxBuscar.Location = New System.Drawing.Point(9, 7)
        Me.gbxBuscar.Name = "gbxBuscar"
        Me.gbxBuscar.Size = New System.Drawing.Size(659, 50)
        Me.gbxBuscar.TabIndex = 0
        Me.gbxBuscar.TabStop = False
        Me.gbxBuscar.Text = "Buscar"
        '
        'flpFiltros
        '
        Me.flpFiltros.Controls.Add(Me.pnlFiltroEstado)
        Me.flpFiltros.Controls.Add(Me.pnlFiltroFechas)
        Me.flpFiltros.Controls.Add(Me.btnBuscar)
        Me.flpFiltros.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpFiltros.Location = New System.Drawing.Point(3, 16)
        Me.flpFiltros.Name = "flpFiltros"
        Me.flpFiltros.Size = New System.Drawing.Size(653, 31)
        Me.flpFiltros.TabIndex = 3
        '
        'pnlFiltroEstado
        '
        Me.pnlFiltroEstado.Controls.Add(Me.cbxEstado)
        Me.pnlFiltroEstado.Controls.Add(Me.Label1)
        Me.pnlFiltroEstado.Location = New System.Drawing.Point(3, 3)
        Me.pnlFiltroEstado.Name = "pnlFiltroEstado"
        Me.pnlFiltroEstado.Size = New System.Drawing.Size(236, 28)
        Me.pnlFiltroEstado.TabIndex = 2
        '
        'cbxEstado
        '
        Me.cbxEstado.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxEstado.FormattingEnabled = True
        Me.cbxEstado.Location = New System.Drawing.Point(52, 3)
        Me.cbxEstado.Name = "cbxEstado"
        Me.cbxEstado.Size = New System.Drawing.Size(181, 21)
        Me.cbxEstado.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(43, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Estado:"
        '
        'pnlFiltroFechas
        '
        Me.pnlFiltroFechas.Controls.Add(Me.dtpHasta)
        Me.pnlFiltroFechas.Controls.Add(Me.dtpDesde)
        Me.pnlFiltroFechas.Controls.Add(Me.Label3)
        Me.pnlFiltroFechas.Controls.Add(Me.Label2)
        Me.pnlFiltroFechas.Location = New System.Drawing.Point(245, 3)
        Me.pnlFiltroFechas.Name = "pnlFiltroFechas"
        Me.pnlFiltroFechas.Size = New System.Drawing.Size(321, 24)
        Me.pnlFiltroFechas.TabIndex = 3
        '
        'dtpHasta
        '
        Me.dtpHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpHasta.Location = New System.Drawing.Point(204, 2)
        Me.dtpHasta.Name = "dtpHasta"
        Me.dtpHasta.Size = New System.Drawing.Size(113, 20)
        Me.dtpHasta.TabIndex = 1
        '
        'dtpDesde
        '
        Me.dtpDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDesde.Location = New System.Drawing.Point(47, 2)
        Me.dtpDesde.Name = "dtpDesde"
        Me.dtpDesde.Size = New System.Drawing.Size(113, 20)
        Me.dtpDesde.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(163, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Hasta:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Desde:"
        '
        'btnBuscar
        '
        Me.btnBuscar.Location = New System.Drawing.Point(572, 3)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(75, 23)
        Me.btnBuscar.TabIndex = 2
        Me.btnBuscar.Text = "Buscar"
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'ColId
        '
        Me.ColId.DataPropertyName = "Id"
        Me.ColId.HeaderText = "Nro"
        Me.ColId.Name = "ColId"
        Me.ColId.ReadOnly = True
        Me.ColId.Width = 49
        '
        'FechaEnvioSeleccionada
        '
        Me.FechaEnvioSeleccionada.DataPropertyName = "vFechaEnvioStr"
        DataGridViewCellStyle3.Format = "d"
        DataGridViewCellStyle3.NullValue = Nothing
        Me.FechaEnvioSeleccionada.DefaultCellStyle = DataGridViewCellStyle3
        Me.FechaEnvioSeleccionada.HeaderText = "Fecha Envío"
        Me.FechaEnvioSeleccionada.Name = "FechaEnvioSeleccionada"
        Me.FechaEnvioSeleccionada.ReadOnly = True
        Me.FechaEnvioSeleccionada.Width = 94
        '
        'colFranjaHoraria
        '
        Me.colFranjaHoraria.DataPropertyName = "franjaHoraria"
        Me.colFranjaHoraria.HeaderText = "Horario"
        Me.colFranjaHoraria.Name = "colFranjaHoraria"
        Me.colFranjaHoraria.ReadOnly = True
        Me.colFranjaHoraria.Width = 66
        '
        'colOrderTotal
        '
        Me.colOrderTotal.DataPropertyName = "orderTotal"
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.Format = "C2"
        DataGridViewCellStyle4.NullValue = Nothing
        Me.colOrderTotal.DefaultCellStyle = DataGridViewCellStyle4
        Me.colOrderTotal.HeaderText = "Total"
        Me.colOrderTotal.Name = "colOrderTotal"
        Me.colOrderTotal.ReadOnly = True
        Me.colOrderTotal.Width = 56
        '
        'ColCustomerName
        '
        Me.ColCustomerName.DataPropertyName = "CustomerName"
        Me.ColCustomerName.HeaderText = "Cliente"
        Me.ColCustomerName.Name = "ColCustomerName"
        Me.ColCustomerName.ReadOnly = True
        Me.ColCustomerName.Width = 64
        '
        'colcustomerNroDocumento
        '
        Me.colcustomerNroDocumento.DataPropertyName = "customerNroDocumento"
        Me.colcustomerNroDocumento.HeaderText = "Documento"
        Me.colcustomerNroDocumento.Name = "colcustomerNroDocumento"
        Me.colcustomerNroDocumento.ReadOnly = True
        Me.colcustomerNroDocumento.Width = 87
        '
        'colCustomerEmail
        '
        Me.colCustomerEmail.DataPropertyName = "CustomerEmail"
        Me.colCustomerEmail.HeaderText = "Mail"
        Me.colCustomerEmail.Name = "colCustomerEmail"
        Me.colCustomerEmail.ReadOnly = True
        Me.colCustomerEmail.Width = 51
        '
        'colcustomerPhoneNumber
        '
        Me.colcustomerPhoneNumber.DataPropertyName = "customerPhoneNumber"
        Me.colcustomerPhoneNumber.HeaderText = "Teléfono"
        Me.colcustomerPhoneNumber.Name = "colcustomerPhoneNumber"
        Me.colcustomerPhoneNumber.ReadOnly = True
        Me.colcustomerPhoneNumber.Width = 74
        '
        'colDiscountAmount
        '
        Me.colDiscountAmount.DataPropertyName = "discountAmount"
        Me.colDiscountAmount.HeaderText = "Descuento"
        Me.colDiscountAmount.Name = "colDiscountAmount"
        Me.colDiscountAmount.ReadOnly = True
        Me.colDiscountAmount.Width = 84
        '
        'colCoupon
        '
        Me.colCoupon.DataPropertyName = "coupon"
        Me.colCoupon.HeaderText = "Cupón"
        Me.colCoupon.Name = "colCoupon"
        Me.colCoupon.ReadOnly = True
        Me.colCoupon.Width = 63
        '
        'colTordatiasUsados
        '
        Me.colTordatiasUsados.DataPropertyName = "tordatiasUsados"
        Me.colTordatiasUsados.HeaderText = "Tordatias Usados"
        Me.colTordatiasUsados.Name = "colTordatiasUsados"
        Me.colTordatiasUsados.ReadOnly = True
        Me.colTordatiasUsados.Width = 105
        '
        'colShippingAmount
        '
        Me.colShippingAmount.DataPropertyName = "shippingAmount"
        DataGridViewCellStyle7.Format = "C2"
        Me.colShippingAmount.DefaultCellStyle = DataGridViewCellStyle7
        Me.colShippingAmount.HeaderText = "Costo de Envío"
        Me.colShippingAmount.Name = "colShippingAmount"
        Me.colShippingAmount.ReadOnly = True
        Me.colShippingAmount.Width = 97
        '
        'colPaymentMethod
        '
        Me.colPaymentMethod.DataPropertyName = "paymentMethod"
        Me.colPaymentMethod.HeaderText = "Forma de Pago"
        Me.colPaymentMethod.Name = "colPaymentMethod"
        Me.colPaymentMethod.ReadOnly = True
        Me.colPaymentMethod.Width = 73
        '
        'colOrderNote
        '
        Me.colOrderNote.DataPropertyName = "orderNote"
        Me.colOrderNote.HeaderText = "Observaciones"
        Me.colOrderNote.Name = "colOrderNote"
        Me.colOrderNote.ReadOnly = True
        Me.colOrderNote.Width = 103
        '
        'FrmAdmCarritosZalritix
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(684, 481)
        Me.Controls.Add(Me.TabControl1)
        Me.KeyPreview = True
        Me.Name = "FrmAdmCarritosZalritix"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Administrar Ventas Online"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.spcTodo.Panel1.ResumeLayout(False)
        Me.spcTodo.Panel1.PerformLayout()
        Me.spcTodo.Panel2.ResumeLayout(False)
        Me.spcTodo.Panel2.PerformLayout()
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcTodo.ResumeLayout(False)
        CType(Me.dgvCarrito, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsCarrito.ResumeLayout(False)
        CType(Me.dgvLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxBuscar.ResumeLayout(False)
        Me.flpFiltros.ResumeLayout(False)
        Me.pnlFiltroEstado.ResumeLayout(False)
        Me.pnlFiltroEstado.PerformLayout()
        Me.pnlFiltroFechas.ResumeLayout(False)
        Me.pnlFiltroFechas.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents gbxBuscar As System.Windows.Forms.GroupBox
    Friend WithEvents cbxEstado As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents spcTodo As System.Windows.Forms.SplitContainer
    Friend WithEvents dgvCarrito As System.Windows.Forms.DataGridView
    Friend WithEvents dgvLineas As System.Windows.Forms.DataGridView
    Friend WithEvents btnBuscar As System.Windows.Forms.Button
    Friend WithEvents cmsCarrito As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents btnFacturar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnFacturarPrueba As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnCambiarEstado As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnCambiarAPagoPendiente As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnCambiarACancelada As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsSeparador As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents pnlFiltroFechas As System.Windows.Forms.Panel
    Friend WithEvents dtpHasta As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpDesde As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnlFiltroEstado As System.Windows.Forms.Panel
    Friend WithEvents flpFiltros As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents lblCantOrders As System.Windows.Forms.Label
    Friend WithEvents lblTitOrder As System.Windows.Forms.Label
    Friend WithEvents lblCantLineas As System.Windows.Forms.Label
    Friend WithEvents lblTitLineas As System.Windows.Forms.Label
    Friend WithEvents colLinProductId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLinQuantity As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLinProductName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLinProductPrice As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLinTaxPercent As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLinDiscountAmount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLinTotal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gfOrdenes As modFunciones.GridFinder
    Friend WithEvents gfDetalle As modFunciones.GridFinder
    Friend WithEvents ColId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FechaEnvioSeleccionada As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFranjaHoraria As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colOrderTotal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColCustomerName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colcustomerNroDocumento As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCustomerEmail As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colcustomerPhoneNumber As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDiscountAmount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCoupon As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTordatiasUsados As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colShippingAmount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPaymentMethod As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colOrderNote As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
