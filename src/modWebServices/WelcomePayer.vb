' Payer details from JSON: email and id as strings, nested identification and phone, other fields
' as Object.
Imports Newtonsoft.Json

Namespace modWebServices
Public Class WelcomePayer
    <JsonProperty("email")>
    Public Property Email As String

    <JsonProperty("entity_type")>
    Public Property EntityType As Object

    <JsonProperty("first_name")>
    Public Property FirstName As Object

    ''' <summary>
    ''' This lowercase id has no attribute, so it maps by its own name.
    ''' </summary>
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
End Namespace
