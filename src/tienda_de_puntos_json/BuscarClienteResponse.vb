Namespace tienda_de_puntos_json

''' <summary>
''' Respuesta para búsqueda de cliente
''' </summary>
Public Class BuscarClienteResponse
    Inherits ResponseBase

    ''' <summary>
    ''' Nothing on every locally built failure in BuscarCliente.
    ''' </summary>
    Public Property Client As ClientInfo
End Class
End Namespace
