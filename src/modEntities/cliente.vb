Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A client of the company; its person (entidad) holds its name and phones.</summary>
    Public Class cliente
        Inherits ClsAdicionales
        Public Property entidad_id As Integer
        Public Property sucursal_id As Integer
        Public Property profesion_id As Integer
        Public Property ocupacion_id As Integer
        ''' <summary>
        ''' Starts at the not-set date that dbCOLUMNS.getDefaultValue gives for DateTime, so a
        ''' client saved without a date gets that marker rather than DateTime's own minimum.
        ''' </summary>
        Public Property fecha_alta As DateTime = CDate(dbCOLUMNS.getDefaultValue(GetType(DateTime)))
        Public Property legajo As String = ""
        ''' <summary>How the row is saved by InsertUpdate: "N" inserted (with its id), else updated.</summary>
        Public Property EstadoFila_cliente As Char

        ''' <summary>
        ''' The column list shared by FillBycliente and FillById; Cargar reads each of these columns
        ''' by name, so any column it reads must stay listed here.
        ''' </summary>
        Private Const COLUMNAS As String = "id, entidad_id, sucursal_id, profesion_id, ocupacion_id, fecha_alta, legajo"

        ''' <summary>
        ''' Fills every stored property from one row and serves as the row callback for both reads.
        ''' The branch cache is dropped so lst_Cliente_sucursal is read again for the id just
        ''' loaded.
        ''' </summary>
        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            entidad_id = CInt(dr("entidad_id"))
            sucursal_id = CInt(dr("sucursal_id"))
            profesion_id = CInt(dr("profesion_id"))
            ocupacion_id = CInt(dr("ocupacion_id"))
            fecha_alta = CDate(dr("fecha_alta"))
            legajo = CStr(dr("legajo"))
            _lst_Cliente_sucursal = Nothing
        End Sub

        ''' <summary>Reads the client of that entity into this one; with none, entidad_id stays 0.</summary>
        Public Sub FillBycliente(entidad_id As Integer, conn As MySqlConnection)
            ' Reset first so that, when no cliente row has this entity, entidad_id ends at 0 and
            ' tells the caller so; the other properties keep whatever values they already had.
            Me.entidad_id = 0
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM cliente WHERE entidad_id = @p0 ORDER BY id LIMIT 1", conn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, entidad_id)
        End Sub

        ''' <summary>Takes the entity as the client's person.</summary>
        Public Sub cargarPropiedadesEntidad(e As entidad)
            ' Order matters: the entity is cached first, then entidad_id takes its id, so the
            ' getter's id check passes and keeps this object without reading it again. e must not
            ' be Nothing, as its id is read.
            Entidad = e
            entidad_id = e.id
        End Sub

        ''' <summary>Inserts the client when EstadoFila_cliente is "N", else updates it; then its extra values.</summary>
        Public Sub InsertUpdate(conn As MySqlConnection, trn As MySqlTransaction)
            ' "N" is the only value that inserts; any other value, an unset property included,
            ' updates the row with this id.
            If EstadoFila_cliente = "N"c Then
                ' An id above 0 is sent as @p0 so the row keeps it; with id 0 a null goes instead,
                ' and id is then set to what Ejecutar returns. The @pN names follow the argument
                ' order, so values and columns must stay aligned.
                id = ClsBaseDatos.Ejecutar("INSERT INTO cliente (id, entidad_id, sucursal_id, profesion_id, ocupacion_id, fecha_alta, legajo) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                                           conn, trn, If(id > 0, CObj(id), Nothing), entidad_id, sucursal_id, profesion_id, ocupacion_id, fecha_alta, legajo)
            Else
                ' Here id is the last argument, matching @p6 in the WHERE.
                ClsBaseDatos.Ejecutar("UPDATE cliente SET entidad_id = @p0, sucursal_id = @p1, profesion_id = @p2, ocupacion_id = @p3, fecha_alta = @p4, legajo = @p5 WHERE id = @p6",
                                      conn, trn, entidad_id, sucursal_id, profesion_id, ocupacion_id, fecha_alta, legajo, id)
            End If
            ' Runs on both paths, and on the insert path only after id has been set.
            GuardarAdicionales(conn, trn)
        End Sub

        Private _Entidad As entidad
        Public Property Entidad As entidad
            Get
                ' Rebuilt whenever entidad_id no longer matches the cached entity, so changing
                ' entidad_id is enough to switch persons. With entidad_id 0 an empty entidad with
                ' id 0 comes back and nothing is read; otherwise Refresh loads it on the session's
                ' connection and transaction.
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

        Private _lst_Cliente_sucursal As List(Of cliente_sucursal)
        ''' <summary>The client's branches (delivery addresses).</summary>
        Public ReadOnly Property lst_Cliente_sucursal As List(Of cliente_sucursal)
            Get
                ' Read once per load on the session's connection and transaction, and cleared
                ' again by Cargar; with id 0 it asks for the branches of client 0.
                If _lst_Cliente_sucursal Is Nothing Then _lst_Cliente_sucursal = cliente_sucursal.FillListByCliente(id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lst_Cliente_sucursal
            End Get
        End Property

        ''' <summary>The first phone of the client's person, area code and number together, or "".</summary>
        Public ReadOnly Property v_FirstTelefono As String
            Get
                Dim s As String = ""
                ' Area code and number are joined with no separator, unlike
                ' entidad.v_FirstTelefono: "11" and "4555" give "114555" here but "11 4555" there.
                ' The query uses entidad_id directly, so Entidad is not loaded; with no phone the
                ' result stays "".
                ClsBaseDatos.Leer("SELECT CONCAT(cod_area, numero) FROM telefono WHERE entidad_id = @p0 ORDER BY id LIMIT 1", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn,
                                  Sub(dr) s = CStr(dr(0)), entidad_id)
                Return s
            End Get
        End Property

        ''' <summary>Surname and name of the client's person.</summary>
        Public ReadOnly Property ApeyNom As String
            Get
                Return If(Entidad Is Nothing, "", Entidad.ApeyNom)
            End Get
        End Property

        Public ReadOnly Property nro_documento As String
            Get
                Return If(Entidad Is Nothing, "", Entidad.nro_documento)
            End Get
        End Property

        Public ReadOnly Property v_FirstMail As String
            Get
                Return If(Entidad Is Nothing, "", Entidad.v_FirstMail)
            End Get
        End Property

        ''' <summary>The client of that person, or Nothing.</summary>
        Public Shared Function FillByEntidadId(entidad_id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As cliente
            ' Only id and entidad_id are read, and the rest keep their initial values (legajo "",
            ' fecha_alta the not-set date), so FillById is needed for the full row. If several
            ' clients share the entity, the lowest id wins.
            Return ClsBaseDatos.Lista(Of cliente)("SELECT id, entidad_id FROM cliente WHERE entidad_id = @p0 ORDER BY id LIMIT 1", conn, trn,
                                                  Sub(o, dr)
                                                      o.id = CInt(dr("id"))
                                                      o.entidad_id = CInt(dr("entidad_id"))
                                                  End Sub, entidad_id).FirstOrDefault
        End Function

        ''' <summary>The client of that id, or Nothing.</summary>
        Public Shared Function FillById(id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As cliente
            ' Reads the full row through Cargar; FirstOrDefault gives Nothing when no row has this
            ' id.
            Return ClsBaseDatos.Lista(Of cliente)("SELECT " & COLUMNAS & " FROM cliente WHERE id = @p0", conn, trn, Sub(o, dr) o.Cargar(dr), id).FirstOrDefault
        End Function
    End Class
End Namespace
