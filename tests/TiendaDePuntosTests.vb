Imports System.Net
Imports modEntities
Imports modWebServices
Imports Newtonsoft.Json.Linq

<Collection("db")>
Public Class TiendaDePuntosTests

    ''' <summary>
    ''' The tests send this key in the x-api-key header when they create redemptions directly, and
    ''' Configurar stores the same value as the store's token.
    ''' </summary>
    Private Const CLAVE As String = "clave-tienda-prueba"

    ''' <summary>
    ''' Each test starts from this parameter setup, so a test that changes the key, as the first one
    ''' does, cannot affect the next.
    ''' </summary>
    Public Sub New()
        Db.Limpiar("parametro")
        Configurar(CLAVE)
    End Sub

    Private Sub Configurar(clave As String)
        parametro.SetValor("URL_API_TIEDA_DE_PUNTOS", Db.Stubs & "/tienda", "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "TIENDA DE PUNTOS")
        parametro.SetValor("TOKEN_TIENDA_DE_PUNTOS", clave, "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "TIENDA DE PUNTOS")
    End Sub

    Private Function NuevoEmail() As String
        ' Ten hex characters of a fresh GUID give each call an account the store has not seen,
        ' which the unknown-account check relies on.
        Return Guid.NewGuid.ToString("N").Substring(0, 10) & "@clientes.example"
    End Function

    <Fact>
    Public Sub PointsAddedAndTakenShowInTheClientsBalance()
        Dim api As New api_tienda_de_puntos
        Dim email = NuevoEmail()
        Dim strError = ""

        Assert.True(api.SumarPuntos(120.75D, email, "FC-A-0001-00000010", "Compra", "", strError), strError)
        Assert.True(api.QuitarPuntos(20D, email, "NC-A-0001-00000003", "Devolucion", "", strError), strError)
        ' The points read back as 100, not 100.75: 120.75 added less 20 taken loses the fraction.
        Assert.Equal(100, api.BuscarCliente(email).Client.Score)

        ' strError is overwritten on each call, and neither failed removal below changes the
        ' balance of 100.
        Assert.False(api.QuitarPuntos(500D, email, "NC-A-0001-00000004", "", "", strError))
        Assert.Contains("not enough points", strError)
        Assert.False(api.QuitarPuntos(5D, NuevoEmail(), "NC-A-0001-00000005", "", "", strError))
        Assert.StartsWith("No se encontró una cuenta registrada", strError)
        Assert.Equal(100, api.BuscarCliente(email).Client.Score)

        Configurar("otra-clave")
        ' This instance is built after the stored token changes to a value the server does not
        ' accept, so its lookup returns unsuccessful with the message Unauthorized instead of
        ' throwing.
        Dim rechazo = New api_tienda_de_puntos().BuscarCliente(email)
        Assert.False(rechazo.Success)
        Assert.Equal("Unauthorized", rechazo.Message)
    End Sub

    <Fact>
    Public Sub AssignedAmountKeepsItsDecimalsUnderACommaCulture()
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' es-AR writes decimals with a comma, so this checks that 120.75 survives the request
            ' and ObtenerAmountComoDecimal unchanged.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-AR")
            Dim api As New api_tienda_de_puntos
            Dim respuesta = api.AsignacionDirectaPuntos(api.GetRequestAsigancionDirectaPuntos("integration-add", 120.75D, NuevoEmail(), "FC-A-0001-00000012"))
            Assert.True(respuesta.Success, respuesta.Message)
            Assert.Equal(120.75D, respuesta.Data.Points.ObtenerAmountComoDecimal())
        Finally
            ' The culture is restored in Finally, so a failed assertion does not leave the
            ' thread's culture changed for later tests.
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
    End Sub

    <Fact>
    Public Sub RedemptionCodeValidatesOnce()
        Dim api As New api_tienda_de_puntos
        Dim email = NuevoEmail()
        Assert.True(api.SumarPuntos(300D, email, "FC-A-0001-00000011"))
        Dim canje As JObject
        Using wc As New WebClient
            wc.Headers("x-api-key") = CLAVE
            ' The redemption is created straight through the server's test route. The JSON is
            ' built by concatenation, which works because NuevoEmail yields only hex characters
            ' and a fixed domain.
            canje = JObject.Parse(wc.UploadString(Db.Stubs & "/tienda/prueba/canje", "{""email"": """ & email & """, ""points"": 250, ""product"": ""Taza""}"))
        End Using

        ' Searching from yesterday includes today's redemption.
        Dim listado = api.ObtenerCanjeById(CInt(canje("id")), Today.AddDays(-1))
        Assert.True(listado.Success, listado.Message)
        Assert.True(listado.Data.Single.IsActive)

        Dim primera = api.ValidarCanje(CStr(canje("code")))
        Assert.True(primera.Success, primera.Message)
        Assert.Equal(250, primera.Canje.Points)
        ' A second validation of the same code is refused with status 409, and the redemption
        ' turns inactive. The balance is 300 less the 250 redeemed, 50.
        Dim segunda = api.ValidarCanje(CStr(canje("code")))
        Assert.False(segunda.Success)
        Assert.Equal(409, segunda.Status)
        Assert.False(api.ObtenerCanjeById(CInt(canje("id")), Today).Data.Single.IsActive)
        Assert.Equal(50, api.BuscarCliente(email).Client.Score)
    End Sub

    <Fact>
    Public Sub OldestRedemptionBeyondTheFirstPageIsFound()
        Dim api As New api_tienda_de_puntos
        Dim email = NuevoEmail()
        Assert.True(api.SumarPuntos(160D, email, "FC-A-0001-00000013"))
        Dim ids As New List(Of Integer)
        Using wc As New WebClient
            For i = 1 To 16
                wc.Headers("x-api-key") = CLAVE
                ' Sixteen redemptions of 10 points use up all 160 points added above, and then the
                ' oldest id is looked up.
                ids.Add(CInt(JObject.Parse(wc.UploadString(Db.Stubs & "/tienda/prueba/canje", "{""email"": """ & email & """, ""points"": 10, ""product"": ""Taza""}"))("id")))
            Next
        End Using

        Dim listado = api.ObtenerCanjeById(ids.First, Today.AddDays(-1))
        Assert.True(listado.Success, listado.Message)
        Assert.Equal(ids.First, CInt(listado.Data.Single.Id))
    End Sub

    <Fact>
    Public Sub QrCodeIsCreatedThenActivatedAndAStoreRefusalThrows()
        Dim api As New api_tienda_de_puntos

        Dim qr = api.CrearQR("Compra mostrador", 40D)
        Assert.Equal("pending", qr.Status)
        Assert.True(api.AsignarPuntosQRActivo(qr.Id, 45D))
        Assert.True(api.EnviarPuntosViaEmail(NuevoEmail(), 10D))

        ' Store refusals come out as exceptions whose InnerException holds the detail: an
        ' ApiException with the HTTP status for an unknown QR id, and an ArgumentException for
        ' sending zero points.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() api.AsignarPuntosQRActivo("999999", 45D))
        Assert.Equal(404, CType(ex.InnerException, tienda_de_puntos_json.ApiException).StatusCode)
        ex = Assert.ThrowsAny(Of Exception)(Function() api.EnviarPuntosViaEmail("sin-puntos@clientes.example", 0D))
        Assert.IsType(Of ArgumentException)(ex.InnerException)
    End Sub

End Class
