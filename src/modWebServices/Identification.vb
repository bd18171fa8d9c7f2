' Identification type and number; number binds to JSON by its own name.
Imports Newtonsoft.Json

Namespace modWebServices
Public Class Identification
    Public Property number As String

    <JsonProperty("type")>
    Public Property Type As String
End Class
End Namespace
