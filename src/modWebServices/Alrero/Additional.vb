' Plain data holder for a delivery-style record. Each property is bound by JsonProperty to an
' upper-case JSON key, so Newtonsoft reads and writes those keys instead of the property names.
' Addresses, coordinates and the amount are all kept as strings.
Imports Newtonsoft.Json

Namespace modWebServices.Alrero
Public Class Additional
    <JsonProperty("NAME")>
    Public Property Name As String
    <JsonProperty("TELEPHONE")>
    Public Property Telephone As String
    <JsonProperty("MAIL")>
    Public Property Mail As String
    <JsonProperty("ADDRESS")>
    Public Property Address As String
    <JsonProperty("ZONE_CODE")>
    Public Property ZoneCode As String
    <JsonProperty("LATITUDE")>
    Public Property Latitude As String
    <JsonProperty("LONGITUDE")>
    Public Property Longitude As String
    <JsonProperty("PAYMENT_METHOD")>
    Public Property PaymentMethod As String
    <JsonProperty("AMOUNT")>
    Public Property Amount As String
    <JsonProperty("VOUCHER")>
    Public Property Voucher As String
    <JsonProperty("PICKUP")>
    Public Property Pickup As String
    <JsonProperty("OBSERVATION")>
    Public Property Observation As String

    ''' <summary>
    ''' Unlike the upper-case keys above, these three use "CODE" and the lower-case keys
    ''' "visited_lat" and "visited_lng".
    ''' </summary>
    <JsonProperty("CODE")>
    Public Property Code As String
    <JsonProperty("visited_lat")>
    Public Property Visited_lat As String
    <JsonProperty("visited_lng")>
    Public Property Visited_lng As String

End Class
End Namespace
