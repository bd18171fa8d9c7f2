' Stand-in of Mobbex's API (api.mobbex.com), the card payment platform of the web store, for
' ClsZalritix.ObtenerDatosMobbex: GET /p/entity/operations?reference=&page=&limit= lists the
' operations of a reference (the web order), a page at a time, for a caller that sends its
' x-api-key and x-access-token headers. A plain billing stand-in: it knows no payment until a test
' pays one by POST /mobbex/_operations {"reference", "card_number", "sourceName", "total"}; POST
' /mobbex/_reiniciar forgets them.
Namespace Stubs
    Public Class Mobbex
        Implements IServicio

        Private operaciones As New List(Of JObject)

        Public ReadOnly Property Prefijo As String Implements IServicio.Prefijo
            Get
                Return "mobbex"
            End Get
        End Property

        Public Sub Atender(ctx As HttpListenerContext, ruta As String) Implements IServicio.Atender
            Select Case ruta
                Case "/_reiniciar"
                    operaciones = New List(Of JObject)
                    Http.Json(ctx, 200, New JObject)
                Case "/_operations"
                    Dim o = JObject.Parse(Http.Cuerpo(ctx))
                    o("_id") = Guid.NewGuid.ToString("N")
                    o("uid") = o("_id")
                    o("operation") = "payment.v2"
                    o("status") = "200"
                    o("sourceType") = "card"
                    o("currency") = "ARS"
                    o("created") = Date.Now.ToString("s")
                    operaciones.Add(o)
                    Http.Json(ctx, 201, o)
                Case "/p/entity/operations"
                    If String.IsNullOrEmpty(ctx.Request.Headers("x-api-key")) OrElse String.IsNullOrEmpty(ctx.Request.Headers("x-access-token")) Then
                        Http.Json(ctx, 401, New JObject From {{"result", False}, {"error", "missing credentials"}})
                        Return
                    End If
                    Dim q = ctx.Request.QueryString
                    Dim pagina = CInt(Val(q("page"))), limite = If(Val(q("limit")) > 0, CInt(Val(q("limit"))), 20)
                    Dim todas = operaciones.Where(Function(o) q("reference") Is Nothing OrElse o("reference").ToString = q("reference")).ToList
                    Dim docs = todas.Skip(pagina * limite).Take(limite)
                    Http.Json(ctx, 200, New JObject From {{"result", True}, {"data", New JObject From {
                        {"docs", New JArray(docs)}, {"page", pagina}, {"limit", limite},
                        {"prevPage", Math.Max(pagina - 1, 0)}, {"nextPage", If((pagina + 1) * limite < todas.Count, pagina + 1, 0)}}}})
                Case Else
                    Http.Json(ctx, 404, New JObject From {{"result", False}, {"error", "not found"}})
            End Select
        End Sub
    End Class
End Namespace
