Namespace modEntities
    ''' <summary>A sector of a branch; its tipo says what it does ("VENTA": it sells).</summary>
    Public Class sector
        Public Property id As Integer
        Public Property tipo As String = ""
        Public Property sucursal_id As Integer

        ''' <summary>
        ''' Refresh selects exactly these columns and Cargar reads each one by name, so a column
        ''' added to Cargar must also be added here.
        ''' </summary>
        Private Const COLUMNAS As String = "id, tipo, sucursal_id"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            tipo = CStr(dr("tipo"))
            sucursal_id = CInt(dr("sucursal_id"))
        End Sub

        ''' <summary>Reads the row again, on the session's connection and transaction.</summary>
        Public Sub Refresh()
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM sector WHERE id = @p0", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, id)
        End Sub

        Public ReadOnly Property vEsTipoVenta As Boolean
            Get
                Return tipo = "VENTA"
            End Get
        End Property

        Private _Sucursal As sucursal
        Public ReadOnly Property Sucursal As sucursal
            Get
                ' The cached branch is reused only while its id still equals sucursal_id; changing
                ' sucursal_id from 5 to 7 makes the next read load branch 7, and an id of 0 gives
                ' an empty branch without querying the database.
                If _Sucursal Is Nothing OrElse _Sucursal.id <> sucursal_id Then
                    _Sucursal = New sucursal With {.id = sucursal_id}
                    If sucursal_id > 0 Then _Sucursal.Refresh()
                End If
                Return _Sucursal
            End Get
        End Property
    End Class
End Namespace
