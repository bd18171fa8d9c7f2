Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' A line of a promotion: what it discounts (tipo "PORCENTAJE": descuento per cent, otherwise
    ''' an amount), up to tope, on a product or for a client, and where it applies (aplicable).
    ''' Lines with a codigo are coupons.
    ''' </summary>
    Public Class promocion_linea
        Inherits ClsAdicionales
        Public Property promocion_id As Integer
        Public Property descripcion As String = ""
        Public Property aplicable As String = ""
        Public Property codigo As String = ""
        Public Property tipo As String = ""
        Public Property descuento As Decimal
        Public Property tope As Decimal
        Public Property producto_id As Integer
        Public Property entidad_id As Integer
        Public Property promocion_categoria_id As Integer
        Public Property inicioPromo As DateTime = New DateTime(1900, 1, 1)
        ''' <summary>The line is withdrawn (column dada_de_baja).</summary>
        Public Property vDadaDeBaja As Boolean
        ''' <summary>The row's state in a screen's list ("D": deleted there); not stored.</summary>
        Public Property EstadoFila As Char

        Private Const COLUMNAS As String = "id, promocion_id, descripcion, aplicable, codigo, tipo, descuento, tope, producto_id, entidad_id, promocion_categoria_id, inicio_promo, dada_de_baja"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            promocion_id = CInt(dr("promocion_id"))
            descripcion = CStr(dr("descripcion"))
            aplicable = CStr(dr("aplicable"))
            codigo = CStr(dr("codigo"))
            tipo = CStr(dr("tipo"))
            descuento = CDec(dr("descuento"))
            tope = CDec(dr("tope"))
            producto_id = CInt(dr("producto_id"))
            entidad_id = CInt(dr("entidad_id"))
            promocion_categoria_id = CInt(dr("promocion_categoria_id"))
            inicioPromo = CDate(dr("inicio_promo"))
            vDadaDeBaja = CBool(dr("dada_de_baja"))
        End Sub

        Public Shared Function FillList(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of promocion_linea)
            Return ClsBaseDatos.Lista(Of promocion_linea)("SELECT " & COLUMNAS & " FROM promocion_linea ORDER BY id", conn, trn, Sub(o, dr) o.Cargar(dr))
        End Function

        Public Shared Function FillListByPromocion(promocion_id As Integer, conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of promocion_linea)
            Return ClsBaseDatos.Lista(Of promocion_linea)("SELECT " & COLUMNAS & " FROM promocion_linea WHERE promocion_id = @p0 ORDER BY id", conn, trn, Sub(o, dr) o.Cargar(dr), promocion_id)
        End Function

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            ClsBaseDatos.Ejecutar("UPDATE promocion_linea SET promocion_id = @p0, descripcion = @p1, aplicable = @p2, codigo = @p3, tipo = @p4, descuento = @p5, tope = @p6, " &
                                  "producto_id = @p7, entidad_id = @p8, promocion_categoria_id = @p9, inicio_promo = @p10, dada_de_baja = @p11 WHERE id = @p12",
                                  conn, trn, promocion_id, descripcion, aplicable, codigo, tipo, descuento, tope, producto_id, entidad_id, promocion_categoria_id, inicioPromo, vDadaDeBaja, id)
            GuardarAdicionales(conn, trn)
        End Sub

        ''' <summary>
        ''' The line in force for the product on the date (default: the session's day): line and
        ''' promotion not withdrawn, the date within the promotion's dates (an end of 1900-01-01 is
        ''' open). sucursal_id, where given, is the branch the promotion is sought for. Nothing when none.
        ''' </summary>
        Public Shared Function getPromocionLineaActualByProducto(producto_id As Integer, sucursal_id As Integer?, fecha As Date?) As promocion_linea
            Dim dia As Date = If(fecha, ClsVariablesSesion.Instancia.FechaHoy).Date
            Dim lst = ClsBaseDatos.Lista(Of promocion_linea)("SELECT pl." & COLUMNAS.Replace(", ", ", pl.") & " FROM promocion_linea pl JOIN promocion p ON p.id = pl.promocion_id " &
                                                            "WHERE pl.producto_id = @p0 AND pl.dada_de_baja = 0 AND p.dada_de_baja = 0 AND DATE(p.fecha_inicio) <= @p1 " &
                                                            "AND (p.fecha_fin <= '1900-01-01' OR DATE(p.fecha_fin) >= @p1) ORDER BY p.fecha_inicio DESC, pl.id DESC LIMIT 1",
                                                            ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, Sub(o, dr) o.Cargar(dr), producto_id, dia)
            Return lst.FirstOrDefault
        End Function

        ''' <summary>
        ''' The price after the line's discount: tipo "PORCENTAJE" takes descuento per cent off,
        ''' any other tipo takes descuento off; tope (when above 0) caps the discount. Never below 0.
        ''' Example: 200 at 10 % with tope 15 gives 185.
        ''' </summary>
        Public Shared Function CalcularDescuento(pl As promocion_linea, precio As Decimal) As Decimal
            Dim desc As Decimal = If(pl.tipo = "PORCENTAJE", precio * pl.descuento / 100D, pl.descuento)
            If pl.tope > 0 AndAlso desc > pl.tope Then desc = pl.tope
            Return Math.Max(0D, Math.Round(precio - desc, 2))
        End Function

        Private _Promocion As promocion
        Public Property Promocion As promocion
            Get
                If _Promocion Is Nothing OrElse _Promocion.id <> promocion_id Then
                    _Promocion = New promocion With {.id = promocion_id}
                    If promocion_id > 0 Then _Promocion.Refresh()
                End If
                Return _Promocion
            End Get
            Set(value As promocion)
                _Promocion = value
            End Set
        End Property

        Private _Producto As producto
        Public ReadOnly Property Producto As producto
            Get
                If _Producto Is Nothing OrElse _Producto.id <> producto_id Then
                    _Producto = New producto With {.id = producto_id}
                    If producto_id > 0 Then _Producto.Refresh()
                End If
                Return _Producto
            End Get
        End Property

        Private _Entidad As entidad
        Public ReadOnly Property Entidad As entidad
            Get
                If _Entidad Is Nothing OrElse _Entidad.id <> entidad_id Then
                    _Entidad = New entidad With {.id = entidad_id}
                    If entidad_id > 0 Then _Entidad.Refresh()
                End If
                Return _Entidad
            End Get
        End Property

        Private _Promocion_Categoria As promocion_categoria
        Public ReadOnly Property Promocion_Categoria As promocion_categoria
            Get
                If _Promocion_Categoria Is Nothing OrElse _Promocion_Categoria.id <> promocion_categoria_id Then
                    _Promocion_Categoria = New promocion_categoria With {.id = promocion_categoria_id}
                    If promocion_categoria_id > 0 Then _Promocion_Categoria.Refresh()
                End If
                Return _Promocion_Categoria
            End Get
        End Property

        ''' <summary>The promotion's end: the line runs from inicioPromo to it.</summary>
        Public ReadOnly Property vFinPromo As DateTime
            Get
                Return Promocion.fecha_fin
            End Get
        End Property

        ''' <summary>How many times the coupon may be used in all (Nothing: no limit).</summary>
        Public Property vLimiteUsoTotalAdic As Integer?
            Get
                Return LeerEnteroAdic("LIMITE USO TOTAL")
            End Get
            Set(value As Integer?)
                setAdicional("LIMITE USO TOTAL", If(value.HasValue, value.ToString, ""))
            End Set
        End Property

        ''' <summary>How many times each client may use the coupon (Nothing: no limit).</summary>
        Public Property vLimiteUsoXCliAdic As Integer?
            Get
                Return LeerEnteroAdic("LIMITE USO X CLIENTE")
            End Get
            Set(value As Integer?)
                setAdicional("LIMITE USO X CLIENTE", If(value.HasValue, value.ToString, ""))
            End Set
        End Property

        ''' <summary>Quantity promotions: one promoted unit for every vPLCantCadaAdic units bought...</summary>
        Public Property vPLCantCadaAdic As Integer
            Get
                Return CInt(Val(getAdicional("CANT CADA")))
            End Get
            Set(value As Integer)
                setAdicional("CANT CADA", value)
            End Set
        End Property

        ''' <summary>... from vPLCantDesdeAdic units on...</summary>
        Public Property vPLCantDesdeAdic As Integer
            Get
                Return CInt(Val(getAdicional("CANT DESDE")))
            End Get
            Set(value As Integer)
                setAdicional("CANT DESDE", value)
            End Set
        End Property

        ''' <summary>... vPLCantPromocionAdic units at the promoted price.</summary>
        Public Property vPLCantPromocionAdic As Integer
            Get
                Return CInt(Val(getAdicional("CANT PROMOCION")))
            End Get
            Set(value As Integer)
                setAdicional("CANT PROMOCION", value)
            End Set
        End Property

        ''' <summary>The line's discount is shown in the web store as the product's special price.</summary>
        Public Property vPrecioEspecialAdic As Boolean
            Get
                Return getAdicional("PRECIO ESPECIAL") = "1"
            End Get
            Set(value As Boolean)
                setAdicional("PRECIO ESPECIAL", If(value, "1", "0"))
            End Set
        End Property

        Private Function LeerEnteroAdic(clave As String) As Integer?
            Dim s = getAdicional(clave)
            If String.IsNullOrWhiteSpace(s) Then Return Nothing
            Return CInt(Val(s))
        End Function
    End Class
End Namespace
