' Pushes ERP records to a remote REST web service and reads orders, users, stock and other records
' back from it, using WebClient for simple reads and RestSharp for most sends. Each entity follows
' one path: a Send... method builds a web object from each ERP object with LoadFromErpObject and
' picks create or update from the ERP object's web id. A postPut... helper then checks
' RequiredFields, sends any parent record still missing on the web, and calls PostWithFiles or
' PutWithFiles. Those meet in PostPutWithFiles, which shapes the request from the IWebObject and,
' on success, lets ProcessResponse store the new web id from the Location header. Each request
' method first checks the token it uses and renews it in place when expired, while failed sends
' are not thrown but appended to a ByRef strErrores text and counted in a summary string.
Imports modEntities.ClsVariablesSesion
Imports Newtonsoft.Json
Imports RestSharp
Imports modEntities
Imports modFunciones

Imports System.Net
Imports System.Collections.Specialized
Imports System.Text
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports modWebServices.api_zalritix
Imports modWebServices.ClsZalritix
Imports modWebServices.ent_zalritix

Namespace modWebServices
''' <summary>
''' Owns the token store. Nearly all members are Shared and reach it through the lazily created
''' Instance, so they share one token for the whole process. Instance members such as
''' postWithParameters, putWithParameters, getProductPrices and SendNewWarehouses use the Token of
''' the object they are called on instead, which is the shared token only when they are called on
''' Instance.
''' </summary>
Public Class api_zalritix

#Region "Clases"
    ''' <summary>
    ''' Mirrors the JSON returned by the token endpoint; JSON.NET fills access_token, expires_in,
    ''' token_type, scope and refresh_token by property name. created_on is not part of the
    ''' response: RenewToken stamps it locally after each renewal, and isValid measures the token's
    ''' age from it.
    ''' </summary>
    Public Class jsToken
        Public Property access_token As String
        Public Property expires_in As Integer
        Public Property token_type As String
        Public Property scope As String
        Public Property refresh_token As String
        Public Property created_on As DateTime

        ''' <summary>
        ''' Returns a brand-new token already renewed, which costs one network round trip; any
        ''' exception from RenewToken reaches the caller unchanged.
        ''' </summary>
        Public Shared Function getNewToken() As jsToken
            Dim vToken As New jsToken
            RenewToken(vToken)
            Return vToken
        End Function

        ''' <summary>
        ''' Gets a token with a form-encoded POST to '/connect/token' under vPrefijoUrl, using a
        ''' password-style grant whose six fields are read through parametro.GetValor. The target is
        ''' passed ByRef and filled in place by copyFrom, so an object already held elsewhere, such
        ''' as Instance.Token, is updated instead of replaced. There is no Try here: a network, HTTP
        ''' or JSON error escapes to the method that asked for the token, before that method has
        ''' sent anything.
        ''' </summary>
        Public Shared Sub RenewToken(ByRef aToken As jsToken)
            Dim vUrl As String
            vUrl = $"{vPrefijoUrl}/connect/token"

            Using client As New WebClient
                Dim col As New NameValueCollection
                Dim grant_type As String = parametro.GetValor("SimplCommerce.grant_type", "password", "Grant Type", , "SimplCommerce")
                Dim client_id As String = parametro.GetValor("SimplCommerce.client_id", "ro.client", "client_id", , "SimplCommerce")
                Dim client_secret As String = parametro.GetValor("SimplCommerce.client_secret", "secret", "client_secret", , "SimplCommerce")
                Dim scope As String = parametro.GetValor("SimplCommerce.scope", "api.simplcommerce", "scope", , "SimplCommerce")
                Dim username As String = parametro.GetValor("SimplCommerce.username", "admin@SimplCommerce.com", "username", , "SimplCommerce")
                Dim password As String = parametro.GetValor("SimplCommerce.password", "<password>", "password", , "SimplCommerce")

                ' The field names are the standard ones a token endpoint reads for this grant;
                ' UploadValues encodes the collection as an application/x-www-form-urlencoded
                ' body.
                col.Add("grant_type", grant_type)
                col.Add("client_id", client_id)
                col.Add("client_secret", client_secret)
                col.Add("scope", scope)
                col.Add("username", username)
                col.Add("password", password)

                ' UploadValues returns the raw response bytes and throws a WebException for an
                ' error status, so a rejected login never reaches the JSON parsing below. The
                ' bytes are decoded as UTF-8 before deserializing.
                Dim result = client.UploadValues(vUrl, "POST", col)
                Dim responseInString = (New UTF8Encoding).GetString(result)

                Dim NewToken = JsonConvert.DeserializeObject(Of api_zalritix.jsToken)(responseInString)
                ' copyFrom copies five fields but not created_on, which is why the timestamp is
                ' set on the next line. A new jsToken starts with created_on at DateTime.MinValue
                ' and expires_in at 0, so without that stamp isValid would keep returning False.
                aToken.copyFrom(NewToken)

                ' The stamp comes from the session clock ClsVariablesSesion.Instancia.FechaHora,
                ' the same clock isValid reads, so both ends of the age check use one time source.
                aToken.created_on = ClsVariablesSesion.Instancia.FechaHora
            End Using
        End Sub

        ''' <summary>
        ''' Valid while the age in whole seconds is below expires_in. Example: created_on 10:00:00
        ''' with expires_in 3600 gives 3599 &lt; 3600 at 10:59:59, so True; at 11:00:00 it gives
        ''' 3600 &lt; 3600, so False. A never-renewed token has expires_in 0, and no age is below 0,
        ''' so the first request always triggers a renewal.
        ''' </summary>
        Public Function isValid() As Boolean
            Return (DateDiff(DateInterval.Second, Me.created_on, ClsVariablesSesion.Instancia.FechaHora) < Me.expires_in)
        End Function

        ''' <summary>
        ''' Renews this same object in place, so callers can keep using Instance.Token right after
        ''' calling it without fetching the property again.
        ''' </summary>
        Public Sub Refresh()
            RenewToken(Me)
        End Sub

        ''' <summary>
        ''' Copies field by field instead of swapping references, so every holder of this object
        ''' sees the new access token; created_on is left to the caller.
        ''' </summary>
        Public Sub copyFrom(aToken As jsToken)
            Me.access_token = aToken.access_token
            Me.expires_in = aToken.expires_in
            Me.refresh_token = aToken.refresh_token
            Me.scope = aToken.scope
            Me.token_type = aToken.token_type
        End Sub
    End Class

    ''' <summary>
    ''' One file part for a multipart upload: field_name is the form field, bytes the content and
    ''' file_name the name sent with it. Foto ties the part to its ERP photo record.
    ''' PostPutWithFiles attaches only parts whose Foto.vIdWebAdic is 0, and ProcessResponse resets
    ''' that id to 0 for files listed for deletion.
    ''' </summary>
    Public Class file
        Private _Foto As foto
        ''' <summary>
        ''' Created on first read and recreated if Nothing was assigned, so the getter never returns
        ''' Nothing and PostPutWithFiles can read Foto.vIdWebAdic on any part.
        ''' </summary>
        Public Property Foto As foto
            Get
                If _Foto Is Nothing Then
                    _Foto = New foto
                End If
                Return _Foto
            End Get
            Set(value As foto)
                _Foto = value
            End Set
        End Property

        Public Property field_name As String
        Public Property bytes As Byte()
        Public Property file_name As String
    End Class

    Private _Token As jsToken
    ''' <summary>
    ''' Created lazily per instance. The Shared methods go through Instance.Token, so in practice
    ''' this is the token of the singleton. A new jsToken is not valid, so the first request renews
    ''' it.
    ''' </summary>
    Public Property Token() As jsToken
        Get
            If _Token Is Nothing Then
                _Token = New jsToken
            End If
            Return _Token
        End Get
        Set(value As jsToken)
            _Token = value
        End Set
    End Property

#End Region

#Region "Variables y Parametros"
    ''' <summary>
    ''' Base address of the service; every endpoint path below is appended to it by plain string
    ''' concatenation. The getter calls parametro.GetValor on every access instead of keeping the
    ''' value in a field.
    ''' </summary>
    Public Shared ReadOnly Property vPrefijoUrl As String
        Get
            Return parametro.GetValor("PREFIJO URL", "https://demo.simplcommerce.com", "Prefijo de la direccion URL del servicio web.", , "WEB")
        End Get
    End Property

    ''' <summary>
    ''' Each endpoint path is read the same way and joined to vPrefijoUrl with no separator
    ''' handling, so a stored path needs its leading slash and the prefix no trailing one. Example:
    ''' a prefix ending in '/' joined to '/api/brands' gives a double slash. PostPutWithFiles also
    ''' tests the stock path for the text 'stocks', so that word must stay in it.
    ''' </summary>
    Public Shared ReadOnly Property vUrlApiCategories As String
        Get
            Return parametro.GetValor("URL API CATEGORIES", "/api/categories", "Porcion de la direccion URL del servicio web para los Rubros (Categories).", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiPromocionCategoria As String
        Get
            Return parametro.GetValor("URL API PROMOCION_CATEGORIAS", "/api/promocion-categoria", "Porcion de la direccion URL del servicio web para PromocionCategoria.", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiSendEmailProducts As String
        Get
            Return parametro.GetValor("URL API SENDEMAILPRODUCTS", "/api/products-recommender/send-email-products", "Porcion de la direccion URL del servicio web para el envio de emails", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiBrands As String
        Get
            Return parametro.GetValor("URL API BRANDS", "/api/brands", "Porcion de la direccion URL del servicio web para las Marcas (Brands).", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiCartRules As String
        Get
            Return parametro.GetValor("URL API CART RULES", "/api/cart-rules", "Porcion de la direccion URL del servicio web para las Promociones por Cupones (Cart Rules).", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiDistricts As String
        Get
            Return parametro.GetValor("URL API DISTRICTS", "/api/districts", "Porcion de la direccion URL del servicio web para las Localidades (Districts).", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiStateOrProvinces As String
        Get
            Return parametro.GetValor("URL API STATE OR PROVINCES", "/api/states-provinces", "Porcion de la direccion URL del servicio web para las Provincias (States Or Provinces).", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiCountries As String
        Get
            Return parametro.GetValor("URL API COUNTRIES", "/api/countries", "Porcion de la direccion URL del servicio web para los Países (Countries).", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiOrders As String
        Get
            Return parametro.GetValor("URL API ORDERS", "/api/orders", "Porcion de la direccion URL del servicio web para los Carritos de venta online (Orders).", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiOrdersChangeStatus As String
        Get
            Return parametro.GetValor("URL API ORDERS CHANGE STATUS", "/api/orders/change-order-status", "Porcion de la direccion URL del servicio web para el Cambio de Estado de los Carritos de venta online (Orders).", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiPromocion As String
        Get
            Return parametro.GetValor("URL API PROMOCION", "/api/promociones", "Porcion de la direccion URL del servicio web para las promociones.", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiProducts As String
        Get
            Return parametro.GetValor("URL API PRODUCTS", "/api/products", "Porcion de la direccion URL del servicio web para los Productos (Products).", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiProductsChangeStatus As String
        Get
            Return parametro.GetValor("URL API PRODUCTS CHANGE STATUS", "/api/products/change-status", "Porcion de la direccion URL del servicio web para el Cambio de Estado de los Productos (Products).", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiProductPrices As String
        Get
            Return parametro.GetValor("URL API PRODUCT PRICES", "/api/product-prices", "Porcion de la direccion URL del servicio web para los Precios de los Productos (Product Prices).", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiProductAttribute As String
        Get
            Return parametro.GetValor("URL API PRODUCT ATTRIBUTES", "/api/product-attributes", "Porcion de la direccion URL del servicio web para las Propiedades de los Productos (Product Attributes).", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiProductAttributeGroups As String
        Get
            Return parametro.GetValor("URL API PRODUCT ATTRIBUTE GROUPS", "/api/product-attribute-groups", "Porcion de la direccion URL del servicio web para las Propiedades PADRE de los Productos (Product Attribute gG).", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiProductOptions As String
        Get
            Return parametro.GetValor("URL API PRODUCT OPTIONS", "/api/product-options", "Porcion de la direccion URL del servicio web para los Valores de Propiedades de los Productos (Product Options).", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiUsers As String
        Get
            Return parametro.GetValor("URL API USERS", "/api/users", "Porcion de la direccion URL del servicio web para los Usuarios/Clientes (Users).", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiWarehouses As String
        Get
            Return parametro.GetValor("URL API WAREHOUSES", "/api/warehouses", "Porcion de la direccion URL del servicio web para los Depositos (Warehouses).", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiStock As String
        Get
            Return parametro.GetValor("URL API STOCK", "/api/stocks", "Porcion de la direccion URL del servicio web para las cantidades en stock (Stocks).", , "WEB")
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiTordatiasUser As String
        Get
            Return parametro.GetValor("URL API TORDATIA USER", "/api/tordatias-user", "Porcion de la direccion URL del servicio web para los Tordatias (tordatias).", , "WEB")
        End Get
    End Property

    ''' <summary>
    ''' Used by getTordatiasOrderId, which adds the order id as an '?orderId=' query value instead
    ''' of a path segment.
    ''' </summary>
    Public Shared ReadOnly Property vUrlApiTordatiasUserOrderId As String
        Get
            Return parametro.GetValor("URL API TORDATIA USER ORDER ID", "/api/tordatias-user/orderId", "Porcion de la direccion URL del servicio web para los Tordatias (tordatias).", , "WEB")
        End Get
    End Property

    Private Shared Property _Instance As api_zalritix

    ''' <summary>
    ''' Lazily created singleton that holds the token shared by the Shared methods. Assigning
    ''' through the setter replaces the token store too, because the token lives on the instance;
    ''' the next request then renews a new token.
    ''' </summary>
    Public Shared Property Instance As api_zalritix
        Get
            If _Instance Is Nothing Then
                _Instance = New api_zalritix
            End If
            Return _Instance
        End Get
        Set(value As api_zalritix)
            _Instance = value
        End Set
    End Property
#End Region

