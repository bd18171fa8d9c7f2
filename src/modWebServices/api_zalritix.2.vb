' Sends desktop records to a web store's REST API and reads some of them back. Brands, categories,
' countries, provinces, districts, warehouses, users, attributes, options, products, prices,
' promotions, orders and stock are loaded into ent_zalritix objects and then posted or put one at
' a time. The request methods first check the bearer token held by the lazily created Instance,
' and renew it with a password-grant call when its lifetime has passed. Each Send* method hands
' every record to a postPut* helper. That helper checks required fields, sends missing parent
' records first, and then calls PostPutWithFiles to build a RestSharp request. After a successful
' request, ProcessResponse stores the web id found in the Location header, while failures are
' added as text to a ByRef error string and counted in a summary line.
Imports System.Net
Imports System.Text
Imports RestSharp
Imports Newtonsoft.Json
Imports modEntities
Imports modFunciones

Namespace modWebServices
''' <summary>
''' Keeps one shared instance, reached through Instance, and the shared request methods always read
''' the token through Instance.Token. The few instance methods (postWithParameters,
''' putWithParameters, getProductPrices, SendNewWarehouses) use Me.Token instead, which is the same
''' token only when they are called on Instance.
''' </summary>
Public Class api_zalritix
   ''' <summary>
   ''' Mirrors the JSON returned by the token endpoint, so Newtonsoft maps access_token, expires_in,
   ''' token_type, scope and refresh_token by name. created_on is not part of that payload:
   ''' RenewToken sets it from the session clock so isValid can measure the token's age.
   ''' </summary>
   Class jsToken
      Property access_token As String
      Property expires_in As Integer
      Property token_type As String
      Property scope As String
      Property refresh_token As String
      ''' <summary>
      ''' Time of the last renewal, taken from ClsVariablesSesion.Instancia.FechaHora. isValid
      ''' compares it with the same clock, so both ends of the age calculation use one time source.
      ''' </summary>
      Property created_on As Date
      ''' <summary>
      ''' Builds an empty token and fills it through RenewToken, so the returned token already
      ''' carries created_on and a lifetime. Any exception from the token request reaches the
      ''' caller.
      ''' </summary>
      Public Shared Function getNewToken() As jsToken
         Dim newToken As New jsToken
         jsToken.RenewToken(newToken)
         Return newToken
      End Function
      ''' <summary>
      ''' Requests a new access token and writes it into the token passed in, so the caller keeps
      ''' the same object. Refresh relies on this when it passes Me. The method catches nothing, so
      ''' a network error, an HTTP error status or unreadable JSON is thrown to the caller. Most
      ''' callers call Refresh before their own Try block, so such a failure ends the whole
      ''' operation rather than producing an empty result.
      ''' </summary>
      Public Shared Sub RenewToken(ByRef aToken As jsToken)

         ' The token endpoint sits under the same configurable prefix as every API path, so
         ' changing PREFIJO URL moves both the API and the authentication together.
         Dim url = vPrefijoUrl & "/connect/token"
         Using client As New WebClient()
            Dim postData As New Specialized.NameValueCollection()

            ' Each field of the password grant is read through parametro.GetValor under its own
            ' key, so the client, scope and credentials are kept in stored parameters rather than
            ' in code.
            Dim grant_type = parametro.GetValor("SimplCommerce.grant_type", "password", "Grant Type", ClsEnumerados.Acceso.Web, "SimplCommerce")
            Dim client_id = parametro.GetValor("SimplCommerce.client_id", "ro.client", "client_id", ClsEnumerados.Acceso.Web, "SimplCommerce")
            Dim client_secret = parametro.GetValor("SimplCommerce.client_secret", "secret", "client_secret", ClsEnumerados.Acceso.Web, "SimplCommerce")
            Dim scope = parametro.GetValor("SimplCommerce.scope", "api.simplcommerce", "scope", ClsEnumerados.Acceso.Web, "SimplCommerce")
            Dim username = parametro.GetValor("SimplCommerce.username", "admin@SimplCommerce.com", "username", ClsEnumerados.Acceso.Web, "SimplCommerce")
            Dim password = parametro.GetValor("SimplCommerce.password", "<password>", "password", ClsEnumerados.Acceso.Web, "SimplCommerce")

            postData.Add("grant_type", grant_type)
            postData.Add("client_id", client_id)
            postData.Add("client_secret", client_secret)
            postData.Add("scope", scope)
            postData.Add("username", username)
            postData.Add("password", password)

            Dim responseBytearrByte As Byte()
            ' UploadValues with "POST" sends the collection as a form-urlencoded body. The
            ' response comes back as raw bytes, which the next lines decode as UTF-8 before
            ' deserializing them.
            responseBytearrByte = client.UploadValues(url, "POST", postData)

            Dim responseByte = New UTF8Encoding().GetString(responseBytearrByte)
            ' Fields missing from the JSON keep their default values: expires_in stays 0, which
            ' makes isValid report the token as expired at once.
            Dim token = JsonConvert.DeserializeObject(Of jsToken)(responseByte)

            ' copyFrom copies every field except created_on, so the timestamp is set separately
            ' right after the copy. Without that line the renewed token would keep its old age and
            ' could be renewed again on every call.
            aToken.copyFrom(token)
            aToken.created_on = ClsVariablesSesion.Instancia.FechaHora

         End Using

      End Sub
      ''' <summary>
      ''' Age in whole seconds since created_on must be below expires_in. For example, with
      ''' expires_in 3600 the token is valid 3599 seconds after renewal and expired at 3600. A new
      ''' jsToken has the default Date in created_on and 0 in expires_in, so its age is never below
      ''' 0 and the first use always triggers a renewal.
      ''' </summary>
      Public Function isValid() As Boolean
         Dim diff = DateDiff(DateInterval.Second, created_on, ClsVariablesSesion.Instancia.FechaHora)
         isValid = diff < expires_in
      End Function
      ''' <summary>
      ''' Renews in place, so every holder of this object (such as Instance.Token) sees the new
      ''' access token at once.
      ''' </summary>
      Public Sub Refresh()
         RenewToken(Me)
      End Sub
      ''' <summary>
      ''' Copies the five payload fields only. The caller is responsible for created_on, as
      ''' RenewToken does.
      ''' </summary>
      Public Sub copyFrom(ByVal aToken As jsToken)
         Me.access_token = aToken.access_token
         Me.expires_in = aToken.expires_in
         Me.refresh_token = aToken.refresh_token
         Me.scope = aToken.scope
         Me.token_type = aToken.token_type
      End Sub
   End Class
   ''' <summary>
   ''' Describes one file part for PostPutWithFiles: field_name becomes the form field, bytes and
   ''' file_name the content. Foto is used to decide whether the file is attached and to reset its
   ''' web id after a successful send.
   ''' </summary>
   Class file
      Private _Foto As foto
      ''' <summary>
      ''' Created on first read, so PostPutWithFiles and ProcessResponse can read Foto.vIdWebAdic
      ''' without a null check. A file with no photo assigned reads as a fresh foto object.
      ''' </summary>
      Property Foto As foto
         Get
            If _Foto Is Nothing Then _Foto = New foto
            Return _Foto
         End Get
         Set(value As foto)
            _Foto = value
         End Set
      End Property
      Property field_name As String
      Property bytes As Byte()
      Property file_name As String
   End Class
#Region " Private Variables "
   ''' <summary>
   ''' Backing field for Instance. It is shared, so every caller in the process uses the same client
   ''' and therefore the same token.
   ''' </summary>
   Private Shared Property _Instance As api_zalritix
   Private _Token As jsToken
