Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A mail template of a category: its subject, its text and the address (mail) it is sent from.</summary>
    Public Class salutacion
        Inherits ClsAdicionales
        Public Property categoria As String = ""
        Public Property asunto As String = ""
        Public Property mensaje As String = ""
        Public Property mail_id As Integer

        ''' <summary>The template of the category, or Nothing.</summary>
        Public Shared Function getPlantilla(categoria As String) As salutacion
            Return ClsBaseDatos.Lista(Of salutacion)("SELECT id, categoria, asunto, mensaje, mail_id FROM salutacion WHERE categoria = @p0 ORDER BY id LIMIT 1",
                                                     ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn,
                                                     Sub(o, dr)
                                                         o.id = CInt(dr("id"))
                                                         o.categoria = CStr(dr("categoria"))
                                                         o.asunto = CStr(dr("asunto"))
                                                         o.mensaje = CStr(dr("mensaje"))
                                                         o.mail_id = CInt(dr("mail_id"))
                                                     End Sub, categoria).FirstOrDefault
        End Function

        Private _Mail As mail
        ''' <summary>The address (and SMTP account) that the template is sent from.</summary>
        Public ReadOnly Property Mail As mail
            Get
                If _Mail Is Nothing OrElse _Mail.id <> mail_id Then
                    _Mail = New mail With {.id = mail_id}
                    If mail_id > 0 Then _Mail.Refresh()
                End If
                Return _Mail
            End Get
        End Property
    End Class
End Namespace
