Namespace tienda_de_puntos_json
''' <summary>
''' Modelos para petición y respuesta 
''' </summary>

''' <summary>
''' Request para enviar puntos via email 
''' </summary>
Public Class EnviarPuntosEmailRequest
    ''' <summary>
    ''' Sent with the Pascal-case keys Email and Amount to /external/tags.
    ''' </summary>
    Public Property Email As String
    Public Property Amount As Decimal
End Class

''' <summary>
''' Request para asociar QR
''' </summary>
Public Class AsociarQRCompraRequest
    Public Property TransaccionId As Integer
    Public Property QRId As String
End Class

''' <summary>
''' Request para búsqueda de cliente
''' </summary>
Public Class BuscarClienteRequest
    Public Property Query As String
End Class

End Namespace
