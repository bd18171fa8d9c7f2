Namespace modWebServices
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgPagosPagotic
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

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DlgPagosPagotic))
        Me.spcPrincipal = New System.Windows.Forms.SplitContainer()
        Me.gbxPagos = New System.Windows.Forms.GroupBox()
        Me.chkVerProcesados = New System.Windows.Forms.CheckBox()
        Me.dgvPagosOnline = New System.Windows.Forms.DataGridView()
        Me.lblImportePendiente = New System.Windows.Forms.Label()
        Me.btnActualizar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.ttpInfo = New System.Windows.Forms.ToolTip(Me.components)
        Me.errpPagos = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.colSelecPago = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colFecha = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImporte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCodReferencia = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDescripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIdNotificacionPago = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProcesado = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colTipoPago = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.spcPrincipal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPrincipal.Panel1.SuspendLayout()
        Me.spcPrincipal.Panel2.SuspendLayout()
        Me.spcPrincipal.SuspendLayout()
        Me.gbxPagos.SuspendLayout()
        CType(Me.dgvPagosOnline, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.errpPagos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'spcPrincipal
        '
        Me.spcPrincipal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcPrincipal.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.spcPrincipal.IsSplitterFixed = True
        Me.spcPrincipal.Location = New System.Drawing.Point(0, 0)
        Me.spcPrincipal.Name = "spcPrincipal"
        Me.spcPrincipal.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcPrincipal.Panel1
        '
        Me.spcPrincipal.Panel1.Controls.Add(Me.gbxPagos)
        '
        'spcPrincipal.Panel2
        '
        Me.spcPrincipal.Panel2.Controls.Add(Me.lblImportePendiente)
        Me.spcPrincipal.Panel2.Controls.Add(Me.btnActualizar)
        Me.spcPrincipal.Panel2.Controls.Add(Me.btnCancelar)
        Me.spcPrincipal.Panel2.Controls.Add(Me.btnAceptar)
        Me.spcPrincipal.Size = New System.Drawing.Size(684, 181)
        Me.spcPrincipal.SplitterDistance = 137
        Me.spcPrincipal.TabIndex = 0
        '
        'gbxPagos
        '
        Me.gbxPagos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbxPagos.Controls.Add(Me.chkVerProcesados)
        Me.gbxPagos.Controls.Add(Me.dgvPagosOnline)
        Me.gbxPagos.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxPagos.Location = New System.Drawing.Point(6, 3)
        Me.gbxPagos.Name = "gbxPagos"
        Me.gbxPagos.Size = New System.Drawing.Size(672, 131)
        Me.gbxPagos.TabIndex = 0
        Me.gbxPagos.TabStop = False
        Me.gbxPagos.Text = "Pagos Ingresados "
        '
        'chkVerProcesados
        '
        Me.chkVerProcesados.AutoSize = True
        Me.chkVerProcesados.Location = New System.Drawing.Point(459, 0)
        Me.chkVerProcesados.Name = "chkVerProcesados"
        Me.chkVerProcesados.Size = New System.Drawing.Size(112, 19)
        Me.chkVerProcesados.TabIndex = 2
        Me.chkVerProcesados.Text = "Ver Procesados"
        Me.ttpInfo.SetToolTip(Me.chkVerProcesados, "Mostrar pagos  que fueron procesados")
        Me.chkVerProcesados.UseVisualStyleBackColor = True
        '
        'dgvPagosOnline
        '
        Me.dgvPagosOnline.AllowUserToAddRows = False
        Me.dgvPagosOnline.AllowUserToDeleteRows = False
        Me.dgvPagosOnline.AllowUserToResizeRows = False
        Me.dgvPagosOnline.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgvPagosOnline.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPagosOnline.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSelecPago, Me.colFecha, Me.colImporte, Me.colCodReferencia, Me.colDescripcion, Me.colIdNotificacionPago, Me.colProcesado, Me.colTipoPago})
        Me.dgvPagosOnline.Location = New System.Drawing.Point(6, 23)
        Me.dgvPagosOnline.Name = "dgvPagosOnline"
        Me.dgvPagosOnline.ReadOnly = True
        Me.dgvPagosOnline.RowHeadersVisible = False
        Me.dgvPagosOnline.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPagosOnline.Size = New System.Drawing.Size(660, 102)
        Me.dgvPagosOnline.TabIndex = 1
        '
        'lblImportePendiente
        '
        Me.lblImportePendiente.AutoSize = True
        Me.lblImportePendiente.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblImportePendiente.Location = New System.Drawing.Point(47, 12)
        Me.lblImportePendiente.Name = "lblImportePendiente"
        Me.lblImportePendiente.Size = New System.Drawing.Size(334, 15)
        Me.lblImportePendiente.TabIndex = 2
        Me.lblImportePendiente.Text = "Imp. Pago $ 999.000,00  -  Pendiente: $500.000,00"
        '
        'btnActualizar
        '
        Me.btnActualizar.Image = Global.My.Resources.Resources.actualizar
        Me.btnActualizar.Location = New System.Drawing.Point(4, 7)
        Me.btnActualizar.Name = "btnActualizar"
        Me.btnActualizar.Size = New System.Drawing.Size(34, 26)
        Me.btnActualizar.TabIndex = 0
        Me.ttpInfo.SetToolTip(Me.btnActualizar, "Refrescar Búsqueda")
        Me.btnActualizar.UseVisualStyleBackColor = True
        '
        'btnCancelar
        '
        Me.btnCancelar.AccessibleName = "Cancelar"
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.Location = New System.Drawing.Point(611, 9)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(61, 23)
        Me.btnCancelar.TabIndex = 1
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        Me.btnAceptar.AccessibleName = "Aceptar"
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.Location = New System.Drawing.Point(544, 9)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(61, 23)
        Me.btnAceptar.TabIndex = 0
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'errpPagos
        '
        Me.errpPagos.ContainerControl = Me
        '
        'colSelecPago
        '
        Me.colSelecPago.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colSelecPago.HeaderText = ""
        Me.colSelecPago.Name = "colSelecPago"
        Me.colSelecPago.ReadOnly = True
        Me.colSelecPago.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colSelecPago.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colSelecPago.Width = 35
        '
        'colFecha
        '
        Me.colFecha.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colFecha.DataPropertyName = "vFecha"
        Me.colFecha.HeaderText = "Fecha"
        Me.colFecha.Name = "colFecha"
        Me.colFecha.ReadOnly = True
        Me.colFecha.Width = 66
        '
        'colImporte
        '
        Me.colImporte.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colImporte.DataPropertyName = "vMonto"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle2.Format = "N2"
        DataGridViewCellStyle2.NullValue = Nothing
        Me.colImporte.DefaultCellStyle = DataGridViewCellStyle2
        Me.colImporte.HeaderText = "Importe"
        Me.colImporte.Name = "colImporte"
        Me.colImporte.ReadOnly = True
        Me.colImporte.Width = 74
        '
        'colCodReferencia
        '
        Me.colCodReferencia.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCodReferencia.DataPropertyName = "vRefPago"
        Me.colCodReferencia.HeaderText = "Cod. Referencia"
        Me.colCodReferencia.Name = "colCodReferencia"
        Me.colCodReferencia.ReadOnly = True
        Me.colCodReferencia.Width = 110
        '
        'colDescripcion
        '
        Me.colDescripcion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colDescripcion.DataPropertyName = "vDescripcionPago"
        Me.colDescripcion.HeaderText = "Descripción"
        Me.colDescripcion.Name = "colDescripcion"
        Me.colDescripcion.ReadOnly = True
        Me.colDescripcion.Width = 97
        '
        'colIdNotificacionPago
        '
        Me.colIdNotificacionPago.DataPropertyName = "IdNotificacionPago"
        Me.colIdNotificacionPago.HeaderText = "Id Nofi. Pago"
        Me.colIdNotificacionPago.Name = "colIdNotificacionPago"
        Me.colIdNotificacionPago.ReadOnly = True
        Me.colIdNotificacionPago.Visible = False
        '
        'colProcesado
        '
        Me.colProcesado.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colProcesado.DataPropertyName = "vProcesado"
        Me.colProcesado.HeaderText = "Procesado"
        Me.colProcesado.Name = "colProcesado"
        Me.colProcesado.ReadOnly = True
        Me.colProcesado.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colProcesado.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colProcesado.Width = 70
        '
        'colTipoPago
        '
        Me.colTipoPago.DataPropertyName = "vTipo"
        Me.colTipoPago.HeaderText = "Tipo Pago"
        Me.colTipoPago.Name = "colTipoPago"
        Me.colTipoPago.ReadOnly = True
        '
        'DlgPagosOnline
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(684, 181)
        Me.Controls.Add(Me.spcPrincipal)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgPagosOnline"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Pagos"
        Me.spcPrincipal.Panel1.ResumeLayout(False)
        Me.spcPrincipal.Panel2.ResumeLayout(False)
        Me.spcPrincipal.Panel2.PerformLayout()
        CType(Me.spcPrincipal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPrincipal.ResumeLayout(False)
        Me.gbxPagos.ResumeLayout(False)
        Me.gbxPagos.PerformLayout()
        CType(Me.dgvPagosOnline, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.errpPagos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
