Namespace modWebServices
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTelefonoSeleccion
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
        Me.txtNuevoNro = New System.Windows.Forms.TextBox()
        Me.dgvTelefonos = New System.Windows.Forms.DataGridView()
        Me.colPredeterminadoMensaje = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colCod = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNro = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTipo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSeleccionEnviar = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.txtNuevoCodArea = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblClienteValor = New System.Windows.Forms.Label()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        CType(Me.dgvTelefonos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtNuevoNro
        '
        Me.txtNuevoNro.Location = New System.Drawing.Point(192, 102)
        Me.txtNuevoNro.Name = "txtNuevoNro"
        Me.txtNuevoNro.Size = New System.Drawing.Size(155, 20)
        Me.txtNuevoNro.TabIndex = 1
        '
        'dgvTelefonos
        '
        Me.dgvTelefonos.AllowUserToAddRows = False
        Me.dgvTelefonos.AllowUserToDeleteRows = False
        Me.dgvTelefonos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvTelefonos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvTelefonos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvTelefonos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colPredeterminadoMensaje, Me.colCod, Me.colNro, Me.colTipo, Me.colSeleccionEnviar})
        Me.dgvTelefonos.Location = New System.Drawing.Point(20, 13)
        Me.dgvTelefonos.MultiSelect = False
        Me.dgvTelefonos.Name = "dgvTelefonos"
        Me.dgvTelefonos.ReadOnly = True
        Me.dgvTelefonos.RowHeadersVisible = False
        Me.dgvTelefonos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvTelefonos.Size = New System.Drawing.Size(361, 99)
        Me.dgvTelefonos.TabIndex = 2
        '
        'colPredeterminadoMensaje
        '
        Me.colPredeterminadoMensaje.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPredeterminadoMensaje.DataPropertyName = "v_es_mensajes_default"
        Me.colPredeterminadoMensaje.HeaderText = "Defecto?"
        Me.colPredeterminadoMensaje.Name = "colPredeterminadoMensaje"
        Me.colPredeterminadoMensaje.ReadOnly = True
        Me.colPredeterminadoMensaje.Width = 57
        '
        'colCod
        '
        Me.colCod.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colCod.DataPropertyName = "cod_area"
        Me.colCod.HeaderText = "Cod. Area"
        Me.colCod.Name = "colCod"
        Me.colCod.ReadOnly = True
        Me.colCod.Width = 79
        '
        'colNro
        '
        Me.colNro.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colNro.DataPropertyName = "numero"
        Me.colNro.HeaderText = "Nro."
        Me.colNro.Name = "colNro"
        Me.colNro.ReadOnly = True
        Me.colNro.Width = 52
        '
        'colTipo
        '
        Me.colTipo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colTipo.DataPropertyName = "tipo"
        Me.colTipo.HeaderText = "Tipo"
        Me.colTipo.Name = "colTipo"
        Me.colTipo.ReadOnly = True
        Me.colTipo.Width = 53
        '
        'colSeleccionEnviar
        '
        Me.colSeleccionEnviar.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colSeleccionEnviar.DataPropertyName = "v_seleccionado"
        Me.colSeleccionEnviar.HeaderText = "Enviar?"
        Me.colSeleccionEnviar.Name = "colSeleccionEnviar"
        Me.colSeleccionEnviar.ReadOnly = True
        Me.colSeleccionEnviar.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colSeleccionEnviar.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colSeleccionEnviar.Width = 68
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.Location = New System.Drawing.Point(306, 122)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelar.TabIndex = 4
        Me.btnCancelar.Text = "&Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.Location = New System.Drawing.Point(225, 122)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(75, 23)
        Me.btnAceptar.TabIndex = 3
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'txtNuevoCodArea
        '
        Me.txtNuevoCodArea.Location = New System.Drawing.Point(128, 102)
        Me.txtNuevoCodArea.Name = "txtNuevoCodArea"
        Me.txtNuevoCodArea.Size = New System.Drawing.Size(58, 20)
        Me.txtNuevoCodArea.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(35, 105)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(87, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Nuevo Teléfono:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(30, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(328, 52)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Indicar el Nro. de Télefono Móvil al que se Desea Enviar el Mensaje" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Sin Código de País, Con Código de Área) ." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Los Nú" &
    "meros van Sin el Cero y Sin el 15. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "10 (Diez) Dígitos en Total."
        '
        'lblClienteValor
        '
        Me.lblClienteValor.AutoSize = True
        Me.lblClienteValor.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblClienteValor.Location = New System.Drawing.Point(160, 18)
        Me.lblClienteValor.Name = "lblClienteValor"
        Me.lblClienteValor.Size = New System.Drawing.Size(140, 17)
        Me.lblClienteValor.TabIndex = 7
        Me.lblClienteValor.Text = "Apellido y Nombre"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.lblClienteValor)
        Me.SplitContainer1.Panel1.Controls.Add(Me.txtNuevoNro)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.txtNuevoCodArea)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.dgvTelefonos)
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnCancelar)
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnAceptar)
        Me.SplitContainer1.Size = New System.Drawing.Size(422, 299)
        Me.SplitContainer1.SplitterDistance = 138
        Me.SplitContainer1.TabIndex = 8
        '
        'FrmTelefonoSeleccion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(422, 299)
        Me.Controls.Add(Me.SplitContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "FrmTelefonoSeleccion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmTelefonoSeleccion"
        CType(Me.dgvTelefonos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtNuevoNro As System.Windows.Forms.TextBox
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents txtNuevoCodArea As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblClienteValor As System.Windows.Forms.Label
    Public WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Public WithEvents dgvTelefonos As System.Windows.Forms.DataGridView
    Friend WithEvents colPredeterminadoMensaje As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colCod As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colNro As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTipo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSeleccionEnviar As System.Windows.Forms.DataGridViewCheckBoxColumn
End Class
End Namespace
