Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A phone of an entity. The extra value defecto_mensaje = "1" marks the phones that messages go to by default.</summary>
    Public Class telefono
        Inherits ClsAdicionales
        Public Property entidad_id As Integer
        Public Property cod_area As String = ""
        Public Property numero As String = ""
        Public Property tipo As String = ""
        ''' <summary>Whose phone it is, or a note on it.</summary>
        Public Property observaciones As String = ""
        ''' <summary>The state of the row on screen: "N" new, "U" changed, "D" deleted.</summary>
        Public Property EstadoFila As Char

        Private _Entidad As entidad
        Public Property Entidad As entidad
            Get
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

        Public Shared Function FillListByEntidad(entidad_id As Integer, conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of telefono)
            Return ClsBaseDatos.Lista(Of telefono)("SELECT id, entidad_id, cod_area, numero, tipo, observaciones FROM telefono WHERE entidad_id = @p0 ORDER BY id", conn, trn,
                                                   Sub(o, dr)
                                                       o.id = CInt(dr("id"))
                                                       o.entidad_id = CInt(dr("entidad_id"))
                                                       o.cod_area = CStr(dr("cod_area"))
                                                       o.numero = CStr(dr("numero"))
                                                       o.tipo = CStr(dr("tipo"))
                                                       o.observaciones = CStr(dr("observaciones"))
                                                   End Sub, entidad_id)
        End Function

        ''' <summary>Ticked to send a message to it (on screen only).</summary>
        Public Property v_seleccionado As Boolean

        ''' <summary>Messages go to this phone by default (extra value defecto_mensaje).</summary>
        Public Property vAdicPredeterminado As Boolean
            Get
                Return getAdicional("defecto_mensaje") = "1"
            End Get
            Set(value As Boolean)
                setAdicional("defecto_mensaje", If(value, "1", "0"))
            End Set
        End Property

        ''' <summary>The same flag, as the column Defecto? of the phone selection shows it.</summary>
        Public ReadOnly Property v_es_mensajes_default As Boolean
            Get
                Return vAdicPredeterminado
            End Get
        End Property

        Public Function Insert(conn As MySqlConnection, trn As MySqlTransaction) As Integer
            id = ClsBaseDatos.Ejecutar("INSERT INTO telefono (entidad_id, cod_area, numero, tipo, observaciones) VALUES (@p0, @p1, @p2, @p3, @p4)", conn, trn,
                                       entidad_id, If(cod_area, ""), If(numero, ""), If(tipo, ""), If(observaciones, ""))
            GuardarAdicionales(conn, trn)
            Return id
        End Function

        Public Sub Update(conn As MySqlConnection, trn As MySqlTransaction)
            ClsBaseDatos.Ejecutar("UPDATE telefono SET entidad_id = @p0, cod_area = @p1, numero = @p2, tipo = @p3, observaciones = @p4 WHERE id = @p5", conn, trn,
                                  entidad_id, If(cod_area, ""), If(numero, ""), If(tipo, ""), If(observaciones, ""), id)
            GuardarAdicionales(conn, trn)
        End Sub
    End Class
End Namespace
