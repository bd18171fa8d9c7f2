' One redemption as listed in ObtenerCanjesResponse.Data. services_id and cobranza_status are
' Object, so Newtonsoft keeps whatever JSON value arrives, while the dates parse into Date.
Namespace tienda_de_puntos_json
''' <summary>
''' Canje Item
''' </summary>
Public Class CanjeItem
    Public Property id As String
    Public Property name As String

    Public Property last_name As String
    Public Property email As String
    Public Property amount As Double
    Public Property external_id As Long
    Public Property services_id As Object
    Public Property cobranza_status As Object
    Public Property redemption_status As Integer
    Public Property used_at As Date
    Public Property created_at As Date
    Public Property item As Item
    Public Property client As ClientInfo

End Class
End Namespace
