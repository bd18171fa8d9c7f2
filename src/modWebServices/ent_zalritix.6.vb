' Converts ERP entities (propiedad_valor, producto, deposito) into objects that are serialized to
' JSON for the zalritix web API. product_option and warehouse implement IWebObject:
' LoadFromErpObject fills their fields from the entity, RequiredFields checks them, GetWebObject
' builds the body, and UpdateIdWeb writes the returned web id back to the entity and saves it.
' LoadFromErpObject therefore has to run before the other calls. The shared helpers build options,
' variations and option combinations from a parent product's active children. They pick the
' property named by Param_NOMBRE_PROPIEDAD_VARIACION_PRODUCTO and take the option value from the
' text after "|" in each child's descripcion.
Imports System.IO
Imports modEntities
Imports modEnumeradores
Imports modFunciones
Imports modRecursos
Imports Newtonsoft
Imports Newtonsoft.Json

Namespace modWebServices
Partial Public Class ent_zalritix

    Partial Public Class product_attribute_group
        Implements IWebObject

        ''' <summary>
        ''' Collects the labels of missing fields and returns True only when the list is empty. On
        ''' failure strErrors becomes Propiedad.id, then " - ", the joined labels, a period and a
        ''' CRLF, so results from several objects can be appended one after another.
        ''' </summary>
        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim lstErrors As New List(Of String)
            If String.IsNullOrWhiteSpace(name) Then lstErrors.Add("nombre")

            ' With no errors, Join returns an empty string, so a successful check also clears
            ' whatever strErrors held before.
            strErrors = String.Join(", ", lstErrors)
            If lstErrors.Any Then strErrors = Propiedad.id & " - " & strErrors & "." & vbCrLf
            Return lstErrors.Count = 0
        End Function

        ''' <summary>
        ''' No query parameters are produced; the caller gets an empty dictionary.
        ''' </summary>
        Public Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            'nothing
            Dim lstParams As New Dictionary(Of String, Object)
            Return lstParams
        End Function

    End Class

    Public Class product_option
        Implements IWebObject

        ''' <summary>
        ''' Backing field for PropiedadValor. JsonIgnore keeps the ERP entity out of the serialized
        ''' payload.
        ''' </summary>
        <JsonIgnore>
        Private _PropiedadValor As modEntities.propiedad_valor

        <JsonIgnore>
        Public Property PropiedadValor As modEntities.propiedad_valor
            Get
                ' Created on first read, so ErpObject, UpdateIdWeb and RequiredFields always get
                ' an instance, even before LoadFromErpObject runs.
                If _PropiedadValor Is Nothing Then _PropiedadValor = New modEntities.propiedad_valor
                Return _PropiedadValor
            End Get
            Set(value As modEntities.propiedad_valor)
                _PropiedadValor = value
            End Set
        End Property

        Public Property id As Integer?
        Public Property name As String
        Public Property displayType As String
        Public Property values As List(Of product_option_value)

        <JsonIgnore>
        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return PropiedadValor
            End Get
            Set(value As Object)
                ' The match is on the exact type, so a value of any other type is ignored. The
                ' value must not be Nothing, because GetType is called on it.
                If value.GetType Is GetType(modEntities.propiedad_valor) Then PropiedadValor = value
            End Set
        End Property

        <JsonIgnore>
        Public Property lstFiles As List(Of api_zalritix.file) Implements IWebObject.lstFiles
            Get
                ' Each read returns a new empty list and the setter discards its input, so an
                ' option never carries files.
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))

            End Set
        End Property

        <JsonIgnore>
        Public Property lstFilesToDelete As List(Of api_zalritix.file) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))

            End Set
        End Property

        <JsonIgnore>
        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return "la propiedad-valor"
            End Get
        End Property

        ''' <summary>
        ''' These three flags make the payload go in the request body and not as parameters, with
        ''' the id included when updating.
        ''' </summary>
        <JsonIgnore>
        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return False
            End Get
        End Property

        <JsonIgnore>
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
        ''' Takes id from the entity's stored web id (vIdWebAdic), so an option keeps the same web
        ''' identity across runs. values starts empty here and is filled by getOptionsFromProducto.
        ''' Objects of any other type leave the option unchanged.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(modEntities.propiedad_valor) Then
                Dim Pv As modEntities.propiedad_valor = o
                PropiedadValor = o
                id = Pv.vIdWebAdic
                name = Pv.nombre
                displayType = "text"
                values = New List(Of product_option_value)
            End If
        End Sub

        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
            ' The entity is saved on the session's shared connection and transaction, so the new
            ' web id persists only if the caller's transaction commits.
            PropiedadValor.vIdWebAdic = idWeb
            PropiedadValor.Update(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
        End Sub

        ''' <summary>
        ''' Builds one option per distinct web id of the variation property among the active
        ''' children, and each child adds one value. Example: the setting is "Color" and the
        ''' children are "Remera | Rojo" and "Remera | Azul", both with a valor whose vIdWebAdic is
        ''' 7. The result is one option with id 7 and value keys "Rojo" and "Azul". An empty setting
        ''' returns an empty list.
        ''' </summary>
        Public Shared Function getOptionsFromProducto(o As producto) As List(Of product_option)
            Dim lstOptions As New List(Of product_option)
            Dim paramNomProp As String = cfg_Configuracion.Param_NOMBRE_PROPIEDAD_VARIACION_PRODUCTO
            If Not String.IsNullOrWhiteSpace(paramNomProp) Then
                ' When the product has a parent (padre_producto_id > 0), nothing is added and the
                ' list comes back empty.
                If o.padre_producto_id > 0 Then
                    ' si es variacion, obtengo las opciones y combinaciones del padre
                Else
                    'si es padre, tomo los valores de las variaciones
                    For Each p As producto In o.vLstProductosHijosActivos
                        ' The property name is compared after upper-casing and trimming both
                        ' sides, and only the first match is used.
                        Dim Pp As propiedad_producto = p.lst_PropiedadProducto.Find(Function(x) x.vNombreProp.ToUpper.Trim = paramNomProp.ToUpper.Trim)
                        If Pp IsNot Nothing _
                            AndAlso Pp.valor <> "" Then
                            ' Options are grouped only by web id, so different valores that share
                            ' the same vIdWebAdic end up in one option.
                            Dim Option1 As product_option = lstOptions.Find(Function(x) x.id = Pp.Propiedad_valor.vIdWebAdic)
                            If Option1 Is Nothing Then
                                Option1 = New product_option
                                Option1.LoadFromErpObject(Pp.Propiedad_valor)
                                lstOptions.Add(Option1)
                            End If
                            Dim Value1 As New product_option_value
                            ' If there is no "|", IndexOf returns -1 and Substring(0) keeps the
                            ' whole description, which is then trimmed.
                            Dim indice As Integer = p.descripcion.IndexOf("|")
                            Value1.key = p.descripcion.Substring(indice + 1).Trim
                            Option1.values.Add(Value1)
                        End If
                    Next
                End If
            End If

            Return lstOptions
        End Function

        Public Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            'nothing
            Dim lstParams As New Dictionary(Of String, Object)
            Return lstParams
        End Function

        Public Function GetWebObject() As Object Implements IWebObject.GetWebObject
            ' The short form sends only id and name. GetWebObjectFull adds displayType and values.
            Return New With {.id = id, .name = name}
        End Function

        Public Function GetWebObjectFull() As Object
            ' values must be set before this call, as LoadFromErpObject does. Otherwise ToArray
            ' fails on Nothing.
            Return New With {.id = id, .name = name, .displayType = displayType, .values = values.ToArray}
        End Function

        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim lstErrors As New List(Of String)
            If String.IsNullOrWhiteSpace(name) Then lstErrors.Add("valor")

            strErrors = String.Join(", ", lstErrors)
            ' Same message format as above, prefixed with the propiedad_valor's id and using the
            ' label "valor".
            If lstErrors.Any Then strErrors = PropiedadValor.id & " - " & strErrors & "." & vbCrLf
            Return lstErrors.Count = 0
        End Function

    End Class

    ''' <summary>
    ''' key gets the description suffix. display is never set in this code, so it stays Nothing.
    ''' </summary>
    Public Class product_option_value
        Public Property key As String
        Public Property display As String
    End Class

    Public Class product_variation

        Public Property id As Integer?
        Public Property name As String
        Public Property normalizedName As String
        Public Property sku As String
        Public Property gtin As String
        Public Property price As Decimal?
        Public Property oldPrice As Decimal?
        Public Property thumbnailImageUrl As String
        Public Property newImages As List(Of api_zalritix.file)
        Public Property imageUrls As List(Of String)
        Public Property optionCombinations As List(Of product_option_combination)

        ''' <summary>
        ''' Adds one variation per active child with no check of the configured property, unlike the
        ''' option helpers. A child without that property still appears, with an empty
        ''' optionCombinations.
        ''' </summary>
        Public Shared Function getVariationsFromProducto(o As producto) As List(Of product_variation)
            Dim lstVariations As New List(Of product_variation)
            For Each p As producto In o.vLstProductosHijosActivos
                Dim Variation1 As New product_variation
                ' id is the child's stored web id, sku is its barcode (cod_bar) and price is
                ' vPrecioVta.
                Variation1.id = p.vIdWebAdic
                Variation1.name = p.descripcion
                Dim indice As Integer = p.descripcion.IndexOf("|")
                ' Same suffix rule as the option values, so normalizedName matches the key added
                ' by getOptionsFromProducto.
                Variation1.normalizedName = p.descripcion.Substring(indice + 1).Trim
                Variation1.sku = p.cod_bar
                Variation1.price = p.vPrecioVta
                Variation1.optionCombinations = product_option_combination.getProductOptionCombinations(p)
                lstVariations.Add(Variation1)
            Next
            Return lstVariations
        End Function

        Public Function GetWebObjectFull() As Object
            ' Sends no gtin, oldPrice or image fields. optionCombinations must be non-null, which
            ' getVariationsFromProducto ensures.
            Return New With {.id = id, .name = name, .normalizedName = normalizedName, .sku = sku, .price = price, .optionCombinations = optionCombinations.ToArray}
        End Function

    End Class

    Public Class product_option_combination
        Public Property optionId As Integer?
        Public Property optionName As String
        Public Property value As String
        Public Property sortIndex As Integer?

        ''' <summary>
        ''' Returns at most one combination with sortIndex 0. It uses the same property lookup and
        ''' "|" suffix rule as getOptionsFromProducto, so optionId and value line up with that
        ''' option's id and value key. Example: "Remera | Rojo" gives value "Rojo".
        ''' </summary>
        Public Shared Function getProductOptionCombinations(prod As producto) As List(Of product_option_combination)
            Dim lstOptionCombinations As New List(Of product_option_combination)
            Dim paramNomProp As String = cfg_Configuracion.Param_NOMBRE_PROPIEDAD_VARIACION_PRODUCTO
            If Not String.IsNullOrWhiteSpace(paramNomProp) Then
                Dim Pp As propiedad_producto = prod.lst_PropiedadProducto.Find(Function(x) x.vNombreProp.ToUpper.Trim = paramNomProp.ToUpper.Trim)
                If Pp IsNot Nothing _
                            AndAlso Pp.valor <> "" Then
                    Dim optComb As New product_option_combination
                    optComb.optionId = Pp.Propiedad_valor.vIdWebAdic
                    optComb.optionName = Pp.Propiedad_valor.nombre
                    Dim indice As Integer = prod.descripcion.IndexOf("|")
                    optComb.value = prod.descripcion.Substring(indice + 1).Trim
                    optComb.sortIndex = 0
                    lstOptionCombinations.Add(optComb)
                End If
            End If
            Return lstOptionCombinations
        End Function

    End Class

    Public Class warehouse
        Implements IWebObject

        ''' <summary>
        ''' Backing field for Deposito, created on first read by the property below.
        ''' </summary>
        Private _Deposito As modEntities.deposito

        Public Property Deposito As modEntities.deposito
            Get
                If _Deposito Is Nothing Then _Deposito = New modEntities.deposito
                Return _Deposito
            End Get
            Set(value As modEntities.deposito)
                _Deposito = value
            End Set
        End Property

        Public Property Id As Integer?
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

        ''' <summary>
        ''' As with product_option, only an exact deposito is accepted and value must not be
        ''' Nothing.
        ''' </summary>
        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return Deposito
            End Get
            Set(value As Object)
                If value.GetType Is GetType(modEntities.deposito) Then Deposito = value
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
                Return "El depósito"
            End Get
        End Property

        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                Return False
            End Get
        End Property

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

        ''' <summary>
        ''' o stays typed as Object, so the members after the type check are resolved late, at run
        ''' time. Every link in the chain Sector, Sucursal, Localidad, Provincia, Pais must be
        ''' present. Id takes the deposito's own id, not a stored web id, while district, province
        ''' and country use the web ids of those entities. addressId is fixed at 0 and addressLine2
        ''' is empty.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(modEntities.deposito) Then
                Deposito = o
                Id = o.id
                name = o.nombre
                addressId = 0
                contactName = o.Sector.Sucursal.nombre
                phone = o.Sector.Sucursal.telefono
                addressLine1 = o.Sector.Sucursal.direccion
                addressLine2 = ""
                city = o.Sector.Sucursal.Localidad.nombre
                zipCode = o.Sector.Sucursal.Localidad.cp
                districtId = o.Sector.Sucursal.Localidad.vIdWebAdic
                stateOrProvinceId = o.Sector.Sucursal.Localidad.Provincia.vIdWebAdic
                countryId = o.Sector.Sucursal.Localidad.Provincia.Pais.vIdWebAdic
            End If
        End Sub

        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Deposito.vIdWebAdic = idWeb
            Deposito.Update(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
        End Sub

        ''' <summary>
        ''' Returns every field under its API key, although SendParameters reports False for this
        ''' class.
        ''' </summary>
        Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim lstParams As New Dictionary(Of String, Object)
            With lstParams
                .Add("Id", Id)
                .Add("Name", name)
                .Add("addressId", addressId)
                .Add("contactName", contactName)
                .Add("phone", phone)
                .Add("addressLine1", addressLine1)
                .Add("addressLine2", addressLine2)
                .Add("city", city)
                .Add("zipCode", zipCode)
                .Add("districtId", districtId)
                .Add("stateOrProvinceId", stateOrProvinceId)
                .Add("countryId", countryId)
            End With
            Return lstParams
        End Function

        Public Overridable Function GetWebObject() As Object Implements IWebObject.GetWebObject
            ' The body always sends id 0, whatever Id holds. The method is Overridable, so a
            ' subclass can build a different body.
            Return New With {.id = 0, .name = name, .addressId = addressId, .contactName = contactName,
                    .phone = phone, .addressLine1 = addressLine1, .addressLine2 = addressLine2, .city = city,
                    .zipCode = zipCode,
                    .districtId = districtId, .stateOrProvinceId = stateOrProvinceId, .countryId = countryId}
        End Function

        Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim lstErrors As New List(Of String)
            ' Only the name is required, reported with the label "descripción" and prefixed by the
            ' deposito's id.
            If String.IsNullOrWhiteSpace(name) Then lstErrors.Add("descripción")

            strErrors = String.Join(", ", lstErrors)
            If lstErrors.Any Then strErrors = Deposito.id & " - " & strErrors & "." & vbCrLf
            Return lstErrors.Count = 0
        End Function

    End Class

End Class
End Namespace
