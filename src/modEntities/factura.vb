Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' A sale invoice. An invoice of a web sale keeps its order's id in the web store (id_web) and
    ''' its web payment in extra values (id_pago_web: the payment platform, id_web_order, the card data).
    ''' </summary>
    Public Class factura
        Inherits ClsAdicionales
        ''' <summary>The letter of the invoice: "A", "B", "X" ...</summary>
        Public Property tipo As String = ""
        ''' <summary>Point of sale and number: "0001-00000015".</summary>
        Public Property nro_factura As String = ""
        Public Property fecha As DateTime = CDate(dbCOLUMNS.getDefaultValue(GetType(DateTime)))
        Public Property vencimiento As DateTime = CDate(dbCOLUMNS.getDefaultValue(GetType(DateTime)))
        Public Property entidad_id As Integer
        Public Property sucursal_id As Integer
        Public Property pagado As Boolean
        Public Property conciliado As Boolean
        ''' <summary>The id of the invoice's order in the web store (0: not a web sale).</summary>
        Public Property id_web As Integer
        ''' <summary>"VENTA" for a sale.</summary>
        Public Property tipo_factura As String = ""
        Public Property proceso_id As Integer

        Public Property pto_vta_id As Integer
        Public Property cliente_id As Integer

        Private _ptoVta As pto_vta
        Private _cliente As cliente

        ''' <summary>The point of sale that issued it.</summary>
        Public ReadOnly Property Pto_vta As pto_vta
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

        Private Const COLUMNAS As String = "id, tipo, nro_factura, fecha, vencimiento, entidad_id, sucursal_id, pagado, conciliado, id_web, pto_vta_id, cliente_id, tipo_factura, proceso_id"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            tipo = CStr(dr("tipo"))
            nro_factura = CStr(dr("nro_factura"))
            fecha = CDate(dr("fecha"))
            vencimiento = CDate(dr("vencimiento"))
            entidad_id = CInt(dr("entidad_id"))
            sucursal_id = CInt(dr("sucursal_id"))
            pagado = CBool(dr("pagado"))
            conciliado = CBool(dr("conciliado"))
            id_web = CInt(dr("id_web"))
            pto_vta_id = CInt(dr("pto_vta_id"))
            cliente_id = CInt(dr("cliente_id"))
            tipo_factura = CStr(dr("tipo_factura"))
            proceso_id = CInt(dr("proceso_id"))
            _lst_Pago = Nothing
        End Sub

        ''' <summary>The paid invoices whose payment came through the web store (extra value id_pago_web set).</summary>
        Public Shared Function FillListByPagosWebConfirmados(conn As MySqlConnection) As List(Of factura)
            Return ClsBaseDatos.Lista(Of factura)("SELECT " & COLUMNAS & " FROM factura f WHERE f.pagado = 1 AND EXISTS (SELECT 1 FROM adicional a " &
                                                  "WHERE a.tabla = 'factura' AND a.registro_id = f.id AND a.clave = 'id_pago_web' AND a.valor <> '') ORDER BY f.id",
                                                  conn, ClsVariablesSesion.Instancia.getTrn, Sub(o, dr) o.Cargar(dr))
        End Function

        ''' <summary>The invoice of that id, or Nothing.</summary>
        Public Shared Function FillById(id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As factura
            Return ClsBaseDatos.Lista(Of factura)("SELECT " & COLUMNAS & " FROM factura WHERE id = @p0", conn, trn, Sub(o, dr) o.Cargar(dr), id).FirstOrDefault
        End Function

        ''' <summary>Reads the row again, on the session's connection and transaction.</summary>
        Public Sub Refresh()
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM factura WHERE id = @p0", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, id)
        End Sub

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            ClsBaseDatos.Ejecutar("UPDATE factura SET tipo = @p0, nro_factura = @p1, fecha = @p2, vencimiento = @p3, entidad_id = @p4, sucursal_id = @p5, " &
                                  "pagado = @p6, conciliado = @p7, id_web = @p8, pto_vta_id = @p9, cliente_id = @p10, tipo_factura = @p11, proceso_id = @p12 WHERE id = @p13", conn, trn,
                                  tipo, nro_factura, fecha, vencimiento, entidad_id, sucursal_id, pagado, conciliado, id_web, pto_vta_id, cliente_id, tipo_factura, proceso_id, id)
            GuardarAdicionales(conn, trn)
        End Sub

        ''' <summary>The invoice as printed: "FC", its letter and its number ("FC B 0001-00000015").</summary>
        Public ReadOnly Property v_PrefijoTipoNro As String
            Get
                Return $"FC {tipo} {nro_factura}"
            End Get
        End Property

        ''' <summary>The platform of the invoice's web payment (extra value id_pago_web): "Mobbex", "MercadoPago" ...</summary>
        Public Property vIdPagoWebAdic As String
            Get
                Return getAdicional("id_pago_web")
            End Get
            Set(value As String)
                setAdicional("id_pago_web", value)
            End Set
        End Property

        Private _lst_Pago As List(Of pago)
        ''' <summary>The payments of the invoice: read from the database on first use, or as the caller builds them.</summary>
        Public Property lst_Pago As List(Of pago)
            Get
                If _lst_Pago Is Nothing Then
                    _lst_Pago = If(id > 0, pago.FillListByFacturaIds(New List(Of Integer) From {id}, ClsVariablesSesion.Instancia.getConn), New List(Of pago))
                End If
                Return _lst_Pago
            End Get
            Set(value As List(Of pago))
                _lst_Pago = value
            End Set
        End Property

        Private _entidad As entidad
        Private _proceso As proceso
        Private _lstFacturaLinea As List(Of factura_linea)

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
