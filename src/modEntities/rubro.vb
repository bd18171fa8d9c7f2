Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A category of products; a rubro hangs from its parent through rubro_padre_id.</summary>
    Public Class rubro
        Inherits ClsAdicionales
        Public Property descripcion As String = ""
        Public Property orden As Integer
        Public Property rubro_padre_id As Integer

        Private Const COLUMNAS As String = "id, descripcion, orden, rubro_padre_id"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            descripcion = CStr(dr("descripcion"))
            orden = CInt(dr("orden"))
            rubro_padre_id = CInt(dr("rubro_padre_id"))
        End Sub

        Public Shared Function FillList(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of rubro)
            Return ClsBaseDatos.Lista(Of rubro)("SELECT " & COLUMNAS & " FROM rubro ORDER BY orden, id", conn, trn, Sub(o, dr) o.Cargar(dr))
        End Function

        ''' <summary>Reads the row again, on the session's connection and transaction.</summary>
        Public Sub Refresh()
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM rubro WHERE id = @p0", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, id)
        End Sub

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            ClsBaseDatos.Ejecutar("UPDATE rubro SET descripcion = @p0, orden = @p1, rubro_padre_id = @p2 WHERE id = @p3", conn, trn, descripcion, orden, rubro_padre_id, id)
            GuardarAdicionales(conn, trn)
        End Sub

        Private _Rubro_padre As rubro
        ''' <summary>The parent rubro; an empty one (id 0) where it has none.</summary>
        Public ReadOnly Property Rubro_padre As rubro
            Get
                If _Rubro_padre Is Nothing OrElse _Rubro_padre.id <> rubro_padre_id Then
                    _Rubro_padre = New rubro With {.id = rubro_padre_id}
                    If rubro_padre_id > 0 Then _Rubro_padre.Refresh()
                End If
                Return _Rubro_padre
            End Get
        End Property

        ''' <summary>This rubro, then its parent, its parent's parent, ... up to the top (a loop stops where it repeats).</summary>
        Public ReadOnly Property lstRubroYPadres As List(Of rubro)
            Get
                Dim lst As New List(Of rubro)
                Dim r As rubro = Me
                While r.id > 0 AndAlso Not lst.Exists(Function(x) x.id = r.id)
                    lst.Add(r)
                    r = r.Rubro_padre
                End While
                Return lst
            End Get
        End Property

        ''' <summary>The rubro and its products go to the web store.</summary>
        Public Property vEsWebAdic As Boolean
            Get
                Return getAdicional("ES WEB") = "1"
            End Get
            Set(value As Boolean)
                setAdicional("ES WEB", If(value, "1", "0"))
            End Set
        End Property

        ''' <summary>The web store shows the rubro in its menu.</summary>
        Public Property vEnMenuWebAdic As Boolean
            Get
                Return getAdicional("EN MENU WEB") = "1"
            End Get
            Set(value As Boolean)
                setAdicional("EN MENU WEB", If(value, "1", "0"))
            End Set
        End Property
    End Class
End Namespace
