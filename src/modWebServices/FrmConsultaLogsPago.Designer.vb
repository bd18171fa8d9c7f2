Namespace modWebServices
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConsultaLogsPago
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
        Me.cmsLogs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiCopiarDetalle = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlFiltros = New System.Windows.Forms.Panel()
        Me.btnConsultar = New System.Windows.Forms.Button()
        Me.dtpHasta = New System.Windows.Forms.DateTimePicker()
        Me.chkHasta = New System.Windows.Forms.CheckBox()
        Me.dtpDesde = New System.Windows.Forms.DateTimePicker()
        Me.chkDesde = New System.Windows.Forms.CheckBox()
        Me.txtNotifId = New System.Windows.Forms.TextBox()
        Me.lblNotifId = New System.Windows.Forms.Label()
        Me.txtClave = New System.Windows.Forms.TextBox()
        Me.lblClave = New System.Windows.Forms.Label()
        Me.txtEvento = New System.Windows.Forms.TextBox()
        Me.lblEvento = New System.Windows.Forms.Label()
        Me.cboNivel = New System.Windows.Forms.ComboBox()
        Me.lblNivel = New System.Windows.Forms.Label()
        Me.dgvLogs = New System.Windows.Forms.DataGridView()
        Me.pnlEstado = New System.Windows.Forms.Panel()
        Me.lblCantidad = New System.Windows.Forms.Label()
        Me.cmsLogs.SuspendLayout()
        Me.pnlFiltros.SuspendLayout()
        CType(Me.dgvLogs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlEstado.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmsLogs
        '
        Me.cmsLogs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiCopiarDetalle})
        Me.cmsLogs.Name = "cmsLogs"
        Me.cmsLogs.Size = New System.Drawing.Size(148, 26)
        '
        'tsmiCopiarDetalle
        '
        Me.tsmiCopiarDetalle.Name = "tsmiCopiarDetalle"
        Me.tsmiCopiarDetalle.Size = New System.Drawing.Size(147, 22)
        Me.tsmiCopiarDetalle.Text = "Copiar detalle"
        '
        'pnlFiltros
        '
        Me.pnlFiltros.Controls.Add(Me.btnConsultar)
        Me.pnlFiltros.Controls.Add(Me.dtpHasta)
        Me.pnlFiltros.Controls.Add(Me.chkHasta)
        Me.pnlFiltros.Controls.Add(Me.dtpDesde)
        Me.pnlFiltros.Controls.Add(Me.chkDesde)
        Me.pnlFiltros.Controls.Add(Me.txtNotifId)
        Me.pnlFiltros.Controls.Add(Me.lblNotifId)
        Me.pnlFiltros.Controls.Add(Me.txtClave)
        Me.pnlFiltros.Controls.Add(Me.lblClave)
        Me.pnlFiltros.Controls.Add(Me.txtEvento)
        Me.pnlFiltros.Controls.Add(Me.lblEvento)
        Me.pnlFiltros.Controls.Add(Me.cboNivel)
        Me.pnlFiltros.Controls.Add(Me.lblNivel)
        Me.pnlFiltros.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFiltros.Location = New System.Drawing.Point(0, 0)
        Me.pnlFiltros.Name = "pnlFiltros"
        Me.pnlFiltros.Padding = New System.Windows.Forms.Padding(10)
        Me.pnlFiltros.Size = New System.Drawing.Size(904, 100)
        Me.pnlFiltros.TabIndex = 0
        '
        'btnConsultar
        '
        Me.btnConsultar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConsultar.Location = New System.Drawing.Point(779, 55)
        Me.btnConsultar.Name = "btnConsultar"
        Me.btnConsultar.Size = New System.Drawing.Size(113, 32)
        Me.btnConsultar.TabIndex = 12
        Me.btnConsultar.Text = "Consultar"
        Me.btnConsultar.UseVisualStyleBackColor = True
        '
        'dtpHasta
        '
        Me.dtpHasta.CustomFormat = "dd/MM/yyyy HH:mm"
        Me.dtpHasta.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpHasta.Location = New System.Drawing.Point(330, 59)
        Me.dtpHasta.Name = "dtpHasta"
        Me.dtpHasta.Size = New System.Drawing.Size(150, 20)
        Me.dtpHasta.TabIndex = 11
        '
        'chkHasta
        '
        Me.chkHasta.AutoSize = True
        Me.chkHasta.Location = New System.Drawing.Point(260, 61)
        Me.chkHasta.Name = "chkHasta"
        Me.chkHasta.Size = New System.Drawing.Size(57, 17)
        Me.chkHasta.TabIndex = 10
        Me.chkHasta.Text = "Hasta:"
        Me.chkHasta.UseVisualStyleBackColor = True
        '
        'dtpDesde
        '
        Me.dtpDesde.CustomFormat = "dd/MM/yyyy HH:mm"
        Me.dtpDesde.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDesde.Location = New System.Drawing.Point(90, 59)
        Me.dtpDesde.Name = "dtpDesde"
        Me.dtpDesde.Size = New System.Drawing.Size(150, 20)
        Me.dtpDesde.TabIndex = 9
        '
        'chkDesde
        '
        Me.chkDesde.AutoSize = True
        Me.chkDesde.Location = New System.Drawing.Point(13, 61)
        Me.chkDesde.Name = "chkDesde"
        Me.chkDesde.Size = New System.Drawing.Size(60, 17)
        Me.chkDesde.TabIndex = 8
        Me.chkDesde.Text = "Desde:"
        Me.chkDesde.UseVisualStyleBackColor = True
        '
        'txtNotifId
        '
        Me.txtNotifId.Location = New System.Drawing.Point(705, 27)
        Me.txtNotifId.Name = "txtNotifId"
        Me.txtNotifId.Size = New System.Drawing.Size(100, 20)
        Me.txtNotifId.TabIndex = 7
        '
        'lblNotifId
        '
        Me.lblNotifId.AutoSize = True
        Me.lblNotifId.Location = New System.Drawing.Point(640, 30)
        Me.lblNotifId.Name = "lblNotifId"
        Me.lblNotifId.Size = New System.Drawing.Size(49, 13)
        Me.lblNotifId.TabIndex = 6
        Me.lblNotifId.Text = "Notif. ID:"
        '
        'txtClave
        '
        Me.txtClave.Location = New System.Drawing.Point(470, 27)
        Me.txtClave.Name = "txtClave"
        Me.txtClave.Size = New System.Drawing.Size(150, 20)
        Me.txtClave.TabIndex = 5
        '
        'lblClave
        '
        Me.lblClave.AutoSize = True
        Me.lblClave.Location = New System.Drawing.Point(420, 30)
        Me.lblClave.Name = "lblClave"
        Me.lblClave.Size = New System.Drawing.Size(37, 13)
        Me.lblClave.TabIndex = 4
        Me.lblClave.Text = "Clave:"
        '
        'txtEvento
        '
        Me.txtEvento.Location = New System.Drawing.Point(255, 27)
        Me.txtEvento.Name = "txtEvento"
        Me.txtEvento.Size = New System.Drawing.Size(150, 20)
        Me.txtEvento.TabIndex = 3
        '
        'lblEvento
        '
        Me.lblEvento.AutoSize = True
        Me.lblEvento.Location = New System.Drawing.Point(200, 30)
        Me.lblEvento.Name = "lblEvento"
        Me.lblEvento.Size = New System.Drawing.Size(44, 13)
        Me.lblEvento.TabIndex = 2
        Me.lblEvento.Text = "Evento:"
        '
        'cboNivel
        '
        Me.cboNivel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNivel.FormattingEnabled = True
        Me.cboNivel.Location = New System.Drawing.Point(60, 27)
        Me.cboNivel.Name = "cboNivel"
        Me.cboNivel.Size = New System.Drawing.Size(120, 21)
        Me.cboNivel.TabIndex = 1
        '
        'lblNivel
        '
        Me.lblNivel.AutoSize = True
        Me.lblNivel.Location = New System.Drawing.Point(13, 30)
        Me.lblNivel.Name = "lblNivel"
        Me.lblNivel.Size = New System.Drawing.Size(34, 13)
        Me.lblNivel.TabIndex = 0
        Me.lblNivel.Text = "Nivel:"
        '
        'dgvLogs
        '
        Me.dgvLogs.AllowUserToAddRows = False
        Me.dgvLogs.AllowUserToDeleteRows = False
        Me.dgvLogs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLogs.ContextMenuStrip = Me.cmsLogs
        Me.dgvLogs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLogs.Location = New System.Drawing.Point(0, 100)
        Me.dgvLogs.MultiSelect = False
        Me.dgvLogs.Name = "dgvLogs"
        Me.dgvLogs.ReadOnly = True
        Me.dgvLogs.RowHeadersVisible = False
        Me.dgvLogs.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvLogs.Size = New System.Drawing.Size(904, 431)
        Me.dgvLogs.TabIndex = 1
        '
        'pnlEstado
        '
        Me.pnlEstado.Controls.Add(Me.lblCantidad)
        Me.pnlEstado.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlEstado.Location = New System.Drawing.Point(0, 531)
        Me.pnlEstado.Name = "pnlEstado"
        Me.pnlEstado.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.pnlEstado.Size = New System.Drawing.Size(904, 30)
        Me.pnlEstado.TabIndex = 2
        '
        'lblCantidad
        '
        Me.lblCantidad.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCantidad.Location = New System.Drawing.Point(10, 0)
        Me.lblCantidad.Name = "lblCantidad"
        Me.lblCantidad.Size = New System.Drawing.Size(884, 30)
        Me.lblCantidad.TabIndex = 0
        Me.lblCantidad.Text = "Doble click en una fila para ver el detalle completo."
        Me.lblCantidad.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FrmConsultaLogsPago
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(904, 561)
        Me.Controls.Add(Me.dgvLogs)
        Me.Controls.Add(Me.pnlEstado)
        Me.Controls.Add(Me.pnlFiltros)
        Me.MinimumSize = New System.Drawing.Size(820, 400)
        Me.Name = "FrmConsultaLogsPago"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Consulta de Logs de Pago"
        Me.cmsLogs.ResumeLayout(False)
        Me.pnlFiltros.ResumeLayout(False)
        Me.pnlFiltros.PerformLayout()
        CType(Me.dgvLogs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlEstado.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlFiltros As System.Windows.Forms.Panel
    Friend WithEvents btnConsultar As System.Windows.Forms.Button
    Friend WithEvents dtpHasta As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkHasta As System.Windows.Forms.CheckBox
    Friend WithEvents dtpDesde As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkDesde As System.Windows.Forms.CheckBox
    Friend WithEvents txtNotifId As System.Windows.Forms.TextBox
    Friend WithEvents lblNotifId As System.Windows.Forms.Label
    Friend WithEvents txtClave As System.Windows.Forms.TextBox
    Friend WithEvents lblClave As System.Windows.Forms.Label
    Friend WithEvents txtEvento As System.Windows.Forms.TextBox
    Friend WithEvents lblEvento As System.Windows.Forms.Label
    Friend WithEvents cboNivel As System.Windows.Forms.ComboBox
    Friend WithEvents lblNivel As System.Windows.Forms.Label
    Friend WithEvents dgvLogs As System.Windows.Forms.DataGridView
    Friend WithEvents pnlEstado As System.Windows.Forms.Panel
    Friend WithEvents lblCantidad As System.Windows.Forms.Label
    Friend WithEvents cmsLogs As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiCopiarDetalle As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
