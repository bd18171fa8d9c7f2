Namespace modEntities
    ''' <summary>A supplier: the entity that the company buys from.</summary>
    Public Class proveedor
        Public Property razon_social As String = ""
        Public Property Entidad As entidad = New entidad
    End Class
End Namespace
