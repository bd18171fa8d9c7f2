' Holds the JSON shapes of a generic response envelope and of an error body, plus an exception
' that carries a numeric status code and, optionally, the parsed error body.
Imports Newtonsoft.Json

Namespace modWebServices
Partial Public Class tienda_de_puntos_json
    Public Class ApiResponse
        <JsonProperty("success")>
        Public Property Success As Boolean

        <JsonProperty("message")>
        Public Property Message As String

        <JsonProperty("data")>
        Public Property Data As Object
    End Class

    Public Class ErrorResponse
        <JsonProperty("statusCode")>
        Public Property StatusCode As String

        <JsonProperty("message")>
        Public Property Message As String

        <JsonProperty("errors")>
        Public Property Errors As Dictionary(Of String, List(Of String))
    End Class

    Public Class ApiException
        Inherits Exception

        Public Property StatusCode As Integer
        Public Property ErrorResponse As ErrorResponse

        Public Sub New(statusCode As Integer, message As String)
            MyBase.New(message)
            Me.StatusCode = statusCode
        End Sub

        ''' <summary>
        ''' errorResponse must not be Nothing, because its Message is read to build the exception
        ''' message before any field is set. StatusCode is the Integer passed in, kept apart from
        ''' ErrorResponse.StatusCode, which is a String.
        ''' </summary>
        Public Sub New(statusCode As Integer, errorResponse As ErrorResponse)
            MyBase.New(errorResponse.Message)
            Me.StatusCode = statusCode
            Me.ErrorResponse = errorResponse
        End Sub
    End Class

End Class
End Namespace
