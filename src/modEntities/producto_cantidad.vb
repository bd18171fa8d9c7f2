Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>The stock of a product in a warehouse.</summary>
    Public Class producto_cantidad
        Public Property id As Integer
        Public Property producto_id As Integer
        Public Property deposito_id As Integer
        Public Property cantidad As Decimal

        Private Const COLUMNAS As String = "id, producto_id, deposito_id, cantidad"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            producto_id = CInt(dr("producto_id"))
            deposito_id = CInt(dr("deposito_id"))
            cantidad = CDec(dr("cantidad"))
        End Sub

        Private Shared Function Consultar(condicion As String, conn As MySqlConnection, ParamArray valores() As Object) As List(Of producto_cantidad)
            ' The session's transaction is used whatever connection is passed. The values, in
            ' order, fill @p0, @p1 and so on.
            Return ClsBaseDatos.Lista(Of producto_cantidad)("SELECT " & COLUMNAS & " FROM producto_cantidad " & condicion, conn, ClsVariablesSesion.Instancia.getTrn, Sub(o, dr) o.Cargar(dr), valores)
        End Function

        Public Shared Function FillListByProducto(producto_id As Integer, conn As MySqlConnection) As List(Of producto_cantidad)
            Return Consultar("WHERE producto_id = @p0 ORDER BY deposito_id", conn, producto_id)
        End Function

        Public Shared Function FillListByDepositoIds(deposito_ids As List(Of Integer), conn As MySqlConnection) As List(Of producto_cantidad)
            ' FIND_IN_SET matches a value against a comma-separated list, so ClsBaseDatos.Ids must
            ' give the ids in that form.
            Return Consultar("WHERE FIND_IN_SET(deposito_id, @p0) ORDER BY producto_id, deposito_id", conn, ClsBaseDatos.Ids(deposito_ids))
        End Function

        ''' <summary>The stock of those products in those warehouses of those branches; a list of Nothing takes all.</summary>
        Public Shared Function FillListByProductoDepositoSucursalIds(producto_ids As List(Of Integer), deposito_ids As List(Of Integer), sucursal_ids As List(Of Integer), conn As MySqlConnection) As List(Of producto_cantidad)
            ' Passing Nothing makes that parameter NULL, and the IS NULL branch then switches that
            ' filter off. Branches are reached through deposito and sector. For example, products
            ' {5, 7}, warehouses Nothing and branches {2} give the rows of products 5 and 7 in
            ' every warehouse whose sector belongs to branch 2.
            Return Consultar("WHERE (@p0 IS NULL OR FIND_IN_SET(producto_id, @p0)) AND (@p1 IS NULL OR FIND_IN_SET(deposito_id, @p1)) " &
                             "AND (@p2 IS NULL OR deposito_id IN (SELECT d.id FROM deposito d JOIN sector s ON s.id = d.sector_id WHERE FIND_IN_SET(s.sucursal_id, @p2))) " &
                             "ORDER BY producto_id, deposito_id", conn,
                             If(producto_ids Is Nothing, Nothing, ClsBaseDatos.Ids(producto_ids)), If(deposito_ids Is Nothing, Nothing, ClsBaseDatos.Ids(deposito_ids)),
                             If(sucursal_ids Is Nothing, Nothing, ClsBaseDatos.Ids(sucursal_ids)))
        End Function

        ''' <summary>
        ''' The stock in those warehouses (Nothing: all) of the products that match the filters:
        ''' texts that the description, bar code, tags, details, SEO title and SEO description hold,
        ''' the brand, rubro and parent product ids, the product ids given, the flags (only active, BBB,
        ''' new, featured, stock per item) and, with soloConStock, a quantity above 0. An empty text,
        ''' a 0 id, Nothing or False leaves that filter off.
        ''' </summary>
        Public Shared Function FillListByFilter(descripcion As String, cod_bar As String, tags As String, marca_id As Integer, detalles As String,
                                                soloActivos As Boolean, soloBBB As Boolean, soloNovedades As Boolean, rubro_id As Integer,
                                                soloDestacados As Boolean, soloProductoStk As Boolean, seo_titulo As String, producto_ids As List(Of Integer),
                                                seo_descripcion As String, padre_producto_id As Integer, deposito_ids As List(Of Integer), soloConStock As Boolean) As List(Of producto_cantidad)
            ' A boolean set to False makes its test true, so the flag filter is off; True requires
            ' the column to be 1. With soloActivos False, inactive products are included too. The
            ' code text matches exactly, while the other texts match as substrings. The array
            ' passed becomes the ParamArray itself, so its 17 values fill @p0 to @p16 in order.
            ' For example, descripcion "agua", warehouses {3} and soloConStock True give the rows
            ' in warehouse 3 with cantidad above 0 of products whose description contains "agua".
            ' The session's connection is always used.
            Return Consultar("WHERE producto_id IN (SELECT p.id FROM producto p WHERE (@p0 = '' OR p.descripcion LIKE CONCAT('%', @p0, '%')) " &
                             "AND (@p1 = '' OR p.cod_bar = @p1) AND (@p2 = '' OR p.tags LIKE CONCAT('%', @p2, '%')) AND (@p3 = 0 OR p.marca_id = @p3) " &
                             "AND (@p4 = '' OR p.detalles LIKE CONCAT('%', @p4, '%')) AND (@p5 = 0 OR p.activo = 1) AND (@p6 = 0 OR p.es_bbb = 1) " &
                             "AND (@p7 = 0 OR p.es_novedad = 1) AND (@p8 = 0 OR p.rubro_id = @p8) AND (@p9 = 0 OR p.es_destacado = 1) " &
                             "AND (@p10 = 0 OR p.es_producto_stk = 1) AND (@p11 = '' OR p.seo_titulo LIKE CONCAT('%', @p11, '%')) " &
                             "AND (@p12 IS NULL OR FIND_IN_SET(p.id, @p12)) AND (@p13 = '' OR p.seo_descripcion LIKE CONCAT('%', @p13, '%')) " &
                             "AND (@p14 = 0 OR p.padre_producto_id = @p14)) " &
                             "AND (@p15 IS NULL OR FIND_IN_SET(deposito_id, @p15)) AND (@p16 = 0 OR cantidad > 0) ORDER BY producto_id, deposito_id", ClsVariablesSesion.Instancia.getConn,
                             New Object() {If(descripcion, ""), If(cod_bar, ""), If(tags, ""), marca_id, If(detalles, ""), soloActivos, soloBBB, soloNovedades, rubro_id,
                                       soloDestacados, soloProductoStk, If(seo_titulo, ""), If(producto_ids Is Nothing, Nothing, ClsBaseDatos.Ids(producto_ids)),
                                       If(seo_descripcion, ""), padre_producto_id, If(deposito_ids Is Nothing, Nothing, ClsBaseDatos.Ids(deposito_ids)), soloConStock})
        End Function

        ''' <summary>Reads the stock of the product in the warehouse; with no row it is 0.</summary>
        Public Sub FillByProductoDeposito(producto_id As Integer, deposito_id As Integer, conn As MySqlConnection)
            ' Fields are reset first so that, when no row matches, the object holds the requested
            ' product and warehouse with id 0 and quantity 0, not values from an earlier read.
            Me.id = 0
            Me.producto_id = producto_id
            Me.deposito_id = deposito_id
            Me.cantidad = 0
            ' When a row matches, Cargar overwrites all four fields.
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM producto_cantidad WHERE producto_id = @p0 AND deposito_id = @p1", conn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, producto_id, deposito_id)
        End Sub

        Private _Producto As producto
        Public Property Producto As producto
            Get
                ' The cached product is read again whenever its id no longer equals producto_id.
                ' An id of 0 gives an empty product without a query.
                If _Producto Is Nothing OrElse _Producto.id <> producto_id Then
                    _Producto = New producto With {.id = producto_id}
                    If producto_id > 0 Then _Producto.Refresh()
                End If
                Return _Producto
            End Get
            Set(value As producto)
                ' If the object set here has an id other than producto_id, the next read replaces
                ' it.
                _Producto = value
            End Set
        End Property

        Private _Deposito As deposito
        Public ReadOnly Property Deposito As deposito
            Get
                ' The warehouse is cached and read again in the same way as the product above.
                If _Deposito Is Nothing OrElse _Deposito.id <> deposito_id Then
                    _Deposito = New deposito With {.id = deposito_id}
                    If deposito_id > 0 Then _Deposito.Refresh()
                End If
                Return _Deposito
            End Get
        End Property
    End Class
End Namespace
