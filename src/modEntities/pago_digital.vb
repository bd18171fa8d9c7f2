Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' The data of a payment (pago) made through a payment platform: its coupon (the platform's
    ''' payment id), gross amount, fee, date and the platform's answer as JSON.
    ''' </summary>
    Public Class pago_digital
        Public Property id As Integer
        Public Property pago_id As Integer
        Public Property importe_bruto As Decimal
        Public Property importe_comision As Decimal
        Public Property fecha_pago As Date
        Public Property nro_cupon As String = ""
        Public Property json As String = ""

        Private Const COLUMNAS As String = "id, pago_id, importe_bruto, importe_comision, fecha_pago, nro_cupon, json"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            pago_id = CInt(dr("pago_id"))
            importe_bruto = CDec(dr("importe_bruto"))
            importe_comision = CDec(dr("importe_comision"))
            fecha_pago = CDate(dr("fecha_pago"))
            nro_cupon = CStr(dr("nro_cupon"))
            json = CStr(dr("json"))
        End Sub

        ''' <summary>The platform payments of that coupon: more than none means the payment is already linked to a document.</summary>
        Public Shared Function FillListByNroCupon(nro_cupon As String, conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of pago_digital)
            Return ClsBaseDatos.Lista(Of pago_digital)("SELECT " & COLUMNAS & " FROM pago_digital WHERE nro_cupon = @p0 ORDER BY id", conn, trn, Sub(o, dr) o.Cargar(dr), nro_cupon)
        End Function

        Private _Pago As pago
        ''' <summary>The payment of the document (invoice or receipt) that it belongs to.</summary>
        Public ReadOnly Property Pago As pago
            Get
                If _Pago Is Nothing OrElse _Pago.id <> pago_id Then
                    _Pago = pago.FillById(pago_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _Pago
            End Get
        End Property
    End Class
End Namespace
