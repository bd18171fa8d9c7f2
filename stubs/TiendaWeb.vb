' Stand-in for the web store's REST API (the store that api_zalritix syncs with, reached at the
' parameter PREFIJO URL): the token endpoint /connect/token and the /api/... resources, stock,
' prices, warehouse products, status changes, loyalty points (tordatias) and recommendation mails.
' It replaces the real store: what it is sent is kept in memory and the answers are computed from
' it (ids, Location headers, stock, prices, checks of the parents a row refers to).
' Test-only routes: GET /store/_estado (all it holds and every request it got, with the status of
' the answer to each /api/ call), POST
' /store/_reiniciar (forgets it all but the tokens), POST /store/_orders (a customer's order, as the
' store's shop would make it).
Namespace Stubs
    Public Class TiendaWeb
        Implements IServicio

        ''' <summary>The store's account that the library's parameters name by default.</summary>
        Private Const USUARIO As String = "admin@SimplCommerce.com"
        Private Const CONTRASENA As String = "<password>"

        Private ReadOnly tokens As New HashSet(Of String)
        Private recursos As Dictionary(Of String, SortedDictionary(Of Integer, JObject))
        Private ultimoId As Dictionary(Of String, Integer)
        Private stock As Dictionary(Of String, Integer)
        Private depositoProductos As Dictionary(Of Integer, HashSet(Of Integer))
        Private mails As JArray
        Private recibido As JArray
        Private ultimaMedia As Integer

        Public ReadOnly Property Prefijo As String Implements IServicio.Prefijo
            Get
                Return "store"
            End Get
        End Property

        Public Sub New()
            Reiniciar()
        End Sub

        Private Sub Reiniciar()
            recursos = New Dictionary(Of String, SortedDictionary(Of Integer, JObject))
            ultimoId = New Dictionary(Of String, Integer)
            stock = New Dictionary(Of String, Integer)
            depositoProductos = New Dictionary(Of Integer, HashSet(Of Integer))
            mails = New JArray
            recibido = New JArray
        End Sub

        ''' <summary>One request as read: its JSON body, or its form fields and files.</summary>
        Private Class Pedido
            Public Metodo As String
            Public Json As JToken
            Public Form As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
            Public Archivos As New List(Of Tuple(Of String, String, Byte()))
        End Class

        Public Sub Atender(ctx As HttpListenerContext, ruta As String) Implements IServicio.Atender
            Dim p = Leer(ctx)
            Select Case ruta
                Case "/_estado"
                    Http.Json(ctx, 200, Estado())
                    Return
                Case "/_reiniciar"
                    Reiniciar()
                    Http.Json(ctx, 200, New JObject)
                    Return
                Case "/_orders"
                    Dim o = CType(p.Json, JObject)
                    o("orderStatus") = If(o("orderStatus"), "1")
                    o("createdOn") = If(o("createdOn"), Date.Now.ToString("s"))
                    Http.Json(ctx, 201, Crear("orders", o))
                    Return
            End Select

            recibido.Add(New JObject From {{"metodo", p.Metodo}, {"ruta", ruta & ctx.Request.Url.Query}, {"json", p.Json},
                                           {"form", JObject.FromObject(p.Form)},
                                           {"archivos", New JArray(p.Archivos.Select(Function(a) New JObject From {{"campo", a.Item1}, {"nombre", a.Item2}, {"bytes", a.Item3.Length}}))}})

            If ruta = "/connect/token" Then
                Token(ctx, p)
                Return
            End If
            Dim auth = If(ctx.Request.Headers("Authorization"), "")
            If Not auth.StartsWith("Bearer ") OrElse Not tokens.Contains(auth.Substring(7)) Then
                Http.Json(ctx, 401, New JObject From {{"error", "invalid_token"}})
                Return
            End If
            If Not ruta.StartsWith("/api/") Then
                Http.Json(ctx, 404, New JObject From {{"error", "not found"}})
                Return
            End If

            Dim partes = ruta.Substring(5).Split("/"c)
            Dim q = ctx.Request.QueryString
            Dim ruta2 = String.Join("/", partes.Take(2))
            Select Case True
                Case p.Metodo = "GET" AndAlso ruta = "/api/stocks/stock"
                    Dim w = CInt(Val(q("warehouseId"))), pr = CInt(Val(q("productId")))
                    Dim lst As New JArray
                    If stock.ContainsKey(w & ":" & pr) OrElse Vinculado(w, pr) Then
                        lst.Add(New JObject From {{"warehouseId", w}, {"productId", pr}, {"quantity", Cantidad(w, pr)}})
                    End If
                    Http.Json(ctx, 200, lst)
                Case p.Metodo = "PUT" AndAlso ruta = "/api/stocks"
                    AjustarStock(ctx, CInt(Val(q("warehouseId"))), p.Json)
                Case p.Metodo = "POST" AndAlso partes(0) = "warehouses" AndAlso partes.Length = 3
                    AgregarProductos(ctx, CInt(Val(partes(1))), partes(2), p.Json)
                Case ruta = "/api/product-prices"
                    Precios(ctx, p)
                Case (p.Metodo = "POST" OrElse (p.Metodo = "PUT" AndAlso partes(0) = "orders")) AndAlso (ruta2 = "products/change-status" OrElse ruta2 = "orders/change-order-status")
                    CambiarEstado(ctx, partes(0), CInt(Val(If(partes.Length > 2, partes(2), ""))), p)
                Case p.Metodo = "PUT" AndAlso partes(0) = "products" AndAlso partes.Length = 3 AndAlso partes(1).StartsWith("editar-")
                    EditarProducto(ctx, partes(1).Substring(7), CInt(Val(partes(2))), p.Json)
                Case p.Metodo = "GET" AndAlso ruta = "/api/tordatias-user/orderId"
                    TordatiasDeOrden(ctx, CInt(Val(q("orderId"))))
                Case p.Metodo = "GET" AndAlso ruta = "/api/users/fecha"
                    UsuariosDesde(ctx, q("fecha"))
                Case p.Metodo = "GET" AndAlso partes(0) = "orders" AndAlso partes.Length = 1
                    Ordenes(ctx, q)
                Case p.Metodo = "POST" AndAlso ruta = "/api/products-recommender/send-email-products"
                    MailProductos(ctx, p)
                Case partes.Length <= 2
                    Recurso(ctx, partes(0), If(partes.Length > 1, partes(1), ""), p)
                Case Else
                    Http.Json(ctx, 404, New JObject From {{"error", "not found"}})
            End Select
            recibido.Last()("estado") = ctx.Response.StatusCode
        End Sub

