' The stand-ins of the outside services that the library calls, for tests and tries on this
' machine: one program that serves them all on 127.0.0.1, one file per service. A request goes to
' the service named by the first segment of its path (for example /fotos/...).
Namespace Stubs
    ''' <summary>One outside service: it answers the requests whose path starts with /Prefijo/.</summary>
    Public Interface IServicio
        ReadOnly Property Prefijo As String
        ''' <summary>Answers one request; ruta is the path after /Prefijo, starting with "/".</summary>
        Sub Atender(ctx As HttpListenerContext, ruta As String)
    End Interface

    Public Module Program
        Public Function Main(args As String()) As Integer
            Dim puerto = If(args.Length > 0, args(0), If(Environment.GetEnvironmentVariable("STUBS_PORT"), "18080"))
            Dim servicios = GetType(Program).Assembly.GetTypes().
                Where(Function(t) GetType(IServicio).IsAssignableFrom(t) AndAlso Not t.IsInterface).
                Select(Function(t) CType(Activator.CreateInstance(t), IServicio)).
                ToDictionary(Function(s) s.Prefijo, StringComparer.OrdinalIgnoreCase)
            Dim listener As New HttpListener
            listener.Prefixes.Add($"http://127.0.0.1:{puerto}/")
            listener.Start()
            Console.WriteLine($"Stubs on http://127.0.0.1:{puerto}/: {String.Join(", ", servicios.Keys)}")
            While True
                Dim ctx = listener.GetContext()
                Threading.ThreadPool.QueueUserWorkItem(Sub() Atender(servicios, ctx))
            End While
            Return 0
        End Function

        Private Sub Atender(servicios As Dictionary(Of String, IServicio), ctx As HttpListenerContext)
            Try
                Dim ruta = ctx.Request.Url.AbsolutePath
                Dim partes = ruta.TrimStart("/"c).Split({"/"c}, 2)
                Dim servicio As IServicio = Nothing
                If servicios.TryGetValue(partes(0), servicio) Then
                    SyncLock servicio
                        servicio.Atender(ctx, "/" & If(partes.Length > 1, partes(1), ""))
                    End SyncLock
                Else
                    Http.Responder(ctx, 404, "text/plain", "no service " & partes(0))
                End If
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
                Try
                    Http.Responder(ctx, 500, "text/plain", ex.Message)
                Catch
                End Try
            End Try
        End Sub
    End Module

    ''' <summary>Reading requests and writing answers.</summary>
    Public Module Http
        Public Function Cuerpo(ctx As HttpListenerContext) As String
            Using r As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
                Return r.ReadToEnd()
            End Using
        End Function

        Public Sub Responder(ctx As HttpListenerContext, estado As Integer, tipo As String, texto As String)
            Dim bytes = Encoding.UTF8.GetBytes(If(texto, ""))
            ctx.Response.StatusCode = estado
            ctx.Response.ContentType = tipo & "; charset=utf-8"
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.OutputStream.Close()
        End Sub

        Public Sub Json(ctx As HttpListenerContext, estado As Integer, valor As JToken)
            Responder(ctx, estado, "application/json", valor.ToString(Newtonsoft.Json.Formatting.None))
        End Sub

        ''' <summary>POSTs the JSON to the address, as a platform notifies; gives the answer's status (0: not sent).</summary>
        Public Function PostJson(url As Uri, valor As JToken) As Integer
            Try
                Dim pedido = CType(WebRequest.Create(url), HttpWebRequest)
                pedido.Method = "POST"
                pedido.ContentType = "application/json"
                pedido.Timeout = 10000
                Dim bytes = Encoding.UTF8.GetBytes(valor.ToString(Newtonsoft.Json.Formatting.None))
                Using s = pedido.GetRequestStream()
                    s.Write(bytes, 0, bytes.Length)
                End Using
                Using resp = CType(pedido.GetResponse(), HttpWebResponse)
                    Return CInt(resp.StatusCode)
                End Using
            Catch ex As WebException When ex.Response IsNot Nothing
                Return CInt(CType(ex.Response, HttpWebResponse).StatusCode)
            Catch
                Return 0
            End Try
        End Function
    End Module
End Namespace
