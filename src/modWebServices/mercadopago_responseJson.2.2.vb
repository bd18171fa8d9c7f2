' These classes map a payment response's JSON onto typed properties for Newtonsoft.Json, and
' ToJson turns a whole mercadopago_responseJson back into text using the shared
' Converter.Settings. Nested objects become nested classes, and Identification is reused by both
' Cardholder and WelcomePayer. Members declared As Object take whatever JSON token arrives, which
' may be Nothing, a primitive or a JToken.
Imports System
Imports System.Collections.Generic

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Namespace modWebServices
    Public Class AdditionalInfo
        ''' <summary>
        ''' AvailableBalance and NsuProcessadora are Object, so no conversion is applied to them; a
        ''' JSON null simply leaves Nothing.
        ''' </summary>
        <JsonProperty("available_balance")>
        Public Property AvailableBalance As Object

        <JsonProperty("ip_address")>
        Public Property IpAddress As String

        <JsonProperty("items")>
        Public Property Items As List(Of Item)

        <JsonProperty("nsu_processadora")>
        Public Property NsuProcessadora As Object

        <JsonProperty("payer")>
        Public Property Payer As AdditionalInfoPayer
    End Class

    Public Class Item
        <JsonProperty("category_id")>
        Public Property CategoryId As Object

        <JsonProperty("description")>
        Public Property Description As Object

        ''' <summary>
        ''' Without a JsonProperty attribute this member is matched by its own name, and on output
        ''' it is written as "id".
        ''' </summary>
        Public Property id As String

        <JsonProperty("picture_url")>
        Public Property PictureUrl As String

        ''' <summary>
        ''' Quantity and UnitPrice are strings, so a JSON number such as 2 or 10.5 is read in as its
        ''' text form and is written back out as a quoted string.
        ''' </summary>
        Public Property quantity As String

        <JsonProperty("title")>
        Public Property Title As String

        <JsonProperty("unit_price")>
        Public Property UnitPrice As String
    End Class

    Public Class AdditionalInfoPayer
        <JsonProperty("first_name")>
        Public Property FirstName As String
    End Class

    Public Class Card
        <JsonProperty("cardholder")>
        Public Property Cardholder As Cardholder

        ''' <summary>
        ''' DateTimeOffset is a value type, so a JSON null here makes deserialization throw; on
        ''' output the serializer writes the value in its default ISO 8601 form.
        ''' </summary>
        <JsonProperty("date_created")>
        Public Property DateCreated As DateTimeOffset

        <JsonProperty("date_last_updated")>
        Public Property DateLastUpdated As DateTimeOffset

        ''' <summary>
        ''' Month and year are Long, so a JSON null for either also fails to deserialize.
        ''' </summary>
        <JsonProperty("expiration_month")>
        Public Property ExpirationMonth As Long

        <JsonProperty("expiration_year")>
        Public Property ExpirationYear As Long

        ''' <summary>
        ''' This member has no attribute, so the JSON key must match its underscored name.
        ''' </summary>
        Public Property first_six_digits As String

        <JsonProperty("id")>
        Public Property Id As Object

        <JsonProperty("last_four_digits")>
        Public Property LastFourDigits As String
    End Class

    Public Class Cardholder
        <JsonProperty("identification")>
        Public Property Identification As Identification

        <JsonProperty("name")>
        Public Property Name As String
    End Class

    Public Class Identification
        ''' <summary>
        ''' The number is kept as a string, so leading zeros and separators in the document number
        ''' survive.
        ''' </summary>
        Public Property number As String

        <JsonProperty("type")>
        Public Property Type As String
    End Class

    Public Class FeeDetail
        <JsonProperty("amount")>
        Public Property Amount As Double

        <JsonProperty("fee_payer")>
        Public Property FeePayer As String

        <JsonProperty("type")>
        Public Property Type As String
    End Class

    ''' <summary>
    ''' With no members, any JSON object read into Metadata loses all its contents, and it
    ''' serializes as {}.
    ''' </summary>
    Public Class Metadata
    End Class

    Public Class Order
        <JsonProperty("id")>
        Public Property Id As String

        <JsonProperty("type")>
        Public Property Type As String
    End Class

    ''' <summary>
    ''' Several members are Object, so a null or missing value stays Nothing instead of raising a
    ''' conversion error.
    ''' </summary>
    Public Class WelcomePayer
        <JsonProperty("email")>
        Public Property Email As String

        <JsonProperty("entity_type")>
        Public Property EntityType As Object

        <JsonProperty("first_name")>
        Public Property FirstName As Object

        Public Property id As String

        <JsonProperty("identification")>
        Public Property Identification As Identification

        <JsonProperty("last_name")>
        Public Property LastName As Object

        <JsonProperty("operator_id")>
        Public Property OperatorId As Object

        <JsonProperty("phone")>
        Public Property Phone As Phone

        <JsonProperty("type")>
        Public Property Type As Object
    End Class

    Public Class Phone
        <JsonProperty("area_code")>
        Public Property AreaCode As Object

        <JsonProperty("extension")>
        Public Property Extension As Object

        <JsonProperty("number")>
        Public Property Number As Object
    End Class

    Public Class TransactionDetails
        <JsonProperty("acquirer_reference")>
        Public Property AcquirerReference As Object

        <JsonProperty("external_resource_url")>
        Public Property ExternalResourceUrl As Object

        <JsonProperty("financial_institution")>
        Public Property FinancialInstitution As Object

        ''' <summary>
        ''' Amounts are Double, so they follow binary floating-point rounding; OverpaidAmount is
        ''' Long instead.
        ''' </summary>
        <JsonProperty("installment_amount")>
        Public Property InstallmentAmount As Double

        <JsonProperty("net_received_amount")>
        Public Property NetReceivedAmount As Double

        <JsonProperty("overpaid_amount")>
        Public Property OverpaidAmount As Long

        <JsonProperty("payable_deferral_period")>
        Public Property PayableDeferralPeriod As Object

        <JsonProperty("payment_method_reference_id")>
        Public Property PaymentMethodReferenceId As Object

        <JsonProperty("total_paid_amount")>
        Public Property TotalPaidAmount As Double
    End Class

    Public Module Serialize

        ''' <summary>
        ''' Serializes the response with Converter.Settings; Nothing members are written as JSON
        ''' null because null handling is left at its default.
        ''' </summary>
        Public Function ToJson(self As mercadopago_responseJson) As String
            Return Newtonsoft.Json.JsonConvert.SerializeObject(self, Converter.Settings)
        End Function
    End Module

    Friend Module Converter
        ''' <summary>
        ''' Ignore makes keys such as $type and $id be read as ordinary data, and
        ''' DateParseHandling.None keeps date-like strings as strings when they are read into Object
        ''' members.
        ''' </summary>
        Public ReadOnly Settings As JsonSerializerSettings = New JsonSerializerSettings With {
            .MetadataPropertyHandling = MetadataPropertyHandling.Ignore,
            .DateParseHandling = DateParseHandling.None
        }
    End Module
End Namespace
