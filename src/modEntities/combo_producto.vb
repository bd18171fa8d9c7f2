Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A product of a combo and how many of it the combo takes.</summary>
    Public Class combo_producto
        Public Property id As Integer
        Public Property combo_id As Integer
        Public Property producto_id As Integer
        ''' <summary>
        ''' How many of this product one combo takes, kept as Decimal so fractional quantities stay
        ''' exact.
        ''' </summary>
        Public Property cantidad As Decimal
        ''' <summary>A quantity chosen or counted while working with the combo (not stored).</summary>
        Public Property v_CantidadSeleccionada As Decimal

        ''' <summary>
        ''' The combo's products, ordered by id. v_CantidadSeleccionada is not read, so each one
        ''' starts at 0.
        ''' </summary>
        Public Shared Function FillListByCombo(combo_id As Integer, conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of combo_producto)
            Return ClsBaseDatos.Lista(Of combo_producto)("SELECT id, combo_id, producto_id, cantidad FROM combo_producto WHERE combo_id = @p0 ORDER BY id", conn, trn,
                                                        Sub(o, dr)
                                                            o.id = CInt(dr("id"))
                                                            o.combo_id = CInt(dr("combo_id"))
                                                            o.producto_id = CInt(dr("producto_id"))
                                                            o.cantidad = CDec(dr("cantidad"))
                                                        End Sub, combo_id)
        End Function

        Private _Producto As producto
        Public ReadOnly Property Producto As producto
            Get
                ' Rebuilt when producto_id no longer matches the cached product. With producto_id
                ' 0 an empty producto comes back without a read; otherwise Refresh loads it on the
                ' session's connection and transaction.
                If _Producto Is Nothing OrElse _Producto.id <> producto_id Then
                    _Producto = New producto With {.id = producto_id}
                    If producto_id > 0 Then _Producto.Refresh()
                End If
                Return _Producto
            End Get
        End Property
    End Class
End Namespace
