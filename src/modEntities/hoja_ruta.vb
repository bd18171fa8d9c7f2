Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' A route sheet: the deliveries (comprobantes) of one trip, each to a branch of a client.
    ''' </summary>
    Public Class hoja_ruta
        Inherits ClsAdicionales
        Public Property nro As Integer
        Public Property fechahora As DateTime = dbCOLUMNS.getDefaultValue(GetType(DateTime))

        Private _lstHojaRutaComprobante As List(Of hoja_ruta_comprobante)

        ''' <summary>The deliveries of the sheet, in the order they were loaded; read once.</summary>
        Public ReadOnly Property lstHojaRutaComprobante As List(Of hoja_ruta_comprobante)
            Get
                If _lstHojaRutaComprobante Is Nothing Then
                    _lstHojaRutaComprobante = hoja_ruta_comprobante.FillList(id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _lstHojaRutaComprobante
            End Get
        End Property

        Public Sub Update(conn As MySqlConnection, trn As MySqlTransaction)
            ClsBaseDatos.Ejecutar("UPDATE hoja_ruta SET nro = @p0, fechahora = @p1 WHERE id = @p2", conn, trn, nro, fechahora, id)
            GuardarAdicionales(conn, trn)
        End Sub
    End Class
End Namespace
