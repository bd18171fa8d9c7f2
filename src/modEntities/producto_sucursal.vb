Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>The settings of a product in one branch: the most that one sale may take, and the stock kept back from the web store.</summary>
    Public Class producto_sucursal
        Public Property id As Integer
        Public Property producto_id As Integer
        Public Property sucursal_id As Integer
        ''' <summary>
        ''' The most that one sale may take of the product in this branch; it is a Decimal, so
        ''' fractional quantities fit.
        ''' </summary>
        Public Property cantidad_limite As Decimal
        ''' <summary>
        ''' The stock of this branch that is held back from the web store.
        ''' </summary>
        Public Property stock_reserva As Decimal

        ''' <summary>
        ''' Returns every branch setting of one product, in id order, on the given connection; trn
        ''' is optional and is passed on as is.
        ''' </summary>
        Public Shared Function FillListByProducto(producto_id As Integer, conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of producto_sucursal)
            ' There is one object per branch row, and the mapper sets all five properties from the
            ' columns of that row.
            Return ClsBaseDatos.Lista(Of producto_sucursal)("SELECT id, producto_id, sucursal_id, cantidad_limite, stock_reserva FROM producto_sucursal WHERE producto_id = @p0 ORDER BY id", conn, trn,
                                                           Sub(o, dr)
                                                               o.id = CInt(dr("id"))
                                                               o.producto_id = CInt(dr("producto_id"))
                                                               o.sucursal_id = CInt(dr("sucursal_id"))
                                                               o.cantidad_limite = CDec(dr("cantidad_limite"))
                                                               o.stock_reserva = CDec(dr("stock_reserva"))
                                                           End Sub, producto_id)
        End Function
    End Class
End Namespace
