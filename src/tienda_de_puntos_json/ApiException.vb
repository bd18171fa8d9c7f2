' An exception that carries an HTTP status code and, when built from an ErrorResponse, that body's
' validation errors per field. ErrorResponse is the JSON error shape that ManejrarErrorResponse
' and AsignacionDirectaPuntos parse, and ApiError is a separate shape with error and message
' fields.
Imports Newtonsoft.Json

Namespace tienda_de_puntos_json
Public Class ApiException
    Inherits Exception

    Public ReadOnly Property StatusCode As Integer
    Public ReadOnly Property ValidationErrors As Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' This constructor leaves ValidationErrors as Nothing.
    ''' </summary>
    Public Sub New(statusCode As Integer, message As String)
        MyBase.New(message)
        Me.StatusCode = statusCode
    End Sub

    Public Sub New(statusCode As Integer, errorResponse As ErrorResponse)
        MyBase.New(errorResponse.Message)
        Me.StatusCode = statusCode
        Me.ValidationErrors = errorResponse.Errors
    End Sub

End Class

''' <summary>
''' Respuesta de error estándar de la API
''' </summary>
Public Class ErrorResponse
    Public Property Message As String
    Public Property Errors As Dictionary(Of String, List(Of String))
    Public Property StatusCode As String

End Class
Public Class ApiError
    Public Property [error] As Boolean
    Public Property message As String
End Class
End Namespace
