' Maps a payment JSON document onto a typed object graph using Newtonsoft.Json attributes, with
' nested parts held in the AdditionalInfo, Card, FeeDetail, Metadata, Order, WelcomePayer and
' TransactionDetails types. Text enters through GetFromJson or FromJson, which both deserialize a
' whole string into a new instance; they differ only in that FromJson passes Converter.Settings.
' Instances share no state beyond the shared status constant, and no call order is required.
Imports Newtonsoft.Json

Namespace modWebServices
Public Class mercadopago_responseJson
    ''' <summary>
    ''' Lists and fields typed Object accept any JSON shape without a dedicated class, so code
    ''' reading them must inspect the runtime type of what was stored.
    ''' </summary>
    <JsonProperty("acquirer_reconciliation")>
    Public Property AcquirerReconciliation As List(Of Object)

    <JsonProperty("additional_info")>
    Public Property AdditionalInfo As AdditionalInfo

    <JsonProperty("authorization_code")>
    Public Property AuthorizationCode As String

    <JsonProperty("binary_mode")>
    Public Property BinaryMode As Boolean

    <JsonProperty("brand_id")>
    Public Property BrandId As Object

    <JsonProperty("call_for_authorize_id")>
    Public Property CallForAuthorizeId As Object

    <JsonProperty("captured")>
    Public Property Captured As Boolean

    <JsonProperty("card")>
    Public Property Card As Card

    <JsonProperty("charges_details")>
    Public Property ChargesDetails As List(Of Object)

    <JsonProperty("collector_id")>
    Public Property CollectorId As Long

    <JsonProperty("corporation_id")>
    Public Property CorporationId As Object

    <JsonProperty("counter_currency")>
    Public Property CounterCurrency As Object

    <JsonProperty("coupon_amount")>
    Public Property CouponAmount As Long

    <JsonProperty("currency_id")>
    Public Property CurrencyId As String

    ''' <summary>
    ''' A JSON null here is skipped, so the property keeps its default value.
    ''' </summary>
    <JsonProperty("date_approved", NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DateApproved As DateTimeOffset

    ''' <summary>
    ''' No null handling is set here, so under default settings a JSON null for this non-nullable
    ''' date makes the whole deserialization fail, unless the settings passed in ignore nulls.
    ''' </summary>
    <JsonProperty("date_created")>
    Public Property DateCreated As DateTimeOffset

    <JsonProperty("date_last_updated")>
    Public Property DateLastUpdated As DateTimeOffset

    <JsonProperty("date_of_expiration")>
    Public Property DateOfExpiration As Object

    <JsonProperty("deduction_schema")>
    Public Property DeductionSchema As Object

    <JsonProperty("description")>
    Public Property Description As String

    <JsonProperty("differential_pricing_id")>
    Public Property DifferentialPricingId As Object

    ''' <summary>
    ''' With no JsonProperty attribute, Newtonsoft matches this property by its own name, without
    ''' regard to case, so the key external_reference binds here directly.
    ''' </summary>
    Public Property external_reference As String
    <JsonProperty("fee_details")>
    Public Property FeeDetails As List(Of FeeDetail)

    <JsonProperty("id")>
    Public Property Id As Long

    <JsonProperty("installments")>
    Public Property Installments As Long

    <JsonProperty("integrator_id")>
    Public Property IntegratorId As Object

    ''' <summary>
    ''' Bound by name like external_reference; typed String, so the value is kept as text instead of
    ''' being parsed as a number.
    ''' </summary>
    Public Property issuer_id As String
    <JsonProperty("live_mode")>
    Public Property LiveMode As Boolean

    <JsonProperty("marketplace_owner")>
    Public Property MarketplaceOwner As Object

    <JsonProperty("merchant_account_id")>
    Public Property MerchantAccountId As Object

    <JsonProperty("merchant_number")>
    Public Property MerchantNumber As Object

    <JsonProperty("metadata")>
    Public Property Metadata As Metadata

    ''' <summary>
    ''' A JSON null here is skipped, so the property keeps its default value.
    ''' </summary>
    <JsonProperty("money_release_date", NullValueHandling:=NullValueHandling.Ignore)>
    Public Property MoneyReleaseDate As DateTimeOffset

    <JsonProperty("money_release_schema")>
    Public Property MoneyReleaseSchema As Object

    ''' <summary>
    ''' The text is converted into a Uri object when read, instead of being kept as a plain string.
    ''' </summary>
    <JsonProperty("notification_url")>
    Public Property NotificationUrl As Uri

    <JsonProperty("operation_type")>
    Public Property OperationType As String

    <JsonProperty("order")>
    Public Property Order As Order

    <JsonProperty("payer")>
    Public Property Payer As WelcomePayer

    <JsonProperty("payment_method_id")>
    Public Property PaymentMethodId As String

    <JsonProperty("payment_type_id")>
    Public Property PaymentTypeId As String

    <JsonProperty("platform_id")>
    Public Property PlatformId As Object

    ''' <summary>
    ''' Reuses the Metadata type, so only members declared on Metadata are filled from this object.
    ''' </summary>
    <JsonProperty("point_of_interaction")>
    Public Property PointOfInteraction As Metadata

    <JsonProperty("pos_id")>
    Public Property PosId As Object

    <JsonProperty("processing_mode")>
    Public Property ProcessingMode As String

    <JsonProperty("refunds")>
    Public Property Refunds As List(Of Object)

    <JsonProperty("shipping_amount")>
    Public Property ShippingAmount As Long

    <JsonProperty("sponsor_id")>
    Public Property SponsorId As Object

    <JsonProperty("statement_descriptor")>
    Public Property StatementDescriptor As String

    <JsonProperty("status")>
    Public Property Status As String

    <JsonProperty("status_detail")>
    Public Property StatusDetail As String

    <JsonProperty("store_id")>
    Public Property StoreId As Object

    <JsonProperty("taxes_amount")>
    Public Property TaxesAmount As Long

    ''' <summary>
    ''' Amounts that can carry fractions are Double, while counts and ids such as Installments and
    ''' CollectorId are Long; a missing key leaves any of them at zero.
    ''' </summary>
    <JsonProperty("transaction_amount")>
    Public Property TransactionAmount As Double

    <JsonProperty("transaction_amount_refunded")>
    Public Property TransactionAmountRefunded As Double

    <JsonProperty("transaction_details")>
    Public Property TransactionDetails As TransactionDetails

    ''' <summary>
    ''' Shared, so one value serves every instance, and JsonIgnore keeps it out of reading and
    ''' writing; it holds the text "approved", a value the Status property can carry.
    ''' </summary>
    <JsonIgnore>
    Public Shared Property ESTADO_APROBADO As Object = "approved"

    ''' <summary>
    ''' Uses Newtonsoft's default settings; malformed text raises an exception instead of returning
    ''' a partial object, and the literal JSON null yields Nothing.
    ''' </summary>
    Shared Function GetFromJson(response As String) As mercadopago_responseJson
        Dim response_object As mercadopago_responseJson
        response_object = JsonConvert.DeserializeObject(Of mercadopago_responseJson)(response)

        Return response_object
    End Function

    ''' <summary>
    ''' Same result shape as GetFromJson, but any converters, date or null rules in
    ''' Converter.Settings apply during reading.
    ''' </summary>
    Public Shared Function FromJson(json As String) As mercadopago_responseJson
        Return JsonConvert.DeserializeObject(Of mercadopago_responseJson)(json, Converter.Settings)
    End Function
End Class
End Namespace