#Region "Funciones Base: PostUrl"
    ''' <summary>
    ''' Posts each object in lstO as form fields from its LoadParameters, read late-bound since the
    ''' items are typed Object. The products path is the exception: those objects go through
    ''' PostWithFiles as multipart requests instead. The untyped result starts True; an exception or
    ''' a failed product post sets it to False, and a later form upload that returns data sets it
    ''' back to True.
    ''' </summary>
    Private Function postWithParameters(lstO As IEnumerable(Of Object), urlApi As String)
        Dim b As Boolean = True

        If Not Token.isValid Then
            Token.Refresh()
        End If

        Dim client As New WebClient

        For Each o In lstO
            Dim uri As String = vPrefijoUrl & urlApi
            Dim col As NameValueCollection
            col = o.LoadParameters
            ' The header value is '<token_type> <access_token>', for example 'Bearer ' followed by
            ' the token. It is set again on each pass, but from the token checked once before the
            ' loop.
            client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Token.token_type, Token.access_token)

            Try
                ' The path is compared as a string with vUrlApiProducts, so only a caller passing
                ' exactly that value gets the multipart route.
                If urlApi = vUrlApiProducts Then
                    Dim lstFields As New List(Of String)
                    lstFields.Add("ThumbnailImage")

                    Dim lstFiles As New List(Of Byte())

                    If Not PostWithFiles(o, vUrlApiProducts) Then b = False
                ElseIf client.UploadValues(uri, col) IsNot Nothing Then
                    b = True
                End If

            Catch ex As Exception
                b = False
            End Try
        Next

        Return b
    End Function

    ''' <summary>
    ''' Same loop as postWithParameters but with PUT, and with the object's id appended as
    ''' '/&lt;id&gt;' from the late-bound o.id. Any exception clears the result, and the remaining
    ''' items are still sent.
    ''' </summary>
    Private Function putWithParameters(lstO As IEnumerable(Of Object), urlApi As String)
        Dim b As Boolean = True

        If Not Token.isValid Then
            Token.Refresh()
        End If

        Dim client As New WebClient

        For Each o In lstO
            Dim uri As String = vPrefijoUrl & urlApi & String.Format("/{0}", o.id)
            Dim col As NameValueCollection
            col = o.LoadParameters
            client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Token.token_type, Token.access_token)

            Try
                client.UploadValues(uri, "PUT", col)

            Catch ex As Exception
                b = False
            End Try
        Next

        Return b
    End Function

    ''' <summary>
    ''' Serializes each object with JSON.NET and POSTs it as an application/json string. A non-null
    ''' response body is shown in a MessageBox, which blocks this loop until the user closes it. An
    ''' exception clears the result, and the remaining items are still sent.
    ''' </summary>
    Private Shared Function postWithData(lstO As IEnumerable(Of Object), urlApi As String)
        Dim b As Boolean = True

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient

        For Each o In lstO
            Dim uri As String = vPrefijoUrl & urlApi
            Dim data = JsonConvert.SerializeObject(o)
            client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
            client.Headers.Add("Content-Type", "application/json")

            Try
                Dim Mensaje As String

                Mensaje = client.UploadString(uri, "POST", data)
                If Mensaje IsNot Nothing Then
                    MessageBox.Show(Mensaje)
                End If

            Catch ex As Exception
                b = False
            End Try
        Next

        Return b
    End Function

    ''' <summary>
    ''' JSON counterpart of putWithParameters: each object is serialized and PUT to
    ''' '&lt;path&gt;/&lt;id&gt;'. The result is False if any item threw, True otherwise.
    ''' </summary>
    Private Shared Function putWithData(lstO As IEnumerable(Of Object), urlApi As String)
        Dim b As Boolean = True

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient

        For Each o In lstO
            Dim uri As String = vPrefijoUrl & urlApi & String.Format("/{0}", o.id)
            Dim data = JsonConvert.SerializeObject(o)

            client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
            client.Headers.Add("Content-Type", "application/json")

            Try
                client.UploadString(uri, "PUT", data)

            Catch ex As Exception
                b = False
            End Try
        Next

        Return b
    End Function

    ''' <summary>
    ''' Fixes the verb to POST. With POST, PostPutWithFiles never adds an id to the path, so a
    ''' caller that needs one in the URL, such as ChangeStatusOrder, must build it into urlApi
    ''' itself.
    ''' </summary>
    Private Shared Function PostWithFiles(o As IWebObject, urlApi As String) As Boolean
        Return PostPutWithFiles(Method.POST, o, urlApi)
    End Function

    ''' <summary>
    ''' Fixes the verb to PUT. PostPutWithFiles then adds the id to the path or, for the stock path,
    ''' as a query value.
    ''' </summary>
    Private Shared Function PutWithFiles(o As IWebObject, urlApi As String) As Boolean
        Return PostPutWithFiles(Method.PUT, o, urlApi)
    End Function

    ''' <summary>
    ''' Builds and runs one RestSharp request from an IWebObject. The object decides its shape
    ''' through SendParameters, SendBody, lstFiles and EnviaIdEnPut, so one method serves form, JSON
    ''' and multipart calls. Returns True only for 200, 201 or 202 after ProcessResponse has run.
    ''' Any other status, or an exception while sending, returns False without throwing. A token
    ''' renewal failure before the Try, however, still throws.
    ''' </summary>
    Private Shared Function PostPutWithFiles(metodo As Method, o As IWebObject, urlApi As String) As Boolean
        Dim Res As Boolean = True
        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        ' A new RestClient is built on every call; the Authorization header is added as a default
        ' header so it goes out with this request.
        Dim client As New RestClient(vPrefijoUrl)
        client.AddDefaultHeader("Authorization", String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token))

        Dim url As String = urlApi
        ' Path rules: for any path containing 'stocks' (in any case), a PUT gets
        ' '?warehouseId=<o.Id>'; for other paths a PUT gets '/<o.Id>' only when EnviaIdEnPut is
        ' True. POST leaves the path as passed. Example with Id 7: PUT on '/api/brands' gives
        ' '/api/brands/7', and PUT on '/api/stocks' gives '/api/stocks?warehouseId=7'.
        If url.ToLower.Contains("stocks") Then
            If metodo = Method.PUT Then
                url += String.Format("?warehouseId={0}", o.Id)
            End If
        Else
            If metodo = Method.PUT AndAlso o.EnviaIdEnPut Then
                url += String.Format("/{0}", o.Id)
            End If
        End If

        ' Logged before the request is built, so the line shows the full address even when the
        ' call later fails.
        If LoguearMetodos Then
            EscribirLinea(String.Format("---- Ejecutando {0}: {1}{2}", metodo, vPrefijoUrl, url))
        End If

        Dim request As New RestRequest(url, metodo)
        ' Each entry of LoadParameters becomes a request parameter. A value whose runtime type
        ' name contains '[' is expanded element by element under the same key. Both arrays and
        ' generic lists match, for example 'System.Collections.Generic.List`1[System.Int32]'. Keys
        ' that contain 'related' in any letter case are left out in both branches. A Nothing value
        ' would fail at GetType, so LoadParameters must not return Nothing values.
        If o.SendParameters Then

            Dim lstParam As Dictionary(Of String, Object) = o.LoadParameters

            For Each param In lstParam
                If param.Value.GetType.ToString.Contains("[") Then
                    If Not param.Key.ToLower.Contains("related") Then
                        ' String elements are added as their text; any other element is added as
                        ' the object itself, so its conversion to text is left to RestSharp.
                        For Each val As Object In param.Value
                            If val.GetType Is GetType(String) Then
                                request.AddParameter(param.Key, val.ToString)
                            Else
                                Dim js = JsonConvert.SerializeObject(val)
                                request.AddParameter(param.Key, val)
                            End If
                        Next
                    End If
                Else
                    If Not param.Key.ToLower.Contains("related") Then
                        request.AddParameter(param.Key, param.Value)
                    End If
                End If
            Next

        End If

        Dim jsRquestParameters As String = JsonConvert.SerializeObject(request.Parameters)

        ' Adds the object returned by GetWebObject as a JSON body. It can be combined with the
        ' parameters added above and the file parts below on the same request.
        If o.SendBody Then
            request.AddJsonBody(o.GetWebObject)
        End If

        ' Only parts whose photo has no web id yet are attached, so photos already stored on the
        ' web are not uploaded again. Every part is sent with the content type
        ' 'application/x-gzip'. lstFiles is read without a Nothing check, so every IWebObject must
        ' return a list here, even an empty one.
        For Each archivo In o.lstFiles
            If archivo.Foto.vIdWebAdic = 0 Then
                request.AddFileBytes(archivo.field_name, archivo.bytes, archivo.file_name, "application/x-gzip")
            End If
        Next

        Try
            ' RestSharp's Execute reports HTTP errors through StatusCode instead of throwing, so
            ' the status check below is what decides the result.
            Dim response = client.Execute(request)

            If LoguearMetodos Then
                EscribirLinea(String.Format("---- Respuesta: {0}", response.StatusCode))
            End If

            ' Only 200, 201 and 202 count as success. A 204, any other code, or the 0 that
            ' RestSharp reports when no response arrived makes the result False and skips
            ' ProcessResponse.
            If response.StatusCode = HttpStatusCode.OK _
                    Or response.StatusCode = HttpStatusCode.Created _
                    Or response.StatusCode = HttpStatusCode.Accepted Then

                'buscar el id en location y actualizar en el objeto.
                ProcessResponse(response, urlApi, o)
            Else
                Res = False
            End If
        Catch ex As Exception
            Res = False
        End Try

        Return Res
    End Function

    Private Shared Sub ProcessResponse(response As IRestResponse, urlApi As String, o As IWebObject)
        For Each header In response.Headers
            If header.Name.ToLower Like "location" Then
                ' The removals are plain text replacements, so a path that differs from urlApi, or
                ' a query string in the header, leaves non-digits behind and the id is not
                ' updated.
                Dim id As String = CStr(header.Value).Replace(vPrefijoUrl, "").Replace(urlApi, "").Replace("/", "")

                If Not IsNumeric(id) Then
                    Exit For
                Else
                    o.UpdateIdWeb(CInt(id))
                    Exit For
                End If

            End If
        Next

        ' After a successful call, each photo in lstFilesToDelete gets its web id reset to 0 and
        ' is saved on the session's current connection and transaction. A later send of the same
        ' object would then attach that photo again. A Nothing list is allowed here, unlike
        ' lstFiles.
        If o.lstFilesToDelete IsNot Nothing Then
            For Each archivo In o.lstFilesToDelete
                archivo.Foto.vIdWebAdic = 0
                archivo.Foto.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            Next
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Read from parametro once and cached in the nullable field for the life of the process, so a
    ''' change to the setting is seen only after a restart. Only the exact text "1" turns the log
    ''' lines on.
    ''' </summary>
    Public Shared ReadOnly Property LoguearMetodos As Boolean
        Get
            If _LoguearMetodos Is Nothing Then
                Dim s As String = parametro.GetValor("LOGUEAR METODOS WEB", "0", "1=Escribe en el log de consola cada metodo POST/PUT ejecutado en el proceso de Zalritix. 0=No lo loguea.", , "IMPORTACION")
                ' The second '=' is a comparison, so the field gets True only when s equals "1";
                ' any other text, including " 1", gives False.
                _LoguearMetodos = s = "1"
            End If

            Return _LoguearMetodos
        End Get
    End Property
    Private Shared _LoguearMetodos As Boolean?

