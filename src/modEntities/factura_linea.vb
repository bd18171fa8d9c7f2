Namespace modEntities
    ''' <summary>A line of an invoice: what was sold, how many and at what unit price.</summary>
    Public Class factura_linea
        Public Property id As Integer
        Public Property factura_id As Integer
        Public Property descripcion As String = ""
        Public Property cantidad As Decimal
        Public Property precio_unitario As Decimal

        ''' <summary>
        ''' The amount of the line, exact with no rounding: 2.5 units at 120.40 give 301.000. The
        ''' invoice's total is the sum of these over its lines.
        ''' </summary>
        Public ReadOnly Property v_Subtotal As Decimal
            Get
                Return cantidad * precio_unitario
            End Get
        End Property

        ''' <summary>The lines of the invoice, in their order.</summary>
        Public Shared Function FillListByFactura(factura_id As Integer, conn As MySql.Data.MySqlClient.MySqlConnection, trn As MySql.Data.MySqlClient.MySqlTransaction) As List(Of factura_linea)
            ' Returns the lines of one invoice, ordered by id. The invoice's lst_FacturaLinea
            ' getter calls this with its own id on the session's connection and transaction.
            ' factura_id is bound as @p0.
            Return ClsBaseDatos.Lista(Of factura_linea)("SELECT id, factura_id, descripcion, cantidad, precio_unitario FROM factura_linea WHERE factura_id = @p0 ORDER BY id", conn, trn,
                                                        Sub(o, dr)
                                                            ' Each row's columns are copied onto a new line
                                                            ' object by name.
                                                            o.id = CInt(dr("id"))
                                                            o.factura_id = CInt(dr("factura_id"))
                                                            o.descripcion = CStr(dr("descripcion"))
                                                            o.cantidad = CDec(dr("cantidad"))
                                                            o.precio_unitario = CDec(dr("precio_unitario"))
                                                        End Sub, factura_id)
        End Function
    End Class
End Namespace
