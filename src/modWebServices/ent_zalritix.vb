' Maps ERP entities to the shapes an online store's web API expects, with one wrapper class per
' entity kind, all nested in ent_zalritix and most implementing IWebObject. A send starts with
' LoadFromErpObject, which keeps the ERP entity and copies or derives the web fields.
' RequiredFields then checks those fields and builds an error line, and LoadParameters or
' GetWebObject gives the payload, chosen by the SendParameters and SendBody flags. After the store
' returns an id, UpdateIdWeb writes it back onto the kept entity and saves it with the session's
' connection and transaction, so it must follow LoadFromErpObject on the same instance. product
' and tordatias each read a Shared mode string that switches every instance of that class between
' parameter and body sends at once.
Imports modEntities
Imports modEstilos
Imports modFunciones
Imports modWebServices.api_zalritix
Imports Newtonsoft.Json

Namespace modWebServices
Public Class ent_zalritix
    ''' <summary>
    ''' Sends a rubro as a store category through parameters only: SendParameters is True, SendBody
    ''' is False and GetWebObject returns Nothing.
    ''' </summary>
    Public Class category
        Implements IWebObject

        Public Sub New()

        End Sub

        Private _Rubro As rubro
        ''' <summary>
        ''' The getter never returns Nothing. With no rubro assigned it creates a blank one and
        ''' keeps it, so UpdateIdWeb or RequiredFields called before LoadFromErpObject works on that
        ''' blank entity.
        ''' </summary>
        Public Property Rubro As rubro
            Get
                If _Rubro Is Nothing Then _Rubro = New rubro
                Return _Rubro
            End Get
            Set(ByVal value As rubro)
                _Rubro = value
            End Set
        End Property

        Public Property Id As Integer? Implements IWebObject.Id
        Public Property name As String
        Public Property displayOrder As Integer?
        Public Property includeInMenu As Boolean?
        Public Property isPublished As Boolean?
        Public Property parentId As Integer?


        ''' <summary>
        ''' The setter accepts only an exact rubro; any other type is ignored and the current value
        ''' stays. GetType on a Nothing value raises a NullReferenceException before the check.
        ''' </summary>
        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return Rubro
            End Get
            Set(ByVal value As Object)
                If value.GetType() Is GetType(rubro) Then Rubro = CType(value, rubro)
            End Set
        End Property

        ''' <summary>
        ''' Each get returns a fresh empty list and the setter discards its value, so a category
        ''' never carries files to upload or delete.
        ''' </summary>
        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “La categoría”
            End Get
        End Property

        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The exact-type check skips subclasses and any other type, leaving the object unchanged.
        ''' Members read on o directly are resolved by late binding at run time.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(rubro) Then
                Rubro = CType(o, rubro)
                Me.Id = CType(o, rubro).vIdWebAdic
                Me.name = o.descripcion
                Me.displayOrder = o.orden
                Me.includeInMenu = o.vEnMenuWebAdic

                Me.isPublished = True
                Me.parentId = 0
                ' parentId becomes the parent rubro's store id. LoadParameters sends ParentId only
                ' when this ends up above zero.
                Me.parentId = CType(o, rubro).Rubro_padre.vIdWebAdic
            End If
        End Sub

        Sub UpdateIdWeb(ByVal idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.Rubro.vIdWebAdic = idWeb
            Me.Rubro.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        ''' <summary>
        ''' name fills both Slug and Name. The two flags go out as the strings "true" and "false"
        ''' rather than as Booleans, so includeInMenu True is sent as "true".
        ''' </summary>
        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim Params As New Dictionary(Of String, Object)

            With Params
                .Add("Id", Me.Id)
                .Add("Slug", Me.name)
                .Add("Name", Me.name)
                .Add("DisplayOrder", Me.displayOrder)
                .Add("IncludeInMenu", IIf(Me.includeInMenu, “true”, “false”))
                .Add("IsPublished", IIf(Me.isPublished, “true”, “false”))
                ' ParentId is left out when it is Nothing or zero. For example, parentId 0 sends
                ' no ParentId key at all, while 12 sends ParentId 12.
                If Me.parentId IsNot Nothing AndAlso Me.parentId > 0 Then .Add("ParentId", Me.parentId)
            End With

            Return Params
        End Function

        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return Nothing
        End Function

        ''' <summary>
        ''' The only check is a blank name. A failure gives a line such as "15 - descripción." plus
        ''' a newline, where 15 is the rubro's ERP id. On success strErrors is the join of an empty
        ''' list and the result is True.
        ''' </summary>
        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim CamposConError As New List(of String)
            If String.IsNullOrWhiteSpace(Me.name) Then CamposConError.Add(“descripción”)


            strErrors = String.Join(“, ”, CamposConError)
            If CamposConError.Any Then strErrors = Me.Rubro.id & “ - ” & strErrors & “.” & vbNewLine
            Return (CamposConError.Count = 0)
        End Function

    End Class

    ''' <summary>
    ''' Sends a marca as a store brand. SendParameters is True and SendBody is False, so
    ''' LoadParameters carries the data even though GetWebObject also builds a body.
    ''' </summary>
    Public Class brand
        Implements IWebObject

        Public Sub New()

        End Sub

        Private _Marca As marca
        Public Property Marca As marca
            Get
                If _Marca Is Nothing Then _Marca = New marca
                Return _Marca
            End Get
            Set(ByVal value As marca)
                _Marca = value
            End Set
        End Property

        Public Property Id As Integer? Implements IWebObject.Id
        Public Property slug As String
        Public Property name As String
        Public Property isPublished As Boolean?

        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return Marca
            End Get
            Set(ByVal value As Object)
                If value.GetType() Is GetType(marca) Then Marca = CType(value, marca)
            End Set
        End Property

        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property


        ''' <summary>
        ''' Unlike category, brand keeps the files it is given, and the getter creates an empty list
        ''' on first read.
        ''' </summary>
        Private Property _lstFiles As List(Of [file])
        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                If _lstFiles Is Nothing Then _lstFiles = New List(Of [file])
                Return _lstFiles
            End Get
            Set(value As List(Of [file]))
                _lstFiles = value
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “La marca”
            End Get
        End Property

        Public Sub LoadFromErpObject(ByVal o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(marca) Then
                Marca = CType(o, marca)
                Me.Id = CType(o, marca).vIdWebAdic
                ' The slug is the description with each space turned into an underscore, so "Gran
                ' Marca" becomes "Gran_Marca". A description of Nothing fails on Replace.
                Me.slug = o.descripcion.Replace(” ”, ”_”)
                Me.name = o.descripcion
                Me.isPublished = True
            End If
        End Sub

        Sub UpdateIdWeb(ByVal idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.Marca.vIdWebAdic = idWeb
            Me.Marca.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        ''' <summary>
        ''' Every key is always present, even when its value is Nothing. This differs from
        ''' product.LoadParameters, which skips empty values.
        ''' </summary>
        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim Params As Dictionary(Of String, Object)
            Params = New Dictionary(Of String, Object) From
            {
                {"Id", Me.Id},
                {"Slug", Me.slug},
                {"Name", Me.name},
                {"IsPublished", IIf(Me.isPublished, “true”, “false”)}
            }

            Return Params
        End Function

        ''' <summary>
        ''' The body leaves out Id and carries only slug, name and isPublished, with keys cased as
        ''' written here.
        ''' </summary>
        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {
                .Slug = Me.slug,
                .Name = Me.name,
                .IsPublished = Me.isPublished
            }
        End Function

        ''' <summary>
        ''' slug and name both come from descripcion, so a blank description fails both checks
        ''' together and gives, for example, "7 - codigo interno, descripción." with the marca's ERP
        ''' id 7.
        ''' </summary>
        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim CamposConError As New List(of String)
            If String.IsNullOrWhiteSpace(Me.slug) Then CamposConError.Add(“codigo interno”)
            If String.IsNullOrWhiteSpace(Me.name) Then CamposConError.Add(“descripción”)


            strErrors = String.Join(“, ”, CamposConError)
            If CamposConError.Any Then strErrors = Me.Marca.id & “ - ” & strErrors & “.” & vbNewLine
            Return (CamposConError.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Sends a promocion_linea as a coupon cart rule in the request body. LoadParameters is always
    ''' empty, so only GetWebObject carries data.
    ''' </summary>
    Public Class cart_rules
        Implements IWebObject

        Public Sub New()

        End Sub

        Private _PromocionLinea As promocion_linea
        Public Property PromocionLinea As promocion_linea
            Get
                If _PromocionLinea Is Nothing Then _PromocionLinea = New promocion_linea
                Return _PromocionLinea
            End Get
            Set(ByVal value As promocion_linea)
                _PromocionLinea = value
            End Set
        End Property

        Public Property Id As Integer? Implements IWebObject.Id
        Public Property name As String
        Public Property description As String
        Public Property isActive As Boolean?
        ''' <summary>
        ''' startOn and endOn hold dates already formatted as yyyy-MM-dd strings by
        ''' LoadFromErpObject, not Date values.
        ''' </summary>
        Public Property startOn As String
        Public Property endOn As String
        Public Property isCouponRequired As Boolean
        Public Property couponCode As String
        Public Property ruleToApply As String
        Public Property discountAmount As Decimal
        Public Property maxDiscountAmount As Decimal
        Public Property discountStep As Integer?
        Public Property usageLimitPerCoupon As Integer?
        Public Property usageLimitPerCustomer As Integer?
        Public Property products As Object()
        Public Property userIds As Integer()

        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return PromocionLinea
            End Get
            Set(ByVal value As Object)
                If value.GetType() Is GetType(promocion_linea) Then PromocionLinea = CType(value, promocion_linea)
            End Set
        End Property

        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property


        Private Property _lstFiles As List(Of [file])
        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                If _lstFiles Is Nothing Then _lstFiles = New List(Of [file])
                Return _lstFiles
            End Get
            Set(value As List(Of [file]))
                _lstFiles = value
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “La línea de promoción”
            End Get
        End Property

        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(promocion_linea) Then
                PromocionLinea = CType(o, promocion_linea)
                Id = CType(o, promocion_linea).vIdWebAdic
                name = CType(o, promocion_linea).Promocion.descripcion
                description = CType(o, promocion_linea).descripcion

                ' The rule is active only when its promotion is not marked dada de baja and the
                ' line's aplicable is not blank. Either condition alone makes it inactive.
                isActive = Not CType(o, promocion_linea).Promocion.vDadaDeBaja AndAlso Not String.IsNullOrWhiteSpace(CType(o, promocion_linea).aplicable)

                startOn = CType(o, promocion_linea).Promocion.fecha_inicio.ToString(“yyyy-MM-dd”)
                endOn = CType(o, promocion_linea).Promocion.fecha_fin.ToString(“yyyy-MM-dd”)
                isCouponRequired = True
                couponCode = CType(o, promocion_linea).codigo
                ' A tipo of exactly "PORCENTAJE" maps to "by_percent". Any other tipo, including
                ' blank or a differently cased value, maps to "cart_fixed".
                ruleToApply = CType(IIf(CType(o, promocion_linea).tipo = “PORCENTAJE”, “by_percent”, “cart_fixed”), String)

                discountAmount = CType(o, promocion_linea).descuento
                maxDiscountAmount = CType(o, promocion_linea).tope
                discountStep = 0
                usageLimitPerCoupon = CType(o, promocion_linea).vLimiteUsoTotalAdic
                usageLimitPerCustomer = CType(o, promocion_linea).vLimiteUsoXCliAdic
                ' Collects the sibling lines that will be merged into this one rule. A sibling
                ' counts when its row state is not "D", its aplicable is not blank and its coupon
                ' code equals this line's, and the line itself is included when it passes the same
                ' tests.
                Dim lstPL As List(Of promocion_linea) = CType(o, promocion_linea).Promocion.lstPromocionLinea.FindAll(Function(x) CStr(x.EstadoFila) <> “D” AndAlso Not String.IsNullOrWhiteSpace(x.aplicable) AndAlso x.codigo = CType(o, promocion_linea).codigo)
                ' Lines with a product become { id = product's store id } entries. Lines with an
                ' entity whose store id is above zero add that id to userIds. For example, three
                ' siblings where two name products and one names an entity with store id 55 give
                ' two product entries and userIds {55}.
                products = lstPL.Where(Function(pl) pl.producto_id > 0).Select(Function(pl) New With {.id = pl.Producto.id_web}).ToArray
                userIds = lstPL.Where(Function(pl) pl.entidad_id > 0 AndAlso pl.Entidad.id_web > 0).Select(Function(pl) pl.Entidad.id_web).ToArray

            End If
        End Sub

        ''' <summary>
        ''' Writes the returned id to every line of the promotion that shares this coupon code, with
        ''' no row-state or aplicable filter, and saves each in the session transaction. This keeps
        ''' all siblings merged by LoadFromErpObject pointing at the same store rule.
        ''' </summary>
        Sub UpdateIdWeb(ByVal idWeb As Integer) Implements IWebObject.UpdateIdWeb
            For Each pl As promocion_linea In PromocionLinea.Promocion.lstPromocionLinea.FindAll(Function(x) x.codigo = PromocionLinea.codigo)
                pl.vIdWebAdic = idWeb
                pl.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            Next
        End Sub

        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim Params As Dictionary(Of String, Object)
            Params = New Dictionary(Of String, Object)

            Return Params
        End Function

        ''' <summary>
        ''' Only id and Name are renamed. The other members take their property names through
        ''' anonymous-type inference, and products goes out as an array of { id } objects.
        ''' </summary>
        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {
                .id = Me.Id,
                .Name = Me.name,
                Me.description,
                Me.isActive,
                Me.startOn,
                Me.endOn,
                Me.isCouponRequired,
                Me.couponCode,
                Me.ruleToApply,
                Me.discountAmount,
                Me.maxDiscountAmount,
                Me.discountStep,
                Me.usageLimitPerCoupon,
                Me.usageLimitPerCustomer,
                Me.products,
                Me.userIds
            }
        End Function

        ''' <summary>
        ''' couponCode is the only required field. A blank code gives a line such as "42 - código de
        ''' cupón." with the line's ERP id 42.
        ''' </summary>
        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim CamposConError As New List(Of String)
            If String.IsNullOrWhiteSpace(Me.couponCode) Then CamposConError.Add(“código de cupón”)


            strErrors = String.Join(", ", CamposConError)
            If CamposConError.Any Then strErrors = Me.PromocionLinea.id & " - " & strErrors & "." & vbNewLine
            Return (CamposConError.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Sends a usuario as a store user in the request body. No checks are made and LoadParameters
    ''' is always empty.
    ''' </summary>
    Public Class User
        Implements IWebObject

        Public Sub New()

        End Sub

        Private _usuario As usuario
        Public Property usuario As usuario
            Get
                If _usuario Is Nothing Then _usuario = New usuario
                Return _usuario
            End Get
            Set(ByVal value As usuario)
                _usuario = value
            End Set
        End Property

        Public Property Id As Integer? Implements IWebObject.Id
        Public Property fullName As String
        Public Property name As String
        Public Property surname As String
        ''' <summary>
        ''' Document, address, date and email-confirmation fields are never filled by
        ''' LoadFromErpObject and are not part of GetWebObject's body.
        ''' </summary>
        Public Property numeroDocumento As Double?
        Public Property tipoDocumento As String
        Public Property email As String
        Public Property phoneNumber As String
        Public Property password As String
        Public Property createdOn As Date
        Public Property LatestUpdatedOn As Date
        Public Property vendorId As Integer?
        Public Property roleIds As Integer()
        Public Property customerGroupIds As Integer()
        Public Property defaultShippingAddressId As Integer?
        Public Property address As List(Of Address)
        Public Property newPassword As String
        Public Property emailConfirmed As Boolean?
        Public Property ivaCondition As Integer


        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return usuario
            End Get
            Set(ByVal value As Object)
                If value.GetType() Is GetType(usuario) Then usuario = CType(value, usuario)
            End Set
        End Property

        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))

            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))

            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “El usuario”
            End Get
        End Property

        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property
        Public Sub LoadFromErpObject(ByVal o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(usuario) Then
                usuario = CType(o, usuario)

                Me.Id = CType(o, usuario).id_web
                ' Group ids, role ids, vendor, password and document are reset to fixed empty
                ' values on every load, so the body always sends them blank.
                Me.customerGroupIds = Nothing
                Me.numeroDocumento = 0
                Me.tipoDocumento = ""
                Me.email = CType(o, usuario).v_FirstMail
                Me.fullName = CType(o, usuario).ApeyNom
                Me.Id = CType(o, usuario).id_web
                Me.password = ""
                Me.phoneNumber = CType(o, usuario).v_FirstTelefono
                Me.roleIds = Nothing
                Me.vendorId = 0

                Me.name = CType(o, usuario).nombre
                Me.surname = CType(o, usuario).apellido

                ' ivaCondition comes from the user's linked entidad, so a usuario without one
                ' fails here.
                Me.ivaCondition = CType(o, usuario).entidad.vIvaCondition

            End If
        End Sub

        Sub UpdateIdWeb(ByVal idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.usuario.id_web = idWeb
            Me.usuario.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim Params As New Dictionary(Of String, Object)

            Return Params
        End Function

        ''' <summary>
        ''' The body sends id under a lowercase key and the other fields under their property names.
        ''' address, createdOn, newPassword and the document fields are not included.
        ''' </summary>
        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {
                .id = Me.Id,
                Me.fullName,
                Me.vendorId,
                Me.email,
                Me.phoneNumber,
                Me.password,
                Me.roleIds,
                Me.customerGroupIds,
                Me.name,
                Me.surname,
                Me.ivaCondition
            }
        End Function

        ''' <summary>
        ''' Always returns True and leaves strErrors as the caller passed it.
        ''' </summary>
        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Return True
        End Function
    End Class

    Partial Public Class order
        Implements IWebObject

        ''' <summary>
        ''' Order status codes, kept as numeric strings. npStatusId is an Integer, so a caller that
        ''' uses one converts it first; for example, CInt(STATUS_SHIPPED) gives 60.
        ''' </summary>
        Public Const STATUS_NEW As String = "1"
        Public Const STATUS_ONHOLD As String = "10"
        Public Const STATUS_PENDINGPAYMENT As String = "20"
        Public Const STATUS_PAYMENTRECEIVED As String = "30"
        Public Const STATUS_PAYMENTFAILED As String = "35"
        Public Const STATUS_INVOICED As String = "40"
        Public Const STATUS_SHIPPING As String = "50"
        Public Const STATUS_SHIPPED As String = "60"
        Public Const STATUS_COMPLETE As String = "70"
        Public Const STATUS_CANCELED As String = "80"
        Public Const STATUS_REFUNDED As String = "90"
        Public Const STATUS_CLOSED As String = "100"


        Public Sub New()

        End Sub

        ''' <summary>
        ''' These two fields are the only data GetWebObject sends, so a status change needs them set
        ''' directly, since LoadFromErpObject does not fill them.
        ''' </summary>
        Public Property npStatusId As Integer
        Public Property npChangeStatusNote As String

        Private _carrito As carrito
        Public Property carrito As carrito
            Get
                If _carrito Is Nothing Then _carrito = New carrito
                Return _carrito
            End Get
            Set(ByVal value As carrito)
                _carrito = value
            End Set
        End Property

        Public Property Id As Integer? Implements IWebObject.Id
        Public Property CustomerId As Integer?
        Public Property CustomerName As String
        Public Property CustomerEmail As String
        Public Property customerTipoDocumento As String
        Public Property customerNroDocumento As Double?
        Public Property customerPhoneNumber As String
        Public Property orderTotal As Decimal?
        Public Property coupon As String
        Public Property orderStatus As String
        Public Property subtotal As Decimal?
        Public Property discountAmount As Decimal?
        Public Property tordatiasUsados As Decimal?
        Public Property discountProduct As Decimal?
        Public Property subTotalWithDiscount As Decimal?
        Public Property taxAmount As Decimal?
        Public Property shippingAmount As Decimal?
        Public Property paymentMethod As String
        Public Property paymentFeeAmount As Decimal?
        Public Property shippingAddressId As Integer?
        Public Property shippingAddress As Address
        Public Property billingAddressId As Integer?
        Public Property billingAddress As Address
        Public Property orderItems As List(Of orderItem)
        Public Property subOrderIds As List(Of Integer)
        Public Property isMasterOrder As Boolean
        Public Property orderNote As String
        Public Property fechaEnvioSeleccionada As String
        ''' <summary>
        ''' Parses fechaEnvioSeleccionada with the current culture's rules. A string that fails to
        ''' parse, including Nothing or an empty string, gives Date's default value because Nothing
        ''' converts to that for a Date.
        ''' </summary>
        Public ReadOnly Property vFechaEnvioStr As Date
            Get
                Dim dt As Date
                If Date.TryParse(Me.fechaEnvioSeleccionada, dt) Then
                    Return dt
                Else
                    Return Nothing
                End If
            End Get
        End Property
        Public Property franjaHoraria As String
        Public Property horaDeEntregaId As Integer
        Public Property datosAdicionales As datos_adicionales

        ''' <summary>
        ''' Extra order data: payment-on-delivery flags, the cart id and a nested json_Mobbex
        ''' record. No code here fills or sends these nested classes.
        ''' </summary>
        Public Class datos_adicionales
            Public Sub New()

            End Sub

            Public Property pagoEnLaEntrega As Boolean
            Public Property cartId As Integer?
            Public Property medioDePagoEnLaEntrega As String
            Public Property jsonMobbex As json_Mobbex
        End Class

        ''' <summary>
        ''' Holds an id, a status with code, message and text, and a list of Data entries with key,
        ''' label and value strings, all left for callers to fill.
        ''' </summary>
        Public Class json_Mobbex
            Public Sub New()

            End Sub

            Public Property id As String
            Public Property status As status
            Public Property data As List(Of Data)

        End Class

        Public Class status
            Public Sub New()

            End Sub
            Public Property code As String
            Public Property message As String
            Public Property text As String
        End Class

        Public Class Data
            Public Sub New()

            End Sub
            Public Property type As String
            Public Property key As String
            Public Property label As String
            Public Property value As String
            Public Property priority As String
            Public Property visibility As String
        End Class

        Public Property createdOn As String

        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return carrito
            End Get
            Set(ByVal value As Object)
                If value.GetType() Is GetType(carrito) Then carrito = CType(value, carrito)
            End Set
        End Property

        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))

            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))

            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “La orden”
            End Get
        End Property

        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Unlike most wrappers, the cast has no type check, so anything other than a carrito
        ''' raises an InvalidCastException. Only the store id is copied, and the other order fields
        ''' stay as they were.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            carrito = CType(o, carrito)
            Me.Id = carrito.vIdWebAdic
        End Sub

        Public Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Return New Dictionary(Of String, Object)
        End Function

        Sub UpdateIdWeb(ByVal idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.carrito.vIdWebAdic = idWeb
            Me.carrito.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        ''' <summary>
        ''' The body is a status change: npStatusId goes out as statusId and npChangeStatusNote as
        ''' note, with no other order data.
        ''' </summary>
        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {
                .statusId = Me.npStatusId,
                .note = Me.npChangeStatusNote
            }
        End Function

        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Plain data shape for a store address, used by order for shipping and billing and by User as
    ''' a list. It has no behavior.
    ''' </summary>
    Public Class Address

        Public Property addressId As Integer?
        Public Property userAddressId As Integer
        Public Property contactName As String
        Public Property addressLine1 As String
        Public Property addressLine2 As String
        Public Property districtId As Integer?
        Public Property districtName As String
        Public Property zipCode As String
        Public Property stateOrProvinceId As Integer?
        Public Property stateOrProvinceName As String
        Public Property cityName As String
        Public Property countryId As String
        Public Property countryName As String
        Public Property isDistrictEnabled As Boolean
        Public Property isZipCodeEnabled As Boolean
        Public Property isCityEnabled As Boolean
        Public Property referencia As String
        Public Property phone As String
        Public Property ubicacion As String
        Public Property latitud As Double?
        Public Property longitud As Double?
        Public Property isDefaultShippingAddress As Boolean
        Public Property addressType As Integer?
        Public Property addressTypeString As String
    End Class

    ''' <summary>
    ''' Plain data shape for one order line as the store returns it, with price, tax, discount and
    ''' totals. Nothing here fills it.
    ''' </summary>
    Public Class orderItem
        Public Property id As Int32
        Public Property productId As Int32
        Public Property productName As String
        Public Property productPrice As Decimal
        Public Property quantity As Int32
        Public Property taxAmount As Decimal
        Public Property taxPercent As Decimal
        Public Property discountAmount As Decimal
        Public Property total As Decimal
        Public Property taxIncludedAmount As Decimal
        Public Property rowTotal As Decimal

    End Class

    ''' <summary>
    ''' Sends a producto as a store product. Normally its data goes as parameters, with images and
    ''' documents in lstFiles and removed media in lstFilesToDelete. When the Shared mode is set to
    ''' options, variations or attributes, the same class sends an array of those children in the
    ''' body instead.
    ''' </summary>
    Public Class product
        Implements IWebObject

        Public Sub New()

        End Sub

        Private _producto As producto
        Public Property producto As producto
            Get
                If _producto Is Nothing Then _producto = New producto
                Return _producto
            End Get
            Set(ByVal value As producto)
                _producto = value
            End Set
        End Property

        Public Property Id As Integer? Implements IWebObject.Id
        Public Property price As Decimal?
        Public Property oldPrice As Decimal?
        Public Property specialPrice As Decimal?
        Public Property specialPriceStart As String
        Public Property specialPriceEnd As String
        Public Property isVisibleIndividually As Boolean?
        Public Property isCallForPricing As Boolean?
        Public Property isAllowToOrder As Boolean?
        Public Property name As String
        Public Property slug As String
        Public Property metaTitle As String
        Public Property metaKeywords As String
        Public Property metaDescription As String
        Public Property sku As String
        Public Property gtin As String
        Public Property shortDescription As String
        Public Property description As String
        Public Property specification As String
        Public Property isPublished As Boolean?
        Public Property isFeatured As Boolean?
        Public Property StockTrackingIsEnabled As Boolean?
        ''' <summary>
        ''' These lists start as empty instances, so LoadParameters and GetWebObject can enumerate
        ''' them before LoadFromErpObject replaces them.
        ''' </summary>
        Public Property categoryIds As New List(Of String)
        Public Property attributes As New List(Of product_attribute)


        Public Property options As New List(Of product_option)

        Public Property variations As New List(Of product_variation)

        Public Property thumbnailImageUrl As String

        Public Class ProductImage
            Public Property id As Int32
            Public Property caption As String
            Public Property mediaUrl As String
        End Class
        Public Property productImages As New List(Of ProductImage)


        Public Property productDocuments As New List(Of String)
        Public Property deletedMediaIds As New List(Of String)
        Public Property brandId As Integer?
        Public Property taxClassId As Integer?
        Public Property relatedProducts As New List(Of product_link)
        Public Property crossSellProducts As New List(Of product)
        Public Property CantidadLimite As Integer?
        Public Property hasExpiration As Boolean?
        Public Property expirationDate As String
        Public Property isBBB As Boolean?
        Public Property IsNovedad As Boolean?

        Private Property _lstFiles As List(Of [file])
        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                If _lstFiles Is Nothing Then _lstFiles = New List(Of [file])
                Return _lstFiles
            End Get
            Set(value As List(Of [file]))
                _lstFiles = value
            End Set
        End Property

        ''' <summary>
        ''' There is no lazy creation here, unlike lstFiles. The value stays Nothing until
        ''' LoadFromErpObject or the setter assigns a list.
        ''' </summary>
        Private Property _lstFilesToDelete As List(Of [file])
        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return _lstFilesToDelete
            End Get
            Set(value As List(Of [file]))
                _lstFilesToDelete = value
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “El producto”
            End Get
        End Property

        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return producto
            End Get
            Set(ByVal value As Object)
                If value.GetType() Is GetType(producto) Then producto = CType(value, producto)
            End Set
        End Property

        ''' <summary>
        ''' Follows the Shared mode. "OPCIONES", "VARIACIONES" and "ATRIBUTOS" switch to a body
        ''' send, and any other value, Nothing included, keeps parameters. For example, after
        ''' SetModoEspecial("VARIACIONES"), SendParameters is False, SendBody is True and
        ''' GetWebObject returns the variations array.
        ''' </summary>
        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Select Case _ModoEspecial
                    Case "OPCIONES", "VARIACIONES", "ATRIBUTOS"
                        Return False
                    Case Else
                        Return True
                End Select
            End Get
        End Property
        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Select Case _ModoEspecial
                    Case "OPCIONES", "VARIACIONES", "ATRIBUTOS"
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property
        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' One value is shared by every product instance and stays in force until it is set again,
        ''' so a caller that switches modes has to set it back before the next plain product send.
        ''' </summary>
        Private Shared _ModoEspecial As String
        Public Shared Sub SetModoEspecial(valor As String)
            _ModoEspecial = valor
        End Sub

        ''' <summary>
        ''' The cast has no type check, so a non-producto raises an InvalidCastException. Members
        ''' read on o rather than on the cast are resolved by late binding.
        ''' </summary>
        Public Sub LoadFromErpObject(ByVal o As Object) Implements IWebObject.LoadFromErpObject
            producto = CType(o, producto)

            Me.Id = o.vIdWebAdic

            Me.isAllowToOrder = True

            Me.name = o.descripcion
            Me.description = CType(o, producto).vDetalleHtml
            Me.slug = o.descripcion.Replace(” ”, ”_”)
            Me.sku = o.cod_bar
            Me.metaDescription = o.seo_descripcion
            Me.metaKeywords = o.tags
            ' metaTitle falls back to the description when seo_titulo is blank or whitespace.
            If Not String.IsNullOrWhiteSpace(o.seo_titulo) Then
                Me.metaTitle = o.seo_titulo
            Else
                Me.metaTitle = o.descripcion
            End If

            ' The sale price is read once as Object and reused for price and for the promotional
            ' discount below, so both see the same value.
            Dim precio As Object = o.vPrecioVta
            Me.price = precio
            ' These defaults survive when no qualifying promotion exists. Because they are not
            ' Nothing, LoadParameters still sends specialPrice 0 and empty special-price dates,
            ' and hasExpiration False with an empty expirationDate.
            Me.specialPrice = 0
            Me.specialPriceStart = “”
            Me.specialPriceEnd = “”


            Me.hasExpiration = False
            Me.expirationDate = “”

            Me.isBBB = CType(o, producto).vEsBBB
            Me.IsNovedad = CType(o, producto).vEsNOVEDAD

            ' Looks up the promotion line currently in force for this product by its ERP id. A
            ' result that is Nothing or has id 0 skips all promotional pricing.
            Dim pl_promo As promocion_linea = promocion_linea.getPromocionLineaActualByProducto(Me.producto.id, Nothing, Nothing)
            If Not pl_promo Is Nothing AndAlso pl_promo.id > 0 Then
                ' When vFinPromo holds a real value, the promotion must start no later than it
                ' ends; when vFinPromo is its type's default value, the date test passes. In both
                ' cases vPrecioEspecialAdic must also be true. For example, a line with default
                ' vFinPromo and vPrecioEspecialAdic True qualifies.
                If If(pl_promo.vFinPromo <> dbCOLUMNS.getDefaultValue(pl_promo.vFinPromo.GetType), pl_promo.inicioPromo <= pl_promo.vFinPromo, True) AndAlso
                    pl_promo.vPrecioEspecialAdic Then

                    ' The special price is kept only when it differs from the sale price. If
                    ' CalcularDescuento returns 90 for a price of 100, specialPrice becomes 90
                    ' with the promotion's start and end dates; if it returns 100, the defaults
                    ' above remain.
                    Dim precioEspecial = promocion_linea.CalcularDescuento(pl_promo, CType(precio, Decimal))
                    If precioEspecial <> precio Then
                        Me.specialPrice = precioEspecial

                        Me.specialPriceStart = FuncUtiles.FechaHoraDesdeInicio(pl_promo.Promocion.fecha_inicio).ToShortDateString
                        Me.specialPriceEnd = FuncUtiles.FechaHoraHastaFin(pl_promo.Promocion.fecha_fin)
                    End If

                    ' For "PRONTO CONSUMO" promotions the expiration comes from the product's
                    ' first lot. A product without lots uses the first lot of its first active
                    ' child instead. When neither has lots, the date stays at
                    ' Date's default value while hasExpiration is still set to True.
                    If pl_promo.Promocion.tipo = "PRONTO CONSUMO" Then
                        Dim fechaExpiracion As Date = CType(Nothing, Date)
                        If CType(o, producto).lstProductoLote Is Nothing OrElse CType(o, producto).lstProductoLote.Count = 0 Then
                            ' The ?. turns an empty child list into Nothing, which the If reads as
                            ' False, so no child lot is used in that case.
                            If CType(o, producto).vLstProductosHijosActivos.FirstOrDefault?.lstProductoLote.Any Then fechaExpiracion = FuncUtiles.FechaHoraHastaFin(CType(o, producto).vLstProductosHijosActivos.First.lstProductoLote.First.vencimiento)
                        Else
                            fechaExpiracion = FuncUtiles.FechaHoraHastaFin(CType(o, producto).lstProductoLote.First.vencimiento)
                        End If
                        ' The expiration is converted to a string with the culture's default
                        ' Date-to-String conversion.
                        Me.hasExpiration = True
                        Me.expirationDate = CType(fechaExpiracion, String)
                    End If
                End If
            End If
            ' Only products without a parent are visible on their own. A product with
            ' padre_producto_id other than 0 is a child shown through its parent's variations.
            Me.isVisibleIndividually = CType(o, producto).padre_producto_id = 0
            ' brandId is set only when the marca already has a store id. Otherwise it stays
            ' Nothing and LoadParameters sends no BrandId.
            If o.marca_id > 0 AndAlso o.MarKa.vIdWebAdic > 0 Then Me.brandId = o.MarKa.vIdWebAdic
            ' Category ids are collected only when the product's own rubro has a store id. Then
            ' the rubro and each of its ancestors with a store id above zero is added as a string,
            ' and ancestors without a store id are skipped.
            If o.rubro_id > 0 AndAlso CType(o, producto).Rubro.vIdWebAdic > 0 Then
                For Each rub In CType(o, producto).Rubro.lstRubroYPadres
                    If rub.vIdWebAdic > 0 Then Me.categoryIds.Add(CType(rub.vIdWebAdic, String))
                Next
            End If
            ' A combo lists each component as a related product. The id used is the component's
            ' ERP producto_id, not a store id, and every entry is marked published.
            If CType(o, producto).v_EsCombo Then
                Me.relatedProducts = New List(Of product_link)
                For Each cp As combo_producto In CType(o, producto).Combo.lstComboProducto
                    Me.relatedProducts.Add(New product_link With {.id = cp.producto_id, .isPublished = True, .name = cp.Producto.descripcion})
                Next
            End If


            ' A product is published only when its sale price is above zero and at least one of
            ' its photos is an image. For example, price 0 with images, or price 50 with only
            ' documents, is not published.
            Me.isPublished = (CType(o, producto).vPrecioVta > 0 AndAlso CType(o, producto).vLstFotos.Exists(Function(x) x.vEsImagen))
            Me.isFeatured = Convert.ToBoolean(CType(o, producto).vEsDestacado)
            ' A limit of 0 becomes Nothing, so LoadParameters leaves Product.CantidadLimite out
            ' instead of sending zero.
            Me.CantidadLimite = Convert.ToInt32(CType(o, producto).vProductoSucursalActual.cantidad_limite)
            If Me.CantidadLimite = 0 Then Me.CantidadLimite = Nothing
            Me.StockTrackingIsEnabled = True

            Me.taxClassId = 1

            ' The children and files are built last, from the producto kept at the start of this
            ' method, and each builder reads that producto's related lists.
            Me.options = product_option.getOptionsFromProducto(CType(o, producto))
            Me.variations = product_variation.getVariationsFromProducto(CType(o, producto))
            Me.attributes = product_attribute.getAttributesFromProducto(CType(o, producto))
            Me.lstFiles = Me.getFilesFromProducto
            Me.lstFilesToDelete = Me.getFilesToDeleteFromProducto
        End Sub

        ''' <summary>
        ''' Turns the product's photos into uploads. The first image gives a ThumbnailImage from its
        ''' foto bytes, and every image, the first included, gives a ProductImages entry from its
        ''' fotoReal bytes. Non-image files become ProductDocuments. Photos marked vBaja are
        ''' skipped. For example, [document, image A, image B] yields a ProductDocuments entry, a
        ''' thumbnail from A, then ProductImages for A and B.
        ''' </summary>
        Public Function getFilesFromProducto() As List(Of [file])
            Dim lstFiles As New List(Of [file])
            Dim lstFotos = Me.producto.vLstFotos
            Dim primerFoto As Boolean = False
            ' The two ClsFoto calls run before any foto or fotoReal bytes are read, and only when
            ' there is at least one photo.
            If lstFotos.Any Then
                ClsFoto.GetWsFotos(lstFotos, True)
                ClsFoto.GetWsFotosReales(lstFotos, True)
                primerFoto = True
                For Each f In lstFotos.FindAll(Function(x) Not x.vBaja)
                    If f.vEsImagen Then
                        ' primerFoto is cleared after the first image even when that image has no
                        ' foto bytes, so in that case no thumbnail is added at all.
                        If primerFoto Then
                            ' 1ro thumbnail
                            If Not f.foto Is Nothing Then lstFiles.Add(New [file] With {.Foto = f, .field_name = "ThumbnailImage", .bytes = f.foto, .file_name = f.vAdicNombreArchivo})
                            primerFoto = False
                        End If
                        ' 2do imagenes
                        If Not f.fotoReal Is Nothing Then lstFiles.Add(New [file] With {.Foto = f, .field_name = "ProductImages", .bytes = f.fotoReal, .file_name = f.vAdicNombreArchivo})
                    Else
                        If Not f.fotoReal Is Nothing Then lstFiles.Add(New [file] With {.Foto = f, .field_name = "ProductDocuments", .bytes = f.fotoReal, .file_name = f.vAdicNombreArchivo})
                    End If
                Next
            End If
            Return lstFiles
        End Function

        ''' <summary>
        ''' The entries go under the field name "Product.DeletedMediaIds". LoadParameters separately
        ''' sends the store ids of photos marked vBaja, and that list does not use row state "D".
        ''' </summary>
        Public Function getFilesToDeleteFromProducto() As List(Of [file])
            Dim lstFiles As New List(Of [file])

            ' Photos marked vBaja or in row state "D" that already have a store ID. Only photos
            ' that also have fotoReal bytes end up in the list.
            For Each f In Me.producto.lst_Foto.FindAll(Function(x) (x.vBaja Or CType(x.EstadoFila, String) = "D") AndAlso x.vIdWebAdic > 0)
                If Not f.fotoReal Is Nothing Then lstFiles.Add(New [file] With {.Foto = f, .field_name = "Product.DeletedMediaIds", .bytes = f.fotoReal, .file_name = f.vAdicNombreArchivo})
            Next

            Return lstFiles
        End Function

        ''' <summary>
        ''' Also sets Me.Id, so a LoadParameters call after this one includes id and Product.Id.
        ''' </summary>
        Sub UpdateIdWeb(ByVal idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.producto.vIdWebAdic = idWeb
            Me.Id = idWeb
            Me.producto.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        ''' <summary>
        ''' Builds the parameter set with "Product."-prefixed keys, adding each value only when it
        ''' is not Nothing. Fields left at Nothing therefore stay unchanged in the store rather than
        ''' being cleared.
        ''' </summary>
        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim Params As New Dictionary(Of String, Object)
            With Params
                ' Both id keys are sent only for a non-zero id, so a product with no store id yet
                ' sends neither.
                If Me.Id IsNot Nothing AndAlso Me.Id <> 0 Then
                    .Add("id", Me.Id)
                    .Add("Product.Id", Me.Id)
                End If
                If Me.price IsNot Nothing Then .Add("Product.Price", Me.price)
                If Me.oldPrice IsNot Nothing Then .Add("Product.oldPrice", Me.oldPrice)
                If Me.specialPrice IsNot Nothing Then .Add("Product.specialPrice", Me.specialPrice)
                If Me.specialPriceStart IsNot Nothing Then .Add("Product.specialPriceStart", Me.specialPriceStart)
                If Me.specialPriceEnd IsNot Nothing Then .Add("Product.specialPriceEnd", Me.specialPriceEnd)
                If Me.isVisibleIndividually IsNot Nothing Then .Add("Product.isVisibleIndividually", CType(Me.isVisibleIndividually, Boolean))
                If Me.isCallForPricing IsNot Nothing Then .Add("Product.isCallForPricing", Me.isCallForPricing)
                If Me.isAllowToOrder IsNot Nothing Then .Add("Product.IsAllowToOrder", Me.isAllowToOrder)
                If Me.name IsNot Nothing Then .Add("Product.Name", Me.name)
                If Me.slug IsNot Nothing Then .Add("Product.Slug", Me.slug)
                If Me.metaTitle IsNot Nothing Then .Add("Product.metaTitle", Me.metaTitle)
                If Me.metaKeywords IsNot Nothing Then .Add("Product.metaKeywords", Me.metaKeywords)
                If Me.metaDescription IsNot Nothing Then .Add("Product.metaDescription", Me.metaDescription)
                If Me.sku IsNot Nothing Then .Add("Product.Sku", Me.sku)
                If Me.gtin IsNot Nothing Then .Add("Product.gtin", Me.gtin)
                If Me.shortDescription IsNot Nothing Then .Add("Product.shortDescription", Me.shortDescription)
                If Me.description IsNot Nothing Then .Add("Product.description", Me.description)
                If Me.specification IsNot Nothing Then .Add("Product.specification", Me.specification)
                If Me.isPublished IsNot Nothing Then .Add("Product.IsPublished", CType(Me.isPublished, Boolean))
                If Me.isFeatured IsNot Nothing Then .Add("Product.isFeatured", CType(Me.isFeatured, Boolean))
                If Me.CantidadLimite IsNot Nothing Then .Add("Product.CantidadLimite", CType(Me.CantidadLimite, Integer?))
                If Me.StockTrackingIsEnabled IsNot Nothing Then .Add("Product.StockTrackingIsEnabled", Me.StockTrackingIsEnabled)

                ' CategoryIds are sent only when at least one entry converts to a non-zero number.
                ' A list of just "0", or an empty list, sends nothing.
                If Me.categoryIds IsNot Nothing AndAlso Me.categoryIds.Exists(Function(x) CType(x, Double) <> 0) Then .Add("Product.CategoryIds", Me.categoryIds.ToArray)

                If Not Me.hasExpiration Is Nothing Then .Add("Product.hasExpiration", CType(Me.hasExpiration, Boolean))
                If Not Me.expirationDate Is Nothing Then .Add("Product.expirationDate", CType(Me.expirationDate, String))

                If Not Me.isBBB Is Nothing Then .Add("Product.isBBB", CType(Me.isBBB, Boolean))
                If Me.IsNovedad IsNot Nothing Then .Add("Product.IsNovedad", CType(Me.IsNovedad, Boolean))

                ' Options and variations go out as JSON text inside parameters. The lists are
                ' created empty, so both keys are normally present, carrying "[]" when there are
                ' no children.
                If Not Me.options Is Nothing Then .Add("Product.Options", JsonConvert.SerializeObject(options))
                If Not Me.variations Is Nothing Then .Add("Product.Variations", JsonConvert.SerializeObject(variations))


                If Not Me.thumbnailImageUrl Is Nothing Then .Add("Product.thumbnailImageUrl", Me.thumbnailImageUrl)

                ' Lists the store ids of photos marked vBaja that already have one, and sends them
                ' only when there is at least one.
                Dim lstIdWebDeletedMedia As Int32() = Me.producto.lst_Foto.FindAll(Function(x) x.vBaja AndAlso x.vIdWebAdic > 0).Select(Function(x) x.vIdWebAdic).ToArray
                If Not lstIdWebDeletedMedia Is Nothing AndAlso lstIdWebDeletedMedia.Any Then .Add("Product.DeletedMediaIds", lstIdWebDeletedMedia)

                If Me.brandId IsNot Nothing Then .Add("Product.BrandId", Me.brandId)
                If Me.taxClassId IsNot Nothing Then .Add("Product.taxClassId", Me.taxClassId)
                ' relatedProducts starts as an empty list, so the key appears only for combos,
                ' which refill it in LoadFromErpObject.
                If Me.relatedProducts.Any Then .Add("Product.relatedProducts", Me.relatedProducts)
            End With

            Return Params
        End Function

        ''' <summary>
        ''' Builds the body for the mode set through SetModoEspecial, giving an array of each
        ''' child's full object. In any other mode it returns Nothing, which matches SendBody being
        ''' False then.
        ''' </summary>
        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Select Case _ModoEspecial
                Case "OPCIONES"
                    Dim lst As New List(Of Object)
                    For Each o In options
                        lst.Add(o.GetWebObjectFull)
                    Next
                    Return lst.ToArray
                Case "VARIACIONES"
                    Dim lst As New List(Of Object)
                    For Each o In variations
                        lst.Add(o.GetWebObjectFull)
                    Next
                    Return lst.ToArray
                Case "ATRIBUTOS"
                    Dim lst As New List(Of Object)
                    For Each a In attributes
                        lst.Add(a.GetWebObjectFull)
                    Next
                    Return lst.ToArray
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Short form of the product with only id, name and isPublished. promotion uses it to list
        ''' its products.
        ''' </summary>
        Function GetWebObjectFull() As Object
            Return New With {
                .id = Me.Id,
                Me.name,
                Me.isPublished
            }
        End Function

        ''' <summary>
        ''' No field is checked, so this always returns True with an empty error string.
        ''' </summary>
        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim CamposConError As New List(Of String)
            strErrors = String.Join(", ", CamposConError)
            If CamposConError.Any Then strErrors = Me.producto.id & " - " & strErrors & "." & vbNewLine
            Return (CamposConError.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Short reference to a related product, used for a combo's components.
    ''' </summary>
    Public Class product_link
        Public Property id As Int32
        Public Property name As String
        Public Property isPublished As Boolean
    End Class

    ''' <summary>
    ''' Sends only a product's price in the request body. EnviaIdEnPut is False here, and this is
    ''' the only class in the file where it is.
    ''' </summary>
    Public Class product_price
        Implements IWebObject

        Public Sub New()

        End Sub

        Private _Producto As producto
        Public Property Producto As producto
            Get
                If _Producto Is Nothing Then _Producto = New producto
                Return _Producto
            End Get
            Set(ByVal value As producto)
                _Producto = value
            End Set
        End Property

        Public Property Id As Integer? Implements IWebObject.Id
        Public Property name As String
        Public Property newPrice As Decimal?
        Public Property oldPrice As Decimal?

        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return Producto
            End Get
            Set(ByVal value As Object)
                If value.GetType() Is GetType(producto) Then Producto = CType(value, producto)
            End Set
        End Property


        ''' <summary>
        ''' When filled, this list turns the send into a batch: GetWebObject sends the list's
        ''' entries instead of this instance's own fields.
        ''' </summary>
        Private Property _lstProductPrices As List(Of product_price)
        Public Property lstProductPrices As List(Of product_price)
            Get
                If _lstProductPrices Is Nothing Then _lstProductPrices = New List(Of product_price)
                Return _lstProductPrices
            End Get
            Set(value As List(Of product_price))
                _lstProductPrices = value
            End Set
        End Property

        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “El precio del producto”
            End Get
        End Property

        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' A typed loader for building batch entries. It sets oldPrice to 0 but does not keep the
        ''' producto, so RequiredFields on such an entry reports the error against a blank producto.
        ''' </summary>
        Public Sub LoadFromProducto(ByVal o As producto)
            Me.Id = o.id_web
            Me.name = o.descripcion
            Me.newPrice = o.vPrecioVta
            Me.oldPrice = 0
        End Sub

        Public Sub LoadFromErpObject(ByVal o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(producto) Then
                Producto = CType(o, producto)

                Me.Id = CType(o, producto).id_web
                Me.name = CType(o, producto).descripcion

                Me.newPrice = CType(o, producto).vPrecioVta
            End If
        End Sub

        ''' <summary>
        ''' Does nothing, so a price send never writes an id back to the ERP.
        ''' </summary>
        Sub UpdateIdWeb(ByVal idWeb As Integer) Implements IWebObject.UpdateIdWeb
        End Sub

        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim Params As Dictionary(Of String, Object)
            Params = New Dictionary(Of String, Object) From
            {
                 {"Id", Me.Id},
                 {"Name", Me.name},
                 {"newPrice", Me.newPrice},
                 {"newOldPrice", Me.oldPrice}
            }

            Return Params
        End Function

        ''' <summary>
        ''' Sends one object for this instance when the list is empty, or one object per list entry
        ''' otherwise. For example, two entries built with LoadFromProducto give a list of two { id,
        ''' name, newPrice, newOldPrice } objects, and this instance's own fields are ignored.
        ''' </summary>
        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            If Me.lstProductPrices Is Nothing OrElse Me.lstProductPrices.Count = 0 Then
                Return New With {
                    .id = Me.Id,
                    Me.name,
                    Me.newPrice,
                    .newOldPrice = Me.oldPrice
                }
            Else
                Return Me.lstProductPrices.Select(Function(x) New With {
                    .id = x.Id,
                    x.name,
                    x.newPrice,
                    .newOldPrice = x.oldPrice
                }).ToList
            End If
        End Function

        ''' <summary>
        ''' The only requirement is that Id has a value. A failure gives a line such as "7 - id."
        ''' with the producto's ERP id 7.
        ''' </summary>
        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim CamposConError As New List(Of String)
            If Not Me.Id.HasValue Then CamposConError.Add(“id”)


            strErrors = String.Join(", ", CamposConError)
            If CamposConError.Any Then strErrors = Me.Producto.id & " - " & strErrors & "." & vbNewLine
            Return (CamposConError.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Sends a propiedad as a store product attribute. The propiedad's name carries both group and
    ''' attribute, split at Separador, so "Material | Algodón" gives group "Material" and attribute
    ''' "Algodón".
    ''' </summary>
    Public Class product_attribute
        Implements IWebObject

        ''' <summary>
        ''' A public Shared field, so changing it changes the split for every attribute.
        ''' product_attribute_group keeps its own copy.
        ''' </summary>
        Public Shared Separador As String = " | "

        ''' <summary>
        ''' Returns the trimmed text after the first separator, or the whole trimmed name when there
        ''' is none. For example, "Material | Algodón" gives "Algodón" and "Peso" gives "Peso".
        ''' </summary>
        Public Shared Function getName(erpO As propiedad) As String
            Dim sReturn = erpO.nombre
            Dim intIndex As Int32
            intIndex = erpO.nombre.IndexOf(Separador)
            If intIndex > -1 Then sReturn = erpO.nombre.Substring(intIndex + Separador.Length)
            Return sReturn.Trim
        End Function

        Public Sub New()
        End Sub

        ''' <summary>
        ''' JsonIgnore keeps the ERP entity out of any JSON made from this object.
        ''' </summary>
        <JsonIgnoreAttribute>
        Private _Propiedad As propiedad
        <JsonIgnoreAttribute>
        Public Property Propiedad As propiedad
            Get
                If _Propiedad Is Nothing Then _Propiedad = New propiedad
                Return _Propiedad
            End Get
            Set(ByVal value As propiedad)
                _Propiedad = value
            End Set
        End Property


        Public Property id As Integer? Implements IWebObject.Id
        Public Property name As String
        Public Property value As String
        Public Property groupId As Integer?
        Public Property esVisible As Integer        '0 o 1

        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return Propiedad
            End Get
            Set(ByVal value As Object)
                If value.GetType() Is GetType(propiedad) Then Propiedad = CType(value, propiedad)
            End Set
        End Property

        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “la propiedad”
            End Get
        End Property

        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(propiedad) Then
                With CType(o, propiedad)
                    Propiedad = CType(o, propiedad)

                    ' When the propiedad has no store id, an active propiedad with the same
                    ' trimmed, case-insensitive name that already has one lends both its attribute
                    ' and group store ids, so equal names share one store attribute.
                    If .vIdWebAdic = 0 Then
                        Dim propiedadHere = ClsEnumerados.Instancia.lst_PropiedadActivas.Find(Function(x) x.nombre.Trim.ToUpper = .nombre.Trim.ToUpper And x.vIdWebAdic > 0)
                        If Not propiedadHere Is Nothing Then
                            .vIdWebAdic = propiedadHere.vIdWebAdic
                            .vGrupoIdWebAdic = propiedadHere.vGrupoIdWebAdic

                            ' The borrowed ids are saved with the session's connection but a
                            ' Nothing transaction, unlike UpdateIdWeb, which uses the session
                            ' transaction.
                            .InsertUpdate(ClsVariablesSesion.Instancia.getConn, Nothing)
                        End If
                    End If
                    Me.id = CType(o, propiedad).vIdWebAdic
                    Me.groupId = CType(o, propiedad).vGrupoIdWebAdic

                    Dim lstStringValues As New List(Of String)

                    ' Each comma-separated entry is turned into its visibility id when it matches
                    ' a known value and is kept as is otherwise. Empty entries are skipped, so an
                    ' empty visibilidad gives esVisible 0.
                    For Each s In .visibilidad.Split(“,”)
                        Select Case s.Trim
                            Case propiedad.VISIBILIDAD_HOME.valor
                                lstStringValues.Add(propiedad.VISIBILIDAD_HOME.id)
                            Case propiedad.VISIBILIDAD_PRODUCT_DETAIL.valor
                                lstStringValues.Add(propiedad.VISIBILIDAD_PRODUCT_DETAIL.id)
                            Case Else
                                If s.Trim <> "" Then lstStringValues.Add(s)
                        End Select
                    Next

                    ' esVisible is 1 when any visibility entry remains after the loop, whether
                    ' matched or kept as is, and 0 otherwise. For example, visibilidad " , " gives
                    ' 0.
                    Me.esVisible = If(lstStringValues.Any, 1, 0)

                    Me.name = getName(o)
                End With
            End If
        End Sub

        Sub UpdateIdWeb(ByVal idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.Propiedad.vIdWebAdic = idWeb
            Me.Propiedad.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        ''' <summary>
        ''' The attribute's own body includes visibility and group. GetWebObjectFull below instead
        ''' carries the product-specific value for the "ATRIBUTOS" mode.
        ''' </summary>
        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {
                Me.id,
                Me.esVisible, '0 o 1
                Me.name,
                Me.groupId
            }
        End Function

        Function GetWebObjectFull() As Object
            Return New With {
                Me.id,
                Me.name,
                Me.value
            }
        End Function

        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim CamposConError As New List(Of String)
            If String.IsNullOrWhiteSpace(Me.name) Then CamposConError.Add(“nombre”)
            strErrors = String.Join(", ", CamposConError)
            If CamposConError.Any Then strErrors = Me.Propiedad.id & " - " & strErrors & "." & vbNewLine
            Return (CamposConError.Count = 0)
        End Function

        ''' <summary>
        ''' Although Private, this method is still called through IWebObject, because an interface
        ''' implementation can be reached through the interface whatever its access level.
        ''' </summary>
        Private Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Return New Dictionary(Of String, Object)
        End Function


        ''' <summary>
        ''' Builds one attribute per product propiedad whose group part, the text before the
        ''' separator, is not blank. Propiedades without a group in their name are skipped.
        ''' </summary>
        Public Shared Function getAttributesFromProducto(ByVal o As producto) As List(Of product_attribute)
            Dim lstAttributes As New List(Of product_attribute)

            For Each propP As propiedad_producto In o.lst_PropiedadProducto
                If Not String.IsNullOrWhiteSpace(product_attribute_group.getName(propP.Propiedad)) Then
                    Dim pa As New product_attribute
                    pa.LoadFromErpObject(propP.Propiedad)
                    ' The stored value "SIN ESPECIFICAR" is sent as an empty value, and any other
                    ' value is sent as is.
                    If propP.valor = "SIN ESPECIFICAR" Then
                        pa.value = “”
                    Else
                        pa.value = propP.valor
                    End If

                    lstAttributes.Add(pa)
                End If
            Next

            Return lstAttributes
        End Function
    End Class

    ''' <summary>
    ''' Sends the group part of a propiedad's name as a store attribute group, stored on the same
    ''' propiedad under vGrupoIdWebAdic.
    ''' </summary>
    Public Class product_attribute_group
        Implements IWebObject

        Public Shared Separador As String = " | "

        ''' <summary>
        ''' Returns the trimmed text before the first separator, or blank when there is no
        ''' separator. For example, "Material | Algodón" gives "Material" and "Peso" gives blank.
        ''' </summary>
        Public Shared Function getName(erpO As propiedad) As String
            Dim sReturn = “"
            Dim intIndex As Int32
            intIndex = erpO.nombre.IndexOf(Separador)
            If intIndex > -1 Then sReturn = erpO.nombre.Substring(0, intIndex)
            Return sReturn.Trim
        End Function


        Public Sub New()

        End Sub

        <JsonIgnoreAttribute>
        Private _Propiedad As propiedad
        <JsonIgnoreAttribute>
        Public Property Propiedad As propiedad
            Get
                If _Propiedad Is Nothing Then _Propiedad = New propiedad
                Return _Propiedad
            End Get
            Set(ByVal value As propiedad)
                _Propiedad = value
            End Set
        End Property

        Public Property id As Integer? Implements IWebObject.Id
        Public Property name As String

        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return Propiedad
            End Get
            Set(ByVal value As Object)
                If value.GetType() Is GetType(propiedad) Then Propiedad = CType(value, propiedad)
            End Set
        End Property

        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        <JsonIgnoreAttribute>
        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “la propiedad”
            End Get
        End Property

        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(propiedad) Then
                With CType(o, propiedad)
                    Propiedad = CType(o, propiedad)

                    Me.id = .vGrupoIdWebAdic
                    Me.name = getName(o)
                End With
            End If
        End Sub

        ''' <summary>
        ''' Writes the group's store id, not the attribute's, so product_attribute and this class
        ''' each save their own id on the same propiedad.
        ''' </summary>
        Sub UpdateIdWeb(ByVal idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.Propiedad.vGrupoIdWebAdic = idWeb
            Me.Propiedad.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {
                Me.id,
                Me.name
            }
        End Function

        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim CamposConError As New List(Of String)
            If String.IsNullOrWhiteSpace(Me.name) Then CamposConError.Add(“nombre”)
            strErrors = String.Join(", ", CamposConError)
            If CamposConError.Any Then strErrors = Me.Propiedad.id & " - " & strErrors & "." & vbNewLine
            Return (CamposConError.Count = 0)
        End Function

        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Return New Dictionary(Of String, Object)
        End Function
    End Class

    ''' <summary>
    ''' Sends a propiedad_valor as a store product option, with the parent product's children as its
    ''' values.
    ''' </summary>
    Public Class product_option
        Implements IWebObject

        Public Sub New()
        End Sub

        <JsonIgnoreAttribute>
        Private _PropiedadValor As propiedad_valor
        <JsonIgnoreAttribute>
        Public Property PropiedadValor As propiedad_valor
            Get
                If _PropiedadValor Is Nothing Then _PropiedadValor = New propiedad_valor
                Return _PropiedadValor
            End Get
            Set(ByVal value As propiedad_valor)
                _PropiedadValor = value
            End Set
        End Property

        Public Property id As Integer? Implements IWebObject.Id
        Public Property name As String
        Public Property displayType As String
        Public Property values As List(Of product_option_value)

        <JsonIgnoreAttribute>
        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return PropiedadValor
            End Get
            Set(ByVal value As Object)
                If value.GetType() Is GetType(propiedad_valor) Then PropiedadValor = CType(value, propiedad_valor)
            End Set
        End Property

        <JsonIgnoreAttribute>
        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        <JsonIgnoreAttribute>
        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        <JsonIgnoreAttribute>
        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “la propiedad-valor”
            End Get
        End Property

        <JsonIgnoreAttribute>
        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return False
            End Get
        End Property

        <JsonIgnoreAttribute>
        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(propiedad_valor) Then
                With CType(o, propiedad_valor)
                    PropiedadValor = CType(o, propiedad_valor)

                    Me.id = .vIdWebAdic
                    Me.name = .nombre
                    Me.displayType = "text"

                    Me.values = New List(Of product_option_value)
                End With
            End If
        End Sub

        Sub UpdateIdWeb(ByVal idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.PropiedadValor.vIdWebAdic = idWeb
            Me.PropiedadValor.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        ''' <summary>
        ''' Works only when the configured variation-property name is set and the product has no
        ''' parent. Each active child holding a non-empty value for that property adds its
        ''' description suffix to the option of its propiedad_valor. Children whose valor is empty
        ''' are skipped.
        ''' </summary>
        Public Shared Function getOptionsFromProducto(ByVal o As producto) As List(Of product_option)
            Dim lstOptions As New List(Of product_option)

            '' una propiedad y sus valores, vienen con los productos hijos
            Dim propertyName As String = cfg_Configuracion.Param_NOMBRE_PROPIEDAD_VARIACION_PRODUCTO
            If Not String.IsNullOrWhiteSpace(propertyName) Then
                If o.padre_producto_id <= 0 Then
                    For Each prod As producto In o.vLstProductosHijosActivos
                        Dim propP = prod.lst_PropiedadProducto.Find(Function(x) x.vNombreProp.ToUpper.Trim = propertyName.ToUpper.Trim)
                        If Not propP Is Nothing AndAlso propP.valor <> "" Then
                            ' busca opcion existente o la crea si no existe
                            Dim po = lstOptions.Find(Function(x) x.id = propP.Propiedad_valor.vIdWebAdic)
                            If po Is Nothing Then
                                po = New product_option
                                po.LoadFromErpObject(propP.Propiedad_valor)
                                lstOptions.Add(po)
                            End If

                            ' agrega el hijo como valor
                            Dim pov As New product_option_value
                            ' The key is the trimmed text after the first "|". A description
                            ' without "|" gives IndexOf -1 and Substring(0), so the whole
                            ' description becomes the key.
                            Dim intIndex As Int32 = prod.descripcion.IndexOf(“|”)
                            pov.key = prod.descripcion.Substring(intIndex + 1).Trim
                            po.values.Add(pov)
                        End If
                    Next
                End If
            End If

            Return lstOptions
        End Function

        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Return New Dictionary(Of String, Object)
        End Function

        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {
                Me.id,
                Me.name
            }
        End Function

        ''' <summary>
        ''' Full form used by product in "OPCIONES" mode. It includes displayType and the values
        ''' array, which only LoadFromErpObject creates.
        ''' </summary>
        Function GetWebObjectFull() As Object
            Return New With {
                Me.id,
                Me.name,
                Me.displayType,
                .values = Me.values.ToArray
            }
        End Function


        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim CamposConError As New List(Of String)
            If String.IsNullOrWhiteSpace(Me.name) Then CamposConError.Add(“valor”)
            strErrors = String.Join(", ", CamposConError)
            If CamposConError.Any Then strErrors = Me.PropiedadValor.id & " - " & strErrors & "." & vbNewLine
            Return (CamposConError.Count = 0)
        End Function
    End Class

    Public Class product_option_value
        Public Property key As String
        Public Property display As String
    End Class

    ''' <summary>
    ''' One variation per active child product, sent in product's "VARIACIONES" mode. This class
    ''' does not implement IWebObject.
    ''' </summary>
    Public Class product_variation
        Public Property id As Integer?
        Public Property name As String
        Public Property normalizedName As String
        Public Property sku As String
        Public Property gtin As String
        Public Property price As Decimal?
        Public Property oldPrice As Decimal?
        Public Property thumbnailImageUrl As String
        Public Property newImages As List(Of [file])
        Public Property imageUrls As List(Of String)
        Public Property optionCombinations As List(Of product_option_combination)

        ''' <summary>
        ''' Builds one entry per active child without checking whether the product itself has a
        ''' parent. The price is each child's own sale price, and the SKU is its barcode.
        ''' </summary>
        Public Shared Function getVariationsFromProducto(ByVal o As producto) As List(Of product_variation)
            Dim lstVariations As New List(Of product_variation)

            For Each prod As producto In o.vLstProductosHijosActivos
                Dim pv As New product_variation
                pv.id = prod.vIdWebAdic
                pv.name = prod.descripcion
                ' Same suffix rule as product_option: the trimmed text after the first "|", or the
                ' whole description when there is no "|".
                Dim intIndex As Int32 = prod.descripcion.IndexOf(“|”)
                pv.normalizedName = prod.descripcion.Substring(intIndex + 1).Trim
                pv.sku = prod.cod_bar
                pv.price = prod.vPrecioVta


                pv.optionCombinations = product_option_combination.getProductOptionCombinations(prod)

                lstVariations.Add(pv)
            Next

            Return lstVariations
        End Function

        Function GetWebObjectFull() As Object
            Return New With {
                Me.id,
                Me.name,
                Me.normalizedName,
                Me.sku,
                Me.price,
                .optionCombinations = Me.optionCombinations.ToArray
            }
        End Function
    End Class

    Public Class product_option_combination
        Public Property optionId As Integer?
        Public Property optionName As String
        Public Property value As String
        Public Property sortIndex As Integer?

        ''' <summary>
        ''' Gives at most one combination per child, from the configured variation property. Because
        ''' optionId and value use the same store id and description suffix as
        ''' getOptionsFromProducto, each variation points to the option and value built for the same
        ''' child.
        ''' </summary>
        Public Shared Function getProductOptionCombinations(ByVal prod As producto) As List(Of product_option_combination)
            Dim lstOptionCombinations As New List(Of product_option_combination)

            '' solo una propiedad y su valor, en el hijo
            Dim propertyName As String = cfg_Configuracion.Param_NOMBRE_PROPIEDAD_VARIACION_PRODUCTO
            If Not String.IsNullOrWhiteSpace(propertyName) Then
                Dim propP = prod.lst_PropiedadProducto.Find(Function(x) x.vNombreProp.ToUpper.Trim = propertyName.ToUpper.Trim)
                If Not propP Is Nothing AndAlso propP.valor <> "" Then
                    Dim pov As New product_option_combination

                    pov.optionId = propP.Propiedad_valor.vIdWebAdic
                    pov.optionName = propP.Propiedad_valor.nombre

                    Dim intIndex As Int32 = prod.descripcion.IndexOf(“|”)
                    pov.value = prod.descripcion.Substring(intIndex + 1).Trim
                    pov.sortIndex = 0

                    lstOptionCombinations.Add(pov)
                End If
            End If

            Return lstOptionCombinations
        End Function
    End Class

    ''' <summary>
    ''' Sends a deposito as a store warehouse in the body, with its address taken from the branch
    ''' and locality the deposito belongs to.
    ''' </summary>
    Public Class warehouse
        Implements IWebObject

        Public Sub New()

        End Sub

        Private _Deposito As deposito
        Public Property Deposito As deposito
            Get
                If _Deposito Is Nothing Then _Deposito = New deposito
                Return _Deposito
            End Get
            Set(ByVal value As deposito)
                _Deposito = value
            End Set
        End Property

        Public Property Id As Integer? Implements IWebObject.Id
        Public Property name As String
        Public Property addressId As Integer?
        Public Property contactName As String
        Public Property phone As String
        Public Property addressLine1 As String
        Public Property addressLine2 As String
        Public Property city As String
        Public Property zipCode As String
        Public Property districtId As Integer?
        Public Property stateOrProvinceId As Integer?
        Public Property countryId As String


        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return Deposito
            End Get
            Set(ByVal value As Object)
                If value.GetType() Is GetType(deposito) Then Deposito = CType(value, deposito)
            End Set
        End Property

        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “El depósito”
            End Get
        End Property

        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Overridable so that WarehouseProduct can turn the body send on and off. Calls made
        ''' through IWebObject reach the override.
        ''' </summary>
        Public Overridable ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        Public Sub LoadFromErpObject(ByVal o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(deposito) Then
                Deposito = CType(o, deposito)

                ' Id takes the deposito's ERP id, while UpdateIdWeb writes to vIdWebAdic, so the
                ' id used here and the one saved back are different fields.
                Me.Id = CType(o, deposito).id
                Me.name = CType(o, deposito).nombre
                Me.addressId = 0
                Me.contactName = CType(o, deposito).Sector.Sucursal.nombre
                Me.phone = CType(o, deposito).Sector.Sucursal.telefono
                Me.addressLine1 = CType(o, deposito).Sector.Sucursal.direccion
                Me.addressLine2 = “”
                Me.city = CType(o, deposito).Sector.Sucursal.Localidad.nombre
                Me.zipCode = CType(o, deposito).Sector.Sucursal.Localidad.cp
                Me.districtId = CType(o, deposito).Sector.Sucursal.Localidad.vIdWebAdic
                Me.stateOrProvinceId = CType(o, deposito).Sector.Sucursal.Localidad.Provincia.vIdWebAdic
                Me.countryId = CType(o, deposito).Sector.Sucursal.Localidad.Provincia.Pais.vIdWebAdic
            End If
        End Sub

        Sub UpdateIdWeb(ByVal idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.Deposito.vIdWebAdic = idWeb
            Me.Deposito.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Return New Dictionary(Of String, Object) From
            {
                {“Id”, Me.Id},
                {“Name”, Me.name},
                {“addressId”, Me.addressId},
                {“contactName”, Me.contactName},
                {“phone”, Me.phone},
                {“addressLine1”, Me.addressLine1},
                {“addressLine2”, Me.addressLine2},
                {“city”, Me.city},
                {“zipCode”, Me.zipCode},
                {“districtId”, Me.districtId},
                {“stateOrProvinceId”, Me.stateOrProvinceId},
                {“countryId”, Me.countryId}
            }
        End Function

        ''' <summary>
        ''' The body always sends id 0 whatever Id holds. WarehouseProduct overrides this to send
        ''' product ids instead.
        ''' </summary>
        Overridable Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {
                .id = 0,
                Me.name,
                Me.addressId,
                Me.contactName,
                Me.phone,
                Me.addressLine1,
                Me.addressLine2,
                Me.city,
                Me.zipCode,
                Me.districtId,
                Me.stateOrProvinceId,
                Me.countryId
            }
        End Function

        ''' <summary>
        ''' A blank name fails with a line such as "3 - descripción." using the deposito's ERP id 3.
        ''' </summary>
        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim CamposConError As New List(Of String)
            If String.IsNullOrWhiteSpace(Me.name) Then CamposConError.Add(“descripción”)


            strErrors = String.Join(", ", CamposConError)
            If CamposConError.Any Then strErrors = Me.Deposito.id & " - " & strErrors & "." & vbNewLine

            Return (CamposConError.Count = 0)
        End Function


    End Class

    Partial Public Class promotion
        Implements IWebObject

        ''' <summary>
        ''' The two discountType values sent to the store: a fixed amount or a percentage.
        ''' </summary>
        Public Const IMPORTE_FIJO As String = “importe”
        Public Const PORCENTAJE_DE_DESCUENTO As String = “porcentaje”

        Public Sub New()

        End Sub

        Private _promocion As promocion
        Public Property promocion As promocion
            Get
                If _promocion Is Nothing Then _promocion = New promocion
                Return _promocion
            End Get
            Set(ByVal value As promocion)
                _promocion = value
            End Set
        End Property

        Public Property Id As Integer? Implements IWebObject.Id
        Public Property description As String
        Public Property isActive As Boolean
        Public Property startOn As Date
        Public Property endOn As Date
        Public Property discountType As String '(importe fijo = "importe”, porcentaje de descuento = "porcentaje”):
        Public Property discountAmount As Decimal

        Public Property maxDiscountAmount As Decimal
        Public Property datosAdicionales As datos_adicionales

        Public Class datos_adicionales
            Public Sub New()

            End Sub

            Public Property cantDesde As String
            Public Property cantCada As String
            Public Property cantPromocionados As String

            Function GetWebObject() As Object
                Return New With {Me.cantDesde, Me.cantCada, Me.cantPromocionados}
            End Function

        End Class

        Public Property products As List(Of product)
        Public Property promocionCategoriaId As Integer?

        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return promocion
            End Get
            Set(ByVal value As Object)
                If value.GetType() Is GetType(promocion) Then promocion = CType(value, promocion)
            End Set
        End Property

        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “La promocion”
            End Get
        End Property

        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The cast has no type check. The promotion-wide discount values come from its first line
        ''' not marked dada de baja, and later lines' values are not used.
        ''' </summary>
        Public Sub LoadFromErpObject(ByVal o As Object) Implements IWebObject.LoadFromErpObject
            promocion = CType(o, promocion)

            Me.Id = CType(o, promocion).vIdWebAdic
            Me.description = CType(o, promocion).descripcion
            Me.isActive = Not CType(o, promocion).vDadaDeBaja
            Me.startOn = FuncUtiles.FechaHoraDesdeInicio(CType(o, promocion).fecha_inicio)
            Me.endOn = FuncUtiles.FechaHoraHastaFin(CType(o, promocion).fecha_fin)

            Dim tipo As String = “"
            Dim descuento As String = “0"
            Dim tope As String = “0"
            Dim cantCada As String = “"
            Dim cantDesde As String = “"
            Dim cantPromocionados As String = “"
            Dim promocion_categoria_id As Integer = 0
            ' All six values come from the same first active line, found again by each First call.
            ' For example, a promotion whose first active line has tipo "PORCENTAJE", descuento 15
            ' and tope 500 sends porcentaje, 15 and 500.
            If CType(o, promocion).lstPromocionLinea.Exists(Function(x) Not x.vDadaDeBaja) Then
                tipo = CType(o, promocion).lstPromocionLinea.First(Function(x) Not x.vDadaDeBaja).tipo
                descuento = CType(CType(o, promocion).lstPromocionLinea.First(Function(x) Not x.vDadaDeBaja).descuento, String)
                tope = CType(CType(o, promocion).lstPromocionLinea.First(Function(x) Not x.vDadaDeBaja).tope, String)
                cantCada = CType(CType(o, promocion).lstPromocionLinea.First(Function(x) Not x.vDadaDeBaja).vPLCantCadaAdic, String)
                cantDesde = CType(CType(o, promocion).lstPromocionLinea.First(Function(x) Not x.vDadaDeBaja).vPLCantDesdeAdic, String)
                cantPromocionados = CType(CType(o, promocion).lstPromocionLinea.First(Function(x) Not x.vDadaDeBaja).vPLCantPromocionAdic, String)
                promocion_categoria_id = CType(o, promocion).lstPromocionLinea.First(Function(x) Not x.vDadaDeBaja).Promocion_Categoria.id_web
            End If
            ' With no active line, tipo stays empty, so discountType becomes importe, the amounts
            ' and promocionCategoriaId stay 0.
            Me.discountType = If(tipo = “PORCENTAJE”, PORCENTAJE_DE_DESCUENTO, IMPORTE_FIJO)
            ' The amounts were turned into strings above and are converted back to Decimal here by
            ' implicit conversion.
            Me.discountAmount = descuento
            Me.maxDiscountAmount = tope
            Me.promocionCategoriaId = promocion_categoria_id
            Me.datosAdicionales = New datos_adicionales With {
                .cantCada = cantCada,
                .cantDesde = cantDesde,
                .cantPromocionados = cantPromocionados
                }
            ' Only active lines whose aplicable is exactly "FACTURA LINEA CLIENTE" add products,
            ' each with its store id, name and the same published rule product uses.
            Me.products = New List(Of product)
            For Each pl As promocion_linea In CType(o, promocion).lstPromocionLinea.Where(Function(x) Not x.vDadaDeBaja AndAlso x.aplicable = “FACTURA LINEA CLIENTE”).ToList
                Dim p As New product
                p.producto = pl.Producto
                p.Id = pl.Producto.id_web
                p.name = pl.Producto.descripcion
                p.isPublished = CType(pl.Producto.vPrecioVta > 0 AndAlso pl.Producto.vLstFotos.Exists(Function(x) x.vEsImagen), Boolean)
                Me.products.Add(p)
            Next
        End Sub

        Sub UpdateIdWeb(ByVal idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.promocion.vIdWebAdic = idWeb
            Me.promocion.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Return New Dictionary(Of String, Object)
        End Function

        ''' <summary>
        ''' products is a deferred Select, so each GetWebObjectFull runs when the body is enumerated
        ''' during serialization, not when this method returns.
        ''' </summary>
        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {
                    .id = Me.Id,
                    Me.description,
                    Me.isActive,
                    Me.startOn,
                    Me.endOn,
                    Me.discountType,
                    Me.discountAmount,
                    Me.maxDiscountAmount,
                    .adicionales = Me.datosAdicionales.GetWebObject(),
                    .products = Me.products.Select(Function(pr) pr.GetWebObjectFull),
                    Me.promocionCategoriaId
                }
        End Function

        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Sends a stock adjustment for one product in one deposito. The deposito's store id goes in Id
    ''' and the product row goes in the body.
    ''' </summary>
    Public Class stock
        Implements IWebObject

        Public Sub New()

        End Sub

        Private _ProductoExistencia As npProductoExistencia
        Public Property ProductoExistencia As npProductoExistencia
            Get
                If _ProductoExistencia Is Nothing Then _ProductoExistencia = New npProductoExistencia
                Return _ProductoExistencia
            End Get
            Set(ByVal value As npProductoExistencia)
                _ProductoExistencia = value
            End Set
        End Property

        ''' <summary>
        ''' Id and warehouseId hold the same deposito store id. quantity is never filled by
        ''' LoadFromErpObject.
        ''' </summary>
        Public Property Id As Integer? Implements IWebObject.Id
        Public Property warehouseId As Int32
        Public Property productId As Int32
        Public Property quantity As Int32
        Public Property adjustedQuantity As Int32
        Public Property note As String

        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return ProductoExistencia
            End Get
            Set(ByVal value As Object)
                If value.GetType() Is GetType(npProductoExistencia) Then ProductoExistencia = CType(value, npProductoExistencia)
            End Set
        End Property


        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “El stock”
            End Get
        End Property


        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        Public Sub LoadFromErpObject(ByVal o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(npProductoExistencia) Then
                ProductoExistencia = CType(o, npProductoExistencia)

                Me.Id = CType(o, npProductoExistencia).Deposito.vIdWebAdic
                Me.warehouseId = CType(o, npProductoExistencia).Deposito.vIdWebAdic
                Me.productId = CType(o, npProductoExistencia).Producto.vIdWebAdic
                Me.adjustedQuantity = CType(o, npProductoExistencia).cantidad
                ' note is the current date and time from ClsMain, converted to a string.
                Me.note = CType(ClsMain.FechaHora, String)
            End If
        End Sub

        Sub UpdateIdWeb(ByVal idWeb As Integer) Implements IWebObject.UpdateIdWeb
        End Sub

        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Return New Dictionary(Of String, Object) From {
                {“warehouseId”, warehouseId},
                {“productId”, productId},
                {“adjustedQuantity”, adjustedQuantity},
                {“note”, note}
            }
        End Function

        ''' <summary>
        ''' The body is a one-element list of { productId, adjustedQuantity, note }, without
        ''' warehouseId, which is carried by Id.
        ''' </summary>
        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Dim lst As New List(Of Object)
            Dim o = New With {
                     productId,
                     adjustedQuantity,
                     note
                 }

            lst.Add(o)

            Return lst
        End Function

        ''' <summary>
        ''' A productId of 0 means the product has no store id yet, so it fails as "producto".
        ''' </summary>
        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim CamposConError As New List(Of String)
            If Me.productId = 0 Then CamposConError.Add(“producto”)
            If String.IsNullOrWhiteSpace(Me.adjustedQuantity) Then CamposConError.Add(“cantidad”)

            strErrors = String.Join(", ", CamposConError)
            ' The error prefix holds both ERP ids, product then deposito, so product 15 in
            ' deposito 3 gives "15 3 - producto.".
            If CamposConError.Any Then strErrors = Me.ProductoExistencia.producto_id & " " & Me.ProductoExistencia.deposito_id & " - " & strErrors & "." & vbNewLine
            Return (CamposConError.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Sends a deposito's product list to the store, inheriting warehouse's members but overriding
    ''' the body and its switch.
    ''' </summary>
    Public Class WarehouseProduct
        Inherits warehouse

        ''' <summary>
        ''' Id is the deposito's store id here, unlike warehouse.LoadFromErpObject, which uses the
        ''' ERP id.
        ''' </summary>
        Public Sub New(ByVal d As deposito)
            Me.Id = d.vIdWebAdic
        End Sub

        Public Sub New(ByVal d As deposito, ByVal lstProductos As List(Of producto))
            Me.Id = d.vIdWebAdic
            Me.lstProductos = lstProductos
        End Sub

        Private _lstProductos As List(Of producto)
        Public Property lstProductos As List(Of producto)
            Get
                If _lstProductos Is Nothing Then _lstProductos = New List(Of producto)
                Return _lstProductos
            End Get
            Set(value As List(Of producto))
                _lstProductos = value
            End Set
        End Property
        ''' <summary>
        ''' Starts False, so no body is sent until setSendBody(True) is called.
        ''' </summary>
        Private _SendBody As Boolean
        Public Sub setSendBody(value As Boolean)
            _SendBody = value
        End Sub
        Public Overrides ReadOnly Property SendBody As Boolean
            Get
                Return _SendBody
            End Get
        End Property

        ''' <summary>
        ''' The body is the product store ids with duplicates removed. For example, products with
        ''' ids 5, 5 and 9 give [5, 9].
        ''' </summary>
        Public Overrides Function GetWebObject() As Object
            Return Me.lstProductos.Select(Function(x) x.vIdWebAdic).Distinct.ToList.ToArray
        End Function

    End Class

    ''' <summary>
    ''' Sends a localidad as a store district in the body. No field is checked.
    ''' </summary>
    Public Class District
        Implements IWebObject

        Public Sub New()

        End Sub
        Private _Localidad As localidad
        Public Property Localidad As localidad
            Get
                If _Localidad Is Nothing Then _Localidad = New localidad
                Return _Localidad
            End Get
            Set(ByVal value As localidad)
                _Localidad = value
            End Set
        End Property

        Public Property Id As Integer? Implements IWebObject.Id
        Public Property StateOrProvinceId As Integer
        Public Property Name As String
        Public Property codigoPostal As String

        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return Localidad
            End Get
            Set(ByVal value As Object)
                If value.GetType() Is GetType(localidad) Then Localidad = CType(value, localidad)
            End Set
        End Property

        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “La localidad”
            End Get
        End Property

        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        Public Sub LoadFromErpObject(ByVal o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(localidad) Then
                Localidad = CType(o, localidad)

                ' Id takes the localidad's ERP id, while the province comes in by its store id.
                ' UpdateIdWeb saves to vIdWebAdic.
                Me.Id = CType(o, localidad).id
                Me.StateOrProvinceId = CType(o, localidad).Provincia.vIdWebAdic
                Me.Name = CType(o, localidad).nombre
                Me.codigoPostal = CType(o, localidad).cp
            End If
        End Sub

        Sub UpdateIdWeb(ByVal idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.Localidad.vIdWebAdic = idWeb
            Me.Localidad.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Return New Dictionary(Of String, Object)
        End Function

        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {
                .id = Me.Id,
                Me.StateOrProvinceId,
                Me.Name,
                Me.codigoPostal
            }
        End Function

        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim CamposConError As New List(Of String)


            strErrors = String.Join(", ", CamposConError)
            If CamposConError.Any Then strErrors = Me.Localidad.id & " - " & strErrors & "." & vbNewLine
            Return (CamposConError.Count = 0)
        End Function

    End Class

    ''' <summary>
    ''' Sends a provincia as a store state or province. The codes are sent blank and habilitado is
    ''' always True.
    ''' </summary>
    Public Class StateOrProvince
        Implements IWebObject

        Public Sub New()

        End Sub

        Private _Provincia As provincia
        Public Property Provincia As provincia
            Get
                If _Provincia Is Nothing Then _Provincia = New provincia
                Return _Provincia
            End Get
            Set(ByVal value As provincia)
                _Provincia = value
            End Set
        End Property

        Public Property Id As Integer? Implements IWebObject.Id
        Public Property CountryId As String
        Public Property CountryCode As String
        Public Property Code As String
        Public Property Name As String
        Public Property Type As String
        Public Property habilitado As Boolean

        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return Provincia
            End Get
            Set(ByVal value As Object)
                If value.GetType() Is GetType(provincia) Then Provincia = CType(value, provincia)
            End Set
        End Property

        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “La provincia”
            End Get
        End Property

        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        Public Sub LoadFromErpObject(ByVal o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(provincia) Then
                Provincia = CType(o, provincia)

                ' Id takes the provincia's ERP id. CountryId is the country's store id stored as a
                ' string.
                Me.Id = CType(o, provincia).id
                Me.CountryId = CType(o, provincia).Pais.vIdWebAdic
                Me.CountryCode = “"
                Me.Code = “"
                Me.Name = CType(o, provincia).nombre
                Me.habilitado = True
            End If
        End Sub

        Sub UpdateIdWeb(ByVal idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.Provincia.vIdWebAdic = idWeb
            Me.Provincia.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Return New Dictionary(Of String, Object)
        End Function

        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {
                .id = Me.Id,
                Me.CountryId,
                Me.CountryCode,
                Me.Code,
                Me.Name,
                Me.habilitado
            }
        End Function

        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim CamposConError As New List(Of String)


            strErrors = String.Join(", ", CamposConError)
            If CamposConError.Any Then strErrors = Me.Provincia.id & " - " & strErrors & "." & vbNewLine
            Return (CamposConError.Count = 0)
        End Function

    End Class

    ''' <summary>
    ''' Sends a pais as a store country whose store id is a code taken from the name.
    ''' </summary>
    Public Class Country
        Implements IWebObject

        Public Sub New()

        End Sub

        Private _Pais As pais
        Public Property Pais As pais
            Get
                If _Pais Is Nothing Then _Pais = New pais
                Return _Pais
            End Get
            Set(ByVal value As pais)
                _Pais = value
            End Set
        End Property

        <JsonIgnore>
        Public Property Id As Integer? Implements IWebObject.Id
        ''' <summary>
        ''' JsonProperty renames CountryId to "Id" when the whole object is serialized (the ERP's Id
        ''' is left out of JSON). GetWebObject builds its own shape, so that renaming plays no part there.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty(“Id”)>
        Public Property CountryId As String
        Public Property Name As String
        Public Property code3 As String
        Public Property isBillingEnabled As Boolean
        Public Property isShippingEnabled As Boolean
        Public Property isCityEnabled As Boolean
        Public Property isZipCodeEnabled As Boolean
        Public Property isDistrictEnabled As Boolean

        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return Pais
            End Get
            Set(ByVal value As Object)
                If value.GetType() Is GetType(pais) Then Pais = CType(value, pais)
            End Set
        End Property

        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “El país”
            End Get
        End Property

        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        Public Sub LoadFromErpObject(ByVal o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(pais) Then
                Pais = CType(o, pais)

                Me.Id = CType(o, pais).id
                ' Both codes are cut from the start of the name: "Argentina" gives "AR" and "ARG".
                ' A shorter name gives shorter codes, and an empty one is left to RequiredFields.
                Me.CountryId = Left(CType(o, pais).nombre, 2).ToUpper
                Me.Name = CType(o, pais).nombre
                Me.code3 = Left(CType(o, pais).nombre, 3).ToUpper
                Me.isBillingEnabled = True
                Me.isShippingEnabled = True
                Me.isCityEnabled = True
                Me.isZipCodeEnabled = True
                Me.isDistrictEnabled = True
            End If
        End Sub

        Sub UpdateIdWeb(ByVal idWeb As Integer) Implements IWebObject.UpdateIdWeb
            ' The store id is kept as a string on the pais, so 12 is stored as "12".
            Me.Pais.vIdWebAdic = CType(idWeb, String)
            Me.Pais.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Return New Dictionary(Of String, Object)
        End Function

        ''' <summary>
        ''' The body sends CountryId under id, so the store id is the two-letter code, not the ERP
        ''' id.
        ''' </summary>
        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {
                .id = Me.CountryId,
                Me.Name,
                Me.code3
            }

        End Function

        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim CamposConError As New List(Of String)
            If String.IsNullOrWhiteSpace(Me.Name) Then CamposConError.Add(“nombre”)


            strErrors = String.Join(", ", CamposConError)
            If CamposConError.Any Then strErrors = Me.Pais.id & " - " & strErrors & "." & vbNewLine
            Return (CamposConError.Count = 0)
        End Function
    End Class

    Partial Public Class tordatias
        Implements IWEbObject
        ''' <summary>
        ''' tordatiasUser is created here so it is never Nothing after construction.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.tordatiasUser = New tordatiaUser
        End Sub

        Public Property userId As Integer?
        Public Property yc As Decimal?
        Public Property descripcion As String
        Public Property habilitado As Boolean?
        Public Property orderId As Integer?
        Public Property tordatiaSumados As Decimal?
        Public Property tordatiaUsados As Decimal?
        Public Property tordatiasUser As tordatiaUser

        Public Class tordatiaUser
            Public Property userId As Integer?
            Public Property orderId As Decimal?
            Public Property tordatiaSumados As Decimal?
            Public Property tordatiaUsados As Decimal?
        End Class

        ''' <summary>
        ''' Uses the same three mode strings as product, but reads the Shared mode declared in this
        ''' class, so each class has to be set on its own.
        ''' </summary>
        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Select Case _ModoEspecial
                    Case "OPCIONES", "VARIACIONES", "ATRIBUTOS"
                        Return False
                    Case Else
                        Return True
                End Select
            End Get
        End Property

        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Select Case _ModoEspecial
                    Case "OPCIONES", "VARIACIONES", "ATRIBUTOS"
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property

        Public Property Id As Integer? Implements IWebObject.Id

        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Throw New NotImplementedException()
            End Get
            Set(value As Object)
                Throw New NotImplementedException()
            End Set
        End Property

        Private Property _lstFiles As List(Of [file])
        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                If _lstFiles Is Nothing Then _lstFiles = New List(Of [file])
                Return _lstFiles
            End Get
            Set(value As List(Of [file]))
                _lstFiles = value
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “Los tordatias”
            End Get
        End Property

        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property
        ''' <summary>
        ''' This is a separate Shared mode from the one in product, so setting either one leaves the
        ''' other unchanged. It still applies to every tordatias instance at once.
        ''' </summary>
        Private Shared _ModoEspecial As String
        Public Shared Sub SetModoEspecial(valor As String)
            _ModoEspecial = valor
        End Sub
        ''' <summary>
        ''' Does nothing, so a tordatias has to be filled through its properties before it is sent.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject

        End Sub

        Public Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Return New Dictionary(Of String, Object)
        End Function

        ''' <summary>
        ''' The body carries userId, yc, descripcion, habilitado and the order's id. tordatiasUser
        ''' and the order's totals are not part of it.
        ''' </summary>
        Public Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {
                Me.userId,
                Me.yc,
                Me.descripcion,
                Me.habilitado,
                Me.orderId
            }
        End Function

        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Return True
        End Function

        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
        End Sub
    End Class

    ''' <summary>
    ''' Sends a promocion_categoria in the body, with a slug made from its description and blank
    ''' thumbnails.
    ''' </summary>
    Public Class promocionCategoria
        Implements IWebObject

        Public Sub New()

        End Sub

        Private _PromocionCategoria As promocion_categoria
        Public Property PromocionCategoria As promocion_categoria
            Get
                If _PromocionCategoria Is Nothing Then _PromocionCategoria = New promocion_categoria
                Return _PromocionCategoria
            End Get
            Set(ByVal value As promocion_categoria)
                _PromocionCategoria = value
            End Set
        End Property

        Public Property Id As Integer? Implements IWebObject.Id
        Public Property title As String
        Public Property slug As String
        Public Property isActive As Boolean

        Public Property thumbnailImage As String
        Public Property thumbnailImageUrl As String
        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return PromocionCategoria
            End Get
            Set(ByVal value As Object)
                If value.GetType Is GetType(promocion_categoria) Then PromocionCategoria = CType(value, promocion_categoria)
            End Set
        End Property

        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “La promocion_categoria”
            End Get
        End Property

        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The slug turns each space into an underscore, so "Ofertas Semana" becomes
        ''' "Ofertas_Semana". isActive is the opposite of vBaja.
        ''' </summary>
        Public Sub LoadFromErpObject(ByVal o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(promocion_categoria) Then
                PromocionCategoria = CType(o, promocion_categoria)

                Me.Id = CType(o, promocion_categoria).id_web
                Me.title = CType(o, promocion_categoria).descripcion
                Me.slug = CType(o, promocion_categoria).descripcion.Replace(" ", "_")
                Me.isActive = Not CType(o, promocion_categoria).vBaja
                Me.thumbnailImage = “"
                Me.thumbnailImageUrl = “"
            End If
        End Sub

        Sub UpdateIdWeb(ByVal idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.PromocionCategoria.id_web = idWeb
            Me.PromocionCategoria.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Return New Dictionary(Of String, Object) From {
                    {“id”, Me.Id},
                    {“title”, Me.title},
                    {“slug”, Me.slug},
                    {“isActive”, Me.isActive},
                    {“thumbnailImage”, Me.thumbnailImage},
                    {"thumbnailImageUrl", Me.thumbnailImageUrl}
                }
        End Function

        ''' <summary>
        ''' The body renames thumbnailImageUrl to thumbnailImageURL, while LoadParameters keeps the
        ''' original casing.
        ''' </summary>
        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {
                .id = Me.Id,
                Me.title,
                Me.slug,
                Me.isActive,
                Me.thumbnailImage,
                .thumbnailImageURL = Me.thumbnailImageUrl
            }
        End Function

        ''' <summary>
        ''' Fails only when Id has no value, for example "4 - id." with the ERP id 4.
        ''' </summary>
        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim CamposConError As New List(Of String)
            If Not Me.Id.HasValue Then CamposConError.Add(“id”)


            strErrors = String.Join(", ", CamposConError)
            If CamposConError.Any Then strErrors = Me.PromocionCategoria.id & " - " & strErrors & "." & vbNewLine
            Return (CamposConError.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Sends a product-recommendation email through parameters. It wraps another instance of its
    ''' own class rather than an ERP entity.
    ''' </summary>
    Public Class sendEmailProducts
        Implements IWebObject

        ''' <summary>
        ''' Holds the instance given to ErpObject. LoadFromErpObject copies fields from its argument
        ''' but does not store it here.
        ''' </summary>
        Private _sendEmailProducts As sendEmailProducts
        Public Property Id As Integer? Implements IWebObject.Id
        Public Property emailSubject As String
        Public Property productsSubtitle As String
        Public Property description As String
        Public Property descriptionToBottom As String
        Public Property customerId As Int32
        Public Property productsId As List(Of Int32)

        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return _sendEmailProducts
            End Get
            Set(ByVal value As Object)
                If value.GetType Is GetType(sendEmailProducts) Then _sendEmailProducts = CType(value, sendEmailProducts)
            End Set
        End Property

        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property


        Private Property _lstFiles As List(Of [file])
        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                If _lstFiles Is Nothing Then _lstFiles = New List(Of [file])
                Return _lstFiles
            End Get
            Set(value As List(Of [file]))
                _lstFiles = value
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return “Email Products”
            End Get
        End Property

        ''' <summary>
        ''' Copies every field except Id from another sendEmailProducts, and any other type is
        ''' ignored. The product id list is shared rather than copied.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(sendEmailProducts) Then
                Me.emailSubject = CType(o, sendEmailProducts).emailSubject
                Me.productsSubtitle = CType(o, sendEmailProducts).productsSubtitle
                Me.description = CType(o, sendEmailProducts).description
                Me.descriptionToBottom = CType(o, sendEmailProducts).descriptionToBottom
                Me.customerId = CType(o, sendEmailProducts).customerId
                Me.productsId = CType(o, sendEmailProducts).productsId
            End If
        End Sub

        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
        End Sub

        Public Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Return New Dictionary(Of String, Object) From {
                {“emailSubject”, Me.emailSubject},
                {“productsSubtitle”, Me.productsSubtitle},
                {“description”, Me.description},
                {“descriptionToBottom”, Me.descriptionToBottom},
                {“customerId”, Me.customerId},
                {“productsId”, Me.productsId}
            }
        End Function

        Public Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return Nothing
        End Function

        ''' <summary>
        ''' Subject, subtitle, customer and at least one product id are required. The error text has
        ''' no id prefix, for example "emailSubject, customerId".
        ''' </summary>
        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim CamposConError As New List(Of String)
            If String.IsNullOrWhiteSpace(Me.emailSubject) Then CamposConError.Add(“emailSubject”)
            If String.IsNullOrWhiteSpace(Me.productsSubtitle) Then CamposConError.Add(“productsSubtitle”)
            If Me.customerId = 0 Then CamposConError.Add(“customerId”)
            If Not Me.productsId.Any Then CamposConError.Add(“productsId”)

            strErrors = String.Join(", ", CamposConError)
            Return (CamposConError.Count = 0)
        End Function
    End Class


    ''' <summary>
    ''' The contract every sendable wrapper keeps: load from the ERP entity, validate, give
    ''' parameters or a body, then write back the store id.
    ''' </summary>
    Public Interface IWebObject

        ''' <summary>The object's id in the store (PUT and change-status calls put it in the URL).</summary>
        Property Id As Integer?
        ''' <summary>
        ''' The ERP entity behind the wrapper. Most implementations create a blank one when none is
        ''' assigned and ignore values of other types.
        ''' </summary>
        Property ErpObject As Object
        Property lstFiles As List(Of [file])
        Property lstFilesToDelete As List(Of [file])
        ''' <summary>
        ''' A label naming the ERP entity kind with its article, such as "La marca".
        ''' </summary>
        ReadOnly Property vErpObjectText As String


        ''' <summary>
        ''' Tells the caller whether to send LoadParameters. Only category, brand,
        ''' sendEmailProducts, and product and tordatias outside their special modes return True.
        ''' </summary>
        ReadOnly Property SendParameters As Boolean
        ReadOnly Property SendBody As Boolean
        ''' <summary>
        ''' True for every class here except product_price.
        ''' </summary>
        ReadOnly Property EnviaIdEnPut As Boolean

        ''' <summary>
        ''' Must run before the other members, since they read the fields and entity it sets.
        ''' </summary>
        Sub LoadFromErpObject(ByVal o As Object)
        Function LoadParameters() As Dictionary(Of String, Object)
        Function GetWebObject() As Object
        ''' <summary>
        ''' Returns True when the wrapper can be sent. When it returns False, strErrors holds a line
        ''' naming the failed fields.
        ''' </summary>
        Function RequiredFields(ByRef strErrors As String) As Boolean
        ''' <summary>
        ''' Stores the store id the web call returned on the wrapped ERP entity. In product_price,
        ''' stock, tordatias and sendEmailProducts it does nothing.
        ''' </summary>
        Sub UpdateIdWeb(ByVal idWeb As Integer)

    End Interface

End Class
End Namespace
