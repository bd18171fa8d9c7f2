Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A branch (delivery address) of a client, with its place on the map.</summary>
    Public Class cliente_sucursal
        Inherits ClsAdicionales
        Public Property cliente_id As Integer
        Public Property nombre As String = ""
        Public Property direccion As String = ""
        ''' <summary>Kept in the columns latitud and longitud of the row.</summary>
        Public Property punto As punto = New punto
        Public Property localidad_id As Integer
        Public Property observaciones As String = ""
        Public Property zona_id As Integer

        Private _cliente As cliente

        Public Property Cliente As cliente
            Get
                ' Read only while the cache is empty. A Nothing result, when no client has
                ' cliente_id, leaves the cache empty, so the next get reads again. Once loaded,
                ' the client is kept even if cliente_id changes later.
                If _cliente Is Nothing Then
                    _cliente = modEntities.cliente.FillById(cliente_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _cliente
            End Get
            Set(value As cliente)
                _cliente = value
            End Set
        End Property

        Private _Zona As zona
        ''' <summary>The delivery zone of the branch.</summary>
        Public Property Zona As zona
            Get
                ' Built with only its id and never read from the database here; it is also kept
                ' when zona_id changes later.
                If _Zona Is Nothing Then _Zona = New zona With {.id = zona_id}
                Return _Zona
            End Get
            Set(value As zona)
                _Zona = value
            End Set
        End Property

        ''' <summary>
        ''' Cargar reads each of these by name, and latitud and longitud go into punto.
        ''' </summary>
        Private Const COLUMNAS As String = "id, cliente_id, nombre, direccion, latitud, longitud, localidad_id, observaciones, zona_id"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            cliente_id = CInt(dr("cliente_id"))
            nombre = CStr(dr("nombre"))
            direccion = CStr(dr("direccion"))
            ' A new punto is made on each load, so a punto object handed out earlier keeps its old
            ' coordinates.
            punto = New punto(CDbl(dr("latitud")), CDbl(dr("longitud")))
            localidad_id = CInt(dr("localidad_id"))
            observaciones = CStr(dr("observaciones"))
            zona_id = CInt(dr("zona_id"))
        End Sub

        ''' <summary>
        ''' The client's branches, ordered by id; when trn is left out, Nothing is passed.
        ''' </summary>
        Public Shared Function FillListByCliente(cliente_id As Integer, conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of cliente_sucursal)
            Return ClsBaseDatos.Lista(Of cliente_sucursal)("SELECT " & COLUMNAS & " FROM cliente_sucursal WHERE cliente_id = @p0 ORDER BY id", conn, trn, Sub(o, dr) o.Cargar(dr), cliente_id)
        End Function

        ''' <summary>Inserts the branch where it has no id yet, else updates it; then its extra values.</summary>
        Public Sub InsertUpdate(conn As MySqlConnection, trn As MySqlTransaction)
            ' The id decides the path: 0 inserts without an id column and takes Ejecutar's result
            ' as the id, while any other id goes to Update.
            If id = 0 Then
                ' Null strings are sent as "" and punto is split into latitud and longitud, in the
                ' same order as Update's first eight parameters.
                id = ClsBaseDatos.Ejecutar("INSERT INTO cliente_sucursal (cliente_id, nombre, direccion, latitud, longitud, localidad_id, observaciones, zona_id) " &
                                           "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)", conn, trn,
                                           cliente_id, If(nombre, ""), If(direccion, ""), punto.latitud, punto.longitud, localidad_id, If(observaciones, ""), zona_id)
                ' Extras are saved here only for inserts, because Update saves them itself, so
                ' each path saves them once.
                GuardarAdicionales(conn, trn)
            Else
                Update(conn, trn)
            End If
        End Sub

        ''' <summary>The branch of that id, or Nothing.</summary>
        Public Shared Function FillById(id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As cliente_sucursal
            Return ClsBaseDatos.Lista(Of cliente_sucursal)("SELECT " & COLUMNAS & " FROM cliente_sucursal WHERE id = @p0", conn, trn, Sub(o, dr) o.Cargar(dr), id).FirstOrDefault
        End Function

        Public Sub Update(conn As MySqlConnection, trn As MySqlTransaction)
            ' Arguments follow @p0 to @p8, with id last for the WHERE; null strings are sent as
            ' "".
            ClsBaseDatos.Ejecutar("UPDATE cliente_sucursal SET cliente_id = @p0, nombre = @p1, direccion = @p2, latitud = @p3, longitud = @p4, " &
                                  "localidad_id = @p5, observaciones = @p6, zona_id = @p7 WHERE id = @p8", conn, trn,
                                  cliente_id, If(nombre, ""), If(direccion, ""), punto.latitud, punto.longitud, localidad_id, If(observaciones, ""), zona_id, id)
            GuardarAdicionales(conn, trn)
        End Sub
    End Class
End Namespace
