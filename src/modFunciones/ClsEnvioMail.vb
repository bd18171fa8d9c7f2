Namespace modFunciones
    ''' <summary>
    ''' A mail to send (FuncUtiles.CrearMail makes it, FuncUtiles.EnviarMail sends it): the SMTP
    ''' account it goes out through, its subject and its attachments.
    ''' </summary>
    Public Class ClsEnvioMail
        Public Property Desde As String = ""
        Public Property DesdeNombre As String = ""
        Public Property Usuario As String = ""
        Public Property Password As String = ""
        Public Property ServidorSMTP As String = ""
        Public Property Puerto As Integer
        Public Property EnableSsl As Boolean
        Public Property Asunto As String = ""
        Public Property Adjuntos As New List(Of System.Net.Mail.Attachment)
    End Class
End Namespace
