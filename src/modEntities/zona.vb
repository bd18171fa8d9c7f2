Namespace modEntities
    ''' <summary>A delivery zone: the rectangle of the map between its latitudes and longitudes.</summary>
    Public Class zona
        Public Property id As Integer

        ''' <summary>The first zone that holds the point, or a new one (id 0) where none does.</summary>
        Public Shared Function getZona(latitud As Double, longitud As Double) As zona
            Return If(ClsBaseDatos.Lista(Of zona)("SELECT id FROM zona WHERE @p0 BETWEEN latitud_min AND latitud_max AND @p1 BETWEEN longitud_min AND longitud_max ORDER BY id LIMIT 1",
                                                 ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn,
                                                 Sub(o, dr) o.id = CInt(dr("id")), latitud, longitud).FirstOrDefault, New zona)
        End Function
    End Class
End Namespace
