' Phone number parts typed as Object, so each accepts a number, a string or null.
Imports Newtonsoft.Json

Namespace modWebServices
Public Class Phone
    <JsonProperty("area_code")>
    Public Property AreaCode As Object

    <JsonProperty("extension")>
    Public Property Extension As Object

    <JsonProperty("number")>
    Public Property Number As Object
End Class
End Namespace
