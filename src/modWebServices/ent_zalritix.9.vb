' Maps business records to a web API through the IWebObject contract. Each implementer says
' whether its data goes out as parameters or as a body. It exposes its fields as a name/value
' dictionary (LoadParameters) or as an anonymous object (GetWebObject), reports missing required
' fields in an error string, and can take back the id the web side assigns. promocionCategoria
' writes that id onto its linked record inside the session's connection and transaction.
' sendEmailProducts copies its fields from another sendEmailProducts, sends them only as
' parameters, and ignores returned ids.
#Region "Imports"

Imports System.IO
Imports System.Windows.Forms
Imports System.Security.Cryptography

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Telerik.WinControls.Layouts

Imports modTools.DataConversion
Imports modTools.FuncionesExcel
Imports modTools.FuncionesTextos
Imports modWebServices.api_zalritix
Imports modWebServices.ent_zalritix
Imports modWebServices.api_zalritix.enums
Imports modWebServices.ent_zalritix.ApiMethods
Imports modEntities.ClsAction
Imports WEB = modEntities.ClsEnterprise.Web
#End Region

Namespace modWebServices
Partial Public Class ent_zalritix

#Region "    Promociones"

    Partial Public Class promocionCategoria
        Implements IWebObject

        ''' <summary>
        ''' Stores idWeb on the linked PromocionCategoria record and saves it through the session's
        ''' shared connection and transaction, so the write joins whatever transaction is open
        ''' there.
        ''' </summary>
        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb

            PromocionCategoria.id_web = idWeb
            PromocionCategoria.Update(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)

        End Sub

        ''' <summary>
        ''' The keys are the web field names; GetWebObject uses the same six names, so both forms
        ''' carry the same data.
        ''' </summary>
        Public Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim vParameters As New Dictionary(Of String, Object)
            With vParameters
                .Add("id", Id)
                .Add("title", title)
                .Add("slug", slug)
                .Add("isActive", isActive)
                .Add("thumbnailImage", thumbnailImage)
                .Add("thumbnailImageUrl", thumbnailImageUrl)
            End With
            Return vParameters
        End Function

        Public Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return New With {.id = Id,
                             .title = title,
                             .slug = slug,
                             .isActive = isActive,
                             .thumbnailImage = thumbnailImage,
                             .thumbnailImageUrl = thumbnailImageUrl
                            }
        End Function

        ''' <summary>
        ''' Only id is checked, and CStr of an integer is never blank, so the test reduces to
        ''' Id.HasValue. On failure the message is prefixed with the linked record's id, e.g. "15 -
        ''' id." plus a newline; on success strErrors is the empty join.
        ''' </summary>
        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim vLstRequired As New List(Of String)
            If Not Id.HasValue OrElse String.IsNullOrWhiteSpace(CStr(Id.Value)) Then vLstRequired.Add("id")
            strErrors = String.Join(", ", vLstRequired)
            If vLstRequired.Any Then strErrors = String.Concat(PromocionCategoria.id, " - ", strErrors, "." & vbNewLine)
            Return vLstRequired.Count = 0
        End Function

    End Class
#End Region

