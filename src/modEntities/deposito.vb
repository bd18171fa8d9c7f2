Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A warehouse: it belongs to a sector of a branch.</summary>
    Public Class deposito
        Inherits ClsAdicionales
        Public Property nombre As String = ""
        Public Property sector_id As Integer

        ''' <summary>
        ''' Cargar reads all three columns by name, so this list and Cargar must change together.
        ''' </summary>
        Private Const COLUMNAS As String = "id, nombre, sector_id"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            nombre = CStr(dr("nombre"))
            sector_id = CInt(dr("sector_id"))
        End Sub

        ''' <summary>
        ''' Every warehouse, ordered by id.
        ''' </summary>
        Public Shared Function FillList(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of deposito)
            Return ClsBaseDatos.Lista(Of deposito)("SELECT " & COLUMNAS & " FROM deposito ORDER BY id", conn, trn, Sub(o, dr) o.Cargar(dr))
        End Function

        ''' <summary>Reads the row again, on the session's connection and transaction.</summary>
        Public Sub Refresh()
            ' Uses the session's connection and transaction, not a caller's; when no row has this
            ' id, the properties keep their values.
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM deposito WHERE id = @p0", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, id)
        End Sub

        ''' <summary>
        ''' There is only an update path, so the row must already have its id. The extras are saved
        ''' after it on the same connection and transaction.
        ''' </summary>
        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            ClsBaseDatos.Ejecutar("UPDATE deposito SET nombre = @p0, sector_id = @p1 WHERE id = @p2", conn, trn, nombre, sector_id, id)
            GuardarAdicionales(conn, trn)
        End Sub

        Private _Sector As sector
        Public ReadOnly Property Sector As sector
            Get
                ' Rebuilt whenever sector_id changes; sector_id 0 gives an empty sector without a
                ' read.
                If _Sector Is Nothing OrElse _Sector.id <> sector_id Then
                    _Sector = New sector With {.id = sector_id}
                    If sector_id > 0 Then _Sector.Refresh()
                End If
                Return _Sector
            End Get
        End Property

        ''' <summary>The warehouse's stock is offered in the web store.</summary>
        Public Property vEsWebAdic As Boolean
            Get
                ' Only the text "1" reads as True; "0", any other text or a missing value reads as
                ' False.
                Return getAdicional("ES WEB") = "1"
            End Get
            Set(value As Boolean)
                ' Written back only as "1" or "0".
                setAdicional("ES WEB", If(value, "1", "0"))
            End Set
        End Property
    End Class
End Namespace
