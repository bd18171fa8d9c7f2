Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A country.</summary>
    Public Class pais
        Inherits ClsAdicionales
        Public Property nombre As String = ""

        ''' <summary>
        ''' Cargar reads each of these columns by name, so a column added to this list also needs a
        ''' line in Cargar, and the reverse.
        ''' </summary>
        Private Const COLUMNAS As String = "id, nombre"

        ''' <summary>
        ''' Every column is expected to be non-null, because CInt and CStr throw on a DBNull value.
        ''' </summary>
        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            nombre = CStr(dr("nombre"))
        End Sub

        Public Shared Function FillList(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of pais)
            ' Countries come back in the order the database collation gives their names.
            Return ClsBaseDatos.Lista(Of pais)("SELECT " & COLUMNAS & " FROM pais ORDER BY nombre", conn, trn, Sub(o, dr) o.Cargar(dr))
        End Function

        ''' <summary>The countries of that web id (extra value ID WEB, a code such as "AR").</summary>
        Public Shared Function FillListbyIdWeb(id_web As String, conn As MySqlConnection) As List(Of pais)
            ' EXISTS is used instead of a join, so a country with several matching extra rows
            ' comes back once. The session's transaction is used alongside the connection given.
            Return ClsBaseDatos.Lista(Of pais)("SELECT " & COLUMNAS & " FROM pais t WHERE EXISTS (SELECT 1 FROM adicional a WHERE a.tabla = 'pais' " &
                                               "AND a.registro_id = t.id AND a.clave = 'ID WEB' AND a.valor = @p0) ORDER BY t.id",
                                               conn, ClsVariablesSesion.Instancia.getTrn, Sub(o, dr) o.Cargar(dr), id_web)
        End Function

        Public Function Insert(conn As MySqlConnection, trn As MySqlTransaction) As Integer
            ' The value Ejecutar returns becomes id before GuardarAdicionales runs, so the extra
            ' values are saved against the new row.
            id = ClsBaseDatos.Ejecutar("INSERT INTO pais (nombre) VALUES (@p0)", conn, trn, nombre)
            GuardarAdicionales(conn, trn)
            Return id
        End Function

        ''' <summary>Reads the row again, on the session's connection and transaction.</summary>
        Public Sub Refresh()
            ' id must be set first. Cargar then overwrites every field from the row read.
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM pais WHERE id = @p0", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, id)
        End Sub

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            ' The row is matched by id, and the extra values are saved after it.
            ClsBaseDatos.Ejecutar("UPDATE pais SET nombre = @p0 WHERE id = @p1", conn, trn, nombre, id)
            GuardarAdicionales(conn, trn)
        End Sub

        ''' <summary>The country's id in the web store, as text ("": not sent yet).</summary>
        Public Shadows Property vIdWebAdic As String
            Get
                ' Shadows hides any base member of this name, so which property is reached depends
                ' on the declared type of the reference.
                Return getAdicional("ID WEB")
            End Get
            Set(value As String)
                setAdicional("ID WEB", value)
            End Set
        End Property
    End Class
End Namespace
