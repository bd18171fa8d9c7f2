' Holds the shared Success, status and message fields that BuscarClienteResponse and
' ObtenerCanjesResponse inherit.
Namespace tienda_de_puntos_json
Public Class ResponseBase
    Public Property Success As Boolean
    Public Property status As Integer
    Public Property message As String
End Class
End Namespace
