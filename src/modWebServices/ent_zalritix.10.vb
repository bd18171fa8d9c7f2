' Wraps three kinds of ERP records (rubro categories, marca brands and promocion_linea promotion
' lines) as IWebObject adapters for the web store API. Each class keeps its ERP entity in a lazily
' created field that ErpObject, UpdateIdWeb and RequiredFields all share. LoadFromErpObject copies
' the entity's fields into web-shaped properties, and RequiredFields checks them and builds an
' error line. LoadParameters or GetWebObject supplies the payload: category and brand report
' SendParameters true and SendBody false, while cart_rules reports the reverse. UpdateIdWeb writes
' the returned web id back to the ERP rows inside the session's connection and transaction.
Imports System.ComponentModel
Imports System.Linq.Expressions

Namespace modWebServices
Partial Public Class ent_zalritix

#Region "Categorias"
    ''' <summary>
    ''' Category adapter for a rubro; it is sent only as query parameters, so it has no body object
    ''' and no files.
    ''' </summary>
    Public Class category
        Implements IWebObject

        Private _Rubro As modEntities.rubro
        ''' <summary>
        ''' The getter never returns Nothing. If no entity was assigned, it creates an empty rubro,
        ''' so later reads of Rubro.id or writes of vIdWebAdic act on that empty object.
        ''' </summary>
        Public Property Rubro As modEntities.rubro
            Get
                If _Rubro Is Nothing Then _Rubro = New modEntities.rubro
                Return _Rubro
            End Get
            Set(value As modEntities.rubro)
                _Rubro = value
            End Set
        End Property
        ''' <summary>
        ''' Filled from the rubro's vIdWebAdic and nullable until LoadFromErpObject runs.
        ''' </summary>
        Public Property Id As Integer? ' Será el ID en la base de zalritix
        Public Property name As String
        Public Property displayOrder As Integer?
        Public Property includeInMenu As Boolean?
        Public Property isPublished As Boolean?
        Public Property parentId As Integer?

        Public Property ErpObject() As Object Implements IWebObject.ErpObject
            Get
                Return Rubro
            End Get
            Set(value As Object)
                ' Compares the exact runtime type, so a value of any other type, including a
                ' subclass, is ignored and the current Rubro is kept.
                If value.GetType Is GetType(modEntities.rubro) Then
                    Rubro = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Every get returns a new empty list and the setter discards its value, so a category
        ''' never carries files.
        ''' </summary>
        Public Property lstFiles As List(Of api_zalritix.file) Implements IWebObject.lstFiles
            Get
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))
                ' No hace falta
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of api_zalritix.file) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))
                ' No hace falta
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return "La categoría"
            End Get
        End Property

        ''' <summary>
        ''' Together with SendBody False, these flags mark the category payload as the dictionary
        ''' from LoadParameters rather than GetWebObject.
        ''' </summary>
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

        ''' <summary>
        ''' Reports that the Id is included when the object is sent as an update.
        ''' </summary>
        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' o is typed Object, so the member reads below are late-bound by name. Nothing is loaded
        ''' unless o is exactly a rubro.
        ''' </summary>
        Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject

            If o.GetType Is GetType(modEntities.rubro) Then
                Me.Rubro = o
                Me.Id = o.vIdWebAdic
                Me.name = o.descripcion
                Me.displayOrder = o.orden
                Me.includeInMenu = o.vEnMenuWebAdic
                Me.isPublished = True
                ' The 0 is overwritten at once by the parent's web id. LoadParameters sends
                ' ParentId only when that value is above 0.
                Me.parentId = 0
                Me.parentId = o.Rubro_padre.vIdWebAdic
            End If

        End Sub

        ''' <summary>
        ''' Saves the web id on the rubro with the session's current connection and transaction, so
        ''' it must run while that transaction is open.
        ''' </summary>
        Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.Rubro.vIdWebAdic = idWeb
            Me.Rubro.Update(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
        End Sub

        ''' <summary>
        ''' Builds the query parameters. Reading .Value on includeInMenu and isPublished needs both
        ''' to have values, so LoadFromErpObject must run first.
        ''' </summary>
        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim lst As New Dictionary(Of String, Object)
            With lst
                .Add("Id", Me.Id)
                ' The slug is the plain name, with no space replacement as in brand.
                .Add("Slug", Me.name)
                .Add("Name", Me.name)
                .Add("DisplayOrder", Me.displayOrder)
                ' Booleans are sent as the lowercase strings "true" and "false".
                .Add("IncludeInMenu", IIf(Me.includeInMenu.Value, "true", "false"))
                .Add("IsPublished", IIf(Me.isPublished.Value, "true", "false"))

                ' A Nothing parentId makes this comparison Nothing, which If treats as False, so
                ' root categories send no ParentId key.
                If (Me.parentId > 0) Then
                    .Add("ParentId", Me.parentId)
                End If
            End With

            Return lst
        End Function

        ''' <summary>
        ''' Categories send no body, so there is no body object.
        ''' </summary>
        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns True and an empty strErrors when the name is present. For a blank name on rubro
        ''' 15, strErrors becomes "15 - descripción." followed by CRLF, and the result is False.
        ''' </summary>
        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim errs As New List(Of String)

            If String.IsNullOrWhiteSpace(name) Then errs.Add("descripción")

            strErrors = String.Join(", ", errs)
            If errs.Any() Then
                strErrors = Me.Rubro.id & " - " & strErrors & "." & vbCrLf
            End If

            Return errs.Count = 0
        End Function
    End Class
#End Region
#Region "Brands"
    ''' <summary>
    ''' Brand adapter for a marca, sent as query parameters. Unlike category, it keeps a real file
    ''' list.
    ''' </summary>
    Public Class brand
        Implements IWebObject

        Private _marca As modEntities.marca
        ''' <summary>
        ''' Lazily creates an empty marca, so the getter never yields Nothing.
        ''' </summary>
        Public Property Marca As modEntities.marca
            Get
                If _marca Is Nothing Then _marca = New modEntities.marca
                Return _marca
            End Get
            Set(value As modEntities.marca)
                _marca = value
            End Set
        End Property
        Public Property Id As Integer? 'Primary Key Brand Identifier
        Public Property slug As String 'Name Slug Brand
        Public Property name As String 'Name of Brand
        ''' <summary>
        ''' Always set to True by LoadFromErpObject.
        ''' </summary>
        Public Property isPublished As Boolean? 'Se los pone automaticamente cuando envia a zalritix como true

        Public Property ErpObject() As Object Implements IWebObject.ErpObject
            Get
                Return Marca
            End Get
            Set(value As Object)
                If value.GetType Is GetType(modEntities.marca) Then
                    Marca = value
                End If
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
        ''' Backing list for lstFiles, created on first read.
        ''' </summary>
        Private Property _lstFiles As List(Of api_zalritix.file)

        ''' <summary>
        ''' Unlike lstFilesToDelete, this list persists, so items added to it stay on the object.
        ''' </summary>
        Public Property lstFiles As List(Of api_zalritix.file) Implements IWebObject.lstFiles
            Get
                If _lstFiles Is Nothing Then _lstFiles = New List(Of api_zalritix.file)
                Return _lstFiles
            End Get
            Set(value As List(Of api_zalritix.file))
                _lstFiles = value
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of api_zalritix.file) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))
                ' No hace nada
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return "La marca"
            End Get
        End Property

        Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            ' Loads only when o is exactly a marca, and reads its members late-bound.
            If o.GetType Is GetType(modEntities.marca) Then
                Me.Marca = o
                Me.Id = o.vIdWebAdic
                ' Replaces only spaces. For example, "Red Line" becomes "Red_Line", and other
                ' characters pass through unchanged.
                Me.slug = o.descripcion.Replace(" ", "_")
                Me.name = o.descripcion
                Me.isPublished = True
            End If
        End Sub

        ''' <summary>
        ''' Persists the web id on the marca inside the session transaction.
        ''' </summary>
        Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.Marca.vIdWebAdic = idWeb
            Me.Marca.Update(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
        End Sub

        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim lst As New Dictionary(Of String, Object)
            With lst
                .Add("Id", Me.Id)
                .Add("Slug", Me.slug)
                .Add("Name", Me.name)
                ' isPublished must be set before this runs, or .Value fails. After
                ' LoadFromErpObject it is always "true".
                .Add("IsPublished", IIf(Me.isPublished.Value, "true", "false"))
            End With

            Return lst
        End Function

        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            ' Anonymous object whose property names come from the member names (slug, name,
            ' isPublished), and it leaves out Id.
            Return New With {Me.slug, Me.name, Me.isPublished}
        End Function

        ''' <summary>
        ''' Lists each blank field. With both missing on marca 7, strErrors becomes "7 - codigo
        ''' interno, descripción." plus CRLF.
        ''' </summary>
        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim errs As New List(Of String)
            If String.IsNullOrWhiteSpace(Me.slug) Then errs.Add("codigo interno")
            If String.IsNullOrWhiteSpace(Me.name) Then errs.Add("descripción")

            strErrors = String.Join(", ", errs)
            If errs.Any() Then
                strErrors = Me.Marca.id & " - " & strErrors & "." & vbCrLf
            End If

            Return errs.Count = 0
        End Function
    End Class
#End Region

#Region "CartRules"
    ''' <summary>
    ''' Cart-rule adapter built from one promotion line. All lines of the same promotion that share
    ''' its coupon code become a single web rule, sent as a JSON-style body.
    ''' </summary>
    Public Class cart_rules
        Implements IWebObject

        Private _PromocionLinea As modEntities.promocion_linea
        ''' <summary>
        ''' Lazily creates an empty promocion_linea when none was assigned.
        ''' </summary>
        Public Property PromocionLinea As modEntities.promocion_linea
            Get
                If _PromocionLinea Is Nothing Then _PromocionLinea = New modEntities.promocion_linea
                Return _PromocionLinea
            End Get
            Set(value As modEntities.promocion_linea)
                _PromocionLinea = value
            End Set
        End Property
        Public Property Id As Integer?
        Public Property name As String
        Public Property description As String
        ''' <summary>
        ''' Computed from the promotion's discharge flag and the line's aplicable field.
        ''' </summary>
        Public Property isActive As Boolean? 'Activa si la promoción no está dada de baja y el campo “aplicable” no está vacío
        Public Property startOn As String 'Inicio
        Public Property endOn As String 'Final
        Public Property isCouponRequired As Boolean 'El campo “codigo” no está vacío
        Public Property couponCode As String 'Codigo
        Public Property ruleToApply As String 'Puede ser by_percent y cart_fixed
        Public Property discountAmount As Decimal 'Descuento
        Public Property maxDiscountAmount As Decimal 'Tope Descuento
        Public Property discountStep As Integer? 'Se envía 0
        Public Property usageLimitPerCoupon As Integer? 'Limite Total 
        Public Property usageLimitPerCustomer As Integer? 'Limite por cliente
        ''' <summary>
        ''' Holds anonymous objects with an id member, not bare integers.
        ''' </summary>
        Public Property products As Object() 'Ids web de los productos de las líneas de la promoción
        Public Property userIds As Integer() 'Ids web de las entidades de las líneas de la promoción

        Public Property ErpObject() As Object Implements IWebObject.ErpObject
            Get
                Return PromocionLinea
            End Get
            Set(value As Object)
                If value.GetType Is GetType(modEntities.promocion_linea) Then
                    PromocionLinea = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The payload goes as a body from GetWebObject. The parameter dictionary stays empty.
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

        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        Private Property _lstFiles As List(Of api_zalritix.file)

        Public Property lstFiles As List(Of api_zalritix.file) Implements IWebObject.lstFiles
            Get
                If _lstFiles Is Nothing Then _lstFiles = New List(Of api_zalritix.file)
                Return _lstFiles
            End Get
            Set(value As List(Of api_zalritix.file))
                _lstFiles = value
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of api_zalritix.file) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))
                ' No hace nada
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return "La línea de promoción"
            End Get
        End Property

        ''' <summary>
        ''' Loads only for an exact promocion_linea. Reads are late-bound, and the name and dates
        ''' come from the parent promotion.
        ''' </summary>
        Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(modEntities.promocion_linea) Then
                Me.PromocionLinea = o
                'Se arman los datos con los que se crearan los cupones
                Me.Id = o.vIdWebAdic
                Me.name = o.Promocion.descripcion
                Me.description = o.descripcion
                Me.isActive = Not o.Promocion.vDadaDeBaja AndAlso Not String.IsNullOrWhiteSpace(o.aplicable)
                ' Dates are sent as "yyyy-MM-dd", with no time part.
                Me.startOn = o.Promocion.fecha_inicio.ToString("yyyy-MM-dd")
                Me.endOn = o.Promocion.fecha_fin.ToString("yyyy-MM-dd")
                ' Always True, regardless of whether codigo is filled. RequiredFields rejects a
                ' blank code.
                Me.isCouponRequired = True 'El campo “codigo” no está vacío
                Me.couponCode = o.codigo 'Codigo
                ' Only a tipo of exactly "PORCENTAJE" gives "by_percent". Any other value,
                ' including an empty one, gives "cart_fixed".
                Me.ruleToApply = IIf(o.tipo = "PORCENTAJE", "by_percent", "cart_fixed")
                Me.discountAmount = o.descuento
                Me.maxDiscountAmount = o.tope
                Me.discountStep = 0
                Me.usageLimitPerCoupon = o.vLimiteUsoTotalAdic
                Me.usageLimitPerCustomer = o.vLimiteUsoXCliAdic

                ' Se arman las listas de productos y usarios
                Dim lstPls As List(Of modEntities.promocion_linea) = CType(o, modEntities.promocion_linea).Promocion.lstPromocionLinea.FindAll(Function(x) x.EstadoFila <> "D" AndAlso Not String.IsNullOrWhiteSpace(x.aplicable) AndAlso x.codigo = CType(o, modEntities.promocion_linea).codigo)
                ' Takes every line with a product and does not filter on the product's web id. For
                ' example, lines with web ids 101 and 0 yield two entries, {id=101} and {id=0}.
                Me.products = (From pl In lstPls
                               Where pl.producto_id > 0
                               Select New With {.id = pl.Producto.id_web}).ToArray
                ' Unlike products, keeps only entities that already have a web id above 0, so
                ' unsynced customers are dropped.
                Me.userIds = (From pl In lstPls
                          Where pl.entidad_id > 0 AndAlso pl.Entidad.id_web > 0
                          Select pl.Entidad.id_web).ToArray
            End If
        End Sub

        Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
            ' Writes the web id to every line with this codigo, including lines marked "D" or with
            ' a blank aplicable that the load filter skipped. Each row is updated separately in
            ' the session transaction.
            For Each pl In Me.PromocionLinea.Promocion.lstPromocionLinea.FindAll(Function(x) x.codigo = Me.PromocionLinea.codigo)
                pl.vIdWebAdic = idWeb
                pl.Update(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
            Next
        End Sub

        ''' <summary>
        ''' Returns an empty dictionary because the data goes in the body.
        ''' </summary>
        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim lst As New Dictionary(Of String, Object)

            ' Los enviamos como body, no como parámetros
            With lst

            End With

            Return lst
        End Function

        ''' <summary>
        ''' The body carries every rule field, with property names taken from the member names, and
        ''' includes Id since EnviaIdEnPut is True.
        ''' </summary>
        Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {Me.Id, Me.name, Me.description, Me.isActive, Me.startOn, Me.endOn, Me.isCouponRequired, Me.couponCode,
                    Me.ruleToApply, Me.discountAmount, Me.maxDiscountAmount, Me.discountStep, Me.usageLimitPerCoupon, Me.usageLimitPerCustomer,
                    Me.products, Me.userIds}
        End Function

        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim errs As New List(Of String)

            If String.IsNullOrWhiteSpace(Me.couponCode) Then errs.Add("código de cupón")

            strErrors = String.Join(", ", errs)
            If errs.Any() Then
                strErrors = Me.PromocionLinea.id & " - " & strErrors & "." & vbCrLf
            End If

            Return errs.Count = 0
        End Function

    End Class

#End Region

End Class
End Namespace
