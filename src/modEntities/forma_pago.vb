Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A payment form, with the account (cuenta) its payments go to. A web payment platform's form names it in its web id.</summary>
    Public Class forma_pago
        Inherits ClsAdicionales
        Public Property cuenta_id As Integer

        Public Shared Function FillList(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of forma_pago)
            Return ClsBaseDatos.Lista(Of forma_pago)("SELECT id, cuenta_id FROM forma_pago ORDER BY id", conn, trn,
                                                     Sub(o, dr)
                                                         o.id = CInt(dr("id"))
                                                         o.cuenta_id = CInt(dr("cuenta_id"))
                                                     End Sub)
        End Function

        ''' <summary>The web payment platform of the form ("Mobbex", "MercadoPago" ...), as the invoices name it in id_pago_web.</summary>
        Public Shadows Property vIdWebAdic As String
            Get
                Return getAdicional("ID WEB")
            End Get
            Set(value As String)
                setAdicional("ID WEB", value)
            End Set
        End Property
    End Class
End Namespace
