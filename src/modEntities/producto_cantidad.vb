Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>The stock of a product in a warehouse.</summary>
    Public Class producto_cantidad
        Public Property id As Integer
        Public Property producto_id As Integer
        Public Property deposito_id As Integer
        Public Property cantidad As Decimal

        Private Const COLUMNAS As String = "id, producto_id, deposito_id, cantidad"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            producto_id = CInt(dr("producto_id"))
            deposito_id = CInt(dr("deposito_id"))
            cantidad = CDec(dr("cantidad"))
        End Sub

        Private Shared Function Consultar(condicion As String, conn As MySqlConnection, ParamArray valores() As Object) As List(Of producto_cantidad)
            Return ClsBaseDatos.Lista(Of producto_cantidad)("SELECT " & COLUMNAS & " FROM producto_cantidad " & condicion, conn, ClsVariablesSesion.Instancia.getTrn, Sub(o, dr) o.Cargar(dr), valores)
        End Function

        Public Shared Function FillListByProducto(producto_id As Integer, conn As MySqlConnection) As List(Of producto_cantidad)
            Return Consultar("WHERE producto_id = @p0 ORDER BY deposito_id", conn, producto_id)
        End Function

        Public Shared Function FillListByDepositoIds(deposito_ids As List(Of Integer), conn As MySqlConnection) As List(Of producto_cantidad)
            Return Consultar("WHERE FIND_IN_SET(deposito_id, @p0) ORDER BY producto_id, deposito_id", conn, ClsBaseDatos.Ids(deposito_ids))
        End Function

        ''' <summary>The stock of those products in those warehouses of those branches; a list of Nothing takes all.</summary>
        Public Shared Function FillListByProductoDepositoSucursalIds(producto_ids As List(Of Integer), deposito_ids As List(Of Integer), sucursal_ids As List(Of Integer), conn As MySqlConnection) As List(Of producto_cantidad)
            Return Consultar("WHERE (@p0 IS NULL OR FIND_IN_SET(producto_id, @p0)) AND (@p1 IS NULL OR FIND_IN_SET(deposito_id, @p1)) " &
                             "AND (@p2 IS NULL OR deposito_id IN (SELECT d.id FROM deposito d JOIN sector s ON s.id = d.sector_id WHERE FIND_IN_SET(s.sucursal_id, @p2))) " &
                             "ORDER BY producto_id, deposito_id", conn,
                             If(producto_ids Is Nothing, Nothing, ClsBaseDatos.Ids(producto_ids)), If(deposito_ids Is Nothing, Nothing, ClsBaseDatos.Ids(deposito_ids)),
                             If(sucursal_ids Is Nothing, Nothing, ClsBaseDatos.Ids(sucursal_ids)))
        End Function

        ''' <summary>Reads the stock of the product in the warehouse; with no row it is 0.</summary>
        Public Sub FillByProductoDeposito(producto_id As Integer, deposito_id As Integer, conn As MySqlConnection)
            Me.id = 0
            Me.producto_id = producto_id
            Me.deposito_id = deposito_id
            Me.cantidad = 0
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM producto_cantidad WHERE producto_id = @p0 AND deposito_id = @p1", conn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, producto_id, deposito_id)
        End Sub

        Private _Producto As producto
        Public Property Producto As producto
            Get
                If _Producto Is Nothing OrElse _Producto.id <> producto_id Then
                    _Producto = New producto With {.id = producto_id}
                    If producto_id > 0 Then _Producto.Refresh()
                End If
                Return _Producto
            End Get
            Set(value As producto)
                _Producto = value
            End Set
        End Property

        Private _Deposito As deposito
        Public ReadOnly Property Deposito As deposito
            Get
                If _Deposito Is Nothing OrElse _Deposito.id <> deposito_id Then
                    _Deposito = New deposito With {.id = deposito_id}
                    If deposito_id > 0 Then _Deposito.Refresh()
                End If
                Return _Deposito
            End Get
        End Property
    End Class
End Namespace
