' Turns a JSON payment response into a tree of plain property classes using Newtonsoft.Json, so
' callers read status, amounts, dates, payer and item data as typed members instead of raw text.
' Text enters through GetFromJson or FromJson, which pass it with Converter.Settings to
' JsonConvert.DeserializeObject. The serializer then creates mercadopago_responseJson and fills
' the nested AdditionalInfo, Item and AdditionalInfoPayer objects, and the other nested types,
' from the matching JSON objects. Most properties name their snake_case key through a JsonProperty
' attribute, and a few are bound by their own names. No member checks or derives values, so
' missing keys leave Nothing, zero or False, and the shared ESTADO_APROBADO value exists for
' comparing with Status.
Imports Newtonsoft.Json
Namespace modWebServices
''' <summary>
''' Root of the deserialized response. Each property is a plain get/set over its private field with
''' no checks and no computed value, so an instance holds exactly what the JSON supplied, or what a
''' caller later assigned. It can also be built or edited by hand.
''' </summary>
Public Class mercadopago_responseJson

    ''' <summary>
    ''' Lists declared As List(Of Object) hold whatever Newtonsoft builds for untyped data: JSON
    ''' objects and arrays arrive as JObject and JArray, and plain values arrive as boxed primitives
    ''' such as Long or String. Code that reads these entries must inspect or cast each one.
    ''' </summary>
    Private _AcquirerReconciliation As List(Of Object)

    Private _AdditionalInfo As AdditionalInfo

    Private _AuthorizationCode As String

    Private _BinaryMode As Boolean

    Private _BrandId As Object

    Private _CallForAuthorizeId As Object

    Private _Captured As Boolean

    Private _Card As Card

    Private _ChargesDetails As List(Of Object)

    Private _CollectorId As Long

    Private _CorporationId As Object

    Private _CounterCurrency As Object

    Private _CouponAmount As Long

    Private _CurrencyId As String

    ''' <summary>
    ''' Date fields are Nullable, so a JSON null or a missing key leaves them without a value
    ''' instead of DateTimeOffset.MinValue. Check HasValue before reading Value, because Value
    ''' throws InvalidOperationException when it is empty.
    ''' </summary>
    Private _DateApproved As Nullable(Of DateTimeOffset)

    Private _DateCreated As Nullable(Of DateTimeOffset)

    Private _DateLastUpdated As Nullable(Of DateTimeOffset)

    Private _DateOfExpiration As Object

    Private _DeductionSchema As Object

    Private _Description As String

    Private _DifferentialPricingId As Object

    Private _external_reference As String

    Private _FeeDetails As List(Of FeeDetail)

    Private _Id As Long

    Private _Installments As Long

    Private _IntegratorId As Object

    Private _issuer_id As String

    Private _LiveMode As Boolean

    Private _MarketplaceOwner As Object

    Private _MerchantAccountId As Object

    Private _MerchantNumber As Object

    Private _Metadata As Metadata

    Private _MoneyReleaseDate As Nullable(Of DateTimeOffset)

    Private _MoneyReleaseSchema As Object

    ''' <summary>
    ''' Held as a Uri object rather than text, so code that needs the original string must use
    ''' OriginalString or ToString.
    ''' </summary>
    Private _NotificationUrl As Uri

    Private _OperationType As String

    Private _Order As Order

    Private _Payer As WelcomePayer

    Private _PaymentMethodId As String

    Private _PaymentTypeId As String

    Private _PlatformId As Object

    Private _PointOfInteraction As Metadata

    Private _PosId As Object

    Private _ProcessingMode As String

    Private _Refunds As List(Of Object)

    Private _ShippingAmount As Long

    Private _SponsorId As Object

    Private _StatementDescriptor As String

    ''' <summary>
    ''' - approved
    ''' </summary>
    Private _Status As String

    Private _StatusDetail As String

    Private _StoreId As Object

    Private _TaxesAmount As Long

    Private _TransactionAmount As Double

    Private _TransactionAmountRefunded As Double

    Private _TransactionDetails As TransactionDetails

    ''' <summary>
    ''' A JSON null or a missing acquirer_reconciliation key leaves this Nothing, while [] gives an
    ''' empty list. Guard for Nothing before iterating, and do the same for ChargesDetails,
    ''' FeeDetails and Refunds, which are deserialized the same way.
    ''' </summary>
    <JsonProperty("acquirer_reconciliation")>
    Public Property AcquirerReconciliation() As List(Of Object)
        Get
            Return Me._AcquirerReconciliation
        End Get
        Set(value As List(Of Object))
            Me._AcquirerReconciliation = value
        End Set
    End Property

    <JsonProperty("additional_info")>
    Public Property AdditionalInfo() As AdditionalInfo
        Get
            Return Me._AdditionalInfo
        End Get
        Set(value As AdditionalInfo)
            Me._AdditionalInfo = value
        End Set
    End Property

    <JsonProperty("authorization_code")>
    Public Property AuthorizationCode() As String
        Get
            Return Me._AuthorizationCode
        End Get
        Set(value As String)
            Me._AuthorizationCode = value
        End Set
    End Property

    ''' <summary>
    ''' A Boolean property falls back to False when its key is missing, so an absent binary_mode
    ''' reads the same as an explicit false. Captured and LiveMode behave the same way.
    ''' </summary>
    <JsonProperty("binary_mode")>
    Public Property BinaryMode() As Boolean
        Get
            Return Me._BinaryMode
        End Get
        Set(value As Boolean)
            Me._BinaryMode = value
        End Set
    End Property

    ''' <summary>
    ''' Object-typed properties such as this one keep the JSON value in whatever shape it arrives:
    ''' Nothing for null, a boxed primitive for a scalar, or a JObject for a nested object. Callers
    ''' must test the runtime type before using it.
    ''' </summary>
    <JsonProperty("brand_id")>
    Public Property BrandId() As Object
        Get
            Return Me._BrandId
        End Get
        Set(value As Object)
            Me._BrandId = value
        End Set
    End Property

    <JsonProperty("call_for_authorize_id")>
    Public Property CallForAuthorizeId() As Object
        Get
            Return Me._CallForAuthorizeId
        End Get
        Set(value As Object)
            Me._CallForAuthorizeId = value
        End Set
    End Property

    <JsonProperty("captured")>
    Public Property Captured() As Boolean
        Get
            Return Me._Captured
        End Get
        Set(value As Boolean)
            Me._Captured = value
        End Set
    End Property

    <JsonProperty("card")>
    Public Property Card() As Card
        Get
            Return Me._Card
        End Get
        Set(value As Card)
            Me._Card = value
        End Set
    End Property

    <JsonProperty("charges_details")>
    Public Property ChargesDetails() As List(Of Object)
        Get
            Return Me._ChargesDetails
        End Get
        Set(value As List(Of Object))
            Me._ChargesDetails = value
        End Set
    End Property

    ''' <summary>
    ''' Long properties default to 0 when the key is absent, and the class cannot tell that case
    ''' apart from a real zero.
    ''' </summary>
    <JsonProperty("collector_id")>
    Public Property CollectorId() As Long
        Get
            Return Me._CollectorId
        End Get
        Set(value As Long)
            Me._CollectorId = value
        End Set
    End Property

    <JsonProperty("corporation_id")>
    Public Property CorporationId() As Object
        Get
            Return Me._CorporationId
        End Get
        Set(value As Object)
            Me._CorporationId = value
        End Set
    End Property

    <JsonProperty("counter_currency")>
    Public Property CounterCurrency() As Object
        Get
            Return Me._CounterCurrency
        End Get
        Set(value As Object)
            Me._CounterCurrency = value
        End Set
    End Property

    <JsonProperty("coupon_amount")>
    Public Property CouponAmount() As Long
        Get
            Return Me._CouponAmount
        End Get
        Set(value As Long)
            Me._CouponAmount = value
        End Set
    End Property

    <JsonProperty("currency_id")>
    Public Property CurrencyId() As String
        Get
            Return Me._CurrencyId
        End Get
        Set(value As String)
            Me._CurrencyId = value
        End Set
    End Property

    ''' <summary>
    ''' DateTimeOffset keeps the offset written in the JSON text. Comparisons go by instant, so two
    ''' stamps with different offsets that name the same moment compare equal.
    ''' </summary>
    <JsonProperty("date_approved")>
    Public Property DateApproved() As Nullable(Of DateTimeOffset)
        Get
            Return Me._DateApproved
        End Get
        Set(value As Nullable(Of DateTimeOffset))
            Me._DateApproved = value
        End Set
    End Property

    <JsonProperty("date_created")>
    Public Property DateCreated() As Nullable(Of DateTimeOffset)
        Get
            Return Me._DateCreated
        End Get
        Set(value As Nullable(Of DateTimeOffset))
            Me._DateCreated = value
        End Set
    End Property

    <JsonProperty("date_last_updated")>
    Public Property DateLastUpdated() As Nullable(Of DateTimeOffset)
        Get
            Return Me._DateLastUpdated
        End Get
        Set(value As Nullable(Of DateTimeOffset))
            Me._DateLastUpdated = value
        End Set
    End Property

    <JsonProperty("date_of_expiration")>
    Public Property DateOfExpiration() As Object
        Get
            Return Me._DateOfExpiration
        End Get
        Set(value As Object)
            Me._DateOfExpiration = value
        End Set
    End Property

    <JsonProperty("deduction_schema")>
    Public Property DeductionSchema() As Object
        Get
            Return Me._DeductionSchema
        End Get
        Set(value As Object)
            Me._DeductionSchema = value
        End Set
    End Property

    <JsonProperty("description")>
    Public Property Description() As String
        Get
            Return Me._Description
        End Get
        Set(value As String)
            Me._Description = value
        End Set
    End Property

    <JsonProperty("differential_pricing_id")>
    Public Property DifferentialPricingId() As Object
        Get
            Return Me._DifferentialPricingId
        End Get
        Set(value As Object)
            Me._DifferentialPricingId = value
        End Set
    End Property

    ''' <summary>
    ''' This property has no JsonProperty attribute, so by default Newtonsoft binds it by the
    ''' property name itself. The name must keep matching external_reference (matching ignores
    ''' case), and renaming it to PascalCase without adding an attribute would leave it unfilled.
    ''' </summary>
    Public Property external_reference() As String
        Get
            Return Me._external_reference
        End Get
        Set(value As String)
            Me._external_reference = value
        End Set
    End Property

    ''' <summary>
    ''' Each element is a FeeDetail, so fee entries get typed members, unlike the Object-typed lists
    ''' around it.
    ''' </summary>
    <JsonProperty("fee_details")>
    Public Property FeeDetails() As List(Of FeeDetail)
        Get
            Return Me._FeeDetails
        End Get
        Set(value As List(Of FeeDetail))
            Me._FeeDetails = value
        End Set
    End Property

    ''' <summary>
    ''' The payment identifier is read as a 64-bit integer. A response without an id key leaves 0.
    ''' </summary>
    <JsonProperty("id")>
    Public Property Id() As Long
        Get
            Return Me._Id
        End Get
        Set(value As Long)
            Me._Id = value
        End Set
    End Property

    <JsonProperty("installments")>
    Public Property Installments() As Long
        Get
            Return Me._Installments
        End Get
        Set(value As Long)
            Me._Installments = value
        End Set
    End Property

    <JsonProperty("integrator_id")>
    Public Property IntegratorId() As Object
        Get
            Return Me._IntegratorId
        End Get
        Set(value As Object)
            Me._IntegratorId = value
        End Set
    End Property

    ''' <summary>
    ''' Bound by its own name like external_reference. Because it is typed String, a numeric JSON
    ''' value is stored as its text, for example 310 becomes "310".
    ''' </summary>
    Public Property issuer_id() As String
        Get
            Return Me._issuer_id
        End Get
        Set(value As String)
            Me._issuer_id = value
        End Set
    End Property

    <JsonProperty("live_mode")>
    Public Property LiveMode() As Boolean
        Get
            Return Me._LiveMode
        End Get
        Set(value As Boolean)
            Me._LiveMode = value
        End Set
    End Property

    <JsonProperty("marketplace_owner")>
    Public Property MarketplaceOwner() As Object
        Get
            Return Me._MarketplaceOwner
        End Get
        Set(value As Object)
            Me._MarketplaceOwner = value
        End Set
    End Property

    <JsonProperty("merchant_account_id")>
    Public Property MerchantAccountId() As Object
        Get
            Return Me._MerchantAccountId
        End Get
        Set(value As Object)
            Me._MerchantAccountId = value
        End Set
    End Property

    <JsonProperty("merchant_number")>
    Public Property MerchantNumber() As Object
        Get
            Return Me._MerchantNumber
        End Get
        Set(value As Object)
            Me._MerchantNumber = value
        End Set
    End Property

    ''' <summary>
    ''' PointOfInteraction below uses this same Metadata type. Both JSON objects are therefore read
    ''' only through the members Metadata declares, and by default any other keys are dropped.
    ''' </summary>
    <JsonProperty("metadata")>
    Public Property Metadata() As Metadata
        Get
            Return Me._Metadata
        End Get
        Set(value As Metadata)
            Me._Metadata = value
        End Set
    End Property

    <JsonProperty("money_release_date")>
    Public Property MoneyReleaseDate() As Nullable(Of DateTimeOffset)
        Get
            Return Me._MoneyReleaseDate
        End Get
        Set(value As Nullable(Of DateTimeOffset))
            Me._MoneyReleaseDate = value
        End Set
    End Property

    <JsonProperty("money_release_schema")>
    Public Property MoneyReleaseSchema() As Object
        Get
            Return Me._MoneyReleaseSchema
        End Get
        Set(value As Object)
            Me._MoneyReleaseSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Deserialization turns the JSON string into a Uri, so consumers get a parsed object rather
    ''' than the raw text.
    ''' </summary>
    <JsonProperty("notification_url")>
    Public Property NotificationUrl() As Uri
        Get
            Return Me._NotificationUrl
        End Get
        Set(value As Uri)
            Me._NotificationUrl = value
        End Set
    End Property

    <JsonProperty("operation_type")>
    Public Property OperationType() As String
        Get
            Return Me._OperationType
        End Get
        Set(value As String)
            Me._OperationType = value
        End Set
    End Property

    <JsonProperty("order")>
    Public Property Order() As Order
        Get
            Return Me._Order
        End Get
        Set(value As Order)
            Me._Order = value
        End Set
    End Property

    ''' <summary>
    ''' This payer is a WelcomePayer, while AdditionalInfo.Payer is an AdditionalInfoPayer. The two
    ''' payer objects in the JSON land in different types with different members.
    ''' </summary>
    <JsonProperty("payer")>
    Public Property Payer() As WelcomePayer
        Get
            Return Me._Payer
        End Get
        Set(value As WelcomePayer)
            Me._Payer = value
        End Set
    End Property

    <JsonProperty("payment_method_id")>
    Public Property PaymentMethodId() As String
        Get
            Return Me._PaymentMethodId
        End Get
        Set(value As String)
            Me._PaymentMethodId = value
        End Set
    End Property

    <JsonProperty("payment_type_id")>
    Public Property PaymentTypeId() As String
        Get
            Return Me._PaymentTypeId
        End Get
        Set(value As String)
            Me._PaymentTypeId = value
        End Set
    End Property

    <JsonProperty("platform_id")>
    Public Property PlatformId() As Object
        Get
            Return Me._PlatformId
        End Get
        Set(value As Object)
            Me._PlatformId = value
        End Set
    End Property

    <JsonProperty("point_of_interaction")>
    Public Property PointOfInteraction() As Metadata
        Get
            Return Me._PointOfInteraction
        End Get
        Set(value As Metadata)
            Me._PointOfInteraction = value
        End Set
    End Property

    <JsonProperty("pos_id")>
    Public Property PosId() As Object
        Get
            Return Me._PosId
        End Get
        Set(value As Object)
            Me._PosId = value
        End Set
    End Property

    <JsonProperty("processing_mode")>
    Public Property ProcessingMode() As String
        Get
            Return Me._ProcessingMode
        End Get
        Set(value As String)
            Me._ProcessingMode = value
        End Set
    End Property

    <JsonProperty("refunds")>
    Public Property Refunds() As List(Of Object)
        Get
            Return Me._Refunds
        End Get
        Set(value As List(Of Object))
            Me._Refunds = value
        End Set
    End Property

    <JsonProperty("shipping_amount")>
    Public Property ShippingAmount() As Long
        Get
            Return Me._ShippingAmount
        End Get
        Set(value As Long)
            Me._ShippingAmount = value
        End Set
    End Property

    <JsonProperty("sponsor_id")>
    Public Property SponsorId() As Object
        Get
            Return Me._SponsorId
        End Get
        Set(value As Object)
            Me._SponsorId = value
        End Set
    End Property

    <JsonProperty("statement_descriptor")>
    Public Property StatementDescriptor() As String
        Get
            Return Me._StatementDescriptor
        End Get
        Set(value As String)
            Me._StatementDescriptor = value
        End Set
    End Property

    ''' <summary>
    ''' Status is compared with the shared ESTADO_APROBADO value to detect an approved payment. That
    ''' comparison is between a String and an Object.
    ''' </summary>
    <JsonProperty("status")>
    Public Property Status() As String
        Get
            Return Me._Status
        End Get
        Set(value As String)
            Me._Status = value
        End Set
    End Property

    <JsonProperty("status_detail")>
    Public Property StatusDetail() As String
        Get
            Return Me._StatusDetail
        End Get
        Set(value As String)
            Me._StatusDetail = value
        End Set
    End Property

    <JsonProperty("store_id")>
    Public Property StoreId() As Object
        Get
            Return Me._StoreId
        End Get
        Set(value As Object)
            Me._StoreId = value
        End Set
    End Property

    <JsonProperty("taxes_amount")>
    Public Property TaxesAmount() As Long
        Get
            Return Me._TaxesAmount
        End Get
        Set(value As Long)
            Me._TaxesAmount = value
        End Set
    End Property

    ''' <summary>
    ''' This and the refunded amount are typed Double. The coupon, shipping and taxes amounts are
    ''' Long and hold whole numbers only. Double has no exact form for values like 0.1, so compare
    ''' totals with a tolerance or convert to Decimal first.
    ''' </summary>
    <JsonProperty("transaction_amount")>
    Public Property TransactionAmount() As Double
        Get
            Return Me._TransactionAmount
        End Get
        Set(value As Double)
            Me._TransactionAmount = value
        End Set
    End Property

    ''' <summary>
    ''' This value is stored as sent, separately from Refunds. Nothing in this class sums refund
    ''' entries to produce it, so any cross-check between the two is left to callers.
    ''' </summary>
    <JsonProperty("transaction_amount_refunded")>
    Public Property TransactionAmountRefunded() As Double
        Get
            Return Me._TransactionAmountRefunded
        End Get
        Set(value As Double)
            Me._TransactionAmountRefunded = value
        End Set
    End Property

    ''' <summary>
    ''' Read into the TransactionDetails type, so its contents depend on the members that type
    ''' declares.
    ''' </summary>
    <JsonProperty("transaction_details")>
    Public Property TransactionDetails() As TransactionDetails
        Get
            Return Me._TransactionDetails
        End Get
        Set(value As TransactionDetails)
            Me._TransactionDetails = value
        End Set
    End Property

    ''' <summary>
    ''' JsonIgnore keeps this constant out of the JSON mapping. It is Shared and settable, so an
    ''' assignment anywhere changes the value every caller compares against. Its type is Object, so
    ''' comparing it with Status goes through Object rules rather than String rules.
    ''' </summary>
    <JsonIgnore()>
    Public Shared Property ESTADO_APROBADO() As Object = "approved"

    ''' <summary>
    ''' convierte un json a este objeto
    ''' </summary>
    ''' <param name="response"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFromJson(response As String) As mercadopago_responseJson
        Return FromJson(response)
    End Function

    Public Shared Function FromJson(json As String) As mercadopago_responseJson
        ' Malformed JSON throws JsonReaderException, a Nothing argument throws
        ' ArgumentNullException, and the literal null returns Nothing. Any other behavior comes
        ' from the settings passed in Converter.Settings.
        Return JsonConvert.DeserializeObject(Of mercadopago_responseJson)(json, Converter.Settings)
    End Function


