Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A delivery of a route sheet: the branch of the client that it goes to.</summary>
    Public Class hoja_ruta_comprobante
        Public Property id As Integer
        Public Property hoja_ruta_id As Integer
        Public Property cliente_sucursal_id As Integer

        Private _cliente_sucursal As cliente_sucursal

        Public ReadOnly Property Cliente_sucursal As cliente_sucursal
            Get
                If _cliente_sucursal Is Nothing Then
                    _cliente_sucursal = modEntities.cliente_sucursal.FillById(cliente_sucursal_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _cliente_sucursal
            End Get
        End Property

        Public Shared Function FillList(hoja_ruta_id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As List(Of hoja_ruta_comprobante)
            Dim lst As New List(Of hoja_ruta_comprobante)
            Using cmd As New MySqlCommand("SELECT id, hoja_ruta_id, cliente_sucursal_id FROM hoja_ruta_comprobante WHERE hoja_ruta_id = @hoja_ruta_id ORDER BY id", conn, trn)
                cmd.Parameters.AddWithValue("@hoja_ruta_id", hoja_ruta_id)
                Using dr = cmd.ExecuteReader()
                    While dr.Read()
                        lst.Add(New hoja_ruta_comprobante With {.id = dr.GetInt32("id"), .hoja_ruta_id = dr.GetInt32("hoja_ruta_id"),
                                                                .cliente_sucursal_id = dr.GetInt32("cliente_sucursal_id")})
                    End While
                End Using
            End Using
            Return lst
        End Function
    End Class
End Namespace
