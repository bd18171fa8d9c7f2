Namespace modEntities
    ''' <summary>The company.</summary>
    Public Class empresa
        Inherits ClsAdicionales
        ''' <summary>The brand under which the company sells (shown to the buyers, e.g. in payment orders).</summary>
        Public Property marca As String = ""
        Public Property nombre As String = ""
    End Class
End Namespace
