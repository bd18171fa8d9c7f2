Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' A row of the parameter table: a named value of the ERP's configuration.
    ''' </summary>
    Public Class parametro
        Public Property id As Integer
        Public Property nombre As String = ""
        Public Property valor As String = ""
        Public Property descripcion As String = ""
        Public Property tipo As ClsEnumerados.tipoDato = ClsEnumerados.tipoDato.TEXTO
        Public Property acceso As ClsEnumerados.Acceso = ClsEnumerados.Acceso.ADMINISTRADOR
        Public Property grupo As String = ""
        Public Property sucursal_id As Integer

        Private Const COLUMNAS As String = "id, nombre, valor, descripcion, tipo, acceso, grupo, sucursal_id"

        Private Shared Function Leer(dr As MySqlDataReader) As parametro
            Return New parametro With {.id = dr.GetInt32("id"), .nombre = dr.GetString("nombre"), .valor = dr.GetString("valor"),
                .descripcion = dr.GetString("descripcion"), .tipo = CType(dr.GetInt32("tipo"), ClsEnumerados.tipoDato),
                .acceso = CType(dr.GetInt32("acceso"), ClsEnumerados.Acceso), .grupo = dr.GetString("grupo"),
                .sucursal_id = dr.GetInt32("sucursal_id")}
        End Function

        Public Shared Function FillList(conn As MySqlConnection, trn As MySqlTransaction) As List(Of parametro)
            Dim lst As New List(Of parametro)
            Using cmd As New MySqlCommand("SELECT " & COLUMNAS & " FROM parametro ORDER BY id", conn, trn)
                Using dr = cmd.ExecuteReader()
                    While dr.Read()
                        lst.Add(Leer(dr))
                    End While
                End Using
            End Using
            Return lst
        End Function

        ''' <summary>The parameter of that name and branch (0: every branch), or Nothing.</summary>
        Public Shared Function ObtenerParametro(nombre As String, sucursal_id As Integer) As parametro
            Return ClsEnumerados.Instancia.lstParametros.Find(Function(x) x.nombre = nombre AndAlso x.sucursal_id = sucursal_id)
        End Function

        ''' <summary>
        ''' The stored value of the parameter; where the row is missing, it stores the default first.
        ''' </summary>
        Public Shared Function GetValor(nombre As String, valorDefecto As String, descripcion As String,
                                        Optional acceso As ClsEnumerados.Acceso = ClsEnumerados.Acceso.ADMINISTRADOR,
                                        Optional grupo As String = "") As String
            Dim p = ObtenerParametro(nombre, 0)
            If p Is Nothing Then
                p = New parametro With {.nombre = nombre, .valor = valorDefecto, .descripcion = descripcion, .acceso = acceso, .grupo = grupo}
                p.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                ClsEnumerados.Instancia.lstParametros.Add(p)
            End If
            Return p.valor
        End Function

        ''' <summary>Stores the value of the parameter, making its row where it is missing.</summary>
        Public Shared Sub SetValor(nombre As String, valor As String, descripcion As String, tipo As ClsEnumerados.tipoDato,
                                   acceso As ClsEnumerados.Acceso, grupo As String)
            GetValor(nombre, valor, descripcion, acceso, grupo)
            Dim p = ObtenerParametro(nombre, 0)
            p.valor = valor
            p.tipo = tipo
            p.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        Private Sub CargarParametros(cmd As MySqlCommand)
            cmd.Parameters.AddWithValue("@nombre", nombre)
            cmd.Parameters.AddWithValue("@valor", If(valor, ""))
            cmd.Parameters.AddWithValue("@descripcion", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@tipo", CInt(tipo))
            cmd.Parameters.AddWithValue("@acceso", CInt(acceso))
            cmd.Parameters.AddWithValue("@grupo", If(grupo, ""))
            cmd.Parameters.AddWithValue("@sucursal_id", sucursal_id)
        End Sub

        Public Function Insert(conn As MySqlConnection, trn As MySqlTransaction) As Integer
            Using cmd As New MySqlCommand("INSERT INTO parametro (nombre, valor, descripcion, tipo, acceso, grupo, sucursal_id) " &
                                          "VALUES (@nombre, @valor, @descripcion, @tipo, @acceso, @grupo, @sucursal_id)", conn, trn)
                CargarParametros(cmd)
                cmd.ExecuteNonQuery()
                id = CInt(cmd.LastInsertedId)
            End Using
            Return id
        End Function

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            Using cmd As New MySqlCommand("UPDATE parametro SET nombre = @nombre, valor = @valor, descripcion = @descripcion, tipo = @tipo, " &
                                          "acceso = @acceso, grupo = @grupo, sucursal_id = @sucursal_id WHERE id = @id", conn, trn)
                CargarParametros(cmd)
                cmd.Parameters.AddWithValue("@id", id)
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class
End Namespace
