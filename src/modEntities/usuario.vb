Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A user of the ERP; the users of the web store have sistema "VENTA ONLINE".</summary>
    Public Class usuario
        Inherits ClsAdicionales
        Public Property sistema As String = ""
        Public Property activo As Boolean
        Public Property entidad_id As Integer

        Private Const COLUMNAS As String = "id, sistema, activo, entidad_id"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            sistema = CStr(dr("sistema"))
            activo = CBool(dr("activo"))
            entidad_id = CInt(dr("entidad_id"))
        End Sub

        Public Shared Function FillList(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of usuario)
            Return ClsBaseDatos.Lista(Of usuario)("SELECT " & COLUMNAS & " FROM usuario ORDER BY id", conn, trn, Sub(o, dr) o.Cargar(dr))
        End Function

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            ClsBaseDatos.Ejecutar("UPDATE usuario SET sistema = @p0, activo = @p1, entidad_id = @p2 WHERE id = @p3", conn, trn, sistema, activo, entidad_id, id)
            GuardarAdicionales(conn, trn)
        End Sub

        Private _Entidad As entidad
        Public ReadOnly Property Entidad As entidad
            Get
                If _Entidad Is Nothing OrElse _Entidad.id <> entidad_id Then
                    _Entidad = New entidad With {.id = entidad_id}
                    If entidad_id > 0 Then _Entidad.Refresh()
                End If
                Return _Entidad
            End Get
        End Property

        Public ReadOnly Property nombre As String
            Get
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

        ''' <summary>The user's id in the web store (0: not sent yet).</summary>
        Public Property vIdWebAdic As Integer
            Get
                Return CInt(Val(getAdicional("ID WEB")))
            End Get
            Set(value As Integer)
                setAdicional("ID WEB", value)
            End Set
        End Property

        ''' <summary>The same web id as vIdWebAdic, under the name that the web objects read and write.</summary>
        Public Property id_web As Integer
            Get
                Return vIdWebAdic
            End Get
            Set(value As Integer)
                vIdWebAdic = value
            End Set
        End Property
    End Class
End Namespace
