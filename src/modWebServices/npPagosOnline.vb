' Describes an online payment: point of sale, entity, amount, concept and transaction references.
' A read-only property turns the raw estadoPago text into a Spanish display label.
Imports modEntities
Namespace modWebServices
Public Class npPagosOnline
    Public Property PtoVta As pto_vta
    ''' <summary>
    ''' Decimal keeps the exact amount, with no binary rounding.
    ''' </summary>
    Public Property montoPago As Decimal
    Public Property Entidad As entidad
    Public Property descripcionConcepto As String
    Public Property conceptoId As Integer
    Public Property externalTransactionId As String
    Public Property nroComprobante As String
    Public Property estadoPago As String
    Public Property vincularPagoManuealmente As Boolean

    ''' <summary>
    ''' Matching ignores case through ToLower, so "APPROVED" gives "Aprobado". An unlisted status
    ''' such as "in_process" comes back unchanged, and Nothing gives an empty string.
    ''' </summary>
    Public ReadOnly Property vEstadoPago() As String
        Get
            If estadoPago IsNot Nothing Then
                Select Case estadoPago.ToLower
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
                    Case Else
                        Return estadoPago
                End Select
            Else
                Return ""
            End If
        End Get
    End Property

End Class
End Namespace
