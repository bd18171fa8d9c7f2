' Stand-in of a local Ollama server's POST /api/generate (here /ollama/api/generate), in place of the
' host that the class ollama calls (http://203.0.113.10/api/generate). No model runs here: the
' installed model "llama3" answers by repeating the words of the prompt, streamed as Ollama streams,
' one JSON object a line
' ({"model", "created_at", "response", "done": false} per piece, then a last one with "done": true
' and the counts), or as one object where "stream" is false. Another model gives 404, as Ollama does.
Namespace Stubs
    Public Class Ollama
        Implements IServicio

        Public ReadOnly Property Prefijo As String = "ollama" Implements IServicio.Prefijo

        Public Sub Atender(ctx As HttpListenerContext, ruta As String) Implements IServicio.Atender
            If ctx.Request.HttpMethod <> "POST" OrElse ruta <> "/api/generate" Then
                Http.Responder(ctx, 404, "text/plain", "404 page not found")
                Return
            End If
            Dim req = JObject.Parse(Http.Cuerpo(ctx))
            Dim modelo = CStr(req("model"))
            If modelo <> "llama3" AndAlso modelo <> "llama3:latest" Then
                Http.Json(ctx, 404, New JObject From {{"error", $"model '{modelo}' not found, try pulling it first"}})
                Return
            End If
            Dim palabras = If(CStr(req("prompt")), "").Split({" "c, vbLf(0), vbTab(0)}, StringSplitOptions.RemoveEmptyEntries)
            Dim piezas = palabras.Select(Function(p, i) If(i = 0, p, " " & p)).ToList()
            Dim Objeto = Function(respuesta As String, fin As Boolean) New JObject From {
                {"model", modelo}, {"created_at", DateTime.UtcNow.ToString("o")}, {"response", respuesta}, {"done", fin}}
            Dim ultimo = Objeto(If(req.Value(Of Boolean?)("stream") = False, String.Concat(piezas), ""), True)
            ultimo("done_reason") = "stop"
            ultimo("prompt_eval_count") = palabras.Length
            ultimo("eval_count") = piezas.Count
            If req.Value(Of Boolean?)("stream") = False Then
                Http.Json(ctx, 200, ultimo)
            Else
                Dim lineas = piezas.Select(Function(p) Objeto(p, False)).Concat({ultimo})
                Http.Responder(ctx, 200, "application/x-ndjson", String.Concat(lineas.Select(Function(o) o.ToString(Newtonsoft.Json.Formatting.None) & vbLf)))
            End If
        End Sub
    End Class
End Namespace
