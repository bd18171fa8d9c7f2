Namespace modEntities
    ''' <summary>A sale invoice; its number is the reference of its payments.</summary>
    Public Class factura
        Public Property id As Integer
        Public Property nro_factura As String = ""
        Public Property pto_vta_id As Integer
        Public Property cliente_id As Integer
        Public Property entidad_id As Integer
        ''' <summary>The letter of the invoice: A, B, C...</summary>
        Public Property tipo As String = ""
        ''' <summary>"VENTA" for a sale.</summary>
        Public Property tipo_factura As String = ""
        Public Property proceso_id As Integer
        ''' <summary>The due date.</summary>
        Public Property vencimiento As Date
        ''' <summary>Its payments, as the caller builds them before saving the invoice.</summary>
        Public Property lst_Pago As List(Of pago) = New List(Of pago)

        Private Const COLUMNAS As String = "id, nro_factura, pto_vta_id, cliente_id, entidad_id, tipo, tipo_factura, proceso_id, vencimiento"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            nro_factura = CStr(dr("nro_factura"))
            pto_vta_id = CInt(dr("pto_vta_id"))
            cliente_id = CInt(dr("cliente_id"))
            entidad_id = CInt(dr("entidad_id"))
            tipo = CStr(dr("tipo"))
            tipo_factura = CStr(dr("tipo_factura"))
            proceso_id = CInt(dr("proceso_id"))
            vencimiento = CDate(dr("vencimiento"))
        End Sub

        ''' <summary>The invoice of that id, or Nothing.</summary>
        Public Shared Function FillById(id As Integer, conn As MySql.Data.MySqlClient.MySqlConnection, trn As MySql.Data.MySqlClient.MySqlTransaction) As factura
            Return ClsBaseDatos.Lista(Of factura)("SELECT " & COLUMNAS & " FROM factura WHERE id = @p0", conn, trn, Sub(o, dr) o.Cargar(dr), id).FirstOrDefault
        End Function

        Private _ptoVta As pto_vta
        Private _cliente As cliente
        Private _entidad As entidad
        Private _proceso As proceso
        Private _lstFacturaLinea As List(Of factura_linea)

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

        ''' <summary>The person that the invoice is made out to.</summary>
        Public ReadOnly Property Entidad As entidad
            Get
                If _entidad Is Nothing Then
                    _entidad = modEntities.entidad.FillById(entidad_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _entidad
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

        ''' <summary>The number with its letter, as printed: e.g. "A 0003-00000012".</summary>
        Public ReadOnly Property vNroComprobante As String
            Get
                Return String.Format("{0} {1}", tipo, nro_factura).Trim
            End Get
        End Property

        ''' <summary>Its lines; read from the database on first use.</summary>
        Public Property lst_FacturaLinea As List(Of factura_linea)
            Get
                If _lstFacturaLinea Is Nothing Then
                    _lstFacturaLinea = factura_linea.FillListByFactura(id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _lstFacturaLinea
            End Get
            Set(value As List(Of factura_linea))
                _lstFacturaLinea = value
            End Set
        End Property

        ''' <summary>What was sold: the descriptions of its lines.</summary>
        Public ReadOnly Property vDetalleLineas As String
            Get
                Return String.Join(", ", lst_FacturaLinea.Select(Function(l) l.descripcion))
            End Get
        End Property

        Public ReadOnly Property v_TotalFactura As Decimal
            Get
                Return lst_FacturaLinea.Sum(Function(l) l.v_Subtotal)
            End Get
        End Property
    End Class
End Namespace
