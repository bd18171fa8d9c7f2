' Maps a payment card from JSON, binding snake_case keys to properties through JsonProperty
' attributes.
Imports Newtonsoft.Json

Namespace modWebServices
Public Class Card
    <JsonProperty("cardholder")>
    Public Property Cardholder As Cardholder

    ''' <summary>
    ''' Nullable, so an absent or null date stays Nothing instead of becoming a default value.
    ''' </summary>
    <JsonProperty("date_created")>
    Public Property DateCreated As System.Nullable(Of DateTimeOffset)

    <JsonProperty("date_last_updated")>
    Public Property DateLastUpdated As System.Nullable(Of DateTimeOffset)

    <JsonProperty("expiration_month")>
    Public Property ExpirationMonth As Long

    <JsonProperty("expiration_year")>
    Public Property ExpirationYear As Long

    ''' <summary>
    ''' This property has no attribute, so its JSON key is its own name, first_six_digits.
    ''' </summary>
    Public Property first_six_digits As String

    <JsonProperty("id")>
    Public Property Id As Object

    <JsonProperty("last_four_digits")>
    Public Property LastFourDigits As String
End Class
End Namespace
