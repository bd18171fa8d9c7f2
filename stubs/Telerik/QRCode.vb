' Stands in for the QR code symbology of Telerik's RadBarcode (Telerik UI for WinForms), which is
' not served here: what the library's designer code sets on it.
Namespace Telerik.WinControls.UI.Barcode.Symbology
    ''' <summary>The QR code kind of a RadBarcode.</summary>
    Public Class QRCode
        ''' <summary>The QR version (1 to 40) to draw with; a value that does not fit takes a larger one.</summary>
        Public Property Version As Integer = 1
    End Class
End Namespace
