Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A product sold as a set of other products (combo_producto).</summary>
    Public Class combo
        Public Property id As Integer
        Public Property producto_id As Integer

        ''' <summary>The combo that the product is; an empty one (id 0) where it is none.</summary>
        Public Shared Function FillByProducto(producto_id As Integer, conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As combo
            Dim c As New combo With {.producto_id = producto_id}
            ClsBaseDatos.Leer("SELECT id FROM combo WHERE producto_id = @p0 ORDER BY id LIMIT 1", conn, trn, Sub(dr) c.id = CInt(dr("id")), producto_id)
            Return c
        End Function

        Private _lstComboProducto As List(Of combo_producto)
        ''' <summary>The products that make the combo, with the quantity of each.</summary>
        Public ReadOnly Property lstComboProducto As List(Of combo_producto)
            Get
                If _lstComboProducto Is Nothing Then _lstComboProducto = combo_producto.FillListByCombo(id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lstComboProducto
            End Get
        End Property
    End Class
End Namespace