#Region "Funciones Especificas: Marcas"
    ''' <summary>
    ''' Sends every brand not marked v_Baja and shows only the summary returned by SendBrands; the
    ''' text collected in strErrores is not displayed.
    ''' </summary>
    Public Shared Sub SendNewBrands()
        Dim lstErpTodas As List(Of marca) = ClsEnumerados.Instancia.lstMarca
        Dim lstErpResultado As List(Of marca) = lstErpTodas.FindAll(Function(x) Not x.v_Baja)

        Dim strErrores As String = ""
        MessageBox.Show(SendBrands(lstErpResultado, True, strErrores), "Proceso finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Function SendBrand(erpO As marca, ByRef strErrores As String) As String
        Return SendBrands(New List(Of marca) From {erpO}, False, strErrores)
    End Function

    ''' <summary>
    ''' Routes each brand by its ERP web id: a positive vIdWebAdic means update by PUT, anything
    ''' else means create by POST. Items are sent one at a time, and a failure only adds text to
    ''' strErrores, so the batch always runs to the end. Example: 5 brands, 3 with web ids, one
    ''' update failing, yields 'Se crearon 2 de 2 ... se modificaron 2 de 3'.
    ''' </summary>
    Public Shared Function SendBrands(lstErpO As List(Of marca), removeOthersInWeb As Boolean, ByRef strErrores As String) As String
        Dim lstWebCreate As New List(Of brand)
        Dim lstWebUpdate As New List(Of brand)

        Dim cCreate As Integer
        Dim cUpdate As Integer
        ' A Nothing error string is turned into "" so the helpers can concatenate to it and call
        ' Contains on it.
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As marca In lstErpO
            Dim webO As New brand
            webO.LoadFromErpObject(erpO)
            If erpO.vIdWebAdic > 0 Then
                lstWebUpdate.Add(webO)
                cUpdate += If(postPutBrand(webO, False, strErrores), 1, 0)
            Else
                lstWebCreate.Add(webO)
                cCreate += If(postPutBrand(webO, True, strErrores), 1, 0)
            End If
        Next

        Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cCreate} de {lstWebCreate.Count} registros, y se modificaron {cUpdate} de {lstWebUpdate.Count} registros." & vbCrLf
    End Function

    ''' <summary>
    ''' Runs SendBrands on a background Task while the calling thread loops on Application.DoEvents,
    ''' so the progress form keeps repainting. A fault closes the form and rethrows the task's
    ''' AggregateException. On success the summary and any errors are written through
    ''' CrearArchivoTxt. An empty list does nothing and opens no form.
    ''' </summary>
    Public Shared Sub SendPendingBrands(lstMarcasPendientes As List(Of marca))
        Dim lstErrores As String = ""

        If lstMarcasPendientes.Any Then
            Dim frmB As Form = FuncUtiles.CargarBarraDeProgreso("Enviando datos...")
            Dim Task1 As System.Threading.Tasks.Task
            Dim textoFinal As String
            Task1 = New System.Threading.Tasks.Task(
                Sub()
                    ClsZalritix.EscribirLinea("")
                    ClsZalritix.EscribirLinea($"Se encontraron {lstMarcasPendientes.Count} marcas pendientes de envio.")
                    ClsZalritix.EscribirLinea("")
                    ClsZalritix.EscribirLinea($"Enviando {lstMarcasPendientes.Count} marcas...")
                    ClsZalritix.EscribirLinea("")
                    textoFinal = SendBrands(lstMarcasPendientes, False, lstErrores)

                    ' lstErrores is a String despite its name; the lambda captures it and
                    ' SendBrands fills it ByRef, and it is read only after the task has finished.
                    If lstErrores.Length > 0 Then
                        textoFinal += vbCrLf & lstErrores
                    End If
                End Sub
            )
            Task1.Start()

            While Not Task1.Status = System.Threading.Tasks.TaskStatus.RanToCompletion
                Application.DoEvents()
                If Task1.IsFaulted Then
                    FuncUtiles.CerrarBarraDeProgreso(frmB)
                    Throw Task1.Exception
                End If
            End While

            FuncUtiles.CerrarBarraDeProgreso(frmB)
            ' textoFinal is assigned inside the task and read here only after the task reached
            ' RanToCompletion, so the value seen is the one the task wrote.
            FuncUtiles.CrearArchivoTxt("Se ha creado un archivo con los errores.", textoFinal, "ErroresExpMarcasPendientes.txt")
        End If
    End Sub

    ''' <summary>
    ''' GETs all brands and deserializes a JSON array. Any exception is swallowed, so a failed
    ''' request and an empty catalogue both return an empty list.
    ''' </summary>
    Private Shared Function getBrands() As List(Of brand)
        Dim res As New List(Of brand)

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        ' WebClient uses this encoding when the response does not name a charset, so accented
        ' names decode as UTF-8 in that case.
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiBrands
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of List(Of brand))(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    ''' <summary>
    ''' Starts from a new brand and returns it unchanged when anything fails; a 404 makes
    ''' DownloadString throw, so a missing id also returns that empty brand instead of Nothing.
    ''' </summary>
    Private Shared Function getBrand(id As Integer) As brand
        Dim res As New brand

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiBrands & String.Format("/{0}", id)
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of brand)(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    ''' <summary>
    ''' Sends only when RequiredFields passes and lists missing fields otherwise. The missing-fields
    ''' message is added once, since the Contains check skips a message already present. With no As
    ''' clause the function returns Object holding a Boolean, which SendBrands turns into 1 or 0
    ''' with If.
    ''' </summary>
    Private Shared Function postPutBrand(o As brand, post As Boolean, ByRef strErrores As String)
        Dim res As Boolean
        Dim lstCampos As String = ""

        If o.RequiredFields(lstCampos) Then
            If post Then
                res = PostWithFiles(o, vUrlApiBrands)
            Else
                res = PutWithFiles(o, vUrlApiBrands)
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos de la marca: {o.name}."
            End If
        Else
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg
            End If
        End If

        Return res
    End Function

#End Region

#Region "Funciones Especificas: Línea de Promoción de Cupones"

    ''' <summary>
    ''' Sends the selected promotion lines and shows only the summary in a MessageBox; errors
    ''' collected in strErrores are not shown.
    ''' </summary>
    Public Shared Sub SendNewCartRules()
        Dim lstErpTodas As List(Of promocion_linea) = ClsEnumerados.Instancia.lstPromocionLinea
        Dim lstErpResultado As List(Of promocion_linea) = lstErpTodas.FindAll(Function(x) Not String.IsNullOrWhiteSpace(x.codigo) AndAlso Not x.Promocion.vDadaDeBaja) 'Para ser enviada la linea de promocion debe tener un codigo.

        Dim strErrores As String = ""
        MessageBox.Show(SendCartRules(lstErpResultado, strErrores), "Proceso finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Function SendCartRule(erpO As promocion_linea, ByRef strErrores As String) As String
        Return SendCartRules(New List(Of promocion_linea) From {erpO}, strErrores)
    End Function

    ''' <summary>
    ''' Same create-or-update routing as SendBrands: a positive vIdWebAdic on the promotion line
    ''' means PUT, otherwise POST. Each line is sent on its own.
    ''' </summary>
    Public Shared Function SendCartRules(lstErpO As List(Of promocion_linea), ByRef strErrores As String) As String
        Dim lstWebCreate As New List(Of cart_rules)
        Dim lstWebUpdate As New List(Of cart_rules)

        Dim cCreate As Integer
        Dim cUpdate As Integer
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As promocion_linea In lstErpO
            Dim webO As New cart_rules
            webO.LoadFromErpObject(erpO)
            If erpO.vIdWebAdic > 0 Then
                lstWebUpdate.Add(webO)
                cUpdate += If(postPutCartRule(webO, False, strErrores), 1, 0)
            Else
                lstWebCreate.Add(webO)
                cCreate += If(postPutCartRule(webO, True, strErrores), 1, 0)
            End If
        Next

        Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cCreate} de {lstWebCreate.Count} registros, y se modificaron {cUpdate} de {lstWebUpdate.Count} registros." & vbCrLf
    End Function

    <Obsolete("No está implementada la API, genero por las dudas el método por si luego se crea.")>
    Private Shared Function getCartRules() As List(Of cart_rules)
        Dim res As New List(Of cart_rules)

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiCartRules
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of List(Of cart_rules))(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    ''' <summary>
    ''' Reads one cart rule by id; on any error, including a 404, the new empty cart_rules made at
    ''' the start is returned.
    ''' </summary>
    Private Shared Function getCartRule(id As Integer) As cart_rules
        Dim res As New cart_rules

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiCartRules & String.Format("/{0}", id)
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of cart_rules)(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    ''' <summary>
    ''' Same gatekeeping as the brand helper. The failure text here does not name the line, so
    ''' several failures in one batch read identically in strErrores.
    ''' </summary>
    Private Shared Function postPutCartRule(o As cart_rules, post As Boolean, ByRef strErrores As String)
        Dim res As Boolean
        Dim lstCampos As String = ""

        If o.RequiredFields(lstCampos) Then
            If post Then
                res = PostWithFiles(o, vUrlApiCartRules)
            Else
                res = PutWithFiles(o, vUrlApiCartRules)
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos de la línea de promoción."
            End If
        Else
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg
            End If
        End If

        Return res
    End Function

#End Region

#Region "Funciones Especificas: Rubros"
    ''' <summary>
    ''' Only rubros flagged vEsWebAdic are sent; parents of those rubros are still sent through
    ''' postPutCategory when needed, flagged or not.
    ''' </summary>
    Public Shared Sub SendNewCategories()
        Dim lstErpTodas As List(Of rubro) = ClsEnumerados.Instancia.lst_Rubro
        Dim lstErpResultado As List(Of rubro) = lstErpTodas.FindAll(Function(x) x.vEsWebAdic)

        Dim strErrores As String = ""
        MessageBox.Show(SendCategories(lstErpResultado, strErrores), "Proceso finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Function SendCategory(erpO As rubro, ByRef strErrores As String) As String
        Return SendCategories(New List(Of rubro) From {erpO}, strErrores)
    End Function

    ''' <summary>
    ''' Unlike the brand summary, this one reports only successful creates and updates, not how many
    ''' of each were attempted.
    ''' </summary>
    Public Shared Function SendCategories(lstErpO As List(Of rubro), ByRef strErrores As String) As String
        Dim lstWebCreate As New List(Of category)
        Dim lstWebUpdate As New List(Of category)

        Dim cCreate As Integer
        Dim cUpdate As Integer
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As rubro In lstErpO
            Dim webO As New category
            webO.LoadFromErpObject(erpO)
            If erpO.vIdWebAdic > 0 Then
                lstWebUpdate.Add(webO)
                cUpdate += If(postPutCategory(webO, False, strErrores), 1, 0)
            Else
                lstWebCreate.Add(webO)
                cCreate += If(postPutCategory(webO, True, strErrores), 1, 0)
            End If
        Next

        Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cCreate} y se modificaron {cUpdate} registros." & vbCrLf
    End Function

    ''' <summary>
    ''' On failure this read shows a MessageBox with the exception text before returning the empty
    ''' list, so it stops until the user answers.
    ''' </summary>
    Private Shared Function getCategories() As List(Of category)
        Dim res As New List(Of category)

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiCategories
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of List(Of category))(result)
            End If

        Catch ex As Exception
            MessageBox.Show("Ha ocurrido un error. " & vbCrLf & ex.Message)
        End Try

        Return res
    End Function

    Private Shared Function getCategory(id As Integer) As category
        Dim res As New category

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiCategories & $"/{id}"
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of category)(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    ''' <summary>
    ''' A category whose parentId is 0 while its rubro has a parent sends that parent first, then
    ''' links to it. The call goes SendCategory, SendCategories, postPutCategory for the parent, so
    ''' it climbs the whole chain. Example: for rubro C under B under A, none on the web, sending C
    ''' sends B, which first sends A; they reach the web in the order A, B, C.
    ''' </summary>
    Private Shared Function postPutCategory(o As category, post As Boolean, ByRef strErrores As String)
        Dim res As Boolean
        Dim lstCampos As String = ""

        If o.RequiredFields(lstCampos) Then
            If o.parentId = 0 AndAlso o.Rubro.rubro_padre_id > 0 Then
                o.Rubro.Rubro_padre.Refresh()
                SendCategory(o.Rubro.Rubro_padre, strErrores)
                ' The parent's vIdWebAdic is read after its send and refresh, not before, so a
                ' parent just created can supply its new id here. A failed parent send leaves
                ' whatever id the rubro already had.
                o.parentId = o.Rubro.Rubro_padre.vIdWebAdic
            End If

            If post Then
                res = PostWithFiles(o, vUrlApiCategories)
            Else
                res = PutWithFiles(o, vUrlApiCategories)
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos del rubro: {o.name}."
            End If
        Else
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg
            End If
        End If

        Return res
    End Function

#End Region

#Region "Funciones Especificas: Paises"
    ''' <summary>
    ''' Sends every country in the enumerated list without a filter and shows the summary.
    ''' </summary>
    Public Shared Sub SendNewCountries()
        Dim lstErpTodas As List(Of pais) = ClsEnumerados.Instancia.Paises

        Dim strErrores As String = ""
        MessageBox.Show(SendCountries(lstErpTodas, strErrores), "Proceso finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Function SendCountry(erpO As pais, ByRef strErrores As String) As String
        Return SendCountries(New List(Of pais) From {erpO}, strErrores)
    End Function

    Public Shared Function SendCountries(lstErpO As List(Of pais), ByRef strErrores As String) As String
        Dim lstWebCreate As New List(Of Country)
        Dim lstWebUpdate As New List(Of Country)

        Dim cCreate As Integer
        Dim cUpdate As Integer
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As pais In lstErpO
            Dim webO As New Country
            webO.LoadFromErpObject(erpO)
            ' The web id is tested as text with String.IsNullOrWhiteSpace rather than compared
            ' with 0 as in the other entities, so any non-blank value routes to update.
            If Not String.IsNullOrWhiteSpace(erpO.vIdWebAdic) Then
                lstWebUpdate.Add(webO)
                cUpdate += If(postPutCountry(webO, False, strErrores), 1, 0)
            Else
                lstWebCreate.Add(webO)
                cCreate += If(postPutCountry(webO, True, strErrores), 1, 0)
            End If
        Next

        Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cCreate} de {lstWebCreate.Count} registros, y se modificaron {cUpdate} de {lstWebUpdate.Count} registros." & vbCrLf
    End Function
    Private Shared Function getCountries() As List(Of Country)
        Dim res As New List(Of Country)

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiCountries
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of List(Of Country))(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    Private Shared Function getCountry(id As Integer) As Country
        Dim res As New Country

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiCountries & String.Format("/{0}", id)
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of Country)(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    ''' <summary>
    ''' Called directly for countries and also from postPutStateOrProvince, so a province send can
    ''' create its country first.
    ''' </summary>
    Private Shared Function postPutCountry(o As Country, post As Boolean, ByRef strErrores As String)
        Dim res As Boolean
        Dim lstCampos As String = ""

        If o.RequiredFields(lstCampos) Then
            If post Then
                res = PostWithFiles(o, vUrlApiCountries)
            Else
                res = PutWithFiles(o, vUrlApiCountries)
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos del país."
            End If
        Else
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg
            End If
        End If

        Return res
    End Function

#End Region

#Region "Funciones Especificas: Localidades"
    ''' <summary>
    ''' Sends every district in the enumerated list without a filter; each one may also create its
    ''' province and that province's country.
    ''' </summary>
    Public Shared Sub SendNewDistricts()
        Dim lstErpTodas As List(Of localidad) = ClsEnumerados.Instancia.Localidades

        Dim strErrores As String = ""
        MessageBox.Show(SendDistricts(lstErpTodas, strErrores), "Proceso finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Function SendDistrict(erpO As localidad, ByRef strErrores As String) As String
        Return SendDistricts(New List(Of localidad) From {erpO}, strErrores)
    End Function

    Public Shared Function SendDistricts(lstErpO As List(Of localidad), ByRef strErrores As String) As String
        Dim lstWebCreate As New List(Of District)
        Dim lstWebUpdate As New List(Of District)

        Dim cCreate As Integer
        Dim cUpdate As Integer
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As localidad In lstErpO
            Dim webO As New District
            webO.LoadFromErpObject(erpO)
            If erpO.vIdWebAdic > 0 Then
                lstWebUpdate.Add(webO)
                cUpdate += If(postPutDistrict(webO, False, strErrores), 1, 0)
            Else
                lstWebCreate.Add(webO)
                cCreate += If(postPutDistrict(webO, True, strErrores), 1, 0)
            End If
        Next

        Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cCreate} de {lstWebCreate.Count} registros, y se modificaron {cUpdate} de {lstWebUpdate.Count} registros." & vbCrLf
    End Function

    Private Shared Function getDistricts() As List(Of District)
        Dim res As New List(Of District)

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiDistricts
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of List(Of District))(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    Private Shared Function getDistrict(id As Integer) As District
        Dim res As New District

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiDistricts & String.Format("/{0}", id)
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of District)(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    ''' <summary>
    ''' A district whose StateOrProvinceId is 0 first sends its provincia, which in turn may send
    ''' its country, then takes the province's web id. One district send can therefore create
    ''' country, province and district, in that order. When the localidad has no province, the
    ''' district is sent with StateOrProvinceId 0.
    ''' </summary>
    Private Shared Function postPutDistrict(o As District, post As Boolean, ByRef strErrores As String)
        Dim res As Boolean
        Dim lstCampos As String = ""

        If o.RequiredFields(lstCampos) Then
            If o.StateOrProvinceId = 0 Then
                'Crear la provincia de la localidad.
                If o.Localidad.provincia_id > 0 Then
                    o.Localidad.Provincia.Refresh()
                    SendStateOrProvince(o.Localidad.Provincia, strErrores)
                    o.StateOrProvinceId = o.Localidad.Provincia.vIdWebAdic
                End If
            End If

            If post Then
                res = PostWithFiles(o, vUrlApiDistricts)
            Else
                res = PutWithFiles(o, vUrlApiDistricts)
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos de la localidad."
            End If
        Else
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg

            End If
        End If

        Return res
    End Function

#End Region

#Region "Funciones Especificas: Pedidos Web"
    ''' <summary>
    ''' Reads orders filtered by status, with optional limit and date range, and returns an empty
    ''' list when the call fails after showing the error in a MessageBox.
    ''' </summary>
    Public Shared Function getOrders(statusId As Integer, cantLimit As Integer, fechaDesde As Date, fechaHasta As Date) As List(Of ent_zalritix.order)
        Dim res As New List(Of ent_zalritix.order)

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            ' The query always has status; numRecords is added only when cantLimit is nonzero, and
            ' each date only when it differs from dbCOLUMNS' default for Date. Example: statusId
            ' 2, cantLimit 50 and default dates give '?status=2&numRecords=50'. Dates use
            ' ToShortDateString with '/' replaced by '-', so their layout follows the current
            ' culture, e.g. 'dd/MM/yyyy' becomes 'dd-MM-yyyy'. IIf evaluates both branches, which
            ' is harmless here.
            Dim uri As String = vPrefijoUrl & vUrlApiOrders & String.Format("?status={0}{1}{2}{3}",
                                                                            statusId,
                                                                            IIf(cantLimit <> 0, "&numRecords=" & cantLimit, ""),
                                                                            IIf(fechaDesde <> dbCOLUMNS.getDefaultValue(fechaDesde.GetType), "&fechaDesde=" & fechaDesde.ToShortDateString.Replace("/", "-"), ""),
                                                                            IIf(fechaHasta <> dbCOLUMNS.getDefaultValue(fechaHasta.GetType), "&fechaHasta=" & fechaHasta.ToShortDateString.Replace("/", "-"), ""))
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of List(Of ent_zalritix.order))(result)
            End If

        Catch ex As Exception
            MessageBox.Show("Ha ocurrido un error. " & vbCrLf & ex.Message)
        End Try

        Return res
    End Function

    ''' <summary>
    ''' Reads one order; any error returns the new empty order rather than Nothing.
    ''' </summary>
    Shared Function getOrder(id As Integer) As ent_zalritix.order
        Dim res As New ent_zalritix.order

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiOrders & String.Format("/{0}", id)
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of ent_zalritix.order)(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    Shared Function SendOrder(erpO As carrito, ByRef strErrores As String) As String
        If strErrores Is Nothing Then strErrores = ""
        Return SendOrders(New List(Of carrito) From {erpO}, strErrores)
    End Function

    ''' <summary>
    ''' Only carts already on the web (vIdWebAdic &gt; 0) are sent, each as a PUT to the
    ''' change-status path through postPutOrder; carts without a web id still count in 'Se
    ''' procesaron' but send nothing.
    ''' </summary>
    Shared Function SendOrders(lstErpO As List(Of carrito), ByRef strErrores As String) As String
        Dim lstWebCreate As New List(Of ent_zalritix.order)

        Dim cCreate As Integer
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As carrito In lstErpO
            If erpO.vIdWebAdic > 0 Then
                Dim webO As New ent_zalritix.order
                webO.LoadFromErpObject(erpO)
                If erpO.vIdWebAdic > 0 Then
                    lstWebCreate.Add(webO)
                    cCreate += If(postPutOrder(webO, False, strErrores), 1, 0)
                End If
            End If
        Next

        Return $"Se procesaron {lstErpO.Count} registros. Se modificaron {cCreate} registros." & vbCrLf
    End Function

    ''' <summary>
    ''' Writes the new status and note onto the web order, then POSTs it to '&lt;change-status
    ''' path&gt;/&lt;Id&gt;'. Because POST adds no id in PostPutWithFiles, the id is put into the
    ''' path here. Example: order 15 goes to '/api/orders/change-order-status/15'. ProcessResponse
    ''' gets that full path, so a Location header repeating it yields no id change.
    ''' </summary>
    Public Shared Function ChangeStatusOrder(w As ent_zalritix.order, ByRef statusId As Integer, changeNotes As String, ByRef strErrores As String) As String
        If strErrores Is Nothing Then strErrores = ""
        w.npStatusId = statusId
        w.npChangeStatusNote = changeNotes
        Dim cChangeStatus As Integer
        cChangeStatus += If(PostWithFiles(w, vUrlApiOrdersChangeStatus & String.Format("/{0}", w.Id)), 1, 0)
        If cChangeStatus = 0 Then strErrores &= $"No se pudo cambiar el estado de la orden {w.Id} a {statusId}."

        Return $"Se procesaron 1 registros. Se modificaron {cChangeStatus} registros." & vbCrLf
    End Function

    ''' <summary>
    ''' With PUT the order goes to the change-status path, with '/&lt;Id&gt;' added only when
    ''' EnviaIdEnPut is set. SendOrders calls it only with post False.
    ''' </summary>
    Private Shared Function postPutOrder(o As ent_zalritix.order, post As Boolean, ByRef strErrores As String) As Boolean
        Dim res As Boolean
        Dim lstCampos As String = ""

        If o.RequiredFields(lstCampos) Then
            If post Then
                res = PostWithFiles(o, vUrlApiOrdersChangeStatus)
            Else
                res = PutWithFiles(o, vUrlApiOrdersChangeStatus)
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos de la orden."
            End If
        Else
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg
            End If
        End If

        Return res
    End Function

#End Region

#Region "Funciones Especificas: Promocion_Estadística"
    ''' <summary>
    ''' The error string is set to "" before delegating so the helper can append to it.
    ''' </summary>
    Public Shared Function SendPromocionCategoria(erpO As promocion_categoria, ByRef strErrores As String) As String
        If strErrores Is Nothing Then strErrores = ""
        Return SendPromocion_Categoria(New List(Of promocion_categoria) From {erpO}, strErrores)
    End Function

    Public Shared Function SendPromocion_Categoria(lstErpO As List(Of promocion_categoria), ByRef strErrores As String) As String
        Dim lstWebCreate As New List(Of promocionCategoria)
        Dim lstWebUpdate As New List(Of promocionCategoria)

        Dim cCreate As Integer
        Dim cUpdate As Integer
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As promocion_categoria In lstErpO
            Dim webO As New promocionCategoria
            webO.LoadFromErpObject(erpO)
            ' Routing here uses id_web rather than vIdWebAdic as the other entities do: a positive
            ' id_web means PUT.
            If erpO.id_web > 0 Then
                lstWebUpdate.Add(webO)
                cUpdate += If(postPutPromocionCategoria(webO, False, strErrores), 1, 0)
            Else
                lstWebCreate.Add(webO)
                cCreate += If(postPutPromocionCategoria(webO, True, strErrores), 1, 0)
            End If
        Next

        Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cCreate} y se modificaron {cUpdate} registros." & vbCrLf
    End Function

    ''' <summary>
    ''' Shows a MessageBox with the exception text on failure and then returns the empty list.
    ''' </summary>
    Private Shared Function getPromocionCategorias() As List(Of promocionCategoria)
        Dim res As New List(Of promocionCategoria)

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiPromocionCategoria
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of List(Of promocionCategoria))(result)
            End If

        Catch ex As Exception
            MessageBox.Show("Ha ocurrido un error. " & vbCrLf & ex.Message)
        End Try

        Return res
    End Function

    Private Shared Function getPromocionCategoria(id As Integer) As promocionCategoria
        Dim res As New promocionCategoria

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiPromocionCategoria & $"/{id}"
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of promocionCategoria)(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    ''' <summary>
    ''' Same gatekeeping as the other helpers; the failure message names the record by its title.
    ''' </summary>
    Private Shared Function postPutPromocionCategoria(o As promocionCategoria, post As Boolean, ByRef strErrores As String)
        Dim res As Boolean
        Dim lstCampos As String = ""

        If o.RequiredFields(lstCampos) Then
            If post Then
                res = PostWithFiles(o, vUrlApiPromocionCategoria)
            Else
                res = PutWithFiles(o, vUrlApiPromocionCategoria)
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos de la promocion_categoria: {o.title}."
            End If
        Else
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg
            End If
        End If

        Return res
    End Function

