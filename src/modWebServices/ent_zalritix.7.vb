' Adapts stored promotions, stock quantities, warehouse product sets and districts into the shapes
' sent to the web service through IWebObject. For each adapter, LoadFromErpObject (or a
' constructor) copies the entity's values into plain properties, and GetWebObject or
' LoadParameters then builds the payload from those properties. Each adapter keeps its source
' entity behind ErpObject. The Send* flags tell the caller whether to send a body, query
' parameters, or the id on PUT. UpdateIdWeb writes back the id the web side assigned.
Imports MySql.Data.MySqlClient

Namespace modWebServices
Partial Public Class ent_zalritix

    Public Class promotion
        Implements IWebObject

        Public Sub New()
        End Sub

        Private Property _promocion As modEntities.promocion ' cuidado con el ErpObject

        ''' <summary>
        ''' Reading this property creates an empty promocion the first time it is read, so ErpObject
        ''' never returns Nothing even before LoadFromErpObject runs.
        ''' </summary>
        Public Property promocion As modEntities.promocion
            Get
                If _promocion Is Nothing Then _promocion = New modEntities.promocion
                Return _promocion
            End Get
            Set(value As modEntities.promocion)
                _promocion = value
            End Set
        End Property

        Public Property Id As Integer?
        Public Property description As String
        Public Property isActive As Boolean
        Public Property startOn As Date
        Public Property endOn As Date
        Public Const IMPORTE_FIJO As String = "importe"
        Public Const PORCENTAJE_DE_DESCUENTO As String = "porcentaje"
        Public Property discountType As String
        Public Property discountAmount As Decimal
        Public Property maxDiscountAmount As Decimal
        ''' <summary>
        ''' Filled only by LoadFromErpObject, and GetWebObject dereferences it, so LoadFromErpObject
        ''' must run before GetWebObject.
        ''' </summary>
        Public Property datosAdicionales As datos_adicionales
        Public Property products As List(Of product)
        Public Property promocionCategoriaId As Integer?

        ''' <summary>
        ''' Keeps the quantity thresholds as strings, exactly as the promotion line holds them; they
        ''' stay empty strings when the promotion has no active line.
        ''' </summary>
        Public Class datos_adicionales
            Public Property cantDesde As String
            Public Property cantCada As String
            Public Property cantPromocionados As String

            Public Function GetWebObject()
                Return New With {.cantDesde = cantDesde, .cantCada = cantCada, .cantPromocionados = cantPromocionados}
            End Function
        End Class


        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return promocion
            End Get
            Set(value As Object)
                ' Only an exact promocion type is taken; a derived type or any other object leaves
                ' the current entity unchanged.
                If value.GetType Is GetType(modEntities.promocion) Then
                    promocion = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Each read returns a new empty list and writes are discarded, so promotions never carry
        ''' files to upload or delete.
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

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return "La promocion"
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
        ''' Builds every outgoing property from the entity, so calling it again fully replaces the
        ''' previous state rather than merging with it.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            promocion = CType(o, modEntities.promocion)
            ' The web id stored by UpdateIdWeb comes back here, so a promotion already synced
            ' sends its existing Id.
            Id = CType(o, modEntities.promocion).vIdWebAdic
            description = CType(o, modEntities.promocion).descripcion
            ' Inverts the deletion flag, so a promotion marked as deleted is sent as inactive
            ' rather than omitted.
            isActive = Not CType(o, modEntities.promocion).vDadaDeBaja
            startOn = modFunciones.FuncUtiles.FechaHoraDesdeInicio(CType(o, modEntities.promocion).fecha_inicio)
            endOn = modFunciones.FuncUtiles.FechaHoraHastaFin(CType(o, modEntities.promocion).fecha_fin)
            Dim tipo = ""
            Dim descuento As Decimal = 0
            Dim tope As Decimal = 0
            Dim cant_cada = ""
            Dim cant_desde = ""
            Dim cant_promocionados = ""
            ' Stays 0 when there is no active line, so the payload then carries category 0 instead
            ' of Nothing.
            Dim promocion_categoria_id = 0
            ' Only the first active line supplies the type, discount, cap, quantities and
            ' category. If every line is deleted, the defaults remain and the type ends up
            ' as the fixed-amount value.
            If CType(o, modEntities.promocion).lstPromocionLinea.Exists(Function(x) Not x.vDadaDeBaja) Then
                tipo = CType(o, modEntities.promocion).lstPromocionLinea.First(Function(x) Not x.vDadaDeBaja).tipo
                descuento = CType(o, modEntities.promocion).lstPromocionLinea.First(Function(x) Not x.vDadaDeBaja).descuento
                tope = CType(o, modEntities.promocion).lstPromocionLinea.First(Function(x) Not x.vDadaDeBaja).tope
                cant_cada = CType(o, modEntities.promocion).lstPromocionLinea.First(Function(x) Not x.vDadaDeBaja).vPLCantCadaAdic
                cant_desde = CType(o, modEntities.promocion).lstPromocionLinea.First(Function(x) Not x.vDadaDeBaja).vPLCantDesdeAdic
                cant_promocionados = CType(o, modEntities.promocion).lstPromocionLinea.First(Function(x) Not x.vDadaDeBaja).vPLCantPromocionAdic
                promocion_categoria_id = CType(o, modEntities.promocion).lstPromocionLinea.First(Function(x) Not x.vDadaDeBaja).Promocion_Categoria.id_web
            End If
            ' Only the exact value "PORCENTAJE" maps to the percentage type; anything else,
            ' including the empty default, becomes IMPORTE_FIJO.
            If tipo = "PORCENTAJE" Then
                tipo = PORCENTAJE_DE_DESCUENTO
            Else
                tipo = IMPORTE_FIJO
            End If
            discountType = tipo
            discountAmount = descuento
            maxDiscountAmount = tope
            promocionCategoriaId = promocion_categoria_id
            datosAdicionales = New datos_adicionales
            datosAdicionales.cantCada = cant_cada
            datosAdicionales.cantDesde = cant_desde
            datosAdicionales.cantPromocionados = cant_promocionados

            ' Unlike the type and amounts, which come from the first active line whatever it
            ' applies to, the product list takes only the active lines that apply to customer
            ' invoice lines.
            products = New List(Of product)
            For Each lj In CType(o, modEntities.promocion).lstPromocionLinea.Where(Function(x) Not x.vDadaDeBaja AndAlso x.aplicable = "FACTURA LINEA CLIENTE").ToList
                ' Publication needs both a positive sale price and at least one photo marked as an
                ' image; for example, price 0 with images is unpublished, and price 10 with no
                ' image is unpublished too.
                products.Add(New product With {.producto = lj.Producto, .Id = lj.Producto.id_web, .name = lj.Producto.descripcion, .isPublished = lj.Producto.vPrecioVta > 0 AndAlso lj.Producto.vLstFotos.Exists(Function(x) x.vEsImagen)})
            Next
        End Sub
        ''' <summary>
        ''' Persists the new web id through the session's connection and transaction, so it must run
        ''' while that session transaction is open.
        ''' </summary>
        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
            promocion.vIdWebAdic = idWeb
            promocion.Update(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
        End Sub
        Public Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Throw New NotImplementedException
        End Function
        Public Function GetWebObject() As Object Implements IWebObject.GetWebObject
            ' products is projected lazily with Select, so each product's GetWebObjectFull runs
            ' when the payload is enumerated during serialization, not here.
            Return New With {.Id = Id, .description = description, .isActive = isActive, .startOn = startOn, .endOn = endOn, .discountType = discountType, .discountAmount = discountAmount, .maxDiscountAmount = maxDiscountAmount, .datosAdicionales = datosAdicionales.GetWebObject(), .products = products.Select(Function(pr) pr.GetWebObjectFull), .promocionCategoriaId = promocionCategoriaId}
        End Function
        ''' <summary>
        ''' Performs no checks, so a promotion always passes validation.
        ''' </summary>
        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Return True
        End Function
    End Class

    Public Class stock
        Implements IWebObject

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Backing field for ProductoExistencia; the getter fills it with a new empty entity on
        ''' first read.
        ''' </summary>
        Private _ProductoExistencia As modEntities.npProductoExistencia ' cuidado con el ErpObject

        Public Property ProductoExistencia As modEntities.npProductoExistencia
            Get
                If _ProductoExistencia Is Nothing Then _ProductoExistencia = New modEntities.npProductoExistencia
                Return _ProductoExistencia
            End Get
            Set(value As modEntities.npProductoExistencia)
                _ProductoExistencia = value
            End Set
        End Property


        Public Property Id As Integer?
        Public Property warehouseId As Integer
        Public Property productId As Integer
        Public Property quantity As Integer
        Public Property adjustedQuantity As Integer
        Public Property note As String

        ''' <summary>
        ''' Accepts only an exact npProductoExistencia; anything else leaves the current entity
        ''' unchanged.
        ''' </summary>
        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return ProductoExistencia
            End Get
            Set(value As Object)
                If value.GetType Is GetType(modEntities.npProductoExistencia) Then
                    ProductoExistencia = value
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
                Return "El stock"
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
        ''' Uses late binding on o, which is resolved by name without regard to case, so Deposito
        ''' and deposito reach the same member. Any object that is not exactly npProductoExistencia
        ''' leaves every property untouched.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(modEntities.npProductoExistencia) Then
                Me.ProductoExistencia = o
                Me.Id = o.Deposito.vIdWebAdic
                Me.warehouseId = o.deposito.vIdWebAdic
                Me.productId = o.Producto.vIdWebAdic
                ' If cantidad is a Decimal or Double, Convert.ToInt32 rounds to the nearest
                ' integer, with ties going to the even value; for example, 2.5 becomes 2 and 3.5
                ' becomes 4.
                Me.adjustedQuantity = Convert.ToInt32(o.cantidad)
                Me.note = modEntities.ClsMain.FechaHora
            End If
        End Sub
        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
        End Sub
        ''' <summary>
        ''' Unlike GetWebObject, this includes warehouseId; the key names must match the field names
        ''' the service expects.
        ''' </summary>
        Public Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim dict As New Dictionary(Of String, Object)
            With dict
                .Add("warehouseId", warehouseId)
                .Add("productId", productId)
                .Add("adjustedQuantity", adjustedQuantity)
                .Add("note", note)
            End With
            Return dict
        End Function
        ''' <summary>
        ''' Wraps the single adjustment in a list, so the body is a one-element array. The warehouse
        ''' is absent from this body and is carried only by LoadParameters.
        ''' </summary>
        Public Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Dim lst As New List(Of Object)
            Dim objWebStock As New With
                {
                    .productId = productId,
                    .adjustedQuantity = adjustedQuantity,
                    .note = note
                }
            lst.Add(objWebStock)
            Return lst
        End Function

        ''' <summary>
        ''' Fills strErrors with the missing field names and prefixes them with the entity's product
        ''' and warehouse ids. For example, productId 0 with producto_id 12 and deposito_id 3 gives
        ''' "12 3 - producto." followed by CRLF. When nothing is missing, strErrors is left empty.
        ''' </summary>
        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim lstCamposFaltantes As New List(Of String)
            ' A productId of 0 means the product has no web id yet, since LoadFromErpObject copies
            ' it from vIdWebAdic.
            If productId = 0 Then lstCamposFaltantes.Add("producto")
            If String.IsNullOrWhiteSpace(adjustedQuantity) Then lstCamposFaltantes.Add("cantidad")
            strErrors = String.Join(", ", lstCamposFaltantes)
            If lstCamposFaltantes.Any Then strErrors = Me.ProductoExistencia.producto_id & " " & ProductoExistencia.deposito_id & " - " & strErrors & "." & vbCrLf
            Return lstCamposFaltantes.Count = 0
        End Function
    End Class

    ''' <summary>
    ''' Sends a warehouse's product set as a bare array of product web ids, identified by the
    ''' warehouse's own web id.
    ''' </summary>
    Public Class WarehouseProduct
        Inherits warehouse

        ''' <summary>
        ''' Leaves the product list empty; it is created lazily on first read of lstProductos.
        ''' </summary>
        Public Sub New(d As modEntities.deposito)
            MyBase.New()
            Id = d.vIdWebAdic
        End Sub

        Public Sub New(d As modEntities.deposito, lstProductos As List(Of modEntities.producto))
            MyBase.New()
            Id = d.vIdWebAdic
            Me.lstProductos = lstProductos
        End Sub

        Public Property lstProductos As List(Of modEntities.producto)
            Get
                If _lstProductos Is Nothing Then _lstProductos = New List(Of modEntities.producto)
                Return _lstProductos
            End Get

            Set(value As List(Of modEntities.producto))
                _lstProductos = value
            End Set
        End Property

        Private _lstProductos As List(Of modEntities.producto)
        ''' <summary>
        ''' Defaults to False, so no body is sent until setSendBody(True) is called.
        ''' </summary>
        Private _SendBody As Boolean
        Public Sub setSendBody(value As Boolean)
            Me._SendBody = value
        End Sub
        Public Overrides ReadOnly Property SendBody As Boolean
            Get
                Return _SendBody
            End Get
        End Property

        Public Overrides Function GetWebObject() As Object
            ' Duplicates collapse, and the order follows the first time each id appears; for
            ' example, products with web ids 5, 5 and 7 give [5, 7].
            Return (From x In Me.lstProductos Select x.vIdWebAdic Distinct).ToList.ToArray
        End Function

    End Class

    Partial Public Class District
        Implements IWebObject

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Creates an empty localidad on first read, so callers always get an object.
        ''' </summary>
        Public Property Localidad As modEntities.localidad
            Get
                If _Localidad Is Nothing Then _Localidad = New modEntities.localidad
                Return _Localidad
            End Get
            Set(value As modEntities.localidad)
                _Localidad = value
            End Set
        End Property

        Public ReadOnly Property Id As Integer?

        Public Property codigoPostal As String


        Public Property Name As String


        Public Property StateOrProvinceId As Integer
    End Class

End Class

End Namespace
