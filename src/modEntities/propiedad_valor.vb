Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>One of the values that a property can take.</summary>
    Public Class propiedad_valor
        Inherits ClsAdicionales
        Public Property propiedad_id As Integer
        Public Property nombre As String = ""

        ''' <summary>
        ''' This is the SELECT list of Refresh, and it must keep every column that Cargar reads.
        ''' </summary>
        Private Const COLUMNAS As String = "id, propiedad_id, nombre"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            propiedad_id = CInt(dr("propiedad_id"))
            nombre = CStr(dr("nombre"))
        End Sub

        ''' <summary>Reads the row again, on the session's connection and transaction.</summary>
        Public Sub Refresh()
            ' Runs on the session's connection and transaction; Cargar overwrites id with the
            ' value that is read.
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM propiedad_valor WHERE id = @p0", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, id)
        End Sub

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            ClsBaseDatos.Ejecutar("UPDATE propiedad_valor SET propiedad_id = @p0, nombre = @p1 WHERE id = @p2", conn, trn, propiedad_id, nombre, id)
            ' The extra values are saved after the row, on the same connection and transaction.
            GuardarAdicionales(conn, trn)
        End Sub
    End Class
End Namespace
