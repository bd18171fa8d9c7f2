Namespace modEntities
    ''' <summary>
    ''' The stock of a product in a warehouse as the sync sends it, taken from a producto_cantidad
    ''' or a producto_stk row (not stored).
    ''' </summary>
    Public Class npProductoExistencia
        Public Property producto_id As Integer
        Public Property deposito_id As Integer
        Public Property cantidad As Decimal
        Public Property producto_stk_id As Integer
        Public Property ProductoStk As producto_stk
        Public Property ProductoCantidad As producto_cantidad

        ''' <summary>
        ''' Holds the product last read or set.
        ''' </summary>
        Private _Producto As producto
        Public Property Producto As producto
            Get
                ' The product is read again whenever producto_id no longer matches the one held.
                ' With id 0 there is no query, and the result is an empty product.
                If _Producto Is Nothing OrElse _Producto.id <> producto_id Then
                    _Producto = New producto With {.id = producto_id}
                    If producto_id > 0 Then _Producto.Refresh()
                End If
                Return _Producto
            End Get
            Set(value As producto)
                ' A product set here is kept only while its id equals producto_id. Otherwise the
                ' next read replaces it.
                _Producto = value
            End Set
        End Property

        Private _Deposito As deposito
        Public Property Deposito As deposito
            Get
                ' Same rule as Producto: the warehouse is reloaded when deposito_id changes. With
                ' id 0 the result is an empty warehouse and nothing is queried.
                If _Deposito Is Nothing OrElse _Deposito.id <> deposito_id Then
                    _Deposito = New deposito With {.id = deposito_id}
                    If deposito_id > 0 Then _Deposito.Refresh()
                End If
                Return _Deposito
            End Get
            Set(value As deposito)
                ' A warehouse set here is kept only while its id equals deposito_id.
                _Deposito = value
            End Set
        End Property
    End Class
End Namespace
