' The product nested in a CanjeItem, with price and value held as Double.
Namespace tienda_de_puntos_json
''' <summary>
''' Marcadores - Item 
''' </summary>
Public Class Item
    Public Property id As Integer
    Public Property name As String
    Public Property price As Double
    Public Property value As Double

End Class
End Namespace
