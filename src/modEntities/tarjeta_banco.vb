Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A card that the company takes, known by its BIN (codigo: the first six digits of the card number).</summary>
    Public Class tarjeta_banco
        Public Property id As Integer
        Public Property codigo As String = ""

        Public Shared Function FillList(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of tarjeta_banco)
            Return ClsBaseDatos.Lista(Of tarjeta_banco)("SELECT id, codigo FROM tarjeta_banco ORDER BY id", conn, trn,
                                                        Sub(o, dr)
                                                            o.id = CInt(dr("id"))
                                                            o.codigo = CStr(dr("codigo"))
                                                        End Sub)
        End Function
    End Class
End Namespace
