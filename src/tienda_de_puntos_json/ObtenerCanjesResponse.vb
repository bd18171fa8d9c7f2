Namespace tienda_de_puntos_json
''' <summary>
''' Response estándar para obtener datos de canjes
''' </summary>
Public Class ObtenerCanjesResponse
    Inherits ResponseBase

    ''' <summary>
    ''' Nothing on every locally built failure.
    ''' </summary>
    Public Property Data As List(Of CanjeItem)
End Class

End Namespace
