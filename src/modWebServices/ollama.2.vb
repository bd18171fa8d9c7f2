' Sends text prompts to remote text-generation HTTP endpoints through RestSharp and turns the
' replies into strings. ollama.SendRequest posts a JSON body holding model, prompt and
' temperature, then reads the reply as newline-delimited JSON objects and joins each object's
' "response" field. ParseJsonResponses takes the same newline-delimited text and gathers each
' object it can parse into an indented JSON array. OpenAIClient posts a chat-style message pair
' built around a purchase-history JSON string and returns the raw reply body. Calls share no
' state, because each method builds its own client and request.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

Namespace modWebServices
Public Class ollama

	Public Function SendRequest(prompt As String) As String
		Dim client = New RestClient("http://203.0.113.151/api/generate")
		Dim request = New RestRequest(Method.POST)
		Dim requestBody = New With {
			.model = "llama3",
			.prompt = prompt,
			.temperature = 0.7
		}
		Dim postData = JsonConvert.SerializeObject(requestBody)

		request.AddHeader("Content-Type", "application/json")
		request.AddParameter("application/json", postData, ParameterType.RequestBody)

		Dim response As IRestResponse = client.Execute(request)

		' Only 200, 201 and 202 count as success. Any other status returns an error string instead
		' of throwing, so callers must inspect the returned text.
		If response.StatusCode = System.Net.HttpStatusCode.OK Or response.StatusCode = Net.HttpStatusCode.Created Or response.StatusCode = Net.HttpStatusCode.Accepted Then
			Dim fullResponse As String = ""
			' For example, "{"response":"Ho"}\n{"response":"la"}\n" splits into two lines, because
			' the trailing empty entry is dropped, and fullResponse becomes "Hola".
			Dim jsonResponses As String() = response.Content.Split(New String() {vbLf}, StringSplitOptions.RemoveEmptyEntries)

			For Each jsonResponse As String In jsonResponses
				' A line that is not valid JSON is logged and skipped, so the result holds only
				' the text of the lines that parsed.
				Try
					Dim jsonObject As JObject = JObject.Parse(jsonResponse)
					fullResponse &= jsonObject("response").ToString()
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
	''' Malformed lines are left out of the array, so empty input yields "[]".
	''' </summary>
	Public Function ParseJsonResponses(ByVal jsonResponses As String) As String
		' Crear un objeto JArray para almacenar las respuestas
		Dim responsesArray As New JArray()

		' Dividir el string en respuestas JSON individuales
		Dim jsonResponseStrings As String() = jsonResponses.Split(New String() {vbLf}, StringSplitOptions.RemoveEmptyEntries)

		' Iterar sobre cada respuesta JSON y agregarla al JArray
		For Each jsonResponseString As String In jsonResponseStrings
			Try
				' Deserializar la respuesta JSON a un objeto JObject
				Dim jsonObject As JObject = JObject.Parse(jsonResponseString)

				' Agregar el objeto JObject al JArray
				responsesArray.Add(jsonObject)
			Catch ex As JsonReaderException
				' Manejo de errores de análisis JSON
				Console.WriteLine("Error al analizar JSON: " & ex.Message)
			End Try
		Next

		' Serializar el JArray a string
		Dim jsonResponsesArrayString As String = JsonConvert.SerializeObject(responsesArray, Formatting.Indented)

		Return jsonResponsesArrayString
	End Function
End Class

Public Class OpenAIClient
	Private ReadOnly apiKey As String = "YOUR_OPENAI_API_KEY"
	Private ReadOnly apiUrl As String = "https://api.openai.com/v1/chat/completions"

	Public Function ObtenerCarritoRecomendadoRestSharp(ByVal historicoComprasJson As String) As String

		Dim apiUrl As String = "https://api.openai.com/v1/chat/completions"
		Dim client As New RestClient(apiUrl)
		Dim request As New RestRequest(Method.POST)

		' The bearer token is taken from the apiKey field.
		request.AddHeader("Authorization", "Bearer " & apiKey)
		request.AddHeader("Content-Type", "application/json")

		' The user message appends the history string verbatim after the instruction, so the model
		' receives it as plain text rather than as structured data.
		Dim requestBody As New With {
			.model = "gpt-4",
			.messages = New Object() {
				New With {.role = "system", .content = "Eres un asistente que recomienda productos"},
				New With {.role = "user", .content = "Basado en el siguiente histórico de compras, genera una recomendación de carrito en formato JSON: " & historicoComprasJson}
			}
		}

		Dim jsonBody As String = JsonConvert.SerializeObject(requestBody)
		request.AddParameter("application/json", jsonBody, ParameterType.RequestBody)

		Dim response As IRestResponse = client.Execute(request)

		' On success, the whole reply body is returned unparsed, and the caller must extract the
		' message content. Any other status throws with the status and the body.
		If response.StatusCode = Net.HttpStatusCode.OK Or response.StatusCode = Net.HttpStatusCode.Created Or response.StatusCode = Net.HttpStatusCode.Accepted Then
			Dim respuesta As String = response.Content
			Return respuesta
		Else
			Throw New Exception("Error en la solicitud: " & response.StatusCode.ToString() & " - " & response.Content)
		End If
	End Function
End Class
End Namespace
