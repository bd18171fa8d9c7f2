' Defines the JSON shapes exchanged with a points and redemption web service. Newtonsoft
' JsonProperty attributes map each property to its wire name, and all the types are nested in one
' outer class. Request classes cover sending points by email, adding or removing points directly
' with client and operator details, creating a QR and assigning points to a QR. Response classes
' carry assignment results, single and paged redemption lookups and client searches. Computed
' members check or reformat what the service sent, and most of them turn missing or bad data into
' 0, False or "-" instead of throwing.
Imports RestSharp
Imports RestSharp.Authenticators
Imports modEntities
Imports Newtonsoft.Json.Linq
Imports System.Web.UI.WebControls
Imports Newtonsoft.Json
Imports System.Web
Imports System.Web.Services.Protocols
Imports System.Drawing

Namespace modWebServices
''' <summary>
''' The outer class has no members of its own and only groups the nested types, which callers reach
''' as tienda_de_puntos_json.TypeName.
''' </summary>
Public Class tienda_de_puntos_json

    ''' <summary>
    ''' Body for sending an amount to an email address. Type defaults to "email", so callers only
    ''' need to set Email and Amount.
    ''' </summary>
    Public Class EnviarPuntosEmailRequest
        <JsonProperty("type")>
        Public Property Type As String = "email"

        <JsonProperty("email")>
        Public Property Email As String

        <JsonProperty("amount")>
        Public Property Amount As Decimal
    End Class

    ''' <summary>
    ''' Body for a direct points movement. Nothing sets a default for Type, so the caller must put
    ''' one of the two constants declared below into it.
    ''' </summary>
    Public Class AsignacionDirectaPuntosRequest
        <JsonProperty("type")>
        Public Property Type As String

        <JsonProperty("amount")>
        Public Property Amount As Decimal

        <JsonProperty("external_id")>
        Public Property ExternalId As String

        <JsonProperty("extra_data")>
        Public Property ExtraData As String

        ''' <summary>
        ''' Declared nullable so the flag can be left unset rather than forced to False. BranchId
        ''' follows the same pattern.
        ''' </summary>
        <JsonProperty("ignoreCreateClient")>
        Public Property IgnoreCreateClient As Boolean?

        <JsonProperty("client")>
        Public Property Client As ClienteInfo

        <JsonProperty("operator")>
        Public Property OperatorInfo As OperadorInfo

        <JsonProperty("branch_id")>
        Public Property BranchId As Integer?

        <JsonProperty("reason")>
        Public Property Reason As String


        ''' <summary>
        ''' JsonIgnore keeps these out of the body. They are the two values meant for the Type
        ''' property, one for adding and one for subtracting.
        ''' </summary>
        <JsonIgnore>
        Public Const TIPO_INTEGRACION_ADD As String = "integration-add"
        <JsonIgnore>
        Public Const TIPO_INTEGRACION_SUB As String = "integration-sub"
    End Class
    ''' <summary>
    ''' Client details written into a request. Unlike the response-side ClientInfo below, it has no
    ''' id or counters.
    ''' </summary>
    Public Class ClienteInfo
        <JsonProperty("email")>
        Public Property Email As String

        <JsonProperty("dni")>
        Public Property Dni As String

        <JsonProperty("first_name")>
        Public Property FirstName As String

        <JsonProperty("last_name")>
        Public Property LastName As String

        <JsonProperty("phone")>
        Public Property Phone As String
    End Class

    ''' <summary>
    ''' Has the same five fields as ClienteInfo but is a separate type, which serializes under the
    ''' "operator" key.
    ''' </summary>
    Public Class OperadorInfo
        <JsonProperty("email")>
        Public Property Email As String

        <JsonProperty("dni")>
        Public Property Dni As String

        <JsonProperty("first_name")>
        Public Property FirstName As String

        <JsonProperty("last_name")>
        Public Property LastName As String

        <JsonProperty("phone")>
        Public Property Phone As String
    End Class

    ''' <summary>
    ''' The defaults mean a reply lacking any of these keys still gives Success False, Status 0, an
    ''' empty Message and a non-null Data. Callers can then reach Data.Points unless the JSON sends
    ''' an explicit null.
    ''' </summary>
    Public Class AsignacionDirectaPuntosResponse
        <JsonProperty("success")>
        Public Property Success As Boolean = False

        <JsonProperty("status")>
        Public Property Status As Integer = 0

        <JsonProperty("message")>
        Public Property Message As String = String.Empty

        <JsonProperty("data")>
        Public Property Data As AsignacionPuntosData = New AsignacionPuntosData()
    End Class

    Public Class AsignacionPuntosData
        <JsonProperty("pointOperationId")>
        Public Property PointOperationId As String = String.Empty

        <JsonProperty("clientId")>
        Public Property ClientId As String = String.Empty

        <JsonProperty("points")>
        Public Property Points As PuntosDetalle = New PuntosDetalle()

        ''' <summary>
        ''' Returns True only when both ids are non-empty and Points is present. A reply that left
        ''' the default empty strings in place, for example one with no pointOperationId, returns
        ''' False.
        ''' </summary>
        Public Function ValidarDatos() As Boolean
            Try
                Return Not String.IsNullOrEmpty(PointOperationId) AndAlso
                   Not String.IsNullOrEmpty(ClientId) AndAlso
                   Points IsNot Nothing
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class

    Public Class PuntosDetalle
        <JsonProperty("initialPointsToGive")>
        Public Property InitialPointsToGive As Integer

        <JsonProperty("totalPointsToGive")>
        Public Property TotalPointsToGive As Integer

        <JsonProperty("amount")>
        Public Property Amount As String

        <JsonProperty("selectedRewardType")>
        Public Property SelectedRewardType As String

        <JsonProperty("levelBonusPoints")>
        Public Property LevelBonusPoints As Integer

        <JsonProperty("pointRulesBonusPoints")>
        Public Property PointRulesBonusPoints As Integer

        ''' <summary>
        ''' Adds the two bonus kinds. Under VB's default overflow checking, a sum past Integer range
        ''' throws, and the Catch turns that into 0.
        ''' </summary>
        Public ReadOnly Property TotalBonusPoints As Integer
            Get
                Try
                    Return LevelBonusPoints + PointRulesBonusPoints
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

        ''' <summary>
        ''' NumberStyles.Number also accepts a comma group separator, a leading or trailing sign and
        ''' surrounding spaces. For example, "1,250.50" gives 1250.50 and " -3 " gives -3.
        ''' </summary>
        Public Function ObtenerAmountComoDecimal() As Decimal
            Try
                Dim montoDecimal As Decimal

                ' Amount comes back as text. TryParse uses the invariant culture, so a dot is the
                ' decimal separator. Nothing, empty or unparseable
                ' text gives 0, which cannot be told apart from a real zero.
                If Decimal.TryParse(Amount, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, montoDecimal) Then
                    Return montoDecimal
                Else
                    Return 0D
                End If
            Catch ex As Exception
                Return 0D
            End Try
        End Function

        ''' <summary>
        ''' Checks that the service's total equals the initial points plus both bonuses. For
        ''' example, 100 initial, 10 level and 5 rule points make 115, so a TotalPointsToGive of 115
        ''' gives True and 120 gives False. An overflow in the addition is caught and gives False.
        ''' </summary>
        Public Function ValidarCoherenciaPuntos() As Boolean
            Try
                Dim puntosCalculados As Integer = InitialPointsToGive + TotalBonusPoints
                Return (puntosCalculados = TotalPointsToGive)
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Body for creating a QR. Type defaults to "print", so only Description and Amount usually
    ''' need setting.
    ''' </summary>
    Public Class CrearQRRequest
        <JsonProperty("type")>
        Public Property Type As String = "print"

        <JsonProperty("description")>
        Public Property Description As String

        <JsonProperty("amount")>
        Public Property Amount As Decimal
    End Class

    Public Class CrearQRResponse
        <JsonProperty("id")>
        Public Property Id As String

        <JsonProperty("image")>
        Public Property ImageUrl As String

        <JsonProperty("url")>
        Public Property Url As String

        <JsonProperty("status")>
        Public Property Status As String

        <JsonProperty("amount")>
        Public Property Amount As Decimal

        <JsonProperty("description")>
        Public Property Description As String
    End Class

    ''' <summary>
    ''' Body for assigning points to a QR. Status defaults to "active".
    ''' </summary>
    Public Class AsignarPuntosQRRequest
        <JsonProperty("status")>
        Public Property Status As String = "active"

        <JsonProperty("amount")>
        Public Property Amount As Decimal
    End Class

    ''' <summary>
    ''' Status here is read from the "statusCode" key, while BuscarClienteResponse and
    ''' AsignacionDirectaPuntosResponse read "status". Keep the key that matches each reply when
    ''' editing.
    ''' </summary>
    Public Class ValidarCanjeResponse
        <JsonProperty("success")>
        Public Property Success As Boolean

        <JsonProperty("statusCode")>
        Public Property Status As Integer

        <JsonProperty("message")>
        Public Property Message As String

        <JsonProperty("data")>
        Public Property Canje As CanjeData
    End Class

    ''' <summary>
    ''' A single redemption, with the same fields as CanjeItem minus the product. Nullable amounts
    ''' and dates stay Nothing when the JSON omits them or sends null.
    ''' </summary>
    Public Class CanjeData
        <JsonProperty("id")>
        Public Property Id As String

        <JsonProperty("type")>
        Public Property Type As String

        <JsonProperty("moneyAmount")>
        Public Property MoneyAmount As Decimal?

        <JsonProperty("code")>
        Public Property Code As String

        <JsonProperty("imageQrUrl")>
        Public Property ImageQrUrl As String

        <JsonProperty("status")>
        Public Property Status As String

        <JsonProperty("points")>
        Public Property Points As Integer

        <JsonProperty("externalUrl")>
        Public Property ExternalUrl As String

        <JsonProperty("externalId")>
        Public Property ExternalId As String

        <JsonProperty("metadata")>
        Public Property Metadata As String

        <JsonProperty("expirationDate")>
        Public Property ExpirationDate As Date?

        <JsonProperty("createdAt")>
        Public Property CreatedAt As Date?

        <JsonProperty("updatedAt")>
        Public Property UpdatedAt As Date?
    End Class

    ''' <summary>
    ''' One page of redemptions plus paging data. No defaults are set, so Data, Meta and Links are
    ''' Nothing when their keys are missing.
    ''' </summary>
    Public Class ObtenerCanjesResponse
        <JsonProperty("success")>
        Public Property Success As Boolean

        <JsonProperty("statusCode")>
        Public Property Status As Integer

        <JsonProperty("message")>
        Public Property Message As String

        <JsonProperty("data")>
        Public Property Data As List(Of CanjeItem)

        <JsonProperty("meta")>
        Public Property Meta As MetaInfo

        <JsonProperty("links")>
        Public Property Links As LinksInfo
    End Class

    ''' <summary>
    ''' One redemption in a list, with its product attached.
    ''' </summary>
    Public Class CanjeItem
        <JsonProperty("id")>
        Public Property Id As String

        <JsonProperty("type")>
        Public Property Type As String

        <JsonProperty("moneyAmount")>
        Public Property MoneyAmount As Decimal?

        <JsonProperty("code")>
        Public Property Code As String

        <JsonProperty("imageQrUrl")>
        Public Property ImageQrUrl As String

        <JsonProperty("status")>
        Public Property Status As String

        <JsonProperty("points")>
        Public Property Points As Integer

        <JsonProperty("externalUrl")>
        Public Property ExternalUrl As String

        <JsonProperty("externalId")>
        Public Property ExternalId As String

        <JsonProperty("metadata")>
        Public Property Metadata As String

        <JsonProperty("expirationDate")>
        Public Property ExpirationDate As Date?

        <JsonProperty("createdAt")>
        Public Property CreatedAt As Date?

        <JsonProperty("updatedAt")>
        Public Property UpdatedAt As Date?

        <JsonProperty("product")>
        Public Property Product As ProductInfo

        ''' <summary>
        ''' Active means the status is exactly "delivered" and, if an expiration date exists, it is
        ''' later than the local clock. For example, a delivered item with no expiration gives True,
        ''' one that expired yesterday gives False, and any other status gives False whatever the
        ''' date.
        ''' </summary>
        Public ReadOnly Property IsActive As Boolean
            Get
                Return Status = "delivered" AndAlso
                       If(ExpirationDate.HasValue, ExpirationDate > DateTime.Now, True)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A redeemed product's settings. Many limits and prices are nullable, and the read-only
    ''' properties below flatten them.
    ''' </summary>
    Public Class ProductInfo
        <JsonProperty("id")>
        Public Property Id As String

        <JsonProperty("name")>
        Public Property Name As String

        <JsonProperty("description")>
        Public Property Description As String

        <JsonProperty("shortDescription")>
        Public Property ShortDescription As String

        <JsonProperty("termsAndConditions")>
        Public Property TermsAndConditions As String

        <JsonProperty("postExchangeMessageEnabled")>
        Public Property PostExchangeMessageEnabled As Boolean

        <JsonProperty("postExchangeMessage")>
        Public Property PostExchangeMessage As String

        <JsonProperty("pathImage")>
        Public Property PathImage As String

        <JsonProperty("isEnabled")>
        Public Property IsEnabled As Integer?

        <JsonProperty("controlStockValue")>
        Public Property ControlStockValue As Integer?

        <JsonProperty("controlStock")>
        Public Property ControlStock As Boolean

        <JsonProperty("isMaxPurchasesEnabled")>
        Public Property IsMaxPurchasesEnabled As Boolean

        <JsonProperty("maxPurchases")>
        Public Property MaxPurchases As Integer?

        <JsonProperty("isMaxMonthlyPurchasesEnabled")>
        Public Property IsMaxMonthlyPurchasesEnabled As Boolean

        <JsonProperty("maxMonthlyPurchases")>
        Public Property MaxMonthlyPurchases As Integer?

        <JsonProperty("expirationDate")>
        Public Property ExpirationDate As Date?

        <JsonProperty("giveCoupon")>
        Public Property GiveCoupon As Boolean

        <JsonProperty("isTimeRestrictionEnabled")>
        Public Property IsTimeRestrictionEnabled As Boolean

        <JsonProperty("timeRestrictionAmount")>
        Public Property TimeRestrictionAmount As Integer?

        <JsonProperty("timeRestrictionUnit")>
        Public Property TimeRestrictionUnit As Integer?

        <JsonProperty("maxPeriodPurchases")>
        Public Property MaxPeriodPurchases As Integer?

        <JsonProperty("createdAt")>
        Public Property CreatedAt As Date?

        <JsonProperty("updatedAt")>
        Public Property UpdatedAt As Date?

        <JsonProperty("deletedAt")>
        Public Property DeletedAt As Date?

        <JsonProperty("externalProviderType")>
        Public Property ExternalProviderType As String

        <JsonProperty("businessProductType")>
        Public Property BusinessProductType As String

        <JsonProperty("type")>
        Public Property Type As String

        <JsonProperty("externalId")>
        Public Property ExternalId As String

        <JsonProperty("price")>
        Public Property Price As Decimal?

        <JsonProperty("minPrice")>
        Public Property MinPrice As Decimal?

        <JsonProperty("maxPrice")>
        Public Property MaxPrice As Decimal?

        <JsonProperty("allowExpiration")>
        Public Property AllowExpiration As Boolean

        <JsonProperty("expirationTermInDays")>
        Public Property ExpirationTermInDays As Integer?

        <JsonProperty("isAvailableInSpecificBranches")>
        Public Property IsAvailableInSpecificBranches As Boolean


        ''' <summary>
        ''' A missing MaxPurchases reads as 0, the same as an explicit 0. Check MaxPurchases itself
        ''' when the two must be told apart.
        ''' </summary>
        Public ReadOnly Property MaxPurchasesValue As Integer
            Get
                Return MaxPurchases.GetValueOrDefault()
            End Get
        End Property

        ''' <summary>
        ''' Like the other *Value properties, a missing price reads as 0D.
        ''' </summary>
        Public ReadOnly Property PriceValue As Decimal
            Get
                Return Price.GetValueOrDefault()
            End Get
        End Property

        Public ReadOnly Property MinPriceValue As Decimal
            Get
                Return MinPrice.GetValueOrDefault()
            End Get
        End Property

        Public ReadOnly Property MaxPriceValue As Decimal
            Get
                Return MaxPrice.GetValueOrDefault()
            End Get
        End Property

        ''' <summary>
        ''' A missing term reads as 0 days, the same as an explicit zero.
        ''' </summary>
        Public ReadOnly Property ExpirationTermInDaysValue As Integer
            Get
                Return ExpirationTermInDays.GetValueOrDefault()
            End Get
        End Property

        ''' <summary>
        ''' IsEnabled is an integer flag, and only exactly 1 counts as enabled. Nothing, 0 or any
        ''' other number gives False.
        ''' </summary>
        Public ReadOnly Property IsProductEnabled As Boolean
            Get
                Return IsEnabled.HasValue AndAlso IsEnabled.Value = 1
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Paging block of ObtenerCanjesResponse, copied as the service sends it.
    ''' </summary>
    Public Class MetaInfo
        <JsonProperty("totalItems")>
        Public Property TotalItems As Integer

        <JsonProperty("itemCount")>
        Public Property ItemCount As Integer

        <JsonProperty("itemsPerPage")>
        Public Property ItemsPerPage As Integer

        <JsonProperty("totalPages")>
        Public Property TotalPages As Integer

        <JsonProperty("currentPage")>
        Public Property CurrentPage As Integer

        <JsonProperty("from")>
        Public Property From As Integer

        <JsonProperty("to")>
        Public Property [To] As Integer

        ' Propiedades calculadas útiles
        Public ReadOnly Property HasNextPage As Boolean
            Get
                ' Pages count from 1. Page 2 of 5 gives True, page 5 of 5 gives False, and an
                ' empty result with TotalPages 0 gives False.
                Return CurrentPage < TotalPages
            End Get
        End Property

        Public ReadOnly Property HasPreviousPage As Boolean
            Get
                ' Page 1, or a missing currentPage that reads as 0, gives False.
                Return CurrentPage > 1
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Navigation link strings taken as sent, with no checks or rebuilding.
    ''' </summary>
    Public Class LinksInfo
        <JsonProperty("first")>
        Public Property First As String

        <JsonProperty("previous")>
        Public Property Previous As String

        <JsonProperty("next")>
        Public Property [Next] As String

        <JsonProperty("last")>
        Public Property Last As String

        <JsonProperty("path")>
        Public Property Path As String

        <JsonProperty("firstPageUrl")>
        Public Property FirstPageUrl As String

        <JsonProperty("lastPageUrl")>
        Public Property LastPageUrl As String
    End Class

    ''' <summary>
    ''' Reply to a client search. Client is Nothing when "data" is absent or null.
    ''' </summary>
    Public Class BuscarClienteResponse
        <JsonProperty("success")>
        Public Property Success As Boolean

        <JsonProperty("status")>
        Public Property Status As Integer

        <JsonProperty("message")>
        Public Property Message As String

        <JsonProperty("data")>
        Public Property Client As ClientInfo
    End Class

    ''' <summary>
    ''' Client as returned by the service. Id is Integer, so a missing id reads as 0.
    ''' </summary>
    Public Class ClientInfo
        <JsonProperty("id")>
        Public Property Id As Integer

        <JsonProperty("name")>
        Public Property Name As String

        <JsonProperty("email")>
        Public Property Email As String

        <JsonProperty("first_name")>
        Public Property FirstName As String

        <JsonProperty("last_name")>
        Public Property LastName As String

        <JsonProperty("dni")>
        Public Property Dni As String

        <JsonProperty("phone")>
        Public Property Phone As String

        <JsonProperty("gender")>
        Public Property Gender As Integer

        <JsonProperty("affiliate_card")>
        Public Property AffiliateCard As String

        <JsonProperty("score")>
        Public Property Score As Integer

        <JsonProperty("description")>
        Public Property Description As String

        <JsonProperty("birthday")>
        Public Property Birthday As Date?

        <JsonProperty("status")>
        Public Property Status As String

        <JsonProperty("created_at")>
        Public Property CreatedAt As Date?

        <JsonProperty("last_transaction")>
        Public Property LastTransacction As Date?

        <JsonProperty("purchases_counter")>
        Public Property PurchasesCounter As Integer

        <JsonProperty("reads_counter")>
        Public Property ReadsCounter As Integer


        ''' <summary>
        ''' Display text for the last transaction. When LastTransacction is Nothing, reading .Value
        ''' throws and the Catch returns "-". Otherwise the Date is converted to text for the blank
        ''' check, which it passes, and the formatted value is returned.
        ''' </summary>
        <JsonIgnore>
        Public ReadOnly Property vUltTransaccion As String
            Get
                Try
                    Dim value As String

                    If String.IsNullOrWhiteSpace(LastTransacction.Value) Then
                        value = "-"
                    Else
                        ' In this custom format the slashes and colon are replaced by the current
                        ' culture's date and time separators.
                        value = LastTransacction.Value.ToString("dd/MM/yyyy HH:mm")
                    End If
                    Return value
                Catch ex As Exception
                    Return "-"
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Birthday display text, built the same way as vUltTransaccion but with the date only. A
        ''' missing birthday ends in the Catch and gives "-".
        ''' </summary>
        <JsonIgnore>
        Public ReadOnly Property vFechaCumpleanios As String
            Get
                Try
                    Dim value As String

                    If String.IsNullOrWhiteSpace(Birthday.Value) Then
                        value = "-"
                    Else
                        value = Birthday.Value.ToString("dd/MM/yyyy")
                    End If
                    Return value
                Catch ex As Exception
                    Return "-"
                End Try
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A generic reply wrapper. Data is typed Object, so Newtonsoft fills it with a JToken such as
    ''' a JObject or JArray, or with a primitive, which callers must convert themselves.
    ''' </summary>
    Public Class ApiResponse
        <JsonProperty("success")>
        Public Property Success As Boolean

        <JsonProperty("message")>
        Public Property Message As String

        <JsonProperty("data")>
        Public Property Data As Object
    End Class

    ''' <summary>
    ''' Error body from the service. Its StatusCode is text and is kept apart from the Integer
    ''' status that ApiException carries. Errors groups lists of messages under string keys.
    ''' </summary>
    Public Class ErrorResponse
        <JsonProperty("statusCode")>
        Public Property StatusCode As String

        <JsonProperty("message")>
        Public Property Message As String

        <JsonProperty("errors")>
        Public Property Errors As Dictionary(Of String, List(Of String))
    End Class

    ''' <summary>
    ''' Exception carrying a numeric status plus either a plain message or a parsed ErrorResponse.
    ''' </summary>
    Public Class ApiException
        Inherits Exception

        Public Property StatusCode As Integer
        Public Property ErrorResponse As ErrorResponse

        ''' <summary>
        ''' This constructor leaves ErrorResponse as Nothing, so readers must check it before use.
        ''' </summary>
        Public Sub New(statusCode As Integer, message As String)
            MyBase.New(message)
            Me.StatusCode = statusCode
        End Sub

        ''' <summary>
        ''' errorResponse must not be Nothing. Its Message is read for the base constructor first,
        ''' so Nothing raises a NullReferenceException instead of building this exception.
        ''' </summary>
        Public Sub New(statusCode As Integer, errorResponse As ErrorResponse)
            MyBase.New(errorResponse.Message)
            Me.StatusCode = statusCode
            Me.ErrorResponse = errorResponse
        End Sub
    End Class
End Class
End Namespace
