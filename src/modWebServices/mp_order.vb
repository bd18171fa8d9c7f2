' Describes the body of an in-store order: a header with totals, a notification address, line
' items and an optional sponsor. The nested classes are plain holders with no behaviour.
Namespace modWebServices
Public Class mp_order
    Public Property external_reference As String
    Public Property title As String
    Public Property notification_url As String
    ''' <summary>
    ''' Nothing here derives this from the items; callers must set it themselves.
    ''' </summary>
    Public Property total_amount As Decimal
    Public Property items As List(Of Item)
    Public Property sponsor As Sponsor_
    Public Property description As String

    Public Class CashOut
        Public Property amount As Decimal
    End Class

    Public Class Sponsor_
        Public Property id As Integer
    End Class

    Public Class Item
        Public Property sku_number As String
        Public Property category As String
        Public Property title As String
        Public Property description As String
        Public Property unit_price As Decimal
        Public Property quantity As Integer
        Public Property unit_measure As String
        ''' <summary>
        ''' Not computed from unit_price and quantity; for example, price 2.50 and quantity 4 only
        ''' total 10 if the caller sets it so.
        ''' </summary>
        Public Property total_amount As Decimal
    End Class

    Public Class Taxis
        Public Property value As Decimal
        Public Property type As String

    End Class


End Class
End Namespace
