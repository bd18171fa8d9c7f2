' An order reference read from JSON as an id string and a type.
Imports Newtonsoft.Json

Namespace modWebServices
Public Class Order
    <JsonProperty("id")>
    Public Property Id As String

    <JsonProperty("type")>
    Public Property Type As String
End Class
End Namespace
