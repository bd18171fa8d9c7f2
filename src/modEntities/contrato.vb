Namespace modEntities
    ''' <summary>A contract of a client: the services it pays for periodically.</summary>
    Public Class contrato
        Public Property id As Integer
        Public Property cliente_id As Integer

        Private _Cliente As cliente
        Public ReadOnly Property Cliente As cliente
            Get
                If _Cliente Is Nothing OrElse _Cliente.id <> cliente_id Then
                    _Cliente = cliente.FillById(cliente_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _Cliente
            End Get
        End Property

        Private _lstContratoServicio As List(Of contrato_servicio)
        ''' <summary>Its services; read from the database on first use.</summary>
        Public Property lstContratoServicio As List(Of contrato_servicio)
            Get
                If _lstContratoServicio Is Nothing Then
                    _lstContratoServicio = contrato_servicio.FillListByContrato(id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _lstContratoServicio
            End Get
            Set(value As List(Of contrato_servicio))
                _lstContratoServicio = value
            End Set
        End Property

        ''' <summary>What the contract costs a period: the sum of its services.</summary>
        Public ReadOnly Property vTotalImporteContrato As Decimal
            Get
                Return lstContratoServicio.Sum(Function(s) s.importe)
            End Get
        End Property
    End Class
End Namespace
