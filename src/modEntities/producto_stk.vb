Namespace modEntities
    ''' <summary>
    ''' The stock of a product kept per item (lot, serial number) in a warehouse. The searches give
    ''' one row per product and warehouse, with the items' quantities summed.
    ''' </summary>
    Public Class producto_stk
        Public Property id As Integer
        Public Property producto_id As Integer
        Public Property cantidad As Decimal
        ''' <summary>The warehouse where the items are.</summary>
        Public Property v_deposito_id As Integer

        ''' <summary>
        ''' The search of the stock screen, as the product sync calls it: soloConStock leaves out
        ''' what has no stock; ids (when not empty) limits it to those rows; a branch, sector,
        ''' warehouse or product of 0 and a sector type "" take all. The other arguments are
        ''' filters of that screen that these calls leave at their empty values; they are not applied.
        ''' </summary>
        Public Shared Function FillListByParameters(soloConStock As Boolean, ids As List(Of Integer), filtro3 As String, sucursal_id As Integer, sector_id As Integer,
                                                    deposito_id As Integer, filtro7 As Boolean, filtro8 As Integer, filtro9 As String, filtro10 As Boolean, filtro11 As Boolean,
                                                    filtro12 As Object, tipoSector As String, producto_id As Integer, filtro15 As Integer, filtro16 As Object, filtro17 As Boolean,
                                                    filtro18 As Object, filtro19 As Boolean, filtro20 As Object, desde As Date, hasta As Date, filtro23 As Boolean,
                                                    filtro24 As Integer, filtro25 As Decimal, filtro26 As Object, filtro27 As Object) As List(Of producto_stk)
            Return Buscar(soloConStock, ids, sucursal_id, sector_id, deposito_id, tipoSector, producto_id)
        End Function

        ''' <summary>The same search as called from the combo stock: five text filters first, left empty.</summary>
        Public Shared Function FillListByParameters(soloConStock As Boolean, filtro2 As String, filtro3 As String, filtro4 As String, filtro5 As String, filtro6 As String,
                                                    sucursal_id As Integer, sector_id As Integer, deposito_id As Integer, filtro10 As Boolean, filtro11 As Integer,
                                                    filtro12 As String, filtro13 As Boolean, filtro14 As Boolean, filtro15 As Object, tipoSector As String, producto_id As Integer,
                                                    filtro18 As Integer, filtro19 As Object, filtro20 As Boolean, filtro21 As Object, filtro22 As Boolean, filtro23 As Object,
                                                    desde As Date, hasta As Date, filtro26 As Boolean, filtro27 As Integer, filtro28 As Boolean, filtro29 As Decimal,
                                                    filtro30 As Object, filtro31 As Object) As List(Of producto_stk)
            Return Buscar(soloConStock, Nothing, sucursal_id, sector_id, deposito_id, tipoSector, producto_id)
        End Function

        Private Shared Function Buscar(soloConStock As Boolean, ids As List(Of Integer), sucursal_id As Integer, sector_id As Integer, deposito_id As Integer,
                                       tipoSector As String, producto_id As Integer) As List(Of producto_stk)
            Dim sql = "SELECT MIN(ps.id) AS id, ps.producto_id, ps.deposito_id, SUM(ps.cantidad) AS cantidad FROM producto_stk ps " &
                      "JOIN deposito d ON d.id = ps.deposito_id JOIN sector s ON s.id = d.sector_id " &
                      "WHERE (@p0 = 0 OR ps.producto_id = @p0) AND (@p1 = 0 OR s.sucursal_id = @p1) AND (@p2 = 0 OR d.sector_id = @p2) " &
                      "AND (@p3 = 0 OR ps.deposito_id = @p3) AND (@p4 = '' OR s.tipo = @p4) AND (@p5 = '' OR FIND_IN_SET(ps.id, @p5)) " &
                      "GROUP BY ps.producto_id, ps.deposito_id" & If(soloConStock, " HAVING SUM(ps.cantidad) > 0", "") & " ORDER BY ps.producto_id, ps.deposito_id"
            Return ClsBaseDatos.Lista(Of producto_stk)(sql, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn,
                                                      Sub(o, dr)
                                                          o.id = CInt(dr("id"))
                                                          o.producto_id = CInt(dr("producto_id"))
                                                          o.v_deposito_id = CInt(dr("deposito_id"))
                                                          o.cantidad = CDec(dr("cantidad"))
                                                      End Sub,
                                                      producto_id, sucursal_id, sector_id, deposito_id, If(tipoSector, ""), ClsBaseDatos.Ids(ids))
        End Function

        Private _Producto As producto
        Public ReadOnly Property Producto As producto
            Get
                If _Producto Is Nothing OrElse _Producto.id <> producto_id Then
                    _Producto = New producto With {.id = producto_id}
                    If producto_id > 0 Then _Producto.Refresh()
                End If
                Return _Producto
            End Get
        End Property
    End Class
End Namespace
