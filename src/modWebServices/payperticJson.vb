' Defines the object shape of a payment record for Newtonsoft.Json to serialize and deserialize.
' It holds top-level payment fields plus classes nested in it for the payer, collector, source,
' detail lines, payment methods with gateway data, fee lines and metadata. The metadata chain
' creates itself on first read, so callers can walk down to the clover fields without null checks.
' vEstadoPago is a computed display label built from status and left out of the JSON.
Imports modEntities
Imports modWebServices

Namespace modWebServices
Public Class payperticJson
    Public Property type As String

    Public Property validation As String

    Public Property review As Boolean

    Public Property source As p_source

    Public Property id As String
    Public Property collector_id As Integer

    Public Property collector_detail As p_collector_detail
    Public Property notification_url As String
    Public Property form_url As String
    Public Property detail As p_detail
    Public Property currency_id As String
    Public Property payer As p_payer
    Public Property amount As Decimal
    Public Property status As String
    Public Property request_date As String
    Public Property last_update_date As String
    ''' <summary>
    ''' Backing store for metadata. It stays Nothing until metadata is read or assigned.
    ''' </summary>
    Private Property _metadata As p_metadata
    Public Property payment_methods As List(Of PaymentMethod)
    Public Property fee_details As List(Of FeeDetail)

    ''' <summary>
    ''' The getter creates an empty p_metadata on first read, so reading this never returns Nothing.
    ''' When serializing, this also means a metadata object with an empty clover is written even if
    ''' none was set.
    ''' </summary>
    Public Property metadata As p_metadata
        Get
            If _metadata Is Nothing Then
                _metadata = New p_metadata
            End If
            Return _metadata
        End Get
        Set(value As p_metadata)
            _metadata = value
        End Set
    End Property

    Public Property details As List(Of p_detail)

    ''' <summary>
    ''' Because of JsonIgnore, this label is computed only on read and is never written to or read
    ''' from the JSON.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore>
    Public ReadOnly Property vEstadoPago() As String
        Get
            ' A Nothing status yields an empty string below, not an exception.
            If Me.status IsNot Nothing Then
                ' ToLower makes the match case-insensitive. For example, "APPROVED" and "approved"
                ' both give "Aprobado".
                Select Case Me.status.ToLower
                    Case "pending"
                        Return "Pendiente"
                    Case "approved"
                        Return "Aprobado"
                    Case "rejected"
                        Return "Rechazado"
                    Case "cancelled"
                        Return "Cancelado"
                    Case "overdue"
                        Return "Vencido"
                    Case "refunded"
                        Return "Reintegrado"
                    ' Issued payments are shown with the same label as pending ones.
                    Case "issued"
                        Return "Pendiente"
                    ' Unrecognised codes are passed through with their original casing. For
                    ' example, "in_process" is returned as is.
                    Case Else
                        Return Me.status

                End Select
            End If
            Return ""
        End Get
    End Property


    Public Class FeeDetail
        Public Property type As String
        Public Property description As String
        Public Property amount As Double
        Public Property fee_payer As String
        Public Property fee_recipient As String
    End Class

    Public Class PaymentMethod
        Public Property type As String
        Public Property amount As Decimal
        Public Property final_amount As Decimal
        Public Property media_payment_id As Integer
        Public Property media_payment_detail As String
        Public Property last_four_digits As String
        Public Property first_six_digits As String
        Public Property authorization_code As String
        ''' <summary>
        ''' Unlike metadata, gateway has no lazy creation. It is Nothing when the JSON omits it, so
        ''' callers must check before reading its fields.
        ''' </summary>
        Public Property gateway As Gateway
        Public Property payment_method_id As Integer
        Public Property currency_id As String
    End Class

    Public Class Gateway
        Public Property status As String
        Public Property establishment_number As String
        Public Property transaction_id As String
        Public Property batch_number As String
        Public Property ticket_number As String
        Public Property ppt_owner As Boolean
        Public Property status_detail As String
    End Class

    Public Class p_payer
        Public Property name As String
        Public Property email As String

        Public Property identification As p_identification

    End Class
    Public Class p_identification

        Public Property type As String
        Public Property number As String
        Public Property country As String

    End Class
    ''' <summary>
    ''' The same shape serves both the single detail property and each entry of the details list.
    ''' </summary>
    Public Class p_detail
        Public Property amount As Decimal
        Public Property external_reference As String
        Public Property concept_id As String
        Public Property concept_description As String

    End Class
    Public Class p_collector_detail
        Public Property name As String

        Public Property public_email As String

    End Class
    Public Class p_source
        Public Property id As String
        Public Property name As String
        Public Property type As String
    End Class
    Public Class p_metadata
        Private _clover As p_clover
        ''' <summary>
        ''' Lazily created like metadata, so metadata.clover.terminal_id can be read on a fresh
        ''' object and returns Nothing instead of throwing.
        ''' </summary>
        Public Property clover As p_clover
            Get
                If _clover Is Nothing Then
                    _clover = New p_clover
                End If
                Return _clover
            End Get
            Set(value As p_clover)
                _clover = value
            End Set
        End Property
    End Class
    Public Class p_clover
        Public Property terminal_serial As String
        Public Property merchant_id As String
        Public Property terminal_id As String
    End Class

End Class
End Namespace
