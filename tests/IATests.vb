Imports modEntities
Imports modWebServices
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Checks invoice reading and related calls on two back ends: api_openai, with a key stored
''' encrypted in a parameter, and api_ia, with the URL and token parameters set in the constructor.
''' FACTURA is sent as a JPEG comment, as a PNG text chunk and as HTML, and AssertFactura checks the
''' same fc_compra_json for each. Failures are not thrown but come back through the ByRef strError,
''' and ParseMensajeError turns an error body into a message. The job calls run in order: submit
''' first, then poll GetJobResult until the status leaves pending or processing.
''' </summary>
<Collection("db")>
Public Class IATests

    ''' <summary>
    ''' Amounts use comma decimals and dot thousands. Yerba is 10 × 1.500 = 15.000, and sugar is 4 ×
    ''' 900 = 3.600 less 10% = 3.240. Their sum, 18.240, is the Subtotal line, which AssertFactura
    ''' expects as the total.
    ''' </summary>
    Private Shared ReadOnly FACTURA As String = String.Join(vbLf,
        "FACTURA A", "Nro 0651-00061778", "CUIT: 30-71234567-8", "Fecha: 05/03/2024", "Vencimiento: 04/04/2024",
        "Codigo Descripcion Cantidad Precio Bonif IVA Subtotal",
        "Y1 Yerba mate 1kg 10 1.500,00 21% 15.000,00",
        "A1 Azucar 1kg 4 900,00 10% 21% 3.240,00",
        "Subtotal: 18.240,00", "IVA 21%: 3.830,40", "Total: 22.070,40")

    ''' <summary>
    ''' Its CUIT matches the one printed on FACTURA; the other supplier's does not and is used to
    ''' provoke the mismatch errors.
    ''' </summary>
    Private ReadOnly proveedor As New proveedor With {.razon_social = "Distribuidora Norte SRL", .Entidad = New entidad With {.cuil = "30-71234567-8"}}
    Private ReadOnly otro As New proveedor With {.razon_social = "Otro SA", .Entidad = New entidad With {.cuil = "20-11111111-2"}}

    Public Sub New()
        Db.Limpiar("parametro")
        parametro.SetValor("URL_API_IA_ZENTANIX", Db.Stubs & "/ia", "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "API IA")
        parametro.SetValor("TOKEN_API_IA_ZENTANIX", "token-prueba", "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "API IA")
        ' The key is stored encrypted; the error test later overwrites it with a value that
        ' EstaConfigurado rejects.
        parametro.SetValor("OPENAI API KEY", ClsSecretoApi.Encriptar("sk-prueba"), "", 0, ClsEnumerados.Acceso.ADMIN, "API IA")
    End Sub

    ''' <summary>A JPEG of the invoice, its text also in the JPEG comment (segment FE).</summary>
    Private Function Imagen(texto As String) As List(Of String)
        Using bmp As New Drawing.Bitmap(420, 240), g = Drawing.Graphics.FromImage(bmp), ms As New IO.MemoryStream
            g.Clear(Drawing.Color.White)
            g.DrawString(texto, New Drawing.Font(Drawing.FontFamily.GenericSansSerif, 9), Drawing.Brushes.Black, 5, 5)
            bmp.Save(ms, Drawing.Imaging.ImageFormat.Jpeg)
            Dim comentario = Text.Encoding.UTF8.GetBytes(texto)
            ' The FF FE marker is followed by a big-endian length that counts its own two bytes: a
            ' 30-byte text gives 32, written as 0 and 32.
            Dim segmento = {&HFF, &HFE, (comentario.Length + 2) >> 8, (comentario.Length + 2) And &HFF}.Select(Function(b) CByte(b))
            Dim jpeg = ms.ToArray()
            ' The segment goes right after the two-byte start-of-image marker, ahead of the rest
            ' of the JPEG.
            Return New List(Of String) From {Convert.ToBase64String(jpeg.Take(2).Concat(segmento).Concat(comentario).Concat(jpeg.Skip(2)).ToArray())}
        End Using
    End Function

    ''' <summary>A PNG of the invoice's text in a tEXt chunk, after a large image chunk.</summary>
    Private Function Png(texto As String) As List(Of String)
        ' Each chunk is a four-byte big-endian length (BitConverter's little-endian bytes
        ' reversed), then the type, the data and four zero bytes in the CRC's place.
        Dim trozo = Function(tipo As String, dato As Byte()) BitConverter.GetBytes(dato.Length).Reverse().Concat(Text.Encoding.ASCII.GetBytes(tipo)).Concat(dato).Concat(New Byte(3) {})
        ' After the signature comes a 5000-byte IDAT chunk of zeros, so the tEXt chunk carrying
        ' the invoice starts more than 5000 bytes in.
        Dim bytes = New Byte() {&H89, &H50, &H4E, &H47, 13, 10, 26, 10}.Concat(trozo("IDAT", New Byte(4999) {})).Concat(trozo("tEXt", Text.Encoding.ASCII.GetBytes("Comment" & ChrW(0) & texto)))
        Return New List(Of String) From {Convert.ToBase64String(bytes.ToArray())}
    End Function

    Private Sub AssertFactura(fc As fc_compra_json)
        ' Dates come back as year-month-day, converted from the day/month/year printed in FACTURA.
        Assert.Equal({"0651-00061778", "A", "2024-03-05", "2024-04-04"}, {fc.nro_factura, fc.tipo, fc.fecha, fc.vencimiento})
        Assert.Equal(18240D, CDec(fc.total))
        Assert.Equal({"Y1", "A1"}, fc.lineas.Select(Function(l) l.codigo))
        Dim azucar = fc.lineas(1)
        Assert.Equal({4D, 900D, 10D, 21D, 3240D}, {azucar.vCantDecimal, azucar.vImporteDec, azucar.vBonificacionDec, CDec(azucar.iva), azucar.vSubtotalDec})
    End Sub

    <Fact>
    Public Sub CartIsRecommendedFromThePurchaseHistory()
        Dim historico = "[{""fecha"":""2024-05-02"",""productos"":[{""codigo"":""Y1"",""descripcion"":""Yerba 1kg"",""cantidad"":2},{""codigo"":""A1"",""descripcion"":""Azucar"",""cantidad"":1}]}," &
                        "{""fecha"":""2024-05-16"",""productos"":[{""codigo"":""Y1"",""descripcion"":""Yerba 1kg"",""cantidad"":4},{""codigo"":""G1"",""descripcion"":""Galletitas"",""cantidad"":3}]}]"
        ' This client reads its key from the OPENAI_API_KEY environment variable, not from the
        ' parameter; clearing it below makes the call throw Unauthorized.
        Environment.SetEnvironmentVariable("OPENAI_API_KEY", "sk-prueba")
        Dim respuesta = JObject.Parse(New OpenAIClient().ObtenerCarritoRecomendadoRestSharp(historico))

        ' The message content is itself a JSON string, so it is parsed a second time.
        Dim carrito = JObject.Parse(CStr(respuesta("choices")(0)("message")("content")))("carrito")
        Assert.Equal("Y1", CStr(carrito.Single()("codigo")))
        ' 3 is the mean of the two Y1 purchases, (2 + 4) / 2, and the other products are left out
        ' of the expected cart.
        Assert.Equal(3, CInt(carrito.Single()("cantidad")))

        Environment.SetEnvironmentVariable("OPENAI_API_KEY", Nothing)
        Dim ex = Assert.Throws(Of Exception)(Function() New OpenAIClient().ObtenerCarritoRecomendadoRestSharp(historico))
        Assert.Contains("Unauthorized", ex.Message)
    End Sub

    <Fact>
    Public Sub InvoiceImageIsReadByOpenAIIntoAnFcCompraJson()
        Dim html = Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("<html><body><p>" & FACTURA.Replace(vbLf, "</p><p>") & "</p></body></html>"))
        For Each archivos In {Imagen(FACTURA), Png(FACTURA), New List(Of String) From {html}}
            Dim strError = "", strAdvertencia = ""
            Dim fc = api_openai.ExtraerFacturaCompra(archivos, proveedor, "21,10.5,27", "A,B,C", strError, strAdvertencia)

            Assert.Equal("", strError)
            Assert.Equal("", strAdvertencia)
            AssertFactura(fc)
        Next
    End Sub

    <Fact>
    Public Sub OpenAIKeyErrorsAndRefusalsComeBackInStrError()
        Dim strError = ""
        Assert.True(api_openai.EstaConfigurado)
        ' apiKey takes the place of the stored key, and the 401 text quotes it.
        Assert.Null(api_openai.ExtraerFacturaCompra(Imagen(FACTURA), proveedor, "21", "A", strError, apiKey:="clave-vieja"))
        Assert.Equal("OpenAI respondió 401: Incorrect API key provided: clave-vieja.", strError)

        ' A text without invoice data yields Nothing and a "not processed" error.
        Assert.Null(api_openai.ExtraerFacturaCompra(Imagen("Remito sin datos"), proveedor, "21", "A", strError))
        Assert.StartsWith("OpenAI no procesó el archivo:", strError)

        ' A value that fails decoding makes EstaConfigurado False, and extraction then reports a
        ' generic read error.
        parametro.SetValor("OPENAI API KEY", "ENC1:no-es-base64", "", 0, ClsEnumerados.Acceso.ADMIN, "API IA")
        Assert.False(api_openai.EstaConfigurado)
        Assert.Null(api_openai.ExtraerFacturaCompra(Imagen(FACTURA), proveedor, "21", "A", strError))
        Assert.StartsWith("Error al leer la factura con OpenAI:", strError)
    End Sub

    <Fact>
    Public Sub ConvertirKeepsDiscountsInThePriceAndWarnsOfMissingLines()
        Dim j = JObject.Parse("{""nro_factura"":""1-2"",""tipo"":""B"",""fecha"":"""",""vencimiento"":"""",""total_neto"":1200,""lineas"":[" &
            "{""codigo"":""P"",""descripcion"":""Con descuento"",""cantidad"":10,""precio_unitario"":90,""bonificacion"":10,""tipo_bonificacion"":""PORCENTAJE"",""iva"":21,""subtotal"":900}," &
            "{""codigo"":""R"",""descripcion"":""Redondeo"",""cantidad"":3,""precio_unitario"":33.33,""bonificacion"":0,""tipo_bonificacion"":""PORCENTAJE"",""iva"":21,""subtotal"":100}]}")
        Dim strAdvertencia = ""
        ' Line P: 10 × 90 = 900 is already its subtotal, so its 10% bonus counts as included and
        ' becomes 0. Line R: 3 × 33.33 = 99.99 against a subtotal of 100, so the price becomes 100
        ' / 3 = 33.3333. The lines sum to 1000 against a total_neto of 1200, hence the warning.
        Dim fc = api_openai.Convertir(j, strAdvertencia)

        Assert.Equal(0D, CDec(fc.lineas(0).bonificacion))
        Assert.Equal(33.3333D, CDec(fc.lineas(1).importe))
        Assert.StartsWith("La suma de las líneas", strAdvertencia)
    End Sub

    <Fact>
    Public Sub InvoiceIsReadByTheAIServiceWithEarlierInvoices()
        ' An earlier invoice from the supplier whose line price already includes its bonus, sent
        ' along as context.
        Dim anterior As New fc_compra_json With {.nro_factura = "0651-00061000", .lineas = New List(Of fc_compra_json.ln_fc_compra) From {
            New fc_compra_json.ln_fc_compra With {.codigo = "Y1", .importe = "1400", .bonificacion = "100", .npImporteIncluyeBonificacion = True}}}
        Dim strError = ""
        Dim json = api_ia.ExtractDataFromFcCompra(Imagen(FACTURA), proveedor, New List(Of fc_compra_json) From {anterior}, "21,10.5", "A,B", strError)

        Assert.Equal("", strError)
        AssertFactura(JsonConvert.DeserializeObject(Of fc_compra_json)(json))

        api_ia.ExtractDataFromFcCompra(Imagen(FACTURA), otro, strError:=strError)
        Assert.Equal("La factura es del CUIT 30712345678, no del proveedor Otro SA (CUIT 20111111112).", api_ia.ParseMensajeError(strError))
        ' A body that is not the expected JSON gives the generic message.
        Assert.Equal("Error inesperado. No se pudo procesar la respuesta del servidor.", api_ia.ParseMensajeError("<html>502</html>"))
    End Sub

    ''' <summary>
    ''' Polls up to ten times with no pause and returns Nothing if the job is still pending or
    ''' processing after that.
    ''' </summary>
    Private Function Esperar(jobId As String) As job_fc_compra_response
        For i = 1 To 10
            Dim job = JsonConvert.DeserializeObject(Of job_fc_compra_response)(api_ia.GetJobResult(jobId))
            If job.status <> "pending" AndAlso job.status <> "processing" Then Return job
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub SubmittedJobIsPolledToItsResult()
        Dim enviado = JsonConvert.DeserializeObject(Of job_fc_compra_response)(api_ia.SubmitJobExtractDataFromFcCompra(Imagen(FACTURA), proveedor))
        Assert.Equal("pending", enviado.status)

        Dim job = Esperar(enviado.job_id)
        Assert.Equal("completed", job.status)
        ' An auto-deleted job is gone once its result is read, so the next fetch reports it
        ' missing.
        Assert.True(job.auto_deleted)
        AssertFactura(job.result)

        Dim strError = ""
        api_ia.GetJobResult(enviado.job_id, strError)
        Assert.Equal($"No existe el trabajo {enviado.job_id}.", api_ia.ParseMensajeError(strError))
    End Sub

    <Fact>
    Public Sub UnreachableAIServiceIsReportedInStrError()
        ' The test expects nothing to answer on port 1, so every call fails to connect; Finally
        ' restores the URL.
        parametro.SetValor("URL_API_IA_ZENTANIX", "http://127.0.0.1:1", "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "API IA")
        Try
            Dim lectura = "", envio = "", resultado = ""
            api_ia.ExtractDataFromFcCompra(Imagen(FACTURA), proveedor, strError:=lectura)
            api_ia.SubmitJobExtractDataFromFcCompra(Imagen(FACTURA), proveedor, strError:=envio)
            api_ia.GetJobResult("1", resultado)
            ' All three calls report the failure through their ByRef string instead of throwing.
            Assert.All({lectura, envio, resultado}, Sub(e) Assert.StartsWith("Error de conexión", e))
        Finally
            parametro.SetValor("URL_API_IA_ZENTANIX", Db.Stubs & "/ia", "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "API IA")
        End Try
    End Sub

    <Fact>
    Public Sub JobOfAnotherSuppliersInvoiceFails()
        Dim enviado = JsonConvert.DeserializeObject(Of job_fc_compra_response)(api_ia.SubmitJobExtractDataFromFcCompra(Imagen(FACTURA), otro))

        Dim job = Esperar(enviado.job_id)
        ' The supplier mismatch that the direct call reports in strError comes back here as a
        ' failed job with no result.
        Assert.Equal("failed", job.status)
        Assert.Null(job.result)
        Assert.Contains("no del proveedor Otro SA", job.message)
    End Sub

    <Fact>
    Public Sub SuggestionsComeBackForTheFieldsAsked()
        Dim campos As New List(Of sugerencia_campos_request) From {
            New sugerencia_campos_request With {.nombre_campo = "razon_social", .descripcion_campo = "Proveedor"},
            New sugerencia_campos_request With {.nombre_campo = "cuit", .valor_campo = "30"},
            New sugerencia_campos_request With {.nombre_campo = "observaciones"}}
        Dim r = api_ia.GetSugerenciasCampos("Proveedor: Distribuidora Norte SRL, CUIT 30-71234567-8, entrega los martes", campos)

        Assert.True(r.success, r.message)
        ' observaciones has nothing in the text and gets no suggestion; the other two come back in
        ' the order they were asked.
        Assert.Equal({"razon_social=Distribuidora Norte SRL", "cuit=30-71234567-8"}, r.campos.Select(Function(c) c.nombre_campo & "=" & c.sugerencia_campo))

        Dim vacio = api_ia.GetSugerenciasCampos(" ", campos)
        Assert.Equal(400, vacio.status)
        Assert.False(vacio.success)
    End Sub

    <Fact>
    Public Sub OllamaRepliesAreJoined()
        Dim o As New ollama
        ' The expected reply is the prompt itself, as with the streamed parts below, whose texts
        ' join to give their prompt.
        Assert.Equal("Decime tres colores primarios", o.SendRequest("Decime tres colores primarios"))

        Dim crudo = New Net.WebClient().UploadString(Db.Stubs & "/ollama/api/generate", "{""model"":""llama3"",""prompt"":""hola mundo""}")
        ' crudo holds newline-separated JSON objects. The appended line that isn't JSON is
        ' skipped, which leaves three parts, with the last one marked done.
        Dim partes = JArray.Parse(o.ParseJsonResponses(crudo & "no es JSON" & vbLf))
        Assert.Equal({"hola", " mundo", ""}, partes.Select(Function(p) CStr(p("response"))))
        Assert.True(CBool(partes.Last()("done")))
    End Sub

End Class
