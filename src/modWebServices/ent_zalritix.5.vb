' Turns ERP products, prices and properties into the anonymous objects sent to the Zalritix web
' service, and writes the web ids it returns back onto the ERP entities. Each class implements
' IWebObject. LoadFromErpObject copies fields from an ERP entity, RequiredFields checks them,
' GetWebObject builds the payload, and UpdateIdWeb saves the assigned id through the session's
' shared connection and transaction. Attributes and attribute groups both come from one propiedad
' whose name is split on a separator: the text before it names the group and the text after it
' names the attribute. The product class also collects the image and document bytes to upload or
' delete, and switches its payload by a special mode.
Imports modEntities
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports Telerik.WinControls.UI.Localization
Imports modWebServices.api_zalritix

Namespace modWebServices
Partial Public Class ent_zalritix

    Partial Public Class product
        Implements IWebObject


#Region "Properties"

        ''' <summary>
        ''' The payload depends on _ModoEspecial. Each mode maps one child collection through that
        ''' child's GetWebObjectFull and returns an array. With any other mode the function reaches
        ''' its end without Return, so the caller receives Nothing.
        ''' </summary>
        Public Function GetWebObject() As Object Implements IWebObject.GetWebObject

            'si vino por params en este modo hace otra cosa...
            Select Case _ModoEspecial
                ' For example, a product with two options returns a two-element array, each
                ' element holding one option's full web object.
                Case "OPCIONES"
                    Dim lstOpciones As New List(Of Object)

                    For Each o As ent_zalritix.product_option In options
                        lstOpciones.Add(o.GetWebObjectFull)
                    Next

                    Return lstOpciones.ToArray

                Case "VARIACIONES"
                    Dim lstVariaciones As New List(Of Object)
                    For Each o As ent_zalritix.product_variation In variations
                        lstVariaciones.Add(o.GetWebObjectFull)
                    Next

                    Return lstVariaciones.ToArray

                Case "ATRIBUTOS"
                    Dim lstAtributos As New List(Of Object)
                    For Each o As ent_zalritix.product_attribute In attributes
                        lstAtributos.Add(o.GetWebObjectFull)
                    Next

                    Return lstAtributos.ToArray

                Case Else
            End Select

        End Function

        Public Function GetWebObjectFull() As Object
            ' A short link form carrying the same three fields as product_link.
            Return New With {.id = Id, .name = name, .isPublished = isPublished}
        End Function

        ''' <summary>
        ''' Builds the upload list from the product's photos, skipping those marked vBaja. Image
        ''' entries use two byte sources: foto for the thumbnail and fotoReal for the full image.
        ''' Other files use only fotoReal.
        ''' </summary>
        Public Function getFilesFromProducto() As List(Of api_zalritix.file)
            Dim lstFiles As New List(Of api_zalritix.file)

            Dim lst_foto As List(Of foto) = producto.vLstFotos

            If lst_foto.Any Then

                ' Both ClsFoto calls run before the loop, which reads f.foto and f.fotoReal. Any
                ' entry whose bytes are still Nothing afterwards is skipped.
                Call ClsFoto.GetWsFotos(lst_foto, True)
                Call ClsFoto.GetWsFotosReales(lst_foto, True)

                ' Only the first active image can supply the thumbnail. The flag is cleared even
                ' when that image has no thumbnail bytes, so a later image never replaces it.
                ' Example: active files image A, a document, and image B give ThumbnailImage(A),
                ' ProductImages(A), ProductDocuments(doc) and ProductImages(B).
                Dim EsPrimerFoto As Boolean = True
                For Each f As foto In lst_foto.FindAll(Function(x) x.vBaja = False)
                    If f.vEsImagen Then
                        If EsPrimerFoto Then
                            If f.foto IsNot Nothing Then lstFiles.Add(New api_zalritix.file With {.Foto = f, .field_name = "ThumbnailImage", .bytes = f.foto, .file_name = f.vAdicNombreArchivo})
                            EsPrimerFoto = False
                        End If
                        If f.fotoReal IsNot Nothing Then lstFiles.Add(New api_zalritix.file With {.Foto = f, .field_name = "ProductImages", .bytes = f.fotoReal, .file_name = f.vAdicNombreArchivo})
                    Else
                        If f.fotoReal IsNot Nothing Then lstFiles.Add(New api_zalritix.file With {.Foto = f, .field_name = "ProductDocuments", .bytes = f.fotoReal, .file_name = f.vAdicNombreArchivo})
                    End If
                Next
            End If




            Return lstFiles
        End Function

        Public Function getFilesToDeleteFromProducto() As List(Of api_zalritix.file)
            Dim lstFiles As New List(Of api_zalritix.file)

            ' Picks photos deleted in the ERP, either flagged vBaja or with row state "D". It
            ' keeps only those with vIdWebAdic > 0, meaning they already have a web id and exist
            ' remotely. Each one is sent under the field name Product.DeletedMediaIds.
            Dim vListFiles As List(Of modEntities.foto) = producto.lst_Foto.FindAll(Function(x) (x.vBaja Or x.EstadoFila = "D") AndAlso x.vIdWebAdic > 0)
            For Each foto As foto In vListFiles

                'Foto real
                If foto.fotoReal IsNot Nothing Then lstFiles.Add(New api_zalritix.file With {.Foto = foto, .field_name = "Product.DeletedMediaIds", .bytes = foto.fotoReal, .file_name = foto.vAdicNombreArchivo})
            Next



            Return lstFiles
        End Function

        ''' <summary>
        ''' Runs inside the session's current transaction, so the saved web id commits or rolls back
        ''' together with the rest of that unit of work.
        ''' </summary>
        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.producto.vIdWebAdic = idWeb
            Me.producto.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        ''' <summary>
        ''' No field is checked here. The error list stays empty, strErrors becomes an empty string,
        ''' and the result is True.
        ''' </summary>
        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields

            Dim lstErrores As New List(Of String)

            strErrors = String.Join(", ", lstErrores)
            If lstErrores.Any Then strErrors = Me.producto.id & " - " & strErrors & "." & vbCrLf

            Return lstErrores.Count = 0
        End Function

        ''' <summary>
        ''' ProductImage
        ''' </summary>
        Public Class ProductImage
            Property id As Integer
            Property caption As String
            Property mediaUrl As String
        End Class
#End Region
    End Class

    Public Class product_link
        Property id As Integer
        Property name As String
        Property isPublished As Boolean
    End Class

    Public Class product_price
        Implements IWebObject

        Dim _Producto As modEntities.producto
        ''' <summary>
        ''' objeto del ERP a partir del cual se arma.
        ''' </summary>
        ''' <returns></returns>
        Public Property Producto As modEntities.producto
            Get
                ' The getter creates an empty producto on demand, so Producto is never Nothing.
                ' RequiredFields relies on this when it reads Producto.id.
                If _Producto Is Nothing Then _Producto = New modEntities.producto
                Return _Producto
            End Get
            Set(value As modEntities.producto)
                _Producto = value
            End Set
        End Property

#Region "Properties"

        Public Property Id As Integer?
        Public Property name As String
        Public Property newPrice As Decimal?
        Public Property oldPrice As Decimal?

        ''' <summary>
        ''' objeto del ERP a partir del cual se arma.
        ''' </summary>
        ''' <returns></returns>
        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return Producto
            End Get
            Set(value As Object)
                ' Only an object whose type is exactly modEntities.producto is stored; any other
                ' type is ignored silently. The value must not be Nothing, because GetType is
                ' called on it.
                If value.GetType Is GetType(modEntities.producto) Then Producto = value
            End Set
        End Property

        ''' <summary>
        ''' When this list has entries, GetWebObject sends the list instead of this instance's own
        ''' fields.
        ''' </summary>
        Dim _lstProductPrices As List(Of ent_zalritix.product_price)
        Public Property lstProductPrices As List(Of ent_zalritix.product_price)
            Get
                If _lstProductPrices Is Nothing Then _lstProductPrices = New List(Of ent_zalritix.product_price)
                Return _lstProductPrices
            End Get
            Set(value As List(Of ent_zalritix.product_price))
                _lstProductPrices = value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns a new empty list on each read and the setter discards its value, so a
        ''' price never carries files.
        ''' </summary>
        Public Property lstFiles As List(Of file) Implements IWebObject.lstFiles
            Get
                Return New List(Of file)
            End Get
            Set(value As List(Of file))

            End Set
        End Property

        Public Property lstFilesToDelete As List(Of file) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of file)
            End Get
            Set(value As List(Of file))

            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return "El precio del producto"
            End Get
        End Property

        ''' <summary>
        ''' Prices report SendParameters False, SendBody True and EnviaIdEnPut False. Attributes and
        ''' groups differ only by returning True for EnviaIdEnPut.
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
                Return False
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Unlike LoadFromErpObject, this method resets oldPrice to 0 and does not store the
        ''' product in Producto.
        ''' </summary>
        Public Sub LoadFromProducto(o As modEntities.producto)
            Me.Id = o.id_web
            Me.name = o.descripcion
            Me.newPrice = o.vPrecioVta
            Me.oldPrice = 0
        End Sub

        ''' <summary>
        ''' Leaves oldPrice as it was. An argument of any type other than producto changes nothing.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(modEntities.producto) Then
                Me.Producto = o
                Me.Id = (CType(o, modEntities.producto)).id_web
                Me.name = CType(o, modEntities.producto).descripcion
                Me.newPrice = CType(o, modEntities.producto).vPrecioVta
            End If
        End Sub

        ''' <summary>
        ''' Does nothing, so no id is written back to the ERP for prices.
        ''' </summary>
        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb

        End Sub

        Public Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim dct As New Dictionary(Of String, Object)
            With dct
                .Add("Id", Id)
                .Add("Name", Me.name)
                .Add("newPrice", Me.newPrice)
                ' The oldPrice value is stored under the key newOldPrice.
                .Add("newOldPrice", Me.oldPrice)
            End With

            Return dct

        End Function

        Public Function GetWebObject() As Object Implements IWebObject.GetWebObject
            ' The Nothing test never succeeds, because the getter creates the list on demand, so
            ' only Count decides. Example: with two queued prices, the result is a list of two
            ' objects and this instance's own fields are not sent.
            If (Me.lstProductPrices Is Nothing OrElse Me.lstProductPrices.Count = 0) Then
                Return New With {.Id = Id, .name = name, .newPrice = newPrice, .oldPrice = oldPrice}
            Else
                Return lstProductPrices.Select(Function(x) New With {.Id = x.Id, .name = x.name, .newPrice = x.newPrice, .oldPrice = x.oldPrice}).ToList
            End If

        End Function


        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields

            Dim lstErrores As New List(Of String)

            ' Id is the only required field. An Id of Nothing produces an error text such as "15 -
            ' id." followed by a line break, where 15 is the ERP product id.
            If Not Id.HasValue Then lstErrores.Add("id")


            strErrors = String.Join(", ", lstErrores)
            If lstErrores.Any Then strErrors = Me.Producto.id & " - " & strErrors & "." & vbCrLf

            Return lstErrores.Count = 0
        End Function

    End Class

    Public Class product_attribute
        Implements IWebObject


#Region "Properties"
        <Newtonsoft.Json.JsonIgnore>
        Dim _Propiedad As modEntities.propiedad
        ''' <summary>
        ''' objeto del ERP a partir del cual se arma.
        ''' </summary>
        ''' <returns></returns>
        <Newtonsoft.Json.JsonIgnore>
        Public Property Propiedad As modEntities.propiedad
            Get
                If _Propiedad Is Nothing Then _Propiedad = New modEntities.propiedad
                Return _Propiedad
            End Get
            Set(value As modEntities.propiedad)
                _Propiedad = value
            End Set
        End Property

        Public Property id As Integer?
        Public Property name As String
        Public Property value As String
        Public Property groupId As Integer?
        Public Property esVisible As Integer
        ''' <summary>
        ''' Shared by every instance. Both getName methods depend on it to split "group | attribute"
        ''' names.
        ''' </summary>
        Public Shared Separador As String = " | "
#End Region
        ''' <summary>
        ''' Returns the part after the separator, or the whole trimmed name if the separator is
        ''' absent. Example: "Color | Rojo" has the separator at index 5 and length 3, so the
        ''' substring starts at index 8 and gives "Rojo". "Peso" gives "Peso".
        ''' </summary>
        Public Shared Function getName(erpO As modEntities.propiedad) As String
            Dim vAdjust As String = erpO.nombre

            Dim vPosSeparador As Integer = erpO.nombre.IndexOf(product_attribute.Separador)

            'Si coincide con la póscion de la categoría se saca el prefijo de la categoría
            If vPosSeparador > -1 Then

                vAdjust = erpO.nombre.Substring(vPosSeparador + product_attribute.Separador.Length)

            End If

            Return vAdjust.Trim
        End Function

