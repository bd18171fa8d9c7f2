Namespace modEntities
    ''' <summary>A work order, known by its number.</summary>
    Public Class orden
        Public Property nro_orden As String = ""
    End Class
End Namespace
