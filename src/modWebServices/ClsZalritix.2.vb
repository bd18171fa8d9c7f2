' Links the web store, reached through api_zalritix, to the back-office entities, and reports
' progress through EscribirLinea into shared text buffers and the console. User import starts at
' ImportarClientesNuevos, which runs each user in its own session transaction. The chain for each
' user is ObtenerSucursalCliente, then ImportarCliente, ObtenerUsuarioCrearClienteSucursal,
' ObtenerCrearUsuarioWeb, CrearActualizarUsuarioWeb, ObtenerCrearActualizarEntidad and
' CrearActualizarEntidad, then ObtenerCrearCliente and ObtenerCrearClienteSucursal. Order routines
' send fixed state ids through ChangeStatusOrder and throw when the API reports an error.
' Cancellation also reverses the order's tordatias and resends its products. The payment section
' keeps shared invoice and payment lists and builds unsaved receipts from them.
Imports System.Net.WebRequestMethods
Imports modEntities
Imports modFunciones
Imports modFunciones.FuncUtiles
Imports modEntities.cliente
Imports modEntities.usuario
Imports ent_zalritix.RestWebServices
Imports File = System.IO.File
Imports Telerik.Windows.Documents.Model
Imports modEntities.foto
Imports System.Net
Imports RestSharp
Imports modEntities.factura
Imports Newtonsoft.Json
Imports System.Web.Services.Description
Imports modEntities.localidad
Imports modEntities.provincia
Imports modEntities.pais
Imports modEntities.recibo
Imports modEntities.pago
Imports modWebServices.Zalritix
Imports Telerik.WinControls.UI.TrackBarItem

