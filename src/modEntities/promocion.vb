Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A promotion: its dates and its lines (promocion_linea).</summary>
    Public Class promocion
        Inherits ClsAdicionales
        Public Property descripcion As String = ""
        Public Property tipo As String = ""
        ''' <summary>
        ''' 1900-01-01 is the unset value, and the line search reads an end date on or before it as
        ''' a promotion with no end.
        ''' </summary>
        Public Property fecha_inicio As DateTime = New DateTime(1900, 1, 1)
        Public Property fecha_fin As DateTime = New DateTime(1900, 1, 1)
        ''' <summary>The promotion is withdrawn (column dada_de_baja).</summary>
        Public Property vDadaDeBaja As Boolean

        ''' <summary>
        ''' This list is shared by Refresh and Cargar, so it must name every column that Cargar
        ''' reads from dr.
        ''' </summary>
        Private Const COLUMNAS As String = "id, descripcion, tipo, fecha_inicio, fecha_fin, dada_de_baja"

        ''' <summary>
        ''' Fills this object from one record; Refresh hands it to ClsBaseDatos.Leer as the callback
        ''' for the row.
        ''' </summary>
        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            descripcion = CStr(dr("descripcion"))
            tipo = CStr(dr("tipo"))
            fecha_inicio = CDate(dr("fecha_inicio"))
            fecha_fin = CDate(dr("fecha_fin"))
            vDadaDeBaja = CBool(dr("dada_de_baja"))
        End Sub

        ''' <summary>Reads the row again, on the session's connection and transaction.</summary>
        Public Sub Refresh()
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM promocion WHERE id = @p0", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, id)
            ' Dropping the cached lines makes the next read of lstPromocionLinea load them again,
            ' so they match the promotion just read.
            _lstPromocionLinea = Nothing
        End Sub

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            ' Writes only the header columns; the lines in lstPromocionLinea are not saved here.
            ClsBaseDatos.Ejecutar("UPDATE promocion SET descripcion = @p0, tipo = @p1, fecha_inicio = @p2, fecha_fin = @p3, dada_de_baja = @p4 WHERE id = @p5",
                                  conn, trn, descripcion, tipo, fecha_inicio, fecha_fin, vDadaDeBaja, id)
            ' The extra values are saved after the row, on the same connection and transaction.
            GuardarAdicionales(conn, trn)
        End Sub

        Private _lstPromocionLinea As List(Of promocion_linea)
        ''' <summary>The promotion's lines, read once; each line's Promocion is this object.</summary>
        Public ReadOnly Property lstPromocionLinea As List(Of promocion_linea)
            Get
                If _lstPromocionLinea Is Nothing Then
                    _lstPromocionLinea = promocion_linea.FillListByPromocion(id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    ' Points each line back at this object, so the Promocion getter of a line
                    ' returns it without another read, as long as promocion_id equals id.
                    _lstPromocionLinea.ForEach(Sub(pl) pl.Promocion = Me)
                End If
                Return _lstPromocionLinea
            End Get
        End Property
    End Class
End Namespace
