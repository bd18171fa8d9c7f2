Imports System.Globalization
Imports System.Text.RegularExpressions

' Stand-in of the vendor's own AI service that api_ia calls under the parameter URL_API_IA_ZENTANIX
' (Authorization: Bearer with the parameter TOKEN_API_IA_ZENTANIX, which must not be empty):
' - POST /ia/extract_data_from_fc_compra: the purchase invoice read from the files sent
'   (LecturaFactura.vb), as an fc_compra_json (amounts as invariant text, total = net total); an
'   invoice whose CUIT is not the supplier's is refused.
' - POST /ia/v1/submit_fc_compra_job and GET /ia/v1/check_fc_compra_job/{id}: the same reading as a
'   job kept in memory. Each check moves it on: pending, processing, then completed with its
'   result or failed with the reason; a finished job is deleted once it is delivered.
' - POST /ia/get_autocomplete_info: a suggestion for each field asked, taken from the context
'   ("<field name or description>: value"), or else the field's own value tidied up.
' Errors come as {"error": "..."}.
Namespace Stubs
    Public Class ServicioIA
        Implements IServicio

        Private ReadOnly trabajos As New Dictionary(Of String, JObject)
        Private ReadOnly pedidos As New Dictionary(Of String, JObject)

        Public ReadOnly Property Prefijo As String = "ia" Implements IServicio.Prefijo

        Public Sub Atender(ctx As HttpListenerContext, ruta As String) Implements IServicio.Atender
            Dim metodo = ctx.Request.HttpMethod
            Dim estado = 200
            Dim mensaje As String = Nothing
            ' Any non-empty bearer token is accepted here, unlike the real service, which checks
            ' the token it is given.
            If If(ctx.Request.Headers("Authorization"), "").Replace("Bearer", "").Trim() = "" Then
                Fallar(ctx, 401, "Token inválido o ausente.")
            ElseIf metodo = "POST" AndAlso ruta = "/extract_data_from_fc_compra" Then
                Dim fc = Extraer(JObject.Parse(Http.Cuerpo(ctx)), estado, mensaje)
                If fc Is Nothing Then Fallar(ctx, estado, mensaje) Else Http.Json(ctx, 200, fc)
            ElseIf metodo = "POST" AndAlso ruta = "/v1/submit_fc_compra_job" Then
                Dim req = JObject.Parse(Http.Cuerpo(ctx))
                If Not If(TryCast(req("files"), JArray), New JArray).Any Then
                    Fallar(ctx, 400, "No se recibieron archivos de la factura.")
                Else
                    Dim ahora = DateTime.UtcNow.ToString("o")
                    Dim trabajo As New JObject From {{"job_id", Guid.NewGuid.ToString("N")}, {"status", "pending"}, {"message", "Trabajo en cola."},
                        {"result", Nothing}, {"created_at", ahora}, {"updated_at", ahora}, {"auto_deleted", False}}
                    trabajos(CStr(trabajo("job_id"))) = trabajo
                    pedidos(CStr(trabajo("job_id"))) = req
                    Http.Json(ctx, 202, trabajo)
                End If
            ElseIf metodo = "GET" AndAlso ruta.StartsWith("/v1/check_fc_compra_job/") Then
                Dim id = ruta.Substring("/v1/check_fc_compra_job/".Length)
                If Not trabajos.ContainsKey(id) Then
                    Fallar(ctx, 404, $"No existe el trabajo {id}.")
                Else
                    Avanzar(trabajos(id), pedidos(id))
                    If CStr(trabajos(id)("status")) = "processing" Then
                        Http.Json(ctx, 202, trabajos(id))
                    Else
                        trabajos(id)("auto_deleted") = True
                        Http.Json(ctx, 200, trabajos(id))
                        trabajos.Remove(id)
                        pedidos.Remove(id)
                    End If
                End If
            ElseIf metodo = "POST" AndAlso ruta = "/get_autocomplete_info" Then
                Sugerir(ctx, JObject.Parse(Http.Cuerpo(ctx)))
            Else
                Fallar(ctx, 404, $"No existe la ruta {metodo} {ruta}.")
            End If
        End Sub

        Private Sub Fallar(ctx As HttpListenerContext, estado As Integer, mensaje As String)
            Http.Json(ctx, estado, New JObject From {{"error", mensaje}})
        End Sub

        Private Sub Avanzar(trabajo As JObject, req As JObject)
            If CStr(trabajo("status")) = "pending" Then
                trabajo("status") = "processing"
                trabajo("message") = "Leyendo la factura."
            Else
                Dim estado = 200
                Dim mensaje As String = Nothing
                Dim fc = Extraer(req, estado, mensaje)
                trabajo("status") = If(fc Is Nothing, "failed", "completed")
                trabajo("message") = If(mensaje, "Factura leída.")
                trabajo("result") = fc
            End If
            trabajo("updated_at") = DateTime.UtcNow.ToString("o")
        End Sub

        ''' <summary>The invoice of the files as an fc_compra_json, or Nothing with the status and reason.</summary>
        Private Function Extraer(req As JObject, ByRef estado As Integer, ByRef mensaje As String) As JObject
            Dim archivos = If(TryCast(req("files"), JArray), New JArray)
            If Not archivos.Any Then
                estado = 400 : mensaje = "No se recibieron archivos de la factura."
                Return Nothing
            End If
            Dim cuit As String = Nothing
            Dim fc = LecturaFactura.Leer(String.Join(vbLf, archivos.Select(Function(a) LecturaFactura.Texto(Convert.FromBase64String(CStr(a))))), cuit)
            Dim cuitProveedor = Regex.Replace(If(CStr(req.SelectToken("proveedor.cuit")), ""), "\D", "")
            If fc Is Nothing Then
                estado = 422 : mensaje = "No se encontró una factura en los archivos enviados."
                Return Nothing
            ElseIf cuit <> "" AndAlso cuitProveedor <> "" AndAlso cuit <> cuitProveedor Then
                estado = 422 : mensaje = $"La factura es del CUIT {cuit}, no del proveedor {req.SelectToken("proveedor.nombre")} (CUIT {cuitProveedor})."
                Return Nothing
            End If
            Dim Txt = Function(v As JToken) CDec(v).ToString(CultureInfo.InvariantCulture)
            Return New JObject From {{"fecha", fc("fecha")}, {"nro_factura", fc("nro_factura")}, {"tipo", fc("tipo")},
                {"total", Txt(fc("total_neto"))}, {"vencimiento", fc("vencimiento")},
                {"lineas", New JArray(fc("lineas").Select(Function(l) New JObject From {
                    {"cantidad", Txt(l("cantidad"))}, {"codigo", l("codigo")}, {"descripcion", l("descripcion")}, {"iva", Txt(l("iva"))},
                    {"importe", Txt(l("precio_unitario"))}, {"bonificacion", Txt(l("bonificacion"))},
                    {"tipo_bonificacion", l("tipo_bonificacion")}, {"subtotal", Txt(l("subtotal"))}}))}}
        End Function

        Private Sub Sugerir(ctx As HttpListenerContext, req As JObject)
            Dim contexto = CStr(req("context"))
            If String.IsNullOrWhiteSpace(contexto) Then
                Fallar(ctx, 400, "Falta el contexto.")
                Return
            End If
            Dim sugerencias As New JArray
            For Each campo In If(TryCast(req("campos"), JArray), New JArray)
                Dim etiquetas = {CStr(campo("nombre_campo")).Replace("_", " "), CStr(campo("descripcion_campo"))}.Where(Function(e) Not String.IsNullOrWhiteSpace(e))
                Dim sugerencia = etiquetas.Select(Function(e) Regex.Match(contexto, "\b" & Regex.Escape(e) & "\b\s*[:=]?\s*([^,;\n]+)", RegexOptions.IgnoreCase)).
                    Where(Function(m) m.Success).Select(Function(m) m.Groups(1).Value.Trim()).FirstOrDefault()
                Dim valor = Regex.Replace(If(CStr(campo("valor_campo")), ""), "\s+", " ").Trim()
                If sugerencia Is Nothing AndAlso valor <> "" Then sugerencia = CultureInfo.InvariantCulture.TextInfo.ToTitleCase(valor.ToLower())
                If sugerencia IsNot Nothing AndAlso sugerencia <> CStr(campo("valor_campo")) Then
                    sugerencias.Add(New JObject From {{"nombre_campo", campo("nombre_campo")}, {"sugerencia_campo", sugerencia}})
                End If
            Next
            Http.Json(ctx, 200, New JObject From {{"campos", sugerencias}, {"status", 200}, {"success", True},
                                                  {"message", $"{sugerencias.Count} sugerencias de {req("campos").Count()} campos."}})
        End Sub
    End Class
End Namespace
