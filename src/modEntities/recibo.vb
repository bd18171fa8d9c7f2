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

        Private _ptoVta As pto_vta
        Private _cliente As cliente

        ''' <summary> The point of sale that issued it.</summary>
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
    End Class
End Namespace
