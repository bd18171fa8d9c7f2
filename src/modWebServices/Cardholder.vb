' The cardholder of a card: a name plus a nested Identification object.
Imports Newtonsoft.Json

Namespace modWebServices
Public Class Cardholder
    <JsonProperty("identification")>
    Public Property Identification As Identification

    <JsonProperty("name")>
    Public Property Name As String
End Class
End Namespace
