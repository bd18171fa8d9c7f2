Namespace modEntities
    ''' <summary>A route sheet: the deliveries of one trip.</summary>
    Public Class hoja_ruta
        Inherits ClsAdicionales

        Private _lstHojaRutaComprobante As List(Of hoja_ruta_comprobante)
        Public ReadOnly Property lstHojaRutaComprobante As List(Of hoja_ruta_comprobante)
            Get
                If _lstHojaRutaComprobante Is Nothing Then
                    _lstHojaRutaComprobante = hoja_ruta_comprobante.FillListByHojaRuta(id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Return _lstHojaRutaComprobante
            End Get
        End Property
    End Class
End Namespace
