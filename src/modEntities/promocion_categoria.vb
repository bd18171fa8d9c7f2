Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A category of promotions, as the web store lists them.</summary>
    Public Class promocion_categoria
        Public Property id As Integer
        Public Property descripcion As String = ""
        ''' <summary>The category's id in the web store (0: not sent yet).</summary>
        Public Property id_web As Integer
        ''' <summary>The category is no longer used (column baja).</summary>
        Public Property vBaja As Boolean

        Private Const COLUMNAS As String = "id, descripcion, id_web, baja"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            descripcion = CStr(dr("descripcion"))
            id_web = CInt(dr("id_web"))
            vBaja = CBool(dr("baja"))
        End Sub

        ''' <summary>Reads the row again, on the session's connection and transaction.</summary>
        Public Sub Refresh()
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM promocion_categoria WHERE id = @p0", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, id)
        End Sub

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            ClsBaseDatos.Ejecutar("UPDATE promocion_categoria SET descripcion = @p0, id_web = @p1, baja = @p2 WHERE id = @p3", conn, trn, descripcion, id_web, vBaja, id)
        End Sub
    End Class
End Namespace
