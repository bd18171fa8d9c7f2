Imports System.Net
Imports modEntities
Imports modWebServices
Imports Newtonsoft.Json.Linq

''' <summary>The store sync (api_zalritix) against MariaDB and the web store's stand-in (stubs/TiendaWeb.vb).</summary>
<Collection("db")>
Public Class TiendaWebTests
    ''' <summary>
    ''' These tables are handed to Db.Limpiar before each test. Each table the tests below insert
    ''' into is listed here, so a test that writes to a new table needs it added.
    ''' </summary>
    Private Shared ReadOnly Tablas As String() = {"adicional", "rubro", "marca", "pais", "provincia", "localidad", "sucursal", "sector", "deposito", "entidad",
        "mail", "telefono", "usuario", "carrito", "promocion_categoria", "promocion", "promocion_linea", "producto", "producto_lote", "producto_sucursal",
        "producto_cantidad", "producto_stk", "combo", "combo_producto", "propiedad", "propiedad_valor", "propiedad_producto", "foto", "parametro"}

    Public Sub New()
        Db.Limpiar(Tablas)
        Dim e = ClsEnumerados.Instancia
        ' ClsEnumerados.Instancia keeps these lists between uses. The tests insert their rows
        ' first and read the lists afterwards, so each list is set to Nothing here and built again
        ' from the current rows instead of keeping rows from an earlier test.
        e.lstMarca = Nothing : e.lstPromocionLinea = Nothing : e.lst_Rubro = Nothing : e.Paises = Nothing : e.Provincias = Nothing
        e.Localidades = Nothing : e.lst_PropiedadActivas = Nothing : e.lst_Deposito = Nothing : e.lst_DepositoSucursal = Nothing : e.lst_Usuario = Nothing
        ' This resets the session branch. The combo-stock test assigns a branch with a real id,
        ' and later tests must not inherit it.
        ClsVariablesSesion.Instancia.Sucursal = New sucursal
        ' This points every sync call in these tests at the server's /store route.
        parametro.SetValor("PREFIJO URL", Db.Stubs & "/store", "", 0, ClsEnumerados.Acceso.Web, "WEB")
        Using c As New WebClient
            ' Posting to _reiniciar before each test empties the request log that Pedidos reads
            ' and the lists that Recurso returns. The exact request sequences asserted below
            ' depend on that.
            c.UploadString(Db.Stubs & "/store/_reiniciar", "")
        End Using
    End Sub

    ''' <summary>The requests that the stand-in got but the logins, "METHOD /path?query", in order.</summary>
    ''' <summary>A customer's order, as the store's shop makes it (the stand-in's test route).</summary>
    Private Shared Function NuevaOrden(json As String) As JObject
        Using cl As New WebClient
            cl.Headers(HttpRequestHeader.ContentType) = "application/json"
            ' Creates an order through the server's test route and returns its JSON; the tests
            ' pass its id to the order and points calls.
            Return JObject.Parse(cl.UploadString(Db.Stubs & "/store/_orders", json))
        End Using
    End Function

    Private Shared Function Pedidos() As List(Of String)
        ' Each entry is metodo and ruta joined by a space, and ruta includes the query string, as
        ' the stock test shows. Token requests are filtered out, so the asserted sequences list
        ' only the store calls.
        Return Tienda()("recibido").Select(Function(x) x("metodo").ToString & " " & x("ruta").ToString).Where(Function(x) x <> "POST /connect/token").ToList
    End Function

    <Fact>
    Public Sub TokenIsRenewedInPlaceAndABadPasswordThrows()
        Dim t As New api_zalritix.jsToken
        Assert.False(t.isValid)
        ' RenewToken fills the given object in place rather than returning a new one. Refresh then
        ' fetches another token, so access_token changes.
        api_zalritix.jsToken.RenewToken(t)
        Assert.Equal("Bearer", t.token_type)
        Assert.True(t.isValid)
        Dim primero = t.access_token
        t.Refresh()
        Assert.NotEqual(primero, t.access_token)
        ' The last logged request is that token request, sent as form fields, each holding a list
        ' of values.
        Dim form = Tienda()("recibido").Last()("form")
        Assert.Equal("admin@SimplCommerce.com", form("username")(0).ToString)
        Assert.Equal("ro.client", form("client_id")(0).ToString)

        ' With a password the server rejects, getNewToken lets the WebException propagate instead
        ' of reporting it.
        parametro.SetValor("SimplCommerce.password", "otra", "password", 0, ClsEnumerados.Acceso.Web, "SimplCommerce")
        Assert.Throws(Of WebException)(Sub() api_zalritix.jsToken.getNewToken())
    End Sub

    <Fact>
    Public Sub CategorySendsItsParentFirstThenUpdatesByPut()
        Dim padre = Fila("INSERT INTO rubro (descripcion, orden) VALUES ('Almacen', 1)")
        ' Only the child is sent, yet two category POSTs follow, because the parent goes first so
        ' the child can carry the parent's web id as parentId.
        Dim hijo = Fila("INSERT INTO rubro (descripcion, orden, rubro_padre_id) VALUES ('Bebidas', 2, @p0)", padre)
        ' EN MENU WEB set to 1 becomes includeInMenu true.
        Adic("rubro", hijo, "EN MENU WEB", "1")
        Dim errores = ""

        api_zalritix.SendCategory(ClsEnumerados.Instancia.lst_Rubro.Find(Function(r) r.id = hijo), errores)

        Assert.Equal("", errores)
        Dim cats = Recurso("categories")
        ' Both rows get their web ids stored under ID WEB; the parent gets its id as a side effect
        ' of sending the child.
        Dim webPadre = CInt(AdicDe("rubro", padre, "ID WEB")), webHijo = CInt(AdicDe("rubro", hijo, "ID WEB"))
        Assert.Equal("Almacen", cats.Single(Function(c) CInt(c("id")) = webPadre)("name").ToString)
        Dim c2 = cats.Single(Function(c) CInt(c("id")) = webHijo)
        Assert.Equal(webPadre, CInt(c2("parentId")))
        Assert.True(CBool(c2("includeInMenu")))
        Assert.Equal(New String() {"POST /api/categories", "POST /api/categories"}, Pedidos().Where(Function(p) p.Contains("categories")).ToArray)

        ' Clearing the cached list makes it be read again from the tables, now with both ID WEB
        ' values. Sending all categories then updates by PUT and creates nothing, leaving two.
        ClsEnumerados.Instancia.lst_Rubro = Nothing
        api_zalritix.SendCategories(ClsEnumerados.Instancia.lst_Rubro, errores)
        Assert.Equal($"PUT /api/categories/{webHijo}", Pedidos().Last)
        Assert.Equal(2, Recurso("categories").Count)
    End Sub

    <Fact>
    Public Sub BrandIsPostedThenPutAndAFailedPutLeavesTheRowAndReportsIt()
        Dim id = Fila("INSERT INTO marca (descripcion) VALUES ('Gran Marca')")
        ' The filter below excludes the retired brand, so one brand is sent and the summary counts
        ' 1 of 1.
        Fila("INSERT INTO marca (descripcion, baja) VALUES ('Vieja', 1)")
        Dim errores = ""
        Dim lst = ClsEnumerados.Instancia.lstMarca.FindAll(Function(x) Not x.v_Baja)

        Dim res = api_zalritix.SendBrands(lst, False, errores)

        Assert.Contains("Se crearon 1 de 1", res)
        Dim web = CInt(AdicDe("marca", id, "ID WEB"))
        Dim b = Recurso("brands").Single
        Assert.Equal(web, CInt(b("id")))
        ' The slug is the name with its space turned into an underscore.
        Assert.Equal("Gran_Marca", b("slug").ToString)

        lst(0).descripcion = "Gran Marca SA"
        api_zalritix.SendBrand(lst(0), errores)
        Assert.Equal("", errores)
        Assert.Equal($"PUT /api/brands/{web}", Pedidos().Last)
        Assert.Equal("Gran Marca SA", Recurso("brands").Single()("name").ToString)

        ' An id the server does not know makes the PUT fail. The summary reports 0 of 1 modified,
        ' errores names the brand, and the stored ID WEB keeps the earlier id, since 999 was set
        ' only on the object.
        lst(0).vIdWebAdic = 999
        res = api_zalritix.SendBrand(lst(0), errores)
        Assert.Contains("se modificaron 0 de 1", res)
        Assert.Equal("No se pudieron enviar los datos de la marca: Gran Marca SA.", errores)
        Assert.Equal(web.ToString, AdicDe("marca", id, "ID WEB"))
    End Sub

    <Fact>
    Public Sub CouponLinesOfOneCodeGoAsOneCartRule()
        Dim ent = Fila("INSERT INTO entidad (apellido, nombre) VALUES ('Perez', 'Ana')")
        Adic("entidad", ent, "ID WEB", 77)
        Dim prod = Fila("INSERT INTO producto (descripcion) VALUES ('Yerba')")
        Adic("producto", prod, "ID WEB", 55)
        Dim promo = Fila("INSERT INTO promocion (descripcion, fecha_inicio, fecha_fin) VALUES ('Verano', '2025-01-01', '2025-03-31')")
        ' Two lines share the coupon code VERANO10 and one has no code. The filter below keeps
        ' only coded lines of promotions that are not retired, so two lines are sent.
        Dim l1 = Fila("INSERT INTO promocion_linea (promocion_id, descripcion, aplicable, codigo, tipo, descuento, tope, producto_id) " &
                      "VALUES (@p0, 'Yerba 10%', 'FACTURA', 'VERANO10', 'PORCENTAJE', 10, 500, @p1)", promo, prod)
        Dim l2 = Fila("INSERT INTO promocion_linea (promocion_id, descripcion, aplicable, codigo, tipo, descuento, entidad_id) " &
                      "VALUES (@p0, 'Ana 10%', 'FACTURA', 'VERANO10', 'PORCENTAJE', 10, @p1)", promo, ent)
        Dim l3 = Fila("INSERT INTO promocion_linea (promocion_id, descripcion, aplicable) VALUES (@p0, 'Sin cupon', 'FACTURA')", promo)
        ' LIMITE USO TOTAL becomes usageLimitPerCoupon on the rule.
        Adic("promocion_linea", l1, "LIMITE USO TOTAL", 100)
        Dim errores = ""
        Dim lst = ClsEnumerados.Instancia.lstPromocionLinea.FindAll(Function(x) Not String.IsNullOrWhiteSpace(x.codigo) AndAlso Not x.Promocion.vDadaDeBaja)

        ' The first line of the code creates the rule by POST, and the second is merged into that
        ' same rule by PUT. That is why the summary reads 1 created and 1 modified, and why the
        ' last request is the PUT.
        Dim res = api_zalritix.SendCartRules(lst, errores)

        Assert.Contains("Se crearon 1 de 1 registros, y se modificaron 1 de 1", res)
        Dim regla = Recurso("cart-rules").Single
        Assert.Equal({"VERANO10", "by_percent", "Verano", "2025-01-01", "2025-03-31"},
                     {regla("couponCode"), regla("ruleToApply"), regla("name"), regla("startOn"), regla("endOn")}.Select(Function(x) x.ToString))
        ' The product line contributes the product's web id 55 and the customer line the entity's
        ' web id 77, so one rule carries both.
        Assert.Equal(55, CInt(regla("products")(0)("id")))
        Assert.Equal(77, CInt(regla("userIds")(0)))
        Assert.Equal(100, CInt(regla("usageLimitPerCoupon")))
        ' Both coded lines store the rule's id as ID WEB, while the uncoded line is never sent and
        ' keeps none.
        Assert.Equal({regla("id").ToString, regla("id").ToString, Nothing}, {AdicDe("promocion_linea", l1, "ID WEB"), AdicDe("promocion_linea", l2, "ID WEB"), AdicDe("promocion_linea", l3, "ID WEB")})
        Assert.Equal($"PUT /api/cart-rules/{regla("id")}", Pedidos().Last)
    End Sub

    <Fact>
    Public Sub DistrictSendsItsProvinceAndCountryFirst()
        Dim pa = Fila("INSERT INTO pais (nombre) VALUES ('Argentina')")
        Dim pr = Fila("INSERT INTO provincia (nombre, pais_id) VALUES ('Buenos Aires', @p0)", pa)
        Dim lo = Fila("INSERT INTO localidad (nombre, cp, provincia_id) VALUES ('La Plata', '1900', @p0)", pr)
        Dim errores = ""

        ' Sending the district first sends its province and the province's country, each by POST,
        ' and stores every new web id under ID WEB.
        api_zalritix.SendDistrict(ClsEnumerados.Instancia.Localidades.Single, errores)

        Assert.Equal("", errores)
        Assert.Equal({"POST /api/countries", "POST /api/states-provinces", "POST /api/districts"}, Pedidos())
        Dim pais = Recurso("countries").Single, prov = Recurso("states-provinces").Single, loc = Recurso("districts").Single
        ' From the name Argentina come the codes AR and ARG, its first two and three letters in
        ' capitals.
        Assert.Equal({"AR", "ARG", "Argentina"}, {pais("code"), pais("code3"), pais("name")}.Select(Function(x) x.ToString))
        Assert.Equal(pais("id").ToString, prov("countryId").ToString)
        Assert.Equal(CInt(prov("id")), CInt(loc("stateOrProvinceId")))
        Assert.Equal("1900", loc("codigoPostal").ToString)
        Assert.Equal({pais("id").ToString, prov("id").ToString, loc("id").ToString},
                     {AdicDe("pais", pa, "ID WEB"), AdicDe("provincia", pr, "ID WEB"), AdicDe("localidad", lo, "ID WEB")})

        ' This equality is what lets the next assertion expect the PUT at the local id lo.
        Assert.Equal({pr, lo}, {CInt(prov("id")), CInt(loc("id"))})

        ClsEnumerados.Instancia.Localidades.Single.nombre = "Ciudad de La Plata"
        ' With web ids now stored, sending the list again updates the district by PUT with the new
        ' name.
        api_zalritix.SendDistricts(ClsEnumerados.Instancia.Localidades, errores)
        Assert.Equal($"PUT /api/districts/{lo}", Pedidos().Last)
        Assert.Equal("Ciudad de La Plata", Recurso("districts").Single()("name").ToString)
        Assert.Equal("", errores)

        ' A country without a name is reported as such, and one of two letters keeps them as codes.
        Assert.Contains("Se crearon 0 de 1", api_zalritix.SendCountry(New pais With {.id = Fila("INSERT INTO pais (nombre) VALUES ('')"), .nombre = ""}, errores))
        Assert.Contains("nombre", errores)
        api_zalritix.SendCountry(New pais With {.id = Fila("INSERT INTO pais (nombre) VALUES ('Uy')"), .nombre = "Uy"}, errores)
        Assert.Equal({"UY", "UY"}, {Recurso("countries").Last()("code"), Recurso("countries").Last()("code3")}.Select(Function(x) x.ToString))
    End Sub

    <Fact>
    Public Sub OnlineUserIsPostedOnceThenPutAndReadBack()
        Dim ent = Fila("INSERT INTO entidad (apellido, nombre, iva) VALUES ('Gomez', 'Luis', 'MONOTRIBUTISTA')")
        Fila("INSERT INTO mail (entidad_id, direccion, dominio) VALUES (@p0, 'luis', 'example.com')", ent)
        Fila("INSERT INTO telefono (entidad_id, cod_area, numero) VALUES (@p0, '221', '4567890')", ent)
        Dim u = Fila("INSERT INTO usuario (sistema, activo, entidad_id) VALUES ('VENTA ONLINE', 1, @p0)", ent)
        ' An ERP user is inserted so the filter on sistema VENTA ONLINE and activo has something
        ' to leave out.
        Fila("INSERT INTO usuario (sistema, activo) VALUES ('ERP', 1)")
        Dim errores = ""
        Dim lst = ClsEnumerados.Instancia.lst_Usuario.FindAll(Function(x) x.sistema = "VENTA ONLINE" AndAlso x.activo)

        api_zalritix.SendUsers(lst, True, errores)

        Dim web = CInt(AdicDe("usuario", u, "ID WEB"))
        Dim usr = Recurso("users").Single
        Assert.Equal(web, CInt(usr("id")))
        ' MONOTRIBUTISTA goes as ivaCondition 2. The email is direccion and dominio joined by @,
        ' the phone is area code and number joined by a space, and fullName is surname then name.
        Assert.Equal({"luis@example.com", "Gomez Luis", "221 4567890", "2"}, {usr("email"), usr("fullName"), usr("phoneNumber"), usr("ivaCondition")}.Select(Function(x) x.ToString))

        ' Sending the same user again goes as a PUT to the stored web id.
        api_zalritix.SendUser(lst(0), errores)
        Assert.Equal("", errores)
        Assert.Equal($"PUT /api/users/{web}", Pedidos().Last)

        ' getUsers with today's date returns the user just created, and getUser reads the given
        ' name back by web id.
        Assert.Equal("luis@example.com", api_zalritix.getUsers(Date.Today).Single.email)
        Assert.Equal("Luis", api_zalritix.getUser(web).name)
    End Sub

    <Fact>
    Public Sub ProductGoesWithBrandCategoryPhotosOptionsVariationsAndAttributes()
        Dim marca = Fila("INSERT INTO marca (descripcion) VALUES ('Acme')")
        Dim rubro = Fila("INSERT INTO rubro (descripcion) VALUES ('Ropa')")
        Dim variacion = Fila("INSERT INTO propiedad (nombre) VALUES ('VARIACION')")
        Dim rojo = Fila("INSERT INTO propiedad_valor (propiedad_id, nombre) VALUES (@p0, 'Rojo')", variacion)
        Dim alto = Fila("INSERT INTO propiedad (nombre, visibilidad) VALUES ('Medidas | Alto', 'HOME')")
        ' detalles holds a line feed, which the sent description carries as <br/>.
        Dim padre = Fila("INSERT INTO producto (descripcion, detalles, cod_bar, precio_vta, marca_id, rubro_id) VALUES ('Remera', @p0, '779001', 1000, @p1, @p2)", "Algodon" & vbLf & "Talle M", marca, rubro)
        Fila("INSERT INTO propiedad_producto (producto_id, propiedad_id, valor) VALUES (@p0, @p1, '70 cm')", padre, alto)
        For Each color In {"Rojo", "Azul"}
            ' Each child links to the parent through padre_producto_id and to the VARIACION
            ' property. Both children point at the Rojo value row but carry their own color in
            ' valor, and the option values sent, Rojo and Azul, come from valor.
            Dim hijo = Fila("INSERT INTO producto (descripcion, cod_bar, precio_vta, padre_producto_id) VALUES (@p0, @p1, 1000, @p2)", "Remera | " & color, "779001" & color, padre)
            Fila("INSERT INTO propiedad_producto (producto_id, propiedad_id, propiedad_valor_id, valor) VALUES (@p0, @p1, @p2, @p3)", hijo, variacion, rojo, color)
        Next
        ' A photo with both foto and foto_real goes as a product image with its NOMBRE as caption.
        ' The one with only foto_real, named ficha.pdf, goes as a product document.
        Dim imagen = Fila("INSERT INTO foto (producto_id, orden, foto, foto_real) VALUES (@p0, 1, @p1, @p2)", padre, New Byte() {1, 2}, New Byte() {1, 2, 3, 4})
        Adic("foto", imagen, "NOMBRE", "remera.png")
        Dim ficha = Fila("INSERT INTO foto (producto_id, orden, foto_real) VALUES (@p0, 2, @p1)", padre, New Byte() {5, 6, 7})
        Adic("foto", ficha, "NOMBRE", "ficha.pdf")
        Dim promo = Fila("INSERT INTO promocion (descripcion, tipo, fecha_inicio) VALUES ('Por vencer', 'PRONTO CONSUMO', '2000-01-01')")
        ' A PRONTO CONSUMO promotion of 10% on the parent, flagged PRECIO ESPECIAL, gives
        ' specialPrice 900 from price 1000 and sets hasExpiration.
        Dim linea = Fila("INSERT INTO promocion_linea (promocion_id, tipo, descuento, producto_id) VALUES (@p0, 'PORCENTAJE', 10, @p1)", promo, padre)
        Adic("promocion_linea", linea, "PRECIO ESPECIAL", "1")
        Dim errores = ""

        api_zalritix.SendProduct(producto.FillListByFilter(ClsVariablesSesion.Instancia.getConn, New List(Of Integer) From {rubro}).Find(Function(x) x.id = padre), errores)

        Assert.Equal("", errores)
        Dim web = CInt(AdicDe("producto", padre, "ID WEB"))
        ' Sending one product first sends its brand, category, option, attribute group and
        ' attribute. It then posts the product and updates its options, its variations and, after
        ' reading it back, its attributes, each by a separate request on the product's web id.
        Assert.Equal({"POST /api/brands", "POST /api/categories", "POST /api/product-options", "POST /api/product-attribute-groups", "POST /api/product-attributes",
                      "POST /api/products", $"PUT /api/products/editar-opciones/{web}", $"PUT /api/products/editar-variaciones/{web}", $"GET /api/products/{web}",
                      $"PUT /api/products/editar-atributos/{web}"}, Pedidos())
        Dim p = Recurso("products").Single
        Assert.Equal({"Remera", "779001", "True", "True", "Algodon<br/>Talle M"},
                     {p("name"), p("sku"), p("isVisibleIndividually"), p("isPublished"), p("description")}.Select(Function(x) x.ToString))
        Assert.Equal(1000D, CDec(p("price")))
        ' Near-date promotion: neither the product nor its variations have lots.
        Assert.Equal(900D, CDec(p("specialPrice")))
        Assert.True(CBool(p("hasExpiration")))
        Assert.Equal(Recurso("brands").Single()("id"), p("brandId"))
        Assert.Equal(Recurso("categories").Single()("id"), p("categoryIds")(0))
        Assert.Equal("remera.png", p("productImages").Single()("caption").ToString)
        Assert.Single(p("productDocuments"))
        Assert.Equal({"Rojo", "Azul"}, p("options").Single()("values").Select(Function(v) v("key").ToString))
        Assert.Equal({"Rojo", "Azul"}, p("variations").Select(Function(v) v("normalizedName").ToString))
        ' Both variations combine the same option, the web id stored for the Rojo value row,
        ' because both children point at that row.
        Dim opcion = AdicDe("propiedad_valor", rojo, "ID WEB")
        Assert.Equal({opcion, opcion}, p("variations").Select(Function(v) v("optionCombinations").Single()("optionId").ToString))
        Assert.Equal({"Alto", "70 cm"}, {p("attributes").Single()("name").ToString, p("attributes").Single()("value").ToString})
        Assert.Equal(p("productImages").Single()("id").ToString, AdicDe("foto", imagen, "ID WEB"))
        ' The attribute Medidas | Alto splits into the group Medidas and the attribute Alto, and
        ' the group's web id is kept under ID WEB GRUPO.
        Assert.Equal(Recurso("product-attribute-groups").Single()("id").ToString, AdicDe("propiedad", alto, "ID WEB GRUPO"))

        Dim leido = api_zalritix.getProduct(web)
        Assert.Equal("Remera", leido.name)
        leido.isPublished = False
        ' ChangeStatusProduct sends the isPublished value of the object read back, which
        ' unpublishes the product.
        api_zalritix.ChangeStatusProduct(leido, errores)
        Assert.False(CBool(Recurso("products").Single()("isPublished")))
    End Sub

    <Fact>
    Public Sub PricesGoInOnePutWithEachProductOnceAndNewProductsFirst()
        Fila("INSERT INTO producto (descripcion, cod_bar, precio_vta) VALUES ('Yerba', '1', 1000)")
        Fila("INSERT INTO producto (descripcion, cod_bar, precio_vta) VALUES ('Mate', '2', 300)")
        ' The filter list {0} yields both products, with Yerba first, as the indexes below assume.
        Dim lst = producto.FillListByFilter(ClsVariablesSesion.Instancia.getConn, New List(Of Integer) From {0})
        Dim errores = ""
        ' Yerba is created before the price run and then repriced to 1500 only in memory, while
        ' Mate has never been sent.
        api_zalritix.SendProduct(lst(0), errores)
        lst(0).vPrecioVta = 1500

        Dim res = api_zalritix.SendProductPrices(lst, errores)

        Assert.Equal("", errores)
        ' Mate, never sent before, is posted first, and then one PUT carries both products once
        ' each. The summary counts 1 created and 2 modified, so the created product is counted
        ' among the modified too.
        Assert.Contains("Se crearon 1 y se modificaron 2 registros.", res)
        ' Each POST of a product is followed by a GET of that product, as in the single-product
        ' send.
        Assert.Equal({"POST /api/products", "GET /api/products/1", "POST /api/products", "GET /api/products/2", "PUT /api/product-prices"}, Pedidos())
        Dim cuerpo = Tienda()("recibido").Last()("json")
        Assert.Equal({$"Yerba {lst(0).id_web}", $"Mate {lst(1).id_web}"}, cuerpo.Select(Function(x) $"{x("name")} {x("id")}"))
        Assert.Equal(1500D, api_zalritix.Instance.getProductPrices("").Single(Function(x) x.Id = lst(0).id_web).newPrice)
        ' Yerba's new 1500 is read through getProductPrices, and Mate's product record keeps its
        ' price of 300.
        Assert.Equal(300D, CDec(Recurso("products").Single(Function(x) x("name").ToString = "Mate")("price")))
    End Sub

    <Fact>
    Public Sub AttributeSendsItsGroupFirstAndOptionsGoAlone()
        Dim alto = Fila("INSERT INTO propiedad (nombre, visibilidad) VALUES ('Medidas | Alto', 'HOME')")
        Fila("INSERT INTO propiedad (nombre) VALUES ('Color')")
        ' Of the three properties, only Medidas | Alto is active and contains the separator, so
        ' the filter below sends one attribute. Color has no separator, and Vieja | Talle is
        ' inactive.
        Dim vieja = Fila("INSERT INTO propiedad (nombre, activo) VALUES ('Vieja | Talle', 0)")
        ' This value has propiedad_id 0 and is sent by itself as an option further down.
        Dim rojo = Fila("INSERT INTO propiedad_valor (propiedad_id, nombre) VALUES (0, 'Rojo')")
        Dim errores = ""
        Dim lst = ClsEnumerados.Instancia.lst_PropiedadActivas.Where(Function(p) p.nombre.Contains(ent_zalritix.product_attribute_group.Separador)).ToList

        ' The group goes first by POST, then the attribute with the group's web id, and both ids
        ' are stored on the property row.
        api_zalritix.SendProductAttributes(lst, errores)

        Assert.Equal("", errores)
        Assert.Equal({"POST /api/product-attribute-groups", "POST /api/product-attributes"}, Pedidos())
        Dim grupo = api_zalritix.getProductAttributeGroups.Single, atributo = api_zalritix.getProductAttributes.Single
        Assert.Equal({"Medidas", "Alto"}, {grupo.name, atributo.name})
        Assert.Equal(grupo.id, atributo.groupId)
        Assert.Equal({atributo.id.ToString, grupo.id.ToString}, {AdicDe("propiedad", alto, "ID WEB"), AdicDe("propiedad", alto, "ID WEB GRUPO")})

        api_zalritix.SendProductAttribute(lst.Single, errores)
        Assert.Equal($"PUT /api/product-attributes/{atributo.id}", Pedidos().Last)
        ' Visibility HOME is sent as esVisible 1.
        Assert.Equal(1, CInt(Recurso("product-attributes").Single()("esVisible")))

        ' A group sent again, with no attribute sent, is put.
        Dim talle As New propiedad With {.id = vieja}
        ' Refresh loads the row for the given id, so the inactive property can still be sent as a
        ' group.
        talle.Refresh()
        api_zalritix.SendProductAttributeGroup(talle, errores)
        api_zalritix.SendProductAttributeGroup(talle, errores)
        Assert.Equal($"PUT /api/product-attribute-groups/{talle.vGrupoIdWebAdic}", Pedidos().Last)
        ' Two groups remain, Medidas and Vieja, so the repeat created none.
        Assert.Equal(2, Recurso("product-attribute-groups").Count)

        Dim valor As New propiedad_valor With {.id = rojo}
        valor.Refresh()
        api_zalritix.SendProductOption(valor, errores)
        Assert.Equal("Rojo", Recurso("product-options").Single()("name").ToString)
        ' The option's web id is stored under ID WEB of the value row.
        Assert.Equal(Recurso("product-options").Single()("id").ToString, AdicDe("propiedad_valor", rojo, "ID WEB"))

        ' An attribute with an empty visibility goes as not visible.
        Dim ancho As New propiedad With {.id = Fila("INSERT INTO propiedad (nombre, visibilidad) VALUES ('Medidas | Ancho', '')")}
        ancho.Refresh()
        api_zalritix.SendProductAttribute(ancho, errores)
        Assert.Equal(0, CInt(Recurso("product-attributes").Single(Function(a) a("name").ToString = "Ancho")("esVisible")))
    End Sub

    ''' <summary>A branch in La Plata with a sale sector and its web warehouse "Salon", and a store sector with "Fondo".</summary>
    Private Shared Function Sucursal(ByRef deposito As Integer) As Integer
        ' Builds the whole chain of country, province, district and branch, so a warehouse send
        ' has every level to post first. Only Salon is marked ES WEB, and only Salon sits in the
        ' VENTA sector.
        Dim pa = Fila("INSERT INTO pais (nombre) VALUES ('Argentina')")
        Dim pr = Fila("INSERT INTO provincia (nombre, pais_id) VALUES ('Buenos Aires', @p0)", pa)
        Dim lo = Fila("INSERT INTO localidad (nombre, cp, provincia_id) VALUES ('La Plata', '1900', @p0)", pr)
        Dim suc = Fila("INSERT INTO sucursal (nombre, telefono, direccion, localidad_id) VALUES ('Centro', '221-4000000', 'Calle 7 nro 1000', @p0)", lo)
        Dim venta = Fila("INSERT INTO sector (tipo, sucursal_id) VALUES ('VENTA', @p0)", suc)
        Dim stock = Fila("INSERT INTO sector (tipo, sucursal_id) VALUES ('DEPOSITO', @p0)", suc)
        deposito = Fila("INSERT INTO deposito (nombre, sector_id) VALUES ('Salon', @p0)", venta)
        ' ES WEB set to 1 is what the warehouse filter selects on, together with the sector type.
        Adic("deposito", deposito, "ES WEB", "1")
        Fila("INSERT INTO deposito (nombre, sector_id) VALUES ('Fondo', @p0)", stock)
        ' The branch id is returned, and the Salon warehouse id comes back through deposito.
        Return suc
    End Function

    <Fact>
    Public Sub WarehouseSendsItsDistrictFirstAndGetsItsProducts()
        Dim dep As Integer
        Sucursal(dep)
        Dim prod = Fila("INSERT INTO producto (descripcion, cod_bar, precio_vta) VALUES ('Yerba', '1', 1000)")
        Dim errores = ""
        ' The filter keeps warehouses in a VENTA sector with ES WEB, so Fondo, in the DEPOSITO
        ' sector, is left out.
        Dim lst = ClsEnumerados.Instancia.lst_Deposito.FindAll(Function(x) x.Sector.vEsTipoVenta And x.vEsWebAdic)

        api_zalritix.SendWarehouses(lst, errores)

        Assert.Equal("", errores)
        ' There are four POSTs: the warehouse's district chain first, as in the district send, and
        ' then the warehouse itself.
        Assert.Equal({"POST /api/countries", "POST /api/states-provinces", "POST /api/districts", "POST /api/warehouses"}, Pedidos())
        Dim w = Recurso("warehouses").Single
        ' contactName is the branch's name and addressLine1 is its address, while city and zip
        ' come from the district.
        Assert.Equal({"Salon", "Centro", "Calle 7 nro 1000", "La Plata", "1900"}, {w("name"), w("contactName"), w("addressLine1"), w("city"), w("zipCode")}.Select(Function(x) x.ToString))
        Assert.Equal({Recurso("districts").Single()("id"), Recurso("states-provinces").Single()("id"), Recurso("countries").Single()("id")}.Select(Function(x) x.ToString),
                     {w("districtId"), w("stateOrProvinceId"), w("countryId")}.Select(Function(x) x.ToString))
        Assert.Equal(w("id").ToString, AdicDe("deposito", dep, "ID WEB"))

        Dim p = producto.FillListByFilter(ClsVariablesSesion.Instancia.getConn, New List(Of Integer) From {0})
        api_zalritix.SendProducts(p, errores)
        ' Links the sent products to the warehouse by web id, and the server records them under
        ' the warehouse's id.
        api_zalritix.SendWharehouseProducts(lst(0), p, errores)
        Assert.Equal({CInt(p(0).id_web)}, Tienda()("depositoProductos")(w("id").ToString).Select(Function(x) CInt(x)))
        ' This ends with a POST to add-all-products on the warehouse's web id.
        api_zalritix.SendAllWarehouseProducts(errores)
        Assert.Equal($"POST /api/warehouses/{w("id")}/add-all-products", Pedidos().Last)
    End Sub

    <Fact>
    Public Sub StockSendsItsWarehouseFirstThenTheDifferenceLessTheReserve()
        Dim dep As Integer
        Dim suc = Sucursal(dep)
        Dim prod = Fila("INSERT INTO producto (descripcion, cod_bar, precio_vta) VALUES ('Yerba', '1', 1000)")
        Dim errores = ""
        api_zalritix.SendProduct(producto.FillListByFilter(ClsVariablesSesion.Instancia.getConn, New List(Of Integer) From {0}).Single, errores)
        ' A reserve of 2 for this product at this branch is subtracted before sending, so 12 in
        ' the warehouse goes out as 10.
        Fila("INSERT INTO producto_sucursal (producto_id, sucursal_id, stock_reserva) VALUES (@p0, @p1, 2)", prod, suc)
        Dim existencia As New npProductoExistencia With {.producto_id = prod, .deposito_id = dep, .cantidad = 12}

        ' The send first reads the store's current stock for the warehouse and product, then sends
        ' the difference as an adjustment.
        api_zalritix.SendStock(existencia, errores)

        Assert.Equal("", errores)
        Dim w = CInt(AdicDe("deposito", dep, "ID WEB")), p = CInt(AdicDe("producto", prod, "ID WEB"))
        Assert.Contains($"GET /api/stocks/stock?warehouseId={w}&productId={p}", Pedidos())
        Assert.Equal(10, CInt(Tienda()("stock").Single()("quantity")))

        existencia.cantidad = 7
        api_zalritix.SendStock(existencia, errores)
        ' Going from 12 to 7 leaves 5 after the reserve, so the adjustment is 5 less the 10
        ' already there, which is -5.
        Assert.Equal(-5, CInt(Tienda()("recibido").Last()("json")(0)("adjustedQuantity")))
        Assert.Equal(5, CInt(Tienda()("stock").Single()("quantity")))
    End Sub

    <Fact>
    Public Sub ProductSendsItsItemStockAndTheCombosItsItemsCanMake()
        Dim dep As Integer
        ' Here the session branch is the real branch built above; the constructor resets it for
        ' the next test.
        ClsVariablesSesion.Instancia.Sucursal = New sucursal With {.id = Sucursal(dep)}
        ' STOCK_DE_COMBOS_AUTOMATICO set to 1 turns on computing a combo's stock from its items.
        parametro.SetValor("STOCK_DE_COMBOS_AUTOMATICO", "1", "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "WEB")
        Dim a = Fila("INSERT INTO producto (descripcion, cod_bar, precio_vta, es_producto_stk) VALUES ('Vino', '1', 100, 1)")
        ' Vino is a stk product, and its two producto_stk rows add up to 7, which is what goes as
        ' its stock.
        Fila("INSERT INTO producto_stk (producto_id, deposito_id, cantidad) VALUES (@p0, @p1, 4), (@p0, @p1, 3)", a, dep)
        Dim b = Fila("INSERT INTO producto (descripcion, cod_bar, precio_vta) VALUES ('Queso', '2', 100)")
        Fila("INSERT INTO producto_cantidad (producto_id, deposito_id, cantidad) VALUES (@p0, @p1, 5)", b, dep)
        Dim c = Fila("INSERT INTO producto (descripcion, cod_bar, precio_vta) VALUES ('Picada', '3', 300)")
        Fila("INSERT INTO producto_cantidad (producto_id, deposito_id, cantidad) VALUES (@p0, @p1, 0)", c, dep)
        Dim combo = Fila("INSERT INTO combo (producto_id) VALUES (@p0)", c)
        ' The combo Picada needs 2 Vino and 1 Queso. Seven Vino make 3 combos and five Queso make
        ' 5, so 3 is sent rather than Picada's own 0.
        Fila("INSERT INTO combo_producto (combo_id, producto_id, cantidad) VALUES (@p0, @p1, 2), (@p0, @p2, 1)", combo, a, b)
        Dim errores = ""

        ' Queso is left out of the send, yet its quantity still bounds the combo.
        api_zalritix.SendProducts(producto.FillListByFilter(ClsVariablesSesion.Instancia.getConn, New List(Of Integer) From {0}).FindAll(Function(x) x.id <> b), errores)

        Assert.Equal("", errores)
        Dim stock = Tienda()("stock").ToDictionary(Function(x) CInt(x("productId")), Function(x) CInt(x("quantity")))
        Assert.Equal(7, stock(CInt(AdicDe("producto", a, "ID WEB"))))
        Assert.Equal(3, stock(CInt(AdicDe("producto", c, "ID WEB"))))
    End Sub

    ''' <summary>Runs accion while a timer closes the message boxes that it shows.</summary>
    Private Shared Sub CerrandoMensajes(accion As Action)
        ' A Windows Forms timer ticks on the calling thread's message loop, which a modal message
        ' box keeps pumping, so the tick can close the box while accion is blocked in it.
        Using t As New Windows.Forms.Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   ' Forms are matched by a type name containing MessageBox.
                                   ' ToList copies them first, because closing a form changes
                                   ' OpenForms while it is being enumerated.
                                   For Each f In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).Where(Function(x) x.GetType.Name.Contains("MessageBox")).ToList
                                       f.Close()
                                   Next
                               End Sub
            t.Start()
            ' The timer is disposed when accion returns, so the ticks stop with it.
            accion()
        End Using
    End Sub

    <Fact>
    Public Sub AllStockSendsTheProductsOfTheSaleWarehousesAndWritesItsReport()
        Dim dep As Integer
        Sucursal(dep)
        Dim prod = Fila("INSERT INTO producto (descripcion, cod_bar, precio_vta) VALUES ('Yerba', '1', 1000)")
        Fila("INSERT INTO producto (descripcion, cod_bar, precio_vta) VALUES ('Mate', '2', 300)")
        Fila("INSERT INTO producto_cantidad (producto_id, deposito_id, cantidad) VALUES (@p0, @p1, 4)", prod, dep)

        ' SendAllStock is run through CerrandoMensajes because it shows message boxes that would
        ' otherwise wait for a click.
        CerrandoMensajes(Sub() api_zalritix.SendAllStock())

        ' Only Yerba has a quantity row in the sale warehouse, so it is the only product created
        ' and its stock of 4 is sent, while Mate is not sent.
        Assert.Equal("Yerba", Recurso("products").Single()("name").ToString)
        Assert.Equal(4, CInt(Tienda()("stock").Single()("quantity")))
        Dim informe = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "ErroresExpProductos.txt")
        ' The report is written to ErroresExpProductos.txt on the desktop and begins with the
        ' processed and created counts.
        Assert.StartsWith("Se procesaron 1 registros. Se crearon 1", IO.File.ReadAllText(informe))
    End Sub

    <Fact>
    Public Sub PromotionGoesWithItsSentCategoryThenByPut()
        Dim cat = Fila("INSERT INTO promocion_categoria (descripcion) VALUES ('Ofertas de Verano')")
        Dim prod = Fila("INSERT INTO producto (descripcion, precio_vta) VALUES ('Yerba', 1000)")
        Adic("producto", prod, "ID WEB", 55)
        Dim promo = Fila("INSERT INTO promocion (descripcion, fecha_inicio, fecha_fin) VALUES ('2x1 Yerba', '2025-01-01', '2025-01-31')")
        Dim l = Fila("INSERT INTO promocion_linea (promocion_id, aplicable, tipo, descuento, producto_id, promocion_categoria_id) " &
                     "VALUES (@p0, 'FACTURA LINEA CLIENTE', 'PORCENTAJE', 50, @p1, @p2)", promo, prod, cat)
        ' CANT CADA 2 becomes adicionales.cantCada in the promotion sent.
        Adic("promocion_linea", l, "CANT CADA", 2)
        Dim pl = ClsEnumerados.Instancia.lstPromocionLinea.Single
        Dim errores = ""

        ' The category is sent first, so its web id, stored in the id_web column of
        ' promocion_categoria, can go as promocionCategoriaId.
        api_zalritix.SendPromocionCategoria(pl.Promocion_Categoria, errores)
        api_zalritix.SendPromocion(pl.Promocion, errores)

        Assert.Equal("", errores)
        Dim c = Recurso("promocion-categoria").Single, p = Recurso("promociones").Single
        Assert.Equal({"Ofertas de Verano", "Ofertas_de_Verano"}, {c("title").ToString, c("slug").ToString})
        Assert.Equal(CInt(c("id")), CInt(Db.Valor("SELECT id_web FROM promocion_categoria WHERE id = @p0", cat)))
        ' The PORCENTAJE type goes in lower case as discountType, and the line's 50 goes as
        ' discountAmount.
        Assert.Equal({"2x1 Yerba", "porcentaje", "50", "2"}, {p("description"), p("discountType"), p("discountAmount"), p("adicionales")("cantCada")}.Select(Function(x) x.ToString))
        Assert.Equal(c("id"), p("promocionCategoriaId"))
        Assert.Equal(55, CInt(p("products").Single()("id")))
        Assert.Equal(p("id").ToString, AdicDe("promocion", promo, "ID WEB"))

        ' Sending the list again goes as a PUT to the stored web id.
        api_zalritix.SendPromociones(New List(Of promocion) From {pl.Promocion}, errores)
        Assert.Equal($"PUT /api/promociones/{p("id")}", Pedidos().Last)

        ' A promotion whose lines are all disabled goes with no discount.
        Db.Valor("UPDATE promocion_linea SET dada_de_baja = 1")
        Dim sinLineas As New promocion With {.id = promo}
        sinLineas.Refresh()
        api_zalritix.SendPromocion(sinLineas, errores)
        Assert.Equal(0D, CDec(Recurso("promociones").Single()("discountAmount")))
    End Sub

    <Fact>
    Public Sub PointsOfAnOrderAreReadAndMovedAndProductsMailed()
        Dim ent = Fila("INSERT INTO entidad (apellido, nombre) VALUES ('Gomez', 'Luis')")
        Fila("INSERT INTO mail (entidad_id, direccion, dominio) VALUES (@p0, 'luis', 'example.com')", ent)
        Fila("INSERT INTO usuario (sistema, activo, entidad_id) VALUES ('VENTA ONLINE', 1, @p0)", ent)
        Fila("INSERT INTO producto (descripcion, precio_vta) VALUES ('Yerba', 1000)")
        Dim errores = ""
        api_zalritix.SendUsers(ClsEnumerados.Instancia.lst_Usuario, False, errores)
        api_zalritix.SendProducts(producto.FillListByFilter(ClsVariablesSesion.Instancia.getConn, New List(Of Integer) From {0}), errores)
        Dim usr = CInt(Recurso("users").Single()("id")), prod = CInt(Recurso("products").Single()("id"))
        ' The order carries the points it added and used, 150 and 200, and getTordatiasOrderId
        ' reads them back with the customer's id.
        Dim orden = NuevaOrden($"{{""customerId"": {usr}, ""tordatiasSumados"": 150, ""tordatiasUsados"": 200}}")

        Dim t = api_zalritix.getTordatiasOrderId(CInt(orden("id")))
        Assert.Equal({CDec(usr), 150D, 200D}, {CDec(t.tordatiasUser.userId), t.tordatiasUser.tordatiaSumados.Value, t.tordatiasUser.tordatiaUsados.Value})

        ' A movement of -150 is posted for the customer as a negative yc.
        api_zalritix.SendTordatiaUser(New ent_zalritix.tordatias With {.userId = usr, .yc = -150, .descripcion = "POR CANCELACIÓN DE ORDER", .habilitado = True}, errores)
        Assert.Equal("", errores)
        Assert.Equal(-150D, CDec(Recurso("tordatias-user").Single()("yc")))
        ' An unknown customer id makes the send fail, and errores is set to a fixed message.
        api_zalritix.SendTordatiaUser(New ent_zalritix.tordatias With {.userId = 999, .yc = 10}, errores)
        Assert.Equal("No se pudieron enviar los datos de los tordatias del cliente.", errores)

        ' errores is reset here because the failure above left it set.
        errores = ""
        ' The mail goes to the customer's address as it was sent with the user, and it lists the
        ' products by name.
        api_zalritix.sendEmailProducts(New ent_zalritix.sendEmailProducts With {.emailSubject = "Para vos", .productsSubtitle = "Te recomendamos", .description = "Hola",
                                                                                .descriptionToBottom = "Saludos", .customerId = usr, .productsId = New List(Of Integer) From {prod}}, errores)
        Assert.Equal("", errores)
        Dim m = Tienda()("mails").Single
        Assert.Equal({"luis@example.com", "Para vos", "Yerba"}, {m("to"), m("subject"), m("products")(0)}.Select(Function(x) x.ToString))
    End Sub

    <Fact>
    Public Sub CartIsSentToTheStatusChangeOfItsOrder()
        Dim orden = NuevaOrden("{}")
        ' Stores the order's id as the ID WEB of cart 1, which SendOrder uses to build the request
        ' path.
        Adic("carrito", 1, "ID WEB", CInt(orden("id")))
        Dim errores = ""

        api_zalritix.SendOrder(New carrito With {.id = 1}, errores)

        Assert.Equal($"PUT /api/orders/change-order-status/{orden("id")}", Pedidos().Last)
        ' The cart carries no status, which the store refuses.
        Assert.Equal(400, CInt(Tienda()("recibido").Last()("estado")))
        ' The server's 400 becomes the fixed message in errores rather than an exception.
        Assert.Equal("No se pudieron enviar los datos de la orden.", errores)
    End Sub

End Class
