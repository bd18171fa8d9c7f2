Namespace modEntities
    ''' <summary>A line of a receipt: the invoice (comprobante) paid, the amount and the account it goes to.</summary>
    Public Class recibo_linea
        Public Property id As Integer
        Public Property factura_id As Integer
        Public Property comprobante As String = ""
        Public Property descripcion As String = ""
        Public Property importe As Decimal
        Public Property cuenta_id As Integer
        Public Property moneda_id As Integer
        Public Property vencimiento As DateTime = CDate(dbCOLUMNS.getDefaultValue(GetType(DateTime)))
        Public Property Recibo As recibo
    End Class
End Namespace
