Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A payment of an invoice or of a receipt; one paid through a platform has its pago_digital.</summary>
    Public Class pago
        Public Property id As Integer
        Public Property factura_id As Integer
        Public Property recibo_id As Integer
        ''' <summary>The amount, in the payment's currency.</summary>
        Public Property importe As Decimal
        ''' <summary>Pesos per unit of the payment's currency (1 for pesos).</summary>
        Public Property cotizacion As Decimal = 1
        Public Property PagoDigital As pago_digital

        Private Const COLUMNAS As String = "id, factura_id, recibo_id, importe, cotizacion"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            factura_id = CInt(dr("factura_id"))
            recibo_id = CInt(dr("recibo_id"))
            importe = CDec(dr("importe"))
            cotizacion = CDec(dr("cotizacion"))
        End Sub

        ''' <summary>The payment of that id, or Nothing.</summary>
        Public Shared Function FillById(id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As pago
            Return ClsBaseDatos.Lista(Of pago)("SELECT " & COLUMNAS & " FROM pago WHERE id = @p0", conn, trn, Sub(o, dr) o.Cargar(dr), id).FirstOrDefault
        End Function

        ''' <summary>The amount in pesos.</summary>
        Public ReadOnly Property vImportePeso As Decimal
            Get
                Return importe * cotizacion
            End Get
        End Property

        ''' <summary>A copy of the payment (same document, currency and data), to be changed and added as another payment.</summary>
        Public Function Clone() As pago
            Return CType(MemberwiseClone(), pago)
        End Function

        Private _Factura As factura
        Public ReadOnly Property Factura As factura
            Get
                If _Factura Is Nothing OrElse _Factura.id <> factura_id Then
                    _Factura = factura.FillById(factura_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _Factura
            End Get
        End Property

        Private _Recibo As recibo
        Public ReadOnly Property Recibo As recibo
            Get
                If _Recibo Is Nothing OrElse _Recibo.id <> recibo_id Then
                    _Recibo = recibo.FillById(recibo_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _Recibo
            End Get
        End Property
    End Class
End Namespace
