' Declares the request and response bodies exchanged with the points-store service. The requests
' cover sending points by email, adding or subtracting points directly, creating a QR code and
' crediting points to one. The responses cover assignment results, redemption validation,
' paginated redemption lists and client lookup. Each property is bound to its wire name with a
' Newtonsoft.Json attribute, so renaming a property keeps its JSON key for as long as the
' attribute stays. Responses nest: an assignment response holds AsignacionPuntosData, which holds
' PuntosDetalle, and a redemption list holds CanjeItem entries with a ProductInfo, plus MetaInfo
' and LinksInfo for paging. Helper members only read the deserialized values, and many of them
' turn missing or malformed input into defaults such as 0, False or "-" instead of throwing.
Imports RestSharp
Imports modFunciones
Imports System.Drawing
Imports Newtonsoft.Json

Namespace modWebServices
Partial Public Class tienda_de_puntos_json
    ''' <summary>
    ''' Type starts as "email", so a caller only has to set Email and Amount before sending.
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
    ''' The two constants are the values provided for Type, one to add points and one to subtract
    ''' them. The class itself does not check that Type holds either of them.
    ''' </summary>
    Public Class AsignacionDirectaPuntosRequest
        <JsonIgnore()>
        Public Const TIPO_INTEGRACION_ADD As String = "integration-add"

        <JsonIgnore()>
        Public Const TIPO_INTEGRACION_SUB As String = "integration-sub"

        <JsonProperty("type")>
        Public Property Type As String

        <JsonProperty("amount")>
        Public Property Amount As Decimal

        <JsonProperty("external_id")>
        Public Property ExternalId As String

        <JsonProperty("extra_data")>
        Public Property ExtraData As String

        ''' <summary>
        ''' IgnoreCreateClient and BranchId are nullable, so leaving them unset can be told apart
        ''' from an explicit False or 0.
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
    End Class

    ''' <summary>
    ''' Has the same fields and wire names as OperadorInfo but is a separate type, so a change to
    ''' one does not reach the other.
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
    ''' Every property has an initializer, so a body that lacks any of these keys still yields a
    ''' non-null Message and Data. Only an explicit null in the JSON replaces them with Nothing.
    ''' </summary>
    Public Class AsignacionDirectaPuntosResponse
        <JsonProperty("success")>
        Public Property Success As Boolean = False

        <JsonProperty("status")>
        Public Property [Status] As Integer = 0

        <JsonProperty("message")>
        Public Property Message As String = String.Empty

        <JsonProperty("data")>
        Public Property Data As AsignacionPuntosData = New AsignacionPuntosData
    End Class

    Public Class AsignacionPuntosData
        <JsonProperty("pointOperationId")>
        Public Property PointOperationId As String = String.Empty

        <JsonProperty("clientId")>
        Public Property ClientId As String = String.Empty

        <JsonProperty("points")>
        Public Property Points As PuntosDetalle = New PuntosDetalle

        ''' <summary>
        ''' Returns True only when both ids are non-empty and Points is set. Points starts as a new
        ''' PuntosDetalle, so it is Nothing only when the JSON carried "points": null.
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
        ''' Adds the two bonus sources. If the addition throws, 0 is returned instead.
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
        ''' Amount arrives as a string and is parsed with the invariant culture and
        ''' NumberStyles.Number. That style allows a sign, surrounding spaces and comma group
        ''' separators, so "1,250.75" gives 1250.75. Nothing or unparseable text gives 0, which
        ''' looks the same to the caller as a real zero.
        ''' </summary>
        Public Function ObtenerAmountComoDecimal() As Decimal
            Try
                Dim montoDecimal As Decimal
                ' TryParse uses the invariant culture, so a dot is the decimal separator.
                If Decimal.TryParse(Amount, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, montoDecimal) Then
                    Return montoDecimal
                End If
                Return 0
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Checks that the server's total equals the initial points plus both bonuses. For example,
        ''' initial 100, level bonus 10 and rule bonus 5 must come with totalPointsToGive 115, and
        ''' 116 returns False. If TotalBonusPoints falls back to 0, the total is compared against
        ''' InitialPointsToGive alone.
        ''' </summary>
        Public Function ValidarCoherenciaPuntos() As Boolean
            Try
                Dim totalCalculado As Integer = InitialPointsToGive + TotalBonusPoints
                Return totalCalculado = TotalPointsToGive
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Type defaults to "print", so only Description and Amount need to be set.
    ''' </summary>
    Public Class CrearQRRequest
        <JsonProperty("type")>
        Public Property Type As String = "print"

        <JsonProperty("description")>
        Public Property Description As String

        <JsonProperty("amount")>
        Public Property Amount As Decimal
    End Class

    ''' <summary>
    ''' The JSON key "image" is bound to ImageUrl. Status is text here, unlike the Integer status in
    ''' the other responses.
    ''' </summary>
    Public Class CrearQRResponse
        <JsonProperty("id")>
        Public Property Id As String

        <JsonProperty("image")>
        Public Property ImageUrl As String

        <JsonProperty("url")>
        Public Property Url As String

        <JsonProperty("status")>
        Public Property [Status] As String

        <JsonProperty("amount")>
        Public Property Amount As Decimal

        <JsonProperty("description")>
        Public Property Description As String
    End Class

    ''' <summary>
    ''' Status defaults to "active", so a new instance sends that value unless a caller changes it.
    ''' </summary>
    Public Class AsignarPuntosQRRequest
        <JsonProperty("status")>
        Public Property [Status] As String = "active"

        <JsonProperty("amount")>
        Public Property Amount As Decimal
    End Class

    ''' <summary>
    ''' Here the integer status comes from the "statusCode" key, while BuscarClienteResponse and
    ''' AsignacionDirectaPuntosResponse read "status". The "data" object lands in Canje.
    ''' </summary>
    Public Class ValidarCanjeResponse
        <JsonProperty("success")>
        Public Property Success As Boolean

        <JsonProperty("statusCode")>
        Public Property [Status] As Integer

        <JsonProperty("message")>
        Public Property Message As String

        <JsonProperty("data")>
        Public Property Canje As CanjeData
    End Class

    ''' <summary>
    ''' Has the same fields as CanjeItem except Product and IsActive. MoneyAmount and the dates stay
    ''' Nothing when their keys are absent or null.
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
        Public Property [Status] As String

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
    ''' Wraps one page of redemptions: Data holds the items, Meta holds the counters and Links holds
    ''' the page links. As in ValidarCanjeResponse, the integer status is read from "statusCode".
    ''' </summary>
    Public Class ObtenerCanjesResponse
        <JsonProperty("success")>
        Public Property Success As Boolean

        <JsonProperty("statusCode")>
        Public Property [Status] As Integer

        <JsonProperty("message")>
        Public Property Message As String

        <JsonProperty("data")>
        Public Property Data As List(Of CanjeItem)

        <JsonProperty("meta")>
        Public Property Meta As MetaInfo

        <JsonProperty("links")>
        Public Property Links As LinksInfo
    End Class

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
        Public Property [Status] As String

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
        ''' A redemption counts as active only when its status text is exactly "delivered", compared
        ''' case-sensitively, and it either has no expiry or expires after the local current time. A
        ''' redemption expiring at this moment or earlier, or one with any other status, is
        ''' inactive.
        ''' </summary>
        Public ReadOnly Property IsActive As Boolean
            Get
                Return Status = "delivered" AndAlso
                       (ExpirationDate Is Nothing OrElse ExpirationDate > Date.Now)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Optional numeric fields are nullable. The ...Value properties below read them with 0 in
    ''' place of Nothing, so callers need no null checks.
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

        Public ReadOnly Property MaxPurchasesValue As Integer
            Get
                Return If(MaxPurchases, 0)
            End Get
        End Property

        Public ReadOnly Property PriceValue As Decimal
            Get
                Return If(Price, 0)
            End Get
        End Property

        Public ReadOnly Property MinPriceValue As Decimal
            Get
                Return If(MinPrice, 0)
            End Get
        End Property

        Public ReadOnly Property MaxPriceValue As Decimal
            Get
                Return If(MaxPrice, 0)
            End Get
        End Property

        Public ReadOnly Property ExpirationTermInDaysValue As Integer
            Get
                Return If(ExpirationTermInDays, 0)
            End Get
        End Property

        ''' <summary>
        ''' IsEnabled is an integer flag: only 1 counts as enabled, so Nothing, 0 or any other
        ''' number gives False.
        ''' </summary>
        Public ReadOnly Property IsProductEnabled As Boolean
            Get
                Return If(IsEnabled, 0) = 1
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Paging counters copied from "meta". Nothing here checks that they agree with each other or
    ''' with the item list.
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

        ''' <summary>
        ''' Compares page numbers directly. Page 2 of 5 has both a next and a previous page, and
        ''' page 5 of 5 has no next. With TotalPages 0 and CurrentPage 0, both properties are False.
        ''' </summary>
        Public ReadOnly Property HasNextPage As Boolean
            Get
                Return CurrentPage < TotalPages
            End Get
        End Property

        Public ReadOnly Property HasPreviousPage As Boolean
            Get
                Return CurrentPage > 1
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Page links are kept as plain strings. Any key absent from the JSON leaves its property as
    ''' Nothing.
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
    ''' The "data" object is bound to Client, and Status is read from "status".
    ''' </summary>
    Public Class BuscarClienteResponse

        <JsonProperty("success")>
        Public Property Success As Boolean

        <JsonProperty("status")>
        Public Property [Status] As Integer

        <JsonProperty("message")>
        Public Property Message As String

        <JsonProperty("data")>
        Public Property Client As ClientInfo

    End Class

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
        Public Property [Status] As String

        <JsonProperty("created_at")>
        Public Property CreatedAt As Date?

        <JsonProperty("last_transaction")>
        Public Property LastTransacction As Date?

        <JsonProperty("purchases_counter")>
        Public Property PurchasesCounter As Integer

        <JsonProperty("reads_counter")>
        Public Property ReadsCounter As Integer

        ''' <summary>
        ''' Display text for the last transaction. When LastTransacction has no value, reading
        ''' .Value throws and the Catch returns "-". A present Date never converts to a blank
        ''' string, so it is formatted with a zero-padded day and month, a four-digit year and a
        ''' 24-hour time. The "/" in the format is replaced by the current culture's date separator.
        ''' </summary>
        <JsonIgnore()>
        Public ReadOnly Property vUltTransaccion As String
            Get
                Try
                    If String.IsNullOrWhiteSpace(CStr(LastTransacction.Value)) Then
                        Return "-"
                    End If
                    Return LastTransacction.Value.ToString("dd/MM/yyyy HH:mm")
                Catch ex As Exception
                    Return "-"
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Uses the same pattern for Birthday. A missing value gives "-"; otherwise the result is
        ''' day, month and year with the culture's date separator and no time part.
        ''' </summary>
        <JsonIgnore()>
        Public ReadOnly Property vFechaCumpleanios As String
            Get
                Try
                    If String.IsNullOrWhiteSpace(CStr(Birthday.Value)) Then
                        Return "-"
                    End If
                    Return Birthday.Value.ToString("dd/MM/yyyy")
                Catch ex As Exception
                    Return "-"
                End Try
            End Get
        End Property

    End Class

End Class
End Namespace