#End Region

#Region "Funciones Especificas: Promoción"

    Public Shared Function SendPromocion(erpO As promocion, ByRef strErrores As String) As String
        If strErrores Is Nothing Then strErrores = ""
        Return SendPromociones(New List(Of promocion) From {erpO}, strErrores)
    End Function

    ''' <summary>
    ''' Same create-or-update routing as the other Send... methods, with a log line per promotion
    ''' before and after the send.
    ''' </summary>
    Public Shared Function SendPromociones(lstErpO As List(Of promocion), ByRef strErrores As String) As String
        Dim lstWebCreate As New List(Of promotion)
        Dim lstWebUpdate As New List(Of promotion)

        Dim cCreate As Integer
        Dim cUpdate As Integer
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As promocion In lstErpO
            ClsZalritix.EscribirLinea($"*** Enviar datos de la promoción: {erpO.descripcion}")
            Dim webO As New promotion
            webO.LoadFromErpObject(erpO)
            If erpO.vIdWebAdic > 0 Then
                lstWebUpdate.Add(webO)
                ClsZalritix.EscribirLinea($"---- Enviar a la web las modificaciones de la promoción.")
                cUpdate += If(postPutPromotion(webO, False, strErrores), 1, 0)
            Else
                lstWebCreate.Add(webO)
                ClsZalritix.EscribirLinea($"---- Enviar a la web la nueva promoción.")
                cCreate += If(postPutPromotion(webO, True, strErrores), 1, 0)
            End If
            ' The id logged is read from the ERP promotion after the send, so it shows the new web
            ' id only if the send stored it on that object.
            ClsZalritix.EscribirLinea($"---- Finalizó el envío de datos de la promoción. Id Web = {erpO.vIdWebAdic }")
        Next

        Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cCreate} y se modificaron {cUpdate} registros." & vbCrLf
    End Function

    ''' <summary>
    ''' Promotions have no parent record to send first; the object is checked and sent as is.
    ''' </summary>
    Private Shared Function postPutPromotion(o As promotion, post As Boolean, ByRef strErrores As String)
        Dim res As Boolean
        Dim lstCampos As String = ""

        If o.RequiredFields(lstCampos) Then
            If post Then
                res = PostWithFiles(o, vUrlApiPromocion)
            Else
                res = PutWithFiles(o, vUrlApiPromocion)
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos de la Promoción."
            End If
        Else
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg
            End If
        End If

        Return res
    End Function

#End Region

#Region "Funciones Especificas: Productos"
    ''' <summary>
    ''' Sends every product of the rubros flagged for web on a background task, behind a progress
    ''' form, and writes the summary plus errors to ErroresExpProductos.txt. Each product send may
    ''' also push its brand, categories, options, attributes, images and stock, so one run can take
    ''' long.
    ''' </summary>
    Public Shared Sub SendNewProducts()
        Dim frmB As Form = FuncUtiles.CargarBarraDeProgreso("Enviando datos...")
        Dim Task1 As System.Threading.Tasks.Task
        Dim textoFinal As String
        Task1 = New System.Threading.Tasks.Task(
            Sub()
                ClsZalritix.EscribirLinea("")
                ClsZalritix.EscribirLinea("Buscando todos los rubros marcados para Web...")
                ' Only rubro ids flagged vEsWebAdic are passed to the query, so products of other
                ' rubros are not loaded at all.
                Dim lstRubros As List(Of Integer) = ClsEnumerados.Instancia.lst_Rubro.FindAll(Function(x) x.vEsWebAdic).Select(Function(x) x.id).ToList

                ClsZalritix.EscribirLinea($"Se encontraron {lstRubros.Count} rubros.")
                ClsZalritix.EscribirLinea("Buscando productos para los rubros...")
                ' The products are read on the session connection from the task thread.
                Dim lstProductos As List(Of producto) = producto.FillListByFilter(ClsVariablesSesion.Instancia.getConn, lstRubros)

                ClsZalritix.EscribirLinea("")
                ClsZalritix.EscribirLinea($"Enviando {lstProductos.Count} productos...")
                ClsZalritix.EscribirLinea("")
                Dim strErrores As String = ""
                textoFinal = SendProducts(lstProductos, strErrores)

                If strErrores.Length > 0 Then
                    textoFinal += vbCrLf & strErrores
                End If
            End Sub
        )
        Task1.Start()

        ' Busy-waits until the task completes. A fault closes the progress form and rethrows the
        ' task's AggregateException from here.
        While Not Task1.Status = System.Threading.Tasks.TaskStatus.RanToCompletion
            Application.DoEvents()
            If Task1.IsFaulted Then
                FuncUtiles.CerrarBarraDeProgreso(frmB)
                Throw Task1.Exception
            End If
        End While

        FuncUtiles.CerrarBarraDeProgreso(frmB)
        FuncUtiles.CrearArchivoTxt("Se ha creado un archivo con los errores.", textoFinal, "ErroresExpProductos.txt")
    End Sub

    Public Shared Function SendProduct(erpO As producto, ByRef strErrores As String) As String
        If strErrores Is Nothing Then strErrores = ""
        Return SendProducts(New List(Of producto) From {erpO}, strErrores)
    End Function

    ''' <summary>
    ''' Same create-or-update routing as the other entities, but each product goes through
    ''' postPutProduct, which also sends everything the product depends on.
    ''' </summary>
    Public Shared Function SendProducts(lstErpO As List(Of producto), ByRef strErrores As String) As String
        Dim lstWebCreate As New List(Of product)
        Dim lstWebUpdate As New List(Of product)

        Dim cCreate As Integer
        Dim cUpdate As Integer
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As producto In lstErpO
            ClsZalritix.EscribirLinea($"*** Enviar datos de producto: {erpO.cod_bar} - {erpO.descripcion}")
            Dim webO As New product
            webO.LoadFromErpObject(erpO)
            If erpO.vIdWebAdic > 0 Then
                lstWebUpdate.Add(webO)
                ClsZalritix.EscribirLinea($"---- Enviar a la web las modificaciones del producto.")
                cUpdate += If(postPutProduct(webO, False, strErrores), 1, 0)
            Else
                lstWebCreate.Add(webO)
                ClsZalritix.EscribirLinea($"---- Enviar a la web el nuevo producto.")
                cCreate += If(postPutProduct(webO, True, strErrores), 1, 0)
            End If
            ClsZalritix.EscribirLinea($"---- Finalizó el envío de datos del producto. Id Web = {erpO.vIdWebAdic }")
        Next

        Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cCreate} y se modificaron {cUpdate} registros." & vbCrLf
    End Function

    ''' <summary>
    ''' GETs the products quick-search endpoint with no query value and returns an empty list on any
    ''' error.
    ''' </summary>
    Private Shared Function getProductsShort(name As String) As List(Of product)
        Dim res As New List(Of product)

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiProducts & "/quick-search"
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of List(Of product))(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    ''' <summary>
    ''' Public read of one product by web id; postPutProduct uses it right after a send to learn the
    ''' ids the web gave to the product images. Any error returns the new empty product.
    ''' </summary>
    Public Shared Function getProduct(id As Integer) As product
        Dim res As New product

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiProducts & String.Format("/{0}", id)
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of product)(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    ''' <summary>
    ''' Sends a product and everything it depends on, in this order: brand, category chain, options,
    ''' attributes, the product itself, then for products with active children the option and
    ''' variation lists. After a successful send it maps image ids, resends attributes and sends
    ''' per-warehouse stock. The return value reflects only the main POST or PUT; failures of the
    ''' other sends only add text to strErrores.
    ''' </summary>
    Private Shared Function postPutProduct(o As product, post As Boolean, ByRef strErrores As String) As Boolean
        Dim res As Boolean
        Dim lstCampos As String = ""

        ClsZalritix.EscribirLinea("--- Verificando datos obligatorios.")
        If o.RequiredFields(lstCampos) Then
            ' A brandId of Nothing or 0 with a positive marca_id means the brand is not linked on
            ' the web yet. The brand is refreshed and sent, and its web id is read after the send
            ' so a newly created brand can be linked.
            If (o.brandId Is Nothing OrElse o.brandId = 0) AndAlso o.producto.marca_id > 0 Then
                o.producto.MarKa.Refresh()
                SendBrand(o.producto.MarKa, strErrores)
                o.brandId = o.producto.MarKa.vIdWebAdic
                ClsZalritix.EscribirLinea($"--- Se envió la marca {o.producto.v_Marca}")
            End If

            ' Categories are sent only when categoryIds has no nonzero entry, and the list must
            ' not be Nothing. After sending the product's rubro, the web id of each entry in
            ' lstRubroYPadres with a positive vIdWebAdic is added. The product is thus linked to
            ' its rubro and to every ancestor that reached the web.
            If Not o.categoryIds.Exists(Function(x) x <> 0) Then
                If o.producto.rubro_id > 0 Then
                    o.producto.Rubro.Refresh()
                    SendCategory(o.producto.Rubro, strErrores)
                    ClsZalritix.EscribirLinea($"--- Se envió el rubro {o.producto.StringRubro}")

                    For Each rubroPadre In o.producto.Rubro.lstRubroYPadres
                        If rubroPadre.vIdWebAdic > 0 Then
                            o.categoryIds.Add(rubroPadre.vIdWebAdic)
                        End If
                    Next
                End If
            End If

            ' Each option value is sent before the product so that opcion.id can carry the value's
            ' web id in the product request.
            For Each opcion In o.options
                SendProductOption(opcion.PropiedadValor, strErrores)
                opcion.id = opcion.PropiedadValor.vIdWebAdic
                ClsZalritix.EscribirLinea($"--- Se envió la Opción: {opcion.PropiedadValor.nombre}")
            Next
            ' The children are read again so that the variations take the options' new ids.
            o.producto.vLstProductosHijosActivos.ForEach(Sub(h) h.Refresh())
            ' Replaces whatever variations LoadFromErpObject loaded with a list built from the
            ' refreshed children.
            o.variations = product_variation.getVariationsFromProducto(o.producto)

            ' Each attribute's propiedad is sent first so that attrib.id carries its web id in the
            ' product request.
            For Each attrib In o.attributes
                SendProductAttribute(attrib.Propiedad, strErrores)
                attrib.id = attrib.Propiedad.vIdWebAdic
                ClsZalritix.EscribirLinea($"--- Se envió la Propiedad: {attrib.Propiedad.nombre}")
            Next

            ClsZalritix.EscribirLinea("---- Enviando producto.")
            If post Then
                res = PostWithFiles(o, vUrlApiProducts)
                ClsZalritix.EscribirLinea("---- Se creó el producto.")
            Else
                res = PutWithFiles(o, vUrlApiProducts)
                If res Then
                    ClsZalritix.EscribirLinea("---- Se modificó el producto.")
                End If
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos del producto: {o.name}."
            End If

            ' SetModoEspecial is called on the product type, not on o, so the mode is shared
            ' state; it is set just before each PUT and cleared right after. The two PUTs go to
            ' '/editar-opciones' and '/editar-variaciones', with the product id appended only when
            ' EnviaIdEnPut is set. Their results are only logged.
            If o.producto.vLstProductosHijosActivos.Any Then
                product.SetModoEspecial("OPCIONES")
                Dim resOpt As Boolean = PutWithFiles(o, vUrlApiProducts & "/editar-opciones")
                product.SetModoEspecial("")
                If resOpt Then
                    ClsZalritix.EscribirLinea("---- Se enviaron las opciones del producto.")
                End If

                product.SetModoEspecial("VARIACIONES")
                Dim resVar As Boolean = PutWithFiles(o, vUrlApiProducts & "/editar-variaciones")
                product.SetModoEspecial("")
                If resVar Then
                    ClsZalritix.EscribirLinea("---- Se enviaron las variaciones del producto.")
                End If
            End If

            ' Reads the product back and pairs web images with local photos by position. The index
            ' advances for every web image, including those with id 0, which are skipped. Example:
            ' web ids [30, 0, 31] with three local photos: photo 0 gets 30, photo 1 is left as is,
            ' photo 2 gets 31. Web images beyond the number of local photos are ignored.
            If res Then
                Dim Resena As product = getProduct(o.producto.vIdWebAdic)
                If Resena IsNot Nothing Then
                    If Not Resena.Id Is Nothing AndAlso Resena.Id > 0 Then
                        Dim imagenIndex As Integer = 0
                        ' productImages is enumerated without a Nothing check, so the read-back
                        ' product must carry a list whenever its Id is positive.
                        For Each img In Resena.productImages
                            If img.id > 0 Then
                                If imagenIndex < o.producto.vLstFotos.Count Then
                                    Dim Imagen As foto = o.producto.vLstFotos(imagenIndex)

                                    If Not Imagen Is Nothing Then
                                        Imagen.vIdWebAdic = img.id
                                        Imagen.foto = Nothing
                                        Imagen.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)

                                        ClsZalritix.EscribirLinea($"--- Se actualizó la imagen {Imagen.vAdicNombreArchivo}")
                                    End If
                                End If
                            End If
                            imagenIndex += 1
                        Next
                    End If
                End If

                ' The same product is PUT to '/editar-atributos' once per entry in o.attributes,
                ' each time with the ATRIBUTOS mode set and cleared around it; a product with no
                ' attributes sends none.
                For Each attrib In o.attributes
                    product.SetModoEspecial("ATRIBUTOS")
                    PutWithFiles(o, vUrlApiProducts & "/editar-atributos")
                    product.SetModoEspecial("")
                Next

                'STOCK
                Dim lstExistenciaParaEnviar As New List(Of npProductoExistencia)
                ' Stock lines come from producto_stk rows for stock-tracked products, and from
                ' producto_cantidad rows of the product otherwise. Each becomes an
                ' npProductoExistencia carrying product, warehouse and quantity.
                If o.producto.es_producto_stk Then
                    Dim lstPSS As List(Of producto_stk) = producto_stk _
                        .FillListByParameters(True, New List(Of Integer), "", 0, 0, 0, True, 0, "", False, False, Nothing, "VENTA", o.producto.id, 0, Nothing, False, Nothing, True, Nothing, Date.MinValue, Date.MinValue, False, 0, 0D, Nothing, Nothing)

                    For Each pss As producto_stk In lstPSS
                        lstExistenciaParaEnviar.Add(New npProductoExistencia With {.producto_id = pss.producto_id, .deposito_id = pss.v_deposito_id, .cantidad = pss.cantidad, .Producto = pss.Producto, .ProductoStk = pss, .producto_stk_id = pss.id})
                    Next
                Else
                    Dim lstPC As List(Of producto_cantidad) = producto_cantidad.FillListByProducto(o.producto.id, ClsVariablesSesion.Instancia.getConn)
                    For Each pc In lstPC
                        ' For a combo, when automatic combo stock is on, the quantity sent is the
                        ' number of combos buildable from component stock in that warehouse. That
                        ' count replaces the stored quantity on the producto_cantidad object.
                        If pc.Producto.v_EsCombo AndAlso cfg_Configuracion.Param_STOCK_DE_COMBOS_AUTOMATICO Then
                            Dim CantidadMaxDeCombos As Integer
                            CantidadMaxDeCombos = CalcularCantidadMaximaDeCombosParaArmar(pc.Producto.Combo, pc.Deposito, Nothing)
                            pc.cantidad = CantidadMaxDeCombos
                        End If
                        lstExistenciaParaEnviar.Add(New npProductoExistencia With {.producto_id = pc.producto_id, .deposito_id = pc.deposito_id, .cantidad = pc.cantidad, .Producto = pc.Producto, .ProductoCantidad = pc})
                    Next
                End If

                ' Adds a zero-quantity line for each sales-type, web-flagged warehouse missing
                ' from the list, so the web receives a value there too. SendStocks then sends 0
                ' minus the web quantity, e.g. web 4 gives an adjustment of -4.
                For Each sucDep In ClsEnumerados.Instancia.lst_DepositoSucursal
                    If sucDep.Sector.vEsTipoVenta AndAlso sucDep.vEsWebAdic Then
                        If Not lstExistenciaParaEnviar.Exists(Function(x) x.deposito_id = sucDep.id) Then
                            Dim PCvacia As New npProductoExistencia With {.producto_id = o.producto.id, .deposito_id = sucDep.id, .cantidad = 0}
                            lstExistenciaParaEnviar.Add(PCvacia)
                        End If
                    End If
                Next

                ' Lines for warehouses that are not of a sales-type sector or not flagged for web
                ' are dropped here, even though the queries above collected them.
                For Each PC As npProductoExistencia In lstExistenciaParaEnviar
                    If PC.Deposito.Sector.vEsTipoVenta AndAlso PC.Deposito.vEsWebAdic Then
                        SendStock(PC, strErrores)
                    End If
                Next
            End If
        Else
            ClsZalritix.EscribirLinea($"---- {o.vErpObjectText} no posee los campos obligatorios: {lstCampos}.")
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg
            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' POSTs w to '&lt;change-status path&gt;/&lt;Id&gt;' with whatever status w carries. A failure
    ''' shows only as 0 in the returned count; nothing is added to strErrores.
    ''' </summary>
    Public Shared Function ChangeStatusProduct(w As product, ByRef strErrores As String) As String
        If strErrores Is Nothing Then strErrores = ""
        Dim cChangeStatus As Integer
        cChangeStatus += If(PostWithFiles(w, vUrlApiProductsChangeStatus & String.Format("/{0}", w.Id)), 1, 0)

        Return $"Se procesaron 1 registros. Se modificaron {cChangeStatus} registros." & vbCrLf
    End Function

    ''' <summary>
    ''' Returns how many combos the warehouse could assemble. Each component's available stock comes
    ''' from producto_stk for stock-tracked items, from the supplied list when one is given, or from
    ''' the database otherwise. Each component gives floor(available / required), and the result is
    ''' the smallest of these, or 0 if any component has less than its required amount. Example:
    ''' needs 2 and 3, stock 7 and 10, gives 3 and 3, so 3 combos.
    ''' </summary>
    Private Shared Function CalcularCantidadMaximaDeCombosParaArmar(Combo As combo, Deposito As deposito, lstPCCcomponentes As List(Of producto_cantidad)) As Integer
        Dim CantidadMaxDeCombos As Integer
        ' Starting minimum: a combo with no components passes the all-components check with 0 = 0
        ' and returns this 99999 unchanged.
        Dim MinValor As Integer = 99999
        Dim ValorActual As Integer = 0
        Dim CantidadDeComponentesDisponibles As Integer = 0
        For Each micombo_producto As combo_producto In Combo.lstComboProducto
            Dim CantidadComponenteDisponible As Decimal = 0
            ' For stock-tracked components only the first producto_stk row returned for that
            ' warehouse is counted.
            If micombo_producto.Producto.es_producto_stk Then
                Dim lstPstk As List(Of producto_stk) = producto_stk.FillListByParameters(True, "", "", "", "", "", Deposito.Sector.sucursal_id, Deposito.sector_id, Deposito.id, True, 0, "", False, False, Nothing, "",
                                                                micombo_producto.producto_id, 0, Nothing, False, Nothing, False, Nothing, Date.MinValue, Date.MinValue, False, 0, False, 0D, Nothing, Nothing)
                If lstPstk IsNot Nothing AndAlso lstPstk.Count > 0 Then
                    CantidadComponenteDisponible = lstPstk.First.cantidad
                End If
            Else
                Dim pc As New producto_cantidad
                ' When the caller supplies the component rows, a missing row becomes an empty
                ' producto_cantidad for that product and warehouse instead of a database read.
                If Not lstPCCcomponentes Is Nothing Then
                    pc = lstPCCcomponentes.Find(Function(x) x.producto_id = micombo_producto.producto_id And x.deposito_id = Deposito.id)
                    If pc Is Nothing Then
                        pc = New producto_cantidad
                        pc.producto_id = micombo_producto.producto_id
                        pc.deposito_id = Deposito.id
                    End If
                Else
                    ' When combo and fraction stock is shown and the component is a fraction (it
                    ' has a parent), the parent's row in this warehouse is loaded, rows for all of
                    ' the parent's children are added, and CalcularStockFraccionesCombos derives
                    ' the component's quantity from the parent's. The component's own row is then
                    ' picked from that list.
                    If cfg_Configuracion.Param_MOSTRAR_STOCK_DE_COMBOS_Y_FRACCIONES AndAlso (micombo_producto.Producto.padre_producto_id > 0 OrElse micombo_producto.Producto.v_EsCombo) Then 'Es una Fraccion
                        Dim lstPCC As New List(Of producto_cantidad)
                        If micombo_producto.Producto.padre_producto_id > 0 Then
                            pc.FillByProductoDeposito(micombo_producto.Producto.padre_producto_id, Deposito.id, ClsVariablesSesion.Instancia.getConn)
                            'Buscar todos los demas productos de stock relacionados con el padre.
                            lstPCC.Add(pc)
                            AgregarProductoCantidadHijos(lstPCC)
                        End If
                        Dim lstProdQuery As New List(Of producto)
                        lstProdQuery.Add(micombo_producto.Producto)
                        CalcularStockFraccionesCombos(lstPCC, lstProdQuery)
                        pc = lstPCC.Find(Function(x) x.producto_id = micombo_producto.producto_id)
                    Else
                        pc.FillByProductoDeposito(micombo_producto.producto_id, Deposito.id, ClsVariablesSesion.Instancia.getConn)
                    End If
                End If

                If Not pc Is Nothing Then
                    CantidadComponenteDisponible = pc.cantidad
                Else
                    CantidadComponenteDisponible = 0
                End If
            End If

            micombo_producto.v_CantidadSeleccionada = 0
            micombo_producto.v_CantidadSeleccionada = CantidadComponenteDisponible
            ' A component counts only when its stock covers at least one combo. The division is
            ' truncated toward zero, e.g. 7 / 2 = 3.5 gives 3.
            If micombo_producto.v_CantidadSeleccionada >= micombo_producto.cantidad Then
                ValorActual = Math.Truncate(micombo_producto.v_CantidadSeleccionada / micombo_producto.cantidad)
                CantidadDeComponentesDisponibles += 1
                If ValorActual < MinValor Then
                    MinValor = ValorActual
                End If
            End If
            ' Once the minimum is 0 or less no combo can be built, so the remaining components are
            ' not read; the count check below then also yields 0.
            If MinValor <= 0 Then Exit For
        Next

        ' Every component must have passed the check above; one short component makes the whole
        ' result 0, even when the others have plenty.
        If CantidadDeComponentesDisponibles = Combo.lstComboProducto.Count Then
            'Todos los componentes disponibles tienen stock para armar algún combo.
            CantidadMaxDeCombos = MinValor
        Else
            'No todos los componentes disponibles tienen stock, asique al menos no se puede armar ningún combo.
            CantidadMaxDeCombos = 0
        End If

        Return CantidadMaxDeCombos
    End Function

    ''' <summary>
    ''' For each row in lstPC, appends an empty row, with default quantity, for every child product
    ''' not yet present in the same warehouse.
    ''' </summary>
    Private Shared Sub AgregarProductoCantidadHijos(lstPC As List(Of producto_cantidad))
        ' A snapshot of the list is iterated so rows can be appended to lstPC inside the loop; the
        ' appended rows are not expanded themselves because they are not in the snapshot.
        For Each pc As producto_cantidad In lstPC.Select(Function(x) x).ToList
            For Each hijo As producto In pc.Producto.lst_HijoProducto
                If Not lstPC.Exists(Function(x) x.producto_id = hijo.id And x.deposito_id = pc.deposito_id) Then
                    Dim pcHijo As New producto_cantidad
                    pcHijo.producto_id = hijo.id
                    pcHijo.deposito_id = pc.deposito_id
                    lstPC.Add(pcHijo)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Fills quantities of the given rows in place. It first attaches the supplied producto objects
    ''' to matching rows. With automatic combo stock on, it loads component stock for the session's
    ''' branch and substitutes rows already in lstPC for the same product and warehouse. Then each
    ''' combo row gets its buildable count, and each fraction row a quantity scaled from its
    ''' parent's row.
    ''' </summary>
    Private Shared Sub CalcularStockFraccionesCombos(lstPC As List(Of producto_cantidad), lstProd As List(Of producto))
        For Each pc As producto_cantidad In lstPC
            Dim prod As producto = lstProd.Find(Function(x) x.id = pc.producto_id)
            If prod IsNot Nothing Then
                pc.Producto = prod
            End If
        Next

        ' Component rows are loaded for every product used in the combos of lstProd, for the
        ' session branch only.
        Dim lstPCComponentes As New List(Of producto_cantidad)
        If cfg_Configuracion.Param_STOCK_DE_COMBOS_AUTOMATICO Then
            Dim lstComboProducto As New List(Of combo_producto)
            For Each p As producto In lstProd
                If p.v_EsCombo Then
                    lstComboProducto.AddRange(p.Combo.lstComboProducto)
                End If
            Next

            Dim lstProductoIds As List(Of Integer) = lstComboProducto.Select(Function(x) x.producto_id).Distinct.ToList
            Dim lstSucursalIds As New List(Of Integer)
            lstSucursalIds.Add(ClsVariablesSesion.Instancia.Sucursal.id)
            Dim lstPSS As New List(Of producto_stk)
            lstPCComponentes = producto_cantidad.FillListByProductoDepositoSucursalIds(lstProductoIds, Nothing, lstSucursalIds, ClsVariablesSesion.Instancia.getConn)

            For Each cp As combo_producto In lstComboProducto
                For Each dep As deposito In ClsEnumerados.Instancia.lst_DepositoSucursal
                    lstPSS.AddRange(producto_stk.FillListByParameters(True, "", "", "", "", "", ClsVariablesSesion.Instancia.Sucursal.id, dep.sector_id, dep.id, True, 0, "", False, False, Nothing, "",
                                                                      cp.producto_id, 0, Nothing, False, Nothing, False, Nothing, Date.MinValue, Date.MinValue, False, 0, False, 0D, Nothing, Nothing))
                Next
            Next

            ' Iterates a copy because the loop both adds and removes items of lstPCComponents; a
            ' component already present in lstPC is swapped for that row, so a quantity derived
            ' earlier in lstPC is the one used.
            For Each pcComp As producto_cantidad In lstPCComponentes.Select(Function(x) x).ToList
                Dim pcExistente As producto_cantidad = lstPC.Find(Function(x) x.producto_id = pcComp.producto_id And x.deposito_id = pcComp.deposito_id)
                If pcExistente IsNot Nothing Then
                    lstPCComponentes.Add(pcExistente)
                    lstPCComponentes.Remove(pcComp)
                End If
            Next
        End If

        ' Combos are computed only when automatic combo stock is on; otherwise their rows keep the
        ' quantity they had. A fraction is computed only when its parent's row for the same
        ' warehouse is in lstPC.
        For Each pc As producto_cantidad In lstPC
            If pc.Producto.v_EsCombo Then
                If cfg_Configuracion.Param_STOCK_DE_COMBOS_AUTOMATICO Then
                    Dim lstPCCombo As New List(Of producto_cantidad)
                    For Each cp As combo_producto In pc.Producto.Combo.lstComboProducto
                        Dim pcComponente As producto_cantidad = lstPCComponentes.Find(Function(x) x.producto_id = cp.producto_id And x.deposito_id = pc.deposito_id)
                        If pcComponente IsNot Nothing Then
                            lstPCCombo.Add(pcComponente)
                        End If
                    Next
                    pc.cantidad = CalcularCantidadMaximaDeCombosParaArmar(pc.Producto.Combo, pc.Deposito, lstPCCombo)
                End If
            ElseIf pc.Producto.padre_producto_id <> 0 Then
                Dim pcPadre As producto_cantidad = lstPC.Find(Function(x) x.producto_id = pc.Producto.padre_producto_id And x.deposito_id = pc.deposito_id)
                If pcPadre IsNot Nothing Then
                    ' Scales the parent quantity by the ratio of fraction units. Example: parent 3
                    ' with vUnidadDeFraccion 1000 and child unit 250 gives 3 × (1000 / 250) = 12.
                    pc.cantidad = pcPadre.cantidad * (pcPadre.Producto.vUnidadDeFraccion / pc.Producto.vUnidadDeFraccion)
                End If
            End If
        Next
    End Sub