#Region "Interfaces"
        ''' <summary>
        ''' objeto del ERP a partir del cual se arma.
        ''' </summary>
        ''' <returns></returns>
        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return Propiedad
            End Get
            Set(value As Object)
                ' Accepts only an exact propiedad. A Nothing value fails on GetType.
                If value.GetType Is GetType(modEntities.propiedad) Then Propiedad = value
            End Set
        End Property

        Public Property lstFiles As List(Of file) Implements IWebObject.lstFiles
            Get
                Return New List(Of file)
            End Get
            Set(value As List(Of file))

            End Set
        End Property

        Public Property lstFilesToDelete As List(Of file) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of file)
            End Get
            Set(value As List(Of file))

            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return "la propiedad"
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
        ''' If the property has no web id yet, it borrows the ids of an active property with the
        ''' same name, ignoring case and surrounding spaces. The property is then saved with Nothing
        ''' as the transaction, unlike UpdateIdWeb, which uses the session transaction.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(modEntities.propiedad) Then

                Me.Propiedad = o
                With CType(o, modEntities.propiedad)

                    'CASO DE QUE NO SE HAYA UTILIZADO AUN EN Zalritix... SE VINCULA POR NOMBRE
                    If Me.Propiedad.vIdWebAdic = 0 Then
                        ' The vIdWebAdic > 0 condition keeps the search from matching this
                        ' property, whose id is still 0.
                        Dim o_propiedad As modEntities.propiedad = modEntities.ClsEnumerados.Instancia.lst_PropiedadActivas.Find(Function(x) x.nombre.Trim.ToUpper = Me.Propiedad.nombre.Trim.ToUpper And x.vIdWebAdic > 0)
                        If o_propiedad IsNot Nothing Then
                            Me.Propiedad.vIdWebAdic = o_propiedad.vIdWebAdic
                            Me.Propiedad.vGrupoIdWebAdic = o_propiedad.vGrupoIdWebAdic
                            Call Me.Propiedad.InsertUpdate(ClsVariablesSesion.Instancia.getConn, Nothing)
                        End If
                    End If

                    Me.id = Me.Propiedad.vIdWebAdic
                    Me.groupId = Me.Propiedad.vGrupoIdWebAdic

                    'Visibilidad
                    Dim vListadoVisibilidades As New List(Of String)
                    ' The visibility field is a comma list. Known values are mapped to their ids,
                    ' and other non-blank tokens are kept as they are. Only whether the list is
                    ' empty matters in the end, so "a, ," gives esVisible 1 and "" or " , " gives
                    ' 0.
                    For Each visibilidad As String In Me.Propiedad.visibilidad.Split(",")
                        Select Case visibilidad.Trim
                            Case propiedad.VISIBILIDAD_HOME.valor
                                vListadoVisibilidades.Add(propiedad.VISIBILIDAD_HOME.id)
                            Case propiedad.VISIBILIDAD_PRODUCT_DETAIL.valor
                                vListadoVisibilidades.Add(propiedad.VISIBILIDAD_PRODUCT_DETAIL.id)
                            Case Else
                                If visibilidad.Trim <> "" Then vListadoVisibilidades.Add(visibilidad)
                        End Select

                    Next
                    Me.esVisible = If(vListadoVisibilidades.Any, 1, 0)

                    ' The name sent is only the text after the group prefix.
                    Me.name = product_attribute.getName(CType(o, modEntities.propiedad))
                End With
            End If

        End Sub

        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.Propiedad.vIdWebAdic = idWeb
            Me.Propiedad.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        ''' <summary>
        ''' Sends the attribute definition, including its group and visibility. GetWebObjectFull
        ''' instead sends the per-product value, which the product's ATRIBUTOS mode uses.
        ''' </summary>
        Public Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {.id = id, .esVisible = Me.esVisible, .name = name, .groupId = groupId}
        End Function

        Public Function GetWebObjectFull() As Object
            Return New With {.id = id, .name = name, .value = value}
        End Function

        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim lstErrores As New List(Of String)
            ' Name is the only required field. It is blank when the ERP name is empty or ends
            ' right after the separator, as in "Color | ".
            If String.IsNullOrWhiteSpace(Me.name) Then lstErrores.Add("nombre")

            strErrors = String.Join(", ", lstErrores)
            If lstErrores.Any Then strErrors = Me.Propiedad.id & " - " & strErrors & "." & vbCrLf

            Return lstErrores.Count = 0
        End Function

        ''' <summary>
        ''' Returns an empty dictionary, so no parameters are built for attributes.
        ''' </summary>
        Private Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim dct As New Dictionary(Of String, Object)

            Return dct
        End Function

