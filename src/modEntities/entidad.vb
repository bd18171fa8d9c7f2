Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A person or company that the ERP deals with (a client, a supplier ...).</summary>
    Public Class entidad
        Inherits ClsAdicionales
        ''' <summary>Surname and name (or the company's name).</summary>
        Public Property ApeyNom As String = ""

        ''' <summary>The person of that id, or Nothing.</summary>
        Public Shared Function FillById(id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As entidad
            Using cmd As New MySqlCommand("SELECT id, apeynom FROM entidad WHERE id = @id", conn, trn)
                cmd.Parameters.AddWithValue("@id", id)
                Using dr = cmd.ExecuteReader()
                    If Not dr.Read() Then Return Nothing
                    Return New entidad With {.id = dr.GetInt32("id"), .ApeyNom = dr.GetString("apeynom")}
                End Using
            End Using
        End Function
    End Class
End Namespace
