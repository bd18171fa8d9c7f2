' Data shapes for the JSON of a route-sheet service. A route sheet carries a date, a vehicle code
' and a list of points. Each point names a point of interest by code and holds extra details in
' two forms: as a nested object, and as raw JSON text that is parsed only when read. The
' JsonProperty attributes map the service's snake_case and upper-case keys onto the .NET names.
' point_interest has no attributes, so its property names serve as the keys as they stand.
Imports Newtonsoft.Json

Namespace modWebServices.Alrero

    ''' <summary>
    ''' Coordinates here are Decimal, while Additional keeps coordinates as strings, so moving
    ''' values between the two needs a conversion.
    ''' </summary>
    Public Class point_interest
        Public Property code As String
        Public Property name As String
        Public Property radio As Int32
        Public Property lat As Decimal
        Public Property lng As Decimal
        Public Property address As String
        Public Property additional As String
        Public Property area_code As String
        Public Property point_interest_category_id As Int32
        Public Property telephone As String
        Public Property mail As String
        Public Property observations As String
    End Class
    Public Class RouteSheets
        <JsonProperty("date")>
        Public Property [Date] As String

        <JsonProperty("vehicle_code")>
        Public Property VehicleCode As String

        <JsonProperty("code")>
        Public Property Code As String

        <JsonProperty("points")>
        Public Property Points As List(Of Point)

    End Class

    Public Class Point
        <JsonProperty("point_interest_code")>
        Public Property PointInterestCode As String

        ''' <summary>
        ''' Sort and Visited arrive as strings, so any numeric ordering or yes/no test is left to
        ''' the caller.
        ''' </summary>
        <JsonProperty("sort")>
        Public Property Sort As String

        <JsonProperty("visited")>
        Public Property Visited As String

        <JsonProperty("additional")>
        Public Property Additional As Additional

        ''' <summary>
        ''' Backing field for the raw rp_additional JSON text. jsRpAdditional reads it.
        ''' </summary>
        Dim _rpAdditional As String
        <JsonProperty("rp_additional")>
        Public Property rpAdditional() As String
            Get
                Return _rpAdditional
            End Get
            Set(ByVal value As String)
                _rpAdditional = value
            End Set
        End Property

        ''' <summary>
        ''' Parses rpAdditional again on every read, so each read returns a fresh object, and edits
        ''' to that object never reach rpAdditional. When rpAdditional is Nothing, an empty
        ''' Additional is returned so callers can read its members without a null check. Text that
        ''' is not valid JSON makes DeserializeObject throw from inside this getter. Because it is a
        ''' public read-only property with no JsonIgnore, Newtonsoft also writes it out when a Point
        ''' is serialized.
        ''' </summary>
        Public ReadOnly Property jsRpAdditional As Additional
            Get
                If rpAdditional IsNot Nothing Then
                    Dim json As Additional = JsonConvert.DeserializeObject(Of Additional)(rpAdditional)
                    Return json
                Else
                    Dim json As Additional = New Additional
                    Return json
                End If
            End Get
        End Property

    End Class
    ''' <summary>
    ''' Most keys are upper case, but visited_lat and visited_lng are lower case. All values,
    ''' including amounts and coordinates, are kept as strings.
    ''' </summary>
    Public Class Additional
        <JsonProperty("NAME")>
        Public Property Name As String

        <JsonProperty("TELEPHONE")>
        Public Property Telephone As String

        <JsonProperty("MAIL")>
        Public Property Mail As String

        <JsonProperty("ADDRESS")>
        Public Property Address As String

        <JsonProperty("ZONE_CODE")>
        Public Property ZoneCode As String

        <JsonProperty("LATITUDE")>
        Public Property Latitude As String

        <JsonProperty("LONGITUDE")>
        Public Property Longitude As String

        <JsonProperty("PAYMENT_METHOD")>
        Public Property PaymentMethod As String

        <JsonProperty("AMOUNT")>
        Public Property Amount As String

        <JsonProperty("VOUCHER")>
        Public Property Voucher As String

        <JsonProperty("PICKUP")>
        Public Property Pickup As String

        <JsonProperty("OBSERVATION")>
        Public Property Observation As String

        <JsonProperty("CODE")>
        Public Property Code As String

        <JsonProperty("visited_lat")>
        Public Property Visited_lat As String

        <JsonProperty("visited_lng")>
        Public Property Visited_lng As String
    End Class

End Namespace