#End Region

        ''' <summary>
        ''' Devuelve los producto_atributo de un producto
        ''' </summary>
        ''' <param name="o"></param>
        ''' <returns></returns>
        Public Shared Function getAttributesFromProducto(o As producto) As List(Of product_attribute)
            ' Only properties whose name has a non-blank group prefix become attributes. "Color |
            ' Rojo" is included, while "Peso" is skipped. Loading each one may also save borrowed
            ' web ids, as LoadFromErpObject does.
            Dim lstAttributes As New List(Of product_attribute)

            For Each pp As propiedad_producto In o.lst_PropiedadProducto
                If Not String.IsNullOrWhiteSpace(product_attribute_group.getName(pp.Propiedad)) Then

                    Dim pa As New product_attribute
                    pa.LoadFromErpObject(pp.Propiedad)
                    ' The ERP placeholder value "SIN ESPECIFICAR" is sent as an empty string.
                    If pp.valor = "SIN ESPECIFICAR" Then pa.value = "" Else pa.value = pp.valor

                    lstAttributes.Add(pa)
                End If
            Next

            Return lstAttributes
        End Function




    End Class

    Partial Public Class product_attribute_group
        Implements IWebObject

#Region "Properties"
        <Newtonsoft.Json.JsonIgnore>
        Dim _Propiedad As modEntities.propiedad
        ''' <summary>
        ''' objeto del ERP a partir del cual se arma.
        ''' </summary>
        ''' <returns></returns>
        <Newtonsoft.Json.JsonIgnore>
        Public Property Propiedad As modEntities.propiedad
            Get
                ' The getter creates an empty propiedad on demand, so UpdateIdWeb and the payload
                ' never see Nothing here.
                If _Propiedad Is Nothing Then _Propiedad = New modEntities.propiedad
                Return _Propiedad
            End Get
            Set(value As modEntities.propiedad)
                _Propiedad = value
            End Set
        End Property

        Public Property id As Integer?
        Public Property name As String
#End Region
        ''' <summary>
        ''' Returns the trimmed text before the separator, or an empty string when there is no
        ''' separator. Example: "Color | Rojo" gives "Color".
        ''' </summary>
        Public Shared Function getName(erpO As modEntities.propiedad) As String
            Dim vAdjust As String = ""

            Dim vPosSeparador As Integer = erpO.nombre.IndexOf(product_attribute_group.Separador)

            'Si coincide con la póscion de la categoría se saca el prefijo de la categoría
            If vPosSeparador > -1 Then
                vAdjust = erpO.nombre.Substring(0, vPosSeparador)
            End If

            Return vAdjust.Trim
        End Function

#Region "Interfaces"
        ''' <summary>
        ''' objeto del ERP a partir del cual se arma.
        ''' </summary>
        ''' <returns></returns>
        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return Propiedad
            End Get
            Set(value As Object)
                If value.GetType Is GetType(propiedad) Then Propiedad = value
            End Set
        End Property

        Public Property lstFiles As List(Of file) Implements IWebObject.lstFiles
            Get
                Return New List(Of file)
            End Get
            Set(value As List(Of file))

            End Set
        End Property

        Public Property lstFilesToDelete As List(Of file) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of file)
            End Get
            Set(value As List(Of file))

            End Set
        End Property

        <Newtonsoft.Json.JsonIgnore>
        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return "la propiedad"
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
        ''' The group's web id is read from vGrupoIdWebAdic on the same propiedad that the attribute
        ''' uses.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(propiedad) Then
                With CType(o, propiedad)
                    Me.Propiedad = o
                    Me.id = .vGrupoIdWebAdic
                    Me.name = product_attribute_group.getName(o)
                End With

            End If
        End Sub

        ''' <summary>
        ''' Writes the group id only to this propiedad. Other properties with the same prefix keep
        ''' whatever vGrupoIdWebAdic they already hold.
        ''' </summary>
        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Me.Propiedad.vGrupoIdWebAdic = idWeb
            Me.Propiedad.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        Public Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {.id = id, .name = name}
        End Function
#End Region


    End Class

End Class
End Namespace
