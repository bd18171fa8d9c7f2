Imports System.IO
Imports System.Net
Imports System.Windows.Forms
Imports modEntities
Imports modWebServices
Imports Newtonsoft.Json.Linq

''' <summary>
''' The web orders and what follows them (ClsZalritix, FrmAdmCarritosZalritix) against MariaDB, the
''' web store's and Mobbex's stand-ins, and the SSH server and SMTP sink of stubs/servidores.sh.
''' </summary>
<Collection("db")>
Public Class PedidosWebTests
    ''' <summary>
    ''' Ports, credentials and the mail drop folder of the local servers come from environment
    ''' variables, falling back to these literals when unset.
    ''' </summary>
    Private Shared ReadOnly SftpPort As String = If(Environment.GetEnvironmentVariable("SFTP_PORT"), "2222")
    Private Shared ReadOnly SftpUser As String = If(Environment.GetEnvironmentVariable("SFTP_USER"), "erpsftp")
    Private Shared ReadOnly SftpPass As String = If(Environment.GetEnvironmentVariable("SFTP_PASS"), "erpsftp")
    Private Shared ReadOnly SmtpPort As String = If(Environment.GetEnvironmentVariable("SMTP_PORT"), "2525")
    Private Shared ReadOnly SmtpDir As String = If(Environment.GetEnvironmentVariable("SMTP_DIR"), "/tmp/erp-smtp")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this reset runs before every one.
    ''' </summary>
    Public Sub New()
        Db.Limpiar("adicional", "parametro", "entidad", "mail", "telefono", "usuario", "cliente", "cliente_sucursal", "pais", "provincia", "localidad",
                   "sucursal", "sector", "deposito", "producto", "producto_cantidad", "factura", "pago", "PagoTarjeta", "tarjeta_banco", "recibo",
                   "pto_vta", "forma_pago", "salutacion", "zona")
        Dim e = ClsEnumerados.Instancia
        ' Sets the cached lists of the enumeration singleton to Nothing, so nothing a previous
        ' test loaded survives.
        e.lst_SucursalActivas = Nothing : e.lst_Deposito = Nothing : e.lstTarjetaBanco = Nothing : e.lstPtoVtaSucursal = Nothing : e.Formas_Pago = Nothing
        ' An empty branch replaces whatever a previous test left in the session.
        ClsVariablesSesion.Instancia.Sucursal = New sucursal
        parametro.SetValor("PREFIJO URL", Db.Stubs & "/store", "", 0, ClsEnumerados.Acceso.Web, "WEB")
        Using c As New WebClient
            c.UploadString(Db.Stubs & "/store/_reiniciar", "")
            c.UploadString(Db.Stubs & "/mobbex/_reiniciar", "")
        End Using
    End Sub

    ''' <summary>Sends JSON to a stand-in (as the store's own shop or a payer would) and gives its answer.</summary>
    Private Shared Function Enviar(ruta As String, json As String, Optional metodo As String = "POST") As JObject
        ' UTF8 keeps accented names intact in requests and answers.
        Using c As New WebClient With {.Encoding = Text.Encoding.UTF8}
            ' Routes under /store/api/ need a bearer token, so one is first fetched with a
            ' form-encoded password grant, and the content type is then switched to JSON.
            If ruta.StartsWith("/store/api/") Then
                c.Headers(HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded"
                Dim t = JObject.Parse(c.UploadString(Db.Stubs & "/store/connect/token", "grant_type=password&username=admin%40SimplCommerce.com&password=%3Cpassword%3E"))
                c.Headers(HttpRequestHeader.Authorization) = "Bearer " & t("access_token").ToString
            End If
            c.Headers(HttpRequestHeader.ContentType) = "application/json"
            ' The method defaults to POST; updates pass PUT.
            Return JObject.Parse(c.UploadString(Db.Stubs & ruta, metodo, json))
        End Using
    End Function

    ''' <summary>A customer's order on the store, in state 1 unless told; gives its id.</summary>
    Private Shared Function Orden(cliente As Integer, Optional estado As String = "1") As Integer
        ' Two items total 2 × 10 + 1 × 10 = 30; the order earns 150 points and uses 200, sent as
        ' -200, which a cancellation must reverse as -150 and +200.
        Return CInt(Enviar("/store/_orders", $"{{""customerId"": {cliente}, ""CustomerName"": ""Ana Pérez"", ""orderStatus"": ""{estado}"", ""orderTotal"": 30, ""coupon"": ""VERANO"",
            ""tordatiasSumados"": 150, ""tordatiasUsados"": -200,
            ""orderItems"": [{{""productId"": 901, ""productName"": ""Yerba"", ""quantity"": 2, ""productPrice"": 10, ""total"": 20}},
                             {{""productId"": 902, ""productName"": ""Mate"", ""quantity"": 1, ""productPrice"": 10, ""total"": 10}}]}}")("id"))
    End Function

    <Fact>
    Public Sub OrdersAreReadAndMovedToEachStateOnTheStoreAndACancellationReversesItsPoints()
        Dim usr = CInt(Enviar("/store/api/users", "{""email"": ""ana@example.com""}")("id"))
        Dim o1 = Orden(usr), o2 = Orden(usr)

        ' Both new orders come back in the order they were created.
        Dim nuevas = New ClsZalritix().CargarOrdersNuevas()
        Assert.Equal({o1, o2}, nuevas.Select(Function(o) o.Id.Value))
        ' Moves the first order to pending payment, state 20.
        ClsZalritix.CambiarEstadoOrderPagoPendiente(nuevas(0), False)
        Dim cls As New ClsZalritix
        ' The search asks for state 20 with the column default date as both date bounds, and only
        ' the first order matches.
        cls.BuscarOrders(20, CDate(dbCOLUMNS.getDefaultValue(GetType(Date))), CDate(dbCOLUMNS.getDefaultValue(GetType(Date))))
        Assert.Equal(o1, cls.lstOrder.Single().Id)
        Dim fc As New factura With {.tipo = "B", .nro_factura = "0001-00000015", .id_web = o1}
        ' Invoicing moves the order to 40; the history note is built from the invoice type and
        ' number.
        ClsZalritix.CambiarEstadoOrderFacturada(cls.lstOrder.Single(), fc)
        Assert.Equal("40", Recurso("orders").First(Function(o) CInt(o("id")) = o1)("orderStatus").ToString)
        ' Dispatching finds the order from the invoice's id_web alone.
        ClsZalritix.CambiarEstadoOrderDespachada(fc)
        ' The cancellation may show a box, which Responder answers.
        Dialogos.Responder(Sub() ClsZalritix.CambiarEstadoOrderCancelada(nuevas(1), False))

        Dim ordenes = Recurso("orders")
        Dim historia = ordenes.First(Function(o) CInt(o("id")) = o1)("statusHistory")
        ' The first order's history runs 20, 40, 60, the third entry carrying the invoice note.
        Assert.Equal({"20", "40", "60"}, historia.Select(Function(h) h("statusId").ToString))
        Assert.Equal("Factura Nro FC B 0001-00000015", historia(2)("note").ToString)
        Assert.Equal("80", ordenes.First(Function(o) CInt(o("id")) = o2)("orderStatus").ToString)
        Dim puntos = Recurso("tordatias-user")
        ' Cancelling the second order writes two point movements opposite to the order's: -150 for
        ' the 150 earned and +200 for the 200 used.
        Assert.Equal({-150D, 200D}, puntos.Select(Function(p) CDec(p("yc"))))
        Assert.All(puntos, Sub(p) Assert.Equal($"POR CANCELACIÓN DE ORDER {o2}", p("descripcion").ToString))
        Assert.All(puntos, Sub(p) Assert.Equal(o2, CInt(p("orderId"))))
    End Sub

    <Fact>
    Public Sub OnlyNewOrdersMayChangeAndAChangeTheStoreRefusesThrows()
        ' Only an order still in state 1 may move, to 20 or to 80; any other origin is refused.
        Assert.True(ClsZalritix.OrdenTransicionPermitida("1", "20"))
        Assert.True(ClsZalritix.OrdenTransicionPermitida("1", "80"))
        Assert.False(ClsZalritix.OrdenTransicionPermitida("20", "80"))
        Assert.False(ClsZalritix.OrdenTransicionPermitida("80", "20"))

        ' Id 999 is not on the store, so both changes throw.
        Dim desconocida As New ent_zalritix.order With {.Id = 999, .orderItems = New List(Of ent_zalritix.orderItem)}
        Assert.Throws(Of Exception)(Sub() ClsZalritix.CambiarEstadoOrderPagoPendiente(desconocida, False))
        Assert.Throws(Of Exception)(Sub() ClsZalritix.CambiarEstadoOrderCancelada(desconocida, False))

        ' The store refuses the points of a customer it does not know: the products are still re-sent, then the call throws.
        Orden(4242)
        ' The order of customer 4242, unknown to the store, is the only new one.
        Dim sinCliente = New ClsZalritix().CargarOrdersNuevas().Single()
        Dim err As Exception = Nothing
        ' Record.Exception catches the throw inside Responder, so both the Atención box and the
        ' exception can be checked.
        Assert.Equal({"Atención"}, Dialogos.Responder(Sub() err = Record.Exception(Sub() ClsZalritix.CambiarEstadoOrderCancelada(sinCliente, False))))
        ' The ?. keeps the assert from failing with a null reference when nothing threw.
        Assert.StartsWith("No se pudieron revertir los tordatias", err?.Message)
        ' No point movement is stored when the store refuses them.
        Assert.Empty(Recurso("tordatias-user"))
    End Sub

    <Fact>
    Public Sub ScreenListsTheOrdersOfTheStateAskedForAndTheLinesOfTheSelectedOne()
        ' One order in state 1 and one in state 20, both for customer 0.
        Dim o1 = Orden(0), o2 = Orden(0, "20")

        ' Opened for pending payment, the screen lists only the state 20 order.
        Using frm As New FrmAdmCarritosZalritix("Pago Pendiente")
            frm.Show()
            ' Lets queued messages run so the grids are filled before being read.
            Application.DoEvents()
            Dim ordenes = CType(frm.Controls.Find("dgvCarrito", True).Single(), DataGridView)
            Dim lineas = CType(frm.Controls.Find("dgvLineas", True).Single(), DataGridView)
            Assert.Equal({o2}, ordenes.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("ColId").Value))
            ' The lines grid shows the items of the selected order.
            Assert.Equal({"Yerba", "Mate"}, lineas.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("colLinProductName").Value)))
            ' The count is 3 for two lines, so it adds quantities: 2 + 1.
            Assert.Equal("# 3", frm.Controls.Find("lblCantLineas", True).Single().Text)
            Assert.Equal("VERANO", ordenes.Rows(0).Cells("colCoupon").Value)
            Assert.Equal({14, 7}, {ordenes.Columns.Count, lineas.Columns.Count})
            Dim buscadores = {frm.Controls.Find("gfOrdenes", True).Single(), frm.Controls.Find("gfDetalle", True).Single()}
            Assert.All(buscadores, Sub(g) Assert.False(g.Visible))
            ' F4 goes through the protected OnKeyDown and shows both search boxes.
            GetType(Form).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {New KeyEventArgs(Keys.F4)})
            Assert.All(buscadores, Sub(g) Assert.True(g.Visible))

            ' Picking state 1 and searching again swaps the list to the first order and updates
            ' the title.
            CType(frm.Controls.Find("cbxEstado", True).Single(), ComboBox).SelectedValue = 1
            CType(frm.Controls.Find("flpFiltros", True).Single().Controls("btnBuscar"), Button).PerformClick()
            Assert.Equal({o1}, ordenes.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("ColId").Value))
            Assert.Equal("Órdenes en estado: Nuevo", frm.Controls.Find("lblTitOrder", True).Single().Text)
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub MobbexCardDataOfAPaidOrderLandsOnTheInvoiceAndItsPayment()
        ' Fila returns the id of the row it inserted.
        Dim f = Fila("INSERT INTO factura (tipo, nro_factura, fecha, vencimiento, pagado) VALUES ('B', '0001-00000020', '2026-12-01', '2026-12-31', 1)")
        Adic("factura", f, "id_pago_web", "Mobbex")
        ' id_web_order links the invoice to web order 77, the reference the operation below uses.
        Adic("factura", f, "id_web_order", "77")
        Dim p = Fila("INSERT INTO pago (factura_id, importe) VALUES (@p0, 500)", f)
        Dim visa = Fila("INSERT INTO tarjeta_banco (codigo) VALUES ('450799')")
        ClsZalritix.BuscarPagosConfirmados()
        ClsZalritix.ObtenerDatosMobbex(ClsZalritix.lstFactura.Single())
        Assert.Null(AdicDe("factura", f, "card_number"))

        ' The card number starts with 450799, the code of the bank card row inserted above.
        Enviar("/mobbex/_operations", "{""reference"": ""77"", ""card_number"": ""450799******1234"", ""sourceName"": ""Visa"", ""total"": 500}")
        ClsZalritix.BuscarPagosConfirmados()
        ClsZalritix.ObtenerDatosMobbex(ClsZalritix.lstFactura.Single())

        Assert.Equal("450799******1234", AdicDe("factura", f, "card_number"))
        Assert.Equal("Visa", AdicDe("factura", f, "sourceName"))
        ' The payment's card row points at that bank card.
        Assert.Equal($"{visa} 2", Db.Valor("SELECT CONCAT(tarjeta_banco_id, ' ', lote_id) FROM PagoTarjeta WHERE pago_id = @p0", p))
    End Sub

    <Fact>
    Public Sub FeedHoldsTheWebProductsInStockAndReachesTheSftpServer()
        parametro.SetValor("HOST_SFTP", "127.0.0.1", "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "SFTP")
        parametro.SetValor("USUARIO_SFTP", SftpUser, "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "SFTP")
        parametro.SetValor("CLAVE_SFTP", SftpPass, "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "SFTP")
        parametro.SetValor("PORT_SFTP", SftpPort, "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "SFTP")
        Dim dep = Fila("INSERT INTO deposito (nombre) VALUES ('Web')")
        Adic("deposito", dep, "ES WEB", "1")
        Dim marca = Fila("INSERT INTO marca (descripcion) VALUES ('Playadito')")
        Dim yerba = Fila("INSERT INTO producto (descripcion, detalles, precio_vta, marca_id) VALUES ('Yerba 1kg', 'Suave', 1500, @p0)", marca)
        Dim mate = Fila("INSERT INTO producto (descripcion, precio_vta) VALUES ('Mate', 300)")
        ' The web price, 1234.5, differs from the ERP's 1500; the feed is expected to show the web
        ' one.
        Dim web = Enviar("/store/api/products", "{""name"": ""Yerba 1kg"", ""slug"": ""yerba-1kg"", ""price"": 1234.5, ""isPublished"": true, ""sku"": ""Y1"", ""gtin"": ""779001""}")
        Adic("producto", yerba, "ID WEB", web("id"))
        Adic("producto", mate, "ID WEB", Enviar("/store/api/products", "{""name"": ""Mate""}")("id"))
        ' @p2 serves both rows; the yerba has 12 units and the mate none.
        Fila("INSERT INTO producto_cantidad (producto_id, deposito_id, cantidad) VALUES (@p0, @p2, 12), (@p1, @p2, 0)", yerba, mate, dep)

        ' The price keeps its decimal point under a culture that writes a comma.
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        ' The culture is put back in Finally even if the feed throws.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-AR")
        Try
            ClsZalritix.GenerarArchivoMerchatCenter("")
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try

        ' The SFTP server runs on this machine, so the uploaded file is read straight from its
        ' user's home folder.
        Dim filas = File.ReadAllLines($"/home/{SftpUser}/productos.txt")
        ' Fields are tab separated.
        Assert.Equal("id	title	description	link	price	sale_price	availability	image_link	gtin	mpn	brand", filas(0))
        ' The in-stock product's row: an empty sale price, the store root as image link, gtin and
        ' mpn from the web product and the brand from the ERP.
        Assert.Equal($"{web("id")}	Yerba 1kg	Suave	{Db.Stubs}/store/yerba-1kg	1234.5 ARS		in_stock	{Db.Stubs}/store/	779001	Y1	Playadito", filas(1))
        ' Header plus one row: the mate, with no stock, is left out.
        Assert.Equal(2, filas.Length)
    End Sub

    ''' <summary>A user of the store with two addresses, the second with no contact name; gives its id.</summary>
    Private Shared Function UsuarioWeb(email As String) As Integer
        ' The first address is the default shipping one, with coordinates, phone and reference;
        ' the second has no contact name.
        Return CInt(Enviar("/store/api/users", $"{{""email"": ""{email}"", ""fullName"": ""Ana Pérez"", ""name"": ""Ana"", ""surname"": ""Pérez"",
            ""numeroDocumento"": 30111222, ""tipoDocumento"": ""DNI"", ""phoneNumber"": ""011-45678901"", ""ivaCondition"": 2, ""defaultShippingAddressId"": 9,
            ""address"": [{{""userAddressId"": 9, ""contactName"": ""Ana"", ""addressLine1"": ""Belgrano 123"", ""districtId"": 500, ""districtName"": ""Rosario"",
                          ""stateOrProvinceId"": 21, ""stateOrProvinceName"": ""Santa Fe"", ""countryId"": ""AR"", ""countryName"": ""Argentina"",
                          ""isDefaultShippingAddress"": true, ""latitud"": -32.95, ""longitud"": -60.65, ""phone"": ""341-5550000"", ""referencia"": ""Timbre B""}},
                         {{""userAddressId"": 10, ""addressLine1"": ""Córdoba 900"", ""districtId"": 500, ""isDefaultShippingAddress"": false}}]}}")("id"))
    End Function

    <Fact>
    Public Sub WebUserBecomesAClientWithEntityMailPhoneAndBranchesOnceOnly()
        ' A branch marked VENTAS; without one, users are skipped, as another test below shows.
        Dim suc = Fila("INSERT INTO sucursal (nombre) VALUES ('Centro')")
        Adic("sucursal", suc, "VENTAS", "1")
        ' The zone spans latitudes -33 to -32 and longitudes -61 to -60, so the first address at
        ' -32.95, -60.65 falls in it.
        Dim reparto = Fila("INSERT INTO zona (latitud_min, latitud_max, longitud_min, longitud_max) VALUES (-33, -32, -61, -60)")
        Dim id = UsuarioWeb("ana@example.com")
        Dim errores = ""

        ' Imported twice, the second time after the surname changes on the store: still one
        ' client, carrying the new surname.
        ClsZalritix.ImportarClientesNuevos(errores)
        Enviar($"/store/api/users/{id}", "{""email"": ""ana@example.com"", ""surname"": ""Pérez Gómez""}", "PUT")
        ClsZalritix.ImportarClientesNuevos(errores)

        Dim ent = CInt(Db.Valor("SELECT entidad_id FROM cliente"))
        Assert.Equal(1L, Db.Valor("SELECT COUNT(*) FROM cliente"))
        Assert.Equal("Pérez Gómez|Ana|MONOTRIBUTISTA|30111222|Belgrano 123",
                     Db.Valor("SELECT CONCAT_WS('|', apellido, nombre, iva, nro_documento, domicilio) FROM entidad WHERE id = @p0", ent))
        Assert.Equal("ana@example.com", Db.Valor("SELECT GROUP_CONCAT(CONCAT(direccion, '@', dominio)) FROM mail WHERE entidad_id = @p0", ent))
        ' The hyphen splits area code and number: the user's phone first, then the first
        ' address's.
        Assert.Equal("011 45678901,341 5550000", Db.Valor("SELECT GROUP_CONCAT(CONCAT(cod_area, ' ', numero) ORDER BY id) FROM telefono WHERE entidad_id = @p0", ent))
        ' The first address takes phone and reference joined by " | " as observations plus the
        ' zone; the second has empty observations and zone 0.
        Assert.Equal($"Belgrano 123|341-5550000 | Timbre B|{reparto},Córdoba 900||0",
                     Db.Valor("SELECT GROUP_CONCAT(CONCAT_WS('|', direccion, observaciones, zona_id) ORDER BY id) FROM cliente_sucursal WHERE cliente_id = @p0", ent))
        Assert.Equal(CInt(ClsEnumerados.Acceso.PROFESIONAL), CInt(Db.Valor("SELECT acceso FROM usuario WHERE entidad_id = @p0", ent)))
        ' The country is created with its code as an additional.
        Assert.Equal("Argentina|AR", Db.Valor("SELECT CONCAT(p.nombre, '|', a.valor) FROM pais p JOIN adicional a ON a.tabla = 'pais' AND a.registro_id = p.id"))

        ' A user with no name and no address comes in with empty ones.
        Enviar("/store/api/users", "{""email"": ""beto@example.com"", ""address"": []}")
        ClsZalritix.ImportarClientesNuevos(errores)
        ' "|" means surname and domicile are empty strings, not NULL, since CONCAT gives NULL when
        ' any part is NULL.
        Assert.Equal("|", Db.Valor("SELECT CONCAT(e.apellido, '|', e.domicilio) FROM entidad e JOIN mail m ON m.entidad_id = e.id AND m.direccion = 'beto' JOIN cliente c ON c.entidad_id = e.id"))
    End Sub

    <Fact>
    Public Sub AddressesWithoutProvinceOrCountryShareTheOnesMadeForThem()
        Dim suc = Fila("INSERT INTO sucursal (nombre) VALUES ('Centro')")
        Adic("sucursal", suc, "VENTAS", "1")
        Enviar("/store/api/users", "{""email"": ""ana@example.com"", ""defaultShippingAddressId"": 1,
            ""address"": [{""userAddressId"": 1, ""addressLine1"": ""Belgrano 123"", ""districtId"": 600, ""districtName"": ""Funes"",
                          ""stateOrProvinceName"": ""Santa Fe"", ""countryName"": ""Argentina"", ""isDefaultShippingAddress"": true}]}")
        ' The second user's other address names a new province but no country.
        Enviar("/store/api/users", "{""email"": ""beto@example.com"", ""defaultShippingAddressId"": 2,
            ""address"": [{""userAddressId"": 2, ""addressLine1"": ""Mitre 45"", ""districtId"": 601, ""districtName"": ""Roldán"",
                          ""stateOrProvinceName"": ""Santa Fe"", ""countryName"": ""Argentina"", ""isDefaultShippingAddress"": true},
                         {""userAddressId"": 3, ""addressLine1"": ""Colón 8"", ""districtId"": 602, ""districtName"": ""Cosquín"",
                          ""stateOrProvinceId"": 22, ""stateOrProvinceName"": ""Córdoba"", ""countryName"": ""Argentina"", ""isDefaultShippingAddress"": false}]}")
        Dim errores = ""

        ClsZalritix.ImportarClientesNuevos(errores)

        ' One client per user.
        Assert.Equal(2L, Db.Valor("SELECT COUNT(*) FROM cliente"))
        ' Santa Fe, named without an id by two addresses, is made once; Córdoba keeps its web id
        ' 22.
        Assert.Equal("Santa Fe|1,Córdoba|22", Db.Valor("SELECT GROUP_CONCAT(CONCAT(p.nombre, '|', IFNULL(a.valor, '')) ORDER BY p.id) FROM provincia p LEFT JOIN adicional a ON a.tabla = 'provincia' AND a.registro_id = p.id AND a.clave = 'ID WEB'"))
        ' All addresses share the one Argentina row.
        Assert.Equal("Argentina|AR", Db.Valor("SELECT GROUP_CONCAT(CONCAT(p.nombre, '|', IFNULL(a.valor, ''))) FROM pais p LEFT JOIN adicional a ON a.tabla = 'pais' AND a.registro_id = p.id AND a.clave = 'ID WEB'"))
    End Sub

    <Fact>
    Public Sub UsersWithoutASaleBranchAreSkippedAndTheImportGoesOn()
        UsuarioWeb("ana@example.com")
        UsuarioWeb("beto@example.com")
        Dim errores = ""

        ClsZalritix.ImportarClientesNuevos(errores)

        ' Both users lack a sale branch, so no client is created, yet the run completes and
        ' records the last import.
        Assert.Equal(0L, Db.Valor("SELECT COUNT(*) FROM cliente"))
        Assert.NotEqual("", parametro.GetValor("ULTIMA IMPORTACION CLIENTES", "", ""))
    End Sub

    <Fact>
    Public Sub EntityWithACuitAndNoAddressIsSavedWithItsTaxDataAndTheTownOfTheBranch()
        ' The branch town, 33, is what an entity without an address gets.
        ClsVariablesSesion.Instancia.Sucursal = New sucursal With {.localidad_id = 33}

        Dim e = ClsZalritix.CrearActualizarEntidad(New entidad, 5, "Paz", "Luz", 20123456786, "CUIT", "", "", "", "", Nothing, Nothing, Nothing, Nothing, 3)

        ' The CUIT 20123456786 gives the document 12345678, its eight middle digits, and
        ' RESPONSABLE INSCRIPTO.
        Assert.Equal("33|RESPONSABLE INSCRIPTO|12345678|20123456786", Db.Valor("SELECT CONCAT_WS('|', localidad_id, iva, nro_documento, cuil) FROM entidad WHERE id = @p0", e.id))
    End Sub

    <Fact>
    Public Sub ConfirmedWebPaymentBuildsItsReceipt()
        Dim suc = Fila("INSERT INTO sucursal (nombre) VALUES ('Centro')")
        ClsVariablesSesion.Instancia.Sucursal = New sucursal With {.id = suc}
        ' Two collection tills of the branch: 0002, fiscal and first in order, and 0003, not
        ' fiscal.
        Dim fiscal = Fila("INSERT INTO pto_vta (sucursal_id, nro, orden, conciliado, es_fiscal) VALUES (@p0, '0002', 1, 1, 1)", suc)
        Dim pto = Fila("INSERT INTO pto_vta (sucursal_id, nro, orden, conciliado) VALUES (@p0, '0003', 2, 1)", suc)
        For Each p In {fiscal, pto}
            Adic("pto_vta", p, "COMPROBANTE", "COBRANZA")
        Next
        ' Account 41 is what the receipt line is expected to use.
        Dim fp = Fila("INSERT INTO forma_pago (cuenta_id) VALUES (41)")
        Adic("forma_pago", fp, "ID WEB", "MercadoPago")
        ' Only f1 has an entity and a branch; its payment is approved, while f2's stays pending.
        Dim f1 = Fila("INSERT INTO factura (tipo, nro_factura, entidad_id, sucursal_id, pagado, conciliado) VALUES ('B', '0001-00000030', 7, @p0, 1, 1)", suc)
        Dim f2 = Fila("INSERT INTO factura (tipo, nro_factura, pagado) VALUES ('B', '0001-00000031', 1)")
        For Each f In {f1, f2}
            Adic("factura", f, "id_pago_web", "MercadoPago")
        Next
        Fila("INSERT INTO pago (factura_id, forma_pago_id, importe, response) VALUES (@p0, @p1, 2500, '{""status"": ""approved"", ""status_detail"": ""accredited""}')", f1, fp)
        Fila("INSERT INTO pago (factura_id, forma_pago_id, importe, response) VALUES (@p0, @p1, 100, '{""status"": ""pending"", ""status_detail"": ""pending_contingency""}')", f2, fp)

        ClsZalritix.BuscarPagosConfirmados()
        Dim mje = ""
        ' The approved payment passes, with its status_detail as message.
        Assert.True(ClsZalritix.PagoAceptado(ClsZalritix.lstPago(0), mje))
        Assert.Equal("accredited", mje)
        ' PagoSinConfirmar gives an empty string for the accredited invoice and its id_pago_web
        ' value for the pending one.
        Assert.Equal({"", "MercadoPago"}, ClsZalritix.lstFactura.Select(Function(f) ClsZalritix.PagoSinConfirmar(f)))
        Dim rc = ClsZalritix.ReciboFromPago(ClsZalritix.lstPago(0))

        ' The receipt takes the first number of the non-fiscal 0003 till, the invoice's entity 7
        ' as client and type X.
        Assert.Equal($"0003-00000001|{pto}|7|X|COBRANZA", $"{rc.nro_recibo}|{rc.pto_vta_id}|{rc.cliente_id}|{rc.tipo}|{rc.tipo_recibo}")
        Dim linea = rc.lst_ReciboLinea.Single()
        Assert.Equal($"0001-00000030|{f1}|2500|41", $"{linea.comprobante}|{linea.factura_id}|{linea.importe:0}|{linea.cuenta_id}")
        Assert.Equal($"{fp}|2500", $"{rc.lst_Pago.Single().forma_pago_id}|{rc.lst_Pago.Single().importe:0}")

        ' A fresh temp folder, so only this run's log is found.
        Dim carpeta = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))
        parametro.SetValor("RUTA LOG PAGOS ZALRITIX", carpeta, "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "IMPORTACION")
        ' GuardarLogPagos is non-public and shared, so it is called through reflection.
        GetType(ClsZalritix).GetMethod("GuardarLogPagos", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing)
        ' The log lands in its own subfolder, searched at any depth.
        Assert.Single(Directory.GetFiles(carpeta & "\LOG Pagos Zalritix", "*logPagosZalritix.txt", SearchOption.AllDirectories))
    End Sub

    <Fact>
    Public Sub AdminMailsReachTheSinkWithTheTemplateTheTextAndTheAttachment()
        ' The sender mail row carries its SMTP server and port as additionals.
        Dim m = Fila("INSERT INTO mail (direccion, dominio) VALUES ('avisos', 'example.com')")
        Adic("mail", m, "SERVIDOR SMTP", "127.0.0.1")
        Adic("mail", m, "PUERTO", SmtpPort)
        Dim marca = Guid.NewGuid.ToString("N")
        ' The unique subject lets this test pick its own mails out of the shared sink.
        Fila("INSERT INTO salutacion (categoria, asunto, mensaje, mail_id) VALUES ('ERROR PROCESO', @p0, 'Revisar el proceso.', @p1)", "Aviso " & marca, m)
        ' With no admin addresses set, sending fails.
        Assert.False(ClsZalritix.EnviarMailAdministrador("Sin destino", "ERROR PROCESO"))
        parametro.SetValor("DIRECCIONES PARA ENVIAR MAIL ADMINISTRADOR", "admin@example.com,soporte@example.com", "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "MAILS")
        Dim adjunto = Path.Combine(Path.GetTempPath, $"detalle-{marca}.txt")
        File.WriteAllText(adjunto, "Proceso terminado")

        Assert.True(ClsZalritix.EnviarMailAdministrador("Pedido 12 sin stock", "ERROR PROCESO"))
        Assert.True(ClsZalritix.EnviarMailAdministradorProcesosAutomaticos("ERROR PROCESO", adjunto))

        ' The sink drops each message as a file in its new folder.
        Dim mails = Directory.GetFiles(Path.Combine(SmtpDir, "new")).Select(Function(a) File.ReadAllText(a)).Where(Function(t) t.Contains("Aviso " & marca)).ToList
        Assert.Equal(2, mails.Count)
        ' Every mail lists the first admin address.
        Assert.All(mails, Sub(t) Assert.Contains("admin@example.com", t))
        Assert.Contains(mails, Function(t) t.Contains("Revisar el proceso.") AndAlso t.Contains("Pedido 12 sin stock"))
        ' The attachment shows up by its file name.
        Assert.Contains(mails, Function(t) t.Contains($"detalle-{marca}.txt"))
    End Sub
End Class
