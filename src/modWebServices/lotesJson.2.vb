' Plain data shapes for a paged list of rows, each carrying status, dates, a collector and a
' balance, together with the sort and filter settings that go with the page. No class here holds
' logic.
Namespace modWebServices
Public Class lotesJson

    Public Class CollectorDetail
        Public Property name As String
    End Class

    Public Class ConnectorFilter
        Public Property field As String
        Public Property operation As String
        ''' <summary>
        ''' Typed DateTime, unlike Filter.value, so a connector filter can only hold a date value.
        ''' </summary>
        Public Property value As DateTime
    End Class

    Public Class Filter
        Public Property field As String
        Public Property operation As String
        ''' <summary>
        ''' Declared as Object, so it can hold any type, and readers must check its runtime type
        ''' before using it.
        ''' </summary>
        Public Property value As Object
        Public Property connectorFilter As List(Of ConnectorFilter)
    End Class

    Public Class Row
        Public Property id As String
        Public Property status As String
        Public Property version As String
        ''' <summary>
        ''' DateTime is a value type, so an unset date holds DateTime.MinValue rather than Nothing.
        ''' </summary>
        Public Property creation_date As DateTime
        Public Property start_date As DateTime
        Public Property end_date As DateTime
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

    Public Property page As Integer
    Public Property limit As Integer
    Public Property size As Integer
    ''' <summary>
    ''' The list properties have no initializer and stay Nothing until assigned.
    ''' </summary>
    Public Property rows As List(Of Row)
    Public Property sorts As List(Of Sort)
    Public Property filters As List(Of Filter)

End Class
End Namespace