End Class

''' <summary>
''' Holds the additional_info object. It has its own item list and a reduced payer, separate from
''' the root object's Payer.
''' </summary>
Public Class AdditionalInfo

    ''' <summary>
    ''' Object-typed like the root's loose fields, so available_balance keeps its raw JSON shape.
    ''' </summary>
    Private _AvailableBalance As Object

    Private _IpAddress As String

    ''' <summary>
    ''' The items key is read into typed Item entries. A missing key leaves Nothing rather than an
    ''' empty list.
    ''' </summary>
    Private _Items As List(Of Item)

    Private _NsuProcessadora As Object

    ''' <summary>
    ''' Only the members of AdditionalInfoPayer are kept from this payer object.
    ''' </summary>
    Private _Payer As AdditionalInfoPayer

    <JsonProperty("available_balance")>
    Public Property AvailableBalance() As Object
        Get
            Return Me._AvailableBalance
        End Get
        Set(value As Object)
            Me._AvailableBalance = value
        End Set
    End Property

    <JsonProperty("ip_address")>
    Public Property IpAddress() As String
        Get
            Return Me._IpAddress
        End Get
        Set(value As String)
            Me._IpAddress = value
        End Set
    End Property

    <JsonProperty("items")>
    Public Property Items() As List(Of Item)
        Get
            Return Me._Items
        End Get
        Set(value As List(Of Item))
            Me._Items = value
        End Set
    End Property

    <JsonProperty("nsu_processadora")>
    Public Property NsuProcessadora() As Object
        Get
            Return Me._NsuProcessadora
        End Get
        Set(value As Object)
            Me._NsuProcessadora = value
        End Set
    End Property

    <JsonProperty("payer")>
    Public Property Payer() As AdditionalInfoPayer
        Get
            Return Me._Payer
        End Get
        Set(value As AdditionalInfoPayer)
            Me._Payer = value
        End Set
    End Property