#End Region

#Region "Funciones Especificas: Precios de Productos"

    Public Sub SendNewProductPrices()

    End Sub

    Public Sub SendProductPrice(erpO As producto)
        SendProductPrices(New List(Of producto) From {erpO}, "")
    End Sub

    ''' <summary>
    ''' Products not yet on the web (id_web &lt;= 0) are first sent in full through SendProduct,
    ''' including dependents and stock. Their id_web is read back into the price object. Then all
    ''' prices, new and existing, go together in one PUT through postPutProductPrices, so cUpdate
    ''' ends as the full list count or 0. cCreate counts products sent for creation, whether or not
    ''' that send succeeded.
    ''' </summary>
    Public Shared Function SendProductPrices(lstErpO As List(Of producto), ByRef strErrores As String) As String
        Dim lstWebCreate As New List(Of product_price)
        Dim lstWebUpdate As New List(Of product_price)

        Dim cCreate As Integer
        Dim cUpdate As Integer
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As producto In lstErpO
            ClsZalritix.EscribirLinea($"*** Enviar precio de producto: {erpO.cod_bar} - {erpO.descripcion}")
            Dim webO As New product_price
            webO.LoadFromProducto(erpO)

            If erpO.id_web <= 0 Then
                lstWebCreate.Add(webO)
                ClsZalritix.EscribirLinea($"---- Enviar a la web el nuevo producto.")
                cCreate += 1
                SendProduct(erpO, strErrores)
                webO.Id = erpO.id_web
            End If

            lstWebUpdate.Add(webO)
            ClsZalritix.EscribirLinea($"---- Finalizó el envío de precio del producto. Id Web = {erpO.id_web }")
        Next

        ' An empty input list makes no request and leaves cUpdate at 0.
        If lstWebUpdate.Any Then
            cUpdate += If(postPutProductPrices(lstWebUpdate, False, strErrores), lstWebUpdate.Count, 0)
        End If

        Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cCreate} y se modificaron {cUpdate} registros." & vbCrLf
    End Function

    ''' <summary>
    ''' Instance method: it checks and uses the Token of the object it is called on, not
    ''' Instance.Token. The name argument is not part of the request; any error returns the empty
    ''' list.
    ''' </summary>
    Public Function getProductPrices(name As String) As List(Of product_price)
        Dim res As New List(Of product_price)

        If Not Token.isValid Then
            Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Token.token_type, Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiProductPrices
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of List(Of product_price))(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    <Obsolete("Utilizar postPutProductPrice")>
    Private Shared Function putProductPrices(lstO As List(Of product_price))
        putWithData(lstO, vUrlApiProductPrices)
    End Function

    ''' <summary>
    ''' Sends a single price; when RequiredFields fails nothing is sent, False is returned and,
    ''' unlike the other helpers, no message is added.
    ''' </summary>
    Private Shared Function postPutProductPrice(o As product_price, post As Boolean, ByRef strErrores As String) As Boolean
        Dim res As Boolean
        Dim lstCampos As String = ""

        ClsZalritix.EscribirLinea("--- Verificando datos obligatorios.")
        If o.RequiredFields(lstCampos) Then
            ClsZalritix.EscribirLinea("---- Enviando precio del producto.")
            If post Then
                res = PostWithFiles(o, vUrlApiProductPrices)
                ClsZalritix.EscribirLinea("---- Se creó el precio del producto.")
            Else
                res = PutWithFiles(o, vUrlApiProductPrices)
                If res Then
                    ClsZalritix.EscribirLinea("---- Se actualizó el precio del producto.")
                End If
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudo enviar el precio del producto."
            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' Sends the whole list in one request: the first item is the carrier, and its lstProductPrices
    ''' is set to the full list, so how the batch is serialized is up to product_price. With PUT the
    ''' path gets the first item's Id only when EnviaIdEnPut is set. An empty list sends nothing and
    ''' returns False.
    ''' </summary>
    Private Shared Function postPutProductPrices(lstO As List(Of product_price), post As Boolean, ByRef strErrores As String) As Boolean
        Dim res As Boolean
        Dim lstCampos As String = ""

        ClsZalritix.EscribirLinea("--- Verificando datos obligatorios.")
        ClsZalritix.EscribirLinea($"---- Enviando precios de {lstO.Count} productos.")

        If lstO.Any Then
            Dim Master As product_price = lstO.First
            Master.lstProductPrices = lstO

            If post Then
                res = PostWithFiles(Master, vUrlApiProductPrices)
                ClsZalritix.EscribirLinea("---- Se creó el precio del producto.")
            Else
                res = PutWithFiles(Master, vUrlApiProductPrices)
                If res Then
                    ClsZalritix.EscribirLinea("---- Se actualizó el precio del producto.")
                End If
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudo enviar el precio del producto."
            End If
        End If

        Return res
    End Function

#End Region

#Region "Funciones Especificas: Grupo de Propiedades de Productos"

    ''' <summary>
    ''' Reads all attribute groups; any error returns an empty list.
    ''' </summary>
    Public Shared Function getProductAttributeGroups() As List(Of product_attribute_group)
        Dim res As New List(Of product_attribute_group)

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiProductAttributeGroups
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of List(Of product_attribute_group))(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    Public Shared Sub SendNewProductAttributesGroups()
        Dim lstErpTodos As List(Of propiedad) = ClsEnumerados.Instancia.lst_PropiedadActivas
        ' A propiedad belongs to a group only when its nombre contains
        ' product_attribute_group.Separador; the summary returned by SendProductAttributeGroups is
        ' not shown.
        Dim lstErpResultado As List(Of propiedad) = lstErpTodos.Where(Function(p) p.nombre.Contains(product_attribute_group.Separador)).ToList

        Dim strErrores As String = ""
        SendProductAttributeGroups(lstErpResultado, strErrores)
    End Sub

    Public Shared Function SendProductAttributeGroup(erpO As propiedad, ByRef strErrores As String) As String
        If strErrores Is Nothing Then strErrores = ""
        Return SendProductAttributeGroups(New List(Of propiedad) From {erpO}, strErrores)
    End Function

    Public Shared Function SendProductAttributeGroups(lstErpO As List(Of propiedad), ByRef strErrores As String) As String
        Dim lstWebCreate As New List(Of product_attribute_group)
        Dim lstWebUpdate As New List(Of product_attribute_group)

        Dim cCreate As Integer
        Dim cUpdate As Integer
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As propiedad In lstErpO
            ClsZalritix.EscribirLinea($"*** Enviar datos de grupo de propiedades: {product_attribute_group.getName(erpO)}")
            Dim webO As New product_attribute_group
            webO.LoadFromErpObject(erpO)
            ' Groups route on vGrupoIdWebAdic, not vIdWebAdic, so one propiedad carries two web
            ' ids: one for the group named in it and one for itself as an attribute.
            If erpO.vGrupoIdWebAdic > 0 Then
                lstWebUpdate.Add(webO)
                ClsZalritix.EscribirLinea($"---- Enviar a la web las modificaciones del grupo de propiedades.")
                cUpdate += If(postPutProductAttributeGroup(webO, False, strErrores), 1, 0)
            Else
                lstWebCreate.Add(webO)
                ClsZalritix.EscribirLinea($"---- Enviar a la web el nuevo grupo de propiedades.")
                cCreate += If(postPutProductAttributeGroup(webO, True, strErrores), 1, 0)
            End If
            ClsZalritix.EscribirLinea($"---- Finalizó el envío de datos del grupo de propiedades. Id Web = {erpO.vGrupoIdWebAdic }")
        Next

        Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cCreate} y se modificaron {cUpdate} registros." & vbCrLf
    End Function

    ''' <summary>
    ''' The group is sent without sending anything first; postPutProductAttribute calls this path
    ''' when an attribute needs its group.
    ''' </summary>
    Private Shared Function postPutProductAttributeGroup(o As product_attribute_group, post As Boolean, ByRef strErrores As String) As Boolean
        Dim res As Boolean
        Dim lstCampos As String = ""

        ClsZalritix.EscribirLinea("--- Verificando datos obligatorios.")
        If o.RequiredFields(lstCampos) Then
            ClsZalritix.EscribirLinea("---- Enviando grupo de atributos.")
            If post Then
                res = PostWithFiles(o, vUrlApiProductAttributeGroups)
                ClsZalritix.EscribirLinea("---- Se creó el grupo de atributos.")
            Else
                res = PutWithFiles(o, vUrlApiProductAttributeGroups)
                If res Then
                    ClsZalritix.EscribirLinea("---- Se modificó el grupo de atributos.")
                End If
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos del grupo de atributos."
            End If
        Else
            ClsZalritix.EscribirLinea($"---- {o.vErpObjectText} no posee los campos obligatorios: {lstCampos}.")
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg
            End If
        End If

        Return res
    End Function

#End Region

#Region "Funciones Especificas: Productos Propiedades"

    Public Shared Sub SendNewProductAttributes()
        Dim lstErpTodos As List(Of propiedad) = ClsEnumerados.Instancia.lst_PropiedadActivas
        ' Uses the same Separador filter as the group export, so only grouped properties are sent
        ' as attributes here.
        Dim lstErpResultado As List(Of propiedad) = lstErpTodos.Where(Function(p) p.nombre.Contains(product_attribute_group.Separador)).ToList

        Dim strErrores As String = ""
        SendProductAttributes(lstErpResultado, strErrores)
    End Sub

    Public Shared Function SendProductAttribute(erpO As propiedad, ByRef strErrores As String) As String
        If strErrores Is Nothing Then strErrores = ""
        Return SendProductAttributes(New List(Of propiedad) From {erpO}, strErrores)
    End Function

    Public Shared Function SendProductAttributes(lstErpO As List(Of propiedad), ByRef strErrores As String) As String
        Dim lstWebCreate As New List(Of product_attribute)
        Dim lstWebUpdate As New List(Of product_attribute)

        Dim cCreate As Integer
        Dim cUpdate As Integer
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As propiedad In lstErpO
            ClsZalritix.EscribirLinea($"*** Enviar datos de grupo de propiedades: {erpO.nombre}")
            Dim webO As New product_attribute
            webO.LoadFromErpObject(erpO)
            ' Attributes route on vIdWebAdic, while the group above uses vGrupoIdWebAdic of the
            ' same propiedad.
            If erpO.vIdWebAdic > 0 Then
                lstWebUpdate.Add(webO)
                ClsZalritix.EscribirLinea($"---- Enviar a la web las modificaciones del grupo de propiedades.")
                cUpdate += If(postPutProductAttribute(webO, False, strErrores), 1, 0)
            Else
                lstWebCreate.Add(webO)
                ClsZalritix.EscribirLinea($"---- Enviar a la web el nuevo grupo de propiedades.")
                cCreate += If(postPutProductAttribute(webO, True, strErrores), 1, 0)
            End If
            ClsZalritix.EscribirLinea($"---- Finalizó el envío de datos del grupo de propiedades. Id Web = {erpO.vGrupoIdWebAdic }")
        Next

        Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cCreate} y se modificaron {cUpdate} registros." & vbCrLf
    End Function

    Private Shared Function postPutProductAttribute(o As product_attribute, post As Boolean, ByRef strErrores As String) As Boolean
        Dim res As Boolean
        Dim lstCampos As String = ""

        ClsZalritix.EscribirLinea("--- Verificando datos obligatorios.")
        If o.RequiredFields(lstCampos) Then
            ' An attribute without groupId whose propiedad names a group sends that group first,
            ' then copies the group's web id read after the send. The group name comes from
            ' product_attribute_group.getName.
            If (o.groupId Is Nothing OrElse o.groupId = 0) AndAlso Not String.IsNullOrEmpty(product_attribute_group.getName(o.Propiedad)) Then
                o.Propiedad.Refresh()
                SendProductAttributeGroup(o.Propiedad, strErrores)
                o.groupId = o.Propiedad.vGrupoIdWebAdic
                ClsZalritix.EscribirLinea($"--- Se envió el grupo de propiedades {product_attribute_group.getName(o.Propiedad)}")
            End If

            ClsZalritix.EscribirLinea("---- Enviando propiedad.")
            If post Then
                res = PostWithFiles(o, vUrlApiProductAttribute)
                ClsZalritix.EscribirLinea("---- Se creó la propiedad.")
            Else
                res = PutWithFiles(o, vUrlApiProductAttribute)
                If res Then
                    ClsZalritix.EscribirLinea("---- Se modificó la propiedad.")
                End If
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos de la propiedad: {o.name}."
            End If
        Else
            ClsZalritix.EscribirLinea($"---- {o.vErpObjectText} no posee los campos obligatorios: {lstCampos}.")
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg
            End If
        End If

        Return res
    End Function

    Public Shared Function getProductAttributes() As List(Of product_attribute)
        Dim res As New List(Of product_attribute)

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiProductAttribute
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of List(Of product_attribute))(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

#End Region

#Region "Funciones Especificas: Productos Opciones"
    Public Shared Sub SendNewOptions()
        Throw New NotImplementedException("Por ahora no implementado.")
    End Sub

    Public Shared Function SendProductOption(erpO As propiedad_valor, ByRef strErrores As String) As String
        Return SendProductOptions(New List(Of propiedad_valor) From {erpO}, strErrores)
    End Function

    ''' <summary>
    ''' Same create-or-update routing as the other entities; postPutProduct calls it through
    ''' SendProductOption for each option value before sending the product.
    ''' </summary>
    Public Shared Function SendProductOptions(lstErpO As List(Of propiedad_valor), ByRef strErrores As String) As String
        Dim lstWebCreate As New List(Of product_option)
        Dim lstWebUpdate As New List(Of product_option)

        Dim cCreate As Integer
        Dim cUpdate As Integer
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As propiedad_valor In lstErpO
            Dim webO As New product_option
            webO.LoadFromErpObject(erpO)
            If erpO.vIdWebAdic > 0 Then
                lstWebUpdate.Add(webO)
                cUpdate += If(postPutProductOption(webO, False, strErrores), 1, 0)
            Else
                lstWebCreate.Add(webO)
                cCreate += If(postPutProductOption(webO, True, strErrores), 1, 0)
            End If
        Next

        Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cCreate} y se modificaron {cUpdate} registros." & vbCrLf
    End Function

    ''' <summary>
    ''' Shows a MessageBox with the exception text on failure and returns the empty list.
    ''' </summary>
    Private Shared Function getProductOptions() As List(Of product_option)
        Dim res As New List(Of product_option)

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiProductOptions
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of List(Of product_option))(result)
            End If

        Catch ex As Exception
            MessageBox.Show("Ha ocurrido un error. " & vbCrLf & ex.Message)
        End Try

        Return res
    End Function

    Private Shared Function getProductOption(id As Integer) As product_option
        Dim res As New product_option

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiProductOptions & $"/{id}"
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of product_option)(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    Private Shared Function postPutProductOption(o As product_option, post As Boolean, ByRef strErrores As String)
        Dim res As Boolean
        Dim lstCampos As String = ""

        If o.RequiredFields(lstCampos) Then
            If post Then
                res = PostWithFiles(o, vUrlApiProductOptions)
            Else
                res = PutWithFiles(o, vUrlApiProductOptions)
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos de las opciones del producto."
            End If
        Else
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg
            End If
        End If

        Return res
    End Function

#End Region

#Region "Funciones Especificas: Provincias"
    ''' <summary>
    ''' Sends every province in the enumerated list without a filter; a province may also create its
    ''' country first.
    ''' </summary>
    Public Shared Sub SendNewStateOrProvinces()
        Dim lstErpTodas As List(Of provincia) = ClsEnumerados.Instancia.Provincias

        Dim strErrores As String = ""
        MessageBox.Show(SendStateOrProvinces(lstErpTodas, strErrores), "Proceso finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Function SendStateOrProvince(erpO As provincia, ByRef strErrores As String) As String
        Return SendStateOrProvinces(New List(Of provincia) From {erpO}, strErrores)
    End Function

    ''' <summary>
    ''' Routes each province on a positive vIdWebAdic; postPutDistrict reaches this method through
    ''' SendStateOrProvince when a district's province is missing.
    ''' </summary>
    Public Shared Function SendStateOrProvinces(lstErpO As List(Of provincia), ByRef strErrores As String) As String
        Dim lstWebCreate As New List(Of StateOrProvince)
        Dim lstWebUpdate As New List(Of StateOrProvince)

        Dim cCreate As Integer
        Dim cUpdate As Integer
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As provincia In lstErpO
            Dim webO As New StateOrProvince
            webO.LoadFromErpObject(erpO)
            If erpO.vIdWebAdic > 0 Then
                lstWebUpdate.Add(webO)
                cUpdate += If(postPutStateOrProvince(webO, False, strErrores), 1, 0)
            Else
                lstWebCreate.Add(webO)
                cCreate += If(postPutStateOrProvince(webO, True, strErrores), 1, 0)
            End If
        Next

        Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cCreate} de {lstWebCreate.Count} registros, y se modificaron {cUpdate} de {lstWebUpdate.Count} registros." & vbCrLf
    End Function
    Private Shared Function getStateOrProvinces() As List(Of StateOrProvince)
        Dim res As New List(Of StateOrProvince)

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiStateOrProvinces
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of List(Of StateOrProvince))(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    Private Shared Function getStateOrProvince(id As Integer) As StateOrProvince
        Dim res As New StateOrProvince

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiStateOrProvinces & String.Format("/{0}", id)
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of StateOrProvince)(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    Private Shared Function postPutStateOrProvince(o As StateOrProvince, post As Boolean, ByRef strErrores As String)
        Dim res As Boolean
        Dim lstCampos As String = ""

        If o.RequiredFields(lstCampos) Then
            'Crear el País si  no existe.
            If String.IsNullOrWhiteSpace(o.CountryId) Then
                ' A blank CountryId (tested as text) with a positive pais_id sends the country
                ' first, then copies its web id read after that send, so the province is created
                ' under it.
                If o.Provincia.pais_id > 0 Then
                    o.Provincia.Pais.Refresh()
                    SendCountry(o.Provincia.Pais, strErrores)
                    o.CountryId = o.Provincia.Pais.vIdWebAdic
                End If
            End If

            'Crear la Provincia
            If post Then
                res = PostWithFiles(o, vUrlApiStateOrProvinces)
            Else
                res = PutWithFiles(o, vUrlApiStateOrProvinces)
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos de la provincia."
            End If
        Else
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg
            End If
        End If

        Return res
    End Function

#End Region

#Region "Funciones Especificas: Stock"
    ''' <summary>
    ''' Finds each product with stock in any sales-type warehouse and runs SendProducts on them, so
    ''' stock reaches the web through postPutProduct's stock step, alongside a full product send.
    ''' Web flags on the warehouses are checked there, not here. Runs behind the same progress loop
    ''' and writes to the same ErroresExpProductos.txt as SendNewProducts.
    ''' </summary>
    Public Shared Sub SendAllStock()
        Dim frmB As Form = FuncUtiles.CargarBarraDeProgreso("Enviando datos...")
        Dim Task1 As System.Threading.Tasks.Task
        Dim strRespuesta As String
        Task1 = New System.Threading.Tasks.Task(
            Sub()
                Dim strErrores As String = ""
                ClsZalritix.EscribirLinea("")
                ClsZalritix.EscribirLinea("Buscando todos los depositos de tipo VENTA...")
                ' All sales-type warehouses are used here, flagged for web or not; postPutProduct
                ' keeps only the web-flagged ones.
                Dim lstDepositos As List(Of deposito) = ClsEnumerados.Instancia.lst_Deposito.FindAll(Function(x) x.Sector.vEsTipoVenta)

                ClsZalritix.EscribirLinea($"Se encontraron {lstDepositos.Count} depositos.")

                Dim lstDepositosId As List(Of Integer) = lstDepositos.Select(Function(x) x.id).ToList
                ClsZalritix.EscribirLinea($"Buscando el stock para los depositos...")
                Dim lstStock As List(Of producto_cantidad) = producto_cantidad.FillListByDepositoIds(lstDepositosId, ClsVariablesSesion.Instancia.getConn)

                ' Groups stock rows by product and keeps the first row's Producto, so each product
                ' appears once. Example: rows (p1,d1), (p1,d2), (p2,d1) give [p1, p2].
                Dim lstProductosAExportar As List(Of producto) = lstStock.GroupBy(Function(pc) pc.producto_id, Function(producto_id, c) New With {.producto_id = producto_id, .Group = c}).Select(Function(x) x.Group.First.Producto).ToList

                ClsZalritix.EscribirLinea("")
                ClsZalritix.EscribirLinea($"Enviando stock de {lstProductosAExportar.Count} productos...")
                ClsZalritix.EscribirLinea("")
                ' Errors from every product are gathered in one string and appended to the
                ' returned summary below.
                strRespuesta = SendProducts(lstProductosAExportar, strErrores)

                If strErrores.Length > 0 Then
                    strRespuesta += vbCrLf & strErrores
                End If
            End Sub
        )
        Task1.Start()

        While Not Task1.Status = System.Threading.Tasks.TaskStatus.RanToCompletion
            Application.DoEvents()
            If Task1.IsFaulted Then
                FuncUtiles.CerrarBarraDeProgreso(frmB)
                Throw Task1.Exception
            End If
        End While

        FuncUtiles.CerrarBarraDeProgreso(frmB)
        ClsZalritix.EscribirLinea("Proceso finalizado.")
        FuncUtiles.CrearArchivoTxt("Se ha creado un archivo con los errores.", strRespuesta, "ErroresExpProductos.txt")
    End Sub

    Public Shared Function SendStock(erpO As npProductoExistencia, ByRef strErrores As String) As String
        Return SendStocks(New List(Of npProductoExistencia) From {erpO}, strErrores)
    End Function

    ''' <summary>
    ''' Sends an adjustment, not an absolute quantity: ERP quantity minus the branch reserve minus
    ''' the web's current quantity. Example: ERP 10, reserve 2, web 5 gives 3; web 12 gives -5.
    ''' Products whose id_web is 0 are skipped with a log line, since a nonzero Integer counts as
    ''' True in these conditions.
    ''' </summary>
    Public Shared Function SendStocks(lstErpO As List(Of npProductoExistencia), ByRef strErrores As String) As String
        Dim lstWebUpdate As New List(Of stock)

        Dim cUpdate As Integer
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As npProductoExistencia In lstErpO
            ClsZalritix.EscribirLinea($"---- Enviar Stock de: Depósito: {erpO.Deposito.nombre} | Producto Código: {erpO.Producto.cod_bar} - {erpO.Producto.descripcion}")
            erpO.Producto.Refresh()
            ' A warehouse with no web id yet is sent first, so that the stock read from the web and
            ' the adjustment below both go to its web id.
            If erpO.Producto.id_web AndAlso erpO.deposito_id > 0 AndAlso erpO.Deposito.vIdWebAdic = 0 Then
                erpO.Deposito.Refresh()
                SendWarehouse(erpO.Deposito, strErrores)
                ClsZalritix.EscribirLinea($"---- Se envió el depósito {erpO.Deposito.nombre}.")
            End If
            Dim webO As New stock
            webO.LoadFromErpObject(erpO)

            If erpO.Producto.id_web Then
                ' getStock returns a new empty stock when nothing matches, and the adjustment is
                ' then computed against that object's default quantity. A failed read sends none.
                Dim stockWeb As stock = getStock(erpO.Deposito.vIdWebAdic, erpO.Producto.id_web)
                If stockWeb Is Nothing Then
                    strErrores &= $"No se pudo leer el stock de la Web del producto: {erpO.Producto.descripcion}."
                    Continue For
                End If

                ' The reserve comes from the product's producto_sucursal row for the warehouse's
                ' branch; without such a row it is 0.
                Dim PS As producto_sucursal = erpO.Producto.lstProductoSucursal.Find(Function(x) x.sucursal_id = erpO.Deposito.Sector.sucursal_id)
                Dim ReservaProductoSucParaSincro As Decimal = 0
                If PS IsNot Nothing Then ReservaProductoSucParaSincro = PS.stock_reserva

                Dim StockDesdeERP As Decimal = erpO.cantidad - ReservaProductoSucParaSincro
                ' The Decimal difference is converted to Integer on assignment, rounding to the
                ' nearest whole number with halves to even, e.g. 2.5 gives 2 and 3.5 gives 4.
                Dim AjsutarConElWeb As Integer = StockDesdeERP - stockWeb.quantity

                webO.adjustedQuantity = AjsutarConElWeb

                ClsZalritix.EscribirLinea($"---- Vincular en la Web el producto con el depósito.")
                ' The product is linked to the warehouse through add-products before every
                ' adjustment; the result of that link is not checked.
                SendWarehouseProduct(erpO, strErrores)

                ClsZalritix.EscribirLinea($"---- Stock en la Web: {stockWeb.quantity} | Stock en el ERP: {erpO.cantidad} | Reserva: {ReservaProductoSucParaSincro} | Ajuste a enviar: {webO.adjustedQuantity}")
                lstWebUpdate.Add(webO)
                cUpdate += If(postPutStock(webO, False, strErrores), 1, 0)
                ClsZalritix.EscribirLinea($"---- Se envió el ajuste de stock.")
            Else
                ClsZalritix.EscribirLinea($"---- No se puede enviar el stock porque el producto no existe en la Web.")
            End If
        Next

        Return $"Se procesaron {lstErpO.Count} registros. Se actualizaron {cUpdate} registros." & vbCrLf
    End Function

    ''' <summary>
    ''' Sends the warehouse first when it has no web id yet, then the stock. Called with post False
    ''' from SendStocks, so PostPutWithFiles sends a PUT with '?warehouseId=&lt;Id&gt;' on the stock
    ''' path.
    ''' </summary>
    Private Shared Function postPutStock(o As stock, post As Boolean, ByRef strErrores As String)
        Dim res As Boolean
        Dim lstCampos As String = ""

        If o.RequiredFields(lstCampos) Then
            'Crear el depósito del producto si no existe.
            Dim PE As npProductoExistencia = o.ProductoExistencia
            ' A line with no warehouse (deposito_id 0) skips this step and is sent as is.
            If PE.deposito_id > 0 Then
                If PE.Deposito.vIdWebAdic = 0 Then
                    PE.Deposito.Refresh()
                    SendWarehouse(PE.Deposito, strErrores)
                    ClsZalritix.EscribirLinea($"---- Se envió el depósito {PE.Deposito.nombre}.")
                End If
            End If
            PE = Nothing

            If post Then
                res = PostWithFiles(o, vUrlApiStock)
            Else
                res = PutWithFiles(o, vUrlApiStock)
            End If
            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos del stock."
            End If
        Else
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg
            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' GETs '&lt;stock path&gt;/stock' with warehouseId and productId, which RestSharp puts in the
    ''' query string for a GET. A non-200 status or an exception returns Nothing, which SendStocks
    ''' reports and skips. A 200 with data returns the first item of the parsed list.
    ''' </summary>
    Private Shared Function getStock(warehouseId As Integer, productId As Integer) As stock
        Dim lstRes As New List(Of stock)

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New RestClient(vPrefijoUrl)
        client.AddDefaultHeader("Authorization", String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token))

        Dim url As String = vUrlApiStock & "/stock"

        Dim request As New RestRequest(url, Method.GET)

        request.AddParameter("warehouseId", warehouseId)
        request.AddParameter("productId", productId)

        Try
            Dim response = client.Execute(request)

            If response.StatusCode = HttpStatusCode.OK Then
                lstRes = JsonConvert.DeserializeObject(Of List(Of stock))(response.Content)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try

        ' An empty array or a null parse ends here with a new stock object.
        If lstRes IsNot Nothing AndAlso lstRes.Any Then
            Return lstRes.First
        Else
            Return New stock
        End If
    End Function

