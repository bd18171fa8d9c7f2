' Target for deserializing the post-message reply. The JSON key "error" is mapped onto
' error_response, which avoids the Visual Basic keyword.
Imports Newtonsoft.Json

Namespace modWebServices.SlackApi
Public Class ChatPostMessageResponse
    Property ok As Boolean
    Property warning As String
    Property channel As String
    Property ts As String
    Property message As Message
    <JsonProperty("error")>
    Property error_response As String
    Property response_metadata As ResponseMetadata
End Class
End Namespace
