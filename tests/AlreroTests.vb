Imports System.Net
Imports modEntities
Imports modWebServices.Alrero
Imports Newtonsoft.Json.Linq

''' <summary>
''' Checks how ClsAlrero uploads a route sheet to the HTTP service named by the URL_API_ALRERO and
''' TOKEN_API_ALRERO parameters, and how it copies coordinates recorded there back onto client
''' branches. The constructor empties the tables and sets both parameters. NuevaHojaRuta builds a
''' sheet with one delivery to each of two branches of one client. Each test runs the library call
''' through Dialogos.Responder to collect the titles of the boxes it shows. It then reads the
''' outcome from the service through Servicio and from the SUBIDO_ALRERO row in adicional.
''' </summary>
<Collection("db")>
Public Class AlreroTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own six-digit sheet code.
    ''' The constructor empties only database tables, and the service is queried by this code.
    ''' </summary>
    Private ReadOnly nro As Integer = New Random().Next(100000, 999999)

    Public Sub New()
        Db.Limpiar("parametro", "adicional", "hoja_ruta", "hoja_ruta_comprobante", "cliente", "cliente_sucursal", "telefono")
        ' Servicio sends this same token, so it reads what the library uploads; the refusal test
        ' later switches the library to another token.
        Configurar("clave-alrero-prueba")
    End Sub

    Private Sub Configurar(token As String)
        parametro.SetValor("URL_API_ALRERO", Db.Stubs & "/alrero", "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "ALRERO")
        parametro.SetValor("TOKEN_API_ALRERO", token, "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "ALRERO")
    End Sub

    Private Function Servicio(ruta As String) As JToken
        Using wc As New WebClient
            wc.Headers("Authorization") = "Bearer clave-alrero-prueba"
            ' Paths under /prueba go out as a POST with an empty body and every other path as a
            ' GET; either reply is parsed as JSON.
            Return JToken.Parse(If(ruta.StartsWith("/prueba"), wc.UploadString(Db.Stubs & "/alrero" & ruta, ""), wc.DownloadString(Db.Stubs & "/alrero" & ruta)))
        End Using
    End Function

    ''' <summary>A sheet with a delivery to each of two branches of a client; returns its id.</summary>
    Private Function NuevaHojaRuta() As Integer
        ' The insert has no result set, so ExecuteScalar returns the SELECT's value, the new id.
        Dim cli = CInt(Db.Valor("INSERT INTO cliente (entidad_id) VALUES (70); SELECT LAST_INSERT_ID()"))
        Db.Valor("INSERT INTO telefono (entidad_id, cod_area, numero) VALUES (70, '381', '4556677'), (70, '381', '1111111')")
        Dim hr = CInt(Db.Valor("INSERT INTO hoja_ruta (nro, fechahora) VALUES (@p0, '2024-05-06 08:30:00'); SELECT LAST_INSERT_ID()", nro))
        ' Both branches share name and coordinates and differ only in address. Insertion order
        ' gives their points the sort values 1 and 2 and sets the order of lstHojaRutaComprobante
        ' used by later tests.
        For Each direccion In {"San Martin 120", "Laprida 455"}
            Dim cs = Db.Valor("INSERT INTO cliente_sucursal (cliente_id, nombre, direccion, latitud, longitud) VALUES (@p0, 'Almacen Norte', @p1, -26.8241, -65.2226); SELECT LAST_INSERT_ID()", cli, direccion)
            Db.Valor("INSERT INTO hoja_ruta_comprobante (hoja_ruta_id, cliente_sucursal_id) VALUES (@p0, @p1)", hr, cs)
        Next
        Return hr
    End Function

    ''' <summary>
    ''' Returns Nothing when the mark row is missing, which the refusal test asserts.
    ''' </summary>
    Private Function Subido(id As Integer) As Object
        Return Db.Valor("SELECT valor FROM adicional WHERE tabla = 'hoja_ruta' AND registro_id = @p0 AND clave = 'SUBIDO_ALRERO'", id)
    End Function

    <Fact>
    Public Sub RouteSheetIsSentOnceAndMarkedAndASecondSendIsRefused()
        Dim id = NuevaHojaRuta()

        Assert.Equal({""}, Dialogos.Responder(Sub() ClsAlrero.SubirHojaRutaAlrero(New hoja_ruta With {.id = id, .nro = nro, .fechahora = #2024-05-06 08:30#})))
        Assert.Equal("SI", Subido(id))
        ' Single fails unless the service holds exactly one sheet with this code.
        Dim hoja = Servicio("/api/route-sheets?code=" & nro).Single
        Assert.Equal("2024-05-06 08:30:00", CStr(hoja("date")))
        Assert.Equal({"1", "2"}, hoja("points").Select(Function(p) CStr(p("sort"))))
        Assert.Equal("3814556677", CStr(hoja("points")(0)("additional")("TELEPHONE")))
        Assert.Equal("Laprida 455", CStr(hoja("points")(1)("additional")("ADDRESS")))

        ' The same id sent again shows one box titled Atencion, and the service still holds a
        ' single sheet for the code.
        Assert.Equal({"Atencion"}, Dialogos.Responder(Sub() ClsAlrero.SubirHojaRutaAlrero(New hoja_ruta With {.id = id, .nro = nro})))
        Assert.Single(Servicio("/api/route-sheets?code=" & nro))
    End Sub

    <Fact>
    Public Sub RefusedOrUnauthorisedSendLeavesTheSheetUnmarked()
        Dim id = NuevaHojaRuta()
        Dim ocupado = New hoja_ruta With {.id = id, .nro = nro}
        Dialogos.Responder(Sub() ClsAlrero.SubirHojaRutaAlrero(ocupado))
        ' With the mark removed, the refusal checked below cannot come from it.
        Db.Valor("DELETE FROM adicional")

        Assert.Equal({"Atencion"}, Dialogos.Responder(Sub() ClsAlrero.SubirHojaRutaAlrero(New hoja_ruta With {.id = id, .nro = nro})))
        Assert.Null(Subido(id))
        Assert.Single(Servicio("/api/route-sheets?code=" & nro))

        ' The library now sends another token while Servicio keeps the original, so the last check
        ' reads with the original token.
        Configurar("otra-clave")
        Assert.Equal({"Atencion"}, Dialogos.Responder(Sub() ClsAlrero.SubirHojaRutaAlrero(New hoja_ruta With {.id = id, .nro = nro + 1})))
        Assert.Null(Subido(id))
        Assert.Empty(Servicio("/api/route-sheets?code=" & (nro + 1)))
    End Sub

    <Fact>
    Public Sub BranchTakesThePlaceOfItsPointOfInterest()
        Dim id = NuevaHojaRuta()
        Dialogos.Responder(Sub() ClsAlrero.SubirHojaRutaAlrero(New hoja_ruta With {.id = id, .nro = nro}))
        Dim cs = New hoja_ruta With {.id = id}.lstHojaRutaComprobante(0).Cliente_sucursal
        ' Records a visit for the point whose code is the branch id, at coordinates other than the
        ' stored ones.
        Servicio($"/prueba/visita?code={cs.id}&lat=-26.8300&lng=-65.2100")

        ClsAlrero.ActualizarPunto(cs)

        Assert.Equal(-26.83, CDbl(Db.Valor("SELECT latitud FROM cliente_sucursal WHERE id = @p0", cs.id)))
        Assert.Equal(-65.21, CDbl(Db.Valor("SELECT longitud FROM cliente_sucursal WHERE id = @p0", cs.id)))
        ' Only the coordinates are taken; the address stays as inserted.
        Assert.Equal("San Martin 120", CStr(Db.Valor("SELECT direccion FROM cliente_sucursal WHERE id = @p0", cs.id)))
    End Sub

    <Fact>
    Public Sub EveryBranchOfTheClientTakesItsPointOfInterest()
        Dim id = NuevaHojaRuta()
        Dialogos.Responder(Sub() ClsAlrero.SubirHojaRutaAlrero(New hoja_ruta With {.id = id, .nro = nro}))
        Dim lst = New hoja_ruta With {.id = id}.lstHojaRutaComprobante
        Servicio($"/prueba/visita?code={lst(0).Cliente_sucursal.id}&lat=-26.83&lng=-65.21")
        Servicio($"/prueba/visita?code={lst(1).Cliente_sucursal.id}&lat=-26.84&lng=-65.2")

        ' Given one branch, every branch of its client is updated. The constructor emptied the
        ' table, so the concatenation holds just these two rows, ordered by id.
        ClsAlrero.ActualizarPuntos(lst(0).Cliente_sucursal)

        Assert.Equal("-26.83 -65.21,-26.84 -65.2", CStr(Db.Valor("SELECT GROUP_CONCAT(latitud, ' ', longitud ORDER BY id) FROM cliente_sucursal")))
    End Sub

End Class
