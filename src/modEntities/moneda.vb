Namespace modEntities
    ''' <summary>A currency.</summary>
    Public Class moneda
    End Class
End Namespace
