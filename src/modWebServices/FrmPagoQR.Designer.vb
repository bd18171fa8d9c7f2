Imports modEstilos

Namespace modWebServices
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPagoQR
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
        Me.lblDetalle = New System.Windows.Forms.Label()
        Me.lblEstadoPago = New System.Windows.Forms.Label()
        Me.label4 = New System.Windows.Forms.Label()
        Me.lblMontoFactura = New System.Windows.Forms.Label()
        Me.pbxCodQR = New System.Windows.Forms.PictureBox()
        Me.lblCliente = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblColor = New System.Windows.Forms.Label()
        Me.spcPrincipal = New System.Windows.Forms.SplitContainer()
        Me.spcCodigoYImporte = New System.Windows.Forms.SplitContainer()
        CType(Me.pbxCodQR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcPrincipal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPrincipal.Panel1.SuspendLayout()
        Me.spcPrincipal.Panel2.SuspendLayout()
        Me.spcPrincipal.SuspendLayout()
        CType(Me.spcCodigoYImporte, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcCodigoYImporte.Panel1.SuspendLayout()
        Me.spcCodigoYImporte.Panel2.SuspendLayout()
        Me.spcCodigoYImporte.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDetalle
        '
        Me.lblDetalle.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.lblDetalle.Location = New System.Drawing.Point(12, 81)
        Me.lblDetalle.Name = "lblDetalle"
        Me.lblDetalle.Size = New System.Drawing.Size(293, 26)
        Me.lblDetalle.TabIndex = 16
        Me.lblDetalle.Text = "Esperando confirmación del pago. "
        Me.lblDetalle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblEstadoPago
        '
        Me.lblEstadoPago.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblEstadoPago.AutoSize = True
        Me.lblEstadoPago.BackColor = System.Drawing.Color.Transparent
        Me.lblEstadoPago.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEstadoPago.ForeColor = System.Drawing.Color.Black
        Me.lblEstadoPago.Location = New System.Drawing.Point(194, 50)
        Me.lblEstadoPago.Name = "lblEstadoPago"
        Me.lblEstadoPago.Size = New System.Drawing.Size(81, 20)
        Me.lblEstadoPago.TabIndex = 15
        Me.lblEstadoPago.Text = "Pendiente"
        '
        'label4
        '
        Me.label4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.label4.AutoSize = True
        Me.label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label4.Location = New System.Drawing.Point(28, 50)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(130, 20)
        Me.label4.TabIndex = 14
        Me.label4.Text = "Estado del Pago:"
        '
        'lblMontoFactura
        '
        Me.lblMontoFactura.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblMontoFactura.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMontoFactura.Location = New System.Drawing.Point(12, 7)
        Me.lblMontoFactura.Name = "lblMontoFactura"
        Me.lblMontoFactura.Size = New System.Drawing.Size(293, 32)
        Me.lblMontoFactura.TabIndex = 13
        Me.lblMontoFactura.Text = "$ 10000,00"
        Me.lblMontoFactura.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbxCodQR
        '
        Me.pbxCodQR.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pbxCodQR.Location = New System.Drawing.Point(17, 3)
        Me.pbxCodQR.Name = "pbxCodQR"
        Me.pbxCodQR.Size = New System.Drawing.Size(279, 248)
        Me.pbxCodQR.TabIndex = 1
        Me.pbxCodQR.TabStop = False
        '
        'lblCliente
        '
        Me.lblCliente.AccessibleName = "Cliente"
        Me.lblCliente.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCliente.Location = New System.Drawing.Point(0, 0)
        Me.lblCliente.Name = "lblCliente"
        Me.lblCliente.Size = New System.Drawing.Size(317, 39)
        Me.lblCliente.TabIndex = 0
        Me.lblCliente.Text = "Cliente"
        Me.lblCliente.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'lblColor
        '
        Me.lblColor.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblColor.BackColor = System.Drawing.Color.Gold
        Me.lblColor.Location = New System.Drawing.Point(164, 48)
        Me.lblColor.Name = "lblColor"
        Me.lblColor.Size = New System.Drawing.Size(26, 22)
        Me.lblColor.TabIndex = 17
        '
        'spcPrincipal
        '
        Me.spcPrincipal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcPrincipal.IsSplitterFixed = True
        Me.spcPrincipal.Location = New System.Drawing.Point(0, 0)
        Me.spcPrincipal.Name = "spcPrincipal"
        Me.spcPrincipal.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcPrincipal.Panel1
        '
        Me.spcPrincipal.Panel1.Controls.Add(Me.lblCliente)
        '
        'spcPrincipal.Panel2
        '
        Me.spcPrincipal.Panel2.Controls.Add(Me.spcCodigoYImporte)
        Me.spcPrincipal.Size = New System.Drawing.Size(317, 415)
        Me.spcPrincipal.SplitterDistance = 39
        Me.spcPrincipal.TabIndex = 1
        Me.spcPrincipal.TabStop = False
        '
        'spcCodigoYImporte
        '
        Me.spcCodigoYImporte.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcCodigoYImporte.Location = New System.Drawing.Point(0, 0)
        Me.spcCodigoYImporte.Name = "spcCodigoYImporte"
        Me.spcCodigoYImporte.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcCodigoYImporte.Panel1
        '
        Me.spcCodigoYImporte.Panel1.Controls.Add(Me.pbxCodQR)
        '
        'spcCodigoYImporte.Panel2
        '
        Me.spcCodigoYImporte.Panel2.Controls.Add(Me.lblDetalle)
        Me.spcCodigoYImporte.Panel2.Controls.Add(Me.lblColor)
        Me.spcCodigoYImporte.Panel2.Controls.Add(Me.lblMontoFactura)
        Me.spcCodigoYImporte.Panel2.Controls.Add(Me.label4)
        Me.spcCodigoYImporte.Panel2.Controls.Add(Me.lblEstadoPago)
        Me.spcCodigoYImporte.Size = New System.Drawing.Size(317, 372)
        Me.spcCodigoYImporte.SplitterDistance = 254
        Me.spcCodigoYImporte.TabIndex = 0
        Me.spcCodigoYImporte.TabStop = False
        '
        'FrmPagoQR
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(317, 415)
        Me.Controls.Add(Me.spcPrincipal)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(333, 442)
        Me.Name = "FrmPagoQR"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Escanear Código QR"
        CType(Me.pbxCodQR, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPrincipal.Panel1.ResumeLayout(False)
        Me.spcPrincipal.Panel2.ResumeLayout(False)
        CType(Me.spcPrincipal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPrincipal.ResumeLayout(False)
        Me.spcCodigoYImporte.Panel1.ResumeLayout(False)
        Me.spcCodigoYImporte.Panel2.ResumeLayout(False)
        Me.spcCodigoYImporte.Panel2.PerformLayout()
        CType(Me.spcCodigoYImporte, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcCodigoYImporte.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblCliente As Label
    Friend WithEvents lblDetalle As Label
    Friend WithEvents lblEstadoPago As Label
    Friend WithEvents label4 As Label
    Friend WithEvents lblMontoFactura As Label
    Friend WithEvents pbxCodQR As PictureBox
    Friend WithEvents Timer1 As Timer
    Friend WithEvents lblColor As Label
    Friend WithEvents spcPrincipal As SplitContainer
    Friend WithEvents spcCodigoYImporte As SplitContainer

End Class
End Namespace
