Namespace modEntities
    ''' <summary>A sale invoice; its number is the reference of its payments.</summary>
    Public Class factura
        Public Property id As Integer
        Public Property nro_factura As String = ""
        Public Property pto_vta_id As Integer
        Public Property cliente_id As Integer

        Private _ptoVta As pto_vta
        Private _cliente As cliente

        ''' <summary>The point of sale that issued it.</summary>
        Public ReadOnly Property Pto_vta As pto_vta
            Get
                If _ptoVta Is Nothing Then
                    _ptoVta = pto_vta.FillById(pto_vta_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _ptoVta
            End Get
        End Property

        Public ReadOnly Property Cliente As cliente
            Get
                If _cliente Is Nothing Then
                    _cliente = modEntities.cliente.FillById(cliente_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _cliente
            End Get
        End Property
    End Class
End Namespace
