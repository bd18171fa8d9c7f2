Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>An address (delivery point) of a client.</summary>
    Public Class cliente_sucursal
        Inherits ClsAdicionales
        Public Property cliente_id As Integer

        Public Sub FillById(id As Integer, conn As MySqlConnection, trn As MySqlTransaction)
            Using cmd As New MySqlCommand("SELECT id, cliente_id FROM cliente_sucursal WHERE id = @id", conn, trn)
                cmd.Parameters.AddWithValue("@id", id)
                Using dr = cmd.ExecuteReader()
                    If dr.Read() Then
                        Me.id = dr.GetInt32("id")
                        cliente_id = dr.GetInt32("cliente_id")
                    End If
                End Using
            End Using
        End Sub

        Private _Cliente As cliente
        Public ReadOnly Property Cliente As cliente
            Get
                If _Cliente Is Nothing Then
                    _Cliente = New cliente
                    _Cliente.FillById(cliente_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _Cliente
            End Get
        End Property
    End Class
End Namespace
