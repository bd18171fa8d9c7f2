Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A town (district) of a province, with its post code.</summary>
    Public Class localidad
        Inherits ClsAdicionales
        Public Property nombre As String = ""
        Public Property cp As String = ""
        Public Property provincia_id As Integer

        ''' <summary>
        ''' Every SELECT here reads this same list of columns, so Cargar can read each one by name.
        ''' A new column must be added both here and in Cargar.
        ''' </summary>
        Private Const COLUMNAS As String = "id, nombre, cp, provincia_id"

        ''' <summary>
        ''' Fills the object from one row. FillList, FillListbyIdWeb and Refresh all use it.
        ''' </summary>
        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            nombre = CStr(dr("nombre"))
            cp = CStr(dr("cp"))
            provincia_id = CInt(dr("provincia_id"))
        End Sub

        Public Shared Function FillList(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of localidad)
            ' Returns every town, ordered by name.
            Return ClsBaseDatos.Lista(Of localidad)("SELECT " & COLUMNAS & " FROM localidad ORDER BY nombre", conn, trn, Sub(o, dr) o.Cargar(dr))
        End Function

        ''' <summary>The rows of that web id (extra value ID WEB).</summary>
        Public Shared Function FillListbyIdWeb(id_web As Integer, conn As MySqlConnection) As List(Of localidad)
            ' Finds towns through their extra value with key ID WEB. The number is passed as text
            ' because it is compared with the extra value's text, so 57 matches '57'. More than
            ' one town can carry the same value, so this returns a list. It runs on the session's
            ' transaction.
            Return ClsBaseDatos.Lista(Of localidad)("SELECT " & COLUMNAS & " FROM localidad t WHERE EXISTS (SELECT 1 FROM adicional a WHERE a.tabla = 'localidad' " &
                                              "AND a.registro_id = t.id AND a.clave = 'ID WEB' AND a.valor = @p0) ORDER BY t.id",
                                              conn, ClsVariablesSesion.Instancia.getTrn, Sub(o, dr) o.Cargar(dr), CStr(id_web))
        End Function

        ''' <summary>Reads the row again, on the session's connection and transaction.</summary>
        Public Sub Refresh()
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM localidad WHERE id = @p0", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, id)
        End Sub

        Public Function Insert(conn As MySqlConnection, trn As MySqlTransaction) As Integer
            ' The value returned by Ejecutar becomes the id. It is set before GuardarAdicionales,
            ' so the extra values are saved against the new row.
            id = ClsBaseDatos.Ejecutar("INSERT INTO localidad (nombre, cp, provincia_id) VALUES (@p0, @p1, @p2)", conn, trn, nombre, cp, provincia_id)
            GuardarAdicionales(conn, trn)
            Return id
        End Function

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            ' Rewrites all three columns of the row, then saves the extra values on the same
            ' connection and transaction.
            ClsBaseDatos.Ejecutar("UPDATE localidad SET nombre = @p0, cp = @p1, provincia_id = @p2 WHERE id = @p3", conn, trn, nombre, cp, provincia_id, id)
            GuardarAdicionales(conn, trn)
        End Sub

        Private _Provincia As provincia
        Public ReadOnly Property Provincia As provincia
            Get
                ' Reloads the province when provincia_id has changed since the last read.
                If _Provincia Is Nothing OrElse _Provincia.id <> provincia_id Then
                    _Provincia = New provincia With {.id = provincia_id}
                    ' With provincia_id 0 nothing is queried, and the result is an empty province
                    ' with id 0.
                    If provincia_id > 0 Then _Provincia.Refresh()
                End If
                Return _Provincia
            End Get
        End Property
    End Class
End Namespace
