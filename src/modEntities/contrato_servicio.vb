Namespace modEntities
    ''' <summary>A service of a contract, with its amount per period.</summary>
    Public Class contrato_servicio
        Public Property id As Integer
        Public Property contrato_id As Integer
        Public Property descripcion As String = ""
        ''' <summary>
        ''' The amount per period; contrato.vTotalImporteContrato adds these over all the contract's
        ''' services.
        ''' </summary>
        Public Property importe As Decimal

        ''' <summary>
        ''' Unlike the other list readers, the transaction is a required argument here. The services
        ''' come ordered by id, each with all four columns filled.
        ''' </summary>
        Public Shared Function FillListByContrato(contrato_id As Integer, conn As MySql.Data.MySqlClient.MySqlConnection, trn As MySql.Data.MySqlClient.MySqlTransaction) As List(Of contrato_servicio)
            Return ClsBaseDatos.Lista(Of contrato_servicio)("SELECT id, contrato_id, descripcion, importe FROM contrato_servicio WHERE contrato_id = @p0 ORDER BY id", conn, trn,
                                                            Sub(o, dr)
                                                                o.id = CInt(dr("id"))
                                                                o.contrato_id = CInt(dr("contrato_id"))
                                                                o.descripcion = CStr(dr("descripcion"))
                                                                o.importe = CDec(dr("importe"))
                                                            End Sub, contrato_id)
        End Function
    End Class
End Namespace
