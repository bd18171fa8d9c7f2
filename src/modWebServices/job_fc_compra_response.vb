' Holds a job's id, status, message and timestamps from the service, with result carrying the
' parsed purchase invoice.
Namespace modWebServices
Public Class job_fc_compra_response
    Public Property job_id As String
    Public Property status As String
    Public Property message As String
    Public Property result As fc_compra_json
    Public Property created_at As String
    Public Property updated_at As String
    Public Property auto_deleted As Boolean
End Class
End Namespace
