' Imports web store users as local users, entities, clients and client branches, and sends order
' status, reward-balance reversals, product data and a product feed file to the web store through
' the api_zalritix calls. ImportarClientesNuevos drives the client import: for each web user it
' opens a session transaction, picks a branch with ObtenerSucursalCliente, which may switch the
' session branch, and then ImportarCliente chains ObtenerCrearUsuarioWeb, CrearActualizarEntidad,
' ObtenerCrearCliente and ObtenerCrearClienteSucursal, all writing through the shared session
' connection and transaction. The order status methods push fixed status codes and throw when the
' API reports an error. Every progress line goes through EscribirLinea into shared buffers that
' later become log files or mail text. The time of the last client import is stored in a
' parameter, so each run fetches only users changed since then.
Option Strict Off

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports modEntities
Imports modFunciones
Imports System.IO


Namespace modWebServices
''' <summary>
''' Instance members hold only the order and user lists filled by BuscarOrders, CargarOrdersNuevas
''' and BuscarUsers. Nearly everything else is Shared and reads the connection, transaction, branch
''' and user from ClsVariablesSesion.Instancia, so callers must have that session set up first.
''' </summary>
Public Class ClsZalritix
    Inherits ClsMain
    Private _Order As ent_zalritix.order
    Private _lstOrder As List(Of ent_zalritix.order)
    Private _lstUsers As List(Of ent_zalritix.User)

    ''' <summary>
    ''' Lazy getter: reading Order never returns Nothing, because a missing value is replaced by a
    ''' new empty order on first read.
    ''' </summary>
    Public Property Order As ent_zalritix.order
        Get
            If _Order Is Nothing Then
                _Order = New ent_zalritix.order
            End If
            Return _Order
        End Get
        Set(value As ent_zalritix.order)
            _Order = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing here resets the list, and the next read creates a fresh empty one.
    ''' BuscarOrders relies on this to clear earlier results before adding new ones.
    ''' </summary>
    Public Property lstOrder As List(Of ent_zalritix.order)
        Get
            If _lstOrder Is Nothing Then
                _lstOrder = New List(Of ent_zalritix.order)
            End If
            Return _lstOrder
        End Get
        Set(value As List(Of ent_zalritix.order))
            _lstOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Same lazy pattern as lstOrder; BuscarUsers replaces the whole list with the API result.
    ''' </summary>
    Public Property lstUsers As List(Of ent_zalritix.User)
        Get
            If _lstUsers Is Nothing Then
                _lstUsers = New List(Of ent_zalritix.User)
            End If
            Return _lstUsers
        End Get
        Set(value As List(Of ent_zalritix.User))
            _lstUsers = value
        End Set
    End Property

    ''' <summary>
    ''' Both buffers collect every line passed to EscribirLinea. strMensajes is cleared when
    ''' ImportarClientesNuevos starts and is written out as the import log at its end and by
    ''' GuardarLogPagos.
    ''' </summary>
    Protected Shared strMjeLocal As String = ""
    Protected Shared strMensajes As String
    ''' <summary>
    ''' Points the session at another branch before client rows are written for it. The order
    ''' matters: the branch is set first, then the session user is reloaded from the configured user
    ''' id, and the company is taken from the branch, so later inserts pick up the new branch, for
    ''' example its locality in CrearActualizarEntidad.
    ''' </summary>
    Protected Shared Sub SetearVariablesSesion(suc As sucursal)
        ClsVariablesSesion.Instancia.Sucursal = suc
        ClsVariablesSesion.Instancia.Usuario.FillByUsuario(cfg_Configuracion.Param_USUARIO_ID_ZENTANIX, ClsVariablesSesion.Instancia.getConn)
        ClsVariablesSesion.Instancia.Empresa = suc.Empresa
    End Sub

    ''' <summary>
    ''' Every status message goes to three places: both shared buffers, each followed by a CRLF, and
    ''' the console.
    ''' </summary>
    Public Shared Sub EscribirLinea(ByVal strLinea As String)
        strMensajes &= strLinea & vbCrLf
        strMjeLocal &= strLinea & vbCrLf
        Console.WriteLine(strLinea)
    End Sub

    ''' <summary>
    ''' Set once per run by ImportarClientesNuevos from the continuous-import parameter. When True,
    ''' AvanzarConsola does not stop for a key press.
    ''' </summary>
    Private Shared ejecucionContinuaClientes As Boolean

    ''' <summary>
    ''' Pauses the console run after each client until a key is pressed, unless continuous import is
    ''' on. Without a console window, ReadKey would block or fail, so the parameter should stay at
    ''' "1" for unattended runs.
    ''' </summary>
    Private Shared Sub AvanzarConsola()
        If Not ejecucionContinuaClientes Then
            EscribirLinea("--------------------------------------------")
            EscribirLinea("---- Presione una tecla para continuar. ----")
            EscribirLinea("--------------------------------------------")

            Console.ReadKey()

            EscribirLinea("")
        End If
    End Sub

    '***************************************************************************************************************
    '***************************************************************************************************************
    '*************************************** FUNCIONES AUXILIARES **************************************************
    '***************************************************************************************************************
    '***************************************************************************************************************

    Public Shared Function EnviarMailAdministrador(strTexto As String, nombreCategoriaPlantilla As String) As Boolean
        ' The template chosen by category supplies the sending account, subject and base text; the
        ' admin addresses come from a parameter. strMensaje is only handed to CrearMail.
        Dim strMensaje As String = ""
        ' The parameter defaults to an empty string, so until an administrator fills in addresses
        ' no mail is sent and the function returns False.
        Dim mailAdmin As String = parametro.GetValor("DIRECCIONES PARA ENVIAR MAIL ADMINISTRADOR", "", "Direcciones de correo electronico, separadas por comas, de los Administradores para enviar mails en casos de errores, avisos, etc.", ClsEnumerados.Acceso.ADMINISTRADOR, "MAILS")
        If Not String.IsNullOrWhiteSpace(mailAdmin) Then
            ' Mando un e-Mail con el mensaje.
            Dim plantilla As salutacion = salutacion.getPlantilla(nombreCategoriaPlantilla)
            ' A template that is missing or has id 0 counts as not configured, and the function
            ' falls through to return False.
            If plantilla IsNot Nothing AndAlso plantilla.id > 0 Then
                With plantilla
                    Dim objMail = FuncUtiles.CrearMail(.Mail.v_email, .Mail.vUsuarioAdic, .Mail.vPasswordAdic, .Mail.vServidorSMTPAdic, .Mail.vPuertoAdic, .Mail.vDesdeNombreAdic, .Mail.vIsEnableSslAdic, strMensaje)
                    objMail.Asunto = plantilla.asunto

                    ' The body starts with "Conectado a: <DbDomain>", then two blank lines, then
                    ' the template message joined to strTexto by two CRLFs, with the whole tail
                    ' trimmed. An empty strTexto leaves only the template message.
                    Dim mensaje As String = String.Format("Conectado a: {0}{1}{2}{3}", ClsVariablesSesion.DbDomain, vbCrLf, vbCrLf, (.mensaje & vbCrLf & vbCrLf & strTexto).Trim)

                    Dim resultado = FuncUtiles.EnviarMail(objMail, mailAdmin, .asunto, mensaje, False)
                    If resultado Then
                        EscribirLinea("Se envio un mail al Administrador con el error.")
                    Else
                        EscribirLinea("(X) No se pudo enviar el mail al Administrador con el error.")
                    End If
                    ' The boolean from EnviarMail is returned as it is, after a console line
                    ' reports the outcome.
                    Return resultado
                End With
            End If
        End If
        ' Reached when no admin addresses are set or no usable template exists for the category.
        Return False
    End Function

    ''' <summary>
    ''' Same flow as EnviarMailAdministrador, but the body carries only the template text and the
    ''' process details travel as an attached file.
    ''' </summary>
    Public Shared Function EnviarMailAdministradorProcesosAutomaticos(nombreCategoriaPlantilla As String, mjeArch As String) As Boolean
        Dim strMensaje As String = ""
        Dim mailAdmin As String = parametro.GetValor("DIRECCIONES PARA ENVIAR MAIL ADMINISTRADOR", "", "Direcciones de correo electronico, separadas por comas, de los Administradores para enviar mails en casos de errores, avisos, etc.", ClsEnumerados.Acceso.ADMINISTRADOR, "MAILS")
        If Not String.IsNullOrWhiteSpace(mailAdmin) Then
            ' Mando un e-Mail con el mensaje.
            Dim plantilla As salutacion = salutacion.getPlantilla(nombreCategoriaPlantilla)
            If plantilla IsNot Nothing AndAlso plantilla.id > 0 Then
                With plantilla
                    Dim objMail = FuncUtiles.CrearMail(.Mail.v_email, .Mail.vUsuarioAdic, .Mail.vPasswordAdic, .Mail.vServidorSMTPAdic, .Mail.vPuertoAdic, .Mail.vDesdeNombreAdic, .Mail.vIsEnableSslAdic, strMensaje)
                    objMail.Asunto = plantilla.asunto
                    ' mjeArch is a file path: the Attachment constructor opens that file, so it
                    ' must exist before this call.
                    Dim archAdjunto As New System.Net.Mail.Attachment(mjeArch)
                    objMail.Adjuntos.Add(archAdjunto)

                    ' Unlike EnviarMailAdministrador, no caller text is appended; the attachment
                    ' holds the details.
                    Dim strMje As String = String.Format("Conectado a: {0}{1}{2}{3}", ClsVariablesSesion.DbDomain, vbCrLf, vbCrLf, (.mensaje & vbCrLf & vbCrLf).Trim)

                    Dim resultado = FuncUtiles.EnviarMail(objMail, mailAdmin, .asunto, strMje, False)
                    If resultado Then
                        EscribirLinea("Se envio un mail al Administrador con los detalles del Proceso.")
                    Else
                        EscribirLinea("(X) No se pudo enviar el mail al Administrador con los detalles del proceso.")
                    End If
                    Return resultado
                End With
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Finds or creates the local locality matching a web address, creating any missing province
    ''' and country on the way. Every insert uses the session transaction, so a rollback by the
    ''' caller removes them all.
    ''' </summary>
    Public Shared Function ObtenerCrearLocalidad(shippingAddress As ent_zalritix.Address) As localidad
        Dim loc As New localidad
        ' A missing districtId falls back to web id 1. The same id is stored on a newly created
        ' locality, so a later address with the same districtId finds it here.
        Dim vIdWebAdic As Integer = IIf(shippingAddress.districtId Is Nothing, 1, shippingAddress.districtId)

        Dim lstLoc = localidad.FillListbyIdWeb(vIdWebAdic, ClsVariablesSesion.Instancia.getConn)
        ' Lookup cascade: locality by web id, then province, then country. Only missing levels are
        ' created. Example: districtId 55 is unknown but stateOrProvinceId 3 exists, so only a new
        ' locality is inserted, under the first province with web id 3.
        If lstLoc.Count = 0 Then
            Dim lstProvincia = provincia.FillListbyIdWeb(IIf(shippingAddress.stateOrProvinceId Is Nothing, 1, shippingAddress.stateOrProvinceId), ClsVariablesSesion.Instancia.getConn)
            If lstProvincia.Count = 0 Then
                ' A missing countryId falls back to "AR", both for the lookup and for a country
                ' created here.
                Dim lstPais = pais.FillListbyIdWeb(CStr(IIf(shippingAddress.countryId Is Nothing, "AR", shippingAddress.countryId)), ClsVariablesSesion.Instancia.getConn)
                If lstPais.Count = 0 Then
                    Dim paisNuevo As New pais
                    With paisNuevo
                        .nombre = shippingAddress.countryName
                        .vIdWebAdic = If(shippingAddress.countryId, "AR")
                        .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                        EscribirLinea($"--- Se creó el país: {.nombre}.")
                    End With
                    ' The new country is added to the list so that lstPais.First below gives its
                    ' id to the new province.
                    lstPais.Add(paisNuevo)
                End If

                Dim nvaProv As New provincia
                With nvaProv
                    .pais_id = lstPais.First.id
                    .nombre = shippingAddress.stateOrProvinceName
                    .vIdWebAdic = If(shippingAddress.stateOrProvinceId, 1)
                    .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    EscribirLinea($"--- Se creó la provincia: {.nombre}.")
                End With
                ' As with the country, adding the new province lets lstProvincia.First supply
                ' provincia_id for the locality.
                lstProvincia.Add(nvaProv)
            End If

            With loc
                .provincia_id = lstProvincia.First.id
                .nombre = shippingAddress.districtName
                .vIdWebAdic = vIdWebAdic
                .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                EscribirLinea($"--- Se creó la localidad: {.nombre}.")
            End With

        Else
            ' Several localities can share a web id; the first one returned is used.
            loc = lstLoc.First
        End If

        Return loc
    End Function

    ''' <summary>
    ''' Returns elapsed whole seconds as a TimeSpan. When no end is given, the session clock is the
    ''' end. Example: start 10:00:00 and end 10:01:30 give DateDiff 90, so the result is 00:01:30.
    ''' </summary>
    Protected Shared Function CalcularDuracion(fhInicio As DateTime, Optional fhFin As DateTime = Nothing) As TimeSpan
        ' A Date parameter left at its default equals Nothing, which is what selects the session
        ' clock here.
        If fhFin = Nothing Then
            fhFin = ClsVariablesSesion.Instancia.FechaHora
        End If
        Dim difSegundos As Long = DateDiff(DateInterval.Second, fhInicio, fhFin)
        Return New TimeSpan(0, 0, CInt(difSegundos))
    End Function


    ''' <summary>
    ''' Maps web order status codes, as text, to whether that status carries a date: "60" and above
    ''' map to True, lower codes to False. A new dictionary is built on each read, so changes made
    ''' by callers are not kept.
    ''' </summary>
    Public Shared ReadOnly Property lstOrdenesEstadosUsanFecha As Dictionary(Of String, Boolean)
        Get
            Return New Dictionary(Of String, Boolean) From {
                            {"1", False},
                            {"10", False},
                            {"20", False},
                            {"30", False},
                            {"35", False},
                            {"40", False},
                            {"50", False},
                            {"60", True},
                            {"70", True},
                            {"80", True},
                            {"90", True},
                            {"100", True}
                        }
        End Get
    End Property

    ''' <summary>
    ''' The only allowed status changes: from "1" to "20" and from "1" to "80". Like the dictionary
    ''' above, it is rebuilt on every read.
    ''' </summary>
    Public Shared ReadOnly Property lstOrdenesTransicionEstados As List(Of FuncUtiles.datoCadena)
        Get
            Return New List(Of FuncUtiles.datoCadena) From {
                            New FuncUtiles.datoCadena("1", "20"),
                            New FuncUtiles.datoCadena("1", "80")
                        }
        End Get
    End Property
    ''' <summary>
    ''' Case-insensitive lookup in lstOrdenesTransicionEstados. Example: ("1", "80") returns True,
    ''' while ("20", "80") returns False because no pair starts at "20".
    ''' </summary>
    Public Shared Function OrdenTransicionPermitida(estadoInicial As String, estadoFinal As String) As Boolean
        Return lstOrdenesTransicionEstados.Exists(Function(x) x.id.ToUpper = estadoInicial.ToUpper AndAlso x.valor.ToUpper = estadoFinal.ToUpper)
    End Function

    ''' <summary>
    ''' Fills lstOrder with full orders: one list call for headers in the given status and date
    ''' range, then one getOrder call per header for its details.
    ''' </summary>
    Public Sub BuscarOrders(estadoId As Integer, desde As DateTime, hasta As DateTime)
        ' Clears earlier results; the lazy getter supplies a new empty list for the Add calls
        ' below.
        lstOrder = Nothing
        ' cantLimit is passed to getOrders as 0; its effect is decided by that call.
        Dim cantLimit As Integer = 0
        Dim lstOrderCab = api_zalritix.getOrders(estadoId, cantLimit, desde, hasta)
        ' One extra API call per header, so a large result set means as many round trips as there
        ' are orders.
        For Each ordCab In lstOrderCab
            '********************************************************
            '* Con los datos de la cabecera traigo el detalle
            '********************************************************
            Dim o = api_zalritix.getOrder(ordCab.Id.Value)
            lstOrder.Add(o)
        Next

    End Sub

    ''' <summary>
    ''' Shows a modal input dialog and returns what it leaves in Tag when the user confirms. Cancel
    ''' or close returns an empty reason.
    ''' </summary>
    Private Shared Function IngresarMotivo() As String
        Dim frm As New modFunciones.FrmIngresar("Indique el motivo.", "Motivo", "", "V"c, 0D, False, True)
        If frm.ShowDialog() = DialogResult.OK Then
            Return frm.Tag
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Pushes status code 20 for the order; 20 is one of the targets allowed from "1" in
    ''' lstOrdenesTransicionEstados. The reason is asked for only when solicitarMotivo is True,
    ''' otherwise it is sent empty.
    ''' </summary>
    Public Shared Sub CambiarEstadoOrderPagoPendiente(Ord As ent_zalritix.order, solicitarMotivo As Boolean)
        Dim estadoCodigo As Integer = 20
        Dim motivo As String = ""
        If solicitarMotivo Then motivo = IngresarMotivo()

        Dim mensajeError As String = ""
        api_zalritix.ChangeStatusOrder(Ord, estadoCodigo, motivo, mensajeError)
        ' Any non-empty error text after the call counts as failure. The exception carries a
        ' generic message, and the API detail is dropped.
        If Not String.IsNullOrWhiteSpace(mensajeError) Then
            Throw New Exception("No se pudo cambiar el estado de la venta Web.")
        End If
    End Sub

    ''' <summary>
    ''' Cancels the order on the web (code 80), then reverses the reward balance the order added or
    ''' used, then sends its products again so the web store shows current data.
    ''' </summary>
    Public Shared Sub CambiarEstadoOrderCancelada(Ord As ent_zalritix.order, solicitarMotivo As Boolean)
        Dim estadoCodigo As Integer = 80
        Dim motivo As String = ""
        If solicitarMotivo Then motivo = IngresarMotivo()

        Dim mensajeError As String = ""
        api_zalritix.ChangeStatusOrder(Ord, estadoCodigo, motivo, mensajeError)
        If Not String.IsNullOrWhiteSpace(mensajeError) Then
            Throw New Exception("No se pudo cambiar el estado de la venta Web.")
        End If
        ' The state change comes first. If it throws, no coins are moved and no products are
        ' re-sent.
        Dim dcTordatiasSumados As Decimal? = 0
        Dim dcTordatiasUsados As Decimal? = 0

        ' Reads, for this order, how much balance the order credited to the user and how much the
        ' user spent on it; both values can be null.
        Dim c = api_zalritix.getTordatiasOrderId(Ord.Id)

        dcTordatiasSumados = c.tordatiasUser.tordatiaSumados
        dcTordatiasUsados = c.tordatiasUser.tordatiaUsados

        ' Only a non-null, non-zero credited amount is reversed, by sending it negated. Example:
        ' 150 credited is sent as -150.
        If dcTordatiasSumados.HasValue AndAlso dcTordatiasSumados <> 0 Then

            Dim dcs As New ent_zalritix.tordatias
            dcs.userId = c.tordatiasUser.userId
            dcs.orderId = c.orderId
            dcs.yc = (-1) * dcTordatiasSumados.Value
            dcs.descripcion = $"POR CANCELACIÓN DE ORDER {Ord.Id}"
            dcs.habilitado = True
            api_zalritix.SendTordatiaUser(dcs, mensajeError)

        End If

        ' A spent amount is returned to the user as a positive movement whatever its sign.
        ' Example: -40 or 40 spent is sent as 40.
        If dcTordatiasUsados.HasValue AndAlso dcTordatiasUsados <> 0 Then

            Dim dcu As New ent_zalritix.tordatias
            dcu.userId = c.tordatiasUser.userId
            dcu.orderId = c.orderId
            dcu.yc = Math.Abs(dcTordatiasUsados.Value)
            dcu.descripcion = $"POR CANCELACIÓN DE ORDER {Ord.Id}"
            dcu.habilitado = True
            api_zalritix.SendTordatiaUser(dcu, mensajeError)

        End If

        ' Loads the local products matching the web product ids of the order items and sends them
        ' again.
        Dim lstProd = producto.FillListByWebIds((From i In Ord.orderItems Select i.productId).ToList, ClsVariablesSesion.Instancia.getConn, Nothing)
        ReenviarProductos(lstProd)
        ' This check runs after the products are sent, so products are sent even when a balance
        ' reversal failed. Only the message of the last SendTordatiaUser call is seen, since both
        ' calls write to the same variable.
        If Not String.IsNullOrWhiteSpace(mensajeError) Then
            Throw New Exception($"No se pudieron revertir los tordatias de la venta Web {Ord.Id}.{vbNewLine}Detalle: {mensajeError}")
        End If
    End Sub

    ''' <summary>
    ''' Sends products to the web store on a background task while a progress bar is shown, then
    ''' shows one summary message box.
    ''' </summary>
    Private Shared Sub ReenviarProductos(lstProd As List(Of producto))
        Dim frm = FuncUtiles.CargarBarraDeProgreso("Se están actualizando los datos en la web...")
        Dim mjeErr As String = ""
        Dim mje As String = ""
        Dim huboError As Boolean = False

        ' The work runs on a Task so the UI thread can keep pumping messages below. The captured
        ' mje, mjeErr and huboError are read only after the task finishes.
        Dim c = New Task(Sub()
                             api_zalritix.SendProducts(lstProd, mjeErr)
                             If String.IsNullOrWhiteSpace(mjeErr) Then
                                 mje = "Se enviaron correctamente todos los productos al sistema de Venta Web."
                             Else
                                 mje = "No se pudieron subir al sistema de Venta Web los datos de uno o varios productos. Detalle: " & vbCrLf & vbCrLf & mjeErr & vbCrLf & vbCrLf
                                 huboError = True
                             End If

                             ' Each child product with a parent also sends its parent, so a parent
                             ' shared by two children in the list is sent twice.
                             For Each p In lstProd
                                 If p.padre_producto_id > 0 Then
                                     mjeErr = ""
                                     api_zalritix.SendProduct(p.PadreProducto, mjeErr)
                                     If Not String.IsNullOrWhiteSpace(mjeErr) Then
                                         mje &= $"No se pudieron subir al sistema de Venta Web los datos del Producto Padre {p.PadreProducto.descripcion}. Detalle: " & vbCrLf & vbCrLf & mjeErr
                                         huboError = True
                                     End If
                                 End If
                             Next

                             ' Products with zero sale price or with no photo flagged as an image
                             ' are named in the summary, as they will not be visible on the web.
                             Dim lstSinFotoPrecio = lstProd.FindAll(Function(x) x.vPrecioVta = 0 OrElse Not x.vLstFotos.Exists(Function(y) y.vEsImagen))

                             Dim prods = String.Join(" | ", From i In lstSinFotoPrecio Select i.descripcion)
                             If lstSinFotoPrecio.Any Then
                                 mje &= $"Los siguientes productos no estarán visibles porque no poseen precio o imágenes: {prods}."
                             End If
                         End Sub)
        ' Busy-wait on the UI thread: DoEvents keeps the progress form responsive until the task
        ' reaches RanToCompletion.
        c.Start()
        While c.Status <> TaskStatus.RanToCompletion
            Application.DoEvents()
            If c.IsFaulted Then
                FuncUtiles.CerrarBarraDeProgreso(frm)
                ' A faulted task closes the progress bar first and then rethrows the task's
                ' AggregateException, with the real error as its inner exception.
                Throw c.Exception
            End If
        End While
        FuncUtiles.CerrarBarraDeProgreso(frm)

        If Not String.IsNullOrWhiteSpace(mje) Then
            ' Exclamation icon when any send reported an error, Information otherwise.
            Dim iMje As MessageBoxIcon = IIf(huboError, MessageBoxIcon.Exclamation, MessageBoxIcon.Information)
            MessageBox.Show($"{mje}.", "Atención", MessageBoxButtons.OK, iMje)
        End If
    End Sub

    ''' <summary>
    ''' Pushes status code 40 for the order, with the invoice number built from v_PrefijoTipoNro as
    ''' the reason.
    ''' </summary>
    Public Shared Sub CambiarEstadoOrderFacturada(Ord As ent_zalritix.order, f As factura)
        Dim estadoCodigo As Integer = 40
        Dim motivo As String = $"Factura Nro {f.v_PrefijoTipoNro}"

        Dim mensajeError As String = ""
        api_zalritix.ChangeStatusOrder(Ord, estadoCodigo, motivo, mensajeError)
        If Not String.IsNullOrWhiteSpace(mensajeError) Then
            Throw New Exception("No se pudo cambiar el estado de la venta Web.")
        End If
    End Sub

    ''' <summary>
    ''' Only for invoices whose "id_pago_web" extra field is "Mobbex": queries the payment
    ''' provider's operations endpoint for the web order reference, stores card data on the invoice,
    ''' and creates missing card payment rows.
    ''' </summary>
    Public Shared Sub ObtenerDatosMobbex(Fc As factura)
        Dim jsonMobbex As New Zalritix.MobbexOrderInfo
        If Fc.getAdicional("id_pago_web") IsNot Nothing AndAlso Fc.getAdicional("id_pago_web") = "Mobbex" Then
            EscribirLinea("Obtengo los datos de Mobbex para guardarlos")

            ' The base URL comes from application settings; the endpoint path, headers and query
            ' values are appended to it.
            Dim client = New RestSharp.RestClient(My.Settings.modWebServices_ClsZalritix_Mobbex)

            Dim request = New RestSharp.RestRequest("/p/entity/operations", RestSharp.Method.GET)
            request.AddHeader("x-api-key", "YOUR_MOBBEX_API_KEY")
            request.AddHeader("x-access-token", "YOUR_MOBBEX_ACCESS_TOKEN")

            ' The web order id saved on the invoice is the reference used to find its operations.
            Dim reference As String = Fc.getAdicional("id_web_order")

            ' Only page 0 with at most 20 operations is requested, so later operations of the same
            ' reference are not read.
            request.AddParameter("reference", reference)
            request.AddParameter("page", 0)
            request.AddParameter("limit", 20)

            Dim response = client.Execute(request)

            ' Statuses 200, 201 and 202 count as success; any other status only logs the status
            ' description.
            If response.StatusCode = Net.HttpStatusCode.OK Or response.StatusCode = Net.HttpStatusCode.Created Or response.StatusCode = Net.HttpStatusCode.Accepted Then
                jsonMobbex = JsonConvert.DeserializeObject(Of Zalritix.MobbexOrderInfo)(response.Content)

                ' Each returned operation overwrites the same extra fields, so with several
                ' operations the invoice keeps the last one's card data.
                For Each d In jsonMobbex.data.docs
                    Fc.setAdicional("card_number", d.card_number)
                    Fc.setAdicional("sourceName", d.sourceName)
                    Fc.setAdicional("JsonMobbexInfo", String.Empty)

                    ' The invoice update uses the session connection without the transaction, so
                    ' it is saved at once.
                    Fc.Update(ClsVariablesSesion.Instancia.getConn, Nothing)

                    For Each p In Fc.lst_Pago
                        ' A card row is created only for payments whose PagoTarjeta has id 0,
                        ' which keeps existing card rows from being inserted again.
                        If p.PagoTarjeta.id = 0 Then
                            ' The card brand is looked up by the first six digits of the card
                            ' number, as text.
                            Dim tarjeta = ClsEnumerados.Instancia.lstTarjetaBanco.Find(Function(x) x.codigo = Left(d.card_number, 6))

                            If tarjeta IsNot Nothing Then
                                p.PagoTarjeta.pago_id = p.id
                                p.PagoTarjeta.fecha = Fc.fecha
                                p.PagoTarjeta.vencimiento = Fc.vencimiento
                                p.PagoTarjeta.tarjeta_banco_id = tarjeta.id
                                p.PagoTarjeta.lote_id = 2
                                p.PagoTarjeta.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)

                            Else
                                ' When no card bank code matches the first six digits, the payment
                                ' keeps no card row and only this line is logged.
                                EscribirLinea($"No encontre el bin {d.card_number} de {d.sourceName}")
                            End If
                        End If
                    Next
                Next
            Else
                EscribirLinea($"Error en la solicitud a Mobbex: {response.StatusDescription}")

            End If

        End If

    End Sub

    ''' <summary>
    ''' Looks up the web order from the invoice's id_web, then pushes status code 60 with the
    ''' invoice number as the reason.
    ''' </summary>
    Public Shared Sub CambiarEstadoOrderDespachada(f As factura)
        Dim Ord As ent_zalritix.order = api_zalritix.getOrder(f.id_web)
        ' A missing order or one with Id 0 throws, so callers always get either a status change or
        ' an exception.
        If Ord IsNot Nothing AndAlso Ord.Id > 0 Then
            Dim estadoCodigo As Integer = 60
            Dim motivo As String = $"Factura Nro {f.v_PrefijoTipoNro}"

            Dim mensajeError As String = ""
            api_zalritix.ChangeStatusOrder(Ord, estadoCodigo, motivo, mensajeError)
            If Not String.IsNullOrWhiteSpace(mensajeError) Then
                Throw New Exception($"No se pudo cambiar el estado de la venta Web: Factura Nro {f.v_PrefijoTipoNro} Orden Id {Ord.Id}.{vbCrLf}Detalle: {mensajeError}")
            End If
        Else
            Throw New Exception($"No se encontró la venta Web asociada a la Factura Nro {f.v_PrefijoTipoNro}.")
        End If
    End Sub

    ''' <summary>
    ''' Same two-step fetch as BuscarOrders, for status 1, returning a new list instead of filling
    ''' lstOrder.
    ''' </summary>
    Public Function CargarOrdersNuevas() As List(Of ent_zalritix.order)
        Dim lstNvas As New List(Of ent_zalritix.order)
        ' Both date bounds are the column default for DateTime; how getOrders treats them is up to
        ' that call.
        Dim desde As DateTime = dbCOLUMNS.getDefaultValue(GetType(DateTime))
        Dim hasta As DateTime = dbCOLUMNS.getDefaultValue(GetType(DateTime))
        Dim cantLimit As Integer = 0
        Dim lstOrderCab = api_zalritix.getOrders(1, cantLimit, desde, hasta)
        For Each ordCab In lstOrderCab
            '********************************************************
            '* Con los datos de la cabecera traigo el detalle
            '********************************************************
            Dim o = api_zalritix.getOrder(ordCab.Id.Value)
            lstNvas.Add(o)
        Next

        Return lstNvas
    End Function

    ''' <summary>
    ''' Builds a tab-separated product feed of the stock products in web-enabled warehouses that
    ''' have a web id, writes it to the temp folder and uploads it by SFTP.
    ''' </summary>
    Public Shared Sub GenerarArchivoMerchatCenter(strErrores As String)
        Dim lstProd As New List(Of producto_cantidad)
        Dim lstWeb As New List(Of ent_zalritix.product)

        '****************************************************************
        '* Busco todos los productos que hay en Stock Actualmente
        '****************************************************************
        Console.WriteLine(vbCrLf & "Buscando los productos que hay en stock")
        ' The last arguments limit the stock query to warehouses flagged vEsWebAdic; the earlier
        ' empty and zero arguments leave the other filters open.
        lstProd = producto_cantidad.FillListByFilter("", "", "", 0, "", False, False, False, 0, False, False, "", Nothing, "", 0, ClsEnumerados.Instancia.lst_Deposito.FindAll(Function(x) x.vEsWebAdic).Select(Function(y) y.id).ToList(), True)

        Console.WriteLine(vbCrLf & "Buscando los productos de la web")
        For Each pc In lstProd
            ' Products without a web id are skipped. For the others the web product is fetched and
            ' linked to the local product, which supplies the description and brand.
            If pc.Producto.id_web > 0 Then
                Dim webProd = api_zalritix.getProduct(pc.Producto.id_web)
                webProd.producto = pc.Producto
                lstWeb.Add(webProd)
            End If
        Next

        ' Header row: 11 tab-separated columns. Each product row below writes its fields in this
        ' order, with a tab after each one except the last, brand.
        Dim strColumnas = String.Format("id{0}title{0}description{0}link{0}price{0}sale_price{0}availability{0}image_link{0}gtin{0}mpn{0}brand{1}", vbTab, vbCrLf)
        For Each p In lstWeb
            strColumnas &= String.Format("{0}{1}", p.Id, vbTab)
            strColumnas &= String.Format("{0}{1}", p.name.Replace(vbCrLf, " "), vbTab)
            strColumnas &= String.Format("{0}{1}", p.producto.detalles.Replace(vbCrLf, " "), vbTab)
            strColumnas &= String.Format("{0}/{1}{2}", api_zalritix.vPrefijoUrl, p.slug, vbTab)
            ' Prices use the invariant culture so the decimal separator is always a dot. Example:
            ' 1234.5 becomes "1234.5 ARS".
            strColumnas &= String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} ARS{1}", p.price, vbTab)

            ' A sale price is written only when it is positive and today falls inside its start
            ' and end dates, both of which must be present. Otherwise the column is left empty but
            ' its tab is kept, so the columns stay aligned.
            If p.specialPrice > 0 AndAlso p.specialPriceStart IsNot Nothing AndAlso p.specialPriceEnd IsNot Nothing AndAlso
                (DateTime.Parse(p.specialPriceStart) <= Now And DateTime.Parse(p.specialPriceEnd) >= Now) Then
                strColumnas &= String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} ARS{1}", p.specialPrice, vbTab)
            Else
                strColumnas &= String.Format("{0}", vbTab)
            End If

            ' Availability comes from the publish flag, not from stock counts.
            If p.isPublished Then
                strColumnas &= String.Format("in_stock{0}", vbTab)
            Else
                strColumnas &= String.Format("out_of_stock{0}", vbTab)
            End If

            strColumnas &= String.Format("{0}/{1}{2}", api_zalritix.vPrefijoUrl, p.thumbnailImageUrl, vbTab)

            strColumnas &= String.Format("{0}{1}", p.gtin, vbTab)

            strColumnas &= String.Format("{0}{1}", p.sku, vbTab)
            strColumnas &= String.Format("{0}", p.producto.v_Marca.Replace(vbCrLf, " "))


            strColumnas &= vbCrLf
        Next

        Console.WriteLine(vbCrLf & "Subiendo archivo al SFTP")
        Dim nombreArchivo = "productos.txt"
        Dim Path = My.Computer.FileSystem.SpecialDirectories.Temp
        ' The file is overwritten on each run, since append is False.
        My.Computer.FileSystem.WriteAllText($"{Path}/{nombreArchivo}", strColumnas, False)

        ' Host, user, password and port come from parameters. The port description says to leave
        ' it empty for the default.
        Dim host = parametro.GetValor("HOST_SFTP", "partnerupload.google.com", "Host donde se va a subir el archivo por SFTP", ClsEnumerados.Acceso.ADMINISTRADOR, "SFTP")
        Dim usuario = parametro.GetValor("USUARIO_SFTP", "xxxxxxxx", "Usuario del SFTP", ClsEnumerados.Acceso.ADMINISTRADOR, "SFTP")
        Dim pass = parametro.GetValor("CLAVE_SFTP", "xxxxxxxx", "Clave del SFTP", ClsEnumerados.Acceso.ADMINISTRADOR, "SFTP")
        Dim port = parametro.GetValor("PORT_SFTP", "19321", "Puerto del SFTP, dejar vacio si es por defecto", ClsEnumerados.Acceso.ADMINISTRADOR, "SFTP")
        FuncUtiles.SubirArchivoSFTP(host, usuario, pass, port, Path, nombreArchivo)
    End Sub

    ''' <summary>
    ''' Imports web users changed since the last stored import date, one transaction per user, then
    ''' stores the new cutoff date and writes the log to the desktop.
    ''' </summary>
    Public Shared Sub ImportarClientesNuevos(ByRef strErrores As String)
        ' Starts a fresh log buffer for this run; everything logged until the file is written
        ' below ends up in it.
        strMensajes = ""
        Dim mjeError As String = ""

        ' Default "1" means continuous: no key press between clients.
        ejecucionContinuaClientes = parametro.GetValor("IMPORTACION CONTINUA DE CLIENTES WEB", "1", "1=El proceso de importacion de clientes de la WEB es continua, sin participacion del usuario. 0=Requiere que el usuario presione ENTER entre cada cliente para continuar.", ClsEnumerados.Acceso.ADMINISTRADOR, "IMPORTACION") = "1"

        ' Traigo la fecha de la última vez que se realizó la búsqueda.
        Dim strUltimaActualizacion As String = parametro.GetValor("ULTIMA IMPORTACION CLIENTES", "", "Fecha de la última importación de clientes.", ClsEnumerados.Acceso.ADMINISTRADOR, "IMPORTACION")
        Dim ultActualizacion As DateTime = Nothing
        ' An empty or unparsable stored date leaves ultActualizacion at its default value, so the
        ' query asks for users since that earliest value.
        DateTime.TryParse(strUltimaActualizacion, ultActualizacion)

        ' The cutoff is taken before fetching, so users changed while the run is going are picked
        ' up again by the next run.
        Dim fechaHastaProx As DateTime = FechaHora

        EscribirLinea(vbCrLf)
        EscribirLinea($"Buscando usuarios (clientes) dados de alta o modificados a partir de la fecha {ultActualizacion}..." & vbCrLf)
        Dim Api As New ClsZalritix
        ' A separate instance holds the fetched users, filled by BuscarUsers.
        Api.BuscarUsers(ultActualizacion)
        EscribirLinea("Se encontraron " & Api.lstUsers.Count & " usuarios." & vbCrLf)

        For Each usu In Api.lstUsers
            mjeError = ""
            EscribirLinea($"* {usu.fullName} DNI: {usu.numeroDocumento} TIPO: {usu.tipoDocumento}")

            Dim ok As Boolean = False
            ' Each user gets its own transaction, so one failure rolls back only that user's rows.
            ClsVariablesSesion.Instancia.IniciarTrn()
            Try
                Dim suc As sucursal = ObtenerSucursalCliente(usu, mjeError,
                                                             ultActualizacion, fechaHastaProx)
                ' A client with no branch is skipped and not imported; its transaction is closed.
                If suc Is Nothing OrElse suc.id = 0 Then
                    ClsVariablesSesion.Instancia.getTrn.Rollback()
                    Continue For
                End If


                ' ObtenerSucursalCliente has already set the session branch, which ImportarCliente
                ' uses when it creates the client.
                ImportarCliente(usu, mjeError, ultActualizacion, fechaHastaProx)

                ClsVariablesSesion.Instancia.getTrn.Commit()
                ok = True
            Catch ex As Exception
                ' On error the user's work is rolled back and the cutoff may be moved back so this
                ' user is fetched again next time.
                ClsVariablesSesion.Instancia.getTrn.Rollback()

                EscribirLinea($"--- Ocurrió un error y no se pudo guardar el cliente. Detalle {ex.Message}")

                ' Only the catch path adjusts the date here; a missing branch adjusts it inside
                ' ObtenerSucursalCliente.
                ActualizarFechaNuevaActualizacion(usu, ultActualizacion, fechaHastaProx)

            End Try

            If ok Then EscribirLinea("--- Guardado con éxito el cliente.")
            EscribirLinea(vbCrLf)

            AvanzarConsola()
        Next

        ' Stores the cutoff, which may have been moved back for failed users, as the start of the
        ' next run.
        parametro.SetValor("ULTIMA IMPORTACION CLIENTES", fechaHastaProx, "Fecha de la última importación de clientes.", 0, ClsEnumerados.Acceso.ADMINISTRADOR, "IMPORTACION")

        EscribirLinea("Proceso finalizado.")
        EscribirLinea($"Actualizado el parámetro ULTIMA IMPORTACION CLIENTES a la fecha: {fechaHastaProx}.")
        EscribirLinea("")

        '********************************************************
        '* Genero el archivo con los datos del proceso
        '********************************************************
        FuncUtiles.CrearArchivoTxt(False, "",
            My.Computer.FileSystem.SpecialDirectories.Desktop,
            strMensajes, $"logClienesZalritix{FechaHora.Ticks}.txt", ".txt", Nothing, False)

        ' Final pause so the console summary can be read, unless continuous mode is on.
        AvanzarConsola()
    End Sub

    Public Shared Function ImportarCliente(usu As ent_zalritix.User, ByRef mjeError As String,
                                           Optional fechaABuscar As DateTime = Nothing,
                                           Optional ByRef nuevaFecha As DateTime = Nothing) As cliente
        ' Takes the user's default shipping address, or an empty Address when there is none, and
        ' uses it for the user, entity, client and main branch, then adds the other addresses as
        ' further client branches.
        With usu
            Dim shippingAddress As ent_zalritix.Address = Nothing
            If .defaultShippingAddressId IsNot Nothing Then
                ' The default address is found by matching userAddressId to
                ' defaultShippingAddressId; no match leaves it Nothing and the fallback below
                ' applies.
                shippingAddress = .address.Find(Function(x) x.userAddressId = .defaultShippingAddressId)
            End If
            ' An empty Address keeps later code from dereferencing Nothing; its zero ids lead to
            ' the session branch's locality and to no client branch.
            If shippingAddress Is Nothing Then shippingAddress = New ent_zalritix.Address

            Dim apellido As String = String.Empty
            If .surname IsNot Nothing Then apellido = .surname
            Dim nombre As String = String.Empty
            If .name IsNot Nothing Then nombre = .name
            ' When both surname and name are empty, fullName is stored as the surname.
            If apellido.Length = 0 And nombre.Length = 0 Then apellido = .fullName

            ' Runs the whole chain usuario, entidad, cliente, cliente_sucursal in the session
            ' transaction and returns the branch row, whose cliente_id shows whether a client
            ' exists.
            Dim usrCliente_suc = ObtenerUsuarioCrearClienteSucursal(.Id, apellido, nombre, .numeroDocumento, .tipoDocumento, .email, .phoneNumber, .createdOn, .LatestUpdatedOn, .vendorId, .roleIds, .customerGroupIds, shippingAddress, ClsVariablesSesion.Instancia.Sucursal, .ivaCondition)
            If usrCliente_suc.cliente_id > 0 Then
                ' The remaining addresses are added only when a client exists.
                For Each addr In .address
                    If addr.isDefaultShippingAddress = False Then ' Este ya se creó en el proceso anterior.
                        ObtenerCrearClienteSucursal(usrCliente_suc.Cliente, addr)
                    End If
                Next

                Return usrCliente_suc.Cliente
            Else
                ' Returns Nothing to the caller; the import loop still commits whatever was saved
                ' before this point.
                EscribirLinea("--- No se tiene el cliente para insertar sus direcciones.")
            End If
        End With
        Return Nothing
    End Function

    Private Shared Function ObtenerSucursalCliente(usu As ent_zalritix.User, ByRef mjeError As String,
                                                   fechaABuscar As DateTime, ByRef nuevaFecha As DateTime) As sucursal
        With usu
            ' Looks for an active branch marked vVentasAdic whose locality matches the shipping
            ' district, falls back to the first active branch with that mark, and switches the
            ' session to the result.
            Dim suc As New sucursal
            Dim shippingAddress As ent_zalritix.Address = Nothing
            If .defaultShippingAddressId IsNot Nothing Then
                shippingAddress = .address.Find(Function(x) x.userAddressId = .defaultShippingAddressId)
            End If
            If shippingAddress Is Nothing Then shippingAddress = New ent_zalritix.Address

            If shippingAddress IsNot Nothing Then
                ' Only a positive districtId is tried against branch localities; Find returns
                ' Nothing when no branch matches.
                If shippingAddress.districtId > 0 Then
                    suc = ClsEnumerados.Instancia.lst_SucursalActivas.Find(Function(x) x.vVentasAdic = True AndAlso x.Localidad.vIdWebAdic = shippingAddress.districtId)
                End If
            End If
            If suc Is Nothing OrElse suc.id = 0 Then
                ' Fallback: the first active branch marked vVentasAdic, whatever its locality.
                suc = ClsEnumerados.Instancia.lst_SucursalActivas.Find(Function(x) x.vVentasAdic = True)
                If suc Is Nothing OrElse suc.id = 0 Then
                    EscribirLinea($"--- No se encontró una sucursal en la localidad '{shippingAddress.districtId} - {shippingAddress.districtName}, y tampoco una sucursal de tipo VENTA para asociar por defecto.")
                    mjeError = $"No se encontró una sucursal en la localidad '{shippingAddress.districtId} - {shippingAddress.districtName}' del cliente {.fullName}, y tampoco una sucursal de tipo VENTA para asociar por defecto."
                    ' With no branch at all, the cutoff date is moved back so this user is retried
                    ' on the next run, and Nothing tells the caller to skip the user.
                    ActualizarFechaNuevaActualizacion(usu, fechaABuscar, nuevaFecha)
                    Return Nothing
                Else
                    EscribirLinea($"--- Se lo asoció a una sucursal de tipo VENTA por defecto: {suc.nombre}.")
                End If
            Else
                EscribirLinea($"--- Se lo asoció a la sucursal de su domicilio: {suc.nombre}.")
            End If
            ' The session is changed only when the branch differs, which avoids reloading the
            ' session user for each client of the same branch.
            If ClsVariablesSesion.Instancia.Sucursal.id <> suc.id Then
                SetearVariablesSesion(suc)
            End If
            Return suc
        End With
    End Function

    Private Shared Sub ActualizarFechaNuevaActualizacion(usu As ent_zalritix.User, fechaAbuscar As DateTime, ByRef nuevaFecha As DateTime)
        ' **************************************************************************
        ' *  Si hay un error, al momento
        ' *  de grabar siguiente fecha de la última Actualización del Proceso de
        ' *  Importación de Clientes, se actualiza esa fecha
        ' *  Esto porque el error está por debajo de la fecha en que termina de ejecutar
        ' *  el Proceso de Importación.
        ' **************************************************************************
        If fechaAbuscar <> Nothing AndAlso nuevaFecha <> Nothing Then
            ' The user's creation date is used when it is on or after the search start, otherwise
            ' its last update date. Example: search from day 5 with the run starting on day 9; a
            ' user created on day 7 moves the next cutoff back to day 7.
            Dim fechaPivot As DateTime = If(usu.createdOn >= fechaAbuscar, usu.createdOn, usu.LatestUpdatedOn)
            If fechaPivot < nuevaFecha Then
                nuevaFecha = fechaPivot
                EscribirLinea($"---> Se movió la Nueva fecha de Actualización a: {nuevaFecha}.")
            End If
        End If
    End Sub

    '***************************************************************************************************************
    '***************************************************************************************************************
    '*************************** CLASE PARA INTERCAMBIO CON LA API DE ZalriTix *************************************
    '***************************************************************************************************************
    '***************************************************************************************************************

    Protected Sub BuscarUsers(fechaDesde As DateTime)
        ' Replaces the whole user list with the users the API returns for fechaDesde.
        lstUsers = api_zalritix.getUsers(fechaDesde)
    End Sub

    '***************************************************************************************************************
    '***************************************************************************************************************
    '*************************** FINALIZA CLASE PARA INTERCAMBIO CON LA API DE ZalriTix ****************************
    '***************************************************************************************************************
    '***************************************************************************************************************

    '*************************************************************************************************************************************
    '*************************************************************************************************************************************
    '********************************** CREACION Y ACTUALIZACION DE USUARIOS WEB *********************************************************
    '*************************************************************************************************************************************
    '*************************************************************************************************************************************
    Public Shared Function ObtenerCrearUsuarioWeb(id As Integer, Apellido As String, Nombre As String, numeroDocumento As Double?, tipoDocumento As String, email As String, phoneNumber As String, createdOn As String, latestUpdatedOn As String, vendorId As Integer?, roleIds() As Integer, customerGroupIds() As Integer, defaultAddress As ent_zalritix.Address, ivaCondition As Integer) As usuario
        ' Returns the local user linked to this web id, creating or updating it and its entity.
        Dim usu As New usuario
        Dim lstUsu = usuario.FillListbyIdWeb(id, ClsVariablesSesion.Instancia.getConn)
        ' Only users with sistema "VENTA ONLINE" count. CrearActualizarUsuarioWeb gives new users
        ' that value, so a user from another system with the same web id is not reused.
        lstUsu = lstUsu.FindAll(Function(x) x.sistema = "VENTA ONLINE")
        If lstUsu.Count > 0 Then
            usu = lstUsu.First
        End If

        ' When no user was found, a new unsaved usuario with id 0 goes on, and the next call
        ' inserts it.
        usu = CrearActualizarUsuarioWeb(usu, id, Apellido, Nombre, numeroDocumento, tipoDocumento, email, phoneNumber, createdOn, latestUpdatedOn, vendorId, roleIds, customerGroupIds, defaultAddress, ivaCondition)

        Return usu
    End Function

    Public Shared Function CrearActualizarUsuarioWeb(u As usuario, id As Integer, Apellido As String, Nombre As String, numeroDocumento As Double?, tipoDocumento As String, email As String, phoneNumber As String, createdOn As String, latestUpdatedOn As String, vendorId As Integer?, roleIds() As Integer, customerGroupIds() As Integer, defaultAddress As ent_zalritix.Address, ivaCondition As Integer) As usuario
        Dim e As entidad = ObtenerCrearActualizarEntidad(u, id, Apellido, Nombre, numeroDocumento, tipoDocumento, email, phoneNumber, createdOn, latestUpdatedOn, vendorId, roleIds, customerGroupIds, defaultAddress, ivaCondition)

        ' The user is saved only when its entity exists with a positive id. Otherwise u is
        ' returned unsaved, and callers check entidad_id.
        If e IsNot Nothing AndAlso e.id > 0 Then
            Dim mje As String = "Se creó el usuario."
            ' An id of 0 marks a new row. Both branches set the row state before InsertUpdate uses
            ' it.
            If u.id = 0 Then
                u.entidad_id = e.id
                ' New web users get an empty password, no superuser flag and Acceso.PROFESIONAL.
                u.password = ""
                u.superusuario = False
                u.acceso = ClsEnumerados.Acceso.PROFESIONAL
                u.sistema = "VENTA ONLINE"
                u.EstadoFila_usuario = "N"c
            Else
                u.EstadoFila_usuario = "U"c
                mje = "Se actualizó el usuario."
            End If

            u.Entidad = e
            ' The web email becomes the login name, and the user is forced active on every import.
            u.usuario = email
            u.activo = True
            u.vIdWebAdic = id
            u.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)

            EscribirLinea($"--- {mje}")

        End If

        Return u
    End Function


    '*************************************************************************************************************************************
    '*************************************************************************************************************************************
    '********************************** CREACION Y ACTUALIZACION DE ENTIDADES WEB ********************************************************
    '*************************************************************************************************************************************
    '*************************************************************************************************************************************
    Public Shared Function ObtenerCrearActualizarEntidad(u As usuario, id As Integer, Apellido As String, Nombre As String, numeroDocumento As Double?, tipoDocumento As String, email As String, phoneNumber As String, createdOn As String, latestUpdatedOn As String, vendorId As Integer?, roleIds() As Integer, customerGroupIds() As Integer, defaultAddress As ent_zalritix.Address, ivaCondition As Integer) As entidad
        ' Prefers the entity already linked to the user, then one found by web id, and otherwise a
        ' new entity, which CrearActualizarEntidad then fills and saves.
        Dim ret As New entidad
        If u.entidad_id > 0 Then
            ret = u.Entidad
        Else
            Dim lstEnt = entidad.FillListbyIdWeb(id, ClsVariablesSesion.Instancia.getConn)
            If lstEnt.Count > 0 Then ret = lstEnt.First
        End If

        ret = CrearActualizarEntidad(ret, id, Apellido, Nombre, numeroDocumento, tipoDocumento, email, phoneNumber, createdOn, latestUpdatedOn, vendorId, roleIds, customerGroupIds, defaultAddress, ivaCondition)
        Return ret
    End Function

    Public Shared Function CrearActualizarEntidad(e As entidad, id As Integer, Apellido As String, Nombre As String, numeroDocumento As Double?, tipoDocumento As String, email As String, phoneNumber As String, createdOn As String, latestUpdatedOn As String, vendorId As Integer?, roleIds() As Integer, customerGroupIds() As Integer, defaultAddress As ent_zalritix.Address, ivaCondition As Integer) As entidad
        Dim direccionMail As String = email

        With e
            .vIdWebAdic = id
            .apellido = Apellido
            .nombre = Nombre
            ' Document type starts as "D.N.I."; only the CUIT branch below can add a CUIT.
            .tipo_documento = "D.N.I."

            ' With a CUIT that passes CuitValido, it is stored as cuil and the IVA condition set
            ' to "RESPONSABLE INSCRIPTO". An 11-digit value also gives a document number from its
            ' middle eight digits, for example 20123456789 gives "12345678".
            If tipoDocumento = "CUIT" Then
                If numeroDocumento.HasValue Then
                    If FuncUtiles.CuitValido(numeroDocumento.Value) Then
                        .cuil = numeroDocumento.Value
                        .iva = "RESPONSABLE INSCRIPTO"
                        If numeroDocumento.ToString.Length = 11 Then
                            .nro_documento = numeroDocumento.ToString.Substring(2, 8)
                        End If
                    Else
                        ' An invalid CUIT is stored as a plain document number. Values above
                        ' Integer.MaxValue (2147483647) are replaced by 11111111 before that.
                        If numeroDocumento > Integer.MaxValue Then
                            numeroDocumento = 11111111
                        End If
                        .nro_documento = numeroDocumento.Value
                        .tipo_documento = "D.N.I."
                    End If
                End If

            Else
                ' For any other document type the number is stored as it is, when present.
                If numeroDocumento.HasValue Then .nro_documento = numeroDocumento.Value
            End If

            ' The web creation and update times are kept as extra fields on the entity.
            .setAdicional("createdOn", createdOn)
            .setAdicional("latestUpdatedOn", latestUpdatedOn)

            .tienemail = Not String.IsNullOrWhiteSpace(direccionMail)
            .tienetelefono = Not String.IsNullOrWhiteSpace(phoneNumber)

            If defaultAddress IsNot Nothing Then .domicilio = defaultAddress.addressLine1
            ' Locality comes from the address when it has a positive district, possibly creating
            ' it; otherwise the session branch's locality is used.
            If defaultAddress IsNot Nothing AndAlso defaultAddress.districtId > 0 Then
                Dim loc As localidad = ObtenerCrearLocalidad(defaultAddress)
                .localidad_id = loc.id
            Else
                .localidad_id = ClsVariablesSesion.Instancia.Sucursal.localidad_id
            End If

            ' Codes 1 to 4 override any IVA condition set above. Other codes keep what the CUIT
            ' branch set, or the entity's earlier value.
            If ivaCondition = 1 Then
                .iva = "CONSUMIDOR FINAL"
            ElseIf ivaCondition = 2 Then
                .iva = "MONOTRIBUTISTA"
            ElseIf ivaCondition = 3 Then
                .iva = "RESPONSABLE INSCRIPTO"
            ElseIf ivaCondition = 4 Then
                .iva = "EXENTO"
            End If

            ' The message is chosen before InsertUpdate, while the id still tells whether the
            ' entity existed.
            Dim mje = "Se creó la entidad."
            If e.id > 0 Then mje = "Se actualizó la entidad."

            .InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            EscribirLinea($"--- {mje}")

            ' Phone and mail rows are added after the save, so they can use the entity id.
            If Not String.IsNullOrWhiteSpace(phoneNumber) Then
                AsociarTelefonoEntidad(e, phoneNumber, $"{Apellido} {Nombre}")
            End If

            If Not String.IsNullOrWhiteSpace(direccionMail) Then
                ' Para ver si existe el mail como un objeto mail en la tabla.
                Dim objMail = e.lstMail.Find(Function(x) x.v_email.Trim.ToLower = direccionMail.Trim.ToLower)
                If objMail Is Nothing Then
                    ' Ahora veo si la dirección es válida y bien formada.
                    Dim partesMail As String() = direccionMail.Split("@"c)
                    ' Only an address that splits into exactly two parts at "@" is stored, as
                    ' direccion and dominio; anything else is silently skipped.
                    If partesMail.Count = 2 Then
                        objMail = New mail
                        objMail.entidad_id = .id
                        objMail.direccion = partesMail(0)
                        objMail.dominio = partesMail(1)
                        objMail.contacto = direccionMail
                        .lstMail.Add(objMail)
                        objMail.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                        EscribirLinea("--- Se agrego el mail.")
                    End If
                End If
            End If
        End With
        Return e
    End Function

    Private Shared Sub AsociarTelefonoEntidad(e As entidad, phoneNumber As String, contactName As String)
        phoneNumber = phoneNumber.Trim.ToLower
        Dim areaTel As String = ""
        Dim telefono As String = ""

        ' Splits the phone into area code and number at the first non-digit after the first
        ' character. Example: "011-4555" gives area "011" and number "4555"; "+54 1145" skips the
        ' "+" and gives "54" and "1145". Without a separator the whole text is the number.
        Dim sep = phoneNumber.Substring(1).ToList.Find(Function(x) Not IsNumeric(x))
        If sep <> Nothing Then
            Dim i As Integer = phoneNumber.Substring(1).IndexOf(sep)
            If IsNumeric(phoneNumber(0)) Then
                areaTel = phoneNumber.Substring(0, i + 1).Trim
            Else
                areaTel = phoneNumber.Substring(1, i + 1).Trim
            End If
            telefono = phoneNumber.Substring(i + 2)
        Else
            telefono = phoneNumber
        End If

        ' Ahora verifico si el teléfono ya existía.
        Dim objTel = e.lst_Telefono.Find(Function(x) x.cod_area.Trim.ToLower & x.numero.Trim.ToLower = areaTel & telefono)
        If objTel Is Nothing Then
            objTel = New telefono
            objTel.entidad_id = e.id
            objTel.Entidad = e
            objTel.EstadoFila = "N"c
            objTel.observaciones = contactName
            objTel.tipo = "PARTICULAR"
            objTel.cod_area = areaTel
            objTel.numero = telefono
            e.lst_Telefono.Add(objTel)
            objTel.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            EscribirLinea($"--- Se agregó el telefono: {phoneNumber}")
        End If
    End Sub
    Public Shared Function ObtenerCrearCliente(u As usuario, suc As sucursal, createdOn As String) As cliente
        Dim c As New cliente
        ' DateTime.Parse throws on an unparsable createdOn before anything is saved here, and the
        ' import loop then rolls back that user.
        Dim fechaAlta As DateTime = DateTime.Parse(createdOn)
        ' Clients are keyed by the entity id. When no client is found, entidad_id stays 0, which
        ' selects the create branch below.
        c.FillBycliente(u.entidad_id, ClsVariablesSesion.Instancia.getConn)
        Dim mje As String = "Se creó el cliente."

        c.Entidad = u.Entidad
        If c.entidad_id = 0 Then
            c.entidad_id = u.entidad_id
            ' A new client takes the entity id as its own id, fixed profession and occupation ids,
            ' and the branch chosen for the import.
            c.id = u.entidad_id
            c.sucursal_id = suc.id
            c.profesion_id = 1
            c.ocupacion_id = 1
            c.EstadoFila_cliente = "N"c
            c.fecha_alta = fechaAlta

            ' Copies entity data into the new client before the first save.
            c.cargarPropiedadesEntidad(c.Entidad)
        Else

            c.EstadoFila_cliente = "U"c
            mje = "Se actualizó el cliente."
        End If
        ' The file number and web id are refreshed on every import from the user's web id.
        c.legajo = u.vIdWebAdic
        c.vIdWebAdic = u.vIdWebAdic
        c.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)

        EscribirLinea($"--- {mje}")
        Return c

    End Function

    Public Shared Function ObtenerCrearClienteSucursal(c As cliente, address As ent_zalritix.Address) As cliente_sucursal
        Dim c_s As New cliente_sucursal
        ' A branch row is made only for an address with a positive userAddressId and a client with
        ' an entity. Otherwise an unsaved row with just the client is returned.
        If address.userAddressId > 0 AndAlso c.entidad_id > 0 Then
            ' Reuses the client's branch row with this address id, so importing the same address
            ' twice updates it instead of inserting.
            c_s = c.lst_Cliente_sucursal.Find(Function(x) x.vIdWebAdic = address.userAddressId)
            If c_s Is Nothing Then
                c_s = New cliente_sucursal
                c_s.vIdWebAdic = address.userAddressId
                c.lst_Cliente_sucursal.Add(c_s)
            End If

            With c_s
                .Cliente = c
                .nombre = address.contactName
                .direccion = address.addressLine1.Trim
                .cliente_id = c.entidad_id

                Dim loc As localidad = ObtenerCrearLocalidad(address)
                .localidad_id = loc.id
                .observaciones = address.phone
                ' Notes are the phone and the reference joined by " | " only when both are
                ' present. Example: phone "4555" with reference "door 2" gives "4555 | door 2".
                If Not String.IsNullOrWhiteSpace(.observaciones) AndAlso Not String.IsNullOrWhiteSpace(address.referencia) Then
                    .observaciones &= " | "
                End If
                .observaciones &= address.referencia

                If address.longitud IsNot Nothing Then
                    .punto = New punto(address.latitud.Value, address.longitud.Value)
                Else
                    .punto = New punto()
                End If

                ' A zone is looked up only when both coordinates exist; otherwise zona_id is 0.
                If address.latitud IsNot Nothing AndAlso address.longitud IsNot Nothing Then
                    .Zona = zona.getZona(address.latitud.Value, address.longitud.Value)
                    .zona_id = .Zona.id
                Else
                    .zona_id = 0
                End If

                .setAdicional("tipo", address.addressTypeString)

                Dim mje As String = $"Se creó la sucursal del cliente: Id={.vIdWebAdic} - {.direccion}"
                ' The message is chosen before InsertUpdate, while the id still tells whether the
                ' row existed.
                If .id > 0 Then mje = $"Se actualizó la sucursal del cliente: Id={.vIdWebAdic} - {.direccion}"
                .InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                EscribirLinea($"--- {mje}")

                ' The address phone is also stored as a phone of the client's entity, deduplicated
                ' by AsociarTelefonoEntidad.
                If Not String.IsNullOrWhiteSpace(address.phone) Then
                    AsociarTelefonoEntidad(c.Entidad, address.phone, address.contactName)
                End If

            End With
        Else
            c_s.Cliente = c
            c_s.cliente_id = c.id
            EscribirLinea($"--- No se creó una sucursal para el cliente por no tener direcciones cargadas.")
        End If

        Return c_s

    End Function

    Public Shared Function ObtenerUsuarioCrearClienteSucursal(id As Integer, Apellido As String, Nombre As String, numeroDocumento As Double?, tipoDocumento As String, email As String, phoneNumber As String, createdOn As String, latestUpdatedOn As String, vendorId As Integer?, roleIds() As Integer, customerGroupIds() As Integer, defaultAddress As ent_zalritix.Address, suc As sucursal, ivaCondition As Integer) As cliente_sucursal
        Dim c_s As New cliente_sucursal
        Dim c As New cliente

        Dim u As usuario = ObtenerCrearUsuarioWeb(id, Apellido, Nombre, numeroDocumento, tipoDocumento, email, phoneNumber, createdOn, latestUpdatedOn, vendorId, roleIds, customerGroupIds, defaultAddress, ivaCondition)
        ' Each step needs the previous one: no entity means no client, and no client id means no
        ' branch. An empty cliente_sucursal is returned when any step fails.
        If u IsNot Nothing AndAlso u.entidad_id > 0 Then
            c = ObtenerCrearCliente(u, suc, createdOn)
            If c.id > 0 Then
                c_s = ObtenerCrearClienteSucursal(c, defaultAddress)
            End If

        End If
        Return c_s
    End Function

    '*************************************************************************************************************************************
    '*************************************************************************************************************************************
    '********************** CONFIRMACIÓN DE PAGOS ****************************************************************************************
    '*************************************************************************************************************************************
    '*************************************************************************************************************************************
    Public Shared Property lstFactura() As List(Of factura)
        Get
            ' Shared lazy list, shared by all callers and filled by BuscarPagosConfirmados.
            If _lstFactura Is Nothing Then
                _lstFactura = New List(Of factura)
            End If
            Return _lstFactura
        End Get
        Set(ByVal value As List(Of factura))
            _lstFactura = value
        End Set
    End Property
    Private Shared _lstFactura As List(Of factura)

    Public Shared Property lstPago() As List(Of pago)
        Get
            If _lstPago Is Nothing Then
                _lstPago = New List(Of pago)
            End If
            Return _lstPago
        End Get
        Set(ByVal value As List(Of pago))
            _lstPago = value
        End Set
    End Property
    Private Shared _lstPago As List(Of pago)
    ''' <summary>
    ''' Loads the invoices with confirmed web payments, then the payments of exactly those invoices,
    ''' replacing both shared lists.
    ''' </summary>
    Public Shared Sub BuscarPagosConfirmados()
        lstFactura = factura.FillListByPagosWebConfirmados(ClsVariablesSesion.Instancia.getConn)
        lstPago = pago.FillListByFacturaIds((From f In lstFactura Select f.id).ToList, ClsVariablesSesion.Instancia.getConn)
    End Sub

    Public Shared Function PagoAceptado(p As pago, ByRef mje As String) As Boolean
        ' Reads the stored payment response as JSON. A response that cannot be read gives Nothing
        ' and counts as not accepted.
        Dim sist = mercadopago_responseJson.GetFromJson(p.response)
        If sist IsNot Nothing Then
            mje = sist.StatusDetail
            ' Accepted only when the status equals ESTADO_APROBADO; the status detail is returned
            ' in mje either way.
            Return sist.Status = mercadopago_responseJson.ESTADO_APROBADO
        End If
        mje = "No se pudo interpretar la respuesta del pago."
        Return False
    End Function

    Public Shared Function PagoSinConfirmar(f As factura) As String
        Dim mje As String = ""
        ' Unpaid invoices return "". For paid ones, the invoice's web payment id is returned at
        ' the first payment not accepted.
        If f.pagado Then
            For Each p In f.lst_Pago
                If Not PagoAceptado(p, mje) Then
                    Return f.vIdPagoWebAdic
                End If
            Next
        End If

        Return ""
    End Function

    Public Shared Function ReciboFromPago(pf As pago) As recibo
        Dim fc = pf.Factura
        Dim rc As New recibo
        rc.cliente_id = fc.entidad_id
        rc.conciliado = fc.conciliado
        rc.fechahora = FechaHora
        ' Picks the point of sale with the lowest orden among those with the invoice's conciliado
        ' value, extra field COMPROBANTE=COBRANZA, not fiscal and not using the electronic invoice
        ' service.
        Dim pto_vta As List(Of pto_vta) = ClsEnumerados.Instancia.lstPtoVtaSucursal.OrderBy(Function(pt) pt.orden).Where(Function(pt As pto_vta) pt.conciliado = rc.conciliado And pt.hasAdicional("COMPROBANTE", "COBRANZA") AndAlso Not pt.vEsFiscal AndAlso Not pt.v_FEWebService).ToList
        If pto_vta IsNot Nothing AndAlso pto_vta.Any Then
            With pto_vta.First
                rc.pto_vta_id = .id
                rc.sucursal_id = fc.sucursal_id
                rc.tipo = "X"
                rc.tipo_recibo = "COBRANZA"
                Dim nro As Integer = rc.ReturnLastNro()
                ' Receipt number is the point of sale number, a dash, and the number from
                ' ReturnLastNro padded to eight digits. Example: "0003" and 15 give
                ' "0003-00000015".
                rc.nro_recibo = .vNro & "-" & FuncUtiles.CerosAIzq(nro, 8, "0", True)
                rc.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                rc.observaciones = $"Confirmación de pago factura Nro {fc.nro_factura}"

                Dim rl As New recibo_linea
                rl.comprobante = fc.nro_factura
                rl.descripcion = $"{fc.vIdPagoWebAdic}"
                rl.factura_id = fc.id
                rl.importe = pf.importe
                rl.cuenta_id = pf.Forma_pago.cuenta_id
                rl.moneda_id = 1
                rl.Recibo = rc
                rl.vencimiento = pf.PagoCtaCte.vencimiento
                rc.lst_ReciboLinea.Add(rl)

                Dim pc As New modEntities.pago
                pc.Recibo = rc
                ' The payment form is matched by the invoice's web payment id. Without a match the
                ' receipt is dropped and Nothing is returned after logging.
                Dim fp As modEntities.forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.vIdWebAdic = fc.vIdPagoWebAdic)
                If fp IsNot Nothing Then
                    pc.forma_pago_id = fp.id
                    pc.importe = pf.importe
                    pc.proceso_id = rc.proceso_id
                    pc.recibo_id = rc.id
                    rc.lst_Pago.Add(pc)

                    Return rc
                Else
                    EscribirLinea($"No se encontró la forma de pago: {fc.vIdPagoWebAdic}.")
                End If
            End With
        Else
            EscribirLinea($"No se encontró un punto de venta para RECIBO{IIf(Not rc.conciliado, " (Prueba)", "")}.")
        End If
        ' Nothing means no receipt could be built: either no matching point of sale or no matching
        ' payment form.
        Return Nothing
    End Function

    Protected Shared Sub GuardarLogPagos()
        Dim dia As DateTime = FechaHora
        ' Folder layout: "<base>\LOG Pagos Zalritix\YYYYMM\YYYYMMDD". The file is "YYYYMMDD HH
        ' logPagosZalritix.txt", so there is one file per hour.
        Dim arch As String = $"{Path.DirectorySeparatorChar}{dia.Year}{FuncUtiles.CerosAIzq(dia.Month, 2, "0", True)}"
        ' arch holds the separator plus year and month; strDia adds the day, and arch2 adds a
        ' space, the hour and the file name.
        Dim strDia As String = $"{arch}{FuncUtiles.CerosAIzq(dia.Day, 2, "0", True)}"
        Dim arch2 As String = strDia & " " & FuncUtiles.CerosAIzq(dia.Hour, 2, "0", True)

        arch2 &= " logPagosZalritix.txt"
        ' *************************************************************************
        ' *  Se resuelve la ruta para el almacenamiento de archivos
        ' *************************************************************************
        Dim RutaAImportar As String = "ESCRITORIO"
        ' The parameter value "ESCRITORIO", which is also the default, means the local desktop.
        RutaAImportar = parametro.GetValor("RUTA LOG PAGOS ZALRITIX", RutaAImportar, "Ruta para almacenar los archivos con el log de errores del proceso de Confirmación de Pagos para ZALRITIX. Colocando 'ESCRITORIO' se utiliza el Escritorio local.", ClsEnumerados.Acceso.ADMINISTRADOR, "IMPORTACION")
        If RutaAImportar = "ESCRITORIO" Then RutaAImportar = My.Computer.FileSystem.SpecialDirectories.Desktop
        RutaAImportar &= "\LOG Pagos Zalritix"
        ' Appends the month folder and the day folder, both starting with a separator, under the
        ' base folder.
        RutaAImportar &= arch & strDia

        Dim mje As String = FuncUtiles.CrearArchivoTxt(False, "", RutaAImportar, strMensajes, arch2, ".txt", Nothing, False, True, "")
        If Not String.IsNullOrWhiteSpace(mje) Then
            EscribirLinea(mje)
        End If

    End Sub
End Class
End Namespace
