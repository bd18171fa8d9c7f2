Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A person or company: client, supplier or user of the ERP.</summary>
    Public Class entidad
        Inherits ClsAdicionales
        Public Property apellido As String = ""
        Public Property nombre As String = ""
        ''' <summary>The tax condition: "CONSUMIDOR FINAL", "MONOTRIBUTISTA", "RESPONSABLE INSCRIPTO", "EXENTO".</summary>
        Public Property iva As String = ""
        Public Property tipo_documento As String = ""
        Public Property nro_documento As String = ""
        Public Property cuil As String = ""
        ''' <summary>
        ''' Stored in the entity's own row; nothing here keeps them in step with lstMail or
        ''' lst_Telefono.
        ''' </summary>
        Public Property tienemail As Boolean
        Public Property tienetelefono As Boolean
        Public Property domicilio As String = ""
        Public Property localidad_id As Integer

        ''' <summary>
        ''' Cargar reads each of these columns by name.
        ''' </summary>
        Private Const COLUMNAS As String = "id, apellido, nombre, iva, tipo_documento, nro_documento, cuil, tienemail, tienetelefono, domicilio, localidad_id"

        ''' <summary>
        ''' Fills every stored property. The mail and phone caches are dropped so they are read
        ''' again for the loaded id, but the Cliente cache is left as it is.
        ''' </summary>
        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            apellido = CStr(dr("apellido"))
            nombre = CStr(dr("nombre"))
            iva = CStr(dr("iva"))
            tipo_documento = CStr(dr("tipo_documento"))
            nro_documento = CStr(dr("nro_documento"))
            cuil = CStr(dr("cuil"))
            tienemail = CBool(dr("tienemail"))
            tienetelefono = CBool(dr("tienetelefono"))
            domicilio = CStr(dr("domicilio"))
            localidad_id = CInt(dr("localidad_id"))
            _lstMail = Nothing
            _lst_Telefono = Nothing
        End Sub

        ''' <summary>The person of that id, or Nothing.</summary>
        Public Shared Function FillById(id As Integer, conn As MySql.Data.MySqlClient.MySqlConnection, trn As MySql.Data.MySqlClient.MySqlTransaction) As entidad
            ' Nothing when no row has this id.
            Dim lst = ClsBaseDatos.Lista(Of entidad)("SELECT " & COLUMNAS & " FROM entidad WHERE id = @p0", conn, trn, Sub(o, dr) o.Cargar(dr), id)
            Return lst.FirstOrDefault
        End Function

        ''' <summary>The entities of that web id (extra value ID WEB).</summary>
        Public Shared Function FillListbyIdWeb(id_web As Integer, conn As MySqlConnection) As List(Of entidad)
            ' Matches entities through their extra values: an adicional row for table 'entidad'
            ' with key 'ID WEB' whose valor equals the id as text, so 42 is compared as "42".
            ' Several entities can carry the same value, hence a list ordered by id; the caller's
            ' connection is used with the session's transaction.
            Return ClsBaseDatos.Lista(Of entidad)("SELECT " & COLUMNAS & " FROM entidad e WHERE EXISTS (SELECT 1 FROM adicional a WHERE a.tabla = 'entidad' " &
                                                  "AND a.registro_id = e.id AND a.clave = 'ID WEB' AND a.valor = @p0) ORDER BY e.id",
                                                  conn, ClsVariablesSesion.Instancia.getTrn, Sub(o, dr) o.Cargar(dr), CStr(id_web))
        End Function

        ''' <summary>Inserts the entity where it has no id yet, else updates it; then its extra values.</summary>
        Public Sub InsertUpdate(conn As MySqlConnection, trn As MySqlTransaction)
            ' One array serves both statements: the first ten values fill @p0 to @p9 of the
            ' insert, and the update also uses id as @p10 in its WHERE. The order here must match
            ' both column lists. Apellido, nombre and domicilio are sent as "" when Nothing.
            Dim valores As Object() = {If(apellido, ""), If(nombre, ""), iva, tipo_documento, nro_documento, cuil, tienemail, tienetelefono, If(domicilio, ""), localidad_id, id}
            ' Id 0 means the entity is not yet stored, and Ejecutar's result then becomes the id.
            If id = 0 Then
                id = ClsBaseDatos.Ejecutar("INSERT INTO entidad (apellido, nombre, iva, tipo_documento, nro_documento, cuil, tienemail, tienetelefono, domicilio, localidad_id) " &
                                           "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)", conn, trn, valores)
            Else
                ClsBaseDatos.Ejecutar("UPDATE entidad SET apellido = @p0, nombre = @p1, iva = @p2, tipo_documento = @p3, nro_documento = @p4, cuil = @p5, " &
                                      "tienemail = @p6, tienetelefono = @p7, domicilio = @p8, localidad_id = @p9 WHERE id = @p10", conn, trn, valores)
            End If
            ' Runs on both paths, and on the insert path only after id has been set.
            GuardarAdicionales(conn, trn)
        End Sub

        Private _lstMail As List(Of mail)
        ''' <summary>Its mail addresses.</summary>
        Public ReadOnly Property lstMail As List(Of mail)
            Get
                ' Read once per load on the session's connection and transaction; Cargar clears
                ' it.
                If _lstMail Is Nothing Then _lstMail = mail.FillListByEntidad(id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lstMail
            End Get
        End Property

        Private _lst_Telefono As List(Of telefono)
        ''' <summary>Its phones.</summary>
        Public ReadOnly Property lst_Telefono As List(Of telefono)
            Get
                ' Read once per load on the session's connection and transaction; Cargar clears
                ' it.
                If _lst_Telefono Is Nothing Then _lst_Telefono = telefono.FillListByEntidad(id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lst_Telefono
            End Get
        End Property

        ''' <summary>Reads the row again, on the session's connection and transaction.</summary>
        Public Sub Refresh()
            ' Runs Cargar on the row with this id; with no row, the properties keep their values.
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM entidad WHERE id = @p0", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, id)
        End Sub

        Public ReadOnly Property ApeyNom As String
            Get
                ' Trimmed so a missing part leaves no stray space: apellido "" and nombre "Ana"
                ' give "Ana".
                Return (apellido & " " & nombre).Trim
            End Get
        End Property

        ''' <summary>The first of its mail addresses (table mail), or "".</summary>
        Public ReadOnly Property v_FirstMail As String
            Get
                Dim s As String = ""
                ' Joined as direccion, "@" and dominio, so "a" and "b" give "a@b". The mail is
                ' read again on every use and not cached; with no mail the result stays "".
                ClsBaseDatos.Leer("SELECT direccion, dominio FROM mail WHERE entidad_id = @p0 ORDER BY id LIMIT 1", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn,
                                  Sub(dr) s = CStr(dr("direccion")) & "@" & CStr(dr("dominio")), id)
                Return s
            End Get
        End Property

        ''' <summary>The first of its phones (table telefono), area code and number, or "".</summary>
        Public ReadOnly Property v_FirstTelefono As String
            Get
                Dim s As String = ""
                ' The parts are joined with one space and trimmed: "11" and "4555" give "11 4555",
                ' while "" and "4555" give "4555". The phone is read again on every use; with none
                ' the result is "".
                ClsBaseDatos.Leer("SELECT cod_area, numero FROM telefono WHERE entidad_id = @p0 ORDER BY id LIMIT 1", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn,
                                  Sub(dr) s = (CStr(dr("cod_area")) & " " & CStr(dr("numero"))).Trim, id)
                Return s
            End Get
        End Property

        ''' <summary>The tax condition as the web store numbers it: 1 consumidor final, 2 monotributista, 3 responsable inscripto, 4 exento, 0 other.</summary>
        Public ReadOnly Property vIvaCondition As Integer
            Get
                ' Only these four exact texts map to a number; any other text, "" included, gives
                ' 0.
                Select Case iva
                    Case "CONSUMIDOR FINAL" : Return 1
                    Case "MONOTRIBUTISTA" : Return 2
                    Case "RESPONSABLE INSCRIPTO" : Return 3
                    Case "EXENTO" : Return 4
                End Select
                Return 0
            End Get
        End Property

        ''' <summary>The same web id as vIdWebAdic, under the name that the web objects read.</summary>
        Public Property id_web As Integer
            Get
                ' Getter and setter both go through vIdWebAdic, so either name changes the same
                ' value.
                Return vIdWebAdic
            End Get
            Set(value As Integer)
                vIdWebAdic = value
            End Set
        End Property

        ''' <summary>Surname and name, as the payment concepts show it (the same as ApeyNom).</summary>
        Public ReadOnly Property AyN As String
            Get
                Return ApeyNom
            End Get
        End Property

        ''' <summary>The first of its mail addresses, or an empty one.</summary>
        Public ReadOnly Property vFirstMail As mail
            Get
                ' Never Nothing: with no mail row the result carries only entidad_id, and its id
                ' stays 0.
                Dim m As New mail With {.entidad_id = id}
                ClsBaseDatos.Leer("SELECT id, direccion, dominio FROM mail WHERE entidad_id = @p0 ORDER BY id LIMIT 1", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn,
                                  Sub(dr)
                                      m.id = CInt(dr("id"))
                                      m.direccion = CStr(dr("direccion"))
                                      m.dominio = CStr(dr("dominio"))
                                  End Sub, id)
                Return m
            End Get
        End Property

        Private _Cliente As cliente
        ''' <summary>The person as a client, or Nothing.</summary>
        Public ReadOnly Property Cliente As cliente
            Get
                ' Read while the cache is empty; a Nothing result leaves the cache empty, so the
                ' next get reads again. Cargar does not clear it, so after id changes and Refresh
                ' runs, the old client stays.
                If _Cliente Is Nothing Then _Cliente = cliente.FillByEntidadId(id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _Cliente
            End Get
        End Property
    End Class
End Namespace