#Region "Reading requests"
        Private Function Leer(ctx As HttpListenerContext) As Pedido
            Dim p As New Pedido With {.Metodo = ctx.Request.HttpMethod}
            Dim bytes As Byte()
            Using ms As New MemoryStream
                ctx.Request.InputStream.CopyTo(ms)
                bytes = ms.ToArray
            End Using
            Dim tipo = If(ctx.Request.ContentType, "")
            If tipo.StartsWith("application/json") AndAlso bytes.Length > 0 Then
                p.Json = JToken.Parse(Encoding.UTF8.GetString(bytes))
            ElseIf tipo.StartsWith("application/x-www-form-urlencoded") Then
                Dim col = Web.HttpUtility.ParseQueryString(Encoding.UTF8.GetString(bytes))
                For Each k As String In col.AllKeys
                    If k IsNot Nothing Then p.Form(k) = col.GetValues(k).ToList
                Next
            ElseIf tipo.StartsWith("multipart/form-data") Then
                LeerMultipart(p, bytes, tipo.Substring(tipo.IndexOf("boundary=") + 9).Trim(""""c))
            End If
            Return p
        End Function

        ''' <summary>Splits a multipart body into its fields and files (text read as Latin-1 keeps one char per byte).</summary>
        Private Sub LeerMultipart(p As Pedido, bytes As Byte(), limite As String)
            Dim latin = Encoding.GetEncoding(28591)
            Dim texto = latin.GetString(bytes)
            For Each parte In texto.Split({"--" & limite}, StringSplitOptions.None)
                Dim fin = parte.IndexOf(vbCrLf & vbCrLf)
                If fin < 0 Then Continue For
                Dim cabecera = parte.Substring(0, fin)
                Dim contenido = parte.Substring(fin + 4)
                If contenido.EndsWith(vbCrLf) Then contenido = contenido.Substring(0, contenido.Length - 2)
                Dim nombre = Atributo(cabecera, "name")
                Dim archivo = Atributo(cabecera, "filename")
                If nombre Is Nothing Then Continue For
                If archivo IsNot Nothing Then
                    p.Archivos.Add(Tuple.Create(nombre, archivo, latin.GetBytes(contenido)))
                ElseIf nombre = "application/json" Then
                    ' A JSON body sent together with files travels as a part named by its type.
                    p.Json = JToken.Parse(Encoding.UTF8.GetString(latin.GetBytes(contenido)))
                Else
                    If Not p.Form.ContainsKey(nombre) Then p.Form(nombre) = New List(Of String)
                    p.Form(nombre).Add(Encoding.UTF8.GetString(latin.GetBytes(contenido)))
                End If
            Next
        End Sub

        Private Shared Function Atributo(cabecera As String, nombre As String) As String
            Dim m = RegularExpressions.Regex.Match(cabecera, "[;\s]" & nombre & "=""([^""]*)""")
            Return If(m.Success, m.Groups(1).Value, Nothing)
        End Function

        ''' <summary>"Product.CategoryIds" gives "categoryIds": the name after the last dot, first letter small.</summary>
        Private Shared Function Clave(k As String) As String
            k = k.Substring(k.LastIndexOf("."c) + 1)
            Return If(k.Length > 0, Char.ToLower(k(0)) & k.Substring(1), k)
        End Function

        ''' <summary>A form value as JSON: numbers, true/false and JSON text as such, the rest as text.</summary>
        Private Shared Function Valor(s As String) As JToken
            Dim l As Long, d As Decimal
            If Long.TryParse(s, l) AndAlso l.ToString = s Then Return l
            If Decimal.TryParse(s, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, d) Then Return d
            If s.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return True
            If s.Equals("false", StringComparison.OrdinalIgnoreCase) Then Return False
            If s.StartsWith("[") OrElse s.StartsWith("{") Then
                Try
                    Return JToken.Parse(s)
                Catch
                End Try
            End If
            Return s
        End Function

        ''' <summary>The data of a request as one object: its JSON object, or its form fields (a repeated field gives a list).</summary>
        Private Shared Function Datos(p As Pedido) As JObject
            Dim o As New JObject
            If TypeOf p.Json Is JObject Then
                For Each prop In CType(p.Json, JObject).Properties
                    o(Clave(prop.Name)) = prop.Value
                Next
            End If
            For Each kv In p.Form
                ' Like the store's model binding, a field of another object than Product is not read.
                If kv.Key.Contains(".") AndAlso Not kv.Key.StartsWith("Product.") Then Continue For
                Dim k = Clave(kv.Key)
                If k.EndsWith("Ids") OrElse kv.Value.Count > 1 Then
                    o(k) = New JArray(kv.Value.Select(Function(v) Valor(v)))
                Else
                    o(k) = Valor(kv.Value(0))
                End If
            Next
            Return o
        End Function
#End Region

#Region "Resources"
        Private Function Tabla(nombre As String) As SortedDictionary(Of Integer, JObject)
            If Not recursos.ContainsKey(nombre) Then recursos(nombre) = New SortedDictionary(Of Integer, JObject)
            Return recursos(nombre)
        End Function

        Private Function Existe(nombre As String, id As JToken) As Boolean
            Return id IsNot Nothing AndAlso id.Type <> JTokenType.Null AndAlso Tabla(nombre).ContainsKey(CInt(Val(id.ToString)))
        End Function

        ''' <summary>Stores a new row under the id asked for where it is free (the ERP's own id of a place), else under the next id.</summary>
        Private Function Crear(nombre As String, o As JObject, Optional idPedido As Integer = 0) As JObject
            Dim ultimo = If(ultimoId.ContainsKey(nombre), ultimoId(nombre), 0)
            Dim id = If(idPedido > 0 AndAlso Not Tabla(nombre).ContainsKey(idPedido), idPedido, ultimo + 1)
            ultimoId(nombre) = Math.Max(ultimo, id)
            o("id") = id
            Tabla(nombre)(id) = o
            Return o
        End Function

        ''' <summary>GET lists or reads, POST creates (201 and Location), PUT changes (404 where the id is unknown).</summary>
        Private Sub Recurso(ctx As HttpListenerContext, nombre As String, idTexto As String, p As Pedido)
            Dim t = Tabla(nombre)
            Dim id = CInt(Val(idTexto))
            If p.Metodo = "GET" Then
                If idTexto = "" Then
                    Http.Json(ctx, 200, New JArray(t.Values))
                ElseIf t.ContainsKey(id) Then
                    Http.Json(ctx, 200, t(id))
                Else
                    Http.Json(ctx, 404, New JObject From {{"error", $"{nombre} {idTexto} not found"}})
                End If
                Return
            End If

            Dim d = Datos(p)
            If p.Metodo = "PUT" AndAlso Not t.ContainsKey(id) Then
                Http.Json(ctx, 404, New JObject From {{"error", $"{nombre} {idTexto} not found"}})
                Return
            End If
            Dim err = Validar(nombre, d, If(p.Metodo = "PUT", id, 0))
            If err IsNot Nothing Then
                Http.Json(ctx, 400, New JObject From {{"error", err}})
                Return
            End If

            ' A numeric id in the body of a new row (the ERP's id of a town or province) becomes the row's id
            ' where it is free; a text one (a country's code) is kept as "code".
            Dim idPedido = If(d("id") IsNot Nothing AndAlso IsNumeric(d("id").ToString), CInt(Val(d("id").ToString)), 0)
            If d("id") IsNot Nothing AndAlso d("id").Type = JTokenType.String AndAlso Not IsNumeric(d("id").ToString) Then d("code") = d("id")
            d.Remove("id")
            d("latestUpdatedOn") = Date.Now.ToString("s")
            If p.Metodo = "POST" AndAlso idTexto = "" Then
                d("createdOn") = d("latestUpdatedOn")
                Dim o = Crear(nombre, d, idPedido)
                If nombre = "products" Then Medios(o, p)
                ctx.Response.AddHeader("Location", $"{ctx.Request.Url.GetLeftPart(UriPartial.Authority)}/{Prefijo}/api/{nombre}/{o("id")}")
                Http.Json(ctx, 201, o)
            ElseIf p.Metodo = "PUT" Then
                Dim o = t(id)
                o.Merge(d, New JsonMergeSettings With {.MergeArrayHandling = MergeArrayHandling.Replace})
                If nombre = "products" Then Medios(o, p)
                Http.Json(ctx, 200, o)
            Else
                Http.Json(ctx, 405, New JObject From {{"error", "method not allowed"}})
            End If
        End Sub

        ''' <summary>The rules of the store: the names it needs and the rows that a row refers to.</summary>
        Private Function Validar(nombre As String, d As JObject, id As Integer) As String
            Dim texto = Function(k As String) If(d(k) Is Nothing, "", d(k).ToString).Trim
            Select Case nombre
                Case "categories", "brands", "countries", "product-attribute-groups", "product-options", "warehouses", "products"
                    If id = 0 AndAlso texto("name") = "" Then Return "name is required"
                Case "promocion-categoria"
                    If texto("title") = "" Then Return "title is required"
                Case "cart-rules"
                    If texto("couponCode") = "" Then Return "couponCode is required"
                Case "users"
                    If texto("email") = "" Then Return "email is required"
                    If Tabla("users").Values.Any(Function(u) u("id").Value(Of Integer) <> id AndAlso String.Equals(u("email")?.ToString, texto("email"), StringComparison.OrdinalIgnoreCase)) Then
                        Return $"email {texto("email")} is already taken"
                    End If
                Case "tordatias-user"
                    If Not Existe("users", d("userId")) Then Return $"user {texto("userId")} not found"
            End Select
            If nombre = "categories" AndAlso Val(texto("parentId")) > 0 AndAlso Not Existe("categories", d("parentId")) Then Return $"parent category {texto("parentId")} not found"
            If nombre = "states-provinces" AndAlso Not Existe("countries", d("countryId")) Then Return $"country {texto("countryId")} not found"
            If nombre = "districts" AndAlso Not Existe("states-provinces", d("stateOrProvinceId")) Then Return $"state or province {texto("stateOrProvinceId")} not found"
            If nombre = "warehouses" AndAlso Val(texto("districtId")) > 0 AndAlso Not Existe("districts", d("districtId")) Then Return $"district {texto("districtId")} not found"
            If nombre = "product-attributes" AndAlso Val(texto("groupId")) > 0 AndAlso Not Existe("product-attribute-groups", d("groupId")) Then Return $"attribute group {texto("groupId")} not found"
            If nombre = "products" Then
                If Val(texto("brandId")) > 0 AndAlso Not Existe("brands", d("brandId")) Then Return $"brand {texto("brandId")} not found"
                For Each c In If(TryCast(d("categoryIds"), JArray), New JArray)
                    If Not Existe("categories", c) Then Return $"category {c} not found"
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>A product's files: the thumbnail, images (each gets a media id) and documents; DeletedMediaIds drops images.</summary>
        Private Sub Medios(o As JObject, p As Pedido)
            Dim imagenes = If(TryCast(o("productImages"), JArray), New JArray)
            Dim borrar = If(TryCast(o("deletedMediaIds"), JArray), New JArray).Select(Function(x) x.ToString).ToList
            For Each img In imagenes.ToList
                If borrar.Contains(img("id").ToString) Then imagenes.Remove(img)
            Next
            o.Remove("deletedMediaIds")
            Dim documentos = If(TryCast(o("productDocuments"), JArray), New JArray)
            For Each a In p.Archivos
                ultimaMedia += 1
                Dim url = $"/{Prefijo}/media/{ultimaMedia}-{a.Item2}"
                Select Case a.Item1
                    Case "ThumbnailImage" : o("thumbnailImageUrl") = url
                    Case "ProductImages" : imagenes.Add(New JObject From {{"id", ultimaMedia}, {"caption", a.Item2}, {"mediaUrl", url}})
                    Case "ProductDocuments" : documentos.Add(url)
                End Select
            Next
            o("productImages") = imagenes
            o("productDocuments") = documentos
        End Sub

        ''' <summary>PUT products/editar-opciones|variaciones|atributos/{id}: the product's options, variations or attributes, replaced.</summary>
        Private Sub EditarProducto(ctx As HttpListenerContext, que As String, id As Integer, json As JToken)
            If Not Tabla("products").ContainsKey(id) Then
                Http.Json(ctx, 404, New JObject From {{"error", $"product {id} not found"}})
                Return
            End If
            Dim campo = If(que = "opciones", "options", If(que = "variaciones", "variations", "attributes"))
            Tabla("products")(id)(campo) = If(json, New JArray)
            Http.Json(ctx, 200, Tabla("products")(id))
        End Sub

        ''' <summary>POST products/change-status/{id} (the published flag sent) and POST or PUT orders/change-order-status/{id} ({statusId, note}).</summary>
        Private Sub CambiarEstado(ctx As HttpListenerContext, nombre As String, id As Integer, p As Pedido)
            If Not Tabla(nombre).ContainsKey(id) Then
                Http.Json(ctx, 404, New JObject From {{"error", $"{nombre} {id} not found"}})
                Return
            End If
            Dim o = Tabla(nombre)(id)
            Dim d = Datos(p)
            If nombre = "products" Then
                o("isPublished") = If(d("isPublished"), Not o.Value(Of Boolean?)("isPublished").GetValueOrDefault)
            Else
                Dim estado = If(d("statusId"), d("status"))
                If estado Is Nothing OrElse Val(estado.ToString) <= 0 Then
                    Http.Json(ctx, 400, New JObject From {{"error", "statusId is required"}})
                    Return
                End If
                o("orderStatus") = estado.ToString
                Dim notas = If(TryCast(o("statusHistory"), JArray), New JArray)
                notas.Add(New JObject From {{"statusId", estado}, {"note", d("note")}, {"on", Date.Now.ToString("s")}})
                o("statusHistory") = notas
            End If
            Http.Json(ctx, 200, o)
        End Sub
#End Region

#Region "Stock, prices, orders, points, mails"
        Private Function Vinculado(w As Integer, pr As Integer) As Boolean
            Return depositoProductos.ContainsKey(w) AndAlso depositoProductos(w).Contains(pr)
        End Function

        Private Function Cantidad(w As Integer, pr As Integer) As Integer
            Return If(stock.ContainsKey(w & ":" & pr), stock(w & ":" & pr), 0)
        End Function

        ''' <summary>POST warehouses/{id}/add-products ([product ids]) or add-all-products: the products that the warehouse keeps.</summary>
        Private Sub AgregarProductos(ctx As HttpListenerContext, w As Integer, que As String, json As JToken)
            If Not Tabla("warehouses").ContainsKey(w) Then
                Http.Json(ctx, 404, New JObject From {{"error", $"warehouse {w} not found"}})
                Return
            End If
            Dim ids As List(Of Integer)
            If que = "add-all-products" Then
                ids = Tabla("products").Keys.ToList
            ElseIf que = "add-products" Then
                ids = If(TryCast(json, JArray), New JArray).Select(Function(x) CInt(x)).ToList
                Dim faltan = ids.Where(Function(x) Not Tabla("products").ContainsKey(x)).ToList
                If faltan.Any Then
                    Http.Json(ctx, 400, New JObject From {{"error", $"products not found: {String.Join(", ", faltan)}"}})
                    Return
                End If
            Else
                Http.Json(ctx, 404, New JObject From {{"error", "not found"}})
                Return
            End If
            If Not depositoProductos.ContainsKey(w) Then depositoProductos(w) = New HashSet(Of Integer)
            ids.ForEach(Sub(x) depositoProductos(w).Add(x))
            Http.Json(ctx, 200, New JArray(depositoProductos(w)))
        End Sub

        ''' <summary>PUT stocks?warehouseId= [{productId, adjustedQuantity, note}]: each quantity moves by its adjustment.</summary>
        Private Sub AjustarStock(ctx As HttpListenerContext, w As Integer, json As JToken)
            If Not Tabla("warehouses").ContainsKey(w) Then
                Http.Json(ctx, 404, New JObject From {{"error", $"warehouse {w} not found"}})
                Return
            End If
            Dim lst = If(TryCast(json, JArray), New JArray)
            Dim fuera = lst.Select(Function(x) CInt(x("productId"))).Where(Function(x) Not Vinculado(w, x)).ToList
            If fuera.Any Then
                Http.Json(ctx, 400, New JObject From {{"error", $"products not in warehouse {w}: {String.Join(", ", fuera)}"}})
                Return
            End If
            For Each x In lst
                stock(w & ":" & CInt(x("productId"))) = Cantidad(w, CInt(x("productId"))) + CInt(x("adjustedQuantity"))
            Next
            Http.Json(ctx, 200, New JArray(lst.Select(Function(x) New JObject From {{"productId", x("productId")}, {"quantity", Cantidad(w, CInt(x("productId")))}})))
        End Sub

        ''' <summary>GET product-prices lists them; PUT ({id, newPrice, newOldPrice} or a list of them) sets the prices of the products it knows.</summary>
        Private Sub Precios(ctx As HttpListenerContext, p As Pedido)
            Dim productos = Tabla("products")
            If p.Metodo = "GET" Then
                Http.Json(ctx, 200, New JArray(productos.Values.Select(Function(o) New JObject From {{"id", o("id")}, {"name", o("name")}, {"newPrice", o("price")}, {"oldPrice", o("oldPrice")}})))
                Return
            End If
            Dim lst = If(TypeOf p.Json Is JArray, CType(p.Json, JArray), New JArray(p.Json))
            Dim n = 0
            For Each x In lst
                Dim id = CInt(Val(If(x("id"), "").ToString))
                If productos.ContainsKey(id) Then
                    productos(id)("price") = x("newPrice")
                    productos(id)("oldPrice") = x("newOldPrice")
                    n += 1
                End If
            Next
            Http.Json(ctx, 200, New JObject From {{"updated", n}})
        End Sub

        ''' <summary>GET orders?status=&amp;numRecords=&amp;fechaDesde=&amp;fechaHasta= (dates as the ERP writes them, "/" as "-").</summary>
        Private Sub Ordenes(ctx As HttpListenerContext, q As System.Collections.Specialized.NameValueCollection)
            Dim lst = Tabla("orders").Values.Where(Function(o) q("status") Is Nothing OrElse o("orderStatus").ToString = q("status"))
            Dim desde = Fecha(q("fechaDesde")), hasta = Fecha(q("fechaHasta"))
            If desde.HasValue Then lst = lst.Where(Function(o) CDate(o("createdOn")).Date >= desde.Value)
            If hasta.HasValue Then lst = lst.Where(Function(o) CDate(o("createdOn")).Date <= hasta.Value)
            If Val(q("numRecords")) > 0 Then lst = lst.Take(CInt(Val(q("numRecords"))))
            Http.Json(ctx, 200, New JArray(lst))
        End Sub

        Private Shared Function Fecha(s As String) As Date?
            Dim d As Date
            If s IsNot Nothing AndAlso Date.TryParse(s.Replace("-", "/"), d) Then Return d.Date
            Return Nothing
        End Function

        ''' <summary>GET users/fecha?fecha=: the users made or changed from that day on.</summary>
        Private Sub UsuariosDesde(ctx As HttpListenerContext, fechaTexto As String)
            Dim desde = Fecha(fechaTexto)
            Http.Json(ctx, 200, New JArray(Tabla("users").Values.Where(Function(u) Not desde.HasValue OrElse CDate(u("latestUpdatedOn")).Date >= desde.Value)))
        End Sub

        ''' <summary>GET tordatias-user/orderId?orderId=: the points that the order earned and used, and its customer.</summary>
        Private Sub TordatiasDeOrden(ctx As HttpListenerContext, orderId As Integer)
            If Not Tabla("orders").ContainsKey(orderId) Then
                Http.Json(ctx, 404, New JObject From {{"error", $"order {orderId} not found"}})
                Return
            End If
            Dim o = Tabla("orders")(orderId)
            Dim usuario = New JObject From {{"userId", o("customerId")}, {"orderId", orderId}, {"tordatiaSumados", If(o("tordatiasSumados"), 0)}, {"tordatiaUsados", If(o("tordatiasUsados"), 0)}}
            Http.Json(ctx, 200, New JObject From {{"userId", o("customerId")}, {"orderId", orderId}, {"tordatiaSumados", usuario("tordatiaSumados")},
                                                  {"tordatiaUsados", usuario("tordatiaUsados")}, {"tordatiasUser", usuario}})
        End Sub

        ''' <summary>POST products-recommender/send-email-products: a mail to the customer with those products.</summary>
        Private Sub MailProductos(ctx As HttpListenerContext, p As Pedido)
            Dim d = Datos(p)
            Dim productos = If(TryCast(d("productsId"), JArray), New JArray(d("productsId")))
            If Not Existe("users", d("customerId")) Then
                Http.Json(ctx, 400, New JObject From {{"error", $"customer {d("customerId")} not found"}})
                Return
            End If
            Dim faltan = productos.Where(Function(x) Not Existe("products", x)).ToList
            If faltan.Any Then
                Http.Json(ctx, 400, New JObject From {{"error", $"products not found: {String.Join(", ", faltan)}"}})
                Return
            End If
            Dim m As New JObject From {{"to", Tabla("users")(CInt(d("customerId")))("email")}, {"subject", d("emailSubject")}, {"subtitle", d("productsSubtitle")},
                                       {"products", New JArray(productos.Select(Function(x) Tabla("products")(CInt(x))("name")))}}
            mails.Add(m)
            Http.Json(ctx, 200, m)
        End Sub

        ''' <summary>POST connect/token (password grant) for the store's account.</summary>
        Private Sub Token(ctx As HttpListenerContext, p As Pedido)
            Dim f = Function(k As String) If(p.Form.ContainsKey(k), p.Form(k)(0), "")
            If f("grant_type") <> "password" OrElse f("username") <> USUARIO OrElse f("password") <> CONTRASENA Then
                Http.Json(ctx, 400, New JObject From {{"error", "invalid_grant"}})
                Return
            End If
            Dim t = Guid.NewGuid.ToString("N")
            ' Tokens given here never expire, although the answer states expires_in 3600. A
            ' password-grant token server stops accepting a token once its lifetime has passed.
            tokens.Add(t)
            Http.Json(ctx, 200, New JObject From {{"access_token", t}, {"expires_in", 3600}, {"token_type", "Bearer"}, {"scope", f("scope")}, {"refresh_token", Guid.NewGuid.ToString("N")}})
        End Sub

        Private Function Estado() As JObject
            Return New JObject From {
                {"recursos", JObject.FromObject(recursos.ToDictionary(Function(kv) kv.Key, Function(kv) New JArray(kv.Value.Values)))},
                {"stock", New JArray(stock.Select(Function(kv) New JObject From {{"warehouseId", CInt(kv.Key.Split(":"c)(0))}, {"productId", CInt(kv.Key.Split(":"c)(1))}, {"quantity", kv.Value}}))},
                {"depositoProductos", JObject.FromObject(depositoProductos.ToDictionary(Function(kv) kv.Key.ToString, Function(kv) kv.Value.ToList))},
                {"mails", mails},
                {"recibido", recibido}}
        End Function
#End Region
    End Class
End Namespace
