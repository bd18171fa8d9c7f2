' Request body naming one field, its value and its description.
Namespace modWebServices
Public Class sugerencia_campos_request
    Public Property nombre_campo As String
    Public Property valor_campo As String
    Public Property descripcion_campo As String
End Class
End Namespace
