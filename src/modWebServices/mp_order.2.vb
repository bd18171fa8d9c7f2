' Describes the JSON body of an in-store order: reference, title, callback address, totals, line
' items and sponsor, all serialized by Newtonsoft.Json under these exact property names.
Imports Newtonsoft.Json

Namespace modWebServices
Public Class mp_order

    Public Property external_reference As String
    Public Property title As String
    Public Property notification_url As String
    Public Property total_amount As Decimal 'qr dinamico
    ''' <summary>
    ''' Stays Nothing unless assigned, and each Item's total_amount is set separately rather than
    ''' computed from unit_price and quantity.
    ''' </summary>
    Public Property items As List(Of Item)
    Public Property sponsor As Sponsor_
    Public Property description As String

    Public Class CashOut
        Public Property amount As Decimal
    End Class

    Public Class Item
        Public Property sku_number As String
        Public Property category As String
        Public Property title As String
        Public Property description As String
        Public Property unit_price As Decimal
        Public Property quantity As Integer
        Public Property unit_measure As String
        Public Property total_amount As Decimal
    End Class

    Public Class Sponsor_
        Public Property id As Integer

    End Class

    Public Class Taxis
        Public Property value As Decimal
        Public Property type As String
    End Class

End Class
End Namespace
