Namespace modEntities
    ''' <summary>A branch of the company.</summary>
    Public Class sucursal
        Inherits ClsAdicionales
        Public Property nombre As String = ""
        Public Property localidad_id As Integer
        Public Property Empresa As empresa = New empresa
    End Class
End Namespace
