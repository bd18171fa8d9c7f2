Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A province (state) of a country.</summary>
    Public Class provincia
        Inherits ClsAdicionales
        Public Property nombre As String = ""
        Public Property pais_id As Integer

        Private Const COLUMNAS As String = "id, nombre, pais_id"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            nombre = CStr(dr("nombre"))
            pais_id = CInt(dr("pais_id"))
        End Sub

        Public Shared Function FillList(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of provincia)
            ' Returns the provinces of every country together, sorted by name, not by pais_id.
            Return ClsBaseDatos.Lista(Of provincia)("SELECT " & COLUMNAS & " FROM provincia ORDER BY nombre", conn, trn, Sub(o, dr) o.Cargar(dr))
        End Function

        ''' <summary>The rows of that web id (extra value ID WEB).</summary>
        Public Shared Function FillListbyIdWeb(id_web As Integer, conn As MySqlConnection) As List(Of provincia)
            ' The web id is kept as text in adicional under the key ID WEB, so id_web is passed as
            ' a string to compare with valor. The connection comes from the caller, but the
            ' transaction comes from the session. More than one province can carry the same web
            ' id, so the result is a list ordered by id.
            Return ClsBaseDatos.Lista(Of provincia)("SELECT " & COLUMNAS & " FROM provincia t WHERE EXISTS (SELECT 1 FROM adicional a WHERE a.tabla = 'provincia' " &
                                              "AND a.registro_id = t.id AND a.clave = 'ID WEB' AND a.valor = @p0) ORDER BY t.id",
                                              conn, ClsVariablesSesion.Instancia.getTrn, Sub(o, dr) o.Cargar(dr), CStr(id_web))
        End Function

        ''' <summary>Reads the row again, on the session's connection and transaction.</summary>
        Public Sub Refresh()
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM provincia WHERE id = @p0", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, id)
        End Sub

        Public Function Insert(conn As MySqlConnection, trn As MySqlTransaction) As Integer
            ' The value Ejecutar returns is taken as the new id before GuardarAdicionales runs, so
            ' that call already sees it.
            id = ClsBaseDatos.Ejecutar("INSERT INTO provincia (nombre, pais_id) VALUES (@p0, @p1)", conn, trn, nombre, pais_id)
            GuardarAdicionales(conn, trn)
            ' Returns the same id that was just stored on the object.
            Return id
        End Function

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            ClsBaseDatos.Ejecutar("UPDATE provincia SET nombre = @p0, pais_id = @p1 WHERE id = @p2", conn, trn, nombre, pais_id, id)
            GuardarAdicionales(conn, trn)
        End Sub

        Private _Pais As pais
        Public ReadOnly Property Pais As pais
            Get
                ' Pais is read again only when none is held or when pais_id has changed; a pais_id
                ' of 0 gives an unread pais that has only id 0.
                If _Pais Is Nothing OrElse _Pais.id <> pais_id Then
                    _Pais = New pais With {.id = pais_id}
                    If pais_id > 0 Then _Pais.Refresh()
                End If
                Return _Pais
            End Get
        End Property
    End Class
End Namespace