#End Region

#Region "Funciones Especificas: Clientes Web"
    Public Shared Sub SendNewUsers()
        Dim lstErpTodas As List(Of usuario) = ClsEnumerados.Instancia.lst_Usuario
        ' Only users whose sistema is exactly "VENTA ONLINE" and who are active are sent.
        Dim lstErpResultado As List(Of usuario) = lstErpTodas.FindAll(Function(x) x.sistema = "VENTA ONLINE" AndAlso x.activo)

        Dim strErrores As String = ""
        MessageBox.Show(SendUsers(lstErpResultado, True, strErrores), "Proceso finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Function SendUser(erpO As usuario, ByRef strErrores As String) As String
        Return SendUsers(New List(Of usuario) From {erpO}, False, strErrores)
    End Function

    ''' <summary>
    ''' Same create-or-update routing as the other entities, on a positive vIdWebAdic.
    ''' </summary>
    Public Shared Function SendUsers(lstErpO As List(Of usuario), removeOthersInWeb As Boolean, ByRef strErrores As String) As String
        Dim lstWebCreate As New List(Of User)
        Dim lstWebUpdate As New List(Of User)

        Dim cCreate As Integer
        Dim cUpdate As Integer
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As usuario In lstErpO
            Dim webO As New User
            webO.LoadFromErpObject(erpO)
            If erpO.vIdWebAdic > 0 Then
                lstWebUpdate.Add(webO)
                cUpdate += If(postPutUser(webO, False, strErrores), 1, 0)
            Else
                lstWebCreate.Add(webO)
                cCreate += If(postPutUser(webO, True, strErrores), 1, 0)
            End If
        Next

        Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cCreate} de {lstWebCreate.Count} registros, y se modificaron {cUpdate} de {lstWebUpdate.Count} registros." & vbCrLf
    End Function

    Public Shared Function getUsers(fechaDesde As Date) As List(Of User)
        Dim res As New List(Of User)

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            ' The date goes in as '/fecha?fecha=' with the culture's short date pattern and '-' in
            ' place of '/', so the text sent depends on the machine's regional settings.
            Dim uri As String = vPrefijoUrl & vUrlApiUsers & String.Format("/fecha?fecha={0}",
                                                                                fechaDesde.ToShortDateString.Replace("/", "-"))
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of List(Of User))(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    Public Shared Function getUser(id As Integer) As User
        Dim res As New User

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiUsers & String.Format("/{0}", id)
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of User)(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    ''' <summary>
    ''' Users have no parent record to send first; each is checked and sent as is.
    ''' </summary>
    Private Shared Function postPutUser(o As User, post As Boolean, ByRef strErrores As String)
        Dim res As Boolean
        Dim lstCampos As String = ""

        If o.RequiredFields(lstCampos) Then
            If post Then
                res = PostWithFiles(o, vUrlApiUsers)
            Else
                res = PutWithFiles(o, vUrlApiUsers)
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos del usuario."
            End If
        Else
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg
            End If
        End If

        Return res
    End Function

#End Region

#Region "Funciones Especificas: Depositos"
    Public Sub SendNewWarehouses()
        Dim lstTodos As List(Of deposito) = ClsEnumerados.Instancia.lst_Deposito
        ' Only warehouses of a sales-type sector that are also flagged for web are sent. This is
        ' an instance method, unlike the other SendNew... methods.
        Dim lstResultado As List(Of deposito) = lstTodos.FindAll(Function(x) x.Sector.vEsTipoVenta And x.vEsWebAdic)

        Dim strErrores As String = ""
        MessageBox.Show(SendWarehouses(lstResultado, strErrores), "Proceso finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Function SendWarehouse(erpO As deposito, ByRef strErrores As String) As String
        Return SendWarehouses(New List(Of deposito) From {erpO}, strErrores)
    End Function

    Public Shared Function SendWarehouses(lstErpO As List(Of deposito), ByRef strErrores As String) As String
        Dim lstWebCreate As New List(Of warehouse)
        Dim lstWebUpdate As New List(Of warehouse)

        Dim cCreate As Integer
        Dim cUpdate As Integer
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As deposito In lstErpO
            Dim webO As New warehouse
            webO.LoadFromErpObject(erpO)
            If erpO.vIdWebAdic > 0 Then
                lstWebUpdate.Add(webO)
                cUpdate += If(postPutWarehouse(webO, False, strErrores), 1, 0)
            Else
                lstWebCreate.Add(webO)
                cCreate += If(postPutWarehouse(webO, True, strErrores), 1, 0)
            End If
        Next

        Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cCreate} y se modificaron {cUpdate} registros." & vbCrLf
    End Function

    Public Shared Function getWarehouses() As List(Of warehouse)
        Dim res As New List(Of warehouse)

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiWarehouses
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of List(Of warehouse))(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    ''' <summary>
    ''' A warehouse with districtId 0 whose branch has a localidad sends that district first, which
    ''' can also send its province and country. Then the whole web object is rebuilt from the
    ''' deposito with LoadFromErpObject, so districtId and every other field are read again before
    ''' the warehouse send.
    ''' </summary>
    Private Shared Function postPutWarehouse(o As warehouse, post As Boolean, ByRef strErrores As String)
        Dim res As Boolean
        Dim lstCampos As String = ""

        If o.RequiredFields(lstCampos) Then
            'Crear la localidad si no existe.
            If o.districtId = 0 AndAlso o.Deposito.Sector.Sucursal.localidad_id > 0 Then
                o.Deposito.Sector.Sucursal.Localidad.Refresh()

                SendDistrict(o.Deposito.Sector.Sucursal.Localidad, strErrores)
                ' Rebuilding from the deposito, rather than setting districtId alone, reloads
                ' every field; anything set on o before this point is replaced.
                o.LoadFromErpObject(o.Deposito)
            End If

            If post Then
                res = PostWithFiles(o, vUrlApiWarehouses)
            Else
                res = PutWithFiles(o, vUrlApiWarehouses)
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos del depósito."
            End If
        Else
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg
            End If
        End If

        Return res
    End Function

    Private Shared Function getWarehouse(id As Integer) As warehouse
        Dim res As New warehouse

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiWarehouses & String.Format("/{0}", id)
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of warehouse)(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function
#End Region

#Region "Depósitos: Relación con Productos"
    Public Shared Function SendWarehouseProduct(pc As npProductoExistencia, ByRef strErrores As String) As Boolean
        Return SendWharehouseProducts(pc.Deposito, New List(Of producto) From {pc.Producto}, strErrores)
    End Function

    ''' <summary>
    ''' POSTs a JSON body listing the products to '&lt;warehouses path&gt;/&lt;web
    ''' id&gt;/add-products'. The web id is taken from the deposito as it stands, so the warehouse
    ''' must already be on the web for the path to name it.
    ''' </summary>
    Public Shared Function SendWharehouseProducts(d As deposito, lstP As List(Of producto), ByRef strErrores As String) As Boolean
        Dim url As String = $"{vUrlApiWarehouses}/{d.vIdWebAdic}/add-products"

        Dim w As New WarehouseProduct(d) With {.lstProductos = lstP}

        w.setSendBody(True)

        Return PostWithFiles(w, url)
    End Function

    ''' <summary>
    ''' Calls the add-all-products endpoint for every sales-type warehouse, flagged for web or not;
    ''' individual results are not collected.
    ''' </summary>
    Public Shared Function SendAllWarehouseProducts(ByRef strErrores As String)
        Dim lstTodos As List(Of deposito) = ClsEnumerados.Instancia.lst_Deposito
        Dim lstResultado As List(Of deposito) = lstTodos.FindAll(Function(x) x.Sector.vEsTipoVenta)

        For Each d As deposito In lstResultado
            SendStockAllProducts(d, strErrores)
        Next
    End Function

    ''' <summary>
    ''' Same path shape as add-products but with no body, since SendBody is turned off before the
    ''' POST.
    ''' </summary>
    Private Shared Function SendStockAllProducts(d As deposito, ByRef strErrores As String)
        Dim url As String = $"{vUrlApiWarehouses}/{d.vIdWebAdic}/add-all-products"
        Dim w As New WarehouseProduct(d)

        w.setSendBody(False)

        Return PostWithFiles(w, url)
    End Function

#End Region

#Region "Pedidos Web: Tordatias"
    ''' <summary>
    ''' Looks up the points by order id through the orderId query value. A failure returns the new
    ''' empty tordatias made above.
    ''' </summary>
    Public Shared Function getTordatiasOrderId(id As Integer) As tordatias
        Dim res As New tordatias

        If Not Instance.Token.isValid Then
            Instance.Token.Refresh()
        End If

        Dim client As New WebClient
        client.Headers(HttpRequestHeader.Authorization) = String.Format("{0} {1}", Instance.Token.token_type, Instance.Token.access_token)
        client.Encoding = Encoding.UTF8

        Try
            Dim uri As String = vPrefijoUrl & vUrlApiTordatiasUserOrderId & String.Format("?orderId={0}", id)
            Dim result = client.DownloadString(uri)

            If result IsNot Nothing Then
                res = JsonConvert.DeserializeObject(Of tordatias)(result)
            End If

        Catch ex As Exception

        End Try

        Return res
    End Function

    Public Shared Function SendTordatiaUser(erpO As tordatias, ByRef strErrores As String) As String
        Return SendTordatiasUser(New List(Of tordatias) From {erpO}, False, strErrores)
    End Function

    Public Shared Function SendTordatiasUser(lstErpO As List(Of tordatias), removeOthersInWeb As Boolean, ByRef strErrores As String) As String
        Dim lstWebCreate As New List(Of tordatias)
        Dim lstWebUpdate As New List(Of tordatias)

        Dim cCreate As Integer
        Dim cUpdate As Integer
        If strErrores Is Nothing Then strErrores = ""

        For Each erpO As tordatias In lstErpO
            Dim webO As New tordatias
            ' webO is the same instance as erpO; the new tordatias made on the line above is
            ' discarded. Every item is POSTed, so cUpdate and lstWebUpdate stay at 0.
            webO = erpO
            lstWebCreate.Add(webO)
            cCreate += If(postPutTordatiasUser(webO, True, strErrores), 1, 0)
        Next

        Return $"Se procesaron {lstErpO.Count} registros. Se crearon {cCreate} de {lstWebCreate.Count} registros, y se modificaron {cUpdate} de {lstWebUpdate.Count} registros." & vbCrLf
    End Function

    ''' <summary>
    ''' Both verbs send with the same OPCIONES mode; only the HTTP method differs, and a PUT adds
    ''' '/&lt;Id&gt;' to the path only when EnviaIdEnPut is set.
    ''' </summary>
    Private Shared Function postPutTordatiasUser(o As tordatias, post As Boolean, ByRef strErrores As String)
        Dim res As Boolean
        Dim lstCampos As String = ""

        If o.RequiredFields(lstCampos) Then
            If post Then
                ' SetModoEspecial is Shared on tordatias, so the mode is set just for this call
                ' and cleared right after.
                tordatias.SetModoEspecial("OPCIONES")
                res = PostWithFiles(o, vUrlApiTordatiasUser)
                tordatias.SetModoEspecial("")
            Else
                tordatias.SetModoEspecial("OPCIONES")
                res = PutWithFiles(o, vUrlApiTordatiasUser)
                tordatias.SetModoEspecial("")
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos de los tordatias del cliente."
            End If
        Else
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg
            End If
        End If

        Return res
    End Function
#End Region

#Region "Funciones Especificas: Send Email Products"
    ''' <summary>
    ''' Always sends by POST through postSendEmailProducts; with no As clause the result is Object
    ''' holding a Boolean.
    ''' </summary>
    Public Shared Function sendEmailProducts(o As ent_zalritix.sendEmailProducts, ByRef strErrores As String)
        Return postSendEmailProducts(o, True, strErrores)
    End Function

    Private Shared Function postSendEmailProducts(o As ent_zalritix.sendEmailProducts, post As Boolean, ByRef strErrores As String)
        Dim res As Boolean
        Dim lstCampos As String = ""

        If o.RequiredFields(lstCampos) Then
            If post Then
                res = PostWithFiles(o, vUrlApiSendEmailProducts)
            Else
                res = PutWithFiles(o, vUrlApiSendEmailProducts)
            End If

            If Not res Then
                strErrores = strErrores & $"No se pudieron enviar los datos de la marca: {o.emailSubject}."
            End If
        Else
            Dim msg As String = $"{o.vErpObjectText} no posee los campos obligatorios: {lstCampos}"
            If Not strErrores.Contains(msg) Then
                strErrores = strErrores & msg
            End If
        End If

        Return res
    End Function

#End Region

End Class
End Namespace
