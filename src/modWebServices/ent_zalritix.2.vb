' Adapts two ERP entities, a user and a cart, to the IWebObject contract. Each nested class wraps
' its entity, creates it on first read and exposes it through ErpObject. GetWebObject builds an
' anonymous payload from the class's own properties. UpdateIdWeb writes the web id back to the
' entity and persists it through the session's shared connection and transaction. User fills its
' properties from the entity in LoadFromErpObject before GetWebObject is called. The order payload
' carries only npStatusId and npChangeStatusNote, so those must be set before GetWebObject is
' called.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports modEntities

Namespace modWebServices

Partial Public Class ent_zalritix

    Public Class User
        Implements IWebObject

        ''' <summary>
        ''' Backing field for usuario; it stays Nothing until the usuario getter is first read.
        ''' </summary>
        Private Property _usuario As modEntities.usuario
        Public Property usuario As modEntities.usuario
            Get
                ' Reading usuario never yields Nothing; the first read creates a blank entity, so
                ' UpdateIdWeb on a User that was never loaded works on that new instance.
                If _usuario Is Nothing Then
                    _usuario = New modEntities.usuario
                End If
                Return _usuario
            End Get
            Set(value As modEntities.usuario)
                _usuario = value
            End Set
        End Property

        ''' <summary>
        ''' Set from usuario.id_web by LoadFromErpObject and sent as Id in the payload.
        ''' </summary>
        Public Property Id As Integer?
        Property fullName As String
        Property name As String
        Property surname As String
        Property numeroDocumento As Nullable(Of Double)
        Property tipoDocumento As String
        Property email As String
        Property phoneNumber As String
        Property password As String
        Property createdOn As DateTime
        Property LatestUpdatedOn As DateTime
        Property vendorId As Integer?
        Property roleIds As Integer()
        Property customerGroupIds As Integer()
        Property defaultShippingAddressId As Integer?
        Property address As List(Of ent_zalritix.Address)
        Property newPassword As String
        Property emailConfirmed As Boolean?
        Property ivaCondition As Integer

        ''' <summary>
        ''' The getter goes through usuario, so it never returns Nothing. The setter checks the
        ''' exact type with GetType Is, so a subclass of usuario or any other type is silently
        ''' ignored.
        ''' </summary>
        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return usuario
            End Get
            Set(value As Object)
                If value.GetType Is GetType(modEntities.usuario) Then
                    usuario = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Each read returns a fresh empty list and the setter discards its value, so items added
        ''' to or assigned through lstFiles or lstFilesToDelete are lost.
        ''' </summary>
        Public Property lstFiles As List(Of api_zalritix.file) Implements IWebObject.lstFiles
            Get
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))

            End Set
        End Property
        Public Property lstFilesToDelete As List(Of api_zalritix.file) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))

            End Set
        End Property
        ''' <summary>
        ''' Fixed Spanish label for the wrapped entity, exposed through IWebObject.
        ''' </summary>
        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return "El usuario"
            End Get
        End Property

        ''' <summary>
        ''' User reports no parameters, which matches LoadParameters returning an empty dictionary.
        ''' SendBody reports true for the GetWebObject payload.
        ''' </summary>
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

        ''' <summary>
        ''' Reports true through IWebObject for sending the id on PUT.
        ''' </summary>
        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            ' Only an exact modEntities.usuario is mapped; any other type leaves every property
            ' unchanged.
            If o.GetType Is GetType(modEntities.usuario) Then
                usuario = o
                Id = CType(o, modEntities.usuario).id_web
                ' roleIds and customerGroupIds end up Nothing, and vendorId ends up 0, so the
                ' payload carries null, null and 0 for them.
                customerGroupIds = Nothing
                ' The document fields are reset instead of copied from the entity; neither one
                ' appears in the GetWebObject payload.
                numeroDocumento = 0
                tipoDocumento = ""
                email = CType(o, modEntities.usuario).v_FirstMail
                fullName = CType(o, modEntities.usuario).ApeyNom
                Id = CType(o, modEntities.usuario).id_web
                ' The password is blanked, so the payload always sends an empty string for it
                ' after a load.
                password = ""
                phoneNumber = CType(o, modEntities.usuario).v_FirstTelefono
                roleIds = Nothing
                vendorId = 0
                name = CType(o, modEntities.usuario).nombre
                surname = CType(o, modEntities.usuario).apellido
                ' ivaCondition is read through the entity's Entidad, so that object must be
                ' present for the load to finish.
                ivaCondition = CType(o, modEntities.usuario).Entidad.vIvaCondition
            End If
        End Sub

        ''' <summary>
        ''' Stores the id, then calls Update with the session's connection and transaction, so the
        ''' write joins that transaction; this method does not commit.
        ''' </summary>
        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
            usuario.id_web = idWeb
            usuario.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        ''' <summary>
        ''' A new empty dictionary on every call.
        ''' </summary>
        Public Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim parametros As New Dictionary(Of String, Object)
            Return parametros
        End Function

        Public Function GetWebObject() As Object Implements IWebObject.GetWebObject
            ' The anonymous type's property names become the payload keys. createdOn, address,
            ' newPassword, emailConfirmed, numeroDocumento and tipoDocumento are not included.
            Return New With {.Id = Id, .fullName = fullName, .vendorId = vendorId, .email = email, .phoneNumber = phoneNumber, .password = password, .roleIds = roleIds, .customerGroupIds = customerGroupIds, .name = name, .surname = surname, .ivaCondition = ivaCondition}
        End Function

        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            ' Always passes and leaves strErrors untouched.
            Return True
        End Function
    End Class

    Partial Public Class order
        Implements IWebObject

        Property npStatusId As Integer 'Siempre llenarlos en cascada con la anterior, cuando insertas un nuevo estado
        Property npChangeStatusNote As String


        ''' <summary>
        ''' Backing field for carrito, created on first read of the carrito property, the same way
        ''' as in User.
        ''' </summary>
        Private Property _carrito As modEntities.carrito
        Public Property carrito As modEntities.carrito
            Get
                If _carrito Is Nothing Then
                    _carrito = New modEntities.carrito
                End If
                Return _carrito
            End Get
            Set(value As modEntities.carrito)
                _carrito = value
            End Set
        End Property

        Public Property Id As Integer?
        Property CustomerId As Integer?
        Property CustomerName As String
        Property CustomerEmail As String
        Property customerTipoDocumento As String 'Campo para factura B
        Property customerNroDocumento As Nullable(Of Double) 'Campo para factura B
        Property customerPhoneNumber As String
        Property orderTotal As Decimal?
        Property coupon As String
        Property orderStatus As String
        Property subtotal As Decimal?
        Property discountAmount As Decimal?
        Property tordatiasUsados As Decimal?
        Property discountProduct As Decimal?
        Property subTotalWithDiscount As Decimal?
        Property taxAmount As Decimal?
        Property shippingAmount As Decimal?
        Property paymentMethod As String 'En forma de pago y código puerta de pago
        Property paymentFeeAmount As Decimal?

        Property shippingAddressId As Integer?
        Property shippingAddress As ent_zalritix.Address
        Property billingAddressId As Integer?
        Property billingAddress As ent_zalritix.Address

        Property orderItems As List(Of ent_zalritix.orderItem)

        Property subOrderIds As List(Of Integer)
        Property isMasterOrder As Boolean


        Property orderNote As String
        Property fechaEnvioSeleccionada As String
        ''' <summary>
        ''' Parses fechaEnvioSeleccionada with DateTime.TryParse under the current culture. If the
        ''' text is Nothing or cannot be parsed, for example "abc", the getter returns Nothing,
        ''' which as a DateTime is DateTime.MinValue.
        ''' </summary>
        Public ReadOnly Property vFechaEnvioStr As DateTime
            Get
                Dim resultDate As DateTime
                Dim successful = DateTime.TryParse(fechaEnvioSeleccionada, resultDate)
                If successful Then
                    Return resultDate
                Else
                    Return Nothing
                End If
            End Get
        End Property
        Property franjaHoraria As String  'NO SIRVE PARA NADA
        Property horaDeEntregaId As Integer
        Property datosAdicionales As datos_adicionales


        Property createdOn As String


        ''' <summary>
        ''' Same exact-type check as in User: only a modEntities.carrito replaces the wrapped cart.
        ''' </summary>
        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return carrito
            End Get
            Set(value As Object)
                If value.GetType Is GetType(modEntities.carrito) Then
                    carrito = value
                End If
            End Set
        End Property
        Public Property lstFiles As List(Of api_zalritix.file) Implements IWebObject.lstFiles
            Get
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))

            End Set
        End Property
        Public Property lstFilesToDelete As List(Of api_zalritix.file) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))

            End Set
        End Property
        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return "La orden"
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
        ''' Empty body: nothing is copied from the cart, and even ErpObject is not set here, so
        ''' callers must assign ErpObject themselves.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
        End Sub

        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
            ' The web id goes into carrito.vIdWebAdic, then the cart is saved inside the session
            ' transaction, as in User.
            carrito.vIdWebAdic = idWeb
            carrito.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        ''' <summary>
        ''' The body sets no return value, so the function returns Nothing.
        ''' </summary>
        Public Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters

        End Function

        Public Function GetWebObject() As Object Implements IWebObject.GetWebObject
            ' Sends only status and note. If npStatusId was never set, status goes out as 0 and
            ' note as Nothing.
            Return New With {.status = npStatusId, .note = npChangeStatusNote}
        End Function

        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            ' Always passes and leaves strErrors untouched.
            Return True
        End Function
    End Class


End Class
End Namespace
