Namespace modEntities
    ''' <summary>A place on the map, in decimal degrees.</summary>
    Public Class punto
        Public Property latitud As Double
        Public Property longitud As Double

        Public Sub New()
        End Sub

        Public Sub New(latitud As Double, longitud As Double)
            Me.latitud = latitud
            Me.longitud = longitud
        End Sub
    End Class
End Namespace
