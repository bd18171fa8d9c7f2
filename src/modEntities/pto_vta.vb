Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' A point of sale of a branch: the prefix (vNro) of the numbers of its vouchers. Its extra
    ''' value COMPROBANTE says which vouchers it makes (COBRANZA: receipts).
    ''' </summary>
    Public Class pto_vta
        Inherits ClsAdicionales
        Public Property sucursal_id As Integer
        ''' <summary>The prefix of the numbers: "0001".</summary>
        Public Property vNro As String = ""
        Public Property orden As Integer
        Public Property conciliado As Boolean
        ''' <summary>It prints on a fiscal printer (column es_fiscal).</summary>
        Public Property vEsFiscal As Boolean
        ''' <summary>Its vouchers are authorised by the tax office's web service (column fe_webservice).</summary>
        Public Property v_FEWebService As Boolean

        ''' <summary>The points of sale of the branch.</summary>
        Public Shared Function FillListBySucursal(sucursal_id As Integer, conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of pto_vta)
            Return ClsBaseDatos.Lista(Of pto_vta)("SELECT id, sucursal_id, nro, orden, conciliado, es_fiscal, fe_webservice FROM pto_vta WHERE sucursal_id = @p0 ORDER BY orden, id", conn, trn,
                                                  Sub(o, dr)
                                                      o.id = CInt(dr("id"))
                                                      o.sucursal_id = CInt(dr("sucursal_id"))
                                                      o.vNro = CStr(dr("nro"))
                                                      o.orden = CInt(dr("orden"))
                                                      o.conciliado = CBool(dr("conciliado"))
                                                      o.vEsFiscal = CBool(dr("es_fiscal"))
                                                      o.v_FEWebService = CBool(dr("fe_webservice"))
                                                  End Sub, sucursal_id)
        End Function
    End Class
End Namespace
