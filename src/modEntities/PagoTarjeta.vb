Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>The card data of a payment: the card (tarjeta_banco), its dates and the batch (lote) it is settled in.</summary>
    Public Class PagoTarjeta
        ''' <summary>
        ''' Stays 0 until Insert stores the id of the new row or FillByPago reads it from an
        ''' existing row.
        ''' </summary>
        Public Property id As Integer
        Public Property pago_id As Integer
        ''' <summary>
        ''' Both dates start at the value that dbCOLUMNS.getDefaultValue gives for DateTime, so a
        ''' new record carries that value until a row is read or the date is set.
        ''' </summary>
        Public Property fecha As DateTime = CDate(dbCOLUMNS.getDefaultValue(GetType(DateTime)))
        Public Property vencimiento As DateTime = CDate(dbCOLUMNS.getDefaultValue(GetType(DateTime)))
        Public Property tarjeta_banco_id As Integer
        Public Property lote_id As Integer

        ''' <summary>The card data of the payment, or a new one for it (id 0).</summary>
        Public Shared Function FillByPago(pago_id As Integer, conn As MySqlConnection) As PagoTarjeta
            ' pago_id is set before the read, so when the payment has no card row the result still
            ' belongs to that payment, with id 0.
            Dim o As New PagoTarjeta With {.pago_id = pago_id}
            ' With several rows for one payment, ORDER BY id LIMIT 1 takes the lowest id. The
            ' connection is the caller's, but the transaction is the session's.
            ClsBaseDatos.Leer("SELECT id, pago_id, fecha, vencimiento, tarjeta_banco_id, lote_id FROM PagoTarjeta WHERE pago_id = @p0 ORDER BY id LIMIT 1",
                              conn, ClsVariablesSesion.Instancia.getTrn,
                              Sub(dr)
                                  o.id = CInt(dr("id"))
                                  o.fecha = CDate(dr("fecha"))
                                  o.vencimiento = CDate(dr("vencimiento"))
                                  o.tarjeta_banco_id = CInt(dr("tarjeta_banco_id"))
                                  o.lote_id = CInt(dr("lote_id"))
                              End Sub, pago_id)
            Return o
        End Function

        Public Function Insert(conn As MySqlConnection, trn As MySqlTransaction) As Integer
            ' The values bind to @p0..@p4 in the order listed, which must match the column list.
            ' Ejecutar returns LastInsertedId, so the object now points at its new row.
            id = ClsBaseDatos.Ejecutar("INSERT INTO PagoTarjeta (pago_id, fecha, vencimiento, tarjeta_banco_id, lote_id) VALUES (@p0, @p1, @p2, @p3, @p4)",
                                       conn, trn, pago_id, fecha, vencimiento, tarjeta_banco_id, lote_id)
            Return id
        End Function
    End Class
End Namespace
