' Message echoed in a post-message reply, with its attachments held as an array.
Namespace modWebServices.SlackApi
Public Class Message
    Property text As String
    Property username As String
    Property bot_id As String
    Property attachments As Attachment()
    Property type As String
    Property subtype As String
    Property ts As String
End Class
End Namespace