#Region "    Envios Correo Zalritix"
    Public Class sendEmailProducts
        Implements IWebObject


        ''' <summary>
        ''' Backing store for ErpObject, holding the source instance assigned through the setter.
        ''' </summary>
        Private _sendEmailProducts As sendEmailProducts
        Public Property Id As Integer?

        Public Property emailSubject As String
        Public Property productsSubtitle As String
        Public Property description As String
        Public Property descriptionToBottom As String
        Public Property customerId As Integer
        Public Property productsId As List(Of Integer)


        Public Property ErpObject As Object Implements IWebObject.ErpObject
            Get
                Return _sendEmailProducts
            End Get
            Set(value As Object)
                ' Only an exact sendEmailProducts type is accepted; values of other types leave
                ' the stored object unchanged.
                If value.GetType Is GetType(sendEmailProducts) Then _sendEmailProducts = CType(value, sendEmailProducts)
            End Set
        End Property

        ''' <summary>
        ''' Parameters on and body off means the data is sent from LoadParameters, which is why
        ''' GetWebObject returns Nothing.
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

        Public ReadOnly Property EnviaIdEnPut As Boolean Implements IWebObject.EnviaIdEnPut
            Get
                Return True
            End Get
        End Property

        Private Property _lstFiles As List(Of [file])

        Public Property lstFiles As List(Of [file]) Implements IWebObject.lstFiles
            Get
                ' Created on first read, so the getter never returns Nothing, even after the
                ' setter is given Nothing.
                If _lstFiles Is Nothing Then _lstFiles = New List(Of [file])
                Return _lstFiles
            End Get
            Set(value As List(Of [file]))
                _lstFiles = value
            End Set
        End Property

        Public Property lstFilesToDelete As List(Of [file]) Implements IWebObject.lstFilesToDelete
            Get
                ' A new empty list on every read, with the setter discarding its value, so items
                ' added here are lost and nothing is ever queued for deletion.
                Return New List(Of [file])
            End Get
            Set(value As List(Of [file]))

            End Set
        End Property

        Public ReadOnly Property vErpObjectText As String Implements IWebObject.vErpObjectText
            Get
                Return "Email Products"
            End Get
        End Property

        ''' <summary>
        ''' Copies six fields from another sendEmailProducts of exactly that type; Id is not copied.
        ''' productsId is assigned by reference, so both instances share one list.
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

        ''' <summary>
        ''' Left empty: an email send yields no web id to record.
        ''' </summary>
        Public Sub UpdateIdWeb(idWeb As Integer) Implements IWebObject.UpdateIdWeb
        End Sub

        Public Function LoadParameters() As Dictionary(Of String, Object) Implements IWebObject.LoadParameters
            Dim vParameters As New Dictionary(Of String, Object)

            With vParameters
                .Add("emailSubject", Me.emailSubject)
                .Add("productsSubtitle", Me.productsSubtitle)
                .Add("description", Me.description)
                .Add("descriptionToBottom", Me.descriptionToBottom)
                ' customerId and productsId go in as an Integer and a List rather than as text;
                ' their formatting is left to whoever consumes the dictionary.
                .Add("customerId", Me.customerId)
                .Add("productsId", Me.productsId)
            End With

            Return vParameters
        End Function

        Public Function GetWebObject() As Object Implements IWebObject.GetWebObject
            Return Nothing
        End Function

        ''' <summary>
        ''' Subject and subtitle must be non-blank, customerId nonzero, and productsId non-empty;
        ''' both description fields are optional. strErrors is just the comma list, e.g.
        ''' "customerId, productsId", without the record prefix used by promocionCategoria.
        ''' </summary>
        Public Function RequiredFields(ByRef strErrors As String) As Boolean Implements IWebObject.RequiredFields
            Dim vLstRequired As New List(Of String)

            If String.IsNullOrWhiteSpace(emailSubject) Then vLstRequired.Add("emailSubject")
            If String.IsNullOrWhiteSpace(productsSubtitle) Then vLstRequired.Add("productsSubtitle")
            If customerId = 0 Then vLstRequired.Add("customerId")
            If Me.productsId Is Nothing OrElse Not Me.productsId.Any Then vLstRequired.Add("productsId")

            strErrors = String.Join(", ", vLstRequired)
            Return Not vLstRequired.Any
        End Function
    End Class
#End Region
    ''' <summary>
    ''' Contract shared by web-synchronised objects. LoadFromErpObject or ErpObject feeds the data
    ''' in, LoadParameters or GetWebObject turns it into the outgoing form, and UpdateIdWeb accepts
    ''' the id assigned on the web side.
    ''' </summary>
    Public Interface IWebObject

        Property ErpObject As Object

        Property lstFiles As List(Of [file])
        Property lstFilesToDelete As List(Of [file])

        ReadOnly Property vErpObjectText As String

        ''' <summary>
        ''' Flags that tell the caller which of LoadParameters or GetWebObject supplies the outgoing
        ''' data.
        ''' </summary>
        ReadOnly Property SendParameters As Boolean
        ReadOnly Property SendBody As Boolean

        ReadOnly Property EnviaIdEnPut As Boolean

        Sub LoadFromErpObject(o As Object)

        Function LoadParameters() As Dictionary(Of String, Object)

        Function GetWebObject() As Object

        ''' <summary>
        ''' Returns True when nothing is missing; strErrors receives the missing field names either
        ''' way, and is empty when none are missing.
        ''' </summary>
        Function RequiredFields(ByRef strErrors As String) As Boolean

        Sub UpdateIdWeb(idWeb As Integer)

    End Interface

End Class
End Namespace
