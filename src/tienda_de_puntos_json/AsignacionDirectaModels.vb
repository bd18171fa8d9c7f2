Namespace tienda_de_puntos_json
''' <summary>
'''Modelos para Asignación Directa de Puntos (integration-add/integration-sub)
''' </summary>

''' <summary>
''' Request para asignación directa de puntos
''' </summary>
Public Class AsignacionDirectaPuntosRequest
    ''' <summary>
    ''' These lowercase names are the JSON keys sent, whatever casing VB code uses. In this code,
    ''' type is integration-add or integration-sub.
    ''' </summary>
    Public Property type As String
    Public Property client As ClienteInfo
    Public Property amount As Decimal
    Public Property externalId As String
    Public Property reason As String
    Public Property extraData As String
End Class

''' <summary>
''' Información del cliente para búsqueda
''' </summary>
Public Class ClienteInfo
    ''' <summary>
    ''' When client is present, ValidarAsignacionDirecta requires a non-blank email or dni.
    ''' </summary>
    Public Property email As String
    Public Property dni As String
    Public Property phone As String
    Public Property firstName As String
    Public Property lastName As String
End Class

''' <summary>
''' Respuesta de asignación directa de puntos
''' </summary>
Public Class AsignacionDirectaPuntosResponse
    ''' <summary>
    ''' Filled from the server on 201, or built locally on failure.
    ''' </summary>
    Public Property success As Boolean
    Public Property status As Integer
    Public Property message As String
End Class

End Namespace
