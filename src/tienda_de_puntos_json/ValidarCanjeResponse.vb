Imports Newtonsoft.Json

Namespace tienda_de_puntos_json
''' <summary>
''' Modelos para Validar Canje y Obtener Datos de Canjes
''' </summary>

''' <summary>
''' Respuesta estándar para validar canje
''' </summary>
Public Class ValidarCanjeResponse
    Public Property success As Boolean
    Public Property status As Integer
    ''' <summary>
    ''' Nothing on every locally built failure, so check success first.
    ''' </summary>
    Public Property canje As DatosCanje
    Public Property message As String
End Class
End Namespace
