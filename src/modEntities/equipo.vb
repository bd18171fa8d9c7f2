Namespace modEntities
    ''' <summary>A piece of equipment of a client.</summary>
    Public Class equipo
        Public Property descripcion As String = ""
    End Class
End Namespace
