' Shape of a paged JSON result: page counters, the returned rows, and the sorts and filters that
' were applied. Each list property holds instances of one of the nested classes below.
Namespace modWebServices
Public Class lotesJson
    Public Property page As Integer
    Public Property limit As Integer
    Public Property size As Integer
    Public Property rows As List(Of Row)
    Public Property sorts As List(Of Sort)
    Public Property filters As List(Of Filter)

    Public Class CollectorDetail
        Public Property name As String
    End Class

    Public Class ConnectorFilter
        Public Property field As String
        Public Property operation As String
        ''' <summary>
        ''' Typed as Date, so only date values fit here, unlike Filter.value.
        ''' </summary>
        Public Property value As Date
    End Class

    Public Class Filter
        Public Property field As String
        Public Property operation As String
        ''' <summary>
        ''' Object accepts any JSON value type, so callers must check its runtime type before use.
        ''' </summary>
        Public Property value As Object
        Public Property connectorFilter As List(Of ConnectorFilter)
    End Class

    Public Class Row
        Public Property id As String
        Public Property status As String
        Public Property version As String
        ''' <summary>
        ''' The Date fields are not nullable, so a missing value stays at the Date default instead
        ''' of Nothing.
        ''' </summary>
        Public Property creation_date As Date
        Public Property start_date As Date
        Public Property end_date As Date
        Public Property collector_id As String
        Public Property collector_detail As CollectorDetail
        Public Property record_count As Integer
        Public Property balance As Double
        Public Property withdrawal_id As String
    End Class

    Public Class Sort
        Public Property field As String
        Public Property order_type As String
    End Class
End Class
End Namespace
