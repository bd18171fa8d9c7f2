' Plain property classes that shape a paged listing of operations, with no logic of their own.
' MobbexOrderInfo holds a result flag and one Data page, and that page's docs list holds one Doc
' per operation. Each Doc nests its own user and risk objects beside its scalar fields.
Namespace modWebServices.Zalritix
Public Class User
    Public Property name As String
End Class

Public Class RiskQuality
    Public Property level As Double
    Public Property band As Integer
End Class

''' <summary>
''' One entry of the docs list. riskQualityLevel and the nested riskQuality object are separate
''' properties, so one can be set without the other.
''' </summary>
Public Class Doc
    Public Property _id As String
    Public Property uid As String
    Public Property operation As String
    Public Property status As String
    Public Property entity As Entity
    Public Property sourceReference As String
    Public Property sourceName As String
    Public Property sourceType As String
    Public Property installmentReference As String
    Public Property total As Double
    Public Property currency As String
    Public Property card_number As String
    Public Property description As String
    Public Property reference As String
    Public Property handler As String
    Public Property user As User
    Public Property created As Date
    Public Property riskQualityLevel As Double
    Public Property context As Context
    Public Property tags As List(Of Tag)
    Public Property intent As Intent
    Public Property source As Source
    Public Property sign As String
    Public Property riskQuality As RiskQuality
    Public Property hasChilds As Boolean
End Class

Public Class CurrencyData
    Public Property value As String
    Public Property label As String
    Public Property symbol As String
    Public Property locale As String
    Public Property hidden As Boolean
End Class

Public Class Requested
    Public Property total As Double
    Public Property currency As String
End Class

Public Class Financial
    Public Property percentage As Integer
    Public Property amount As Integer
End Class

''' <summary>
''' Paging values are plain Integers with no rule tying page, prevPage, nextPage and limit together.
''' docs stays Nothing until something assigns it.
''' </summary>
Public Class Data
    Public Property docs As List(Of Doc)
    Public Property page As Integer
    Public Property prevPage As Integer
    Public Property nextPage As Integer
    Public Property limit As Integer
End Class

''' <summary>
''' Top-level object. data is Nothing until assigned, so check it before reaching docs.
''' </summary>
Public Class MobbexOrderInfo
    Public Property result As Boolean
    Public Property data As Data
End Class
End Namespace
