' A data holder that pairs a text value with an integer coin count.
Namespace tienda_de_puntos_json
''' <summary>
''' Factor/Conversor
''' </summary>
Public Class FactorActual

    Property value As String

    Property coins As Integer

End Class
End Namespace
