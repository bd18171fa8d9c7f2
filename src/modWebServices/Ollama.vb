Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

Namespace modWebServices
Public Class ollama
    ''' <summary>
    ''' Returns the streamed pieces joined in arrival order. Failures come back as an "Error: ..."
    ''' text rather than an exception, so callers must inspect the text to tell a failure from a
    ''' reply.
    ''' </summary>
    Public Function SendRequest(prompt As String) As String
        ' Configurar la URL de tu servidor de Ollama
        Dim ollamaUrl As String = My.Settings.modWebServices_ollama_ollamaUrl
        Dim client As New RestClient(ollamaUrl)

        ' Crear una nueva solicitud
        Dim request As New RestRequest(Method.POST)

        ' Preparar el payload con tu prompt
        Dim jsonPayload As String = JsonConvert.SerializeObject(New With {
            .model = "llama3",
            .prompt = prompt,
            .options = New With {.temperature = 0.7}
        })

        ' Agregar los encabezados y el payload JSON
        request.AddHeader("Content-Type", "application/json")
        request.AddParameter("application/json", jsonPayload, ParameterType.RequestBody)

        ' Ejecutar la solicitud y capturar la respuesta
        Dim response As IRestResponse = client.Execute(request)

        If response.StatusCode = System.Net.HttpStatusCode.OK Or response.StatusCode = System.Net.HttpStatusCode.Created Or response.StatusCode = System.Net.HttpStatusCode.Accepted Then
            ' Aquí manejas la respuesta como lo deseas (procesamiento de las respuestas múltiples)
            Dim fullResponse As String = ""
            ' Each line of the body is one JSON object. Blank lines are dropped, so a trailing
            ' newline adds nothing.
            Dim responses As String() = response.Content.Split(New String() {vbLf}, StringSplitOptions.RemoveEmptyEntries)

            For Each jsonResponse As String In responses
                ' A line that fails to parse is logged and skipped, and the joined text silently
                ' lacks that piece.
                Try
                    Dim parsedObject As JObject = JObject.Parse(jsonResponse)
                    fullResponse &= parsedObject("response").ToString()
                Catch ex As JsonReaderException
                    Console.WriteLine("Error al analizar JSON: " & ex.Message)
                End Try
            Next

            Return fullResponse
        Else
            Return $"Error: {response.StatusCode} - {response.ErrorMessage}"
        End If
    End Function


    ''' <summary>
    ''' Turns line-delimited JSON into one indented JSON array. Unparseable lines are left out, and
    ''' empty input gives "[]".
    ''' </summary>
    Public Function ParseJsonResponses(jsonResponses As String) As String
        Dim jsonArray As New JArray()

        ' Dividir las respuestas por cada línea (cada línea es un objeto JSON)
        Dim responses As String() = jsonResponses.Split(New String() {vbLf}, StringSplitOptions.RemoveEmptyEntries)

        For Each jsonResponse As String In responses
            Try
                ' Cada línea es un objeto JSON, lo parseamos y lo agregamos a nuestro JArray
                Dim parsedObject As JObject = JObject.Parse(jsonResponse)
                jsonArray.Add(parsedObject)
            Catch ex As JsonReaderException
                Console.WriteLine("Error al analizar JSON: " & ex.Message)
            End Try
        Next

        ' Convertir el JArray a una cadena JSON
        Dim result As String = JsonConvert.SerializeObject(jsonArray, Formatting.Indented)
        Return result
    End Function
End Class
End Namespace
