Imports MySql.Data.MySqlClient
Imports modFunciones

Namespace modEntities
    ''' <summary>
    ''' A property that products can have (colour, size, ...). A name "Group | Name" puts it in a
    ''' group; visibilidad lists, comma-separated, where the web store shows it.
    ''' </summary>
    Public Class propiedad
        Inherits ClsAdicionales
        Public Property nombre As String = ""
        Public Property visibilidad As String = ""
        Public Property activo As Boolean = True

        ''' <summary>The places where the web store shows a property: the value written in visibilidad and the store's id for it.</summary>
        Public Shared ReadOnly VISIBILIDAD_HOME As New FuncUtiles.datoCadena("1", "HOME")
        Public Shared ReadOnly VISIBILIDAD_PRODUCT_DETAIL As New FuncUtiles.datoCadena("2", "DETALLE PRODUCTO")

        Private Const COLUMNAS As String = "id, nombre, visibilidad, activo"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            nombre = CStr(dr("nombre"))
            visibilidad = CStr(dr("visibilidad"))
            activo = CBool(dr("activo"))
        End Sub

        Public Shared Function FillListActivas(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of propiedad)
            Return ClsBaseDatos.Lista(Of propiedad)("SELECT " & COLUMNAS & " FROM propiedad WHERE activo = 1 ORDER BY nombre", conn, trn, Sub(o, dr) o.Cargar(dr))
        End Function

        ''' <summary>Reads the row again, on the session's connection and transaction.</summary>
        Public Sub Refresh()
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM propiedad WHERE id = @p0", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, id)
        End Sub

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            ClsBaseDatos.Ejecutar("UPDATE propiedad SET nombre = @p0, visibilidad = @p1, activo = @p2 WHERE id = @p3", conn, trn, nombre, visibilidad, activo, id)
            GuardarAdicionales(conn, trn)
        End Sub

        ''' <summary>Inserts the row where it has no id yet, else updates it.</summary>
        Public Sub InsertUpdate(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            If id = 0 Then
                id = ClsBaseDatos.Ejecutar("INSERT INTO propiedad (nombre, visibilidad, activo) VALUES (@p0, @p1, @p2)", conn, trn, nombre, visibilidad, activo)
                GuardarAdicionales(conn, trn)
            Else
                Update(conn, trn)
            End If
        End Sub

        ''' <summary>The web store's id of the property's group, the part of its name before " | " (0: not sent yet).</summary>
        Public Property vGrupoIdWebAdic As Integer
            Get
                Return CInt(Val(getAdicional("ID WEB GRUPO")))
            End Get
            Set(value As Integer)
                setAdicional("ID WEB GRUPO", value)
            End Set
        End Property
    End Class
End Namespace
