Namespace modWebServices
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConsultaNotificacionPago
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
        Me.cmsGrilla = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiCopiarJson = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiObtenerPagoMP = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiObtenerYActualizar = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiVerLogs = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlFiltros = New System.Windows.Forms.Panel()
        Me.btnConsultar = New System.Windows.Forms.Button()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.chkFecha = New System.Windows.Forms.CheckBox()
        Me.cboEstado = New System.Windows.Forms.ComboBox()
        Me.lblEstado = New System.Windows.Forms.Label()
        Me.txtPosId = New System.Windows.Forms.TextBox()
        Me.lblPosId = New System.Windows.Forms.Label()
        Me.txtUserId = New System.Windows.Forms.TextBox()
        Me.lblUserId = New System.Windows.Forms.Label()
        Me.dgvNotificaciones = New System.Windows.Forms.DataGridView()
        Me.pnlEstado = New System.Windows.Forms.Panel()
        Me.lblCantidad = New System.Windows.Forms.Label()
        Me.cmsGrilla.SuspendLayout()
        Me.pnlFiltros.SuspendLayout()
        CType(Me.dgvNotificaciones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlEstado.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmsGrilla
        '
        Me.cmsGrilla.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiCopiarJson, Me.tsmiObtenerPagoMP, Me.tsmiObtenerYActualizar, Me.tsmiVerLogs})
        Me.cmsGrilla.Name = "cmsGrilla"
        Me.cmsGrilla.Size = New System.Drawing.Size(276, 92)
        '
        'tsmiCopiarJson
        '
        Me.tsmiCopiarJson.Name = "tsmiCopiarJson"
        Me.tsmiCopiarJson.Size = New System.Drawing.Size(275, 22)
        Me.tsmiCopiarJson.Text = "Copiar JSON respuesta"
        '
        'tsmiObtenerPagoMP
        '
        Me.tsmiObtenerPagoMP.Name = "tsmiObtenerPagoMP"
        Me.tsmiObtenerPagoMP.Size = New System.Drawing.Size(275, 22)
        Me.tsmiObtenerPagoMP.Text = "Obtener pago en MP"
        '
        'tsmiObtenerYActualizar
        '
        Me.tsmiObtenerYActualizar.Name = "tsmiObtenerYActualizar"
        Me.tsmiObtenerYActualizar.Size = New System.Drawing.Size(275, 22)
        Me.tsmiObtenerYActualizar.Text = "Obtener pago y actualizar notificación"
        '
        'tsmiVerLogs
        '
        Me.tsmiVerLogs.Name = "tsmiVerLogs"
        Me.tsmiVerLogs.Size = New System.Drawing.Size(275, 22)
        Me.tsmiVerLogs.Text = "Ver logs pago"
        '
        'pnlFiltros
        '
        Me.pnlFiltros.Controls.Add(Me.btnConsultar)
        Me.pnlFiltros.Controls.Add(Me.dtpFecha)
        Me.pnlFiltros.Controls.Add(Me.chkFecha)
        Me.pnlFiltros.Controls.Add(Me.cboEstado)
        Me.pnlFiltros.Controls.Add(Me.lblEstado)
        Me.pnlFiltros.Controls.Add(Me.txtPosId)
        Me.pnlFiltros.Controls.Add(Me.lblPosId)
        Me.pnlFiltros.Controls.Add(Me.txtUserId)
        Me.pnlFiltros.Controls.Add(Me.lblUserId)
        Me.pnlFiltros.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFiltros.Location = New System.Drawing.Point(0, 0)
        Me.pnlFiltros.Name = "pnlFiltros"
        Me.pnlFiltros.Padding = New System.Windows.Forms.Padding(10)
        Me.pnlFiltros.Size = New System.Drawing.Size(784, 100)
        Me.pnlFiltros.TabIndex = 0
        '
        'btnConsultar
        '
        Me.btnConsultar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConsultar.Location = New System.Drawing.Point(659, 55)
        Me.btnConsultar.Name = "btnConsultar"
        Me.btnConsultar.Size = New System.Drawing.Size(113, 32)
        Me.btnConsultar.TabIndex = 8
        Me.btnConsultar.Text = "Consultar"
        Me.btnConsultar.UseVisualStyleBackColor = True
        '
        'dtpFecha
        '
        Me.dtpFecha.CustomFormat = "dd/MM/yyyy HH:mm"
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFecha.Location = New System.Drawing.Point(90, 59)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(160, 20)
        Me.dtpFecha.TabIndex = 7
        '
        'chkFecha
        '
        Me.chkFecha.AutoSize = True
        Me.chkFecha.Location = New System.Drawing.Point(13, 61)
        Me.chkFecha.Name = "chkFecha"
        Me.chkFecha.Size = New System.Drawing.Size(59, 17)
        Me.chkFecha.TabIndex = 6
        Me.chkFecha.Text = "Fecha:"
        Me.chkFecha.UseVisualStyleBackColor = True
        '
        'cboEstado
        '
        Me.cboEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEstado.FormattingEnabled = True
        Me.cboEstado.Location = New System.Drawing.Point(575, 27)
        Me.cboEstado.Name = "cboEstado"
        Me.cboEstado.Size = New System.Drawing.Size(160, 21)
        Me.cboEstado.TabIndex = 5
        '
        'lblEstado
        '
        Me.lblEstado.AutoSize = True
        Me.lblEstado.Location = New System.Drawing.Point(525, 30)
        Me.lblEstado.Name = "lblEstado"
        Me.lblEstado.Size = New System.Drawing.Size(43, 13)
        Me.lblEstado.TabIndex = 4
        Me.lblEstado.Text = "Estado:"
        '
        'txtPosId
        '
        Me.txtPosId.Location = New System.Drawing.Point(370, 27)
        Me.txtPosId.Name = "txtPosId"
        Me.txtPosId.Size = New System.Drawing.Size(120, 20)
        Me.txtPosId.TabIndex = 3
        '
        'lblPosId
        '
        Me.lblPosId.AutoSize = True
        Me.lblPosId.Location = New System.Drawing.Point(320, 30)
        Me.lblPosId.Name = "lblPosId"
        Me.lblPosId.Size = New System.Drawing.Size(40, 13)
        Me.lblPosId.TabIndex = 2
        Me.lblPosId.Text = "Pos Id:"
        '
        'txtUserId
        '
        Me.txtUserId.Location = New System.Drawing.Point(90, 27)
        Me.txtUserId.Name = "txtUserId"
        Me.txtUserId.Size = New System.Drawing.Size(160, 20)
        Me.txtUserId.TabIndex = 1
        '
        'lblUserId
        '
        Me.lblUserId.AutoSize = True
        Me.lblUserId.Location = New System.Drawing.Point(13, 30)
        Me.lblUserId.Name = "lblUserId"
        Me.lblUserId.Size = New System.Drawing.Size(44, 13)
        Me.lblUserId.TabIndex = 0
        Me.lblUserId.Text = "User Id:"
        '
        'dgvNotificaciones
        '
        Me.dgvNotificaciones.AllowUserToAddRows = False
        Me.dgvNotificaciones.AllowUserToDeleteRows = False
        Me.dgvNotificaciones.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvNotificaciones.ContextMenuStrip = Me.cmsGrilla
        Me.dgvNotificaciones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvNotificaciones.Location = New System.Drawing.Point(0, 100)
        Me.dgvNotificaciones.MultiSelect = False
        Me.dgvNotificaciones.Name = "dgvNotificaciones"
        Me.dgvNotificaciones.ReadOnly = True
        Me.dgvNotificaciones.RowHeadersVisible = False
        Me.dgvNotificaciones.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvNotificaciones.Size = New System.Drawing.Size(784, 431)
        Me.dgvNotificaciones.TabIndex = 1
        '
        'pnlEstado
        '
        Me.pnlEstado.Controls.Add(Me.lblCantidad)
        Me.pnlEstado.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlEstado.Location = New System.Drawing.Point(0, 531)
        Me.pnlEstado.Name = "pnlEstado"
        Me.pnlEstado.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.pnlEstado.Size = New System.Drawing.Size(784, 30)
        Me.pnlEstado.TabIndex = 2
        '
        'lblCantidad
        '
        Me.lblCantidad.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCantidad.Location = New System.Drawing.Point(10, 0)
        Me.lblCantidad.Name = "lblCantidad"
        Me.lblCantidad.Size = New System.Drawing.Size(764, 30)
        Me.lblCantidad.TabIndex = 0
        Me.lblCantidad.Text = "Doble click en una fila para ver la respuesta completa."
        Me.lblCantidad.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FrmConsultaNotificacionPago
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.dgvNotificaciones)
        Me.Controls.Add(Me.pnlEstado)
        Me.Controls.Add(Me.pnlFiltros)
        Me.MinimumSize = New System.Drawing.Size(700, 400)
        Me.Name = "FrmConsultaNotificacionPago"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Consulta de Notificaciones de Pago"
        Me.cmsGrilla.ResumeLayout(False)
        Me.pnlFiltros.ResumeLayout(False)
        Me.pnlFiltros.PerformLayout()
        CType(Me.dgvNotificaciones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlEstado.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlFiltros As System.Windows.Forms.Panel
    Friend WithEvents btnConsultar As System.Windows.Forms.Button
    Friend WithEvents dtpFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkFecha As System.Windows.Forms.CheckBox
    Friend WithEvents cboEstado As System.Windows.Forms.ComboBox
    Friend WithEvents lblEstado As System.Windows.Forms.Label
    Friend WithEvents txtPosId As System.Windows.Forms.TextBox
    Friend WithEvents lblPosId As System.Windows.Forms.Label
    Friend WithEvents txtUserId As System.Windows.Forms.TextBox
    Friend WithEvents lblUserId As System.Windows.Forms.Label
    Friend WithEvents dgvNotificaciones As System.Windows.Forms.DataGridView
    Friend WithEvents pnlEstado As System.Windows.Forms.Panel
    Friend WithEvents lblCantidad As System.Windows.Forms.Label
    Friend WithEvents cmsGrilla As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiCopiarJson As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiObtenerPagoMP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiObtenerYActualizar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiVerLogs As ToolStripMenuItem
End Class
End Namespace
