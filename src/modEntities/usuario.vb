Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A user of the ERP; the users of the web store have sistema "VENTA ONLINE".</summary>
    Public Class usuario
        Inherits ClsAdicionales
        Public Property sistema As String = ""
        Public Property activo As Boolean
        Public Property entidad_id As Integer
        ''' <summary>The login name.</summary>
        Public Property usuario As String = ""
        Public Property password As String = ""
        Public Property superusuario As Boolean
        ''' <summary>
        ''' Until a row is loaded the user has access NADIE; the database keeps this as an integer.
        ''' </summary>
        Public Property acceso As ClsEnumerados.Acceso = ClsEnumerados.Acceso.NADIE
        ''' <summary>How the row is saved by InsertUpdate: "N" inserted, else updated.</summary>
        Public Property EstadoFila_usuario As Char

        ''' <summary>
        ''' FillListbyIdWeb, FillByUsuario and FillList all select this list, and Cargar reads each
        ''' column by name, so a new column must be added both here and in Cargar.
        ''' </summary>
        Private Const COLUMNAS As String = "id, sistema, activo, entidad_id, usuario, password, superusuario, acceso"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            sistema = CStr(dr("sistema"))
            activo = CBool(dr("activo"))
            entidad_id = CInt(dr("entidad_id"))
            usuario = CStr(dr("usuario"))
            password = CStr(dr("password"))
            superusuario = CBool(dr("superusuario"))
            ' CType from an integer to an enum does not check the value, so a stored number that
            ' is not a member of Acceso is still assigned.
            acceso = CType(CInt(dr("acceso")), ClsEnumerados.Acceso)
        End Sub

        ''' <summary>The users of that web id (extra value ID WEB).</summary>
        Public Shared Function FillListbyIdWeb(id_web As Integer, conn As MySqlConnection) As List(Of usuario)
            ' The match is on text: id_web 42 is compared as "42", so a stored value such as "042"
            ' is not found. Several users can share a web id, and all of them are returned in id
            ' order. The query runs on the session's transaction, not on one that is passed in.
            Return ClsBaseDatos.Lista(Of usuario)("SELECT " & COLUMNAS & " FROM usuario u WHERE EXISTS (SELECT 1 FROM adicional a WHERE a.tabla = 'usuario' " &
                                                  "AND a.registro_id = u.id AND a.clave = 'ID WEB' AND a.valor = @p0) ORDER BY u.id",
                                                  conn, ClsVariablesSesion.Instancia.getTrn, Sub(o, dr) o.Cargar(dr), CStr(id_web))
        End Function

        ''' <summary>Reads the user of that id into this one.</summary>
        Public Sub FillByUsuario(id As Integer, conn As MySqlConnection)
            ' The fields of this object are overwritten in place; the query runs on the session's
            ' transaction.
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM usuario WHERE id = @p0", conn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, id)
        End Sub

        ''' <summary>Inserts the user when EstadoFila_usuario is "N", else updates it; then its extra values.</summary>
        Public Sub InsertUpdate(conn As MySqlConnection, trn As MySqlTransaction)
            ' EstadoFila_usuario defaults to Chr(0), so a user never marked "N" takes the Update
            ' branch.
            If EstadoFila_usuario = "N"c Then
                ' id takes the value that Ejecutar returns, as telefono.Insert does, and is set
                ' before the extra values are saved.
                id = ClsBaseDatos.Ejecutar("INSERT INTO usuario (sistema, activo, entidad_id, usuario, password, superusuario, acceso) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                                           conn, trn, sistema, activo, entidad_id, usuario, password, superusuario, CInt(acceso))
                GuardarAdicionales(conn, trn)
            Else
                ' Update saves the extra values as well, so both branches save them exactly once.
                Update(conn, trn)
            End If
        End Sub

        Public Shared Function FillList(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of usuario)
            Return ClsBaseDatos.Lista(Of usuario)("SELECT " & COLUMNAS & " FROM usuario ORDER BY id", conn, trn, Sub(o, dr) o.Cargar(dr))
        End Function

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            ' Every column is written, including password exactly as held, so the object should
            ' have been loaded in full before it is saved.
            ClsBaseDatos.Ejecutar("UPDATE usuario SET sistema = @p0, activo = @p1, entidad_id = @p2, usuario = @p3, password = @p4, superusuario = @p5, acceso = @p6 WHERE id = @p7",
                                  conn, trn, sistema, activo, entidad_id, usuario, password, superusuario, CInt(acceso), id)
            GuardarAdicionales(conn, trn)
        End Sub

        Private _Entidad As entidad
        Public Property Entidad As entidad
            Get
                ' A value given to the setter is kept only while its id equals entidad_id; setting
                ' an entity of id 9 while entidad_id is 4 makes the next read discard it and load
                ' entity 4. An entidad_id of 0 gives an empty entity without querying.
                If _Entidad Is Nothing OrElse _Entidad.id <> entidad_id Then
                    _Entidad = New entidad With {.id = entidad_id}
                    If entidad_id > 0 Then _Entidad.Refresh()
                End If
                Return _Entidad
            End Get
            Set(value As entidad)
                _Entidad = value
            End Set
        End Property

        Public ReadOnly Property nombre As String
            Get
                ' This and the next properties read through Entidad, so the first of them may
                ' query the database.
                Return Entidad.nombre
            End Get
        End Property

        Public ReadOnly Property apellido As String
            Get
                Return Entidad.apellido
            End Get
        End Property

        Public ReadOnly Property ApeyNom As String
            Get
                Return Entidad.ApeyNom
            End Get
        End Property

        Public ReadOnly Property v_FirstMail As String
            Get
                Return Entidad.v_FirstMail
            End Get
        End Property

        Public ReadOnly Property v_FirstTelefono As String
            Get
                Return Entidad.v_FirstTelefono
            End Get
        End Property

        ''' <summary>The same web id as vIdWebAdic, under the name that the web objects read and write.</summary>
        Public Property id_web As Integer
            Get
                ' Both names read and write vIdWebAdic, so they always hold the same value.
                Return vIdWebAdic
            End Get
            Set(value As Integer)
                vIdWebAdic = value
            End Set
        End Property
    End Class
End Namespace
