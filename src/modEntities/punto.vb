Namespace modEntities
    ''' <summary>A place on the map, in decimal degrees.</summary>
    Public Class punto
        Public Property latitud As Double
        Public Property longitud As Double
    End Class
End Namespace
