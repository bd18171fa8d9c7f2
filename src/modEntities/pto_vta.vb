Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' A point of sale (till) of a branch: the prefix (vNro) of the numbers of its vouchers. Its extra
    ''' value COMPROBANTE says which vouchers it makes (COBRANZA: receipts); its ids in Mercado Pago are
    ''' the extra values pos_id (the till's numeric id there) and external_pos_id (the id that the ERP
    ''' gave it there).
    ''' </summary>
    Public Class pto_vta
        Inherits ClsAdicionales
        Public Property sucursal_id As Integer
        ''' <summary>The number of the point of sale (column nro): "0001" or 1.</summary>
        Public Property nro As String = ""
        Public Property descripcion As String = ""
        Public Property orden As Integer
        Public Property conciliado As Boolean
        ''' <summary>It prints on a fiscal printer (column es_fiscal).</summary>
        Public Property vEsFiscal As Boolean
        ''' <summary>Its vouchers are authorised by the tax office's web service (column fe_webservice).</summary>
        Public Property v_FEWebService As Boolean
        ''' <summary>The branch of the till: the session's branch, whose tills the ERP works with.</summary>
        Public Property Sucursal As sucursal = ClsVariablesSesion.Instancia.Sucursal

        Private Const COLUMNAS As String = "id, sucursal_id, nro, descripcion, orden, conciliado, es_fiscal, fe_webservice"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            sucursal_id = CInt(dr("sucursal_id"))
            nro = CStr(dr("nro"))
            descripcion = CStr(dr("descripcion"))
            orden = CInt(dr("orden"))
            conciliado = CBool(dr("conciliado"))
            vEsFiscal = CBool(dr("es_fiscal"))
            v_FEWebService = CBool(dr("fe_webservice"))
        End Sub

        ''' <summary>The point of sale of that id, or Nothing.</summary>
        Public Shared Function FillById(id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As pto_vta
            Return ClsBaseDatos.Lista(Of pto_vta)("SELECT " & COLUMNAS & " FROM pto_vta WHERE id = @p0", conn, trn, Sub(o, dr) o.Cargar(dr), id).FirstOrDefault
        End Function

        ''' <summary>The points of sale of the branch.</summary>
        Public Shared Function FillListBySucursal(sucursal_id As Integer, conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of pto_vta)
            Return ClsBaseDatos.Lista(Of pto_vta)("SELECT " & COLUMNAS & " FROM pto_vta WHERE sucursal_id = @p0 ORDER BY orden, id", conn, trn, Sub(o, dr) o.Cargar(dr), sucursal_id)
        End Function

        ''' <summary>The prefix of the numbers, as printed on the vouchers: "0003".</summary>
        Public ReadOnly Property vNro As String
            Get
                Return CInt(Val(nro)).ToString("0000")
            End Get
        End Property

        Public ReadOnly Property vDescripcionNro As String
            Get
                Return String.Format("{0} - {1}", vNro, descripcion)
            End Get
        End Property

        Public ReadOnly Property vPosIdAdic As Integer
            Get
                Return CInt(Val(getAdicional("pos_id")))
            End Get
        End Property

        Public ReadOnly Property vExternalPosIdAdic As String
            Get
                Return getAdicional("external_pos_id")
            End Get
        End Property

        ''' <summary>The id of the till's Clover terminal at PagoTIC (its payments carry it as merchant_id).</summary>
        Public Property vAdicPagoticCloverId As String
            Get
                Return getAdicional("PAGOTIC_CLOVER_ID")
            End Get
            Set(value As String)
                setAdicional("PAGOTIC_CLOVER_ID", value)
            End Set
        End Property

        Public Sub Update(conn As MySqlConnection, trn As MySqlTransaction)
            ClsBaseDatos.Ejecutar("UPDATE pto_vta SET sucursal_id = @p0, nro = @p1, descripcion = @p2, orden = @p3, conciliado = @p4, es_fiscal = @p5, fe_webservice = @p6 WHERE id = @p7",
                                  conn, trn, sucursal_id, nro, descripcion, orden, conciliado, vEsFiscal, v_FEWebService, id)
            GuardarAdicionales(conn, trn)
        End Sub
    End Class
End Namespace
