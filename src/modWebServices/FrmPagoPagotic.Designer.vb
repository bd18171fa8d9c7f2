Namespace modWebServices
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPagoPagotic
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPagoPagotic))
        Dim qrCode3 As Telerik.WinControls.UI.Barcode.Symbology.QRCode = New Telerik.WinControls.UI.Barcode.Symbology.QRCode()
        Me.lblMontoFactura = New System.Windows.Forms.Label()
        Me.lblCliente = New System.Windows.Forms.Label()
        Me.lblDetalle = New System.Windows.Forms.Label()
        Me.lblEstadoPago = New System.Windows.Forms.Label()
        Me.btnCancelarPago = New System.Windows.Forms.Button()
        Me.label4 = New System.Windows.Forms.Label()
        Me.gbxQR = New System.Windows.Forms.GroupBox()
        Me.CodigoQR = New Telerik.WinControls.UI.RadBarcode()
        Me.btnCopiar = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.spcPrincipal = New System.Windows.Forms.SplitContainer()
        Me.spcPagos = New System.Windows.Forms.SplitContainer()
        Me.pnlPagoClover = New System.Windows.Forms.Panel()
        Me.pbxClover = New System.Windows.Forms.PictureBox()
        Me.lklLinkPago = New System.Windows.Forms.LinkLabel()
        Me.lblPagoClover = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pnlLinkPago = New System.Windows.Forms.Panel()
        Me.lblLinkVincularPago = New System.Windows.Forms.LinkLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.gbxQR.SuspendLayout()
        CType(Me.CodigoQR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcPrincipal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPrincipal.Panel1.SuspendLayout()
        Me.spcPrincipal.Panel2.SuspendLayout()
        Me.spcPrincipal.SuspendLayout()
        CType(Me.spcPagos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPagos.Panel1.SuspendLayout()
        Me.spcPagos.Panel2.SuspendLayout()
        Me.spcPagos.SuspendLayout()
        Me.pnlPagoClover.SuspendLayout()
        CType(Me.pbxClover, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlLinkPago.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblMontoFactura
        '
        Me.lblMontoFactura.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMontoFactura.Location = New System.Drawing.Point(2, 9)
        Me.lblMontoFactura.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMontoFactura.Name = "lblMontoFactura"
        Me.lblMontoFactura.Size = New System.Drawing.Size(410, 30)
        Me.lblMontoFactura.TabIndex = 3
        Me.lblMontoFactura.Text = "$ 10000,00"
        Me.lblMontoFactura.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCliente
        '
        Me.lblCliente.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCliente.Location = New System.Drawing.Point(2, 9)
        Me.lblCliente.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCliente.Name = "lblCliente"
        Me.lblCliente.Size = New System.Drawing.Size(411, 30)
        Me.lblCliente.TabIndex = 2
        Me.lblCliente.Text = "Cliente:"
        Me.lblCliente.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDetalle
        '
        Me.lblDetalle.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDetalle.Location = New System.Drawing.Point(4, 96)
        Me.lblDetalle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDetalle.Name = "lblDetalle"
        Me.lblDetalle.Size = New System.Drawing.Size(409, 34)
        Me.lblDetalle.TabIndex = 12
        Me.lblDetalle.Text = "Esperando confirmación del pago. "
        Me.lblDetalle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblEstadoPago
        '
        Me.lblEstadoPago.AutoSize = True
        Me.lblEstadoPago.BackColor = System.Drawing.Color.Gold
        Me.lblEstadoPago.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEstadoPago.ForeColor = System.Drawing.Color.Black
        Me.lblEstadoPago.Location = New System.Drawing.Point(254, 62)
        Me.lblEstadoPago.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblEstadoPago.Name = "lblEstadoPago"
        Me.lblEstadoPago.Size = New System.Drawing.Size(90, 18)
        Me.lblEstadoPago.TabIndex = 11
        Me.lblEstadoPago.Text = "Pendiente"
        '
        'btnCancelarPago
        '
        Me.btnCancelarPago.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancelarPago.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelarPago.Image = CType(resources.GetObject("btnCancelarPago.Image"), System.Drawing.Image)
        Me.btnCancelarPago.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelarPago.Location = New System.Drawing.Point(154, 145)
        Me.btnCancelarPago.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancelarPago.Name = "btnCancelarPago"
        Me.btnCancelarPago.Size = New System.Drawing.Size(120, 39)
        Me.btnCancelarPago.TabIndex = 10
        Me.btnCancelarPago.Text = "Cancelar Pago"
        Me.btnCancelarPago.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCancelarPago.UseVisualStyleBackColor = False
        '
        'label4
        '
        Me.label4.AutoSize = True
        Me.label4.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label4.Location = New System.Drawing.Point(98, 62)
        Me.label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(148, 18)
        Me.label4.TabIndex = 9
        Me.label4.Text = "Estado del Pago:"
        '
        'gbxQR
        '
        Me.gbxQR.Controls.Add(Me.CodigoQR)
        Me.gbxQR.Location = New System.Drawing.Point(4, 39)
        Me.gbxQR.Margin = New System.Windows.Forms.Padding(4)
        Me.gbxQR.Name = "gbxQR"
        Me.gbxQR.Padding = New System.Windows.Forms.Padding(4)
        Me.gbxQR.Size = New System.Drawing.Size(382, 249)
        Me.gbxQR.TabIndex = 8
        Me.gbxQR.TabStop = False
        '
        'CodigoQR
        '
        Me.CodigoQR.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CodigoQR.Location = New System.Drawing.Point(4, 17)
        Me.CodigoQR.Name = "CodigoQR"
        Me.CodigoQR.Size = New System.Drawing.Size(374, 228)
        qrCode3.Version = 1
        Me.CodigoQR.Symbology = qrCode3
        Me.CodigoQR.TabIndex = 0
        Me.CodigoQR.Text = "RadBarcode1"
        Me.CodigoQR.Value = "12345"
        '
        'btnCopiar
        '
        Me.btnCopiar.BackColor = System.Drawing.SystemColors.Control
        Me.btnCopiar.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCopiar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCopiar.Location = New System.Drawing.Point(241, 4)
        Me.btnCopiar.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCopiar.Name = "btnCopiar"
        Me.btnCopiar.Size = New System.Drawing.Size(145, 27)
        Me.btnCopiar.TabIndex = 7
        Me.btnCopiar.Text = "Copiar Link"
        Me.btnCopiar.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 6)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(120, 18)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Link de Pago:"
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'spcPrincipal
        '
        Me.spcPrincipal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcPrincipal.Location = New System.Drawing.Point(0, 0)
        Me.spcPrincipal.Margin = New System.Windows.Forms.Padding(4)
        Me.spcPrincipal.Name = "spcPrincipal"
        Me.spcPrincipal.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcPrincipal.Panel1
        '
        Me.spcPrincipal.Panel1.Controls.Add(Me.lblCliente)
        '
        'spcPrincipal.Panel2
        '
        Me.spcPrincipal.Panel2.Controls.Add(Me.spcPagos)
        Me.spcPrincipal.Size = New System.Drawing.Size(417, 578)
        Me.spcPrincipal.SplitterDistance = 45
        Me.spcPrincipal.SplitterWidth = 5
        Me.spcPrincipal.TabIndex = 6
        Me.spcPrincipal.TabStop = False
        '
        'spcPagos
        '
        Me.spcPagos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcPagos.IsSplitterFixed = True
        Me.spcPagos.Location = New System.Drawing.Point(0, 0)
        Me.spcPagos.Margin = New System.Windows.Forms.Padding(4)
        Me.spcPagos.Name = "spcPagos"
        Me.spcPagos.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcPagos.Panel1
        '
        Me.spcPagos.Panel1.Controls.Add(Me.pnlPagoClover)
        Me.spcPagos.Panel1.Controls.Add(Me.pnlLinkPago)
        '
        'spcPagos.Panel2
        '
        Me.spcPagos.Panel2.Controls.Add(Me.lblLinkVincularPago)
        Me.spcPagos.Panel2.Controls.Add(Me.lblDetalle)
        Me.spcPagos.Panel2.Controls.Add(Me.label4)
        Me.spcPagos.Panel2.Controls.Add(Me.lblEstadoPago)
        Me.spcPagos.Panel2.Controls.Add(Me.btnCancelarPago)
        Me.spcPagos.Panel2.Controls.Add(Me.lblMontoFactura)
        Me.spcPagos.Size = New System.Drawing.Size(417, 528)
        Me.spcPagos.SplitterDistance = 304
        Me.spcPagos.SplitterWidth = 5
        Me.spcPagos.TabIndex = 0
        '
        'pnlPagoClover
        '
        Me.pnlPagoClover.Controls.Add(Me.pbxClover)
        Me.pnlPagoClover.Controls.Add(Me.lklLinkPago)
        Me.pnlPagoClover.Controls.Add(Me.lblPagoClover)
        Me.pnlPagoClover.Controls.Add(Me.Label2)
        Me.pnlPagoClover.Location = New System.Drawing.Point(7, 3)
        Me.pnlPagoClover.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlPagoClover.Name = "pnlPagoClover"
        Me.pnlPagoClover.Size = New System.Drawing.Size(405, 296)
        Me.pnlPagoClover.TabIndex = 7
        '
        'pbxClover
        '
        Me.pbxClover.Image = CType(resources.GetObject("pbxClover.Image"), System.Drawing.Image)
        Me.pbxClover.Location = New System.Drawing.Point(135, 7)
        Me.pbxClover.Name = "pbxClover"
        Me.pbxClover.Size = New System.Drawing.Size(115, 95)
        Me.pbxClover.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxClover.TabIndex = 11
        Me.pbxClover.TabStop = False
        '
        'lklLinkPago
        '
        Me.lklLinkPago.AutoSize = True
        Me.lklLinkPago.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lklLinkPago.Location = New System.Drawing.Point(332, 256)
        Me.lklLinkPago.Name = "lklLinkPago"
        Me.lklLinkPago.Size = New System.Drawing.Size(32, 13)
        Me.lklLinkPago.TabIndex = 10
        Me.lklLinkPago.TabStop = True
        Me.lklLinkPago.Text = "Aquí"
        '
        'lblPagoClover
        '
        Me.lblPagoClover.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPagoClover.Location = New System.Drawing.Point(12, 105)
        Me.lblPagoClover.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPagoClover.Name = "lblPagoClover"
        Me.lblPagoClover.Size = New System.Drawing.Size(365, 124)
        Me.lblPagoClover.TabIndex = 6
        Me.lblPagoClover.Text = "AHORA Utilice el Clover para realizar el pago de la factura por el monto indicado"
        Me.lblPagoClover.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(14, 253)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(319, 20)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Si desea generar un link de pago haga click " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'pnlLinkPago
        '
        Me.pnlLinkPago.Controls.Add(Me.Label1)
        Me.pnlLinkPago.Controls.Add(Me.gbxQR)
        Me.pnlLinkPago.Controls.Add(Me.btnCopiar)
        Me.pnlLinkPago.Location = New System.Drawing.Point(7, 4)
        Me.pnlLinkPago.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlLinkPago.Name = "pnlLinkPago"
        Me.pnlLinkPago.Size = New System.Drawing.Size(397, 295)
        Me.pnlLinkPago.TabIndex = 0
        '
        'lblLinkVincularPago
        '
        Me.lblLinkVincularPago.AutoSize = True
        Me.lblLinkVincularPago.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLinkVincularPago.Location = New System.Drawing.Point(134, 192)
        Me.lblLinkVincularPago.Name = "lblLinkVincularPago"
        Me.lblLinkVincularPago.Size = New System.Drawing.Size(165, 13)
        Me.lblLinkVincularPago.TabIndex = 14
        Me.lblLinkVincularPago.TabStop = True
        Me.lblLinkVincularPago.Text = "Vincular Pago Manualmente"
        Me.ToolTip1.SetToolTip(Me.lblLinkVincularPago, "Buscar y vincular el pago de forma manual.")
        '
        'FrmPagoPagotic
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(417, 578)
        Me.Controls.Add(Me.spcPrincipal)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(4717, 5483)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(261, 360)
        Me.Name = "FrmPagoPagotic"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Pago Tic"
        Me.TopMost = True
        Me.gbxQR.ResumeLayout(False)
        CType(Me.CodigoQR, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPrincipal.Panel1.ResumeLayout(False)
        Me.spcPrincipal.Panel2.ResumeLayout(False)
        CType(Me.spcPrincipal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPrincipal.ResumeLayout(False)
        Me.spcPagos.Panel1.ResumeLayout(False)
        Me.spcPagos.Panel2.ResumeLayout(False)
        Me.spcPagos.Panel2.PerformLayout()
        CType(Me.spcPagos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPagos.ResumeLayout(False)
        Me.pnlPagoClover.ResumeLayout(False)
        Me.pnlPagoClover.PerformLayout()
        CType(Me.pbxClover, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlLinkPago.ResumeLayout(False)
        Me.pnlLinkPago.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblMontoFactura As Label
    Friend WithEvents lblCliente As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents btnCopiar As Button
    Friend WithEvents btnCancelarPago As Button
    Friend WithEvents label4 As Label
    Friend WithEvents gbxQR As GroupBox
    Friend WithEvents lblEstadoPago As Label
    Friend WithEvents Timer1 As Timer
    Friend WithEvents lblDetalle As Label
    Friend WithEvents spcPrincipal As SplitContainer
    Friend WithEvents spcPagos As SplitContainer
    Friend WithEvents pnlPagoClover As Panel
    Friend WithEvents lblPagoClover As Label
    Friend WithEvents pnlLinkPago As Panel
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents lklLinkPago As LinkLabel
    Friend WithEvents Label2 As Label
    Friend WithEvents lblLinkVincularPago As LinkLabel
    Friend WithEvents CodigoQR As Telerik.WinControls.UI.RadBarcode
    Friend WithEvents pbxClover As PictureBox
End Class
End Namespace
