Namespace modEntities
    ''' <summary>A user of the ERP.</summary>
    Public Class usuario
        Inherits ClsAdicionales
    End Class
End Namespace
