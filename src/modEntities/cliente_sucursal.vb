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
                If _Zona Is Nothing OrElse _Zona.id <> zona_id Then _Zona = New zona With {.id = zona_id}
                Return _Zona
            End Get
            Set(value As zona)
                _Zona = value
            End Set
        End Property

        ''' <summary>The branch's address id in the web store (0: none).</summary>
        Public Property vIdWebAdic As Integer
            Get
                Return CInt(Val(getAdicional("ID WEB")))
            End Get
            Set(value As Integer)
                setAdicional("ID WEB", value)
            End Set
        End Property

        Public Shared Function FillListByCliente(cliente_id As Integer, conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of cliente_sucursal)
            Return ClsBaseDatos.Lista(Of cliente_sucursal)("SELECT id, cliente_id, nombre, direccion, latitud, longitud, localidad_id, observaciones, zona_id FROM cliente_sucursal " &
                                                           "WHERE cliente_id = @p0 ORDER BY id", conn, trn,
                                                           Sub(o, dr)
                                                               o.id = CInt(dr("id"))
                                                               o.cliente_id = CInt(dr("cliente_id"))
                                                               o.nombre = CStr(dr("nombre"))
                                                               o.direccion = CStr(dr("direccion"))
                                                               o.punto = New punto(CDbl(dr("latitud")), CDbl(dr("longitud")))
                                                               o.localidad_id = CInt(dr("localidad_id"))
                                                               o.observaciones = CStr(dr("observaciones"))
                                                               o.zona_id = CInt(dr("zona_id"))
                                                           End Sub, cliente_id)
        End Function

        ''' <summary>Inserts the branch where it has no id yet, else updates it; then its extra values.</summary>
        Public Sub InsertUpdate(conn As MySqlConnection, trn As MySqlTransaction)
            If id = 0 Then
                id = ClsBaseDatos.Ejecutar("INSERT INTO cliente_sucursal (cliente_id, nombre, direccion, latitud, longitud, localidad_id, observaciones, zona_id) " &
                                           "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)", conn, trn,
                                           cliente_id, nombre, direccion, punto.latitud, punto.longitud, localidad_id, observaciones, zona_id)
                GuardarAdicionales(conn, trn)
            Else
                Update(conn, trn)
            End If
        End Sub

        ''' <summary>The branch of that id, or Nothing.</summary>
        Public Shared Function FillById(id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As cliente_sucursal
            Using cmd As New MySqlCommand("SELECT id, cliente_id, nombre, direccion, latitud, longitud, localidad_id, observaciones, zona_id FROM cliente_sucursal WHERE id = @id", conn, trn)
                cmd.Parameters.AddWithValue("@id", id)
                Using dr = cmd.ExecuteReader()
                    If Not dr.Read() Then Return Nothing
                    Return New cliente_sucursal With {.id = dr.GetInt32("id"), .cliente_id = dr.GetInt32("cliente_id"), .nombre = dr.GetString("nombre"),
                        .direccion = dr.GetString("direccion"), .punto = New punto With {.latitud = dr.GetDouble("latitud"), .longitud = dr.GetDouble("longitud")},
                        .localidad_id = dr.GetInt32("localidad_id"), .observaciones = dr.GetString("observaciones"), .zona_id = dr.GetInt32("zona_id")}
                End Using
            End Using
        End Function

        Public Sub Update(conn As MySqlConnection, trn As MySqlTransaction)
            Using cmd As New MySqlCommand("UPDATE cliente_sucursal SET cliente_id = @cliente_id, nombre = @nombre, direccion = @direccion, " &
                                          "latitud = @latitud, longitud = @longitud, localidad_id = @localidad_id, observaciones = @observaciones, zona_id = @zona_id WHERE id = @id", conn, trn)
                cmd.Parameters.AddWithValue("@localidad_id", localidad_id)
                cmd.Parameters.AddWithValue("@observaciones", If(observaciones, ""))
                cmd.Parameters.AddWithValue("@zona_id", zona_id)
                cmd.Parameters.AddWithValue("@cliente_id", cliente_id)
                cmd.Parameters.AddWithValue("@nombre", If(nombre, ""))
                cmd.Parameters.AddWithValue("@direccion", If(direccion, ""))
                cmd.Parameters.AddWithValue("@latitud", punto.latitud)
                cmd.Parameters.AddWithValue("@longitud", punto.longitud)
                cmd.Parameters.AddWithValue("@id", id)
                cmd.ExecuteNonQuery()
            End Using
            GuardarAdicionales(conn, trn)
        End Sub
    End Class
End Namespace
