Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A branch (delivery address) of a client, with its place on the map.</summary>
    Public Class cliente_sucursal
        Inherits ClsAdicionales
        Public Property cliente_id As Integer
        Public Property nombre As String = ""
        Public Property direccion As String = ""
        ''' <summary>Kept in the columns latitud and longitud of the row.</summary>
        Public Property punto As punto = New punto

        Private _cliente As cliente

        Public ReadOnly Property Cliente As cliente
            Get
                If _cliente Is Nothing Then
                    _cliente = modEntities.cliente.FillById(cliente_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _cliente
            End Get
        End Property

        ''' <summary>The branch of that id, or Nothing.</summary>
        Public Shared Function FillById(id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As cliente_sucursal
            Using cmd As New MySqlCommand("SELECT id, cliente_id, nombre, direccion, latitud, longitud FROM cliente_sucursal WHERE id = @id", conn, trn)
                cmd.Parameters.AddWithValue("@id", id)
                Using dr = cmd.ExecuteReader()
                    If Not dr.Read() Then Return Nothing
                    Return New cliente_sucursal With {.id = dr.GetInt32("id"), .cliente_id = dr.GetInt32("cliente_id"), .nombre = dr.GetString("nombre"),
                        .direccion = dr.GetString("direccion"), .punto = New punto With {.latitud = dr.GetDouble("latitud"), .longitud = dr.GetDouble("longitud")}}
                End Using
            End Using
        End Function

        Public Sub Update(conn As MySqlConnection, trn As MySqlTransaction)
            Using cmd As New MySqlCommand("UPDATE cliente_sucursal SET cliente_id = @cliente_id, nombre = @nombre, direccion = @direccion, " &
                                          "latitud = @latitud, longitud = @longitud WHERE id = @id", conn, trn)
                cmd.Parameters.AddWithValue("@cliente_id", cliente_id)
                cmd.Parameters.AddWithValue("@nombre", If(nombre, ""))
                cmd.Parameters.AddWithValue("@direccion", If(direccion, ""))
                cmd.Parameters.AddWithValue("@latitud", punto.latitud)
                cmd.Parameters.AddWithValue("@longitud", punto.longitud)
                cmd.Parameters.AddWithValue("@id", id)
                cmd.ExecuteNonQuery()
            End Using
            GuardarAdicionales(conn, trn)
        End Sub
    End Class
End Namespace
