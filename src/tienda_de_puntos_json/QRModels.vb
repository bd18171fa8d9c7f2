Namespace tienda_de_puntos_json
''' <summary>
''' Modelos para crear y asociar QR
''' </summary>

''' <summary>
''' Response de la asociacion de QR
''' </summary>
Public Class AsociacionQRResponse
    Public Property message As String
    Public Property qr_id As String
    Public Property qr_content As String
    Public Property amount As Double
End Class

''' <summary>
''' Request para generar QR
''' </summary>
Public Class CrearQRRequest
    ''' <summary>
    ''' Pascal-case names, so the JSON keys sent are Description and Amount.
    ''' </summary>
    Public Property Description As String
    Public Property Amount As Decimal
End Class

''' <summary>
''' Response de QR generado
''' </summary>
Public Class CrearQRResponse
    ''' <summary>
    ''' Newtonsoft matches keys case-insensitively when reading, so the mixed casing here still
    ''' binds to the response.
    ''' </summary>
    Public Property Success As Boolean
    Public Property status As Integer
    Public Property qrId As String
    Public Property qrContent As String
    Public Property qrBase64 As String
    Public Property message As String
End Class

''' <summary>
''' Request para asignar puntos a QR activo
''' </summary>
Public Class AsignarPuntosQRRequest
    Public Property Amount As Decimal
End Class

''' <summary>
''' Datos del item adquirido
''' </summary>
Public Class ItemCanje
    Public Property Id As String
    Public Property Name As String
    ''' <summary>
    ''' Decimal here, while Item holds the same fields as Double.
    ''' </summary>
    Public Property Price As Decimal
    Public Property Value As Decimal
    Public Property Quantity As Integer
End Class
End Namespace
