Namespace modEntities
    ''' <summary>A vehicle of a client, known by its plate.</summary>
    Public Class vehiculo
        Public Property chapa As String = ""
    End Class
End Namespace