Namespace modWebServices
    ''' <summary>
    ''' Connects the web store API (api_zalritix) with back-office entities. It imports web users as
    ''' clients, moves web orders between states, reverses coins on cancellation, stores card data
    ''' of web payments, builds receipts and uploads the product feed. Instance members hold fetched
    ''' orders and users. The log text and payment lists are Shared, so all callers in the process
    ''' use the same ones.
    ''' </summary>
    Public Class ClsZalritix
        Inherits ClsMain

        ''' <summary>
        ''' Cache for fetched web data: one order, an order list and a user list, each created
        ''' lazily by its property.
        ''' </summary>
        Private _Order As ent_zalritix.order
        Private _lstOrder As List(Of ent_zalritix.order)
        Private _lstUsers As List(Of ent_zalritix.User)
        ''' <summary>
        ''' Shared log of the current run, so every instance and every shared method in the process
        ''' appends to the same text. ImportarClientesNuevos resets it at its start, and
        ''' GuardarLogPagos writes it to disk.
        ''' </summary>
        Protected Shared strMensajes As String
        ''' <summary>
        ''' The getter never returns Nothing. An unset or Nothing field is replaced by a new empty
        ''' order on first read.
        ''' </summary>
        Public Property Order As ent_zalritix.order
            Get
                If _Order Is Nothing Then _Order = New ent_zalritix.order
                Return _Order
            End Get
            Set(value As ent_zalritix.order)
                _Order = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning Nothing clears the list. The next read creates a fresh empty list, and
        ''' BuscarOrders relies on this before it adds to the list.
        ''' </summary>
        Public Property lstOrder As List(Of ent_zalritix.order)
            Get
                If _lstOrder Is Nothing Then _lstOrder = New List(Of ent_zalritix.order)
                Return _lstOrder
            End Get
            Set(value As List(Of ent_zalritix.order))
                _lstOrder = value
            End Set
        End Property

        ''' <summary>
        ''' Filled by BuscarUsers. It reads as an empty list until then, so callers can count and
        ''' loop over it without a null check.
        ''' </summary>
        Public Property lstUsers As List(Of ent_zalritix.User)
            Get
                If _lstUsers Is Nothing Then _lstUsers = New List(Of ent_zalritix.User)
                Return _lstUsers
            End Get
            Set(value As List(Of ent_zalritix.User))
                _lstUsers = value
            End Set
        End Property

        ''' <summary>
        ''' Switches the process-wide session to another branch. It sets the session branch, reloads
        ''' the session user from the configured id on the session connection, and takes the company
        ''' from the branch. Every later insert that reads ClsVariablesSesion then works under this
        ''' branch.
        ''' </summary>
        Protected Shared Sub SetearVariablesSesion(suc As modEntities.sucursal)


            ClsVariablesSesion.Instancia.Sucursal = suc
            ClsVariablesSesion.Instancia.Usuario.FillByUsuario(cfg_Configuracion.Param_USUARIO_ID_ZENTANIX, ClsVariablesSesion.Instancia.getConn)
            ClsVariablesSesion.Instancia.Empresa = suc.Empresa

        End Sub

        ''' <summary>
        ''' Second shared buffer that receives the same lines as strMensajes. Nothing in this class
        ''' resets it after its initial empty value.
        ''' </summary>
        Protected Shared strMjeLocal As String = ""

        ''' <summary>
        ''' Each line goes to both shared buffers with a newline and is echoed to the console. This
        ''' is how every routine here builds its log.
        ''' </summary>
        Public Shared Sub EscribirLinea(ByVal strLinea As String)

            strMensajes += strLinea + vbNewLine
            strMjeLocal += strLinea + vbNewLine
            Console.WriteLine(strLinea)

        End Sub

        ''' <summary>
        ''' Blocks on a console key press only when ejecucionContinuaClientes is False. That flag is
        ''' set from a parameter in ImportarClientesNuevos, and it is False until that method has
        ''' run.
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

        ''' <summary>
        ''' Returns False without sending when no admin addresses are configured or the template for
        ''' nombreCategoriaPlantilla is missing (Nothing or id not above 0). Otherwise it returns
        ''' the send result and logs a line for success or failure.
        ''' </summary>
        Public Shared Function EnviarMailAdministrador(ByVal strTexto As String, nombreCategoriaPlantilla As String) As Boolean

            Dim strMensajeError As String = ""



            ' GetValor is given a name, a default value, a description, an access level and a
            ' group. The default here is empty, so an unconfigured parameter disables the mail.
            Dim lstMails As String = parametro.GetValor("DIRECCIONES PARA ENVIAR MAIL ADMINISTRADOR",
                                                          "",
                                                          "Direcciones de correo electronico, separadas por comas, de los Administradores para enviar mails en casos de errores, avisos, etc.",
                                                          ClsEnumerados.Acceso.ADMINISTRACION,
                                                          "MAILS")

            If Not String.IsNullOrWhiteSpace(lstMails) Then

                Dim pl_sys As salutacion = salutacion.getPlantilla(nombreCategoriaPlantilla)

                ' The sender account, credentials, SMTP server, port and SSL flag all come from
                ' the mail configured on the template.
                If pl_sys IsNot Nothing AndAlso pl_sys.id > 0 Then

                    With pl_sys
                        Dim CorreoEmisor As ClsEnvioMail = FuncUtiles.CrearMail(.Mail.v_email,
                                                                                .Mail.vUsuarioAdic,
                                                                                .Mail.vPasswordAdic,
                                                                                .Mail.vServidorSMTPAdic,
                                                                                .Mail.vPuertoAdic,
                                                                                .Mail.vDesdeNombreAdic,
                                                                                .Mail.vIsEnableSslAdic,
                                                                                strMensajeError)

                        CorreoEmisor.Asunto = pl_sys.asunto
                        ' Body layout: "Conectado a: " and the database domain, two newlines, then
                        ' the template text, two newlines and strTexto. Trim applies only to that
                        ' last part, so an empty strTexto leaves no trailing blank lines.
                        Dim strMensaje As String = String.Format("Conectado a: {0}{1}{2}{3}", ClsVariablesSesion.DbDomain, vbNewLine, vbNewLine, (.mensaje & vbNewLine & vbNewLine & strTexto).Trim)

                        Dim resultadoEnvioMail As Boolean = FuncUtiles.EnviarMail(CorreoEmisor,
                                                                                  lstMails,
                                                                                  .asunto,
                                                                                  strMensaje,
                                                                                  False)

                        If resultadoEnvioMail Then
                            EscribirLinea("Se envio un mail al Administrador con el error.")
                        Else
                            EscribirLinea("(X) No se pudo enviar el mail al Administrador con el error.")
                        End If
                        Return resultadoEnvioMail
                    End With

                End If

            End If

            Return False

        End Function

        ''' <summary>
        ''' Same flow as EnviarMailAdministrador, but it attaches the file at path mjeArch and the
        ''' body carries only the template text.
        ''' </summary>
        Public Shared Function EnviarMailAdministradorProcesosAutomaticos(ByVal nombreCategoriaPlantilla As String, ByVal mjeArch As String) As Boolean

            Dim strMensajeError As String = ""


            Dim lstMails As String = parametro.GetValor("DIRECCIONES PARA ENVIAR MAIL ADMINISTRADOR",
                                                          "",
                                                          "Direcciones de correo electronico, separadas por comas, de los Administradores para enviar mails en casos de errores, avisos, etc.",
                                                          ClsEnumerados.Acceso.ADMINISTRACION,
                                                          "MAILS")

            If Not String.IsNullOrWhiteSpace(lstMails) Then

                Dim pl_sys As salutacion = salutacion.getPlantilla(nombreCategoriaPlantilla)

                If pl_sys IsNot Nothing AndAlso pl_sys.id > 0 Then

                    With pl_sys
                        Dim CorreoEmisor As ClsEnvioMail = FuncUtiles.CrearMail(.Mail.v_email,
                                                                                .Mail.vUsuarioAdic,
                                                                                .Mail.vPasswordAdic,
                                                                                .Mail.vServidorSMTPAdic,
                                                                                .Mail.vPuertoAdic,
                                                                                .Mail.vDesdeNombreAdic,
                                                                                .Mail.vIsEnableSslAdic,
                                                                                strMensajeError)

                        CorreoEmisor.Asunto = pl_sys.asunto
                        ' The attachment is built from a file path, so the file must exist at this
                        ' point. A missing file makes the constructor throw before any mail is
                        ' sent.
                        Dim adj As New System.Net.Mail.Attachment(mjeArch)

                        CorreoEmisor.Adjuntos.Add(adj)

                        Dim strMensaje As String = String.Format("Conectado a: {0}{1}{2}{3}", ClsVariablesSesion.DbDomain, vbNewLine, vbNewLine, (.mensaje & vbNewLine & vbNewLine).Trim)

                        Dim resultadoEnvioMail As Boolean = FuncUtiles.EnviarMail(CorreoEmisor,
                                                                                  lstMails,
                                                                                  .asunto,
                                                                                  strMensaje,
                                                                                  False)

                        If resultadoEnvioMail Then
                            EscribirLinea("Se envio un mail al Administrador con los detalles del Proceso.")
                        Else
                            EscribirLinea("(X) No se pudo enviar el mail al Administrador con los detalles del proceso.")
                        End If
                        Return resultadoEnvioMail
                    End With

                End If

            End If

            Return False

        End Function

        ''' <summary>
        ''' Maps a web address to a locality by the web district id. It creates the missing chain
        ''' top-down (country, then province, then locality) on the session connection and
        ''' transaction, so rolling back the caller's transaction discards them too. An existing
        ''' locality is returned as found and not updated.
        ''' </summary>
        Public Shared Function ObtenerCrearLocalidad(shippingAddress As ent_zalritix.Address) As localidad

            Dim lzn As New localidad
            Dim DistrictId As Integer
            Dim stateOrProvinceId As Integer

            ' A missing districtId is looked up as web id 1. A missing stateOrProvinceId and a
            ' missing countryId are defaulted the same way below, to 1 and "AR".
            DistrictId = IIf(Not shippingAddress.districtId.HasValue, 1, shippingAddress.districtId)

            Dim lst As List(Of localidad) = localidad.FillListbyIdWeb(DistrictId, ClsVariablesSesion.Instancia.getConn)

            ' The province is resolved only when no locality matches. An existing locality is
            ' trusted to be linked to its province already.
            If lst.Count = 0 Then

                stateOrProvinceId = IIf(Not shippingAddress.stateOrProvinceId.HasValue, 1, shippingAddress.stateOrProvinceId)

                Dim lstP As List(Of provincia) = provincia.FillListbyIdWeb(stateOrProvinceId, ClsVariablesSesion.Instancia.getConn)

                If lstP.Count = 0 Then

                    ' Countries are matched by the web country code string, not a number, and the
                    ' new country stores that same code as its web id.
                    Dim paisId As String = IIf(shippingAddress.countryId Is Nothing, "AR", shippingAddress.countryId)
                    Dim lstPais As List(Of pais) = pais.FillListbyIdWeb(paisId, ClsVariablesSesion.Instancia.getConn)

                    If lstPais.Count = 0 Then
                        Dim pn As New pais
                        pn.nombre = shippingAddress.countryName
                        pn.vIdWebAdic = paisId
                        pn.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                        ClsZalritix.EscribirLinea($"--- Se creó el país: {pn.nombre}.")
                        lstPais.Add(pn)
                    End If

                    Dim pv As New provincia
                    ' The new province hangs from the first matching country, or from the one just
                    ' inserted and appended to lstPais.
                    pv.pais_id = lstPais.First.id
                    pv.nombre = shippingAddress.stateOrProvinceName
                    pv.vIdWebAdic = stateOrProvinceId
                    pv.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    ClsZalritix.EscribirLinea($"--- Se creó la provincia: {pv.nombre}.")
                    lstP.Add(pv)

                End If

                ' lstP holds either the found provinces or the one just created, so First never
                ' runs on an empty list here.
                lzn.provincia_id = lstP.First.id
                lzn.nombre = shippingAddress.districtName
                lzn.vIdWebAdic = DistrictId

                lzn.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                ClsZalritix.EscribirLinea($"--- Se creó la localidad: {lzn.nombre}.")
                DistrictId = lzn.id

            Else

                ' Several localities with the same web id may exist; the first one returned is
                ' used.
                lzn = lst.First

            End If

            Return lzn

        End Function

        ''' <summary>
        ''' Whole seconds between the two times. Omitting fhFin leaves it at the DateTime default,
        ''' which is replaced by the session time. For example, 10:00:00 to 10:01:30 gives 90
        ''' seconds, that is 00:01:30.
        ''' </summary>
        Protected Shared Function CalcularDuracion(fhInicio As DateTime, Optional fhFin As DateTime = Nothing) As TimeSpan

            If fhFin = Nothing Then fhFin = ClsVariablesSesion.Instancia.FechaHora

            Dim sgld As Long = DateDiff(DateInterval.Second, fhInicio, fhFin)
            Dim dur As New TimeSpan(0, 0, sgld)
            Return dur

        End Function

        ''' <summary>
        ''' Builds a new dictionary on every read, keyed by web order state id as text. In this
        ''' table 60, 70, 80, 90 and 100 map to True and the lower ids map to False.
        ''' </summary>
        Public Shared ReadOnly Property lstOrdenesEstadosUsanFecha As Dictionary(Of String, Boolean)
            Get

                Dim lst As New Dictionary(Of String, Boolean)

                lst.Add("1", False)
                lst.Add("10", False)
                lst.Add("20", False)
                lst.Add("30", False)
                lst.Add("35", False)
                lst.Add("40", False)
                lst.Add("50", False)
                lst.Add("60", True)
                lst.Add("70", True)
                lst.Add("80", True)
                lst.Add("90", True)
                lst.Add("100", True)

                Return lst

            End Get
        End Property

        ''' <summary>
        ''' Allowed state changes as (from, to) pairs, rebuilt on every read. Only two are listed:
        ''' from 1 to 20 and from 1 to 80.
        ''' </summary>
        Public Shared ReadOnly Property lstOrdenesTransicionEstados As List(Of datoCadena)
            Get

                Dim lst As New List(Of datoCadena)

                lst.Add(New datoCadena("1", "20"))
                lst.Add(New datoCadena("1", "80"))

                Return lst

            End Get
        End Property

        ''' <summary>
        ''' Case-insensitive match of both ends against the pair list. For example ("1", "80")
        ''' returns True and ("20", "80") returns False.
        ''' </summary>
        Public Shared Function OrdenTransicionPermitida(estadoInicial As String, estadoFinal As String) As Boolean
            Return lstOrdenesTransicionEstados.Exists(Function(x) x.id.ToUpper = estadoInicial.ToUpper AndAlso x.valor.ToUpper = estadoFinal.ToUpper)
        End Function

        ''' <summary>
        ''' Replaces lstOrder with full orders. The list call returns summaries, and each one is
        ''' fetched again by id to get its details.
        ''' </summary>
        Public Sub BuscarOrders(estadoId As Integer, desde As DateTime, hasta As DateTime)

            Dim lstOrdersApi As List(Of ent_zalritix.order) = Nothing

            ' Clears the cache. The lazy getter then hands back a new empty list for the Add calls
            ' below.
            lstOrder = Nothing
            Dim pageNum As Integer = 0

            ' Requests page 0 once, with the given state and date range.
            lstOrdersApi = api_zalritix.getOrders(estadoId, pageNum, desde, hasta)

            For Each ord In lstOrdersApi

                Dim t = api_zalritix.getOrder(ord.Id)
                lstOrder.Add(t)

            Next

        End Sub

        ''' <summary>
        ''' Modal prompt for a reason. It returns the form's Tag when the user confirms and an empty
        ''' string otherwise, so cancelling still lets the state change go ahead without a reason.
        ''' </summary>
        Private Shared Function IngresarMotivo() As String

            Dim frmMje As New FrmIngresar("Indique el motivo.", "Motivo", "", "V"c, 0D, False, True)

            If frmMje.ShowDialog = DialogResult.OK Then

                Return frmMje.Tag

            Else

                Return ""

            End If

        End Function

        ''' <summary>
        ''' Sends state id 20 for the order, with an optional reason typed by the user.
        ''' </summary>
        Public Shared Sub CambiarEstadoOrderPagoPendiente(Ord As ent_zalritix.order, solicitarMotivo As Boolean)

            Dim newStatusId As String = "20"
            Dim strMotivo As String = ""
            Dim strError As String = ""

            If solicitarMotivo Then

                strMotivo = IngresarMotivo()

            End If

            ' ChangeStatusOrder reports failure through strError, which is passed ByRef. Its
            ' return value is not used.
            Dim mens As String = api_zalritix.ChangeStatusOrder(Ord, newStatusId, strMotivo, strError)

            ' Any non-empty error text is turned into a generic exception. The API detail is not
            ' included.
            If Not String.IsNullOrWhiteSpace(strError) Then

                Throw New Exception("No se pudo cambiar el estado de la venta Web.")

            End If

        End Sub

        ''' <summary>
        ''' Sends state id 80 and then reverses the coin movements of the order. Finally it resends
        ''' the order's products to the web, so their web data is uploaded again.
        ''' </summary>
        Public Shared Sub CambiarEstadoOrderCancelada(Ord As ent_zalritix.order, solicitarMotivo As Boolean)

            Dim newStatusId As String = "80"
            Dim strMotivo As String = ""
            Dim strError As String = ""

            If solicitarMotivo Then

                strMotivo = IngresarMotivo()

            End If

            Dim mens As String = api_zalritix.ChangeStatusOrder(Ord, newStatusId, strMotivo, strError)

            If Not String.IsNullOrWhiteSpace(strError) Then

                Throw New Exception("No se pudo cambiar el estado de la venta Web.")

            End If

            Dim lstProductos As List(Of Integer)
            Dim lstProductosEnt As List(Of producto)

            Dim dcTordatiasSumados As Decimal? = 0
            Dim dcTordatiasUsados As Decimal? = 0

            ' Fetches the tordatias summary for the order. It holds the amounts credited to the
            ' user (Sumados) and spent by the user (Usados).
            Dim c = api_zalritix.getTordatiasOrderId(Ord.Id)

            dcTordatiasSumados = c.tordatiasUser.tordatiaSumados
            dcTordatiasUsados = c.tordatiasUser.tordatiaUsados

            ' Credited coins are taken back with a negated amount. For example, Sumados 150 sends
            ' yc = -150.
            If dcTordatiasSumados.HasValue AndAlso dcTordatiasSumados <> 0 Then

                Dim dcs As New ent_zalritix.tordatias
                dcs.userId = c.tordatiasUser.userId
                dcs.orderId = c.orderId
                dcs.yc = (-1) * dcTordatiasSumados.Value
                dcs.descripcion = $"POR CANCELACIÓN DE ORDER {Ord.Id}"
                dcs.habilitado = True
                api_zalritix.SendTordatiaUser(dcs, strError)

            End If

            ' Spent coins are given back as a positive amount whatever their stored sign. For
            ' example, Usados -80 or 80 both send yc = 80.
            If dcTordatiasUsados.HasValue AndAlso dcTordatiasUsados <> 0 Then

                Dim dcu As New ent_zalritix.tordatias
                dcu.userId = c.tordatiasUser.userId
                dcu.orderId = c.orderId
                dcu.yc = Math.Abs(dcTordatiasUsados.Value)
                dcu.descripcion = $"POR CANCELACIÓN DE ORDER {Ord.Id}"
                dcu.habilitado = True
                api_zalritix.SendTordatiaUser(dcu, strError)

            End If

            ' Products are matched to local entities by web product id before they are resent.
            lstProductos = Ord.orderItems.Select(Function(i) i.productId).ToList
            lstProductosEnt = modEntities.producto.FillListByWebIds(lstProductos, ClsVariablesSesion.Instancia.getConn, Nothing)

            ReenviarProductos(lstProductosEnt)

            ' strError is shared by both SendTordatiaUser calls. A reversal error is raised only
            ' here, after the products have already been resent and after the state change is
            ' done.
            If Not String.IsNullOrWhiteSpace(strError) Then
                Throw New Exception($"No se pudieron revertir los tordatias de la venta Web {Ord.Id}.{vbNewLine}Detalle: {strError}")
            End If

        End Sub

        ''' <summary>
        ''' Uploads the given products on a background task while a progress form is shown. The
        ''' calling UI thread stays responsive through DoEvents. It reports a summary in a message
        ''' box.
        ''' </summary>
        Private Shared Sub ReenviarProductos(lstProd As List(Of producto))

            Dim frmEspera As Form = New Form

            frmEspera = FuncUtiles.CargarBarraDeProgreso($"Se están actualizando los datos en la web...")

            Dim mensColor As String = ""
            Dim mensaje As String = ""
            Dim huboError As Boolean = False

            ' The lambda captures mensaje and huboError. They are read after the loop below
            ' confirms the task has finished, so they are complete when shown.
            Dim taskGuardarDatos As New Task(Sub()
                                                 api_zalritix.SendProducts(lstProd, mensColor)

                                                 If String.IsNullOrWhiteSpace(mensColor) Then
                                                     mensaje = $"Se enviaron correctamente todos los productos al sistema de Venta Web."
                                                 Else
                                                     mensaje = $"No se pudieron subir al sistema de Venta Web los datos de uno o varios productos. Detalle: {vbNewLine}{vbNewLine}{mensColor}{vbNewLine}{vbNewLine}"
                                                     huboError = True
                                                 End If


                                                 ' Each variant (padre_producto_id > 0) also resends
                                                 ' its parent on its own. A parent shared by several
                                                 ' items is sent once per item, and each failure adds
                                                 ' its own detail.
                                                 For Each p In lstProd

                                                     If p.padre_producto_id > 0 Then

                                                         mensColor = ""
                                                         api_zalritix.SendProduct(p.PadreProducto, mensColor)

                                                         If Not String.IsNullOrWhiteSpace(mensColor) Then
                                                             mensaje += $"No se pudieron subir al sistema de Venta Web los datos del Producto Padre {p.PadreProducto.descripcion}. Detalle: " & vbNewLine & vbNewLine & mensColor
                                                             huboError = True
                                                         End If

                                                     End If
                                                 Next

                                                 ' Lists products that have a zero sale price or no
                                                 ' photo marked as an image. The message names them
                                                 ' so the user knows why they won't be visible.
                                                 Dim lstSinFotos As List(Of producto) = lstProd.FindAll(Function(x) x.vPrecioVta = 0 OrElse Not x.vLstFotos.Exists(Function(y) y.vEsImagen))
                                                 Dim Productos As String = String.Join(" | ", lstSinFotos.Select(Function(x) x.descripcion))

                                                 If lstSinFotos.Any Then mensaje += $"Los siguientes productos no estarán visibles porque no poseen precio o imágenes: {Productos}."

                                             End Sub)

            taskGuardarDatos.Start()

            ' The UI thread spins here, pumping window messages so the progress form repaints,
            ' until the task completes.
            While taskGuardarDatos.Status <> TaskStatus.RanToCompletion

                Application.DoEvents()

                ' On failure the progress form is closed first. The task's exception, which wraps
                ' the original error, is then thrown to the caller.
                If taskGuardarDatos.IsFaulted Then

                    FuncUtiles.CerrarBarraDeProgreso(frmEspera)
                    Throw taskGuardarDatos.Exception

                End If

            End While

            FuncUtiles.CerrarBarraDeProgreso(frmEspera)

            If Not String.IsNullOrWhiteSpace(mensaje) Then

                ' The icon is a warning when the batch send or any parent send failed.
                Dim iconMje As Object = IIf(huboError, MessageBoxIcon.Warning, MessageBoxIcon.Information)

                MessageBox.Show($"{mensaje}.", "Atención", MessageBoxButtons.OK, iconMje)

            End If

        End Sub

        ''' <summary>
        ''' Sends state id 40 with the reason "Factura Nro" and the invoice's formatted number.
        ''' </summary>
        Public Shared Sub CambiarEstadoOrderFacturada(Ord As ent_zalritix.order, f As factura)

            Dim newStatusId As String = "40"
            Dim strError As String = ""

            Dim mens As String = api_zalritix.ChangeStatusOrder(Ord, newStatusId, $"Factura Nro {f.v_PrefijoTipoNro}", strError)

            If Not String.IsNullOrWhiteSpace(strError) Then

                Throw New Exception("No se pudo cambiar el estado de la venta Web.")

            End If

        End Sub

        ''' <summary>
        ''' Works only for invoices whose id_pago_web extra equals "Mobbex". It looks up Mobbex
        ''' operations by the web order reference, stores the card data on the invoice, and creates
        ''' card records for payments that have none.
        ''' </summary>
        Public Shared Sub ObtenerDatosMobbex(Fc As factura)

            Dim mbbOrderInfo As New MobbexOrderInfo

            If Fc.getAdicional("id_pago_web") IsNot Nothing AndAlso Fc.getAdicional("id_pago_web") = "Mobbex" Then

                EscribirLinea("Obtengo los datos de Mobbex para guardarlos")

                Dim client = New RestClient("https://api.mobbex.com")
                Dim request = New RestRequest("/p/entity/operations", Method.GET)

                request.AddHeader("x-api-key", "YOUR_MOBBEX_API_KEY")
                request.AddHeader("x-access-token", "YOUR_MOBBEX_ACCESS_TOKEN")

                Dim jsOrderInfo As IRestResponse

                Dim Reference As String

                ' The reference sent to Mobbex is the invoice's id_web_order extra value. Results
                ' are limited to the first page of 20 operations.
                Reference = Fc.getAdicional("id_web_order")

                request.AddParameter("reference", Reference)
                request.AddParameter("page", 0)
                request.AddParameter("limit", 20)

                jsOrderInfo = client.Execute(request)

                ' HTTP 200, 201 and 202 count as success. Any other status is only logged, and the
                ' invoice stays untouched.
                If jsOrderInfo.StatusCode = HttpStatusCode.OK Or
                   jsOrderInfo.StatusCode = HttpStatusCode.Created Or
                   jsOrderInfo.StatusCode = HttpStatusCode.Accepted Then

                    Dim JsonRespuesta As String = jsOrderInfo.Content
                    mbbOrderInfo = JsonConvert.DeserializeObject(Of MobbexOrderInfo)(JsonRespuesta)

                    ' Each returned operation writes its own card_number and sourceName to the
                    ' invoice and saves it. With several operations, the last one's values remain.
                    For Each doc In mbbOrderInfo.data.docs

                        Fc.setAdicional("card_number", doc.card_number)
                        Fc.setAdicional("sourceName", doc.sourceName)
                        Fc.setAdicional("JsonMobbexInfo", String.Empty)
                        Fc.Update(ClsVariablesSesion.Instancia.getConn, Nothing)

                        For Each pg In Fc.lst_Pago

                            ' Only payments whose card record has id 0 get one. Existing card
                            ' records are left as they are.
                            If pg.PagoTarjeta.id = 0 Then

                                ' The bank card is matched by the first six characters of the card
                                ' number against the codigo of the known bank cards.
                                Dim tcb = ClsEnumerados.Instancia.lstTarjetaBanco.Find(Function(x) x.codigo = Left(doc.card_number, 6))

                                If tcb IsNot Nothing Then

                                    ' The card record takes the payment's id, and its date and due
                                    ' date come from the invoice.
                                    pg.PagoTarjeta.pago_id = pg.id
                                    pg.PagoTarjeta.fecha = Fc.fecha
                                    pg.PagoTarjeta.vencimiento = Fc.vencimiento
                                    pg.PagoTarjeta.tarjeta_banco_id = tcb.id
                                    pg.PagoTarjeta.lote_id = 2

                                    ' Inserted on the session connection with no transaction, so
                                    ' each insert stands alone, like the invoice Update above.
                                    pg.PagoTarjeta.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)

                                Else

                                    EscribirLinea($"No encontre el bin {doc.card_number} de {doc.sourceName}")

                                End If

                            End If

                        Next

                    Next

                Else

                    EscribirLinea($"Error en la solicitud a Mobbex: {jsOrderInfo.StatusDescription}")

                End If

            End If

        End Sub

        ''' <summary>
        ''' Resolves the web order from the invoice's id_web and sends state id 60. A missing order
        ''' or an API error both throw, and the message names the invoice number.
        ''' </summary>
        Public Shared Sub CambiarEstadoOrderDespachada(f As factura)

            Dim ord = api_zalritix.getOrder(f.id_web)

            If ord IsNot Nothing AndAlso ord.Id > 0 Then

                Dim newStatusId As String = "60"
                Dim strError As String = ""

                Dim mens As String = api_zalritix.ChangeStatusOrder(ord, newStatusId, $"Factura Nro {f.v_PrefijoTipoNro}", strError)

                If Not String.IsNullOrWhiteSpace(strError) Then

                    Throw New Exception($"No se pudo cambiar el estado de la venta Web: Factura Nro {f.v_PrefijoTipoNro} Orden Id {ord.Id}.{vbNewLine}Detalle: {strError}")

                End If

            Else

                Throw New Exception($"No se encontró la venta Web asociada a la Factura Nro {f.v_PrefijoTipoNro}.")

            End If

        End Sub

        ''' <summary>
        ''' Returns full details of the orders in web state "1", fetching each listed order again by
        ''' id. The result is not stored in lstOrder.
        ''' </summary>
        Public Function CargarOrdersNuevas() As List(Of ent_zalritix.order)

            Dim lstOrden As New List(Of ent_zalritix.order)

            ' Both ends of the range are the database default DateTime. The range that results is
            ' decided inside getOrders.
            Dim desde As DateTime = CType(dbCOLUMNS.getDefaultValue(GetType(DateTime)), DateTime)
            Dim hasta As DateTime = CType(dbCOLUMNS.getDefaultValue(GetType(DateTime)), DateTime)

            Dim lstOrdersApi As List(Of ent_zalritix.order) = api_zalritix.getOrders("1", 0, desde, hasta)

            For Each ord In lstOrdersApi

                Dim t = api_zalritix.getOrder(ord.Id)
                lstOrden.Add(t)

            Next

            Return lstOrden

        End Function

        ''' <summary>
        ''' Builds a tab-separated feed of web products that have stock in web deposits, writes it
        ''' to the temp folder and uploads it by SFTP. The host, user, password and port come from
        ''' parameters.
        ''' </summary>
        Public Shared Sub GenerarArchivoMerchatCenter(strErrores As String)

            Dim lstProductosCantidades As List(Of modEntities.producto_cantidad) = New List(Of modEntities.producto_cantidad)
            Dim lstProd As New List(Of ent_zalritix.product)

            Console.WriteLine(vbNewLine & "Buscando los productos que hay en stock")

            ' Only deposits flagged vEsWebAdic are searched. Each result carries its local product
            ' entity.
            lstProductosCantidades = producto_cantidad.FillListByFilter("", "", "", 0, "", False, False, False, 0, False, False, "", Nothing, "", 0,
                                                                        ClsEnumerados.Instancia.lst_Deposito.FindAll(Function(x) x.vEsWebAdic).Select(Function(y) y.id).ToList,
                                                                        True)

            Console.WriteLine(vbNewLine & "Buscando los productos de la web")

            For Each lP In lstProductosCantidades

                ' Products without a web id are skipped. The rest are fetched from the web, and
                ' the local entity is attached for description and brand.
                If lP.Producto.id_web > 0 Then
                    Dim p = api_zalritix.getProduct(lP.Producto.id_web)
                    p.producto = lP.Producto
                    lstProd.Add(p)
                End If

            Next

            'Crear txt

            Dim producttxt As String = $"id{vbTab}title{vbTab}description{vbTab}link{vbTab}price{vbTab}sale_price{vbTab}availability{vbTab}image_link{vbTab}gtin{vbTab}mpn{vbTab}brand{vbTab}{vbNewLine}"


            ' Each row follows the header column order: id, title, description, link, price,
            ' sale_price, availability, image_link, gtin, mpn (filled with the sku) and brand.
            For Each p In lstProd

                producttxt += $"{p.Id}{vbTab}"
                ' Newlines in text fields become spaces so that each product stays on one feed
                ' line.
                producttxt += $"{p.name.Replace(vbNewLine, " ")}{vbTab}"
                producttxt += $"{p.producto.detalles.Replace(vbNewLine, " ")}{vbTab}"
                ' Product and image links are the API URL prefix, a slash, and the slug or
                ' thumbnail path.
                producttxt += $"{api_zalritix.vPrefijoUrl}/{p.slug}{vbTab}"
                ' Prices use the invariant culture and get " ARS" appended: 1234.5 prints as
                ' "1234.5 ARS".
                producttxt += String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} ARS{1}", p.price, vbTab)
                ' The sale price column is filled only when both promotion dates are set,
                ' specialPrice is above 0 and now falls inside the window. Otherwise the cell is
                ' left empty and only its tab is written, which keeps later columns aligned.
                If (Not p.specialPriceStart = Nothing AndAlso Not p.specialPriceEnd = Nothing AndAlso p.specialPrice > 0) AndAlso (Date.Parse(p.specialPriceStart) <= Now And Date.Parse(p.specialPriceEnd) >= Now) Then

                    producttxt += String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} ARS{1}", p.specialPrice, vbTab)

                Else

                    producttxt += $"{vbTab}"

                End If

                ' Availability follows the web published flag, not the stock quantity.
                If p.isPublished = True Then

                    producttxt += $"in_stock{vbTab}"

                Else

                    producttxt += $"out_of_stock{vbTab}"

                End If

                producttxt += $"{api_zalritix.vPrefijoUrl}/{p.thumbnailImageUrl}{vbTab}"
                producttxt += $"{p.gtin}{vbTab}"
                producttxt += $"{p.sku}{vbTab}"
                producttxt += $"{p.producto.v_Marca.Replace(vbNewLine, " ")}"
                producttxt += vbNewLine

            Next

            Console.WriteLine(vbNewLine & "Subiendo archivo al SFTP")

            Dim nmeArch As String = "productos.txt"
            Dim pathTemp As String = My.Computer.FileSystem.SpecialDirectories.Temp

            ' Overwrites productos.txt in the temp folder on each run (append is False).
            My.Computer.FileSystem.WriteAllText($"{pathTemp}/{nmeArch}", producttxt, False)

            Dim host As String = parametro.GetValor("HOST_SFTP",
                                                    "partnerupload.google.com",
                                                    "Host donde se va a subir el archivo por SFTP",
                                                    ClsEnumerados.Acceso.ADMINISTRACION,
                                                    "SFTP")

            Dim user As String = parametro.GetValor("USUARIO_SFTP",
                                                    "xxxxxxxx",
                                                    "Usuario del SFTP",
                                                    ClsEnumerados.Acceso.ADMINISTRACION,
                                                    "SFTP")

            Dim passw As String = parametro.GetValor("CLAVE_SFTP",
                                                     "xxxxxxxx",
                                                     "Clave del SFTP",
                                                     ClsEnumerados.Acceso.ADMINISTRACION,
                                                     "SFTP")

            Dim port As String = parametro.GetValor("PORT_SFTP",
                                                    "19321",
                                                    "Puerto del SFTP, dejar vacio si es por defecto",
                                                    ClsEnumerados.Acceso.ADMINISTRACION,
                                                    "SFTP")

            ' An empty port parameter falls back to 22. Any other value must parse as an integer,
            ' or CInt throws.
            FuncUtiles.SubirArchivoSFTP(host, user, passw, If(String.IsNullOrWhiteSpace(port), 22, CInt(port)), pathTemp, nmeArch)


        End Sub

        ''' <summary>
        ''' Set at the start of each import from a parameter. When False, AvanzarConsola waits for a
        ''' key press after each user.
        ''' </summary>
        Private Shared ejecucionContinuaClientes As Boolean

        ''' <summary>
        ''' Imports web users changed since the last import date. Each user is saved in its own
        ''' transaction, so one failure does not undo the others. Users that fail can move the next
        ''' start date back so they are fetched again. At the end it stores the new date and writes
        ''' the log to the desktop.
        ''' </summary>
        Public Shared Sub ImportarClientesNuevos(ByRef strErrores As String)

            ' Starts a fresh shared log for this run. GuardarLogPagos and the final log file both
            ' read this buffer.
            strMensajes = ""
            Dim mjeError As String = ""

            ' A parameter value of "1", which is also its default, means no pauses between users.
            ' Any other value turns the pauses on.
            ejecucionContinuaClientes = ("1" = parametro.GetValor("IMPORTACION CONTINUA DE CLIENTES WEB",
                                                                  "1",
                                                                  "1=El proceso de importacion de clientes de la WEB es continua, sin participacion del usuario. 0=Requiere que el usuario presione ENTER entre cada cliente para continuar.",
                                                                  ClsEnumerados.Acceso.ADMINISTRACION,
                                                                  "IMPORTACION"))

            Dim strUltimaImportacion As String = parametro.GetValor("ULTIMA IMPORTACION CLIENTES",
                                                          "",
                                                          "Fecha de la última importación de clientes.",
                                                          ClsEnumerados.Acceso.ADMINISTRACION,
                                                          "IMPORTACION")

            ' An empty or unparseable stored date leaves the DateTime default, so every user is
            ' requested. In that case ActualizarFechaNuevaActualizacion leaves fechaNuevaProxima
            ' alone.
            Dim fechaUltimaImportacion As DateTime = Nothing
            DateTime.TryParse(strUltimaImportacion, fechaUltimaImportacion)

            ' Taken before the fetch, so users changed while this run is going on fall inside the
            ' next run's range.
            Dim fechaNuevaProxima As DateTime = ClsMain.FechaHora

            EscribirLinea(vbNewLine)
            EscribirLinea($"Buscando usuarios (clientes) dados de alta o modificados a partir de la fecha {fechaUltimaImportacion}..." & vbNewLine)

            Dim api As New ClsZalritix
            api.BuscarUsers(fechaUltimaImportacion)

            EscribirLinea("Se encontraron " & api.lstUsers.Count & " usuarios." & vbNewLine)

            For Each usu In api.lstUsers

                mjeError = ""

                EscribirLinea($"* {usu.fullName} DNI: {usu.numeroDocumento} TIPO: {usu.tipoDocumento}")

                Dim guardadoOk As Boolean = False

                ' Each user runs in its own transaction. The branch lookup, the entity, user and
                ' client saves, and any country, province or locality created along the way are
                ' committed or rolled back together.
                ClsVariablesSesion.Instancia.IniciarTrn()

                Try

                    ' Must run before ImportarCliente. It may switch the session branch, and
                    ' ImportarCliente reads that session branch when it creates the client.
                    Dim suc = ObtenerSucursalCliente(usu, mjeError, fechaUltimaImportacion, fechaNuevaProxima)

                    ' No usable branch means rollback and skip. ObtenerSucursalCliente has already
                    ' logged it and moved the next date back. Continue For also skips the pause
                    ' for this user.
                    If suc Is Nothing OrElse suc.id = 0 Then
                        ClsVariablesSesion.Instancia.getTrn.Rollback()
                        Continue For
                    End If

                    ImportarCliente(usu, mjeError, fechaUltimaImportacion, fechaNuevaProxima)

                    ClsVariablesSesion.Instancia.getTrn.Commit()
                    guardadoOk = True

                Catch ex As Exception

                    ' A failed user is rolled back and logged, and the next start date is moved
                    ' back so a later run picks that user up again.
                    ClsVariablesSesion.Instancia.getTrn.Rollback()

                    Dim msgError As String = $"--- Ocurrió un error y no se pudo guardar el cliente. Detalle {ex.Message}"
                    EscribirLinea(msgError)

                    ' Example: last import at T0, this run started at T2, and a user created at T1
                    ' (T0 ≤ T1 < T2) fails. The stored date becomes T1, so that user falls inside
                    ' the next run's range.
                    ActualizarFechaNuevaActualizacion(usu, fechaUltimaImportacion, fechaNuevaProxima)

                End Try

                If guardadoOk Then

                    EscribirLinea("--- Guardado con éxito el cliente.")

                End If

                EscribirLinea(vbNewLine)

                AvanzarConsola()

            Next

            ' Saved after the loop, and possibly moved earlier by failures, so no failed or
            ' skipped user is lost to the next run.
            parametro.SetValor("ULTIMA IMPORTACION CLIENTES",
                               fechaNuevaProxima,
                               "Fecha de la última importación de clientes.",
                               0,
                               ClsEnumerados.Acceso.ADMINISTRACION,
                               "IMPORTACION")

            EscribirLinea("Proceso finalizado.")
            EscribirLinea($"Actualizado el parámetro ULTIMA IMPORTACION CLIENTES a la fecha: {fechaNuevaProxima}.")
            EscribirLinea("")

            ' The log file name includes the current tick count, so each run writes a new file on
            ' the desktop.
            FuncUtiles.CrearArchivoTxt(False,
                                       "",
                                       My.Computer.FileSystem.SpecialDirectories.Desktop,
                                       strMensajes,
                                       $"logClienesZalritix{ClsMain.FechaHora.Ticks}.txt",
                                       ".txt",
                                       Nothing,
                                       False)

            AvanzarConsola()

        End Sub

        ''' <summary>
        ''' Imports one web user as user, entity, client and default client address, and then adds
        ''' the user's other addresses. The optional date arguments are not used here. It returns
        ''' Nothing when no client could be resolved.
        ''' </summary>
        Public Shared Function ImportarCliente(usu As ent_zalritix.User, ByRef mjeError As String, Optional fechaABuscar As DateTime = Nothing, Optional ByRef nuevaFecha As DateTime = Nothing) As modEntities.cliente

            Dim shippingAddress As New ent_zalritix.Address

            ' The default shipping address is found by id in the user's address list. A missing id
            ' or no match both fall back to an empty Address.
            If usu.defaultShippingAddressId.HasValue Then

                shippingAddress = usu.address.Find(Function(x) x.userAddressId = usu.defaultShippingAddressId)

            End If

            If shippingAddress Is Nothing Then

                shippingAddress = New ent_zalritix.Address

            End If

            Dim strApellido As String = String.Empty

            If Not usu.surname Is Nothing Then

                strApellido = usu.surname

            End If

            Dim strNombre As String = String.Empty

            If Not usu.name Is Nothing Then

                strNombre = usu.name

            End If

            ' When both surname and name are missing, fullName goes into the surname so the entity
            ' still has a name.
            If strApellido.Length = 0 And strNombre.Length = 0 Then strApellido = usu.fullName

            ' The client is created under the current session branch, which ObtenerSucursalCliente
            ' may have just changed.
            Dim sucCliente = ObtenerUsuarioCrearClienteSucursal(usu.Id,
                                                        strApellido,
                                                        strNombre,
                                                        usu.numeroDocumento,
                                                        usu.tipoDocumento,
                                                        usu.email,
                                                        usu.phoneNumber,
                                                        usu.createdOn,
                                                        usu.LatestUpdatedOn,
                                                        usu.vendorId,
                                                        usu.roleIds,
                                                        usu.customerGroupIds,
                                                        shippingAddress,
                                                        ClsVariablesSesion.Instancia.Sucursal,
                                                                        usu.ivaCondition)

            ' cliente_id above 0 means the client was resolved. The returned client_sucursal may
            ' still be unsaved if the default address had no id.
            If sucCliente.cliente_id > 0 Then

                For Each adrs In usu.address

                    ' Addresses flagged as the default are skipped here. The default one was
                    ' already handled through ObtenerUsuarioCrearClienteSucursal.
                    If Not adrs.isDefaultShippingAddress Then

                        ObtenerCrearClienteSucursal(sucCliente.Cliente, adrs)

                    End If

                Next

                Return sucCliente.Cliente

            Else

                EscribirLinea("--- No se tiene el cliente para insertar sus direcciones.")

            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Chooses the branch for a user. First it looks for an active sales branch (vVentasAdic)
        ''' whose locality has the user's web district id, then for any active sales branch. The
        ''' session is switched to the chosen branch. It returns Nothing, sets mjeError and moves
        ''' the next date back when neither exists.
        ''' </summary>
        Private Shared Function ObtenerSucursalCliente(usu As ent_zalritix.User, ByRef mjeError As String, fechaABuscar As DateTime, ByRef nuevaFecha As DateTime) As modEntities.sucursal

            Dim sucCliente As New modEntities.sucursal

            Dim shippingAddress As ent_zalritix.Address = Nothing
            If usu.defaultShippingAddressId.HasValue Then
                shippingAddress = usu.address.Find(Function(x) x.userAddressId = usu.defaultShippingAddressId)
            End If
            If shippingAddress Is Nothing Then shippingAddress = New ent_zalritix.Address

            ' A missing or non-positive districtId skips the locality match and goes straight to
            ' the fallback.
            If shippingAddress IsNot Nothing AndAlso shippingAddress.districtId > 0 Then
                sucCliente = ClsEnumerados.Instancia.lst_SucursalActivas.Find(Function(x) x.vVentasAdic AndAlso x.Localidad.vIdWebAdic = shippingAddress.districtId)
            End If
            If sucCliente Is Nothing OrElse sucCliente.id = 0 Then

                sucCliente = ClsEnumerados.Instancia.lst_SucursalActivas.Find(Function(x) x.vVentasAdic)

                ' Reached only when there is no active sales branch at all, so every user in the
                ' run ends up here.
                If sucCliente Is Nothing OrElse sucCliente.id = 0 Then
                    ClsZalritix.EscribirLinea($"--- No se encontró una sucursal en la localidad '{shippingAddress.districtId} - {shippingAddress.districtName}, y tampoco una sucursal de tipo VENTA para asociar por defecto.")
                    mjeError = $"No se encontró una sucursal en la localidad '{shippingAddress.districtId} - {shippingAddress.districtName}' del cliente {usu.fullName}, y tampoco una sucursal de tipo VENTA para asociar por defecto."
                    ' Actualiza la nuevaFecha
                    ActualizarFechaNuevaActualizacion(usu, fechaABuscar, nuevaFecha)
                    Return Nothing
                Else
                    ClsZalritix.EscribirLinea($"--- Se lo asoció a una sucursal de tipo VENTA por defecto: {sucCliente.nombre}.")
                End If

            Else
                ClsZalritix.EscribirLinea($"--- Se lo asoció a la sucursal de su domicilio: {sucCliente.nombre}.")
            End If

            ' The session is switched only when the branch differs, which avoids reloading the
            ' session user for each client of the same branch.
            If ClsVariablesSesion.Instancia.Sucursal.id <> sucCliente.id Then SetearVariablesSesion(sucCliente)

            Return sucCliente

        End Function

        ''' <summary>
        ''' Moves nuevaFecha back to this user's date when that date is earlier. The user's date is
        ''' createdOn when the user was created after fechaAbuscar, otherwise LatestUpdatedOn.
        ''' Nothing happens when either date is the DateTime default.
        ''' </summary>
        Private Shared Sub ActualizarFechaNuevaActualizacion(usu As ent_zalritix.User, fechaAbuscar As DateTime, ByRef nuevaFecha As DateTime)

            If fechaAbuscar <> Nothing AndAlso nuevaFecha <> Nothing Then

                Dim fechasUsu As DateTime = CDate(IIf(usu.createdOn >= fechaAbuscar, usu.createdOn, usu.LatestUpdatedOn))

                ' Keeps the earliest date among all failed users, so the next run covers every one
                ' of them.
                If fechasUsu < nuevaFecha Then

                    nuevaFecha = fechasUsu
                    ClsZalritix.EscribirLinea($"---> Se movió la Nueva fecha de Actualización a: {nuevaFecha}.")

                End If

            End If

        End Sub

        ''' <summary>
        ''' Replaces lstUsers with the users the API returns for changes since fechaDesde.
        ''' </summary>
        Protected Sub BuscarUsers(fechaDesde As DateTime)

            lstUsers = api_zalritix.getUsers(fechaDesde)

        End Sub

        ''' <summary>
        ''' Finds the local user by web id, keeping only users whose sistema is "VENTA ONLINE", and
        ''' uses the first match or a new user. CrearActualizarUsuarioWeb then fills it in and saves
        ''' it.
        ''' </summary>
        Public Shared Function ObtenerCrearUsuarioWeb(id As Integer,
                                                      Apellido As String,
                                                      Nombre As String,
                                                      numeroDocumento As Double?,
                                                      tipoDocumento As String,
                                                      email As String,
                                                      phoneNumber As String,
                                                      createdOn As String,
                                                      latestUpdatedOn As String,
                                                      vendorId As Integer?,
                                                      roleIds() As Integer,
                                                      customerGroupIds() As Integer,
                                                      defaultAddress As ent_zalritix.Address, ivaCondition As Integer) As modEntities.usuario

            Dim u As New modEntities.usuario

            Dim lstU As List(Of modEntities.usuario) = usuario.FillListbyIdWeb(id, ClsVariablesSesion.Instancia.getConn)

            lstU = lstU.FindAll(Function(x) x.sistema = "VENTA ONLINE")

            If lstU.Count > 0 Then

                u = lstU.First

            End If

            u = CrearActualizarUsuarioWeb(u,
                                          id,
                                          Apellido,
                                          Nombre,
                                          numeroDocumento,
                                          tipoDocumento,
                                          email,
                                          phoneNumber,
                                          createdOn,
                                          latestUpdatedOn,
                                          vendorId,
                                          roleIds,
                                          customerGroupIds,
                                          defaultAddress, ivaCondition)

            Return u

        End Function

        ''' <summary>
        ''' Saves the entity first and writes the user only when the entity has an id. Otherwise the
        ''' user comes back as passed and is not saved.
        ''' </summary>
        Public Shared Function CrearActualizarUsuarioWeb(u As modEntities.usuario,
                                                         id As Integer,
                                                         Apellido As String,
                                                         Nombre As String,
                                                         numeroDocumento As Double?,
                                                         tipoDocumento As String,
                                                         email As String,
                                                         phoneNumber As String,
                                                         createdOn As String,
                                                         latestUpdatedOn As String,
                                                         vendorId As Integer?,
                                                         roleIds() As Integer,
                                                         customerGroupIds() As Integer,
                                                         defaultAddress As ent_zalritix.Address, ivaCondition As Integer) As modEntities.usuario

            Dim e As entidad = ObtenerCrearActualizarEntidad(u,
                                                                      id,
                                                                      Apellido,
                                                                      Nombre,
                                                                      numeroDocumento,
                                                                      tipoDocumento,
                                                                      email,
                                                                      phoneNumber,
                                                                      createdOn,
                                                                      latestUpdatedOn,
                                                                      vendorId,
                                                                      roleIds,
                                                                      customerGroupIds,
                                                                      defaultAddress, ivaCondition)


            If e IsNot Nothing AndAlso e.id > 0 Then

                Dim strMje As String = "Se creó el usuario."

                ' A new user gets the entity link, an empty password, PROFESIONAL access and the
                ' "VENTA ONLINE" system, and is marked "N". An existing user keeps those fields
                ' and is marked "U".
                If u.id = 0 Then

                    u.entidad_id = e.id
                    u.password = ""
                    u.superusuario = False
                    u.acceso = modEntities.ClsEnumerados.Acceso.PROFESIONAL
                    u.sistema = "VENTA ONLINE"
                    u.EstadoFila_usuario = "N"

                Else

                    u.EstadoFila_usuario = "U"
                    strMje = "Se actualizó el usuario."

                End If

                u.Entidad = e
                ' The login is the web email, so it is refreshed from the web on every import.
                u.usuario = email
                u.activo = True
                u.vIdWebAdic = id

                ' Runs inside the caller's session transaction and is undone if the import of this
                ' user rolls back.
                u.InsertUpdate(ClsVariablesSesion.Instancia.getConn(), ClsVariablesSesion.Instancia.getTrn)

                EscribirLinea($"--- {strMje}")

            End If

            Return u

        End Function

        ''' <summary>
        ''' Reuses the user's entity when it has one, otherwise the first entity with the same web
        ''' id, otherwise a new entity. CrearActualizarEntidad then fills and saves it.
        ''' </summary>
        Public Shared Function ObtenerCrearActualizarEntidad(u As modEntities.usuario,
                                                                 id As Integer,
                                                                 Apellido As String,
                                                                 Nombre As String,
                                                                 numeroDocumento As Double?,
                                                                 tipoDocumento As String,
                                                                 email As String,
                                                                 phoneNumber As String,
                                                                 createdOn As String,
                                                                 latestUpdatedOn As String,
                                                                 vendorId As Integer?,
                                                                 roleIds() As Integer,
                                                                 customerGroupIds() As Integer,
                                                                 defaultAddress As ent_zalritix.Address, ivaCondition As Integer) As modEntities.entidad

            Dim ent As New modEntities.entidad


            If u.entidad_id > 0 Then

                ent = u.Entidad

            Else

                Dim lst As List(Of modEntities.entidad) = entidad.FillListbyIdWeb(id, ClsVariablesSesion.Instancia.getConn)
                If lst.Count > 0 Then
                    ent = lst.First
                End If

            End If

            ent = CrearActualizarEntidad(ent,
                                         id,
                                         Apellido,
                                         Nombre,
                                         numeroDocumento,
                                         tipoDocumento,
                                         email,
                                         phoneNumber,
                                         createdOn,
                                         latestUpdatedOn,
                                         vendorId,
                                         roleIds,
                                         customerGroupIds,
                                         defaultAddress, ivaCondition)

            Return ent

        End Function

        ''' <summary>
        ''' Copies web data onto the entity and saves it. It then adds a phone and a mail only when
        ''' no matching one exists, and finally sets the IVA category from ivaCondition.
        ''' </summary>
        Public Shared Function CrearActualizarEntidad(e As entidad,
                                                     id As Integer,
                                                     Apellido As String,
                                                     Nombre As String,
                                                     numeroDocumento As Double?,
                                                     tipoDocumento As String,
                                                     email As String,
                                                     phoneNumber As String,
                                                     createdOn As String,
                                                     latestUpdatedOn As String,
                                                     vendorId As Integer?,
                                                     roleIds() As Integer,
                                                     customerGroupIds() As Integer,
                                                     defaultAddress As ent_zalritix.Address, ivaCondition As Integer) As modEntities.entidad

            Dim strMail As String = email

            With e

                .vIdWebAdic = id
                .apellido = Apellido
                .nombre = Nombre
                ' The document type starts as D.N.I. and stays so on every path below. A valid
                ' CUIT also fills cuil.
                .tipo_documento = "D.N.I."

                If tipoDocumento = "CUIT" Then

                    If numeroDocumento IsNot Nothing Then

                        ' A valid CUIT is stored whole in cuil with RESPONSABLE INSCRIPTO. An
                        ' 11-digit one also gives the 8 middle digits as the document number:
                        ' 20123456783 gives "12345678".
                        If FuncUtiles.CuitValido(numeroDocumento) Then

                            .cuil = CStr(numeroDocumento)

                            .iva = "RESPONSABLE INSCRIPTO"

                            If numeroDocumento.ToString.Length = 11 Then

                                .nro_documento = numeroDocumento.ToString.Substring(2, 8)

                            End If

                        Else

                            ' An invalid CUIT goes into the document number. Values above
                            ' Integer.MaxValue are replaced by 11111111.
                            If numeroDocumento > Integer.MaxValue Then numeroDocumento = 11111111

                            .nro_documento = numeroDocumento
                            .tipo_documento = "D.N.I."

                        End If

                    End If

                Else

                    ' For other document types the number is copied unchanged when present. A
                    ' missing number leaves the field as it was.
                    If numeroDocumento IsNot Nothing Then

                        .nro_documento = numeroDocumento

                    End If

                End If

                ' Web creation and update times are kept as extra values on the entity.
                .setAdicional("createdOn", createdOn)
                .setAdicional("latestUpdatedOn", latestUpdatedOn)

                .tienemail = Not String.IsNullOrWhiteSpace(strMail)
                .tienetelefono = Not String.IsNullOrWhiteSpace(phoneNumber)

                .domicilio = defaultAddress.addressLine1

                Dim lz As localidad
                ' A district id above 0 maps to a locality found or created by
                ' ObtenerCrearLocalidad. Otherwise the locality of the current session branch is
                ' used.
                If defaultAddress IsNot Nothing AndAlso defaultAddress.districtId > 0 Then
                    lz = ObtenerCrearLocalidad(defaultAddress)
                    .localidad_id = lz.id
                Else
                    .localidad_id = ClsVariablesSesion.Instancia.Sucursal.localidad_id
                End If

                Dim strMje As String = "Se creó la entidad."

                If e.id > 0 Then

                    strMje = "Se actualizó la entidad."

                End If

                ' Saved before the phone and mail are added, because new phone and mail rows take
                ' the entity id.
                .InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)

                EscribirLinea($"--- {strMje}")

                If Not String.IsNullOrWhiteSpace(phoneNumber) Then

                    AsociarTelefonoEntidad(e, phoneNumber, $"{Apellido} {Nombre}")

                End If

                If Not String.IsNullOrWhiteSpace(strMail) Then

                    ' Mail match is trimmed and case-insensitive against the mails the entity
                    ' already has.
                    Dim ml As modEntities.mail = e.lstMail.Find(Function(x) x.v_email.Trim.ToLower = strMail.Trim.ToLower)

                    If ml Is Nothing Then

                        Dim partesMail As String() = strMail.Split("@")

                        ' The mail is split on "@". Exactly two parts gives direccion (before) and
                        ' dominio (after). A value with no "@" or several is not stored.
                        If partesMail.Count = 2 Then

                            ml = New modEntities.mail
                            ml.entidad_id = .id
                            ml.direccion = partesMail(0)
                            ml.dominio = partesMail(1)
                            ml.contacto = strMail

                            .lstMail.Add(ml)

                            ml.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                            EscribirLinea("--- Se agrego el mail.")

                        End If


                    End If

                End If

                ' ivaCondition 1 to 4 maps to CONSUMIDOR FINAL, MONOTRIBUTISTA, RESPONSABLE
                ' INSCRIPTO and EXENTO. Any other value leaves iva as set above.
                If ivaCondition = 1 Then
                    .iva = "CONSUMIDOR FINAL"
                ElseIf ivaCondition = 2 Then
                    .iva = "MONOTRIBUTISTA"
                ElseIf ivaCondition = 3 Then
                    .iva = "RESPONSABLE INSCRIPTO"
                ElseIf ivaCondition = 4 Then
                    .iva = "EXENTO"
                End If

            End With

            Return e

        End Function

        ''' <summary>
        ''' Splits a free-text phone into area code and number at the first non-digit after the
        ''' first character. It inserts a telefono only when the entity has none with the same area
        ''' code and number joined together.
        ''' </summary>
        Private Shared Sub AsociarTelefonoEntidad(e As entidad, phoneNumber As String, contactName As String)

            phoneNumber = phoneNumber.Trim.ToLower

            Dim codArea As String = ""
            Dim Numero As String = ""

            ' The first character is skipped in the search so that a leading symbol such as "+"
            ' does not count as the separator.
            Dim otrosCaracteres As List(Of Char) = phoneNumber.Substring(1).ToList
            Dim cHay As Char = otrosCaracteres.Find(Function(x) Not IsNumeric(x))
            If cHay <> Nothing Then
                Dim lugar As Integer = phoneNumber.Substring(1).IndexOf(cHay)
                ' "12-345678": the separator is at index 1 of the rest, the first char is a digit,
                ' so the area code is "12" and the number is "345678". "+12 3456": the "+" is
                ' dropped, so the area code is "12" and the number is "3456".
                If IsNumeric(phoneNumber.Chars(0)) Then
                    codArea = phoneNumber.Substring(0, (lugar + 1)).Trim
                Else
                    codArea = phoneNumber.Substring(1, (lugar + 1)).Trim
                End If
                Numero = phoneNumber.Substring(lugar + 2)
            Else
                ' With no separator the whole string is the number and the area code stays empty.
                Numero = phoneNumber
            End If

            ' Existing phones are compared with area code and number joined, trimmed and
            ' lowercased, against the split values.
            Dim tel As telefono = e.lst_Telefono.Find(Function(x) x.cod_area.Trim.ToLower & x.numero.Trim.ToLower = codArea & Numero)

            If tel Is Nothing Then

                tel = New telefono

                tel.entidad_id = e.id
                tel.Entidad = e
                tel.EstadoFila = "N"
                tel.observaciones = contactName
                tel.tipo = "PARTICULAR"
                tel.cod_area = codArea
                tel.numero = Numero

                e.lst_Telefono.Add(tel)

                tel.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                EscribirLinea($"--- Se agregó el telefono: {phoneNumber}")

            End If

        End Sub

        ''' <summary>
        ''' Finds the client by the user's entity id, or creates one that shares the entity id as
        ''' its own id. Web id and legajo are set from the user's web id, and the client is saved in
        ''' the session transaction.
        ''' </summary>
        Public Shared Function ObtenerCrearCliente(u As modEntities.usuario, suc As modEntities.sucursal, createdOn As String) As modEntities.cliente

            Dim cli As New modEntities.cliente
            ' createdOn must parse as a date. DateTime.Parse throws otherwise, which makes the
            ' caller roll back this user.
            Dim fechaCreacion As DateTime = DateTime.Parse(createdOn)

            cli.FillBycliente(u.entidad_id, ClsVariablesSesion.Instancia.getConn)
            Dim msje As String = "Se creó el cliente."

            cli.Entidad = u.Entidad

            ' entidad_id still 0 after the lookup means no client row exists for this entity.
            If cli.entidad_id = 0 Then

                cli.entidad_id = u.entidad_id
                ' The client key equals the entity key. ObtenerUsuarioCrearClienteSucursal tests
                ' this id to decide whether addresses are created.
                cli.id = u.entidad_id
                cli.sucursal_id = suc.id
                cli.profesion_id = 1
                cli.ocupacion_id = 1
                cli.EstadoFila_cliente = "N"
                cli.fecha_alta = fechaCreacion
                cli.cargarPropiedadesEntidad(cli.Entidad)

            Else

                cli.EstadoFila_cliente = "U"
                msje = "Se actualizó el cliente."

            End If

            ' legajo and web id both take the web user id, on new and existing clients alike.
            cli.legajo = u.vIdWebAdic
            cli.vIdWebAdic = u.vIdWebAdic

            cli.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)

            EscribirLinea($"--- {msje}")

            Return cli

        End Function

        ''' <summary>
        ''' Creates or updates a client address for a web address with a positive id. Matching is by
        ''' web address id within the client's list, and a new one is appended to that list. Without
        ''' an address id or a client entity it returns an unsaved object.
        ''' </summary>
        Public Shared Function ObtenerCrearClienteSucursal(c As modEntities.cliente, address As ent_zalritix.Address) As modEntities.cliente_sucursal

            Dim ent As New modEntities.cliente_sucursal

            If address.userAddressId > 0 AndAlso c.entidad_id > 0 Then

                ent = c.lst_Cliente_sucursal.Find(Function(x) x.vIdWebAdic = address.userAddressId)

                If ent Is Nothing Then

                    ent = New modEntities.cliente_sucursal
                    ent.vIdWebAdic = address.userAddressId
                    c.lst_Cliente_sucursal.Add(ent)

                End If

                ent.Cliente = c

                ent.nombre = address.contactName
                ent.direccion = address.addressLine1.Trim

                ' Linked by entidad_id, which ObtenerCrearCliente makes equal to the client id.
                ent.cliente_id = c.entidad_id

                ' The locality comes from the address's district, creating the country, province
                ' and locality chain when needed.
                Dim lzn As modEntities.localidad = ObtenerCrearLocalidad(address)
                ent.localidad_id = lzn.id

                ent.observaciones = address.phone

                ' Phone and reference are joined with " | " only when both are present. For
                ' example, "12-345678" and "door" give "12-345678 | door", and a reference alone
                ' gives just the reference.
                If Not String.IsNullOrWhiteSpace(ent.observaciones) AndAlso Not String.IsNullOrWhiteSpace(address.referencia) Then

                    ent.observaciones += " | "

                End If

                ent.observaciones += address.referencia

                ' The point is built only when longitude is present. A zone is looked up only when
                ' both coordinates are present, and otherwise zona_id is 0.
                If address.longitud IsNot Nothing Then

                    ent.punto = New punto(address.latitud, address.longitud)

                Else

                    ent.punto = New punto

                End If

                If address.latitud IsNot Nothing AndAlso address.longitud IsNot Nothing Then

                    ent.Zona = modEntities.zona.getZona(address.latitud, address.longitud)
                    ent.zona_id = ent.Zona.id

                Else

                    ent.zona_id = 0

                End If

                ent.setAdicional("tipo", address.addressTypeString)

                Dim Msje As String = $"Se creó la sucursal del cliente: Id={ent.vIdWebAdic} - {ent.direccion}"

                If ent.id > 0 Then

                    Msje = $"Se actualizó la sucursal del cliente: Id={ent.vIdWebAdic} - {ent.direccion}"

                End If

                ' Saved in the session transaction together with the rest of this user's import.
                ent.InsertUpdate(ClsVariablesSesion.Instancia.getConn(), ClsVariablesSesion.Instancia.getTrn)

                EscribirLinea($"--- {Msje}")

                ' The address phone is also added to the client's entity, with the address contact
                ' name as its note.
                If Not String.IsNullOrWhiteSpace(address.phone) Then

                    AsociarTelefonoEntidad(c.Entidad, address.phone, address.contactName)

                End If


            Else

                ' Not saved. cliente_id is still set, so ImportarCliente sees the client as
                ' resolved.
                ent.Cliente = c
                ent.cliente_id = c.id
                EscribirLinea("--- No se creó una sucursal para el cliente por no tener direcciones cargadas.")

            End If

            Return ent

        End Function

        ''' <summary>
        ''' Runs the chain user → client → client address for the default address under branch suc.
        ''' It returns an empty client address with cliente_id 0 when the user has no entity or the
        ''' client has no id.
        ''' </summary>
        Public Shared Function ObtenerUsuarioCrearClienteSucursal(id As Integer,
                                                      Apellido As String,
                                                      Nombre As String,
                                                      numeroDocumento As Double?,
                                                      tipoDocumento As String,
                                                      email As String,
                                                      phoneNumber As String,
                                                      createdOn As String,
                                                      latestUpdatedOn As String,
                                                      vendorId As Integer?,
                                                      roleIds() As Integer,
                                                      customerGroupIds() As Integer,
                                                      defaultAddress As ent_zalritix.Address,
                                                      suc As modEntities.sucursal, ivaCondition As Integer) As modEntities.cliente_sucursal

            Dim ent As New modEntities.cliente_sucursal
            Dim c As New modEntities.cliente

            Dim u As modEntities.usuario = ObtenerCrearUsuarioWeb(id,
                                         Apellido,
                                         Nombre,
                                         numeroDocumento,
                                         tipoDocumento,
                                         email,
                                         phoneNumber,
                                         createdOn,
                                         latestUpdatedOn,
                                         vendorId,
                                         roleIds,
                                         customerGroupIds,
                                         defaultAddress, ivaCondition)

            ' A user without an entity means CrearActualizarUsuarioWeb did not save it, so no
            ' client is created.
            If u IsNot Nothing AndAlso u.entidad_id > 0 Then

                c = ObtenerCrearCliente(u, suc, createdOn)

                If c.id > 0 Then

                    ent = ObtenerCrearClienteSucursal(c, defaultAddress)

                End If

            End If

            Return ent

        End Function

#Region "Manejo de Pagos"

        ''' <summary>
        ''' Shared backing fields, so the invoice and payment lists loaded by BuscarPagosConfirmados
        ''' are seen by every caller in the process.
        ''' </summary>
        Private Shared _lstFactura As List(Of factura)
        Private Shared _lstPago As List(Of modEntities.pago)

        Public Shared Property lstFactura As List(Of factura)
            Get
                If _lstFactura Is Nothing Then _lstFactura = New List(Of factura)
                Return _lstFactura
            End Get
            Set(value As List(Of factura))
                _lstFactura = value
            End Set
        End Property

        Public Shared Property lstPago As List(Of modEntities.pago)
            Get
                If _lstPago Is Nothing Then _lstPago = New List(Of modEntities.pago)
                Return _lstPago
            End Get
            Set(value As List(Of modEntities.pago))
                _lstPago = value
            End Set
        End Property

        ''' <summary>
        ''' Loads the invoices flagged as having confirmed web payments, and then all payments of
        ''' those invoices in one query by their ids.
        ''' </summary>
        Public Shared Sub BuscarPagosConfirmados()

            lstFactura = factura.FillListByPagosWebConfirmados(ClsVariablesSesion.Instancia.getConn)
            lstPago = pago.FillListByFacturaIds(lstFactura.Select(Function(x) x.id).ToList, ClsVariablesSesion.Instancia.getConn)

        End Sub

        ''' <summary>
        ''' Parses the stored payment response as a payment JSON. It returns True only when the
        ''' status equals ESTADO_APROBADO and puts the status detail in mje. An unparseable response
        ''' returns False with a fixed message.
        ''' </summary>
        Public Shared Function PagoAceptado(p As modEntities.pago, ByRef mje As String) As Boolean

            Dim mRes As mercadopago_responseJson = mercadopago_responseJson.GetFromJson(p.response)

            If mRes IsNot Nothing Then

                mje = mRes.StatusDetail

                Return mRes.Status = mercadopago_responseJson.ESTADO_APROBADO

            Else

                mje = "No se pudo interpretar la respuesta del pago."
                Return False

            End If

        End Function

        ''' <summary>
        ''' For a paid invoice, returns its web payment id as soon as one payment is not accepted.
        ''' An unpaid invoice, or one whose payments are all accepted, returns an empty string.
        ''' </summary>
        Public Shared Function PagoSinConfirmar(f As factura) As String

            Dim mje As String = ""

            If f.pagado Then

                For Each p In f.lst_Pago

                    If Not PagoAceptado(p, mje) Then

                        Return f.vIdPagoWebAdic

                    End If

                Next

            End If

            Return ""

        End Function

        ''' <summary>
        ''' Builds an unsaved COBRANZA receipt of type X for one invoice payment, with one line for
        ''' the invoice and one payment. It returns Nothing, with a log line, when no suitable point
        ''' of sale or payment method exists.
        ''' </summary>
        Public Shared Function ReciboFromPago(pf As modEntities.pago) As modEntities.recibo

            Dim fac As factura = pf.Factura
            Dim n As New recibo

            n.cliente_id = fac.entidad_id
            n.conciliado = fac.conciliado
            n.fechahora = FechaHora

            ' The point of sale must match the invoice's conciliado flag, have the COMPROBANTE
            ' extra set to COBRANZA, and be neither fiscal nor an electronic-invoice service. The
            ' lowest orden wins.
            Dim lstPtos = ClsEnumerados.Instancia.lstPtoVtaSucursal.OrderBy(Function(pT) pT.orden).Where(Function(pt) pt.conciliado = n.conciliado And pt.hasAdicional("COMPROBANTE", "COBRANZA") AndAlso Not pt.vEsFiscal AndAlso Not pt.v_FEWebService).ToList

            If lstPtos IsNot Nothing AndAlso lstPtos.Any Then

                Dim pv = lstPtos.First

                n.pto_vta_id = pv.id
                n.sucursal_id = fac.sucursal_id
                n.tipo = "X"
                n.tipo_recibo = "COBRANZA"
                Dim nro As Integer = n.ReturnLastNro
                ' The receipt number is the point of sale number, a dash, and the value from
                ' ReturnLastNro formatted by CerosAIzq to 8 places.
                n.nro_recibo = pv.vNro & "-" & FuncUtiles.CerosAIzq(nro, 8, "0", True)
                n.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                n.observaciones = $"Confirmación de pago factura Nro {fac.nro_factura}"

                ' The receipt line carries the invoice number, the web payment id as description,
                ' the payment amount, the account of the payment method and the due date of the
                ' payment's current account record.
                Dim lz As New recibo_linea
                lz.comprobante = fac.nro_factura
                lz.descripcion = $"{fac.vIdPagoWebAdic}"
                lz.factura_id = fac.id
                lz.importe = pf.importe
                lz.cuenta_id = pf.Forma_pago.cuenta_id
                lz.moneda_id = 1
                lz.Recibo = n
                lz.vencimiento = pf.PagoCtaCte.vencimiento
                n.lst_ReciboLinea.Add(lz)


                Dim lp As New pago
                lp.Recibo = n
                ' The receipt payment uses the payment method whose web id equals the invoice's
                ' web payment id. Without one the receipt is discarded.
                Dim fp As modEntities.forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.vIdWebAdic = fac.vIdPagoWebAdic)

                If Not fp Is Nothing Then
                    lp.forma_pago_id = fp.id
                    lp.importe = pf.importe
                    lp.proceso_id = n.proceso_id
                    lp.recibo_id = n.id
                    n.lst_Pago.Add(lp)
                    ' The receipt is returned unsaved. The caller must persist it along with its
                    ' lines and payment.
                    Return n
                Else
                    ClsZalritix.EscribirLinea($"No se encontró la forma de pago: {fac.vIdPagoWebAdic}.")
                End If

            Else
                ClsZalritix.EscribirLinea($"No se encontró un punto de venta para RECIBO{IIf(n.conciliado = False, " (Prueba)", "")}.")
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Writes the accumulated log into one file per hour under the folder from RUTA LOG PAGOS
        ''' ZALRITIX, where "ESCRITORIO" means the desktop. Layout: base\LOG Pagos
        ''' Zalritix\yyyyMM\yyyyMMdd\yyyyMMdd HH logPagosZalritix.txt. A non-empty result from
        ''' CrearArchivoTxt is logged.
        ''' </summary>
        Protected Shared Sub GuardarLogPagos()

            Dim Ahora As DateTime = ClsMain.FechaHora

            Dim rutaFecha As String = $"{IO.Path.DirectorySeparatorChar}{Ahora.Year}{FuncUtiles.CerosAIzq(Ahora.Month, 2, "0", True)}"

            Dim rutaFechaDia As String = $"{rutaFecha}{FuncUtiles.CerosAIzq(Ahora.Day, 2, "0", True)}"

            ' The file name starts with the day path piece, separator included, followed by a
            ' space and the hour. This gives one file per hour, into which the hour's runs are
            ' written.
            Dim nombreArchivo As String = rutaFechaDia & " " & FuncUtiles.CerosAIzq(Ahora.Hour, 2, "0", True)

            nombreArchivo += " logPagosZalritix.txt"

            Dim rutaLogs As String = "ESCRITORIO"

            rutaLogs = parametro.GetValor("RUTA LOG PAGOS ZALRITIX",
                                          rutaLogs,
                                          "Ruta para almacenar los archivos con el log de errores del proceso de Confirmación de Pagos para ZALRITIX. Colocando 'ESCRITORIO' se utiliza el Escritorio local.",
                                          ClsEnumerados.Acceso.ADMINISTRACION,
                                          "IMPORTACION")

            If rutaLogs = "ESCRITORIO" Then
                rutaLogs = My.Computer.FileSystem.SpecialDirectories.Desktop
            End If

            rutaLogs += "\LOG Pagos Zalritix"

            ' rutaFecha and rutaFechaDia both begin with a separator, so appending them adds a
            ' month folder and then a day folder.
            rutaLogs += rutaFecha & rutaFechaDia

            ' Writes the shared strMensajes buffer, so it holds whatever was logged since the
            ' buffer was last reset.
            Dim mens1 As String = FuncUtiles.CrearArchivoTxt(False,
                                "",
                                rutaLogs,
                                strMensajes,
                                nombreArchivo,
                                ".txt",
                                Nothing,
                                False,
                                True,
                                "")

            If Not String.IsNullOrWhiteSpace(mens1) Then

                EscribirLinea(mens1)

            End If

        End Sub

#End Region

    End Class

End Namespace
