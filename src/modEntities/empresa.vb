Namespace modEntities
    ''' <summary>The company.</summary>
    Public Class empresa
        Inherits ClsAdicionales
    End Class
End Namespace
