Namespace modEntities
    ''' <summary>A kind of expense, for the purchase lines that are no product.</summary>
    Public Class gasto_tipo
    End Class
End Namespace
