' Holds one stored payment notification from a platform, with its raw JSON in respuesta and a
' status code in estado, and derives views from them. vNotificacionMercadopago parses respuesta
' once and caches the result, while vImporte parses it afresh as a payment on every read. vEstado
' maps status codes to Spanish labels. Parse failures give an empty object or zero rather than an
' exception.
Namespace modWebServices
Public Class notificacion_pago

    ''' <summary>
    ''' Lower-case status codes that vEstado compares against after lowering estado, so stored codes
    ''' match whatever their case.
    ''' </summary>
    Public Const ESTADO_PAGO_PENDIENTE As String = "pending"
    Public Const ESTADO_PAGO_APROBADO As String = "approved"
    Public Const ESTADO_PAGO_RECHAZADO As String = "rejected"

    Public Property id As Integer
    Public Property plataforma As String
    Public Property respuesta As String
    Public Property clave As String
    Public Property cliente As String
    Public Property estado As String
    Public Property updated_at As Date

    Public Shared ReadOnly Property vToken As String
        Get
            Return "YOUR_API_TOKEN"
        End Get
    End Property

    Private Property _notificacion_mercadopago As mp.notificacion_mercadopago
    Public Property vNotificacionMercadopago As mp.notificacion_mercadopago
        Get
            ' The parse runs only while the field is Nothing, so later changes to plataforma or
            ' respuesta are not seen unless the setter clears the field.
            If _notificacion_mercadopago Is Nothing Then
                ' For any other plataforma, since the match is case-sensitive, or when
                ' deserialization throws, this empty instance is what gets cached.
                _notificacion_mercadopago = New mp.notificacion_mercadopago
                Select Case Me.plataforma
                    Case "MERCADOPAGO"
                        Try
                            _notificacion_mercadopago = Newtonsoft.Json.JsonConvert.DeserializeObject(Of mp.notificacion_mercadopago)(Me.respuesta)
                        Catch ex As Exception
                        End Try
                End Select
            End If
            Return _notificacion_mercadopago
        End Get
        Set(ByVal value As mp.notificacion_mercadopago)
            _notificacion_mercadopago = value
        End Set
    End Property

    ''' <summary>
    ''' The amount of the payment. respuesta holds the payment once the notification was checked
    ''' against Mercado Pago (VerificarPago); before that it holds the bare notice, and this is 0.
    ''' </summary>
    Public ReadOnly Property vImporte As Decimal
        Get
            ' For example, a respuesta whose TransactionAmount is 150.5 gives 150.5, and a failed
            ' parse gives 0.
            If Me.plataforma <> "MERCADOPAGO" OrElse String.IsNullOrWhiteSpace(Me.respuesta) Then Return 0
            Try
                Dim pago As mercadopago_responseJson = mercadopago_responseJson.FromJson(Me.respuesta)
                Return If(pago Is Nothing, 0, CDec(pago.TransactionAmount))
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    Public ReadOnly Property vEstado As String
        Get
            ' estado must not be Nothing here. For example, "APPROVED" gives "Aprobado", and an
            ' unknown code such as "In_Process" comes back lower-cased.
            Select Case Me.estado.ToLower
                Case ESTADO_PAGO_PENDIENTE : Return "Pendiente"
                Case ESTADO_PAGO_APROBADO : Return "Aprobado"
                Case ESTADO_PAGO_RECHAZADO : Return "Rechazado"
                Case Else
                    Return Me.estado.ToLower
            End Select
        End Get
    End Property

End Class
End Namespace
