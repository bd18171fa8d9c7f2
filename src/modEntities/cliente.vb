Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A client of the company; its person (entidad) holds its name and phones.</summary>
    Public Class cliente
        Inherits ClsAdicionales
        Public Property entidad_id As Integer

        Private _entidad As entidad

        Public ReadOnly Property Entidad As entidad
            Get
                If _entidad Is Nothing Then
                    _entidad = modEntities.entidad.FillById(entidad_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _entidad
            End Get
        End Property

        ''' <summary>The first phone of the client's person, area code and number together, or "".</summary>
        Public ReadOnly Property v_FirstTelefono As String
            Get
                Using cmd As New MySqlCommand("SELECT CONCAT(cod_area, numero) FROM telefono WHERE entidad_id = @entidad_id ORDER BY id LIMIT 1",
                                              ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    cmd.Parameters.AddWithValue("@entidad_id", entidad_id)
                    Return CStr(If(cmd.ExecuteScalar(), ""))
                End Using
            End Get
        End Property

        ''' <summary>Surname and name of the client's person.</summary>
        Public ReadOnly Property ApeyNom As String
            Get
                Return If(Entidad Is Nothing, "", Entidad.ApeyNom)
            End Get
        End Property

        Public ReadOnly Property nro_documento As String
            Get
                Return If(Entidad Is Nothing, "", Entidad.nro_documento)
            End Get
        End Property

        Public ReadOnly Property v_FirstMail As String
            Get
                Return If(Entidad Is Nothing, "", Entidad.v_FirstMail)
            End Get
        End Property

        ''' <summary>The client of that person, or Nothing.</summary>
        Public Shared Function FillByEntidadId(entidad_id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As cliente
            Return ClsBaseDatos.Lista(Of cliente)("SELECT id, entidad_id FROM cliente WHERE entidad_id = @p0 ORDER BY id LIMIT 1", conn, trn,
                                                  Sub(o, dr)
                                                      o.id = CInt(dr("id"))
                                                      o.entidad_id = CInt(dr("entidad_id"))
                                                  End Sub, entidad_id).FirstOrDefault
        End Function

        ''' <summary>The client of that id, or Nothing.</summary>
        Public Shared Function FillById(id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As cliente
            Using cmd As New MySqlCommand("SELECT id, entidad_id FROM cliente WHERE id = @id", conn, trn)
                cmd.Parameters.AddWithValue("@id", id)
                Using dr = cmd.ExecuteReader()
                    If Not dr.Read() Then Return Nothing
                    Return New cliente With {.id = dr.GetInt32("id"), .entidad_id = dr.GetInt32("entidad_id")}
                End Using
            End Using
        End Function
    End Class
End Namespace
