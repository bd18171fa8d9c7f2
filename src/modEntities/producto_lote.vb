Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A lot of a product, with its expiry date.</summary>
    Public Class producto_lote
        Public Property id As Integer
        Public Property producto_id As Integer
        ''' <summary>
        ''' Until a row is read, vencimiento holds 1900-01-01 rather than DateTime's minimum value.
        ''' </summary>
        Public Property vencimiento As DateTime = New DateTime(1900, 1, 1)

        Public Shared Function FillListByProducto(producto_id As Integer, conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of producto_lote)
            ' Lots come back earliest expiry first, and lots with the same date come back in id
            ' order, so the list order is the same on every call; @p0 takes producto_id, the last
            ' argument.
            Return ClsBaseDatos.Lista(Of producto_lote)("SELECT id, producto_id, vencimiento FROM producto_lote WHERE producto_id = @p0 ORDER BY vencimiento, id", conn, trn,
                                                       Sub(o, dr)
                                                           o.id = CInt(dr("id"))
                                                           o.producto_id = CInt(dr("producto_id"))
                                                           o.vencimiento = CDate(dr("vencimiento"))
                                                       End Sub, producto_id)
        End Function
    End Class
End Namespace
