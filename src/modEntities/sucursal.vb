Namespace modEntities
    ''' <summary>A branch of the company.</summary>
    Public Class sucursal
        Inherits ClsAdicionales
        Public Property nombre As String = ""
        Public Property localidad_id As Integer
        Public Property Empresa As empresa = New empresa
        Public Property nro As Integer

        ''' <summary>The number of the branch as shown on screens, e.g. 001.</summary>
        Public ReadOnly Property vNro As String
            Get
                Return nro.ToString("000")
            End Get
        End Property

        ''' <summary>The id that the ERP gave the branch as a store in Mercado Pago (extra value external_store_id).</summary>
        Public ReadOnly Property vExternalStoreIdAdic As String
            Get
                Return getAdicional("external_store_id")
            End Get
        End Property
    End Class
End Namespace
