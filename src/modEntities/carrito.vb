Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A sale cart of the ERP; the web orders are carts too.</summary>
    Public Class carrito
        Inherits ClsAdicionales

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            GuardarAdicionales(conn, trn)
        End Sub
    End Class
End Namespace
