' Redemption details held inside ValidarCanjeResponse. Unlike CanjeItem, created_at and used_at
' stay strings, cobranza_status is an Integer and item uses ItemCanje.
Namespace tienda_de_puntos_json
''' <summary>
''' Datos del canje (compra de QR)
''' </summary>
Public Class DatosCanje

    Public Property id As Integer

    Public Property external_id As Long

    Public Property services_id As Object

    Public Property name As String

    Public Property email As String

    Public Property amount As Double

    Public Property redemption_status As Integer

    Public Property cobranza_status As Integer

    Public Property created_at As String

    Public Property used_at As String

    Public Property item As ItemCanje

End Class
End Namespace
