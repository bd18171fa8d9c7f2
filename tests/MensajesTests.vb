Imports System.Windows.Forms
Imports modEntities
Imports modWebServices
Imports modWebServices.SlackApi

''' <summary>
''' Tests in this collection share one database and reset only the tables each one uses, which is
''' why most of them clear tables with Db.Limpiar before inserting rows.
''' </summary>
<Collection("db")>
Public Class MensajesTests

    ''' <summary>A call of the test itself to a stand-in (not one the library makes).</summary>
    Private Shared Function Stub(ruta As String) As String
        ' Posts an empty body to the route under Db.Stubs and returns the reply text. The tests
        ' use it to create server-side events, such as a reply, an incoming message or a token
        ' registration, which the code under test then reads back.
        Using wc As New Net.WebClient
            Return wc.UploadString(Db.Stubs & ruta, "")
        End Using
    End Function

    Private Shared Function Param(nombre As String, valor As String) As String
        ' Saves the value as an administrator-level parametro with empty extra fields. It returns
        ' the value so callers can keep it, as the port and Slack token tests do.
        parametro.SetValor(nombre, valor, "", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "")
        Return valor
    End Function

    ''' <summary>A new account on the SMS gateway's stand-in, so that its balance and lists start empty.</summary>
    Private Shared Function NuevaCuentaSms() As ClsMensajes
        ' Clearing parametro first drops settings left by earlier tests. The user name gets a
        ' 32-hex-digit GUID suffix, so every call opens a new account whose balance and sent list
        ' carry nothing over.
        Db.Limpiar("parametro")
        Param("SMS_USUARIO", "cuenta" & Guid.NewGuid.ToString("N"))
        Param("SMS_URL", Db.Stubs & "/smsmasivos/")
        ' Built only after both settings are saved, so whatever ClsMensajes reads from parametro
        ' already points at the fresh account.
        Return New ClsMensajes
    End Function

    <Fact>
    Public Sub SmsSentShowsInTheSentListAndLowersTheBalance()
        Dim m = NuevaCuentaSms()
        ' The balance is read before sending so the check is relative: a starting balance of 50
        ' must read 49 afterwards.
        Dim saldo = CInt(m.ConsutlarSaldoSMS())
        Dim texto = m.TextoMensajeOrdenTrabajoIngresada(New orden With {.nro_orden = "1234"})

        ' The number is given with parentheses, a space and a hyphen. The sent list below shows it
        ' as the ten digits 1145551234, so the formatting is stripped before sending.
        Assert.Equal("OK", m.EnviarMensaje("(11) 4555-1234", texto, "OT-1234"))

        Assert.Equal(saldo - 1, CInt(m.ConsutlarSaldoSMS()))
        ' EndsWith is used because the leading ;-separated fields of the sent line are not fixed.
        ' The tail holds the digits, the internal id and the full text built for order 1234.
        Assert.EndsWith(";1145551234;OT-1234;NORTARIO le informa que la OT N° 1234 ha sido ingresada correctamente.", m.ConsultarSMSENviados())
        ' "(011) 4555-1234" strips to eleven digits and is refused with an exception. Only the
        ' message is checked, and the unchanged balance afterwards shows a refused number costs
        ' nothing.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() m.EnviarMensaje("(011) 4555-1234", texto))
        Assert.Equal("Nro. de Teléfono inválido", ex.Message)
        Assert.Equal(saldo - 1, CInt(m.ConsutlarSaldoSMS()))
    End Sub

    <Fact>
    Public Sub ReplyIsReadBackByItsInternalId()
        Dim m = NuevaCuentaSms()
        ' Two sends with different internal ids let the read below show that replies are matched
        ' to their id rather than returned for every message.
        m.EnviarMensaje("1145551234", "Su vehiculo esta listo, si recibio responda OK", "OT-1")
        m.EnviarMensaje("3515550000", "Su vehiculo esta listo, si recibio responda OK", "OT-2")

        Stub("/smsmasivos/responder?idinterno=OT-1&texto=OK")

        ' A reply comes back as "number text" plus CrLf. OT-2 got no reply, so its read gives an
        ' empty string.
        Assert.Equal("1145551234 OK" & vbCrLf, m.RecibirMensajes("OT-1"))
        Assert.Equal("", m.RecibirMensajes("OT-2"))
    End Sub

    <Fact>
    Public Sub MessageTextsNameTheirSubjectAndFitOneSms()
        Db.Limpiar("parametro")
        ' With parametro cleared the texts fall back to defaults. The vehicle text keeps a fixed
        ' sender while the equipment text opens with this session branch name, so the two subjects
        ' build their wording differently.
        ClsVariablesSesion.Instancia.Sucursal.nombre = "Taller Centro"
        Dim m As New ClsMensajes

        Assert.Equal("Nortario informa que es necesaria una revision de su vehiculo AB123CD. Lo invitamos a acercarse a una de nuestras sucursales.",
                     m.TextoMensajeProximoServicio(New vehiculo With {.chapa = "AB123CD"}))
        Assert.StartsWith("Taller Centro informa que es necesaria una revision de su equipo Compresor.", m.TextoMensajeProximoServicio(New equipo With {.descripcion = "Compresor"}))
        ' A 100-character plate would push the message past one SMS. The length of exactly 160
        ' shows the text is held to that limit rather than refused.
        Assert.Equal(160, m.TextoMensajeOrdenTrabajoSupervisada(New vehiculo With {.chapa = New String("X"c, 100)}).Length)
    End Sub

    ''' <summary>A client of the entity with that phone, at one address; returns the address id.</summary>
    Private Shared Function ClienteConTelefono(codArea As String, numero As String) As Integer
        ' Each call inserts its own entidad, so repeated calls give separate clients.
        ' LAST_INSERT_ID in the same batch returns the row just inserted.
        Dim entidad_id = CInt(Db.Valor("INSERT INTO entidad (apellido, nombre) VALUES ('Perez', 'Ana'); SELECT LAST_INSERT_ID()"))
        ' An empty number skips the telefono row, giving a client with no phone.
        If numero <> "" Then Db.Valor("INSERT INTO telefono (entidad_id, cod_area, numero, tipo) VALUES (@p0, @p1, @p2, 'MOVIL')", entidad_id, codArea, numero)
        Dim cliente_id = CInt(Db.Valor("INSERT INTO cliente (entidad_id) VALUES (@p0); SELECT LAST_INSERT_ID()", entidad_id))
        ' Returns the cliente_sucursal id, because route-sheet rows point at that table rather
        ' than at cliente.
        Return CInt(Db.Valor("INSERT INTO cliente_sucursal (cliente_id) VALUES (@p0); SELECT LAST_INSERT_ID()", cliente_id))
    End Function

    <Fact>
    Public Sub RouteSheetSmsGoesToEachStopsPhone()
        Db.Limpiar("parametro", "entidad", "telefono", "cliente", "cliente_sucursal", "hoja_ruta", "hoja_ruta_comprobante")
        ' A random port from 100 to 99999 keeps this run's sent list apart from others on the
        ' gateway. Param returns the text so it can be parsed for the query below.
        Dim puerto = Param("PUERTO SMS GW", New Random().Next(100, 100000).ToString)
        ' An empty column list inserts a row with every column at its default, which is enough for
        ' the sheet to be found by id.
        Dim hr = CInt(Db.Valor("INSERT INTO hoja_ruta () VALUES (); SELECT LAST_INSERT_ID()"))
        ' Three stops, the middle one with no phone, so the result shows stops without a number
        ' are skipped rather than failing the send.
        For Each suc In {ClienteConTelefono("11", "4555-1234"), ClienteConTelefono("", ""), ClienteConTelefono("351", "5550000")}
            Db.Valor("INSERT INTO hoja_ruta_comprobante (hoja_ruta_id, cliente_sucursal_id) VALUES (@p0, @p1)", hr, suc)
        Next

        ' Only the id is set, so the stops and their phones must be read from the database. Call
        ' lets VB invoke a method on a new instance without naming it.
        Call New sms_zentanix().EnviarSMSHojaRuta(New hoja_ruta With {.id = hr})

        ' Sent lines are split on LF, and empty entries are dropped so a trailing newline adds no
        ' line.
        Dim enviados = sms_zentanix.ConsultarMensajesEnviados(CInt(puerto), 100).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        ' Two lines for three stops, each with area code and number joined and the hyphen removed:
        ' "11" + "4555-1234" gives 1145551234. The part before the first ; is cut off because it
        ' is not fixed.
        Assert.Equal({"1145551234;Tu compra esta en camino. Zalritix SA", "3515550000;Tu compra esta en camino. Zalritix SA"},
                     enviados.Select(Function(l) l.Substring(l.IndexOf(";"c) + 1)).ToArray)
    End Sub

    <Fact>
    Public Sub OwnGatewayKeepsReceivedApartFromSentAndTestSends()
        ' A random port lets this test see only its own messages on the gateway.
        Dim puerto = New Random().Next(100, 100000)
        Assert.StartsWith("OK", sms_zentanix.EnviarMensaje("1145551234", "Su pedido salio", puerto, 7))
        ' The test send comes after the real send. If test sends were listed as sent, the tail
        ' checked below would end with 1145559999;Prueba instead.
        Assert.StartsWith("OK", sms_zentanix.EnviarTEST("1145559999", "Prueba", puerto, 7))
        ' The incoming message carries the same port and client code, so it lands in this test's
        ' received list.
        Stub($"/smsgw/recibir?numero=1145551234&mensaje=Gracias&puerto={puerto}&cod_cli=7")

        Assert.EndsWith(";1145551234;Gracias", sms_zentanix.ConsultarMensajesRecibidos(puerto, 7))
        Assert.EndsWith(";1145551234;Su pedido salio", sms_zentanix.ConsultarMensajesEnviados(puerto, 7))
        ' "4555-1234" strips to eight digits and is refused.
        Assert.Equal("Nro. de Teléfono inválido", Assert.ThrowsAny(Of Exception)(Function() sms_zentanix.EnviarMensaje("4555-1234", "x", puerto, 7)).Message)
    End Sub

    ''' <summary>Clicks a cell of the grid, as the mouse does.</summary>
    Private Shared Sub Clic(dgv As DataGridView, fila As Integer, columna As String)
        ' The cell is made current first, as a real click would leave it, before the click
        ' handlers run.
        dgv.CurrentCell = dgv.Rows(fila).Cells(columna)
        ' OnCellClick is protected, so it is reached by reflection with NonPublic and Instance.
        ' Invoking it raises CellClick exactly as the mouse would.
        GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(dgv, {New DataGridViewCellEventArgs(dgv.Columns(columna).Index, fila)})
    End Sub

    <Fact>
    Public Sub PhoneDialogReturnsTheChosenPhonesAndAddsANewOne()
        Db.Limpiar("parametro", "entidad", "telefono", "adicional")
        Dim ent As New entidad With {.id = 5, .apellido = "Perez", .nombre = "Ana"}
        ' The session connection is used to insert the phones so they get ids before the form
        ' opens.
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim telefonos As New List(Of telefono) From {
            New telefono With {.entidad_id = 5, .cod_area = "11", .numero = "4555-1234", .tipo = "MOVIL", .vAdicPredeterminado = True},
            New telefono With {.entidad_id = 5, .cod_area = "351", .numero = "555 0000", .tipo = "FIJO"}}
        telefonos.ForEach(Sub(t) t.Insert(conn, Nothing))
        ' Lists each phone as area code plus number, type and the defecto_mensaje value, ordered
        ' by id. This lets all defaults be compared as one string, and IFNULL turns a missing
        ' adicional into an empty field.
        Dim defectos = "SELECT GROUP_CONCAT(CONCAT(t.cod_area, t.numero, ':', t.tipo, ':', IFNULL(a.valor, '')) ORDER BY t.id) FROM telefono t " &
                       "LEFT JOIN adicional a ON a.tabla = 'telefono' AND a.registro_id = t.id AND a.clave = 'defecto_mensaje'"

        Using frm As New FrmTelefonoSeleccion(telefonos, ent)
            frm.Show()
            Application.DoEvents()
            Assert.Equal("Perez Ana", Buscar(Of Label)(frm, "lblClienteValor").Text)
            ' Row 1 is ticked here, while row 0 is already ticked by its default, which is why
            ' both numbers come back.
            Clic(frm.dgvTelefonos, 1, "colSeleccionEnviar")
            Buscar(Of Button)(frm, "btnAceptar").PerformClick()
            Assert.Equal(DialogResult.OK, frm.DialogResult)
            ' Chosen numbers come back as digits only: "351" + "555 0000" gives 3515550000.
            Assert.Equal({"1145551234", "3515550000"}, CType(frm.Tag, List(Of String)))
            frm.Close()
        End Using

        Using frm As New FrmTelefonoSeleccion(telefonos, ent)
            frm.Show()
            Application.DoEvents()
            Buscar(Of TextBox)(frm, "txtNuevoCodArea").Text = "261"
            Buscar(Of TextBox)(frm, "txtNuevoNro").Text = "4123456"
            Buscar(Of Button)(frm, "btnAceptar").PerformClick()
            ' A new form starts again from defaults, so only the default phone and the typed new
            ' number are returned.
            Assert.Equal({"1145551234", "2614123456"}, CType(frm.Tag, List(Of String)))
            frm.Close()
        End Using
        ' The typed number was saved as a new telefono of type OTRO and marked as default (1). The
        ' first phone keeps the 1 from its insert, and the second has none.
        Assert.Equal("114555-1234:MOVIL:1,351555 0000:FIJO:,2614123456:OTRO:1", Db.Valor(defectos))

        ' Marking the defaults: the clicks on Defecto? are saved.
        Using frm As New FrmTelefonoSeleccion(telefonos, ent, True)
            frm.Show()
            Application.DoEvents()
            Clic(frm.dgvTelefonos, 0, "colPredeterminadoMensaje")
            ' Each click flips a default: row 0 goes from 1 to 0 and row 1 gets 1, while the
            ' untouched third phone keeps its 1.
            Clic(frm.dgvTelefonos, 1, "colPredeterminadoMensaje")
            Buscar(Of Button)(frm, "btnAceptar").PerformClick()
            Assert.Empty(CType(frm.Tag, List(Of String)))
            frm.Close()
        End Using
        Assert.Equal("114555-1234:MOVIL:0,351555 0000:FIJO:1,2614123456:OTRO:1", Db.Valor(defectos))

        ' A ticked phone without 10 digits is refused, even with a new number typed.
        Dim corto As New telefono With {.entidad_id = 5, .cod_area = "11", .numero = "4555", .tipo = "FIJO"}
        ' Area code plus number give six digits, fewer than the ten required.
        corto.Insert(conn, Nothing)
        Using frm As New FrmTelefonoSeleccion(New List(Of telefono) From {corto}, ent)
            frm.Show()
            Application.DoEvents()
            Clic(frm.dgvTelefonos, 0, "colSeleccionEnviar")
            Buscar(Of TextBox)(frm, "txtNuevoCodArea").Text = "261"
            Buscar(Of TextBox)(frm, "txtNuevoNro").Text = "4123457"
            ' Responder runs the click and returns the titles of the message boxes it answered.
            Dim titulos = Responder(Sub() Buscar(Of Button)(frm, "btnAceptar").PerformClick())
            ' Tag stays Nothing: the typed valid number does not save the choice while a ticked
            ' phone is too short. Exactly one warning, titled "Mas Dígitos", is shown.
            Assert.Null(frm.Tag)
            Assert.Equal({"Mas Dígitos"}, titulos)
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SlackMessageAndFileReachSlackAndAWrongTokenFails()
        Db.Limpiar("parametro")
        Param("SLACK_URL_BASE", Db.Stubs & "/slack/")
        ' A random token and channel keep this test's history and files apart from other runs.
        Dim token = Param("SLACK_TOKEN", "xoxb-" & Guid.NewGuid.ToString("N"))
        Dim canal = Param("SLACK_CHANNEL_NAME", "errores-" & Guid.NewGuid.ToString("N"))
        ' Registering the token makes the server accept it. The unregistered token set at the end
        ' is refused.
        Stub("/slack/alta_token?token=" & token)
        Dim archivo = IO.Path.Combine(IO.Path.GetTempPath, "captura.png")
        ' Writes ten arbitrary bytes, which the files list must report as size 10.
        IO.File.WriteAllBytes(archivo, {137, 80, 78, 71, 13, 10, 26, 10, 0, 255})

        ' Neither call is given a URL, token or channel, so both read them from the parametro
        ' values set above.
        Assert.True(Slack.PostChatPostMessage())
        Assert.True(Slack.PostFileUpload("", archivo, "", Nothing))

        Using wc As New Net.WebClient
            wc.Headers.Add("Authorization", "Bearer " & token)
            ' History is read with the same bearer token, so it reaches the same channel the
            ' message was posted to.
            Dim historia = Newtonsoft.Json.Linq.JObject.Parse(wc.DownloadString(Db.Stubs & "/slack/conversations.history?channel=" & canal))
            Assert.StartsWith("Error en Sistema:", CStr(historia("messages")(0)("text")))
            Assert.StartsWith("Version:", CStr(historia("messages")(0)("attachments")(0)("text")))
            wc.Headers("Authorization") = "Bearer " & token
            Dim archivos = Newtonsoft.Json.Linq.JObject.Parse(wc.DownloadString(Db.Stubs & "/slack/files.list?channel=" & canal))
            Assert.Equal("captura.png", CStr(archivos("files")(0)("name")))
            Assert.Equal(10, CInt(archivos("files")(0)("size")))
        End Using

        ' A token the server does not know makes both calls return False rather than throw.
        Param("SLACK_TOKEN", "xoxb-revocado")
        Assert.False(Slack.PostChatPostMessage())
        Assert.False(Slack.PostFileUpload("", archivo, "", Nothing))
    End Sub

End Class
