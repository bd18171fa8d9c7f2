Namespace modEntities
    ''' <summary>A tax (a VAT rate, ...).</summary>
    Public Class impuesto
    End Class
End Namespace
