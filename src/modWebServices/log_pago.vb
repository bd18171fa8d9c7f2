' Plain data record for one payment log entry, holding a timestamp, text fields and two optional
' numeric fields.
Namespace modWebServices
Public Class log_pago
    Public Property id As Long
    Public Property fecha As DateTime
    Public Property nivel As String
    Public Property origen As String
    Public Property evento As String
    ''' <summary>
    ''' This is nullable, so an entry can have no notification id; http_status below is nullable in
    ''' the same way.
    ''' </summary>
    Public Property notificacion_id As Integer?
    Public Property clave As String
    Public Property external_reference As String
    Public Property pos_id As String
    Public Property estado As String
    Public Property http_status As Integer?
    Public Property mensaje As String
    Public Property detalle As String
End Class
End Namespace
