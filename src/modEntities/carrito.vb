Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A sale cart of the ERP; the web orders are carts too.</summary>
    Public Class carrito
        Inherits ClsAdicionales

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            GuardarAdicionales(conn, trn)
        End Sub

        ''' <summary>The cart's order id in the web store (0: none).</summary>
        Public Property vIdWebAdic As Integer
            Get
                Return CInt(Val(getAdicional("ID WEB")))
            End Get
            Set(value As Integer)
                setAdicional("ID WEB", value)
            End Set
        End Property
    End Class
End Namespace
