Namespace modEntities
    ''' <summary>A product that the company buys and sells.</summary>
    Public Class producto
    End Class
End Namespace
