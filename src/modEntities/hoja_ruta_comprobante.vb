Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A delivery of a route sheet: the branch of the client that it goes to.</summary>
    Public Class hoja_ruta_comprobante
        Public Property id As Integer
        Public Property hoja_ruta_id As Integer
        Public Property cliente_sucursal_id As Integer

        ''' <summary>
        ''' Holds the branch after its first read.
        ''' </summary>
        Private _cliente_sucursal As cliente_sucursal

        Public ReadOnly Property Cliente_sucursal As cliente_sucursal
            Get
                ' The branch is read only once. If cliente_sucursal_id changes afterwards, this
                ' getter keeps returning the branch already read.
                If _cliente_sucursal Is Nothing Then
                    ' It reads on the session's connection and transaction, so it sees rows
                    ' written earlier in that same transaction.
                    _cliente_sucursal = modEntities.cliente_sucursal.FillById(cliente_sucursal_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _cliente_sucursal
            End Get
        End Property

        Public Shared Function FillList(hoja_ruta_id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As List(Of hoja_ruta_comprobante)
            ' The deliveries of one route sheet, ordered by id. The sheet's lstHojaRutaComprobante
            ' calls this once with the sheet's id.
            Return ClsBaseDatos.Lista(Of hoja_ruta_comprobante)("SELECT id, hoja_ruta_id, cliente_sucursal_id FROM hoja_ruta_comprobante WHERE hoja_ruta_id = @p0 ORDER BY id", conn, trn,
                                                             Sub(o, dr)
                                                                 o.id = CInt(dr("id"))
                                                                 o.hoja_ruta_id = CInt(dr("hoja_ruta_id"))
                                                                 o.cliente_sucursal_id = CInt(dr("cliente_sucursal_id"))
                                                             End Sub, hoja_ruta_id)
        End Function
    End Class
End Namespace
