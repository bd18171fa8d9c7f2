Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>The account data of a payment: the date it falls due.</summary>
    Public Class PagoCtaCte
        Public Property id As Integer
        Public Property pago_id As Integer
        Public Property vencimiento As DateTime = CDate(dbCOLUMNS.getDefaultValue(GetType(DateTime)))

        ''' <summary>The account data of the payment, or a new one for it (id 0).</summary>
        Public Shared Function FillByPago(pago_id As Integer, conn As MySqlConnection) As PagoCtaCte
            Dim o As New PagoCtaCte With {.pago_id = pago_id}
            ClsBaseDatos.Leer("SELECT id, vencimiento FROM PagoCtaCte WHERE pago_id = @p0 ORDER BY id LIMIT 1", conn, ClsVariablesSesion.Instancia.getTrn,
                              Sub(dr)
                                  o.id = CInt(dr("id"))
                                  o.vencimiento = CDate(dr("vencimiento"))
                              End Sub, pago_id)
            Return o
        End Function
    End Class
End Namespace
