' Holds any warning strings Slack returns alongside a reply.
Namespace modWebServices.SlackApi
Public Class ResponseMetadata
    Property warnings As String()
End Class
End Namespace
