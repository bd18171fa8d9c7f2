Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A phone of an entity. The extra value defecto_mensaje = "1" marks the phones that messages go to by default.</summary>
    Public Class telefono
        Inherits ClsAdicionales
        Public Property entidad_id As Integer
        Public Property cod_area As String = ""
        Public Property numero As String = ""
        Public Property tipo As String = ""

        ''' <summary>Ticked to send a message to it (on screen only).</summary>
        Public Property v_seleccionado As Boolean

        ''' <summary>Messages go to this phone by default (extra value defecto_mensaje).</summary>
        Public Property vAdicPredeterminado As Boolean
            Get
                Return getAdicional("defecto_mensaje") = "1"
            End Get
            Set(value As Boolean)
                setAdicional("defecto_mensaje", If(value, "1", "0"))
            End Set
        End Property

        ''' <summary>The same flag, as the column Defecto? of the phone selection shows it.</summary>
        Public ReadOnly Property v_es_mensajes_default As Boolean
            Get
                Return vAdicPredeterminado
            End Get
        End Property

        ''' <summary>The phones of the person, in their order.</summary>
        Public Shared Function FillListByEntidad(entidad_id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As List(Of telefono)
            Return ClsBaseDatos.Lista(Of telefono)("SELECT id, entidad_id, cod_area, numero, tipo FROM telefono WHERE entidad_id = @p0 ORDER BY id", conn, trn,
                                                   Sub(o, dr)
                                                       o.id = CInt(dr("id"))
                                                       o.entidad_id = CInt(dr("entidad_id"))
                                                       o.cod_area = CStr(dr("cod_area"))
                                                       o.numero = CStr(dr("numero"))
                                                       o.tipo = CStr(dr("tipo"))
                                                   End Sub, entidad_id)
        End Function

        Private Sub CargarParametros(cmd As MySqlCommand)
            cmd.Parameters.AddWithValue("@entidad_id", entidad_id)
            cmd.Parameters.AddWithValue("@cod_area", If(cod_area, ""))
            cmd.Parameters.AddWithValue("@numero", If(numero, ""))
            cmd.Parameters.AddWithValue("@tipo", If(tipo, ""))
        End Sub

        Public Function Insert(conn As MySqlConnection, trn As MySqlTransaction) As Integer
            Using cmd As New MySqlCommand("INSERT INTO telefono (entidad_id, cod_area, numero, tipo) VALUES (@entidad_id, @cod_area, @numero, @tipo)", conn, trn)
                CargarParametros(cmd)
                cmd.ExecuteNonQuery()
                id = CInt(cmd.LastInsertedId)
            End Using
            GuardarAdicionales(conn, trn)
            Return id
        End Function

        Public Sub Update(conn As MySqlConnection, trn As MySqlTransaction)
            Using cmd As New MySqlCommand("UPDATE telefono SET entidad_id = @entidad_id, cod_area = @cod_area, numero = @numero, tipo = @tipo WHERE id = @id", conn, trn)
                CargarParametros(cmd)
                cmd.Parameters.AddWithValue("@id", id)
                cmd.ExecuteNonQuery()
            End Using
            GuardarAdicionales(conn, trn)
        End Sub
    End Class
End Namespace
