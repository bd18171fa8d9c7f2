' Slack attachment; the lower-case property names serve directly as JSON keys.
Namespace modWebServices.SlackApi
Public Class Attachment
    Public Property text As String
    Public Property id As Integer
    Public Property fallback As String
    Public Property pretext As String
End Class
End Namespace
