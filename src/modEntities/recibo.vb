Namespace modEntities
    ''' <summary>A receipt of a payment on account; its number is the reference of its payments.</summary>
    Public Class recibo
        Public Property id As Integer
        Public Property nro_recibo As String = ""
        Public Property pto_vta_id As Integer
        Public Property cliente_id As Integer
        ''' <summary>The kind of receipt, as printed before its number.</summary>
        Public Property tipo As String = ""
        Public Property proceso_id As Integer
        ''' <summary>Its payments, as the caller builds them before saving the receipt.</summary>
        Public Property lst_Pago As List(Of pago) = New List(Of pago)

        ''' <summary>The receipt of that id, or Nothing.</summary>
        Public Shared Function FillById(id As Integer, conn As MySql.Data.MySqlClient.MySqlConnection, trn As MySql.Data.MySqlClient.MySqlTransaction) As recibo
            Return ClsBaseDatos.Lista(Of recibo)("SELECT id, nro_recibo, pto_vta_id, cliente_id, tipo, proceso_id FROM recibo WHERE id = @p0", conn, trn,
                                                 Sub(o, dr)
                                                     o.id = CInt(dr("id"))
                                                     o.nro_recibo = CStr(dr("nro_recibo"))
                                                     o.pto_vta_id = CInt(dr("pto_vta_id"))
                                                     o.cliente_id = CInt(dr("cliente_id"))
                                                     o.tipo = CStr(dr("tipo"))
                                                     o.proceso_id = CInt(dr("proceso_id"))
                                                 End Sub, id).FirstOrDefault
        End Function

        Private _ptoVta As pto_vta
        Private _cliente As cliente
        Private _proceso As proceso

        ''' <summary>The point of sale that issued it.</summary>
        Public ReadOnly Property PtoVta As pto_vta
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

        Public ReadOnly Property Proceso As proceso
            Get
                If _proceso Is Nothing Then
                    _proceso = modEntities.proceso.FillById(proceso_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _proceso
            End Get
        End Property
    End Class
End Namespace
