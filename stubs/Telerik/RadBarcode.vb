' Stands in for Telerik's RadBarcode (Telerik UI for WinForms), which is not served here. It has
' only what the library's designer code sets: the symbology (a QR code) and the value, which it
' draws as a QR code made with QRCoder.
Imports System.ComponentModel
Imports QRCoder

Namespace Telerik.WinControls.UI
    ''' <summary>Draws Value as a QR code, centred and as large as the control allows.</summary>
    Public Class RadBarcode
        Inherits Control
        Implements ISupportInitialize

        Private _value As String = ""
        Private iniciando As Boolean
        ''' <summary>The dark (True) and light modules of the code, its quiet zone included; Nothing without a value.</summary>
        Private modulos As List(Of BitArray)

        Public Sub New()
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
        End Sub

        Public Property Symbology As Barcode.Symbology.QRCode = New Barcode.Symbology.QRCode

        ''' <summary>The text that the code holds.</summary>
        Public Property Value As String
            Get
                Return _value
            End Get
            Set(value As String)
                _value = If(value, "")
                Codificar()
                Invalidate()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            iniciando = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            iniciando = False
            Codificar()
            Invalidate()
        End Sub

        ''' <summary>
        ''' Makes the modules of the value in the symbology's version; a value too long for it takes
        ''' the smallest version that holds it.
        ''' </summary>
        Private Sub Codificar()
            modulos = Nothing
            If iniciando OrElse _value = "" Then Return
            Using gen As New QRCodeGenerator
                Dim datos As QRCodeData
                Try
                    datos = gen.CreateQrCode(_value, QRCodeGenerator.ECCLevel.M, requestedVersion:=Math.Max(Symbology.Version, 1))
                Catch ex As Exceptions.DataTooLongException
                    datos = gen.CreateQrCode(_value, QRCodeGenerator.ECCLevel.M)
                End Try
                Using datos
                    modulos = New List(Of BitArray)(datos.ModuleMatrix)
                End Using
            End Using
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If modulos Is Nothing Then Return
            Dim n = modulos.Count
            Dim lado = Math.Max(1, Math.Min(ClientSize.Width, ClientSize.Height) \ n)
            Dim x0 = (ClientSize.Width - lado * n) \ 2
            Dim y0 = (ClientSize.Height - lado * n) \ 2
            For y = 0 To n - 1
                For x = 0 To n - 1
                    If modulos(y)(x) Then e.Graphics.FillRectangle(Brushes.Black, x0 + x * lado, y0 + y * lado, lado, lado)
                Next
            Next
        End Sub
    End Class
End Namespace