End Class
''' <summary>
''' Holds one line of the item list. Numeric-looking fields are typed String, so a JSON number
''' arrives as its text and must be parsed before any arithmetic.
''' </summary>
Public Class Item
    Private _CategoryId As Object

    ''' <summary>
    ''' Typed Object here, while the root's Description is String, so a caller gets Nothing or a
    ''' boxed value that needs a cast or ToString.
    ''' </summary>
    Private _Description As Object

    Private _id As String

    Private _PictureUrl As String

    ''' <summary>
    ''' A numeric quantity such as 2 is stored as "2". Parse it with CultureInfo.InvariantCulture
    ''' before multiplying it by UnitPrice.
    ''' </summary>
    Private _quantity As String

    Private _Title As String

    ''' <summary>
    ''' A JSON number such as 10.5 is stored as the text "10.5". Parse it with Decimal.Parse and
    ''' CultureInfo.InvariantCulture, because under a culture whose decimal separator is a comma the
    ''' current-culture parse misreads it.
    ''' </summary>
    Private _UnitPrice As String

    <JsonProperty("category_id")>
    Public Property CategoryId() As Object
        Get
            Return Me._CategoryId
        End Get
        Set(value As Object)
            Me._CategoryId = value
        End Set
    End Property

    <JsonProperty("description")>
    Public Property Description() As Object
        Get
            Return Me._Description
        End Get
        Set(value As Object)
            Me._Description = value
        End Set
    End Property

    ''' <summary>
    ''' Bound by its own name, without an attribute, like quantity. Keep both names matching their
    ''' JSON keys.
    ''' </summary>
    Public Property id() As String
        Get
            Return Me._id
        End Get
        Set(value As String)
            Me._id = value
        End Set
    End Property

    <JsonProperty("picture_url")>
    Public Property PictureUrl() As String
        Get
            Return Me._PictureUrl
        End Get
        Set(value As String)
            Me._PictureUrl = value
        End Set
    End Property

    Public Property quantity() As String
        Get
            Return Me._quantity
        End Get
        Set(value As String)
            Me._quantity = value
        End Set
    End Property

    <JsonProperty("title")>
    Public Property Title() As String
        Get
            Return Me._Title
        End Get
        Set(value As String)
            Me._Title = value
        End Set
    End Property

    <JsonProperty("unit_price")>
    Public Property UnitPrice() As String
        Get
            Return Me._UnitPrice
        End Get
        Set(value As String)
            Me._UnitPrice = value
        End Set
    End Property
End Class
''' <summary>
''' Keeps only first_name from the nested payer. Any other key in that JSON object is not mapped to
''' any member.
''' </summary>
Public Class AdditionalInfoPayer

    Private _FirstName As String

    <JsonProperty("first_name")>
    Public Property FirstName() As String
        Get
            Return Me._FirstName
        End Get
        Set(value As String)
            Me._FirstName = value
        End Set
    End Property
End Class

End Namespace
