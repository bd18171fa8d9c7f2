Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' A product. A product with a padre_producto_id is a child (a variation or a fraction) of
    ''' that product; a product with a combo row is a combo of other products.
    ''' </summary>
    Public Class producto
        Inherits ClsAdicionales
        Public Property descripcion As String = ""
        Public Property detalles As String = ""
        Public Property cod_bar As String = ""
        Public Property seo_titulo As String = ""
        Public Property seo_descripcion As String = ""
        Public Property tags As String = ""
        ''' <summary>The sale price (column precio_vta).</summary>
        Public Property vPrecioVta As Decimal
        Public Property vEsBBB As Boolean
        Public Property vEsNOVEDAD As Boolean
        Public Property vEsDestacado As Boolean
        Public Property padre_producto_id As Integer
        Public Property marca_id As Integer
        Public Property rubro_id As Integer
        ''' <summary>The stock is kept per item (producto_stk) rather than per warehouse (producto_cantidad).</summary>
        Public Property es_producto_stk As Boolean
        ''' <summary>The units that one of it holds (column unidad_fraccion): a fraction's stock is its parent's times the parent's units over its own.</summary>
        Public Property vUnidadDeFraccion As Decimal = 1
        Public Property activo As Boolean = True

        Private Const COLUMNAS As String = "id, descripcion, detalles, cod_bar, seo_titulo, seo_descripcion, tags, precio_vta, es_bbb, es_novedad, es_destacado, " &
                                           "padre_producto_id, marca_id, rubro_id, es_producto_stk, unidad_fraccion, activo"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            descripcion = CStr(dr("descripcion"))
            detalles = CStr(dr("detalles"))
            cod_bar = CStr(dr("cod_bar"))
            seo_titulo = CStr(dr("seo_titulo"))
            seo_descripcion = CStr(dr("seo_descripcion"))
            tags = CStr(dr("tags"))
            vPrecioVta = CDec(dr("precio_vta"))
            vEsBBB = CBool(dr("es_bbb"))
            vEsNOVEDAD = CBool(dr("es_novedad"))
            vEsDestacado = CBool(dr("es_destacado"))
            padre_producto_id = CInt(dr("padre_producto_id"))
            marca_id = CInt(dr("marca_id"))
            rubro_id = CInt(dr("rubro_id"))
            es_producto_stk = CBool(dr("es_producto_stk"))
            vUnidadDeFraccion = CDec(dr("unidad_fraccion"))
            activo = CBool(dr("activo"))
            ' The lists hang on the row read: they are read again when next asked for.
            _lstProductoSucursal = Nothing
            _lstProductoLote = Nothing
            _lst_Foto = Nothing
            _lst_PropiedadProducto = Nothing
            _lst_HijoProducto = Nothing
            _Combo = Nothing
        End Sub

        Private Shared Function Consultar(condicion As String, conn As MySqlConnection, trn As MySqlTransaction, ParamArray valores() As Object) As List(Of producto)
            Return ClsBaseDatos.Lista(Of producto)("SELECT " & COLUMNAS & " FROM producto " & condicion, conn, trn, Sub(o, dr) o.Cargar(dr), valores)
        End Function

        ''' <summary>The products of the rubros given.</summary>
        Public Shared Function FillListByFilter(conn As MySqlConnection, rubro_ids As List(Of Integer)) As List(Of producto)
            Return Consultar("WHERE FIND_IN_SET(rubro_id, @p0) ORDER BY id", conn, Nothing, ClsBaseDatos.Ids(rubro_ids))
        End Function

        ''' <summary>The products of those web ids (extra value ID WEB).</summary>
        Public Shared Function FillListByWebIds(web_ids As List(Of Integer), conn As MySqlConnection, trn As MySqlTransaction) As List(Of producto)
            Return Consultar("p WHERE EXISTS (SELECT 1 FROM adicional a WHERE a.tabla = 'producto' AND a.registro_id = p.id AND a.clave = 'ID WEB' " &
                             "AND FIND_IN_SET(a.valor, @p0)) ORDER BY p.id", conn, trn, ClsBaseDatos.Ids(web_ids))
        End Function

        ''' <summary>Reads the row again, on the session's connection and transaction.</summary>
        Public Sub Refresh()
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM producto WHERE id = @p0", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, id)
        End Sub

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            ClsBaseDatos.Ejecutar("UPDATE producto SET descripcion = @p0, detalles = @p1, cod_bar = @p2, seo_titulo = @p3, seo_descripcion = @p4, tags = @p5, precio_vta = @p6, " &
                                  "es_bbb = @p7, es_novedad = @p8, es_destacado = @p9, padre_producto_id = @p10, marca_id = @p11, rubro_id = @p12, es_producto_stk = @p13, " &
                                  "unidad_fraccion = @p14, activo = @p15 WHERE id = @p16", conn, trn,
                                  descripcion, detalles, cod_bar, seo_titulo, seo_descripcion, tags, vPrecioVta, vEsBBB, vEsNOVEDAD, vEsDestacado,
                                  padre_producto_id, marca_id, rubro_id, es_producto_stk, vUnidadDeFraccion, activo, id)
            GuardarAdicionales(conn, trn)
        End Sub

        ''' <summary>The details as HTML: the text encoded, one line a paragraph break.</summary>
        Public ReadOnly Property vDetalleHtml As String
            Get
                Return System.Net.WebUtility.HtmlEncode(detalles).Replace(vbCrLf, vbLf).Replace(vbLf, "<br/>")
            End Get
        End Property

        Private _PadreProducto As producto
        ''' <summary>The product that this one is a child of (id 0 where it has none).</summary>
        Public ReadOnly Property PadreProducto As producto
            Get
                If _PadreProducto Is Nothing OrElse _PadreProducto.id <> padre_producto_id Then
                    _PadreProducto = New producto With {.id = padre_producto_id}
                    If padre_producto_id > 0 Then _PadreProducto.Refresh()
                End If
                Return _PadreProducto
            End Get
        End Property

        Private _MarKa As marca
        Public ReadOnly Property MarKa As marca
            Get
                If _MarKa Is Nothing OrElse _MarKa.id <> marca_id Then
                    _MarKa = New marca With {.id = marca_id}
                    If marca_id > 0 Then _MarKa.Refresh()
                End If
                Return _MarKa
            End Get
        End Property

        Public ReadOnly Property v_Marca As String
            Get
                Return MarKa.descripcion
            End Get
        End Property

        Private _Rubro As rubro
        Public ReadOnly Property Rubro As rubro
            Get
                If _Rubro Is Nothing OrElse _Rubro.id <> rubro_id Then
                    _Rubro = New rubro With {.id = rubro_id}
                    If rubro_id > 0 Then _Rubro.Refresh()
                End If
                Return _Rubro
            End Get
        End Property

        ''' <summary>The rubro with its parents, top first: "Almacen / Bebidas".</summary>
        Public ReadOnly Property StringRubro As String
            Get
                Return String.Join(" / ", Rubro.lstRubroYPadres.Select(Function(r) r.descripcion).Reverse)
            End Get
        End Property

        Private _lst_HijoProducto As List(Of producto)
        ''' <summary>The products whose parent is this one.</summary>
        Public ReadOnly Property lst_HijoProducto As List(Of producto)
            Get
                If _lst_HijoProducto Is Nothing Then
                    _lst_HijoProducto = If(id > 0, Consultar("WHERE padre_producto_id = @p0 ORDER BY id", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, id), New List(Of producto))
                End If
                Return _lst_HijoProducto
            End Get
        End Property

        Public ReadOnly Property vLstProductosHijosActivos As List(Of producto)
            Get
                Return lst_HijoProducto.FindAll(Function(x) x.activo)
            End Get
        End Property

        Private _lstProductoSucursal As List(Of producto_sucursal)
        ''' <summary>The product's settings in each branch.</summary>
        Public ReadOnly Property lstProductoSucursal As List(Of producto_sucursal)
            Get
                If _lstProductoSucursal Is Nothing Then _lstProductoSucursal = producto_sucursal.FillListByProducto(id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lstProductoSucursal
            End Get
        End Property

        ''' <summary>The product's settings in the session's branch (an empty row where it has none).</summary>
        Public ReadOnly Property vProductoSucursalActual As producto_sucursal
            Get
                Return If(lstProductoSucursal.Find(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id),
                          New producto_sucursal With {.producto_id = id, .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id})
            End Get
        End Property

        Private _lstProductoLote As List(Of producto_lote)
        ''' <summary>The product's lots, the first to expire first.</summary>
        Public ReadOnly Property lstProductoLote As List(Of producto_lote)
            Get
                If _lstProductoLote Is Nothing Then _lstProductoLote = producto_lote.FillListByProducto(id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lstProductoLote
            End Get
        End Property

        Private _Combo As combo
        ''' <summary>The combo that this product is (id 0 where it is none).</summary>
        Public ReadOnly Property Combo As combo
            Get
                If _Combo Is Nothing Then _Combo = combo.FillByProducto(id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _Combo
            End Get
        End Property

        Public ReadOnly Property v_EsCombo As Boolean
            Get
                Return Combo.id > 0
            End Get
        End Property

        Private _lst_Foto As List(Of foto)
        ''' <summary>The product's photos and files, in their order.</summary>
        Public ReadOnly Property lst_Foto As List(Of foto)
            Get
                If _lst_Foto Is Nothing Then _lst_Foto = foto.FillListByProducto(id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lst_Foto
            End Get
        End Property

        ''' <summary>The photos and files that the product shows: those not deleted in a screen (EstadoFila "D").</summary>
        Public ReadOnly Property vLstFotos As List(Of foto)
            Get
                Return lst_Foto.FindAll(Function(x) CStr(x.EstadoFila) <> "D")
            End Get
        End Property

        Private _lst_PropiedadProducto As List(Of propiedad_producto)
        ''' <summary>The product's properties and their values.</summary>
        Public ReadOnly Property lst_PropiedadProducto As List(Of propiedad_producto)
            Get
                If _lst_PropiedadProducto Is Nothing Then _lst_PropiedadProducto = propiedad_producto.FillListByProducto(id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lst_PropiedadProducto
            End Get
        End Property

        ''' <summary>The same web id as vIdWebAdic, under the name that the prices, stock and promotions read.</summary>
        Public Property id_web As Integer
            Get
                Return vIdWebAdic
            End Get
            Set(value As Integer)
                vIdWebAdic = value
            End Set
        End Property
    End Class
End Namespace
