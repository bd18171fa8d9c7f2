Imports modEntities

Namespace modWebServices
''' <summary>
''' Holds one online payment's amount, point of sale, entity, concept, transaction identifiers and
''' raw status code, and vEstadoPago turns that code into a Spanish label.
''' </summary>
Public Class npPagosOnline
    Public Property PtoVta As pto_vta
    Public Property montoPago As Decimal
    Public Property Entidad As entidad
    Public Property descripcionConcepto As String
    Public Property conceptoId As Integer
    Public Property externalTransactionId As String
    Public Property nroComprobante As String
    Public Property estadoPago As String
    Public Property vincularPagoManuealmente As Boolean

    ''' <summary>
    ''' Computed from estadoPago on every read and has no setter, so a change to estadoPago shows in
    ''' the label at once.
    ''' </summary>
    Public ReadOnly Property vEstadoPago As String
        Get
            ' The Nothing check must come first, because calling ToLower on Nothing would throw a
            ' NullReferenceException.
            If Not Me.estadoPago Is Nothing Then
                ' Matching is case-insensitive, so "APPROVED" and "approved" both give "Aprobado".
                Select Case Me.estadoPago.ToLower
                    ' Only these six codes are translated: for example, "Refunded" gives
                    ' "Reintegrado", while "expired" comes back as "expired".
                    Case "pending" : Return "Pendiente"
                    Case "approved" : Return "Aprobado"
                    Case "rejected" : Return "Rechazado"
                    Case "cancelled" : Return "Cancelado"
                    Case "overdue" : Return "Vencido"
                    Case "refunded" : Return "Reintegrado"
                    ' Unknown codes pass through unchanged.
                    Case Else : Return Me.estadoPago
                End Select
            Else
                ' A missing status shows as blank rather than Nothing.
                Return ""
            End If
        End Get

    End Property
End Class
End Namespace
