Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' Base of the entities that keep extra values: one row of the table adicional per key of each
    ''' entity row (tabla, registro_id, clave, valor). Values set before the row exists are kept in
    ''' memory and stored by GuardarAdicionales, which Insert and Update call.
    ''' </summary>
    Public MustInherit Class ClsAdicionales
        Public Property id As Integer
        Private _adicionales As Dictionary(Of String, String)

        Private ReadOnly Property Adicionales As Dictionary(Of String, String)
            Get
                If _adicionales Is Nothing Then
                    _adicionales = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    If id > 0 Then
                        Using cmd As New MySqlCommand("SELECT clave, valor FROM adicional WHERE tabla = @tabla AND registro_id = @id",
                                                      ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                            cmd.Parameters.AddWithValue("@tabla", Me.GetType.Name)
                            cmd.Parameters.AddWithValue("@id", id)
                            Using dr = cmd.ExecuteReader()
                                While dr.Read()
                                    _adicionales(dr.GetString(0)) = dr.GetString(1)
                                End While
                            End Using
                        End Using
                    End If
                End If
                Return _adicionales
            End Get
        End Property

        Public Function hasAdicional(clave As String) As Boolean
            Return Adicionales.ContainsKey(clave)
        End Function

        ''' <summary>The entity has that extra value under that key.</summary>
        Public Function hasAdicional(clave As String, valor As String) As Boolean
            Return hasAdicional(clave) AndAlso getAdicional(clave) = valor
        End Function

        ''' <summary>The extra value of that key, or "" where it has none.</summary>
        Public Function getAdicional(clave As String) As String
            Dim valor As String = Nothing
            Return If(Adicionales.TryGetValue(clave, valor), valor, "")
        End Function

        Public Sub setAdicional(clave As String, valor As Object)
            Adicionales(clave) = CStr(If(valor, ""))
        End Sub

        Protected Sub GuardarAdicionales(conn As MySqlConnection, trn As MySqlTransaction)
            If _adicionales Is Nothing Then Return
            For Each kv In _adicionales
                Using cmd As New MySqlCommand("REPLACE INTO adicional (tabla, registro_id, clave, valor) VALUES (@tabla, @id, @clave, @valor)", conn, trn)
                    cmd.Parameters.AddWithValue("@tabla", Me.GetType.Name)
                    cmd.Parameters.AddWithValue("@id", id)
                    cmd.Parameters.AddWithValue("@clave", kv.Key)
                    cmd.Parameters.AddWithValue("@valor", kv.Value)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Sub
    End Class
End Namespace
