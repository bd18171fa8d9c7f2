Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A brand of products.</summary>
    Public Class marca
        Inherits ClsAdicionales
        Public Property descripcion As String = ""
        ''' <summary>The brand is no longer used (column baja).</summary>
        Public Property v_Baja As Boolean

        ''' <summary>
        ''' Every SELECT here reads this same list of columns, so Cargar can read each of them by
        ''' name.
        ''' </summary>
        Private Const COLUMNAS As String = "id, descripcion, baja"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            descripcion = CStr(dr("descripcion"))
            ' Maps the column baja onto v_Baja.
            v_Baja = CBool(dr("baja"))
        End Sub

        Public Shared Function FillList(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of marca)
            ' Returns every brand ordered by description, including those marked baja. Callers
            ' that want only the active brands must filter on v_Baja.
            Return ClsBaseDatos.Lista(Of marca)("SELECT " & COLUMNAS & " FROM marca ORDER BY descripcion", conn, trn, Sub(o, dr) o.Cargar(dr))
        End Function

        ''' <summary>Reads the row again, on the session's connection and transaction.</summary>
        Public Sub Refresh()
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM marca WHERE id = @p0", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, id)
        End Sub

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            ' Rewrites the description and the baja flag, then saves the extra values on the same
            ' connection and transaction.
            ClsBaseDatos.Ejecutar("UPDATE marca SET descripcion = @p0, baja = @p1 WHERE id = @p2", conn, trn, descripcion, v_Baja, id)
            GuardarAdicionales(conn, trn)
        End Sub
    End Class
End Namespace
