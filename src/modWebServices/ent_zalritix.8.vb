Imports modEntities

Namespace modWebServices
Partial Public Class ent_zalritix

    ''' <summary>
    ''' Web payload for a provincia. The body is built by GetWebObject, and UpdateIdWeb stores the
    ''' returned web id in the provincia's vIdWebAdic.
    ''' </summary>
    Public Class StateOrProvince
        Implements IWebObject

        Private _Provincia As provincia
        Public Property Provincia As provincia
            Get
                ' Created on first read, so this getter never returns Nothing. Before any load it
                ' returns a new, empty provincia.
                If _Provincia Is Nothing Then
                    _Provincia = New provincia
                End If
                Return _Provincia
            End Get
            Set(value As provincia)
                _Provincia = value
            End Set
        End Property

        Public Property Id As Nullable(Of Integer)
        Public Property CountryId As String
        Public Property CountryCode As String
        Public Property Code As String
        Public Property Name As String
        Public Property Type As String
        Public Property habilitado As Boolean

        ''' <summary>
        ''' Implementación de la propiedad ErpObject descrita en la interfaz. Utilizada luego para consultar ids web
        ''' y enviar actualizaciones.
        ''' </summary>
        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return Provincia
            End Get
            Set(value As Object)
                ' Only an exact provincia type is accepted. Any other value, including a subclass,
                ' is silently ignored and the previous provincia stays in place.
                If value.GetType Is GetType(provincia) Then
                    Provincia = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Lista con archivos para enviar/publicar a WEB
        ''' </summary>
        Public Property lstFiles As List(Of api_zalritix.file) Implements IWebObject.lstFiles
            Get
                ' A new empty list is returned on every read and the setter discards its value, so
                ' files added here are never kept or sent.
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))
            End Set
        End Property

        ''' <summary>
        ''' Lista con archivos para eliminar de la WEB
        ''' </summary>
        Public Property lstFilesToDelete As List(Of api_zalritix.file) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))
            End Set
        End Property

        ''' <summary>
        ''' Implementación de la propiedad vErpObjectText des crita en la interfaz.
        ''' </summary>
        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return "La " & "provincia"
            End Get
        End Property

        ''' <summary>
        ''' Nothing goes as parameters (LoadParameters is empty). The whole payload travels in the
        ''' body built by GetWebObject.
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


        ''' <summary>
        ''' Implementación de la función para cargrarse a partir de un objeto del ERP dsecrita en la interfaz.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            ' Exact type match. Any other type leaves every field unchanged with no error, and a
            ' Nothing argument throws at GetType.
            If o.GetType Is GetType(provincia) Then
                Provincia = o
                ' Id is the ERP id, not the web id.
                Id = CType(o, provincia).id
                ' The country's web id is read here. The country must already have been sent and
                ' its web id saved by Country.UpdateIdWeb, or the province goes out without it.
                CountryId = CType(o, provincia).Pais.vIdWebAdic
                ' CountryCode and Code are always sent blank.
                CountryCode = ""
                Code = ""
                Name = CType(o, provincia).nombre
                habilitado = True
            End If
        End Sub

        ''' <summary>
        ''' Actualiza el ID de la entidad que se restablece por la web, volviéndolo a guardar en el ERP.
        ''' Los objetos que tengan atributos de este tipo deben sobrescribir esta firma.
        ''' </summary>
        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
            ' The web id is written into vIdWebAdic and saved through the session's shared
            ' connection and transaction. Whether it persists depends on how that transaction
            ' ends.
            Provincia.vIdWebAdic = idWeb
            Provincia.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        ''' <summary>
        ''' Detalla los parámetros de envío con nombre y valor como diccionario
        ''' </summary>
        Public Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim cc As New Dictionary(Of String, Object)
            Return cc
        End Function

        Public Function GetWebObject() As Object Implements IWebObject.GetWebObject
            ' The payload names match the properties. Id carries the ERP id, and Type is never
            ' sent.
            Return New With {
              Id,
              .CountryId = CountryId,
              .CountryCode = CountryCode,
              .Code = Code,
              .Name = Name,
              .habilitado = habilitado
           }
        End Function

        ''' <summary>
        ''' Retorna si el objeto tiene todos los campos requeridos con datos cargados, para el envío a la WEB.
        ''' </summary>
        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim lstErrors As New List(Of String)

            ' Se procesan los mensajes y se retornan.
            strErrors = String.Join(", ", lstErrors)
            ' No field is checked here, so this always returns True and leaves strErrors as an
            ' empty string.
            If lstErrors.Any Then strErrors = Provincia.id & " - " & strErrors & "." & vbCrLf
            Return lstErrors.Count = 0
        End Function
    End Class

    ''' <summary>
    ''' Web payload for a pais. Its web id is later read by StateOrProvince as Pais.vIdWebAdic.
    ''' </summary>
    Public Class Country
        Implements IWebObject

        Private _Pais As pais
        Public Property Pais As pais
            Get
                If _Pais Is Nothing Then _Pais = New pais
                Return _Pais
            End Get
            Set(value As pais)
                _Pais = value
            End Set
        End Property

        Public Property Id As Nullable(Of Integer)
        ''' <summary>
        ''' Serialized under the JSON name "Id". GetWebObject likewise sends the two-letter code as
        ''' Id, so the ERP number never reaches the payload.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("Id")>
        Public Property CountryId As String
        Public Property Name As String
        Public Property code3 As String
        Public Property isBillingEnabled As Boolean
        Public Property isShippingEnabled As Boolean
        Public Property isCityEnabled As Boolean
        Public Property isZipCodeEnabled As Boolean
        Public Property isDistrictEnabled As Boolean

        ''' <summary>
        ''' Implementación de la propiedad ErpObject descrita en la interfaz. Utilizada luego para consultar ids web
        ''' y enviar actualizaciones.
        ''' </summary>
        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return Pais
            End Get
            Set(value As Object)
                If value.GetType Is GetType(pais) Then
                    Pais = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Lista con archivos para enviar/publicar a WEB
        ''' </summary>
        Public Property lstFiles As List(Of api_zalritix.file) Implements IWebObject.lstFiles
            Get
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))
            End Set
        End Property

        ''' <summary>
        ''' Lista con archivos para eliminar de la WEB
        ''' </summary>
        Public Property lstFilesToDelete As List(Of api_zalritix.file) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))
            End Set
        End Property

        ''' <summary>
        ''' Implementación de la propiedad vErpObjectText des crita en la interfaz.
        ''' </summary>
        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return "El " & "país"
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
        ''' Implementación de la función para cargrarse a partir de un objeto del ERP dsecrita en la interfaz.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(pais) Then
                Pais = o
                Id = CType(o, pais).id
                CountryId = Left(CType(o, pais).nombre, 2).ToUpper()
                Name = CType(o, pais).nombre
                code3 = Left(CType(o, pais).nombre, 3).ToUpper()
                ' All five flags are always True, but GetWebObject does not send them.
                isBillingEnabled = True
                isShippingEnabled = True
                isCityEnabled = True
                isZipCodeEnabled = True
                isDistrictEnabled = True
            End If
        End Sub

        ''' <summary>
        ''' Actualiza el ID de la entidad que se restablece por la web, volviéndolo a guardar en el ERP.
        ''' Los objetos que tengan atributos de este tipo deben sobrescribir esta firma.
        ''' </summary>
        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Pais.vIdWebAdic = idWeb
            Pais.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        ''' <summary>
        ''' Detalla los parámetros de envío con nombre y valor como diccionario
        ''' </summary>
        Public Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim cc As New Dictionary(Of String, Object)
            Return cc
        End Function

        Public Function GetWebObject() As Object Implements IWebObject.GetWebObject
            ' Only the code, the name and code3 are sent. Example: { Id = "AR", Name =
            ' "argentina", code3 = "ARG" }.
            Return New With {
              .Id = CountryId,
              .Name = Name,
              .code3 = code3
           }
        End Function

        ''' <summary>
        ''' Retorna si el objeto tiene todos los campos requeridos con datos cargados, para el envío a la WEB.
        ''' </summary>
        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim lstErrors As New List(Of String)

            ' Acá se cargan los datos requeridos de la WEB
            If String.IsNullOrWhiteSpace(Name) Then lstErrors.Add("nombre")

            ' Se procesan los mensajes y se retornan.
            strErrors = String.Join(", ", lstErrors)
            ' Example message for pais 12 with no name: "12 - nombre." followed by a line break.
            If lstErrors.Any Then strErrors = Pais.id & " - " & strErrors & "." & vbCrLf
            Return lstErrors.Count = 0
        End Function
    End Class

    Partial Public Class District
        Implements IWebObject

        Public Property Id As Nullable(Of Integer)
            Get
                Return _Id
            End Get
            Set(value As Nullable(Of Integer))
                _Id = value
            End Set
        End Property

        Public Property StateOrProvinceId As Integer
            Get
                Return _StateOrProvinceId
            End Get
            Set(value As Integer)
                _StateOrProvinceId = value
            End Set
        End Property

        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property

        Public Property codigoPostal As String
            Get
                Return _codigoPostal
            End Get
            Set(value As String)
                _codigoPostal = value
            End Set
        End Property

        ''' <summary>
        ''' Implementación de la propiedad ErpObject descrita en la interfaz. Utilizada luego para consultar ids web
        ''' y enviar actualizaciones.
        ''' </summary>
        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return Localidad
            End Get
            Set(value As Object)
                If value.GetType Is GetType(localidad) Then
                    Localidad = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Lista con archivos para enviar/publicar a WEB
        ''' </summary>
        Public Property lstFiles As List(Of api_zalritix.file) Implements IWebObject.lstFiles
            Get
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))
            End Set
        End Property

        ''' <summary>
        ''' Lista con archivos para eliminar de la WEB
        ''' </summary>
        Public Property lstFilesToDelete As List(Of api_zalritix.file) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))
            End Set
        End Property

        ''' <summary>
        ''' Implementación de la propiedad vErpObjectText des crita en la interfaz.
        ''' </summary>
        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return "La " & "localidad"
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
        ''' Implementación de la función para cargrarse a partir de un objeto del ERP dsecrita en la interfaz.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            ' Exact localidad type only. Any other type leaves the object unchanged.
            If o.GetType Is GetType(localidad) Then
                Localidad = o
                Id = CType(o, localidad).id
                ' The province's web id, so provinces must be sent and their ids saved before
                ' their localidades.
                StateOrProvinceId = CType(o, localidad).Provincia.vIdWebAdic
                Name = CType(o, localidad).nombre
                codigoPostal = CType(o, localidad).cp
            End If
        End Sub

        ''' <summary>
        ''' Actualiza el ID de la entidad que se restablece por la web, volviéndolo a guardar en el ERP.
        ''' Los objetos que tengan atributos de este tipo deben sobrescribir esta firma.
        ''' </summary>
        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
            Localidad.vIdWebAdic = idWeb
            Localidad.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        ''' <summary>
        ''' Detalla los parámetros de envío con nombre y valor como diccionario
        ''' </summary>
        Public Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim cc As New Dictionary(Of String, Object)
            Return cc
        End Function

        ''' <summary>
        ''' The payload names are taken from the properties: Id (the ERP id), StateOrProvinceId,
        ''' Name and codigoPostal.
        ''' </summary>
        Public Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {
              Id,
              StateOrProvinceId,
              Name,
              codigoPostal
           }
        End Function

        ''' <summary>
        ''' Retorna si el objeto tiene todos los campos requeridos con datos cargados, para el envío a la WEB.
        ''' </summary>
        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim lstErrors As New List(Of String)

            ' Se procesan los mensajes y se retornan.
            strErrors = String.Join(", ", lstErrors)
            ' No field is checked, so this always returns True with an empty strErrors.
            If lstErrors.Any Then strErrors = Localidad.id & " - " & strErrors & "." & vbCrLf
            Return lstErrors.Count = 0
        End Function
    End Class

    ''' <summary>
    ''' Loyalty-point payload. It is not tied to an ERP object: properties are set directly,
    ''' LoadFromErpObject does nothing, and UpdateIdWeb stores nothing.
    ''' </summary>
    Public Class tordatias
        Implements IWebObject
        Public Property userId As Nullable(Of Integer)
        Public Property yc As Nullable(Of Decimal)
        Public Property descripcion As String
        Public Property habilitado As Nullable(Of Boolean)
        Public Property orderId As Nullable(Of Integer)
        Public Property tordatiaSumados As Nullable(Of Decimal)
        Public Property tordatiaUsados As Nullable(Of Decimal)
        ''' <summary>
        ''' A new tordatiaUser is created per instance, but GetWebObject does not include it.
        ''' </summary>
        Public Property tordatiasUser As New tordatiaUser
        Public ReadOnly Property SendParameters As Boolean Implements IWebObject.SendParameters
            Get
                ' _ModoEspecial is Shared, so this depends on the last SetModoEspecial call from
                ' anywhere in the process. The three listed modes send a body. Any other value,
                ' including Nothing before the first call, sends parameters.
                Select Case _ModoEspecial
                    Case "OPCIONES",
                         "VARIACIONES",
                         "ATRIBUTOS"
                        Return False
                End Select
                Return True
            End Get
        End Property

        Public ReadOnly Property SendBody As Boolean Implements IWebObject.SendBody
            Get
                ' Always the opposite of SendParameters, so exactly one of them is True for any
                ' mode.
                Select Case _ModoEspecial
                    Case "OPCIONES",
                     "VARIACIONES",
                     "ATRIBUTOS"
                        Return True
                End Select
                Return False
            End Get
        End Property


        Public Class tordatiaUser
            Public Property userId As Nullable(Of Integer)
            Public Property orderId As Nullable(Of Decimal)
            Public Property tordatiaSumados As Nullable(Of Decimal)
            Public Property tordatiaUsados As Nullable(Of Decimal)
        End Class

        Public Property Id As Integer?

#Region "Miembros implementados"

        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                ' Both accessors throw, so callers must never read or set ErpObject on this type.
                Throw New NotImplementedException()
            End Get
            Set(value As Object)
                Throw New NotImplementedException()
            End Set
        End Property

        Private Property _lstFiles As List(Of api_zalritix.file)
#End Region

        ''' <summary>
        ''' Lista con archivos para enviar/publicar a WEB
        ''' </summary>
        Public Property lstFiles As List(Of api_zalritix.file) Implements IWebObject.lstFiles
            Get
                ' Unlike the other classes here, this list is kept, so files added to it stay on
                ' the instance.
                If _lstFiles Is Nothing Then _lstFiles = New List(Of api_zalritix.file)
                Return _lstFiles
            End Get
            Set(value As List(Of api_zalritix.file))
                _lstFiles = value
            End Set
        End Property

        ''' <summary>
        ''' Lista con archivos para eliminar de la WEB
        ''' </summary>
        Public Property lstFilesToDelete As List(Of api_zalritix.file) Implements IWebObject.lstFilesToDelete
            Get
                ' A new list is returned on every read and the setter discards its value, so
                ' nothing is ever listed for deletion.
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))
            End Set
        End Property

        ''' <summary>
        ''' Implementación de la propiedad vErpObjectText des crita en la interfaz.
        ''' </summary>
        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return "Los " & "tordatias"
            End Get
        End Property

        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property
        ''' <summary>
        ''' determina la función del ent_web a aplicar.
        ''' </summary>
        ''' <param name="valor">OPCIONES o VARIACIONES o IMAGENES</param>
        Shared _ModoEspecial As String
        ''' <summary>
        ''' This sets the mode for every tordatias instance at once. It must be called before
        ''' sending and stays in effect until called again.
        ''' </summary>
        Public Shared Sub SetModoEspecial(valor As String)
            _ModoEspecial = valor
        End Sub

        ''' <summary>
        ''' Implementación de la función para cargrarse a partir de un objeto del ERP dsecrita en la interfaz.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject

        End Sub

        ''' <summary>
        ''' Detalla los parámetros de envío con nombre y valor como diccionario
        ''' </summary>
        Public Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            ' Always empty, even when SendParameters is True.
            Dim cc As New Dictionary(Of String, Object)
            Return cc
        End Function

        Public Function GetWebObject() As Object Implements IWebObject.GetWebObject
            ' Only userId, yc, descripcion and habilitado are sent. Null values stay in the
            ' payload as null.
            Return New With {
               Me.userId,
               Me.yc,
               .descripcion = Me.descripcion,
               .habilitado = Me.habilitado
            }
        End Function

        ''' <summary>
        ''' Retorna si el objeto tiene todos los campos requeridos con datos cargados, para el envío a la WEB.
        ''' </summary>
        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            ' Always True, and strErrors is left as the caller passed it.
            Return True
        End Function

        ''' <summary>
        ''' Actualiza el ID de la entidad que se retorna por la web, volviéndolo a guardar en el ERP.
        ''' Los objetos que tengan atributos de este tipo deben sobrescribir esta firma.
        ''' </summary>
        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
        End Sub
    End Class

    Partial Public Class promocionCategoria
        Implements IWebObject

        Public Property PromocionCategoria As promocion_categoria
            Get
                If _PromocionCategoria Is Nothing Then
                    _PromocionCategoria = New promocion_categoria
                End If
                Return _PromocionCategoria
            End Get
            Set(value As promocion_categoria)
                _PromocionCategoria = value
            End Set
        End Property

        Public Property Id As Nullable(Of Integer)
        Public Property title As String
        Public Property slug As String
        Public Property isActive As Boolean
        Public Property thumbnailImage As String
        Public Property thumbnailImageUrl As String

        ''' <summary>
        ''' Implementación de la propiedad ErpObject descrita en la interfaz. Utilizada luego para consultar ids web
        ''' y enviar actualizaciones.
        ''' </summary>
        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return PromocionCategoria
            End Get
            Set(value As Object)
                ' Exact type only. Any other value is ignored.
                If value.GetType Is GetType(promocion_categoria) Then
                    PromocionCategoria = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Lista con archivos para enviar/publicar a WEB
        ''' </summary>
        Public Property lstFiles As List(Of api_zalritix.file) Implements IWebObject.lstFiles
            Get
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))
            End Set
        End Property

        ''' <summary>
        ''' Lista con archivos para eliminar de la WEB
        ''' </summary>
        Public Property lstFilesToDelete As List(Of api_zalritix.file) Implements IWebObject.lstFilesToDelete
            Get
                Return New List(Of api_zalritix.file)
            End Get
            Set(value As List(Of api_zalritix.file))
            End Set
        End Property

        ''' <summary>
        ''' Implementación de la propiedad vErpObjectText des crita en la interfaz.
        ''' </summary>
        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return "La " & "promocion_categoria"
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
        ''' Implementación de la función para cargrarse a partir de un objeto del ERP dsecrita en la interfaz.
        ''' </summary>
        Public Sub LoadFromErpObject(o As Object) Implements IWebObject.LoadFromErpObject
            If o.GetType Is GetType(promocion_categoria) Then
                PromocionCategoria = o
                ' Unlike the other classes, Id comes from id_web rather than the ERP id. The call
                ' is late-bound on Object, as are the descripcion reads below.
                Id = o.id_web()
                title = o.descripcion
                ' Spaces become underscores, e.g. "Promo Verano" gives "Promo_Verano". A Nothing
                ' descripcion throws here.
                slug = o.descripcion.Replace(" ", "_")
                ' Active exactly when the record is not marked vBaja.
                isActive = Not CType(o, promocion_categoria).vBaja
                ' Both thumbnail fields are always sent as empty strings.
                thumbnailImage = ""
                thumbnailImageUrl = ""
            End If
        End Sub
    End Class

End Class
End Namespace
