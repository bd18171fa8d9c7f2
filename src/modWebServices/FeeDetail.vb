' One fee entry from JSON: its amount, who pays it, and its type string.
Imports Newtonsoft.Json

Namespace modWebServices
Public Class FeeDetail
    <JsonProperty("amount")>
    Public Property Amount As Double

    <JsonProperty("fee_payer")>
    Public Property FeePayer As String

    <JsonProperty("type")>
    Public Property Type As String
End Class
End Namespace
