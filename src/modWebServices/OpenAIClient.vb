Imports RestSharp
Imports System.Net
Imports Newtonsoft.Json

Namespace modWebServices
''' <summary>
''' Returns the raw chat completions JSON. The suggested cart sits inside the reply message text,
''' not at the top level.
''' </summary>
Public Class OpenAIClient
    Private ReadOnly apiKey As String
    Private ReadOnly apiUrl As String = My.Settings.modWebServices_OpenAIClient_apiUrl

    ''' <summary>
    ''' The key is read once per instance, so later changes to the variable are not seen by this
    ''' object.
    ''' </summary>
    Public Sub New()
        ' Obtener la API key desde variables de entorno
        apiKey = If(Environment.GetEnvironmentVariable("OPENAI_API_KEY"), "")
    End Sub

    ' Función para realizar la solicitud usando RestSharp
    Public Function ObtenerCarritoRecomendadoRestSharp(historicoComprasJson As String) As String
        ' Crear el cliente RestSharp y configurar la URL de la API de OpenAI
        Dim client As New RestClient(apiUrl)
        Dim request As New RestRequest(Method.POST)

        ' Agregar el encabezado de autorización con el API key
        request.AddHeader("Authorization", "Bearer " & apiKey)
        request.AddHeader("Content-Type", "application/json")

        ' Construir el cuerpo de la solicitud (el prompt)
        Dim jsonBody = Newtonsoft.Json.JsonConvert.SerializeObject(
        New With {
            .model = "gpt-4",
            .messages = New Object() {
                New With {.role = "system", .content = "Eres un asistente que recomienda productos"},
                New With {.role = "user", .content = "Basado en el siguiente histórico de compras, genera una recomendación de carrito en formato JSON: " & historicoComprasJson}
            }
        })

        ' Agregar el cuerpo de la solicitud en formato JSON
        request.AddParameter("application/json", jsonBody, ParameterType.RequestBody)

        ' Realizar la solicitud a la API
        Dim response As IRestResponse = client.Execute(request)

        ' Verificar si la solicitud fue exitosa
        If response.StatusCode = HttpStatusCode.OK Or response.StatusCode = HttpStatusCode.Created Or response.StatusCode = HttpStatusCode.Accepted Then
            ' Devolver el contenido de la respuesta
            Return response.Content
        Else
            ' Unlike the Ollama helper, this one throws on failure and puts the response body into
            ' the message so the server's reason is kept.
            Throw New Exception("Error en la solicitud: " & response.StatusCode.ToString() & " - " & response.Content)
        End If
    End Function
End Class
End Namespace
