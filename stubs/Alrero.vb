' Stand-in of the REST API of the routing service ALRERO (api_alrero, under the parameter
' URL_API_ALRERO): it keeps the route sheets and the points of interest in memory. Every call needs
' the header Authorization: Bearer clave-alrero-prueba. A route sheet's code is taken once; each of
' its points makes (or updates) the point of interest of its code, placed at LATITUDE/LONGITUDE.
' The driver's app, which records where a point was really visited and moves the point of interest
' there, is stood in for by the test-only route POST /alrero/prueba/visita?code=&lat=&lng=.
Namespace Stubs
    Public Class Alrero
        Implements IServicio

        Public Const TOKEN As String = "clave-alrero-prueba"

        Private ReadOnly hojas As New List(Of JObject)
        Private ReadOnly puntos As New Dictionary(Of String, JObject)

        Public ReadOnly Property Prefijo As String = "alrero" Implements IServicio.Prefijo

        Public Sub Atender(ctx As HttpListenerContext, ruta As String) Implements IServicio.Atender
            If ctx.Request.Headers("Authorization") <> "Bearer " & TOKEN Then
                Http.Json(ctx, 401, New JObject From {{"message", "Unauthenticated."}})
                Return
            End If
            Dim metodo = ctx.Request.HttpMethod
            Dim q = ctx.Request.QueryString
            If metodo = "GET" AndAlso ruta = "/api/user" Then
                Http.Json(ctx, 200, New JObject From {{"id", 1}, {"name", "ERP"}})
            ElseIf metodo = "POST" AndAlso ruta = "/api/route-sheets" Then
                CrearHoja(ctx, JObject.Parse(Http.Cuerpo(ctx)))
            ElseIf metodo = "GET" AndAlso ruta = "/api/route-sheets" Then
                Http.Json(ctx, 200, New JArray(hojas.Where(Function(h) q("code") Is Nothing OrElse CStr(h("code")) = q("code"))))
            ElseIf metodo = "GET" AndAlso ruta = "/api/point-interest" Then
                Http.Json(ctx, 200, New JArray(puntos.Values.Where(Function(p) q("code") Is Nothing OrElse CStr(p("code")) = q("code"))))
            ElseIf metodo = "POST" AndAlso ruta = "/prueba/visita" AndAlso puntos.ContainsKey(If(q("code"), "")) Then
                puntos(q("code"))("lat") = Decimal.Parse(q("lat"), Globalization.CultureInfo.InvariantCulture)
                puntos(q("code"))("lng") = Decimal.Parse(q("lng"), Globalization.CultureInfo.InvariantCulture)
                Http.Json(ctx, 200, puntos(q("code")))
            Else
                Http.Json(ctx, 404, New JObject From {{"message", $"Not found: {metodo} {ruta}"}})
            End If
        End Sub

        Private Sub CrearHoja(ctx As HttpListenerContext, hoja As JObject)
            Dim codigo = CStr(hoja("code"))
            Dim lista = If(TryCast(hoja("points"), JArray), New JArray)
            Dim falta As String = Nothing
            If String.IsNullOrWhiteSpace(codigo) Then
                falta = "code"
            ElseIf String.IsNullOrWhiteSpace(CStr(hoja("date"))) Then
                falta = "date"
            ElseIf lista.Any(Function(p) String.IsNullOrWhiteSpace(CStr(p("point_interest_code")))) Then
                falta = "points.point_interest_code"
            End If
            If falta IsNot Nothing Then
                Http.Json(ctx, 422, New JObject From {{"message", $"The {falta} field is required."}})
            ElseIf hojas.Any(Function(h) CStr(h("code")) = codigo) Then
                Http.Json(ctx, 422, New JObject From {{"message", "The code has already been taken."}})
            Else
                For Each p As JObject In lista
                    Dim adic = If(TryCast(p("additional"), JObject), New JObject)
                    Dim lat As Decimal, lng As Decimal
                    Decimal.TryParse(CStr(adic("LATITUDE")), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, lat)
                    Decimal.TryParse(CStr(adic("LONGITUDE")), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, lng)
                    puntos(CStr(p("point_interest_code"))) = New JObject From {
                        {"code", p("point_interest_code")}, {"name", adic("NAME")}, {"radio", 50}, {"lat", lat}, {"lng", lng},
                        {"address", adic("ADDRESS")}, {"additional", adic.ToString(Newtonsoft.Json.Formatting.None)},
                        {"area_code", adic("ZONE_CODE")}, {"point_interest_category_id", 1},
                        {"telephone", adic("TELEPHONE")}, {"mail", adic("MAIL")}, {"observations", adic("OBSERVATION")}}
                Next
                hoja("id") = hojas.Count + 1
                hojas.Add(hoja)
                Http.Json(ctx, 201, hoja)
            End If
        End Sub
    End Class
End Namespace
