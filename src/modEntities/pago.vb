Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' A payment of an invoice or a receipt, in one payment form. A payment made through a payment
    ''' platform keeps the platform's reply (response, JSON); a card payment has its PagoTarjeta, a
    ''' payment on account its PagoCtaCte.
    ''' </summary>
    Public Class pago
        Inherits ClsAdicionales
        Public Property factura_id As Integer
        Public Property recibo_id As Integer
        Public Property forma_pago_id As Integer
        Public Property importe As Decimal
        Public Property proceso_id As Integer
        Public Property response As String = ""
        ''' <summary>Pesos per unit of the payment's currency (1 for pesos).</summary>
        Public Property cotizacion As Decimal = 1
        ''' <summary>The platform's record of a payment made through it.</summary>
        Public Property PagoDigital As pago_digital

        Private Const COLUMNAS As String = "id, factura_id, recibo_id, forma_pago_id, importe, proceso_id, response, cotizacion"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            factura_id = CInt(dr("factura_id"))
            recibo_id = CInt(dr("recibo_id"))
            forma_pago_id = CInt(dr("forma_pago_id"))
            importe = CDec(dr("importe"))
            proceso_id = CInt(dr("proceso_id"))
            response = CStr(dr("response"))
            cotizacion = CDec(dr("cotizacion"))
        End Sub

        ''' <summary>The payment of that id, or Nothing.</summary>
        Public Shared Function FillById(id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As pago
            Return ClsBaseDatos.Lista(Of pago)("SELECT " & COLUMNAS & " FROM pago WHERE id = @p0", conn, trn, Sub(o, dr) o.Cargar(dr), id).FirstOrDefault
        End Function

        Public Shared Function FillListByFacturaIds(factura_ids As List(Of Integer), conn As MySqlConnection) As List(Of pago)
            Return ClsBaseDatos.Lista(Of pago)("SELECT " & COLUMNAS & " FROM pago WHERE FIND_IN_SET(factura_id, @p0) ORDER BY id", conn, ClsVariablesSesion.Instancia.getTrn,
                                               Sub(o, dr) o.Cargar(dr), ClsBaseDatos.Ids(factura_ids))
        End Function

        Private _Factura As factura
        Public ReadOnly Property Factura As factura
            Get
                If _Factura Is Nothing OrElse _Factura.id <> factura_id Then
                    _Factura = New factura With {.id = factura_id}
                    If factura_id > 0 Then _Factura.Refresh()
                End If
                Return _Factura
            End Get
        End Property

        Private _Recibo As recibo
        ''' <summary>The receipt that the payment belongs to: the one the caller sets, else the one of recibo_id.</summary>
        Public Property Recibo As recibo
            Get
                If _Recibo Is Nothing AndAlso recibo_id > 0 Then
                    _Recibo = recibo.FillById(recibo_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _Recibo
            End Get
            Set(value As recibo)
                _Recibo = value
            End Set
        End Property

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

        Public ReadOnly Property Forma_pago As forma_pago
            Get
                Return If(ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = forma_pago_id), New forma_pago)
            End Get
        End Property

        Private _PagoTarjeta As PagoTarjeta
        ''' <summary>The card data of the payment; a new one (id 0) where it has none.</summary>
        Public ReadOnly Property PagoTarjeta As PagoTarjeta
            Get
                If _PagoTarjeta Is Nothing Then _PagoTarjeta = modEntities.PagoTarjeta.FillByPago(id, ClsVariablesSesion.Instancia.getConn)
                Return _PagoTarjeta
            End Get
        End Property

        Private _PagoCtaCte As PagoCtaCte
        ''' <summary>The account data of the payment (its due date); a new one (id 0) where it has none.</summary>
        Public ReadOnly Property PagoCtaCte As PagoCtaCte
            Get
                If _PagoCtaCte Is Nothing Then _PagoCtaCte = modEntities.PagoCtaCte.FillByPago(id, ClsVariablesSesion.Instancia.getConn)
                Return _PagoCtaCte
            End Get
        End Property
    End Class
End Namespace
