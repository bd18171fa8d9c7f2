' Maps an ERP product entity onto a web-side product object and flattens it into a parameter
' dictionary for sending. LoadFromErpObject reads the entity, mostly through late binding, and
' fills the fields: list and promotional price, expiration, visibility, brand, categories, combo
' links, the publish flag and limits. It hands options, variations, attributes and files to helper
' methods. LoadParameters then emits only the non-null fields under "Product." keys. A shared mode
' string set by SetModoEspecial applies to every instance and decides whether the object goes out
' as parameters or as a body.
Imports modEntities
Imports modFunciones
Imports Newtonsoft
Imports Newtonsoft.Json

Namespace modWebServices
Partial Public Class ent_zalritix

     Partial Public Class product
        Implements IWebObject

        Private Property _producto As modEntities.producto
        ''' <summary>
        ''' The getter creates an empty entity on first read, so ErpObject and LoadParameters never
        ''' see Nothing here unless the setter stores it.
        ''' </summary>
        Public Property producto As modEntities.producto
            Get
                If _producto Is Nothing Then _producto = New modEntities.producto
                Return _producto
            End Get
            Set(value As modEntities.producto)
                _producto = value
            End Set
        End Property

        Public Property Id As Integer? 'Not required. Represents ERP product code. If set, it should be unique for each product.
        Public Property price As Decimal?
        Public Property oldPrice As Decimal?
        Public Property specialPrice As Decimal?
        Public Property specialPriceStart As String 'Consider datetime format 2018-12-31 11:59:59
        Public Property specialPriceEnd As String 'Consider datetime format 2018-12-31 11:59:59
        Public Property isVisibleIndividually As Boolean?
        Public Property isCallForPricing As Boolean?
        Public Property isAllowToOrder As Boolean?
        Public Property name As String
        Public Property slug As String
        Public Property metaTitle As String
        Public Property metaKeywords As String
        Public Property metaDescription As String
        Public Property sku As String
        Public Property gtin As String 'Codigo de Barras
        Public Property shortDescription As String
        Public Property description As String
        Public Property specification As String
        Public Property isPublished As Boolean?
        Public Property isFeatured As Boolean?
        Public Property StockTrackingIsEnabled As Boolean?
        ''' <summary>
        ''' Initialised once per instance; LoadFromErpObject appends to this list rather than
        ''' replacing it.
        ''' </summary>
        Public Property categoryIds As New List(Of String)
        Public Property attributes As New List(Of product_attribute)
        Public Property options As New List(Of product_option)
        Public Property variations As New List(Of product_variation)
        Public Property thumbnailImageUrl As String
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

        Private Property _lstFiles As List(Of api_zalritix.file)
        ''' <summary>
        ''' Created empty on first read, so callers can add files without a null check.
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

        Private Property _lstFilesToDelete As List(Of api_zalritix.file)
        ''' <summary>
        ''' Unlike lstFiles, this getter has no lazy creation and returns Nothing until something
        ''' assigns it.
        ''' </summary>
        Public Property lstFilesToDelete As List(Of api_zalritix.file) Implements IWebObject.lstFilesToDelete
            Get
                Return _lstFilesToDelete
            End Get
            Set(value As List(Of api_zalritix.file))
                _lstFilesToDelete = value
            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return "El producto"
            End Get
        End Property

        ''' <summary>
        ''' Exposes the wrapped entity through the interface; the getter goes through producto, so
        ''' it always yields an instance.
        ''' </summary>
        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return producto
            End Get
            Set(value As Object)
                ' The type must be exactly producto; values of any other runtime type are ignored
                ' and the current entity is kept.
                If value.GetType Is GetType(modEntities.producto) Then
                    producto = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The value is stored in a shared field, so it switches the send mode for every product
        ''' instance at once until it is set again.
        ''' </summary>
        Public Shared Sub SetModoEspecial(valor As String) 'Tecnicamente habría que hacerlo en el BeforeSaveAsync() de este objeto, pero como ese se puede llamar varias veces antes del Core, no me convence
            _ModoEspecial = valor
        End Sub
        ''' <summary>
        ''' SendParameters and SendBody read the same mode and always return opposite values, so
        ''' exactly one transport is chosen. For example, "OPCIONES" gives body only, while an unset
        ''' or other mode gives parameters only.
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
        ''' <summary>
        ''' Always True, so the id goes along on updates regardless of the mode.
        ''' </summary>
        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The parameter is Object, so most reads are late-bound and depend on the runtime members
        ''' of the entity; the CType calls reach the same producto members with early binding.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            producto = o
            ' The web id comes from the entity's vIdWebAdic value; LoadParameters sends it only
            ' when it is non-zero.
            Id = o.vIdWebAdic
            isAllowToOrder = True
            name = o.descripcion
            description = CType(o, modEntities.producto).vDetalleHtml
            ' The slug is the description with spaces turned into underscores, e.g. "Agua Mineral
            ' 500" becomes "Agua_Mineral_500"; other characters pass through unchanged.
            slug = o.descripcion.Replace(" ", "_")
            sku = o.cod_bar
            metaDescription = o.seo_descripcion
            metaKeywords = o.tags
            ' The SEO title is used only when it has visible text; otherwise the plain description
            ' serves as the meta title.
            If Not String.IsNullOrWhiteSpace(o.seo_titulo) Then
                metaTitle = o.seo_titulo
            Else
                metaTitle = o.descripcion
            End If

            ' The list price is held in a separate variable so the promotion branch can compare
            ' the discounted price against it.
            Dim preciodeLista As Object = o.vPrecioVta
            price = preciodeLista

            '20220729 - Lei el "promo pronto consumo" y sale la fecha de vencimiento.
            specialPrice = 0
            ' Defaults of 0 and empty strings are not Nothing, so LoadParameters still sends them;
            ' a product with no current promotion thus clears any earlier special price and
            ' expiration.
            specialPriceStart = ""
            specialPriceEnd = ""
            hasExpiration = False
            expirationDate = ""
            '/20220729 - Lei el "promo pronto consumo" y sale la fecha de vencimiento.

            isBBB = CType(o, modEntities.producto).vEsBBB
            IsNovedad = CType(o, modEntities.producto).vEsNOVEDAD

            ' Looks up the promotion line currently applying to this product by its ERP id.
            Dim PromoLinea As promocion_linea = promocion_linea.getPromocionLineaActualByProducto(producto.id, Nothing, Nothing)
            ' The promotion applies only when a line exists with a positive id and the
            ' vPrecioEspecialAdic flag set. Its end must also either hold the type's default value
            ' or come on or after its start, so a line with no end date passes.
            If PromoLinea IsNot Nothing AndAlso PromoLinea.id > 0 AndAlso (PromoLinea.vFinPromo = dbCOLUMNS.[getDefaultValue](PromoLinea.vFinPromo.GetType) OrElse PromoLinea.inicioPromo <= PromoLinea.vFinPromo) AndAlso PromoLinea.vPrecioEspecialAdic Then
                Dim nuevoPrecioVenta As Decimal = promocion_linea.CalcularDescuento(PromoLinea, preciodeLista)
                ' A discount that leaves the price unchanged sets no special price. For example, a
                ' list price of 100 that comes back as 100 keeps specialPrice at 0 and the dates
                ' empty.
                If nuevoPrecioVenta <> preciodeLista Then
                    specialPrice = nuevoPrecioVenta
                    specialPriceStart = FechaHoraDesdeInicio(PromoLinea.Promocion.fecha_inicio).ToShortDateString
                    specialPriceEnd = FechaHoraHastaFin(PromoLinea.Promocion.fecha_fin)
                End If

                '20220729
                If PromoLinea.Promocion.tipo = "PRONTO CONSUMO" Then
                    ' Left at the default DateTime when no lot is found, yet hasExpiration is
                    ' still set to True below.
                    Dim expirationDateTimeValue As New DateTime
                    ' The expiration comes from the first lot of the product itself; only when it
                    ' has no lots does the code fall back to the first lot of its first active
                    ' child.
                    If CType(o, modEntities.producto).lstProductoLote Is Nothing OrElse CType(o, modEntities.producto).lstProductoLote.Count = 0 Then
                        If CType(o, modEntities.producto).vLstProductosHijosActivos.Any AndAlso CType(o, modEntities.producto).vLstProductosHijosActivos.First.lstProductoLote IsNot Nothing AndAlso CType(o, modEntities.producto).vLstProductosHijosActivos.First.lstProductoLote.Any Then
                            expirationDateTimeValue = FechaHoraHastaFin(CType(o, modEntities.producto).vLstProductosHijosActivos.First.lstProductoLote.First.vencimiento)
                        End If
                    Else
                        expirationDateTimeValue = FechaHoraHastaFin(CType(o, modEntities.producto).lstProductoLote.First.vencimiento)
                    End If
                    hasExpiration = True
                    expirationDate = expirationDateTimeValue
                End If
                '/20220729
            End If

            ' Only products with no parent (padre_producto_id = 0) are visible on their own; child
            ' products are flagged as not individually visible.
            isVisibleIndividually = CType(o, modEntities.producto).padre_producto_id = 0
            If o.marca_id > 0 AndAlso o.MarKa.vIdWebAdic > 0 Then
                brandId = o.MarKa.vIdWebAdic
            End If

            ' Sends the web ids of the category and each of its parents, skipping any entry whose
            ' web id is 0 or less; nothing is sent unless the product's own category has a web id.
            If o.rubro_id > 0 AndAlso CType(o, modEntities.producto).Rubro.vIdWebAdic > 0 Then
                For Each rub As modEntities.rubro In CType(o, modEntities.producto).Rubro.lstRubroYPadres
                    If rub.vIdWebAdic > 0 Then
                        categoryIds.Add(rub.vIdWebAdic)
                    End If
                Next
            End If

            ' For combos, related products are replaced with one link per component, each carrying
            ' the component's ERP product id and description.
            If CType(o, modEntities.producto).v_EsCombo Then
                relatedProducts = New List(Of product_link)
                For Each Combo As combo_producto In CType(o, modEntities.producto).Combo.lstComboProducto
                    relatedProducts.Add(New product_link With {.id = Combo.producto_id, .isPublished = True, .name = Combo.Producto.descripcion})
                Next
            End If

            ' A product is published only with a positive sale price and at least one photo that
            ' is an image; a zero price forces False whatever the photos are.
            isPublished = If(CType(o, modEntities.producto).vPrecioVta > 0, CType(o, modEntities.producto).vLstFotos.Exists(Function(x) x.vEsImagen), False)

            isFeatured = CType(o, modEntities.producto).vEsDestacado
            CantidadLimite = CType(o, modEntities.producto).vProductoSucursalActual.cantidad_limite
            ' A limit of 0 becomes Nothing, so LoadParameters leaves the key out instead of
            ' sending zero.
            If CantidadLimite = 0 Then CantidadLimite = Nothing
            StockTrackingIsEnabled = True
            taxClassId = 1
            ' Options, variations and attributes are built by their own classes from the typed
            ' entity; LoadParameters sends options and variations as JSON strings but does not
            ' send attributes.
            options = product_option.getOptionsFromProducto(CType(o, modEntities.producto))
            variations = product_variation.getVariationsFromProducto(CType(o, modEntities.producto))
            attributes = product_attribute.getAttributesFromProducto(CType(o, modEntities.producto))

            ' Both file lists are filled last, after producto has been set at the top of this
            ' method.
            lstFiles = getFilesFromProducto()
            lstFilesToDelete = getFilesToDeleteFromProducto()
        End Sub

        ''' <summary>
        ''' Builds the key-value set the caller sends; every scalar is added only when it is not
        ''' Nothing, so unset nullable fields never overwrite remote values.
        ''' </summary>
        Public Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim hActualizables As New Dictionary(Of String, Object)

            With hActualizables
                ' Integer-to-Boolean conversion makes this true only for a non-zero id; the id
                ' then goes in twice, once bare and once under the Product prefix.
                If Id IsNot Nothing AndAlso Id Then
                    hActualizables.Add("id", Id)
                    hActualizables.Add("Product.Id", Id)
                End If
                If price IsNot Nothing Then hActualizables.Add("Product.Price", price)
                If oldPrice IsNot Nothing Then hActualizables.Add("Product.oldPrice", oldPrice)
                If specialPrice IsNot Nothing Then hActualizables.Add("Product.specialPrice", specialPrice)
                If specialPriceStart IsNot Nothing Then hActualizables.Add("Product.specialPriceStart", specialPriceStart)
                If specialPriceEnd IsNot Nothing Then hActualizables.Add("Product.specialPriceEnd", specialPriceEnd)
                If isVisibleIndividually IsNot Nothing Then hActualizables.Add("Product.isVisibleIndividually", isVisibleIndividually)
                If isCallForPricing IsNot Nothing Then hActualizables.Add("Product.isCallForPricing", isCallForPricing)
                If isAllowToOrder IsNot Nothing Then hActualizables.Add("Product.IsAllowToOrder", isAllowToOrder)
                If name IsNot Nothing Then hActualizables.Add("Product.Name", name)
                If slug IsNot Nothing Then hActualizables.Add("Product.Slug", slug)
                If metaTitle IsNot Nothing Then hActualizables.Add("Product.metaTitle", metaTitle)
                If metaKeywords IsNot Nothing Then hActualizables.Add("Product.metaKeywords", metaKeywords)
                If metaDescription IsNot Nothing Then hActualizables.Add("Product.metaDescription", metaDescription)
                If sku IsNot Nothing Then hActualizables.Add("Product.Sku", sku)
                If gtin IsNot Nothing Then hActualizables.Add("Product.gtin", gtin)
                If shortDescription IsNot Nothing Then hActualizables.Add("Product.shortDescription", shortDescription)
                If description IsNot Nothing Then hActualizables.Add("Product.description", description)
                If specification IsNot Nothing Then hActualizables.Add("Product.specification", specification)
                If isPublished IsNot Nothing Then hActualizables.Add("Product.IsPublished", isPublished)
                If isFeatured IsNot Nothing Then hActualizables.Add("Product.isFeatured", isFeatured)
                If CantidadLimite IsNot Nothing Then hActualizables.Add("Product.CantidadLimite", CantidadLimite)
                If StockTrackingIsEnabled IsNot Nothing Then hActualizables.Add("Product.StockTrackingIsEnabled", StockTrackingIsEnabled)

                ' Categories are sent as an array only when at least one id is non-zero; an empty
                ' list sends no key at all.
                If categoryIds IsNot Nothing AndAlso categoryIds.Exists(Function(x) x <> 0) Then
                    hActualizables.Add("Product.CategoryIds", categoryIds.ToArray)
                End If

                If hasExpiration IsNot Nothing Then hActualizables.Add("Product.hasExpiration", hasExpiration)
                If expirationDate IsNot Nothing Then hActualizables.Add("Product.expirationDate", expirationDate)
                If isBBB IsNot Nothing Then hActualizables.Add("Product.isBBB", isBBB)
                If IsNovedad IsNot Nothing Then hActualizables.Add("Product.IsNovedad", IsNovedad)

                ' Serialised here to JSON text, so these go out as string values rather than
                ' nested structures.
                If options IsNot Nothing Then hActualizables.Add("Product.Options", Newtonsoft.Json.JsonConvert.SerializeObject(options))
                If variations IsNot Nothing Then hActualizables.Add("Product.Variations", Newtonsoft.Json.JsonConvert.SerializeObject(variations))

                If thumbnailImageUrl IsNot Nothing Then hActualizables.Add("Product.thumbnailImageUrl", thumbnailImageUrl)
                ' Deleted media are taken from the entity's photos rather than from
                ' deletedMediaIds: only photos flagged vBaja that already have a web id (> 0) are
                ' listed.
                Dim deletedPhotos() As Integer = producto.lst_Foto.FindAll(Function(x) x.vBaja AndAlso x.vIdWebAdic > 0).Select(Function(x) x.vIdWebAdic).ToArray
                If deletedPhotos IsNot Nothing AndAlso deletedPhotos.Any Then hActualizables.Add("Product.DeletedMediaIds", deletedPhotos)

                If brandId IsNot Nothing Then hActualizables.Add("Product.BrandId", brandId)
                If taxClassId IsNot Nothing Then hActualizables.Add("Product.taxClassId", taxClassId)

                ' Added as a list object, unlike options and variations, and only when there is at
                ' least one link.
                If relatedProducts.Any Then hActualizables.Add("Product.relatedProducts", relatedProducts)

            End With

            ' Keys are added with Add, so each key must appear once; adding the same key a second
            ' time would throw.
            Return hActualizables
        End Function

    End Class


End Class
End Namespace
