Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A client: an entity that buys.</summary>
    Public Class cliente
        Inherits ClsAdicionales
        Public Property entidad_id As Integer

        Public Sub FillById(id As Integer, conn As MySqlConnection, trn As MySqlTransaction)
            Using cmd As New MySqlCommand("SELECT id, entidad_id FROM cliente WHERE id = @id", conn, trn)
                cmd.Parameters.AddWithValue("@id", id)
                Using dr = cmd.ExecuteReader()
                    If dr.Read() Then
                        Me.id = dr.GetInt32("id")
                        entidad_id = dr.GetInt32("entidad_id")
                    End If
                End Using
            End Using
        End Sub

        ''' <summary>Area code and number of the entity's first phone, or "" where it has none.</summary>
        Public ReadOnly Property v_FirstTelefono As String
            Get
                Dim tel = telefono.FillListByEntidad(entidad_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn).FirstOrDefault
                Return If(tel Is Nothing, "", tel.cod_area & tel.numero)
            End Get
        End Property
    End Class
End Namespace