#End Region
#Region " Public Properties "
   ''' <summary>
   ''' Creates the shared client on first access. The setter lets a caller replace it, and the
   ''' replacement's token is then used by every shared method.
   ''' </summary>
   Public Shared Property Instance() As api_zalritix
      Get
         If _Instance Is Nothing Then
            _Instance = New api_zalritix
         End If
         Return _Instance
      End Get
      Set(ByVal value As api_zalritix)
         _Instance = value
      End Set
   End Property
   ''' <summary>
   ''' A token created here is empty, and isValid reports it as expired. The first request through a
   ''' new client therefore always runs RenewToken before it builds its Authorization header.
   ''' </summary>
   Public Property Token As jsToken
      Get
         If _Token Is Nothing Then
            _Token = New jsToken
         End If
         Return _Token
      End Get
      Set(ByVal value As jsToken)
         _Token = value
      End Set
   End Property
   ''' <summary>
   ''' Base address for every request. The value is read from the parameter store on each access and
   ''' not cached, so a changed parameter takes effect on the next request. Each API path below is
   ''' appended to it, as in vPrefijoUrl &amp; vUrlApiBrands.
   ''' </summary>
   Public Shared ReadOnly Property vPrefijoUrl As String
      Get
         vPrefijoUrl = parametro.GetValor("PREFIJO URL", "https://demo.simplcommerce.com", "Prefijo de la direccion URL del servicio web.", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   ''' <summary>
   ''' Each of the path properties below follows the same pattern: the stored parameter is read on
   ''' every access, and the result is a path starting with a slash that is concatenated to
   ''' vPrefijoUrl or passed to RestSharp as a resource.
   ''' </summary>
   Public Shared ReadOnly Property vUrlApiCategories As String
      Get
         vUrlApiCategories = parametro.GetValor("URL API CATEGORIES", "/api/categories", "Porcion de la direccion URL del servicio web para los Rubros (Categories).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiPromocionCategoria As String
      Get
         vUrlApiPromocionCategoria = parametro.GetValor("URL API PROMOCION_CATEGORIAS", "/api/promocion-categoria", "Porcion de la direccion URL del servicio web para PromocionCategoria.", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiSendEmailProducts As String
      Get
         vUrlApiSendEmailProducts = parametro.GetValor("URL API SENDEMAILPRODUCTS", "/api/products-recommender/send-email-products", "Porcion de la direccion URL del servicio web para el envio de emails", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiBrands As String
      Get
         vUrlApiBrands = parametro.GetValor("URL API BRANDS", "/api/brands", "Porcion de la direccion URL del servicio web para las Marcas (Brands).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiCartRules As String
      Get
         vUrlApiCartRules = parametro.GetValor("URL API CART RULES", "/api/cart-rules", "Porcion de la direccion URL del servicio web para las Promociones por Cupones (Cart Rules).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiDistricts As String
      Get
         vUrlApiDistricts = parametro.GetValor("URL API DISTRICTS", "/api/districts", "Porcion de la direccion URL del servicio web para las Localidades (Districts).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiStateOrProvinces As String
      Get
         vUrlApiStateOrProvinces = parametro.GetValor("URL API STATE OR PROVINCES", "/api/states-provinces", "Porcion de la direccion URL del servicio web para las Provincias (States Or Provinces).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiCountries As String
      Get
         vUrlApiCountries = parametro.GetValor("URL API COUNTRIES", "/api/countries", "Porcion de la direccion URL del servicio web para los Países (Countries).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiOrders As String
      Get
         vUrlApiOrders = parametro.GetValor("URL API ORDERS", "/api/orders", "Porcion de la direccion URL del servicio web para los Carritos de venta online (Orders).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   ''' <summary>
   ''' ChangeStatusOrder appends "/" and the order id to this path and posts to it. postPutOrder
   ''' puts to it directly.
   ''' </summary>
   Public Shared ReadOnly Property vUrlApiOrdersChangeStatus As String
      Get
         vUrlApiOrdersChangeStatus = parametro.GetValor("URL API ORDERS CHANGE STATUS", "/api/orders/change-order-status", "Porcion de la direccion URL del servicio web para el Cambio de Estado de los Carritos de venta online (Orders).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiPromocion As String
      Get
         vUrlApiPromocion = parametro.GetValor("URL API PROMOCION", "/api/promociones", "Porcion de la direccion URL del servicio web para las promociones.", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiProducts As String
      Get
         vUrlApiProducts = parametro.GetValor("URL API PRODUCTS", "/api/products", "Porcion de la direccion URL del servicio web para los Productos (Products).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiProductsChangeStatus As String
      Get
         vUrlApiProductsChangeStatus = parametro.GetValor("URL API PRODUCTS CHANGE STATUS", "/api/products/change-status", "Porcion de la direccion URL del servicio web para el Cambio de Estado de los Productos (Products).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiProductPrices As String
      Get
         vUrlApiProductPrices = parametro.GetValor("URL API PRODUCT PRICES", "/api/product-prices", "Porcion de la direccion URL del servicio web para los Precios de los Productos (Product Prices).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiProductAttribute As String
      Get
         vUrlApiProductAttribute = parametro.GetValor("URL API PRODUCT ATTRIBUTES", "/api/product-attributes", "Porcion de la direccion URL del servicio web para las Propiedades de los Productos (Product Attributes).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiProductAttributeGroups As String
      Get
         vUrlApiProductAttributeGroups = parametro.GetValor("URL API PRODUCT ATTRIBUTE GROUPS", "/api/product-attribute-groups", "Porcion de la direccion URL del servicio web para las Propiedades PADRE de los Productos (Product Attribute gG).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiProductOptions As String
      Get
         vUrlApiProductOptions = parametro.GetValor("URL API PRODUCT OPTIONS", "/api/product-options", "Porcion de la direccion URL del servicio web para los Valores de Propiedades de los Productos (Product Options).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiUsers As String
      Get
         vUrlApiUsers = parametro.GetValor("URL API USERS", "/api/users", "Porcion de la direccion URL del servicio web para los Usuarios/Clientes (Users).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiWarehouses As String
      Get
         vUrlApiWarehouses = parametro.GetValor("URL API WAREHOUSES", "/api/warehouses", "Porcion de la direccion URL del servicio web para los Depositos (Warehouses).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiStock As String
      Get
         vUrlApiStock = parametro.GetValor("URL API STOCK", "/api/stocks", "Porcion de la direccion URL del servicio web para las cantidades en stock (Stocks).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   Public Shared ReadOnly Property vUrlApiTordatiasUser As String
      Get
         vUrlApiTordatiasUser = parametro.GetValor("URL API TORDATIA USER", "/api/tordatias-user", "Porcion de la direccion URL del servicio web para los Tordatias (tordatias).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
   ''' <summary>
   ''' getTordatiasOrderId adds "?orderId=" and the id to this path rather than a path segment.
   ''' </summary>
   Public Shared ReadOnly Property vUrlApiTordatiasUserOrderId As String
      Get
         vUrlApiTordatiasUserOrderId = parametro.GetValor("URL API TORDATIA USER ORDER ID", "/api/tordatias-user/orderId", "Porcion de la direccion URL del servicio web para los Tordatias (tordatias).", ClsEnumerados.Acceso.Web, "WEB")
      End Get
   End Property
#End Region
#Region " Private Functions "
   ''' <summary>
   ''' Posts each object as form values. Objects headed for the products path are routed through
   ''' PostWithFiles instead, so their images go as file parts. The objects are late-bound: each
   ''' must expose LoadParameters returning a NameValueCollection.
   ''' </summary>
   Private Function postWithParameters(lstO As IEnumerable(Of Object), urlApi As String)
      Dim dResult As Boolean = True
      If Not Me.Token.isValid Then Me.Token.Refresh()
      Dim wclient As New WebClient
      For Each o In lstO
         Dim url = vPrefijoUrl & urlApi
         Dim nvcParams As Specialized.NameValueCollection = o.LoadParameters
         ' The header is assigned inside the loop, so every request in the batch carries the token
         ' that was current when the loop began.
         wclient.Headers(HttpRequestHeader.Authorization) = $"{Me.Token.token_type} {Me.Token.access_token}"
         Try
            ' The comparison is against the current value of the products parameter, so only a
            ' urlApi exactly equal to vUrlApiProducts takes the file path.
            If urlApi = vUrlApiProducts Then
               Dim lstFields As New List(Of String)
               lstFields.Add("ThumbnailImage")
               Dim lstValues As New List(Of Byte())
               If Not PostWithFiles(o, vUrlApiProducts) Then dResult = False
            Else
               Dim v As Byte() = wclient.UploadValues(url, nvcParams)
               If v IsNot Nothing Then
                  dResult = True
               End If
            End If

         Catch ex As Exception
            dResult = False
         End Try
      Next

      Return dResult
   End Function
   ''' <summary>
   ''' Puts each object as form values to its own URL, built from urlApi plus "/" and the object's
   ''' late-bound id. Any exception sets the result to False, and nothing later resets it, so one
   ''' failure makes the batch report False.
   ''' </summary>
   Private Function putWithParameters(lstO As IEnumerable(Of Object), urlApi As String)
      Dim dResult As Boolean = True
      If Not Me.Token.isValid Then Me.Token.Refresh()
      Dim wclient As New WebClient
      For Each o In lstO
         ' For an object with id 42 and urlApi "/api/product-prices", the URL is vPrefijoUrl &
         ' "/api/product-prices/42".
         Dim url = vPrefijoUrl & urlApi & $"/{o.id}"
         Dim nvcParams As Specialized.NameValueCollection = o.LoadParameters
         wclient.Headers(HttpRequestHeader.Authorization) = $"{Me.Token.token_type} {Me.Token.access_token}"
         Try
            Dim v As Byte() = wclient.UploadValues(url, "PUT", nvcParams)
            If v IsNot Nothing Then
            End If

         Catch ex As Exception
            dResult = False
         End Try
      Next

      Return dResult
   End Function
   ''' <summary>
   ''' Posts each object as JSON through WebClient, using the shared Instance token rather than
   ''' Me.Token. Any exception during a request sets the result to False.
   ''' </summary>
   Private Shared Function postWithData(lstO As IEnumerable(Of Object), urlApi As String)
      Dim dResult As Boolean = True
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      For Each o In lstO
         Dim url = vPrefijoUrl & urlApi
         ' The whole object is serialized with Newtonsoft's default settings, so every public
         ' property goes into the body under its own name.
         Dim ser = JsonConvert.SerializeObject(o)
         wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
         wclient.Headers(HttpRequestHeader.ContentType) = "application/json"
         Try
            Dim v = wclient.UploadString(url, "POST", ser)
            If v IsNot Nothing Then
               ' Each non-null response body is shown in a message box, so a batch of n successful
               ' posts opens n dialogs on the calling thread.
               MessageBox.Show(v)
            End If
         Catch ex As Exception
            dResult = False
         End Try
      Next

      Return dResult
   End Function
   ''' <summary>
   ''' Same flow as postWithData but with PUT to urlApi plus "/" and the object's late-bound id. A
   ''' failed request sets the result to False for the whole batch.
   ''' </summary>
   Private Shared Function putWithData(lstO As IEnumerable(Of Object), urlApi As String)
      Dim dResult As Boolean = True
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      For Each o In lstO
         Dim url = vPrefijoUrl & urlApi & $"/{o.id}"
         Dim ser = JsonConvert.SerializeObject(o)
         wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
         wclient.Headers.Add("Content-Type", "application/json")
         Try
            Dim v = wclient.UploadString(url, "PUT", ser)
            If v IsNot Nothing Then
            End If
         Catch ex As Exception
            dResult = False
         End Try
      Next

      Return dResult
   End Function
   ''' <summary>
   ''' Thin wrappers that fix the HTTP method. Nearly every send in this class ends up in
   ''' PostPutWithFiles through one of these two.
   ''' </summary>
   Private Shared Function PostWithFiles(o As ent_zalritix.IWebObject, urlApi As String) As Boolean
      Return PostPutWithFiles(Method.POST, o, urlApi)
   End Function
   Private Shared Function PutWithFiles(o As ent_zalritix.IWebObject, urlApi As String) As Boolean
      Return PostPutWithFiles(Method.PUT, o, urlApi)
   End Function
   ''' <summary>
   ''' Core request builder. The steps run in a fixed order: make sure the token is valid, choose
   ''' the final path, add parameters, optionally add a JSON body, attach any files not yet
   ''' uploaded, execute, and finally process the response on success. It returns True only for
   ''' status 200, 201 or 202 with no exception, including any exception raised inside
   ''' ProcessResponse.
   ''' </summary>
   Private Shared Function PostPutWithFiles(metodo As Method, o As ent_zalritix.IWebObject, urlApi As String) As Boolean
      Dim dResult As Boolean = True
      ' The token check runs before the Try, so a failed renewal is thrown to the caller instead
      ' of becoming a False result.
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim client = New RestClient(vPrefijoUrl)

      client.AddDefaultHeader("Authorization", $"{Instance.Token.token_type} {Instance.Token.access_token}")

      Dim apiFinal = urlApi
      ' The stocks path takes its id as a query string and only for PUT. For example, a stock
      ' object whose Id is 3 is put to "/api/stocks?warehouseId=3". A POST to stocks keeps the
      ' bare path.
      If apiFinal.ToLower.Contains("stocks") Then
         If metodo = Method.PUT Then
            apiFinal &= $"?warehouseId={o.Id}"
         End If
      Else
         ' Other resources get "/" and the Id only on PUT and only when the object asks for it
         ' through EnviaIdEnPut. A brand with Id 15 is then put to "/api/brands/15"; without the
         ' flag the PUT goes to the bare path and the server must read the id from the payload.
         If metodo = Method.PUT AndAlso o.EnviaIdEnPut Then
            apiFinal &= $"/{o.Id}"
         End If
      End If

      ' The log line shows the full address actually requested, prefix plus final path, so it
      ' includes any id or warehouseId that was appended.
      If LoguearMetodos Then ClsZalritix.EscribirLinea($"---- Ejecutando {metodo}: {vPrefijoUrl}{apiFinal}")
      Dim request As New RestRequest(apiFinal, metodo)

      Dim strJSON As String
      ' Parameters are added only when the object asks for them. The values come from
      ' LoadParameters as key/value pairs, and RestSharp decides how to send them (query string or
      ' form) based on the method and on whether a body or files are present.
      If o.SendParameters Then
         Dim paramsToSend = o.LoadParameters
         For Each p In paramsToSend
            ' A value whose runtime type name contains "[" is treated as a collection. Arrays such
            ' as "System.String[]" and generics such as "List`1[System.Int32]" both match, and
            ' each element is sent as a separate parameter under the same key. For categoryIds
            ' holding 3 and 7, the request gets categoryIds=3 and categoryIds=7.
            If p.Value.GetType.ToString.Contains("[") AndAlso Not p.Key.ToLower.Contains("related") Then ' Es una lista (arreglo)
               For Each i In p.Value
                  If i.GetType Is GetType(String) Then
                     request.AddParameter(p.Key, (CType(i, String)).ToString)
                  Else
                     strJSON = JsonConvert.SerializeObject(i)
                     request.AddParameter(p.Key, i)
                  End If
               Next
            Else
               ' Keys containing "related" in any letter case are never sent as parameters,
               ' whether their value is a list or a single value.
               If Not p.Key.ToLower.Contains("related") Then
                  request.AddParameter(p.Key, p.Value)
               End If
            End If
         Next
      End If
      strJSON = JsonConvert.SerializeObject(request.Parameters)

      ' The JSON body comes from GetWebObject, so the object can send a shape different from its
      ' own properties. It is added independently of the parameters, so a request can carry both.
      If o.SendBody Then request.AddJsonBody(o.GetWebObject)

      ' Only files whose photo has no web id yet (vIdWebAdic = 0) are attached, which keeps images
      ' that are already uploaded from being sent again on every update. Each part is labelled
      ' "application/x-gzip" whatever its contents.
      For Each line In o.lstFiles
         If Not (line.Foto.vIdWebAdic <> 0) Then
            request.AddFileBytes(line.field_name, line.bytes, line.file_name, "application/x-gzip")
         End If
      Next

      Try
         ' RestSharp reports HTTP error statuses through StatusCode rather than by throwing, so a
         ' 400 or 500 reaches the status test below and yields False.
         Dim response = client.Execute(request)
         If LoguearMetodos Then ClsZalritix.EscribirLinea($"---- Respuesta: {response.StatusCode}")
         ' 200, 201 and 202 are the only statuses treated as success. Any other status, including
         ' 204, returns False and skips ProcessResponse, so no web id is stored and no photo is
         ' reset.
         If response.StatusCode = HttpStatusCode.OK Or response.StatusCode = HttpStatusCode.Created Or response.StatusCode = HttpStatusCode.Accepted Then
            Call ProcessResponse(response, urlApi, o)
         Else
            dResult = False
         End If

      Catch ex As Exception
         dResult = False
      End Try

      Return dResult
   End Function
   ''' <summary>
   ''' Runs only after a successful request. It takes the new web id from the Location header and
   ''' hands it to the object through UpdateIdWeb. It then resets the web id of each photo in
   ''' lstFilesToDelete and saves it with the session's connection and transaction.
   ''' </summary>
   Private Shared Sub ProcessResponse(ByVal response As IRestResponse, ByVal urlApi As String, ByVal o As ent_zalritix.IWebObject)
      For Each iHeader In response.Headers
         ' Header names are lowercased before the Like test, which has no wildcards here, so
         ' "Location" in any case matches.
         If iHeader.Name.ToLower Like "location" Then
            Dim locationId = CType(iHeader.Value, String)
            ' The prefix, the API path and every slash are removed. For a header of vPrefijoUrl &
            ' "/api/brands/15" with urlApi "/api/brands", the first two removals leave "/15" and
            ' the last leaves "15".
            Dim s = locationId.Replace(vPrefijoUrl, "").Replace(urlApi, "").Replace("/", "")
            ' If the remaining text is not numeric, for example because the Location holds a
            ' different path or a query string, no id is stored and the send still counts as
            ' successful.
            If IsNumeric(s) Then
               o.UpdateIdWeb(CInt(s))
            End If
            ' Only the first Location header is examined.
            Exit For
         End If
      Next

      ' Each listed photo has vIdWebAdic set to 0 and is saved. That value is the one
      ' PostPutWithFiles checks when it decides which files to attach.
      If o.lstFilesToDelete IsNot Nothing Then
         For Each f In o.lstFilesToDelete
            f.Foto.vIdWebAdic = 0
            f.Foto.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
         Next
      End If
   End Sub
   ''' <summary>
   ''' Reads the LOGUEAR METODOS WEB parameter once per process and caches the answer, so changing
   ''' the parameter takes effect only after a restart.
   ''' </summary>
   Public Shared ReadOnly Property LoguearMetodos As Boolean
      Get
         If _LoguearMetodos Is Nothing Then
            Dim v = parametro.GetValor("LOGUEAR METODOS WEB", "0", "1=Escribe en el log de consola cada metodo POST/PUT ejecutado en el proceso de Zalritix. 0=No lo loguea.", ClsEnumerados.Acceso.Web, "IMPORTACION")
            ' Only the exact string "1" turns logging on. "0", " 1", "true" and any other value
            ' leave it off.
            _LoguearMetodos = ("1" = v)
         End If
         Return _LoguearMetodos
      End Get
   End Property
   ''' <summary>
   ''' Nothing means the parameter has not been read yet. After the first read it holds True or
   ''' False.
   ''' </summary>
   Private Shared _LoguearMetodos As Boolean?

#End Region
#Region " Public Functions "
#Region " Brands "
   ''' <summary>
   ''' Sends every brand not marked as dropped and shows the summary in a dialog. The error text is
   ''' collected but not shown here.
   ''' </summary>
   Public Shared Sub SendNewBrands()
      Dim erp = ClsEnumerados.Instancia.lstMarca
      Dim items = erp.FindAll(Function(x) x.v_Baja = False)
      Dim strErrores = ""
      ' Brands are sent one request each, so the dialog appears only after the last response.
      Dim strProceso = SendBrands(items, True, strErrores)
      MessageBox.Show(strProceso, "Proceso finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
   End Sub
   ''' <summary>
   ''' Wraps one brand in a list so single and bulk sends share the same create-or-update logic.
   ''' </summary>
   Public Shared Function SendBrand(erpO As marca, ByRef strErrores As String) As String
      Dim lOriginal As New List(Of marca)
      lOriginal.Add(erpO)
      SendBrand = SendBrands(lOriginal, False, strErrores)
   End Function
   ''' <summary>
   ''' A brand with a positive vIdWebAdic is put as an update; one with 0 or less is posted as new.
   ''' removeOthersInWeb is accepted but not read in this method. Failures are added to strErrores,
   ''' which starts as "" when the caller passes Nothing.
   ''' </summary>
   Public Shared Function SendBrands(lstErpO As List(Of marca), removeOthersInWeb As Boolean, ByRef strErrores As String) As String
      Dim lNews As New List(Of ent_zalritix.brand)
      Dim lUpdates As New List(Of ent_zalritix.brand)
      If strErrores Is Nothing Then strErrores = ""
      Dim cntNews As Integer
      Dim cntUpdates As Integer
      For Each erpO In lstErpO
         Dim o As New ent_zalritix.brand
         o.LoadFromErpObject(erpO)
         If erpO.vIdWebAdic > 0 Then
            lUpdates.Add(o)
            cntUpdates += If(postPutBrand(o, False, strErrores), 1, 0)
         Else
            lNews.Add(o)
            cntNews += If(postPutBrand(o, True, strErrores), 1, 0)
         End If
      Next
      ' The summary counts attempts and successes separately. For 5 brands where 3 are new (2
      ' created) and 2 are updates (both succeed): "Se procesaron 5 registros. Se crearon 2 de 3
      ' registros, y se modificaron 2 de 2 registros."
      Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cntNews} de {lNews.Count} registros, y se modificaron {cntUpdates} de {lUpdates.Count} registros." & vbNewLine
   End Function
   ''' <summary>
   ''' Sends the pending brands on a worker task while the UI thread shows a progress form. When the
   ''' task ends, the summary and any error text go to a text file through
   ''' FuncUtiles.CrearArchivoTxt. An empty list does nothing, so no form and no file.
   ''' </summary>
   Public Shared Sub SendPendingBrands(ByVal lstMarcasPendientes As List(Of marca))
      If lstMarcasPendientes.Any Then
         Dim strProceso As String
         Dim strErrores As String = ""
         Dim frm As System.Windows.Forms.Form = FuncUtiles.CargarBarraDeProgreso("Enviando datos...")
         ' strProceso and strErrores are captured by the lambda, so the values written on the
         ' worker task are the ones read after the wait loop.
         Dim tskApi As New System.Threading.Tasks.Task(
            Sub()
               ClsZalritix.EscribirLinea("")
               ClsZalritix.EscribirLinea($"Se encontraron {lstMarcasPendientes.Count} marcas pendientes de envio.")
               ClsZalritix.EscribirLinea("")
               ClsZalritix.EscribirLinea($"Enviando {lstMarcasPendientes.Count} marcas...")
               ClsZalritix.EscribirLinea("")
               strProceso = SendBrands(lstMarcasPendientes, False, strErrores)
               If strErrores.Length > 0 Then
                  strProceso = strProceso & vbNewLine & strErrores
               End If

            End Sub)

         tskApi.Start()

         ' DoEvents keeps the progress form painting while the loop waits. The loop leaves only
         ' when the task completes normally or, through the next line, when it faults.
         While Not tskApi.Status = Threading.Tasks.TaskStatus.RanToCompletion
            System.Windows.Forms.Application.DoEvents()
            ' A fault rethrows the task's AggregateException on the UI thread, so the caller sees
            ' the worker's failure.
            If tskApi.IsFaulted Then Throw tskApi.Exception
         End While

         FuncUtiles.CerrarBarraDeProgreso(frm)

         ' The file receives the summary plus error text, since strErrores was appended to
         ' strProceso inside the task.
         FuncUtiles.CrearArchivoTxt("Se ha creado un archivo con los errores.", strProceso, "ErroresExpMarcasPendientes.txt")
      End If
   End Sub
   ''' <summary>
   ''' Downloads the full brand list. Any error is swallowed and an empty list is returned, so
   ''' callers cannot tell a failed read from an empty store.
   ''' </summary>
   Private Shared Function getBrands() As List(Of ent_zalritix.brand)
      Dim dResult As New List(Of ent_zalritix.brand)
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiBrands
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of List(Of ent_zalritix.brand))(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Reads one brand by id. On any error it returns a new, empty brand object rather than Nothing.
   ''' </summary>
   Private Shared Function getBrand(id As Integer) As ent_zalritix.brand
      Dim dResult As New ent_zalritix.brand
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiBrands & $"/{id}"
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of ent_zalritix.brand)(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Validates the brand and then posts or puts it. If required fields are missing, no request is
   ''' made, a message naming them is added once, and False is returned.
   ''' </summary>
   Private Shared Function postPutBrand(o As ent_zalritix.brand, post As Boolean, ByRef strErrores As String)
      Dim posted As Integer = 0
      Dim result As Boolean
      Dim reqFields As String = ""
      ' RequiredFields fills reqFields with the missing field names, which are quoted in the
      ' message below.
      If o.RequiredFields(reqFields) Then
         If post Then
            result = PostWithFiles(o, vUrlApiBrands)
         Else
            result = PutWithFiles(o, vUrlApiBrands)
         End If
         If Not result Then
            strErrores &= $"No se pudieron enviar los datos de la marca: {o.name}."
         End If
      Else
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         ' The Contains check keeps a message from being added twice when the same record fails
         ' validation more than once in one run.
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result
   End Function
#End Region
#Region " CartRules "
   ''' <summary>
   ''' Sends every promotion line that has a non-blank codigo and whose promotion is not marked as
   ''' dropped.
   ''' </summary>
   Public Shared Sub SendNewCartRules()
      Dim erp = ClsEnumerados.Instancia.lstPromocionLinea
      ' Lines without a code are left out before any request is made, so they never reach
      ' RequiredFields.
      Dim itemsRegisters = erp.FindAll(Function(x) Not (String.IsNullOrWhiteSpace(x.codigo)) AndAlso x.Promocion.vDadaDeBaja = False)
      Dim strErrores = ""
      Dim strProceso = SendCartRules(itemsRegisters, strErrores)
      MessageBox.Show(strProceso, "Proceso finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
   End Sub
   Public Shared Function SendCartRule(erpO As promocion_linea, ByRef strErrores As String) As String
      Dim lOriginal As New List(Of promocion_linea)
      lOriginal.Add(erpO)
      SendCartRule = SendCartRules(lOriginal, strErrores)
   End Function
   ''' <summary>
   ''' Same create-or-update split as the other Send* methods: a positive vIdWebAdic means PUT,
   ''' otherwise POST. Each line is converted to cart_rules by LoadFromErpObject first.
   ''' </summary>
   Public Shared Function SendCartRules(lstErpO As List(Of promocion_linea), ByRef strErrores As String) As String
      Dim lNews As New List(Of ent_zalritix.cart_rules)
      Dim lUpdates As New List(Of ent_zalritix.cart_rules)
      If strErrores Is Nothing Then strErrores = ""
      Dim cntNews As Integer
      Dim cntUpdates As Integer
      For Each erpO In lstErpO
         Dim o As New ent_zalritix.cart_rules
         o.LoadFromErpObject(erpO)
         If erpO.vIdWebAdic > 0 Then
            lUpdates.Add(o)
            cntUpdates += If(postPutCartRule(o, False, strErrores), 1, 0)
         Else
            lNews.Add(o)
            cntNews += If(postPutCartRule(o, True, strErrores), 1, 0)
         End If
      Next
      Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cntNews} de {lNews.Count} registros, y se modificaron {cntUpdates} de {lUpdates.Count} registros." & vbNewLine
   End Function
   ''' <summary>
   ''' Downloads all cart rules. Any error is swallowed and an empty list is returned.
   ''' </summary>
   <Obsolete("No está implementada la API, genero por las dudas el método por si luego se crea.")>
   Private Shared Function getCartRules() As List(Of ent_zalritix.cart_rules)
      Dim dResult As New List(Of ent_zalritix.cart_rules)
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiCartRules
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of List(Of ent_zalritix.cart_rules))(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Reads one cart rule by id. On any error it returns a new, empty object.
   ''' </summary>
   Private Shared Function getCartRule(id As Integer) As ent_zalritix.cart_rules
      Dim dResult As New ent_zalritix.cart_rules
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiCartRules & $"/{id}"
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of ent_zalritix.cart_rules)(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Validates and sends one cart rule. The failure message names no record, so several failures
   ''' in a batch read the same.
   ''' </summary>
   Private Shared Function postPutCartRule(o As ent_zalritix.cart_rules, post As Boolean, ByRef strErrores As String)
      Dim posted As Integer = 0
      Dim result As Boolean
      Dim reqFields As String = ""
      If o.RequiredFields(reqFields) Then
         If post Then
            result = PostWithFiles(o, vUrlApiCartRules)
         Else
            result = PutWithFiles(o, vUrlApiCartRules)
         End If
         If Not result Then
            strErrores &= $"No se pudieron enviar los datos de la línea de promoción."
         End If
      Else
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result
   End Function
#End Region
#Region " Category "
   ''' <summary>
   ''' Sends every category (rubro) flagged for the web and shows the summary in a dialog.
   ''' </summary>
   Public Shared Sub SendNewCategories()
      Dim erp = ClsEnumerados.Instancia.lst_Rubro
      ' Only rubros with vEsWebAdic set are sent. Parents of those rubros may still be sent by
      ' postPutCategory even when they are not flagged.
      Dim items = erp.FindAll(Function(x) x.vEsWebAdic = True)

      Dim strErrores = ""
      Dim strProceso = SendCategories(items, strErrores)
      MessageBox.Show(strProceso, "Proceso finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
   End Sub
   Public Shared Function SendCategory(erpO As rubro, ByRef strErrores As String) As String
      Dim lOriginal As New List(Of rubro)
      lOriginal.Add(erpO)
      SendCategory = SendCategories(lOriginal, strErrores)
   End Function
   ''' <summary>
   ''' A positive vIdWebAdic means PUT, otherwise POST. The summary reports successes only, without
   ''' the number of attempts.
   ''' </summary>
   Public Shared Function SendCategories(lstErpO As List(Of rubro), ByRef strErrores As String) As String
      Dim lNews As New List(Of ent_zalritix.category)
      Dim lUpdates As New List(Of ent_zalritix.category)
      If strErrores Is Nothing Then strErrores = ""
      Dim cntNews As Integer
      Dim cntUpdates As Integer
      For Each erpO In lstErpO
         Dim o As New ent_zalritix.category
         o.LoadFromErpObject(erpO)
         If erpO.vIdWebAdic > 0 Then
            lUpdates.Add(o)
            cntUpdates += If(postPutCategory(o, False, strErrores), 1, 0)
         Else
            lNews.Add(o)
            cntNews += If(postPutCategory(o, True, strErrores), 1, 0)
         End If
      Next
      ' Example: 4 rubros with 1 new created and 2 of 3 updates succeeding give "Se procesaron 4
      ' registros. Se crearon 1 y se modificaron 2 registros."
      Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cntNews} y se modificaron {cntUpdates} registros." & vbNewLine
   End Function
   ''' <summary>
   ''' Downloads all categories. Unlike most readers here, a failure shows a message box before
   ''' returning the empty list.
   ''' </summary>
   Private Shared Function getCategories() As List(Of ent_zalritix.category)
      Dim dResult As New List(Of ent_zalritix.category)
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiCategories
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of List(Of ent_zalritix.category))(v)
         End If
      Catch ex As Exception
         ' The message box runs on whatever thread called this method.
         MessageBox.Show("Ha ocurrido un error. " & vbNewLine & ex.Message)
      End Try
      Return dResult
   End Function
   Private Shared Function getCategory(id As Integer) As ent_zalritix.category
      Dim dResult As New ent_zalritix.category
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiCategories & $"/{id}"
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of ent_zalritix.category)(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Before sending a category whose parentId is 0 while its rubro has a parent, it refreshes and
   ''' sends the parent, and then uses the parent's web id. This climbs one level per call until it
   ''' reaches a rubro without a parent, so a whole chain is created top-down.
   ''' </summary>
   Private Shared Function postPutCategory(o As ent_zalritix.category, post As Boolean, ByRef strErrores As String)
      Dim result As Boolean
      Dim reqFields As String = ""
      If o.RequiredFields(reqFields) Then
         ' Example: rubro 9 has parent 4 and parent 4 has no parent. Sending 9 first sends 4; 4
         ' gets a web id, say 21, and 9 is then sent with parentId 21. If 4 fails, parentId takes
         ' whatever web id 4 still holds.
         If o.parentId = 0 AndAlso o.Rubro.rubro_padre_id > 0 Then
            o.Rubro.Rubro_padre.Refresh()
            SendCategory(o.Rubro.Rubro_padre, strErrores)
            o.parentId = o.Rubro.Rubro_padre.vIdWebAdic
         End If
         If post Then
            result = PostWithFiles(o, vUrlApiCategories)
         Else
            result = PutWithFiles(o, vUrlApiCategories)
         End If
         If Not result Then
            strErrores &= $"No se pudieron enviar los datos del rubro: {o.name}."
         End If
      Else
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result
   End Function
#End Region
#Region " Countries "
   ''' <summary>
   ''' Sends every country in the ClsEnumerados.Instancia.Paises list, without filtering, and shows
   ''' the summary.
   ''' </summary>
   Public Shared Sub SendNewCountries()
      Dim items = ClsEnumerados.Instancia.Paises
      Dim strErrores = ""
      Dim strProceso = SendCountries(items, strErrores)
      MessageBox.Show(strProceso, "Proceso finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
   End Sub
   Public Shared Function SendCountry(erpO As pais, ByRef strErrores As String) As String
      Dim lOriginal As New List(Of pais)
      lOriginal.Add(erpO)
      SendCountry = SendCountries(lOriginal, strErrores)
   End Function
   ''' <summary>
   ''' Countries are split by a string test rather than a number: any non-blank vIdWebAdic means
   ''' update.
   ''' </summary>
   Public Shared Function SendCountries(lstErpO As List(Of pais), ByRef strErrores As String) As String
      Dim lNews As New List(Of ent_zalritix.Country)
      Dim lUpdates As New List(Of ent_zalritix.Country)
      If strErrores Is Nothing Then strErrores = ""
      Dim cntNews As Integer
      Dim cntUpdates As Integer
      For Each erpO In lstErpO
         Dim o As New ent_zalritix.Country
         o.LoadFromErpObject(erpO)
         ' Unlike the numeric checks elsewhere, a value such as "0" is not blank and still counts
         ' as an existing web record.
         If Not (String.IsNullOrWhiteSpace(erpO.vIdWebAdic)) Then
            lUpdates.Add(o)
            cntUpdates += If(postPutCountry(o, False, strErrores), 1, 0)
         Else
            lNews.Add(o)
            cntNews += If(postPutCountry(o, True, strErrores), 1, 0)
         End If
      Next
      Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cntNews} de {lNews.Count} registros, y se modificaron {cntUpdates} de {lUpdates.Count} registros." & vbNewLine
   End Function
   Private Shared Function getCountries() As List(Of ent_zalritix.Country)
      Dim dResult As New List(Of ent_zalritix.Country)
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiCountries
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of List(Of ent_zalritix.Country))(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   Private Shared Function getCountry(id As Integer) As ent_zalritix.Country
      Dim dResult As New ent_zalritix.Country
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiCountries & $"/{id}"
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of ent_zalritix.Country)(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Validates and sends one country. A failure adds a generic message naming no record.
   ''' </summary>
   Private Shared Function postPutCountry(o As ent_zalritix.Country, post As Boolean, ByRef strErrores As String)
      Dim posted As Integer = 0
      Dim result As Boolean
      Dim reqFields As String = ""
      If o.RequiredFields(reqFields) Then
         If post Then
            result = PostWithFiles(o, vUrlApiCountries)
         Else
            result = PutWithFiles(o, vUrlApiCountries)
         End If
         If Not result Then
            strErrores &= $"No se pudieron enviar los datos del país."
         End If
      Else
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result
   End Function
#End Region
#Region " Districts "
   ''' <summary>
   ''' Sends every district (localidad) in the ClsEnumerados list and shows the summary.
   ''' </summary>
   Public Shared Sub SendNewDistricts()
      Dim items = ClsEnumerados.Instancia.Localidades
      Dim strErrores = ""
      Dim strProceso = SendDistricts(items, strErrores)
      MessageBox.Show(strProceso, "Proceso finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
   End Sub
   Public Shared Function SendDistrict(erpO As localidad, ByRef strErrores As String) As String
      Dim lOriginal As New List(Of localidad)
      lOriginal.Add(erpO)
      SendDistrict = SendDistricts(lOriginal, strErrores)
   End Function
   ''' <summary>
   ''' A positive vIdWebAdic means PUT, otherwise POST. The summary shows successes out of attempts
   ''' for each kind.
   ''' </summary>
   Public Shared Function SendDistricts(lstErpO As List(Of localidad), ByRef strErrores As String) As String
      Dim lNews As New List(Of ent_zalritix.District)
      Dim lUpdates As New List(Of ent_zalritix.District)
      If strErrores Is Nothing Then strErrores = ""
      Dim cntNews As Integer
      Dim cntUpdates As Integer
      For Each erpO In lstErpO
         Dim o As New ent_zalritix.District
         o.LoadFromErpObject(erpO)
         If erpO.vIdWebAdic > 0 Then
            lUpdates.Add(o)
            cntUpdates += If(postPutDistrict(o, False, strErrores), 1, 0)
         Else
            lNews.Add(o)
            cntNews += If(postPutDistrict(o, True, strErrores), 1, 0)
         End If
      Next
      Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cntNews} de {lNews.Count} registros, y se modificaron {cntUpdates} de {lUpdates.Count} registros." & vbNewLine
   End Function
   Private Shared Function getDistricts() As List(Of ent_zalritix.District)
      Dim dResult As New List(Of ent_zalritix.District)
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiDistricts
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of List(Of ent_zalritix.District))(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   Private Shared Function getDistrict(id As Integer) As ent_zalritix.District
      Dim dResult As New ent_zalritix.District
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiDistricts & $"/{id}"
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of ent_zalritix.District)(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Sends the district's province first when StateOrProvinceId is 0 and the localidad has a
   ''' province, which in turn may send the country.
   ''' </summary>
   Private Shared Function postPutDistrict(o As ent_zalritix.District, post As Boolean, ByRef strErrores As String)
      Dim posted As Integer = 0
      Dim result As Boolean
      Dim reqFields As String = ""
      If o.RequiredFields(reqFields) Then
         ' The chain is localidad, then provincia, then pais. Each level is sent only if the
         ' object being sent has no web id for its parent, so a district whose StateOrProvinceId
         ' is already set never touches its province.
         If o.StateOrProvinceId = 0 AndAlso o.Localidad.provincia_id > 0 Then
            o.Localidad.Provincia.Refresh()
            SendStateOrProvince(o.Localidad.Provincia, strErrores)
            o.StateOrProvinceId = o.Localidad.Provincia.vIdWebAdic
         End If
         If post Then
            result = PostWithFiles(o, vUrlApiDistricts)
         Else
            result = PutWithFiles(o, vUrlApiDistricts)
         End If
         If Not result Then
            strErrores &= $"No se pudieron enviar los datos de la localidad."
         End If
      Else
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result
   End Function
#End Region
#Region " Orders "
   ''' <summary>
   ''' Reads orders with a given status, optionally limited in count and date range. A failure shows
   ''' a message box and returns an empty list.
   ''' </summary>
   Public Shared Function getOrders(statusId As Integer, cantLimit As Integer, fechaDesde As Date, fechaHasta As Date) As List(Of ent_zalritix.order)
      Dim dResult As New List(Of ent_zalritix.order)
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         ' A limit of 0 omits numRecords, and a date equal to dbCOLUMNS.getDefaultValue for Date
         ' omits that bound. For status 3, limit 50 and only fechaHasta set, the URL ends
         ' "?status=3&numRecords=50&fechaHasta=" followed by the short date in the current culture
         ' with slashes turned into dashes.
         Dim url = vPrefijoUrl & vUrlApiOrders & $"?status={statusId}{IIf(cantLimit <> 0, "&numRecords=" & cantLimit, "")}{IIf(fechaDesde <> dbCOLUMNS.getDefaultValue(fechaDesde.GetType), "&fechaDesde=" & fechaDesde.ToShortDateString.Replace("/", "-"), "")}{IIf(fechaHasta <> dbCOLUMNS.getDefaultValue(fechaHasta.GetType), "&fechaHasta=" & fechaHasta.ToShortDateString.Replace("/", "-"), "")}"

         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of List(Of ent_zalritix.order))(v)
         End If
      Catch ex As Exception
         MessageBox.Show("Ha ocurrido un error. " & vbNewLine & ex.Message)
      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Reads one order by id. On any error it returns a new, empty order.
   ''' </summary>
   Public Shared Function getOrder(id As Integer) As ent_zalritix.order
      Dim dResult As New ent_zalritix.order
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiOrders & $"/{id}"
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of ent_zalritix.order)(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Wraps one cart in a list so it goes through SendOrders.
   ''' </summary>
   Public Overloads Shared Function SendOrder(erpO As carrito, ByRef strErrores As String) As String
      If strErrores Is Nothing Then strErrores = ""
      Dim lOriginal As New List(Of carrito)
      lOriginal.Add(erpO)
      Dim strResult As String = SendOrders(lOriginal, strErrores)
      Return strResult
   End Function
   ''' <summary>
   ''' Only updates orders: carts without a positive vIdWebAdic are skipped and not counted. Each
   ''' remaining cart is converted and put through postPutOrder. The result string counts processed
   ''' carts, including skipped ones, and successful updates.
   ''' </summary>
   Public Overloads Shared Function SendOrders(lstErpO As List(Of carrito), ByRef strErrores As String) As String
      Dim lNews As New List(Of ent_zalritix.order)
      If strErrores Is Nothing Then strErrores = ""
      Dim cntUpdates As Integer

      For Each erpO In lstErpO
         ' The inner test repeats this one, so only carts that already exist on the web are loaded
         ' and sent.
         If erpO.vIdWebAdic > 0 Then
            Dim o As New ent_zalritix.order
            o.LoadFromErpObject(erpO)
            If erpO.vIdWebAdic > 0 Then
               lNews.Add(o)
               cntUpdates += If(postPutOrder(o, False, strErrores), 1, 0)
            End If
         End If
      Next

      Return $"Se procesaron {lstErpO.Count} registros. Se modificaron {cntUpdates} registros." & vbNewLine
   End Function
   ''' <summary>
   ''' Sets the new status and note on the web order and posts it to the change-order-status path
   ''' with the order's Id appended. The summary always reports 1 processed and 1 or 0 modified.
   ''' statusId is passed by reference, but this method does not change it.
   ''' </summary>
   Public Overloads Shared Function ChangeStatusOrder(w As ent_zalritix.order, ByRef statusId As Integer, changeNotes As String, ByRef strErrores As String) As String
      If strErrores Is Nothing Then strErrores = ""
      w.npStatusId = statusId
      w.npChangeStatusNote = changeNotes
      Dim cntUpdates As Integer
      ' PostWithFiles adds nothing to a POST path, so the "/" and Id appended here are the only id
      ' in the URL.
      cntUpdates += If(PostWithFiles(w, vUrlApiOrdersChangeStatus & $"/{w.Id}"), 1, 0)

      Return $"Se procesaron {1} registros. Se modificaron {cntUpdates} registros." & vbNewLine
   End Function
   ''' <summary>
   ''' Orders are sent to the change-order-status path whether posted or put. PutWithFiles appends
   ''' the Id only when the order's EnviaIdEnPut is set.
   ''' </summary>
   Private Shared Function postPutOrder(o As ent_zalritix.order, post As Boolean, ByRef strErrores As String) As Boolean
      Dim result As Boolean
      Dim reqFields As String = ""

      If o.RequiredFields(reqFields) Then
         If post Then
            ' SendOrders always passes post False, so this branch runs only for other callers.
            result = PostWithFiles(o, vUrlApiOrdersChangeStatus)
         Else
            result = PutWithFiles(o, vUrlApiOrdersChangeStatus)
         End If
         If Not result Then
            strErrores &= $"No se pudieron enviar los datos de la orden."
         End If
      Else
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result

   End Function
#End Region
#Region " PromocionCategoria "
   ''' <summary>
   '''  Envia una categoria recibiendo un obj ent_erp
   ''' </summary>
   ''' <param name="erpO"></param>
   ''' <param name="strErrores"></param>
   ''' <returns></returns>
   Public Overloads Shared Function SendPromocionCategoria(erpO As promocion_categoria, ByRef strErrores As String) As String
      If strErrores Is Nothing Then strErrores = ""
      Dim l As New List(Of promocion_categoria)
      l.Add(erpO)
      Return SendPromocion_Categoria(l, strErrores)
   End Function

   ''' <summary>
   '''  Envia las categorias recibiendo una lista de obj erp
   ''' </summary>
   ''' <param name="lstErpO"></param>
   ''' <param name="strErrores"></param>
   ''' <returns></returns>
   Public Overloads Shared Function SendPromocion_Categoria(lstErpO As List(Of promocion_categoria), ByRef strErrores As String) As String
      Dim lNews As New List(Of ent_zalritix.promocionCategoria)
      Dim lUpdates As New List(Of ent_zalritix.promocionCategoria)
      If strErrores Is Nothing Then strErrores = ""


      Dim cntNews As Integer
      Dim cntUpdates As Integer
      For Each erpO In lstErpO
         Dim o As New ent_zalritix.promocionCategoria
         o.LoadFromErpObject(erpO)
         ' Promotion categories are split on id_web rather than on vIdWebAdic, the field most
         ' other entities use here.
         If erpO.id_web > 0 Then
            lUpdates.Add(o)
            cntUpdates += If(postPutPromocionCategoria(o, False, strErrores), 1, 0)
         Else
            lNews.Add(o)
            cntNews += If(postPutPromocionCategoria(o, True, strErrores), 1, 0)
         End If
      Next
      Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cntNews} y se modificaron {cntUpdates} registros." & vbNewLine
   End Function

   ''' <summary>
   ''' Downloads all promotion categories. A failure shows a message box and returns the empty list.
   ''' </summary>
   Private Shared Function getPromocionCategorias() As List(Of ent_zalritix.promocionCategoria)
      Dim dResult As New List(Of ent_zalritix.promocionCategoria)
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiPromocionCategoria
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of List(Of ent_zalritix.promocionCategoria))(v)
         End If
      Catch ex As Exception
         MessageBox.Show("Ha ocurrido un error. " & vbNewLine & ex.Message)
      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Reads one promotion category by id. On any error it returns a new, empty object.
   ''' </summary>
   Private Shared Function getPromocionCategoria(id As Integer) As ent_zalritix.promocionCategoria
      Dim dResult As New ent_zalritix.promocionCategoria
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiPromocionCategoria & $"/{id}"
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of ent_zalritix.promocionCategoria)(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Validates and sends one promotion category. On failure the message includes its title.
   ''' </summary>
   Private Shared Function postPutPromocionCategoria(o As ent_zalritix.promocionCategoria, post As Boolean, ByRef strErrores As String)
      Dim result As Boolean
      Dim reqFields As String = ""
      If o.RequiredFields(reqFields) Then
         If post Then
            result = PostWithFiles(o, vUrlApiPromocionCategoria)
         Else
            result = PutWithFiles(o, vUrlApiPromocionCategoria)
         End If
         If Not result Then
            strErrores &= $"No se pudieron enviar los datos de la promocion_categoria: {o.title}."
         End If
      Else
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result
   End Function

#End Region
#Region " Promociones "

   ''' <summary>
   '''  Envia una promociones recibiendo un obj ent_erp
   ''' </summary>
   ''' <param name="erpO"></param>
   ''' <param name="strErrores"></param>
   ''' <returns></returns>
   Public Overloads Shared Function SendPromocion(erpO As promocion, ByRef strErrores As String) As String
      If strErrores Is Nothing Then strErrores = ""
      Dim l As New List(Of promocion)
      l.Add(erpO)
      Dim str As String = SendPromociones(l, strErrores)
      Return str
   End Function

   ''' <summary>
   '''  Envia las promociones recibiendo una lista de obj erp
   ''' </summary>
   ''' <param name="lstErpO"></param>
   ''' <param name="strErrores"></param>
   ''' <returns></returns>
   Public Overloads Shared Function SendPromociones(lstErpO As List(Of promocion), ByRef strErrores As String) As String
      Dim lNews As New List(Of ent_zalritix.promotion)
      Dim lUpdates As New List(Of ent_zalritix.promotion)
      If strErrores Is Nothing Then strErrores = ""


      Dim cntNews As Integer
      Dim cntUpdates As Integer
      For Each erpO In lstErpO
         ' Each promotion writes a header line to the console log, then a line for the chosen
         ' action and a closing line with the id read after the send.
         ClsZalritix.EscribirLinea($"*** Enviar datos de la promoción: {erpO.descripcion}")
         Dim o As New ent_zalritix.promotion
         o.LoadFromErpObject(erpO)

         ' A positive vIdWebAdic means PUT, otherwise POST.
         If erpO.vIdWebAdic > 0 Then
            lUpdates.Add(o)
            ClsZalritix.EscribirLinea("---- Enviar a la web las modificaciones de la promoción.")
            cntUpdates += If(postPutPromotion(o, False, strErrores), 1, 0)
         Else
            lNews.Add(o)
            ClsZalritix.EscribirLinea("---- Enviar a la web la nueva promoción.")
            cntNews += If(postPutPromotion(o, True, strErrores), 1, 0)
         End If
         ' The Id Web shown is read from the ERP object after the send, so for a new promotion it
         ' shows whatever id the send left there.
         ClsZalritix.EscribirLinea($"---- Finalizó el envío de datos de la promoción. Id Web = {erpO.vIdWebAdic}")
      Next
      Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cntNews} y se modificaron {cntUpdates} registros." & vbNewLine
   End Function

   ''' <summary>
   ''' Validates and sends one promotion, adding a generic failure message when the request fails.
   ''' </summary>
   Private Shared Function postPutPromotion(o As ent_zalritix.promotion, post As Boolean, ByRef strErrores As String)

      Dim result As Boolean
      Dim reqFields As String = ""
      If o.RequiredFields(reqFields) Then
         If post Then
            result = PostWithFiles(o, vUrlApiPromocion)
         Else
            result = PutWithFiles(o, vUrlApiPromocion)
         End If
         If Not result Then
            strErrores &= $"No se pudieron enviar los datos de la Promoción."
         End If
      Else
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result
   End Function
#End Region
#Region " Products "

   ''' <summary>
   ''' Sends every product belonging to a rubro flagged for the web, on a worker task while the UI
   ''' thread shows progress. The summary plus errors are written to ErroresExpProductos.txt.
   ''' </summary>
   Public Shared Sub SendNewProducts()
      Dim strProceso As String
      Dim frm As System.Windows.Forms.Form = FuncUtiles.CargarBarraDeProgreso("Enviando datos...")
      Dim tskApi As New System.Threading.Tasks.Task(
         Sub()
            ClsZalritix.EscribirLinea("")
            ClsZalritix.EscribirLinea("Buscando todos los rubros marcados para Web...")
            Dim erp = ClsEnumerados.Instancia.lst_Rubro
            ' Only rubros with vEsWebAdic set are used; their ids become the filter for the
            ' product query.
            Dim rubros = erp.FindAll(Function(x) x.vEsWebAdic)
            Dim rubroIds = rubros.Select(Function(x) x.id).ToList
            ClsZalritix.EscribirLinea($"Se encontraron {rubroIds.Count} rubros.")
            ClsZalritix.EscribirLinea("Buscando productos para los rubros...")
            Dim productos As List(Of producto)
            Dim strErrores As String
            ' Products are loaded with the session connection from the worker thread, while the UI
            ' thread keeps pumping messages.
            productos = producto.FillListByFilter(ClsVariablesSesion.Instancia.getConn, rubroIds)
            ClsZalritix.EscribirLinea("")
            ClsZalritix.EscribirLinea($"Enviando {productos.Count} productos...")
            ClsZalritix.EscribirLinea("")
            strErrores = ""
            ' SendProducts does the full per-product sequence, including brand, category, options,
            ' attributes, images and stock.
            strProceso = SendProducts(productos, strErrores)
            If strErrores.Length > 0 Then strProceso = strProceso & vbNewLine & strErrores
         End Sub)

      tskApi.Start()

      ' Waits with DoEvents until the task completes. A faulted task rethrows its exception here.
      While Not tskApi.Status = Threading.Tasks.TaskStatus.RanToCompletion
         System.Windows.Forms.Application.DoEvents()
         If tskApi.IsFaulted Then Throw tskApi.Exception
      End While

      FuncUtiles.CerrarBarraDeProgreso(frm)

      ' Called after the progress form is closed, with the summary and any error text.
      FuncUtiles.CrearArchivoTxt("Se ha creado un archivo con los errores.", strProceso, "ErroresExpProductos.txt")
   End Sub


   ''' <summary>
   ''' Wraps one product in a list so single and bulk sends share SendProducts.
   ''' </summary>
   Public Overloads Shared Function SendProduct(erpO As producto, ByRef strErrores As String) As String
      If strErrores Is Nothing Then strErrores = ""
      Dim lOriginal As New List(Of producto)
      lOriginal.Add(erpO)
      Dim strResult As String = SendProducts(lOriginal, strErrores)
      Return strResult
   End Function
   ''' <summary>
   ''' Converts each product and sends it with postPutProduct. A positive vIdWebAdic means PUT,
   ''' otherwise POST. Every step is logged to the console, and the summary counts successes only.
   ''' </summary>
   Public Overloads Shared Function SendProducts(lstErpO As List(Of producto), ByRef strErrores As String) As String

      Dim lNews As New List(Of ent_zalritix.product)
      Dim lUpdates As New List(Of ent_zalritix.product)

      If strErrores Is Nothing Then strErrores = ""


      Dim cntNews As Integer
      Dim cntUpdates As Integer
      For Each erpO In lstErpO
         ClsZalritix.EscribirLinea($"*** Enviar datos de producto: {erpO.cod_bar} - {erpO.descripcion}")
         Dim o As New ent_zalritix.product
         o.LoadFromErpObject(erpO)
         ' The choice between create and update is made from the ERP value before the send. A new
         ' product posted here is not put again in the same call.
         If erpO.vIdWebAdic > 0 Then
            lUpdates.Add(o)
            ClsZalritix.EscribirLinea("---- Enviar a la web las modificaciones del producto.")
            cntUpdates += If(postPutProduct(o, False, strErrores) = True, 1, 0)
         Else
            lNews.Add(o)
            ClsZalritix.EscribirLinea("---- Enviar a la web el nuevo producto.")
            cntNews += If(postPutProduct(o, True, strErrores) = True, 1, 0)
         End If
         ' The Id Web is read after the send, so it shows any id the send stored.
         ClsZalritix.EscribirLinea($"---- Finalizó el envío de datos del producto. Id Web = {erpO.vIdWebAdic}")
      Next

      Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cntNews} y se modificaron {cntUpdates} registros." & vbNewLine

   End Function
   ''' <summary>
   ''' Downloads products from the quick-search path. Any error returns an empty list.
   ''' </summary>
   Private Shared Function getProductsShort(name As String) As List(Of ent_zalritix.product)
      Dim dResult As New List(Of ent_zalritix.product)
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try

         Dim url = vPrefijoUrl & vUrlApiProducts & "/quick-search"
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of List(Of ent_zalritix.product))(v)
         End If
      Catch ex As Exception

      End Try

      Return dResult
   End Function

   ''' <summary>
   ''' Reads one product by id and returns a new, empty product on any error. postPutProduct uses it
   ''' to read back the image ids after a send.
   ''' </summary>
   Public Shared Function getProduct(id As Integer) As ent_zalritix.product
      Dim dResult As New ent_zalritix.product
      If Not Instance.Token.isValid Then Instance.Token.Refresh()

      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiProducts & $"/{id}"
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of ent_zalritix.product)(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Sends one product with everything it depends on, in this order: brand, category chain, each
   ''' option and attribute, the product itself, then options and variations for parent products. If
   ''' the product send succeeds, it also reads back image ids, re-sends the attributes and sends
   ''' stock for every web sale warehouse. If required fields are missing, no request is made and
   ''' False is returned.
   ''' </summary>
   Private Shared Function postPutProduct(o As ent_zalritix.product, post As Boolean, ByRef strErrores As String) As Boolean
      Dim result As Boolean
      Dim reqFields As String = ""

      ClsZalritix.EscribirLinea("--- Verificando datos obligatorios.")
      If o.RequiredFields(reqFields) Then
         ' A brand is sent only when brandId is Nothing or 0 and the product has a marca. The
         ' brand's web id is then copied, whatever the result of that send.
         If (o.brandId Is Nothing OrElse o.brandId = 0) AndAlso o.producto.marca_id > 0 Then
            o.producto.MarKa.Refresh()
            SendBrand(o.producto.MarKa, strErrores)
            o.brandId = o.producto.MarKa.vIdWebAdic
            ClsZalritix.EscribirLinea($"--- Se envió la marca {o.producto.v_Marca}")
         End If

         ' CDbl lets the ids be compared as numbers whatever their stored type. If none is
         ' non-zero and the product has a rubro, the rubro chain is sent and the positive web ids
         ' of the rubro and its parents are added. For example, with web ids 12 for the rubro, 5
         ' for its parent and 0 for an unsent grandparent, 12 and 5 are added.
         If Not o.categoryIds.Exists(Function(x) CDbl(x) <> 0) AndAlso o.producto.rubro_id > 0 Then
            o.producto.Rubro.Refresh()
            SendCategory(o.producto.Rubro, strErrores)
            ClsZalritix.EscribirLinea($"--- Se envió el rubro {o.producto.StringRubro}")
            For Each r In o.producto.Rubro.lstRubroYPadres
               If r.vIdWebAdic > 0 Then
                  o.categoryIds.Add(r.vIdWebAdic)
               End If
            Next
         End If


         ' Every option is sent on every product send, as create or update depending on its own
         ' web id, and op.id then takes the option's web id.
         For Each op In o.options
            SendProductOption(op.PropiedadValor, strErrores)
            op.id = op.PropiedadValor.vIdWebAdic
            ClsZalritix.EscribirLinea($"--- Se envió la Opción: {op.PropiedadValor.nombre}")
         Next

         ' Attributes follow the same pattern, and sending an attribute can in turn send its
         ' group.
         For Each attr In o.attributes
            SendProductAttribute(attr.Propiedad, strErrores)
            attr.id = attr.Propiedad.vIdWebAdic
            ClsZalritix.EscribirLinea($"--- Se envió la Propiedad: {attr.Propiedad.nombre}")
         Next

         ClsZalritix.EscribirLinea($"---- Enviando producto.")
         ' The POST branch logs "created" whatever the result. The PUT branch logs only on
         ' success.
         If post Then
            result = PostWithFiles(o, vUrlApiProducts)
            ClsZalritix.EscribirLinea($"---- Se creó el producto.")
         Else
            result = PutWithFiles(o, vUrlApiProducts)
            If result Then
               ClsZalritix.EscribirLinea($"---- Se modificó el producto.")
            End If
         End If

         If Not result Then
            strErrores &= $"No se pudieron enviar los datos del producto: {o.name}."
         End If

         'Evaluo si es un producto padre y luego lo modifico, como la appi no lo agrega en el lado web
         If o.producto.vLstProductosHijosActivos.Any Then
            ' SetModoEspecial is shared on the product class, so the mode affects every product
            ' object until it is reset. It is set just before the PUT to editar-opciones and
            ' cleared right after, so later sends of any product use the normal mode.
            ent_zalritix.product.SetModoEspecial("OPCIONES")
            Dim resultEditOptions = PutWithFiles(o, vUrlApiProducts & "/editar-opciones")
            ent_zalritix.product.SetModoEspecial("")
            If resultEditOptions Then
               ClsZalritix.EscribirLinea($"---- Se enviaron las opciones del producto.")
            End If

            'enviar las variaciones

            ent_zalritix.product.SetModoEspecial("VARIACIONES")
            ' The variations PUT runs even if the options PUT failed. Neither result changes the
            ' value this method returns.
            Dim resultEditVariaciones = PutWithFiles(o, vUrlApiProducts & "/editar-variaciones")
            ent_zalritix.product.SetModoEspecial("")
            If resultEditVariaciones Then
               ClsZalritix.EscribirLinea($"---- Se enviaron las variaciones del producto.")
            End If

         End If

         ' The follow-up steps below run only when the main product send succeeded.
         If result Then
            ' The product is read back by o.producto.vIdWebAdic. After a POST, the id in the
            ' Location header was passed to UpdateIdWeb in ProcessResponse.
            Dim prdtWentry As ent_zalritix.product = getProduct(o.producto.vIdWebAdic)
            If prdtWentry IsNot Nothing AndAlso prdtWentry.Id > 0 Then
               Dim i As Integer = 0
               ' Web images are matched to local photos by position. For web images with ids 31, 0
               ' and 33 and local photos A, B and C, A gets 31, B is untouched and C gets 33,
               ' because i advances for every web image, even one skipped for a zero id. Web
               ' images beyond the number of local photos are ignored.
               For Each iFoto In prdtWentry.productImages
                  If iFoto.id > 0 Then
                     ' Each matched photo gets its web id, has its foto member set to Nothing, and
                     ' is saved with the session connection and transaction. It therefore carries
                     ' a web id and is not attached again by later sends.
                     If i < o.producto.vLstFotos.Count Then
                        Dim f = o.producto.vLstFotos(i)
                        If f IsNot Nothing Then
                           f.vIdWebAdic = iFoto.id
                           f.foto = Nothing
                           f.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                           ClsZalritix.EscribirLinea($"--- Se actualizó la imagen {f.vAdicNombreArchivo}")
                        End If
                     End If
                  End If
                  i += 1
               Next

            End If

            're-enviar los atributos
            For Each attr In o.attributes
               ' The editar-atributos PUT sends the whole product, with the ATRIBUTOS mode set
               ' around it. It runs once per attribute, so a product with 3 attributes is put 3
               ' times and a product without attributes is not put at all.
               ent_zalritix.product.SetModoEspecial("ATRIBUTOS")
               Dim resultEditAttributes = PutWithFiles(o, vUrlApiProducts & "/editar-atributos")
               ent_zalritix.product.SetModoEspecial("")
            Next

            'Envio los stocks
            Dim lExisProd As New List(Of npProductoExistencia)
            ' Stock-tracked products take their quantities from producto_stk rows of type VENTA
            ' for this product. Other products take theirs from one producto_cantidad row per
            ' warehouse.
            If o.producto.es_producto_stk Then
               Dim lstStks = producto_stk.FillListByParameters(True, New List(Of Integer), "", 0, 0, 0, True, 0, "", False, False, Nothing, "VENTA", o.producto.id, 0, Nothing, False, Nothing, True, Nothing, Date.MinValue, Date.MinValue, False, 0, 0D, Nothing, Nothing)
               For Each prStk In lstStks
                  lExisProd.Add(New npProductoExistencia With {.producto_id = prStk.producto_id, .deposito_id = prStk.v_deposito_id, .cantidad = prStk.cantidad, .Producto = prStk.Producto, .ProductoStk = prStk, .producto_stk_id = prStk.id})
               Next
            Else
               Dim cntStockDeposito = producto_cantidad.FillListByProducto(o.producto.id, ClsVariablesSesion.Instancia.getConn)
               For Each prCant In cntStockDeposito
                  ' When automatic combo stock is on, a combo's quantity in each warehouse is
                  ' replaced by the number of complete combos its components allow there, computed
                  ' from stock read per component.
                  If prCant.Producto.v_EsCombo AndAlso cfg_Configuracion.Param_STOCK_DE_COMBOS_AUTOMATICO Then
                     Dim cntCombosAArmar As Integer = CalcularCantidadMaximaDeCombosParaArmar(prCant.Producto.Combo, prCant.Deposito, Nothing)
                     prCant.cantidad = cntCombosAArmar
                  End If
                  lExisProd.Add(New npProductoExistencia With {.producto_id = prCant.producto_id, .deposito_id = prCant.deposito_id, .cantidad = prCant.cantidad, .Producto = prCant.Producto, .ProductoCantidad = prCant})
               Next
            End If

            ' Each sale-type, web-flagged warehouse that has no stock row gets one with quantity
            ' 0. SendStocks then brings the web figure down: for example, a web stock of 4 with no
            ' reserve gives an adjustment of -4.
            For Each drw In ClsEnumerados.Instancia.lst_DepositoSucursal
               If drw.Sector.vEsTipoVenta AndAlso drw.vEsWebAdic Then
                  If Not lExisProd.Exists(Function(x) x.deposito_id = drw.id) Then
                     Dim s As New npProductoExistencia With {.producto_id = o.producto.id, .deposito_id = drw.id, .cantidad = 0}
                     lExisProd.Add(s)
                  End If
               End If
            Next

            ' Only entries whose warehouse is both a sale type and flagged for the web are sent,
            ' one SendStock call each. Rows from other warehouses are collected above but dropped
            ' here.
            For Each drw In lExisProd
               If drw.Deposito.Sector.vEsTipoVenta AndAlso drw.Deposito.vEsWebAdic Then
                  SendStock(drw, strErrores)
               End If
            Next

         End If
      Else
         ClsZalritix.EscribirLinea($"---- {o.vErpObjectText} no posee los campos obligatorios: {reqFields}.")
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result

   End Function
   ''' <summary>
   ''' Posts the product to the change-status path with its Id appended. The summary always reports
   ''' 1 processed and 1 or 0 modified.
   ''' </summary>
   Public Shared Function ChangeStatusProduct(w As ent_zalritix.product, ByRef strErrores As String) As String
      If strErrores Is Nothing Then strErrores = ""
      Dim cntUpdates As Integer
      cntUpdates += If(PostWithFiles(w, vUrlApiProductsChangeStatus & $"/{w.Id}"), 1, 0)
      Return $"Se procesaron {1} registros. Se modificaron {cntUpdates} registros." & vbNewLine
   End Function
   ''' <summary>
   ''' Returns how many complete combos can be built in Deposito: the smallest whole quotient of
   ''' component stock over required quantity, or 0 when any component lacks enough for one combo.
   ''' When lstPCCcomponentes is given, stock for non-tracked components comes from that list. When
   ''' it is Nothing, stock is read from the database, and fraction and combo components are first
   ''' recalculated.
   ''' </summary>
   Private Shared Function CalcularCantidadMaximaDeCombosParaArmar(Combo As combo, Deposito As deposito, lstPCCcomponentes As List(Of producto_cantidad)) As Integer

      ' The minimum starts at 99999, so the first component with enough stock sets it. When no
      ' component qualifies, the count check at the end returns 0 anyway.
      Dim cantCombos As Integer = 99999
      Dim v_Cantidad As Integer = 0
      Dim v_CantidadSeleccionada As Integer = 0
      Dim lstPCCAActualizar As List(Of producto_cantidad)
      Dim lstProdStk As List(Of producto)

      For Each cmb In Combo.lstComboProducto
         Dim stkPRodDeposito As Decimal = 0
         ' A stock-tracked component takes the cantidad of the first producto_stk row for its
         ' branch, sector and warehouse. With no rows its stock is 0.
         If cmb.Producto.es_producto_stk Then
            Dim lstPstk = producto_stk.FillListByParameters(True, "", "", "", "", "", Deposito.Sector.sucursal_id, Deposito.sector_id, Deposito.id, True, 0, "", False, False, Nothing, "", cmb.producto_id, 0, Nothing, False, Nothing, False, Nothing, Date.MinValue, Date.MinValue, False, 0, False, 0D, Nothing, Nothing)
            If lstPstk IsNot Nothing AndAlso lstPstk.Count > 0 Then
               stkPRodDeposito = lstPstk.First.cantidad
            End If
         Else
            Dim StockDeposito As New producto_cantidad
            ' In list mode, a component missing from the list is replaced by a new
            ' producto_cantidad holding only the product and warehouse ids, so its cantidad is
            ' whatever a new object holds.
            If lstPCCcomponentes IsNot Nothing Then
               StockDeposito = lstPCCcomponentes.Find(Function(x) x.producto_id = cmb.producto_id And x.deposito_id = Deposito.id)
               If StockDeposito Is Nothing Then
                  StockDeposito = New producto_cantidad
                  StockDeposito.producto_id = cmb.producto_id
                  StockDeposito.deposito_id = Deposito.id
               End If
            Else
               ' When stock of combos and fractions is shown and the component is itself a
               ' fraction (it has a parent product) or a combo, the parent's stock and its
               ' children's rows are loaded, recalculated together, and the component's own row is
               ' taken from the result.
               If cfg_Configuracion.Param_MOSTRAR_STOCK_DE_COMBOS_Y_FRACCIONES AndAlso ((cmb.Producto.padre_producto_id > 0) OrElse cmb.Producto.v_EsCombo) Then
                  lstPCCAActualizar = New List(Of producto_cantidad)
                  If cmb.Producto.padre_producto_id > 0 Then
                     StockDeposito.FillByProductoDeposito(cmb.Producto.padre_producto_id, Deposito.id, ClsVariablesSesion.Instancia.getConn())
                     lstPCCAActualizar.Add(StockDeposito)
                     AgregarProductoCantidadHijos(lstPCCAActualizar)
                  End If
                  lstProdStk = New List(Of producto)
                  lstProdStk.Add(cmb.Producto)
                  CalcularStockFraccionesCombos(lstPCCAActualizar, lstProdStk) 'lstPCCAActualizar = Stock de los combos y las Fracciones a actualizar.
                  StockDeposito = lstPCCAActualizar.Find(Function(x) x.producto_id = cmb.producto_id)
               Else
                  StockDeposito.FillByProductoDeposito(cmb.producto_id, Deposito.id, ClsVariablesSesion.Instancia.getConn())
               End If
            End If
            If StockDeposito IsNot Nothing Then
               stkPRodDeposito = StockDeposito.cantidad
            Else
               stkPRodDeposito = 0
            End If
         End If

         'Cantidad requerida por el Combo para el producto y cantidad seleccionada
         cmb.v_CantidadSeleccionada = 0
         cmb.v_CantidadSeleccionada = stkPRodDeposito

         ' Example: component A needs 2 and has 9 (quotient 4), component B needs 3 and has 7
         ' (quotient 2), so the minimum is 2. A component with less than its required quantity is
         ' not counted, so if a third component needs 1 and has 0, only 2 of 3 qualify and the
         ' result is 0.
         If cmb.v_CantidadSeleccionada >= cmb.cantidad Then
            v_Cantidad = Math.Truncate(cmb.v_CantidadSeleccionada / cmb.cantidad)
            v_CantidadSeleccionada += 1
            If v_Cantidad < cantCombos Then cantCombos = v_Cantidad
         End If

         If cantCombos <= 0 Then
            Exit For
         End If

      Next

      'si no existen TODOS los productos con la cantidad necesaria para armar el combo, Cantidad = 0
      If v_CantidadSeleccionada = Combo.lstComboProducto.Count Then
         ' The stock read for each component is left in its v_CantidadSeleccionada after return,
         ' so the combo_producto objects carry it afterwards.
         CalcularCantidadMaximaDeCombosParaArmar = cantCombos
      Else
         CalcularCantidadMaximaDeCombosParaArmar = 0
      End If

   End Function
   ''' <summary>
   ''' Adds a row for each child product of every row already in the list, in the same warehouse,
   ''' unless one exists. For parent P in warehouse 2 with children F1 and F2, the list becomes P@2,
   ''' F1@2 and F2@2. New rows carry only the two ids.
   ''' </summary>
   Private Shared Sub AgregarProductoCantidadHijos(lstPC As List(Of producto_cantidad))
      ' The loop runs over a copy, so rows added during it are not expanded: only one level of
      ' children is added.
      For Each iPC In lstPC.Select(Function(x) x).ToList
         For Each prodHijo In iPC.Producto.lst_HijoProducto
            If Not lstPC.Exists(Function(x) x.producto_id = prodHijo.id And x.deposito_id = iPC.deposito_id) Then
               Dim PCgen As New producto_cantidad
               PCgen.producto_id = prodHijo.id
               PCgen.deposito_id = iPC.deposito_id
               lstPC.Add(PCgen)
            End If
         Next
      Next
   End Sub
   ''' <summary>
   ''' Recalculates, in place, the quantity of combo and fraction rows in lstPC. Combos become the
   ''' number buildable from their components' stock in the same warehouse, when automatic combo
   ''' stock is on. Fractions become their parent's quantity scaled by the ratio of fraction units.
   ''' </summary>
   Private Shared Sub CalcularStockFraccionesCombos(lstPC As List(Of producto_cantidad), lstProd As List(Of producto))
      'Cargo el Stock pedido para todos los productos (FRACCIONES o COMBOS), en su "producto" correspondiente.
      For Each iPC In lstPC
         ' Rows whose product is not in lstProd keep the Producto they already had.
         Dim produc = lstProd.Find(Function(x) x.id = iPC.producto_id)
         If produc IsNot Nothing Then
            iPC.Producto = produc
         End If
      Next

      'Primero Actualizo el Stock de los Combos, luego el de las Fracciones
      Dim lstPcCombosTodosLosDepositos As New List(Of producto_cantidad)
      ' Without automatic combo stock no component rows are gathered, and the combo branch below
      ' leaves combo quantities unchanged.
      If cfg_Configuracion.Param_STOCK_DE_COMBOS_AUTOMATICO Then
         Dim lstComboProducto As New List(Of combo_producto)
         For Each prd In lstProd
            If prd.v_EsCombo Then lstComboProducto.AddRange(prd.Combo.lstComboProducto)
         Next
         ' Component ids are de-duplicated so each product is queried once, even when several
         ' combos share it.
         Dim lstProdID As List(Of Integer) = lstComboProducto.Select(Function(x) x.producto_id).Distinct.ToList
         Dim lstDepositosIds As New List(Of Integer)
         lstDepositosIds.Add(ClsVariablesSesion.Instancia.Sucursal.id)
         Dim lstProdStkCombos As New List(Of producto_stk)
         'Todos los Productos que componen el combo en los Depositos de la Sucursal
         lstPcCombosTodosLosDepositos = producto_cantidad.FillListByProductoDepositoSucursalIds(lstProdID, Nothing, lstDepositosIds, ClsVariablesSesion.Instancia.getConn())

         For Each prd As combo_producto In lstComboProducto
            For Each drDepositos In ClsEnumerados.Instancia.lst_DepositoSucursal
               lstProdStkCombos.AddRange(producto_stk.FillListByParameters(True, "", "", "", "", "", ClsVariablesSesion.Instancia.Sucursal.id, drDepositos.sector_id, drDepositos.id, True, 0, "", False, False, Nothing, "", prd.producto_id, 0, Nothing, False, Nothing, False, Nothing, Date.MinValue, Date.MinValue, False, 0, False, 0D, Nothing, Nothing))
            Next
         Next

         ' Component rows that are also being recalculated in lstPC are swapped for the lstPC
         ' object, so combo counts use the values from this pass rather than a second copy. The
         ' loop runs over a snapshot because the list is changed inside it.
         For Each iPC In lstPcCombosTodosLosDepositos.Select(Function(x) x).ToList
            Dim existeComboEnLista = lstPC.Find(Function(x) x.producto_id = iPC.producto_id And x.deposito_id = iPC.deposito_id)
            If existeComboEnLista IsNot Nothing Then
               lstPcCombosTodosLosDepositos.Add(existeComboEnLista)
               lstPcCombosTodosLosDepositos.Remove(iPC)
            End If
         Next
      End If


      'Recalculo Stock de Combos y las Fracciones: cantidad de los Combos según el que tenga el Padre en Deposito; Cantidad de las Fracciones según el que tenga el Padre en Deposito
      For Each iPC In lstPC
         ' Rows are processed in list order, so a fraction uses its parent's quantity as it stands
         ' when the fraction is reached.
         If iPC.Producto.v_EsCombo Then
            'Si es COMBO (STK o normal) calculo cuantos combos puedo Armar del producto_id x, en Deposito.Id y.
            If cfg_Configuracion.Param_STOCK_DE_COMBOS_AUTOMATICO Then
               Dim lstPCCcomponentes As New List(Of producto_cantidad)
               For Each iCmb In iPC.Producto.Combo.lstComboProducto
                  Dim prodCant = lstPcCombosTodosLosDepositos.Find(Function(x) x.producto_id = iCmb.producto_id And x.deposito_id = iPC.deposito_id)
                  If prodCant IsNot Nothing Then lstPCCcomponentes.Add(prodCant)
               Next
               iPC.cantidad = CalcularCantidadMaximaDeCombosParaArmar(iPC.Producto.Combo, iPC.Deposito, lstPCCcomponentes)
            End If
         Else
            'Si es FRACCION calculo la cantidad. (la proporción de Cantidad con relación a la cantidad de PADRE)
            If iPC.Producto.padre_producto_id <> 0 Then
               Dim PFracción = lstPC.Find(Function(x) x.producto_id = iPC.Producto.padre_producto_id And x.deposito_id = iPC.deposito_id)
               If PFracción IsNot Nothing Then
                  ' Example: the parent has 10 with vUnidadDeFraccion 1 and the fraction has
                  ' vUnidadDeFraccion 0.5, so the fraction gets 10 × (1 / 0.5) = 20. Without a
                  ' parent row in the same warehouse, the fraction's quantity is left unchanged.
                  iPC.cantidad = (PFracción.cantidad * (PFracción.Producto.vUnidadDeFraccion / iPC.Producto.vUnidadDeFraccion))
               End If
            End If
         End If
      Next
   End Sub
   Public Sub SendNewProductPrices()

   End Sub
   Public Sub SendProductPrice(erpO As producto)
      Dim lOriginal As New List(Of producto)
      lOriginal.Add(erpO)
      SendProductPrices(lOriginal, False)
   End Sub
   ''' <summary>
   ''' Sends prices in one batch. Products whose id_web is 0 or less are first sent whole through
   ''' SendProduct. Every price is then queued for a single PUT. cntNews counts products that needed
   ''' creating, whatever the result of SendProduct. cntUpdates is the whole batch size on success
   ''' and 0 on failure.
   ''' </summary>
   Public Shared Function SendProductPrices(lstErpO As List(Of producto), ByRef strErrores As String) As String

      Dim lNews As New List(Of ent_zalritix.product_price)
      Dim lUpdates As New List(Of ent_zalritix.product_price)


      If strErrores Is Nothing Then strErrores = ""


      Dim cntNews As Integer
      Dim cntUpdates As Integer
      For Each erpO In lstErpO
         ClsZalritix.EscribirLinea($"*** Enviar precio de producto: {erpO.cod_bar} - {erpO.descripcion}")
         Dim o As New ent_zalritix.product_price
         o.LoadFromProducto(erpO)
         ' The new-product test uses id_web, while SendProducts decides by vIdWebAdic.
         If erpO.id_web <= 0 Then
            lNews.Add(o)
            ClsZalritix.EscribirLinea("---- Enviar a la web el nuevo producto.")
            cntNews += 1
            SendProduct(erpO, strErrores)
         End If
         lUpdates.Add(o)
         ClsZalritix.EscribirLinea($"---- Finalizó el envío de precio del producto. Id Web = {erpO.id_web}")
      Next
      ' An empty input list makes no request and reports 0 updates.
      If lUpdates.Any Then
         cntUpdates += If(postPutProductPrices(lUpdates, False, strErrores), lUpdates.Count, 0)
      End If
      Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cntNews} y se modificaron {cntUpdates} registros." & vbNewLine
   End Function
   ''' <summary>
   ''' Instance method: it uses Me.Token, so it shares the token only when called on Instance. Any
   ''' error returns an empty list.
   ''' </summary>
   Public Function getProductPrices(name As String) As List(Of ent_zalritix.product_price)
      Dim dResult As New List(Of ent_zalritix.product_price)
      If Not Me.Token.isValid Then Me.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Me.Token.token_type} {Me.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiProductPrices
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of List(Of ent_zalritix.product_price))(v)
         End If
      Catch ex As Exception

      End Try

      Return dResult
   End Function
   <Obsolete("Utilizar postPutProductPrice")>
   Private Shared Function putProductPrices(lstO As List(Of ent_zalritix.product_price))
      putWithData(lstO, vUrlApiProductPrices)
      Dim dResult As Object
      Return dResult
   End Function
   ''' <summary>
   ''' Validates and sends one price. When required fields are missing, it returns False without
   ''' adding any error text.
   ''' </summary>
   Private Shared Function postPutProductPrice(o As ent_zalritix.product_price, post As Boolean, ByRef strErrores As String) As Boolean
      Dim result As Boolean
      Dim reqFields As String = ""

      ClsZalritix.EscribirLinea("--- Verificando datos obligatorios.")
      If o.RequiredFields(reqFields) Then
         ClsZalritix.EscribirLinea($"---- Enviando precio del producto.")
         If post Then
            result = PostWithFiles(o, vUrlApiProductPrices)
            ClsZalritix.EscribirLinea($"---- Se creó el precio del producto.")
         Else
            result = PutWithFiles(o, vUrlApiProductPrices)
            If result Then
               ClsZalritix.EscribirLinea($"---- Se actualizó el precio del producto.")
            End If
         End If
         If Not result Then
            strErrores &= $"No se pudo enviar el precio del producto."
         End If
      End If
      Return result

   End Function
   ''' <summary>
   ''' Sends the whole list in one request: the first price object carries the full list in
   ''' lstProductPrices and is the object serialized. An empty list sends nothing and returns False.
   ''' </summary>
   Private Shared Function postPutProductPrices(lstO As List(Of ent_zalritix.product_price), post As Boolean, ByRef strErrores As String) As Boolean
      Dim result As Boolean
      Dim reqFields As String = ""
      ClsZalritix.EscribirLinea("--- Verificando datos obligatorios.")
      ClsZalritix.EscribirLinea($"---- Enviando precios de {lstO.Count} productos.")
      If lstO.Any Then
         Dim objP = lstO.First()
         ' The first element refers to the list that contains it, so its own data is both the
         ' carrier and the first item of the batch.
         objP.lstProductPrices = lstO
         If post Then
            result = PostWithFiles(objP, vUrlApiProductPrices)
            ClsZalritix.EscribirLinea($"---- Se creó el precio del producto.")
         Else
            result = PutWithFiles(objP, vUrlApiProductPrices)
            If result Then
               ClsZalritix.EscribirLinea($"---- Se actualizó el precio del producto.")
            End If
         End If
         If Not result Then
            strErrores &= $"No se pudo enviar el precio del producto."
         End If
      End If
      Return result

   End Function
#End Region
#Region " ProductAttributeGroups "
   ''' <summary>
   ''' Downloads all attribute groups. Any error returns an empty list.
   ''' </summary>
   Public Shared Function getProductAttributeGroups() As List(Of ent_zalritix.product_attribute_group)
      Dim dResult As New List(Of ent_zalritix.product_attribute_group)
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiProductAttributeGroups
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of List(Of ent_zalritix.product_attribute_group))(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Sends active properties whose name contains the group separator, because only those names
   ''' yield a group name.
   ''' </summary>
   Public Shared Sub SendNewProductAttributesGroups()
      Dim erp = ClsEnumerados.Instancia.lst_PropiedadActivas
      ' Separador is defined on product_attribute_group, and getName uses the same class to read
      ' the group part of a property name.
      Dim lPadres = erp.Where(Function(p) p.nombre.Contains(ent_zalritix.product_attribute_group.Separador)).ToList

      SendProductAttributeGroups(lPadres, True)
   End Sub
   Public Overloads Shared Function SendProductAttributeGroup(erpO As propiedad, ByRef strErrores As String) As String
      If strErrores Is Nothing Then strErrores = ""
      Dim lOriginal As New List(Of propiedad)
      lOriginal.Add(erpO)
      Dim strResult As String = SendProductAttributeGroups(lOriginal, strErrores)
      Return strResult
   End Function
   ''' <summary>
   ''' One group is sent per property. The closing log line shows vGrupoIdWebAdic, the field where
   ''' the group's web id is read from in postPutProductAttribute.
   ''' </summary>
   Public Overloads Shared Function SendProductAttributeGroups(lstErpO As List(Of propiedad), ByRef strErrores As String) As String

      Dim lNews As New List(Of ent_zalritix.product_attribute_group)
      Dim lUpdates As New List(Of ent_zalritix.product_attribute_group)

      If strErrores Is Nothing Then strErrores = ""

      Dim cntNews As Integer
      Dim cntUpdates As Integer
      For Each erpO In lstErpO
         ClsZalritix.EscribirLinea($"*** Enviar datos de grupo de propiedades: {ent_zalritix.product_attribute_group.getName(erpO)}")
         Dim o As New ent_zalritix.product_attribute_group
         o.LoadFromErpObject(erpO)
         If erpO.vIdWebAdic > 0 Then
            lUpdates.Add(o)
            ClsZalritix.EscribirLinea("---- Enviar a la web las modificaciones del grupo de propiedades.")
            cntUpdates += If(postPutProductAttributeGroup(o, False, strErrores) = True, 1, 0)
         Else
            lNews.Add(o)
            ClsZalritix.EscribirLinea("---- Enviar a la web el nuevo grupo de propiedades.")
            cntNews += If(postPutProductAttributeGroup(o, True, strErrores) = True, 1, 0)
         End If
         ClsZalritix.EscribirLinea($"---- Finalizó el envío de datos del grupo de propiedades. Id Web = {erpO.vGrupoIdWebAdic}")
      Next

      Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cntNews} y se modificaron {cntUpdates} registros." & vbNewLine

   End Function
   ''' <summary>
   ''' Validates and sends one attribute group. The POST branch logs "created" whatever the result.
   ''' </summary>
   Private Shared Function postPutProductAttributeGroup(o As ent_zalritix.product_attribute_group, post As Boolean, ByRef strErrores As String) As Boolean
      Dim result As Boolean
      Dim reqFields As String = ""
      ClsZalritix.EscribirLinea("--- Verificando datos obligatorios.")
      If o.RequiredFields(reqFields) Then
         ClsZalritix.EscribirLinea($"---- Enviando grupo de atributos.")
         If post Then
            result = PostWithFiles(o, vUrlApiProductAttributeGroups)
            ClsZalritix.EscribirLinea($"---- Se creó el grupo de atributos.")
         Else
            result = PutWithFiles(o, vUrlApiProductAttributeGroups)
            If result Then
               ClsZalritix.EscribirLinea($"---- Se modificó el grupo de atributos.")
            End If
         End If
         If Not result Then
            strErrores &= $"No se pudieron enviar los datos del grupo de atributos."
         End If
      Else
         ClsZalritix.EscribirLinea($"---- {o.vErpObjectText} no posee los campos obligatorios: {reqFields}.")
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result
   End Function
#End Region
#Region " ProductAttributes "
   ''' <summary>
   ''' Builds the same list as SendNewProductAttributesGroups, using the same separator filter, and
   ''' sends each item as an attribute.
   ''' </summary>
   Public Shared Sub SendNewProductAttributes()
      Dim erp = ClsEnumerados.Instancia.lst_PropiedadActivas
      Dim lHijos = erp.Where(Function(p) p.nombre.Contains(ent_zalritix.product_attribute_group.Separador)).ToList

      SendProductAttributes(lHijos, True)
   End Sub
   ''' <summary>
   ''' Wraps one property in a list for SendProductAttributes.
   ''' </summary>
   Public Overloads Shared Function SendProductAttribute(erpO As propiedad, ByRef strErrores As String) As String
      If strErrores Is Nothing Then strErrores = ""
      Dim lOriginal As New List(Of propiedad)
      lOriginal.Add(erpO)
      Dim strResult As String = SendProductAttributes(lOriginal, strErrores)
      Return strResult
   End Function
   ''' <summary>
   ''' A positive vIdWebAdic means PUT, otherwise POST. The log lines reuse the wording of the group
   ''' sends.
   ''' </summary>
   Public Overloads Shared Function SendProductAttributes(lstErpO As List(Of propiedad), ByRef strErrores As String) As String

      Dim lNews As New List(Of ent_zalritix.product_attribute)
      Dim lUpdates As New List(Of ent_zalritix.product_attribute)

      If strErrores Is Nothing Then strErrores = ""

      Dim cntNews As Integer
      Dim cntUpdates As Integer
      For Each erpO In lstErpO
         ClsZalritix.EscribirLinea($"*** Enviar datos de grupo de propiedades: {erpO.nombre}")
         Dim o As New ent_zalritix.product_attribute
         o.LoadFromErpObject(erpO)
         If erpO.vIdWebAdic > 0 Then
            lUpdates.Add(o)
            ClsZalritix.EscribirLinea("---- Enviar a la web las modificaciones del grupo de propiedades.")
            cntUpdates += If(postPutProductAttribute(o, False, strErrores), 1, 0)
         Else
            lNews.Add(o)
            ClsZalritix.EscribirLinea("---- Enviar a la web el nuevo grupo de propiedades.")
            cntNews += If(postPutProductAttribute(o, True, strErrores), 1, 0)
         End If
         ClsZalritix.EscribirLinea($"---- Finalizó el envío de datos del grupo de propiedades. Id Web = {erpO.vGrupoIdWebAdic}")
      Next

      Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cntNews} y se modificaron {cntUpdates} registros." & vbNewLine

   End Function
   ''' <summary>
   ''' Before sending an attribute without a group id, it sends the group derived from the
   ''' property's name, then copies vGrupoIdWebAdic into groupId.
   ''' </summary>
   Private Shared Function postPutProductAttribute(o As ent_zalritix.product_attribute, post As Boolean, ByRef strErrores As String) As Boolean
      Dim result As Boolean
      Dim reqFields As String = ""
      ClsZalritix.EscribirLinea("--- Verificando datos obligatorios.")
      If o.RequiredFields(reqFields) Then
         ' A group is sent only when groupId is Nothing or 0 and getName yields a non-empty group
         ' name. A property whose name has no group part is sent without one.
         If (o.groupId Is Nothing OrElse o.groupId = 0) AndAlso Not String.IsNullOrEmpty(ent_zalritix.product_attribute_group.getName(o.Propiedad)) Then
            o.Propiedad.Refresh()
            SendProductAttributeGroup(o.Propiedad, strErrores)
            o.groupId = o.Propiedad.vGrupoIdWebAdic
            ClsZalritix.EscribirLinea($"--- Se envió el grupo de propiedades {ent_zalritix.product_attribute_group.getName(o.Propiedad)}")
         End If

         ClsZalritix.EscribirLinea($"---- Enviando propiedad.")
         If post Then
            result = PostWithFiles(o, vUrlApiProductAttribute)
            ClsZalritix.EscribirLinea($"---- Se creó la propiedad.")
         Else
            result = PutWithFiles(o, vUrlApiProductAttribute)
            If result Then
               ClsZalritix.EscribirLinea($"---- Se modificó la propiedad.")
            End If
         End If
         If Not result Then
            strErrores &= $"No se pudieron enviar los datos de la propiedad: {o.name}."
         End If
      Else
         ClsZalritix.EscribirLinea($"---- {o.vErpObjectText} no posee los campos obligatorios: {reqFields}.")
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result
   End Function
   ''' <summary>
   ''' Downloads all attributes. Any error returns an empty list.
   ''' </summary>
   Public Shared Function getProductAttributes() As List(Of ent_zalritix.product_attribute)
      Dim dResult As New List(Of ent_zalritix.product_attribute)
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiProductAttribute
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of List(Of ent_zalritix.product_attribute))(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
#End Region
#Region " ProductOptions "
   ''' <summary>
   ''' Always throws, so no bulk option send exists here. Options are sent one at a time from
   ''' postPutProduct through SendProductOption.
   ''' </summary>
   Public Shared Sub SendNewOptions()
      Throw New NotImplementedException("Por ahora no implementado.")
   End Sub
   ''' <summary>
   ''' Wraps one property value in a list for SendProductOptions.
   ''' </summary>
   Public Overloads Shared Function SendProductOption(erpO As propiedad_valor, ByRef strErrores As String) As String
      Dim lOriginal As New List(Of propiedad_valor)
      lOriginal.Add(erpO)
      Return SendProductOptions(lOriginal, strErrores)

   End Function
   ''' <summary>
   ''' A positive vIdWebAdic means PUT, otherwise POST. postPutProduct calls this for every option
   ''' of every product it sends.
   ''' </summary>
   Public Overloads Shared Function SendProductOptions(lstErpO As List(Of propiedad_valor), ByRef strErrores As String) As String
      Dim lNews As New List(Of ent_zalritix.product_option)
      Dim lUpdates As New List(Of ent_zalritix.product_option)
      If strErrores Is Nothing Then strErrores = ""

      Dim cntNews As Integer
      Dim cntUpdates As Integer
      For Each erpO In lstErpO
         Dim o As New ent_zalritix.product_option
         o.LoadFromErpObject(erpO)
         If erpO.vIdWebAdic > 0 Then
            lUpdates.Add(o)
            cntUpdates += If(postPutProductOption(o, False, strErrores), 1, 0)
         Else
            lNews.Add(o)
            cntNews += If(postPutProductOption(o, True, strErrores), 1, 0)
         End If
      Next

      Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cntNews} y se modificaron {cntUpdates} registros." & vbNewLine

   End Function
   ''' <summary>
   ''' Downloads all options. A failure shows a message box and returns the empty list.
   ''' </summary>
   Private Shared Function getProductOptions() As List(Of ent_zalritix.product_option)
      Dim dResult As New List(Of ent_zalritix.product_option)
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiProductOptions
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of List(Of ent_zalritix.product_option))(v)
         End If
      Catch ex As Exception
         MessageBox.Show("Ha ocurrido un error. " & vbNewLine & ex.Message)
      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Reads one option by id. On any error it returns a new, empty object.
   ''' </summary>
   Private Shared Function getProductOption(id As Integer) As ent_zalritix.product_option
      Dim dResult As New ent_zalritix.product_option
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiProductOptions & $"/{id}"
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of ent_zalritix.product_option)(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Validates and sends one option, adding a generic failure message when the request fails.
   ''' </summary>
   Private Shared Function postPutProductOption(o As ent_zalritix.product_option, post As Boolean, ByRef strErrores As String)
      Dim result As Boolean
      Dim reqFields As String = ""
      If o.RequiredFields(reqFields) Then
         If post Then
            result = PostWithFiles(o, vUrlApiProductOptions)
         Else
            result = PutWithFiles(o, vUrlApiProductOptions)
         End If
         If Not result Then
            strErrores &= $"No se pudieron enviar los datos de las opciones del producto."
         End If
      Else
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result
   End Function
#End Region
#Region " StateOrProvinces "
   ''' <summary>
   ''' Sends every province in the ClsEnumerados list and shows the summary.
   ''' </summary>
   Public Shared Sub SendNewStateOrProvinces()
      Dim items = ClsEnumerados.Instancia.Provincias
      Dim strErrores = ""
      Dim strProceso = SendStateOrProvinces(items, strErrores)
      MessageBox.Show(strProceso, "Proceso finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
   End Sub
   Public Shared Function SendStateOrProvince(erpO As provincia, ByRef strErrores As String) As String
      Dim lOriginal As New List(Of provincia)
      lOriginal.Add(erpO)
      SendStateOrProvince = SendStateOrProvinces(lOriginal, strErrores)
   End Function
   ''' <summary>
   ''' A positive vIdWebAdic means PUT, otherwise POST. The summary shows successes out of attempts
   ''' for each kind.
   ''' </summary>
   Public Shared Function SendStateOrProvinces(lstErpO As List(Of provincia), ByRef strErrores As String) As String
      Dim lNews As New List(Of ent_zalritix.StateOrProvince)
      Dim lUpdates As New List(Of ent_zalritix.StateOrProvince)
      If strErrores Is Nothing Then strErrores = ""
      Dim cntNews As Integer
      Dim cntUpdates As Integer
      For Each erpO In lstErpO
         Dim o As New ent_zalritix.StateOrProvince
         o.LoadFromErpObject(erpO)
         If erpO.vIdWebAdic > 0 Then
            lUpdates.Add(o)
            cntUpdates += If(postPutStateOrProvince(o, False, strErrores), 1, 0)
         Else
            lNews.Add(o)
            cntNews += If(postPutStateOrProvince(o, True, strErrores), 1, 0)
         End If
      Next
      Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cntNews} de {lNews.Count} registros, y se modificaron {cntUpdates} de {lUpdates.Count} registros." & vbNewLine
   End Function
   Private Shared Function getStateOrProvinces() As List(Of ent_zalritix.StateOrProvince)
      Dim dResult As New List(Of ent_zalritix.StateOrProvince)
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiStateOrProvinces
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of List(Of ent_zalritix.StateOrProvince))(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   Private Shared Function getStateOrProvince(id As Integer) As ent_zalritix.StateOrProvince
      Dim dResult As New ent_zalritix.StateOrProvince
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiStateOrProvinces & $"/{id}"
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of ent_zalritix.StateOrProvince)(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Sends the province's country first when CountryId is blank and the province has a country.
   ''' The test is on a string, matching the string check in SendCountries.
   ''' </summary>
   Private Shared Function postPutStateOrProvince(o As ent_zalritix.StateOrProvince, post As Boolean, ByRef strErrores As String)
      Dim posted As Integer = 0
      Dim result As Boolean
      Dim reqFields As String = ""
      If o.RequiredFields(reqFields) Then
         ' Only a blank CountryId triggers the country send. A value such as "0" is not blank, so
         ' it is kept.
         If String.IsNullOrWhiteSpace(o.CountryId) AndAlso o.Provincia.pais_id > 0 Then
            o.Provincia.Pais.Refresh()
            SendCountry(o.Provincia.Pais, strErrores)
            o.CountryId = o.Provincia.Pais.vIdWebAdic
         End If
         If post Then
            result = PostWithFiles(o, vUrlApiStateOrProvinces)
         Else
            result = PutWithFiles(o, vUrlApiStateOrProvinces)
         End If
         If Not result Then
            strErrores &= $"No se pudieron enviar los datos de la provincia."
         End If
      Else
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result
   End Function
#End Region
#Region " WarehouseProducts Stock "
   ''' <summary>
   ''' Rebuilds web stock for every product with quantities in a sale-type warehouse, by sending
   ''' each product in full on a worker task. Each product goes through SendProducts, which ends
   ''' with the stock sync. The summary and errors go to ErroresExpProductos.txt, the same file
   ''' SendNewProducts uses.
   ''' </summary>
   Public Shared Sub SendAllStock()
      Dim strProceso As String
      Dim frm As System.Windows.Forms.Form = FuncUtiles.CargarBarraDeProgreso("Enviando datos...")
      Dim tskApi As New System.Threading.Tasks.Task(
      Sub()
         Dim strErrores As String = ""
         ClsZalritix.EscribirLinea("")
         ClsZalritix.EscribirLinea($"Buscando todos los depositos de tipo VENTA...")
         ' Only warehouses whose sector is a sale type are included. The web flag on a warehouse
         ' is checked later, inside postPutProduct.
         Dim erpDepositos = ClsEnumerados.Instancia.lst_Deposito.FindAll(Function(x) x.Sector.vEsTipoVenta)
         ClsZalritix.EscribirLinea($"Se encontraron {erpDepositos.Count} depositos.")
         Dim depositoIds = erpDepositos.Select(Function(x) x.id).ToList
         ClsZalritix.EscribirLinea($"Buscando el stock para los depositos...")
         Dim cants = producto_cantidad.FillListByDepositoIds(depositoIds, ClsVariablesSesion.Instancia.getConn)
         ' One product per product_id, taken from its first quantity row. Rows for P1 in two
         ' warehouses and P2 in one give the list P1, P2.
         Dim erp = (From pc In cants
                    Group By pc.producto_id Into Group
                    Select Group.First.Producto).ToList

         ClsZalritix.EscribirLinea("")
         ClsZalritix.EscribirLinea($"Enviando stock de {erp.Count} productos...")
         ClsZalritix.EscribirLinea("")
         ' Sending whole products means brand, category, options, attributes and images are also
         ' sent, not only stock.
         strProceso = SendProducts(erp, strErrores)

         If strErrores.Length > 0 Then strProceso = strProceso & vbNewLine & strErrores

      End Sub)

      tskApi.Start()

      While Not tskApi.Status = Threading.Tasks.TaskStatus.RanToCompletion
         System.Windows.Forms.Application.DoEvents()
         If tskApi.IsFaulted Then Throw tskApi.Exception
      End While

      FuncUtiles.CerrarBarraDeProgreso(frm)
      ClsZalritix.EscribirLinea("Proceso finalizado.")

      FuncUtiles.CrearArchivoTxt("Se ha creado un archivo con los errores.", strProceso, "ErroresExpProductos.txt")


   End Sub
   ''' <summary>
   ''' Wraps one stock entry in a list for SendStocks.
   ''' </summary>
   Public Overloads Shared Function SendStock(erpO As npProductoExistencia, ByRef strErrores As String) As String
      Dim lOriginal As New List(Of npProductoExistencia)
      lOriginal.Add(erpO)
      SendStock = SendStocks(lOriginal, strErrores)
   End Function
   ''' <summary>
   ''' For each entry, it reads the web stock and computes the adjustment that makes the web match
   ''' the ERP quantity minus the branch reserve. It sends the warehouse if needed, links the
   ''' product to the warehouse, and puts the adjustment. Products without a web id are logged and
   ''' skipped. The summary counts successful puts only.
   ''' </summary>
   Public Overloads Shared Function SendStocks(lstErpO As List(Of npProductoExistencia), ByRef strErrores As String) As String
      Dim lNews As New List(Of ent_zalritix.stock)
      If strErrores Is Nothing Then strErrores = ""
      Dim cntNews As Integer
      For Each erpO In lstErpO
         ClsZalritix.EscribirLinea($"---- Enviar Stock de: Depósito: {erpO.Deposito.nombre} | Producto Código: {erpO.Producto.cod_bar} - {erpO.Producto.descripcion}")
         ' The product is refreshed before its id_web is checked, so the check uses the current
         ' record.
         erpO.Producto.Refresh()
         Dim o As New ent_zalritix.stock
         o.LoadFromErpObject(erpO)
         ' A product with id_web 0 is not on the web yet, so no stock is read or sent for it.
         If erpO.Producto.id_web <> 0 Then
            ' The web warehouse id passed here is the one the warehouse has before any warehouse
            ' send below.
            Dim stkWeb = getStock(erpO.Deposito.vIdWebAdic, erpO.Producto.id_web)
            If stkWeb Is Nothing Then
               strErrores &= $"No se pudo leer el stock de la Web del producto: {erpO.Producto.descripcion}."
               Continue For
            End If
            ' The reserve comes from the product's row for the warehouse's branch. Without such a
            ' row the reserve is 0.
            Dim productoSucursal = erpO.Producto.lstProductoSucursal.Find(Function(x) x.sucursal_id = erpO.Deposito.Sector.sucursal_id)
            Dim stkReserva As Decimal = 0
            If productoSucursal IsNot Nothing Then stkReserva = productoSucursal.stock_reserva
            Dim adjustedQuantity = erpO.cantidad - stkReserva

            ' Worked examples: ERP 20, reserve 3 and web 12 give 20 - 3 - 12 = 5. ERP 10, reserve
            ' 0 and web 12 give -2, which lowers the web stock. If the web quantity could not be
            ' read, the product is skipped above and no adjustment is sent.
            o.adjustedQuantity = adjustedQuantity - stkWeb.quantity
            ' A warehouse without a web id is sent first only when the adjustment is positive.
            ' postPutStock runs the same check again without the positive condition.
            If erpO.deposito_id > 0 AndAlso o.adjustedQuantity > 0 AndAlso erpO.Deposito.vIdWebAdic = 0 Then
               erpO.Deposito.Refresh()
               SendWarehouse(erpO.Deposito, strErrores)
               ClsZalritix.EscribirLinea($"---- Se envió el depósito {erpO.Deposito.nombre}.")
            End If

            ClsZalritix.EscribirLinea($"---- Vincular en la Web el producto con el depósito.")
            ' The product is linked to the warehouse on every stock send, before the adjustment is
            ' put.
            SendWarehouseProduct(erpO, strErrores)
            ClsZalritix.EscribirLinea($"---- Stock en la Web: {stkWeb.quantity} | Stock en el ERP: {erpO.cantidad} | Reserva: {stkReserva} | Ajuste a enviar: {o.adjustedQuantity}")

            lNews.Add(o)
            ' Always a PUT, so PostPutWithFiles puts to the stocks path with "?warehouseId=" and
            ' the stock object's Id.
            cntNews += If(postPutStock(o, False, strErrores), 1, 0)
            ClsZalritix.EscribirLinea($"---- Se envió el ajuste de stock.")

         Else
            ClsZalritix.EscribirLinea($"---- No se puede enviar el stock porque el producto no existe en la Web.")
         End If
      Next
      Return $"Se procesaron {lstErpO.Count} registros. Se actualizaron {cntNews} registros." & vbNewLine
   End Function
   ''' <summary>
   ''' Validates the stock object and sends its warehouse when that warehouse has no web id yet,
   ''' then posts or puts the stock. A failure adds a generic message.
   ''' </summary>
   Private Shared Function postPutStock(o As ent_zalritix.stock, post As Boolean, ByRef strErrores As String)
      Dim result As Boolean
      Dim reqFields As String = ""
      If o.RequiredFields(reqFields) Then
         Dim erpO = o.ProductoExistencia
         ' Guards the warehouse send in this path too, for callers other than SendStocks.
         If erpO.deposito_id > 0 AndAlso erpO.Deposito.vIdWebAdic = 0 Then
            erpO.Deposito.Refresh()
            SendWarehouse(erpO.Deposito, strErrores)
            ClsZalritix.EscribirLinea($"---- Se envió el depósito {erpO.Deposito.nombre}.")
         End If
         erpO = Nothing

         If post Then
            result = PostWithFiles(o, vUrlApiStock)
         Else
            ' SendStocks always lands here, so the stocks branch of PostPutWithFiles adds the
            ' warehouseId query.
            result = PutWithFiles(o, vUrlApiStock)
         End If
         If Not result Then
            strErrores &= $"No se pudieron enviar los datos del stock."
         End If
      Else
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result
   End Function
   ''' <summary>
   ''' Reads the current web stock of one product in one warehouse. It returns the first match, a
   ''' new empty stock object when there is no match, or Nothing on a non-200 answer or an error.
   ''' </summary>
   Private Shared Function getStock(warehouseId As Integer, productId As Integer) As ent_zalritix.stock
      Dim dResult As New List(Of ent_zalritix.stock)

      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim client = New RestClient(vPrefijoUrl)
      client.AddDefaultHeader("Authorization", $"{Instance.Token.token_type} {Instance.Token.access_token}")
      ' With the default parameters, the request is a GET to "/api/stocks/stock". RestSharp adds
      ' GET parameters to the query string, giving for example "?warehouseId=3&productId=57".
      Dim apiFinal = vUrlApiStock & "/stock"
      Dim request As New RestRequest(apiFinal, Method.GET)
      request.AddParameter("warehouseId", warehouseId)
      request.AddParameter("productId", productId)
      Try
         Dim response = client.Execute(request)
         ' Any status other than 200 returns Nothing. SendStocks treats Nothing as an unreadable
         ' web stock and skips the product.
         If response.StatusCode = HttpStatusCode.OK Then
            dResult = JsonConvert.DeserializeObject(Of List(Of ent_zalritix.stock))(response.Content)
         Else
            Return Nothing
         End If
      Catch ex As Exception
         Return Nothing

      End Try
      ' When the read succeeded with no match, a default stock object is returned, so its
      ' quantity reads as 0.
      If dResult IsNot Nothing AndAlso dResult.Any Then
         Return dResult.First
      Else
         Return New ent_zalritix.stock
      End If
   End Function
#End Region
#Region " Users"
   ''' <summary>
   ''' Sends every active user whose sistema is exactly "VENTA ONLINE" and shows the summary.
   ''' </summary>
   Public Shared Sub SendNewUsers()

      Dim erp = ClsEnumerados.Instancia.lst_Usuario
      ' The match on sistema is an exact, case-sensitive string comparison.
      Dim items = erp.FindAll(Function(x) x.sistema = "VENTA ONLINE" AndAlso x.activo = True)
      Dim strErrores = ""
      Dim strProceso = SendUsers(items, True, strErrores)
      MessageBox.Show(strProceso, "Proceso finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
   End Sub
   Public Overloads Shared Function SendUser(erpO As usuario, ByRef strErrores As String) As String
      Dim lOriginal As New List(Of usuario)
      lOriginal.Add(erpO)
      SendUser = SendUsers(lOriginal, False, strErrores)
   End Function
   ''' <summary>
   ''' A positive vIdWebAdic means PUT, otherwise POST. removeOthersInWeb is accepted but not read
   ''' in this method.
   ''' </summary>
   Public Overloads Shared Function SendUsers(lstErpO As List(Of usuario), removeOthersInWeb As Boolean, ByRef strErrores As String) As String
      Dim lNews As New List(Of ent_zalritix.User)
      Dim lUpdates As New List(Of ent_zalritix.User)
      If strErrores Is Nothing Then strErrores = ""
      Dim cntNews As Integer
      Dim cntUpdates As Integer
      For Each erpO In lstErpO
         Dim o As New ent_zalritix.User
         o.LoadFromErpObject(erpO)
         If erpO.vIdWebAdic > 0 Then
            lUpdates.Add(o)
            cntUpdates += If(postPutUser(o, False, strErrores), 1, 0)
         Else
            lNews.Add(o)
            cntNews += If(postPutUser(o, True, strErrores), 1, 0)
         End If
      Next
      Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cntNews} de {lNews.Count} registros, y se modificaron {cntUpdates} de {lUpdates.Count} registros." & vbNewLine
   End Function
   ''' <summary>
   ''' Reads users from the date endpoint. Any error returns an empty list.
   ''' </summary>
   Public Shared Function getUsers(fechaDesde As Date) As List(Of ent_zalritix.User)
      Dim dResult As New List(Of ent_zalritix.User)

      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         ' The date is sent as the current culture's short date with slashes turned into dashes,
         ' after "/fecha?fecha=".
         Dim url = vPrefijoUrl & vUrlApiUsers & $"/fecha?fecha={fechaDesde.ToShortDateString.Replace("/", "-")}"
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of List(Of ent_zalritix.User))(v)
         End If
      Catch ex As Exception

      End Try

      Return dResult
   End Function
   ''' <summary>
   ''' Reads one user by id. On any error it returns a new, empty user.
   ''' </summary>
   Public Shared Function getUser(id As Integer) As ent_zalritix.User
      Dim dResult As New ent_zalritix.User
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiUsers & $"/{id}"
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of ent_zalritix.User)(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Validates and sends one user, adding a generic failure message when the request fails.
   ''' </summary>
   Private Shared Function postPutUser(o As ent_zalritix.User, post As Boolean, ByRef strErrores As String)
      Dim posted As Integer = 0
      Dim result As Boolean
      Dim reqFields As String = ""
      If o.RequiredFields(reqFields) Then
         If post Then
            result = PostWithFiles(o, vUrlApiUsers)
         Else
            result = PutWithFiles(o, vUrlApiUsers)
         End If
         If Not result Then
            strErrores &= $"No se pudieron enviar los datos del usuario."
         End If
      Else
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result
   End Function
#End Region
#Region " Warehouses "
   ''' <summary>
   ''' Instance method: sends the warehouses that are both sale type and flagged for the web, then
   ''' shows the summary.
   ''' </summary>
   Public Sub SendNewWarehouses()

      Dim erp = ClsEnumerados.Instancia.lst_Deposito
      ' And evaluates both sides, so Sector is read for every warehouse in the list.
      Dim items = erp.FindAll(Function(x) x.Sector.vEsTipoVenta And x.vEsWebAdic)
      Dim strErrores = ""
      Dim strProceso = SendWarehouses(items, strErrores)
      MessageBox.Show(strProceso, "Proceso finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
   End Sub
   Public Overloads Shared Function SendWarehouse(erpO As deposito, ByRef strErrores As String) As String
      Dim lOriginal As New List(Of deposito)
      lOriginal.Add(erpO)
      SendWarehouse = SendWarehouses(lOriginal, strErrores)
   End Function
   ''' <summary>
   ''' A positive vIdWebAdic means PUT, otherwise POST. The summary counts successes only.
   ''' </summary>
   Public Overloads Shared Function SendWarehouses(lstErpO As List(Of deposito), ByRef strErrores As String) As String
      Dim lNews As New List(Of ent_zalritix.warehouse)
      Dim lUpdates As New List(Of ent_zalritix.warehouse)
      If strErrores Is Nothing Then strErrores = ""
      Dim cntNews As Integer
      Dim cntUpdates As Integer
      For Each erpO In lstErpO
         Dim o As New ent_zalritix.warehouse
         o.LoadFromErpObject(erpO)
         If erpO.vIdWebAdic > 0 Then
            lUpdates.Add(o)
            cntUpdates += If(postPutWarehouse(o, False, strErrores), 1, 0)
         Else
            lNews.Add(o)
            cntNews += If(postPutWarehouse(o, True, strErrores), 1, 0)
         End If
      Next
      Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cntNews} y se modificaron {cntUpdates} registros." & vbNewLine
   End Function

   ''' <summary>
   ''' Downloads all warehouses. Any error returns an empty list.
   ''' </summary>
   Public Overloads Shared Function getWarehouses() As List(Of ent_zalritix.warehouse)
      Dim dResult As New List(Of ent_zalritix.warehouse)

      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiWarehouses
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of List(Of ent_zalritix.warehouse))(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Sends the branch's district first when districtId is 0 and the branch has a localidad. That
   ''' send can in turn send the province and country.
   ''' </summary>
   Private Shared Function postPutWarehouse(o As ent_zalritix.warehouse, post As Boolean, ByRef strErrores As String)
      Dim result As Boolean
      Dim reqFields As String = ""
      If o.RequiredFields(reqFields) Then

         ' The district is found through deposito, then sector, then sucursal, then localidad, so
         ' a warehouse is placed in the district of its branch.
         If o.districtId = 0 AndAlso o.Deposito.Sector.Sucursal.localidad_id > 0 Then
            o.Deposito.Sector.Sucursal.Localidad.Refresh()
            SendDistrict(o.Deposito.Sector.Sucursal.Localidad, strErrores)
            o.districtId = o.Deposito.Sector.Sucursal.Localidad.vIdWebAdic
         End If
         If post Then
            result = PostWithFiles(o, vUrlApiWarehouses)
         Else
            result = PutWithFiles(o, vUrlApiWarehouses)
         End If
         If Not result Then
            strErrores &= $"No se pudieron enviar los datos del depósito."
         End If
      Else
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result
   End Function
   ''' <summary>
   ''' Reads one warehouse by id. On any error it returns a new, empty object.
   ''' </summary>
   Private Shared Function getWarehouse(id As Integer) As ent_zalritix.warehouse
      Dim dResult As New ent_zalritix.warehouse
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         Dim url = vPrefijoUrl & vUrlApiWarehouses & $"/{id}"
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of ent_zalritix.warehouse)(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
#End Region
#Region " WarehouseProducts"
   ''' <summary>
   ''' Links one product to one warehouse by wrapping the product in a one-element list.
   ''' </summary>
   Public Shared Function SendWarehouseProduct(pc As npProductoExistencia, ByRef strErrores As String) As Boolean
      Return SendWharehouseProducts(pc.Deposito, (New producto() {pc.Producto}).ToList, strErrores)
   End Function
   ''' <summary>
   ''' Posts the products to the warehouse's add-products path, with the products in a JSON body.
   ''' </summary>
   Public Shared Function SendWharehouseProducts(d As deposito, lstP As List(Of producto), ByRef strErrores As String) As Boolean
      ' For a warehouse with web id 7, the path is "/api/warehouses/7/add-products". A warehouse
      ' without a web id puts 0 in the path.
      Dim urlApi As String = String.Format("{0}/{1}/add-products", vUrlApiWarehouses, d.vIdWebAdic)
      Dim o As New ent_zalritix.WarehouseProduct(d)
      o.lstProductos = lstP
      ' setSendBody(True) is called before the POST, and PostPutWithFiles adds GetWebObject as a
      ' JSON body whenever SendBody is true.
      o.setSendBody(True)
      Return PostWithFiles(o, urlApi)
   End Function
   ''' <summary>
   ''' Asks the web to link all products to each sale-type warehouse, one POST per warehouse.
   ''' </summary>
   Public Shared Function SendAllWarehouseProducts(ByRef strErrores As String)
      Dim depsValidos = ClsEnumerados.Instancia.lst_Deposito.FindAll(Function(x) x.Sector.vEsTipoVenta)
      For Each d In depsValidos
         SendStockAllProducts(d, strErrores)
      Next
   End Function
   ''' <summary>
   ''' Posts to add-all-products with no product list and with the body turned off, so the warehouse
   ''' id in the path is the only input.
   ''' </summary>
   Private Shared Function SendStockAllProducts(d As deposito, ByRef strErrores As String)
      Dim urlApi As String = String.Format("{0}/{1}/add-all-products", vUrlApiWarehouses, d.vIdWebAdic)
      Dim o As New ent_zalritix.WarehouseProduct(d)
      o.setSendBody(False)
      Return PostWithFiles(o, urlApi)
   End Function

#End Region
#Region " Tordatias"
   ''' <summary>
   ''' Reads the tordatias record for an order id. On any error it returns a new, empty object.
   ''' </summary>
   Public Shared Function getTordatiasOrderId(id As Integer) As ent_zalritix.tordatias
      Dim dResult As New ent_zalritix.tordatias
      If Not Instance.Token.isValid Then Instance.Token.Refresh()
      Dim wclient As New WebClient
      wclient.Headers(HttpRequestHeader.Authorization) = $"{Instance.Token.token_type} {Instance.Token.access_token}"
      wclient.Encoding = System.Text.Encoding.UTF8
      Try
         ' The id goes in a query string, for example "/api/tordatias-user/orderId?orderId=15".
         Dim url = vPrefijoUrl & vUrlApiTordatiasUserOrderId & $"?orderId={id}"
         Dim v = wclient.DownloadString(url)
         If v IsNot Nothing Then
            dResult = JsonConvert.DeserializeObject(Of ent_zalritix.tordatias)(v)
         End If
      Catch ex As Exception

      End Try
      Return dResult
   End Function
   ''' <summary>
   ''' Wraps one record in a list for SendTordatiasUser.
   ''' </summary>
   Public Overloads Shared Function SendTordatiaUser(erpO As ent_zalritix.tordatias, ByRef strErrores As String) As String
      Dim lOriginal As New List(Of ent_zalritix.tordatias)
      lOriginal.Add(erpO)
      SendTordatiaUser = SendTordatiasUser(lOriginal, False, strErrores)
   End Function
   ''' <summary>
   ''' Every record is posted. There is no update path, so the update counts in the summary stay 0
   ''' and it always ends "se modificaron 0 de 0 registros".
   ''' </summary>
   Public Overloads Shared Function SendTordatiasUser(lstErpO As List(Of ent_zalritix.tordatias), removeOthersInWeb As Boolean, ByRef strErrores As String) As String
      Dim lNews As New List(Of ent_zalritix.tordatias)
      Dim lUpdates As New List(Of ent_zalritix.tordatias)
      If strErrores Is Nothing Then strErrores = ""
      Dim cntNews As Integer
      Dim cntUpdates As Integer
      For Each erpO In lstErpO
         Dim o As New ent_zalritix.tordatias
         ' The new object is replaced at once by the caller's instance, so the object sent is the
         ' one the caller passed in.
         o = erpO
         lNews.Add(o)
         cntNews += If(postPutTordatiasUser(o, True, strErrores), 1, 0)
      Next
      Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cntNews} de {lNews.Count} registros, y se modificaron {cntUpdates} de {lUpdates.Count} registros." & vbNewLine
   End Function
   ''' <summary>
   ''' Validates and sends one tordatias record. The shared OPCIONES mode is set around the request
   ''' in both branches and cleared right after.
   ''' </summary>
   Private Shared Function postPutTordatiasUser(o As ent_zalritix.tordatias, post As Boolean, ByRef strErrores As String)
      Dim result As Boolean
      Dim reqFields As String = ""
      If o.RequiredFields(reqFields) Then
         If post Then
            ' SetModoEspecial is shared on the tordatias class, so the mode applies to every
            ' tordatias object until the next line resets it.
            ent_zalritix.tordatias.SetModoEspecial("OPCIONES")
            result = PostWithFiles(o, vUrlApiTordatiasUser)
            ent_zalritix.tordatias.SetModoEspecial("")
         Else
            ent_zalritix.tordatias.SetModoEspecial("OPCIONES")
            result = PutWithFiles(o, vUrlApiTordatiasUser)
            ent_zalritix.tordatias.SetModoEspecial("")
         End If
         If Not result Then
            strErrores &= $"No se pudieron enviar los datos de los tordatias del cliente."
         End If
      Else
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result
   End Function

#End Region
#Region "EmailProducts"
   ''' <summary>
   ''' Posts the email request and returns the Boolean result typed as Object.
   ''' </summary>
   Public Shared Function sendEmailProducts(o As ent_zalritix.sendEmailProducts, ByRef strErrores As String) As Object
      Return postSendEmailProducts(o, True, strErrores)
   End Function
   ''' <summary>
   ''' Validates the request and then posts or puts it to the send-email-products path. Missing
   ''' fields add a message once and return False.
   ''' </summary>
   Private Shared Function postSendEmailProducts(o As ent_zalritix.sendEmailProducts, post As Boolean, ByRef strErrores As String)
      Dim posted As Integer = 0
      Dim result As Boolean
      Dim reqFields As String = ""
      If o.RequiredFields(reqFields) Then
         If post Then
            result = PostWithFiles(o, vUrlApiSendEmailProducts)
         Else
            result = PutWithFiles(o, vUrlApiSendEmailProducts)
         End If
         If Not result Then
            strErrores &= $"No se pudieron enviar los datos de la marca: {o.emailSubject}."
         End If
      Else
         Dim txtNotUpdate = $"{o.vErpObjectText} no posee los campos obligatorios: {reqFields}"
         If Not strErrores.Contains(txtNotUpdate) Then strErrores &= txtNotUpdate
      End If
      Return result
   End Function

#End Region
#End Region
End Class
End Namespace
