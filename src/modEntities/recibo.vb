Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' A receipt of a client's payments: its lines (recibo_linea) name the invoices paid, its
    ''' payments (pago) the forms they were paid in. Numbered per point of sale and type.
    ''' </summary>
    Public Class recibo
        Inherits ClsAdicionales
        Public Property cliente_id As Integer
        Public Property conciliado As Boolean
        Public Property fechahora As DateTime = CDate(dbCOLUMNS.getDefaultValue(GetType(DateTime)))
        Public Property pto_vta_id As Integer
        Public Property sucursal_id As Integer
        ''' <summary>The letter: "X" ...</summary>
        Public Property tipo As String = ""
        ''' <summary>What it is for: "COBRANZA" ...</summary>
        Public Property tipo_recibo As String = ""
        ''' <summary>Point of sale and number: "0001-00000015".</summary>
        Public Property nro_recibo As String = ""
        Public Property usuario_id As Integer
        Public Property observaciones As String = ""
        Public Property proceso_id As Integer

        Public Property lst_ReciboLinea As New List(Of recibo_linea)
        Public Property lst_Pago As New List(Of pago)

        ''' <summary>The receipt of that id, or Nothing.</summary>
        Public Shared Function FillById(id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As recibo
            Return ClsBaseDatos.Lista(Of recibo)("SELECT id, cliente_id, conciliado, fechahora, pto_vta_id, sucursal_id, tipo, tipo_recibo, nro_recibo, usuario_id, observaciones, proceso_id " &
                                                 "FROM recibo WHERE id = @p0", conn, trn,
                                                 Sub(o, dr)
                                                     o.id = CInt(dr("id"))
                                                     o.cliente_id = CInt(dr("cliente_id"))
                                                     o.conciliado = CBool(dr("conciliado"))
                                                     o.fechahora = CDate(dr("fechahora"))
                                                     o.pto_vta_id = CInt(dr("pto_vta_id"))
                                                     o.sucursal_id = CInt(dr("sucursal_id"))
                                                     o.tipo = CStr(dr("tipo"))
                                                     o.tipo_recibo = CStr(dr("tipo_recibo"))
                                                     o.nro_recibo = CStr(dr("nro_recibo"))
                                                     o.usuario_id = CInt(dr("usuario_id"))
                                                     o.observaciones = CStr(dr("observaciones"))
                                                     o.proceso_id = CInt(dr("proceso_id"))
                                                 End Sub, id).FirstOrDefault
        End Function

        Private _ptoVta As pto_vta
        Private _cliente As cliente
        Private _proceso As proceso

        ''' <summary>The point of sale that issued it.</summary>
        Public ReadOnly Property PtoVta As pto_vta
            Get
                If _ptoVta Is Nothing OrElse _ptoVta.id <> pto_vta_id Then
                    _ptoVta = pto_vta.FillById(pto_vta_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _ptoVta
            End Get
        End Property

        Public ReadOnly Property Cliente As cliente
            Get
                If _cliente Is Nothing OrElse _cliente.id <> cliente_id Then
                    _cliente = modEntities.cliente.FillById(cliente_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _cliente
            End Get
        End Property

        ''' <summary>
        ''' The number that the receipt takes: one more than the highest number of the receipts of
        ''' its point of sale and type (1 for the first one).
        ''' </summary>
        Public Function ReturnLastNro() As Integer
            Dim nro As Integer = 0
            ClsBaseDatos.Leer("SELECT COALESCE(MAX(CAST(SUBSTRING_INDEX(nro_recibo, '-', -1) AS UNSIGNED)), 0) FROM recibo WHERE pto_vta_id = @p0 AND tipo = @p1",
                              ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, Sub(dr) nro = CInt(dr(0)), pto_vta_id, tipo)
            Return nro + 1
        End Function

        Public ReadOnly Property Proceso As proceso
            Get
                If _proceso Is Nothing OrElse _proceso.id <> proceso_id Then
                    _proceso = modEntities.proceso.FillById(proceso_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _proceso
            End Get
        End Property
    End Class
End Namespace
