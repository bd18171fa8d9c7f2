Namespace modWebServices
''' <summary>
''' Root of a payment notification as read from the gateway's JSON. Property names match the JSON
''' keys, so renaming one stops it from being filled.
''' </summary>
Public Class payperticJson


    ''' <summary>
    ''' Tipo de la notificación. Valores esperados: payment
    ''' </summary>
    ''' <returns></returns>
    Public Property type As String

    ''' <summary>
    ''' Validación de la notificación. Valores esperados: yes/no
    ''' </summary>
    ''' <returns></returns>
    Public Property validation As String

    ''' <summary>
    ''' Indica si la notificación es de prueba. Valores esperados: true/false
    ''' </summary>
    ''' <returns></returns>
    Public Property review As Boolean


    ''' <summary>
    ''' Datos de la fuente de la notificación
    ''' </summary>
    ''' <returns></returns>
    Public Property source As p_source

    ''' <summary>
    ''' Datos de la transacción
    ''' </summary>
    ''' <returns></returns>
    Public Property id As String

    ''' <summary>
    ''' ID del recaudador
    ''' </summary>
    ''' <returns></returns>
    Public Property collector_id As Integer

    ''' <summary>
    ''' Detalle del recaudador
    ''' </summary>
    ''' <returns></returns>
    Public Property collector_detail As p_collector_detail

    ''' <summary>
    ''' La pasarela notifica que la transacción se ha procesado y tiene tal estado.
    ''' El punto de venta debe siempre validar el token de la notificación para saber que realmente fue enviado por la pasarela.
    ''' </summary>
    ''' <returns></returns>
    Public Property notification_url As String

    ''' <summary>
    ''' URL del formulario de pago
    ''' </summary>
    ''' <returns></returns>
    Public Property form_url As String


    ''' <summary>
    ''' Detalle de la transacción
    ''' </summary>
    ''' <returns></returns>
    Public Property detail As p_detail

    ''' <summary>
    ''' ID de la moneda
    ''' </summary>
    ''' <returns></returns>
    Public Property currency_id As String


    ''' <summary>
    ''' Datos del pagador
    ''' </summary>
    ''' <returns></returns>
    Public Property payer As p_payer

    ''' <summary>
    ''' Monto total de la compra, se debe coincidir con el valor de todos los items que tenga el carro de compras.
    ''' </summary>
    ''' <returns></returns>
    Public Property amount As Decimal

    ''' <summary>
    ''' Estado de la transacción. Valores esperados: pending/approved/rejected/cancelled
    ''' </summary>
    ''' <returns></returns>
    Public Property status As String

    ''' <summary>
    ''' Fecha en que se realizó la transacción
    ''' </summary>
    ''' <returns></returns>
    Public Property request_date As String

    ''' <summary>
    ''' Fecha de última actualización de la transacción. E.g. cuando se confirma el pago.
    ''' </summary>
    ''' <returns></returns>
    Public Property last_update_date As String

    ''' <summary>
    ''' Not initialized here, so it stays Nothing when the notification carries no such key.
    ''' </summary>
    Public Property payment_methods As List(Of PaymentMethod)

    ''' <summary>
    ''' Not initialized here, so it stays Nothing when the notification carries no such key.
    ''' </summary>
    Public Property fee_details As List(Of FeeDetail)
    ''' <summary>
    ''' Backing store for metadata. Being private, it is not itself read from or written to JSON.
    ''' </summary>
    Private Property _metadata As p_metadata

    ''' <summary>
    ''' Never returns Nothing: a missing or null value is replaced by an empty p_metadata on first
    ''' read, so callers can chain metadata.clover without checks. Serializing therefore always
    ''' writes a metadata object, even when none was received.
    ''' </summary>
    Public Property metadata As p_metadata
        Set(value As p_metadata)
            _metadata = value
        End Set
        Get
            If _metadata Is Nothing Then
                _metadata = New p_metadata
            End If
            Return _metadata
        End Get
    End Property

    ''' <summary>
    ''' Separate from the single detail property; each maps to its own JSON key.
    ''' </summary>
    Public Property details As List(Of p_detail)


    ''' <summary>
    ''' Display-only label derived from status and kept out of serialized JSON.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore>
    ReadOnly Property vEstadoPago As String
        Get
            If status IsNot Nothing Then
                ' The match ignores case, so "APPROVED" and "approved" both give "Aprobado".
                Select Case status.ToLower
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
                    ' "issued" shows the same label as "pending".
                    Case "issued"
                        Return "Pendiente"
                End Select
                ' Any status not listed above is shown as received, with its original casing.
                Return status
            Else
                ' A missing status yields an empty label rather than Nothing.
                Return ""
            End If

        End Get
    End Property

    ''' <summary>
    ''' One fee entry from fee_details.
    ''' </summary>
    Public Class FeeDetail

        Public Property type As String
        Public Property description As String
        Public Property amount As Double
        Public Property fee_payer As String
        Public Property fee_recipient As String

    End Class

    ''' <summary>
    ''' One entry of payment_methods, with card data and the gateway's response.
    ''' </summary>
    Public Class PaymentMethod
        Public Property type As String
        Public Property amount As Decimal
        Public Property final_amount As Decimal
        Public Property media_payment_id As Integer
        Public Property media_payment_detail As String
        ''' <summary>
        ''' Kept as text so leading zeros are preserved.
        ''' </summary>
        Public Property last_four_digits As String
        ''' <summary>
        ''' Kept as text so leading zeros are preserved.
        ''' </summary>
        Public Property first_six_digits As String
        Public Property authorization_code As String
        Public Property gateway As Gateway
        Public Property payment_method_id As Integer
        Public Property currency_id As String

    End Class

    ''' <summary>
    ''' Gateway response data for a single payment method.
    ''' </summary>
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
        ''' <summary>
        ''' Nombre del pagador
        ''' </summary>
        ''' <returns></returns>
        Public Property name As String

        ''' <summary>
        ''' Correo electrónico del pagador
        ''' </summary>
        ''' <returns></returns>
        Public Property email As String


        Public Property identification As p_identification

    End Class

    Public Class p_identification
        ''' <summary>
        ''' Tipo de identificación.
        ''' 
        ''' Valores esperados: CC/CE/NIT/passport
        ''' </summary>
        ''' <returns></returns>
        Public Property type As String

        ''' <summary>
        ''' Número de identificación
        ''' </summary>
        ''' <returns></returns>
        Public Property number As String

        ''' <summary>
        ''' País, ISO
        ''' </summary>
        ''' <returns></returns>
        Public Property country As String

    End Class

    Public Class p_detail
        Public Property amount As Decimal
        ''' <summary>
        ''' Referencia externa
        ''' </summary>
        ''' <returns></returns>
        Public Property external_reference As String


        ''' <summary>
        ''' ID del concepto pagado
        ''' </summary>
        ''' <returns></returns>
        Public Property concept_id As String

        ''' <summary>
        ''' Concepto de la transacción
        ''' </summary>
        ''' <returns></returns>
        Public Property concept_description As String
    End Class

    Public Class p_collector_detail
        ''' <summary>
        ''' Nombre del punto de pago
        ''' </summary>
        ''' <returns></returns>
        Public Property name As String


        ''' <summary>
        ''' Correo electrónico del punto de pago
        ''' </summary>
        ''' <returns></returns>
        Public Property public_email As String

    End Class

    Public Class p_source
        ''' <summary>
        ''' ID del punto de pago. En caso de IntegrationPlatform (API) este corresponde al cod_pasarela que generó la notificación.
        ''' </summary>
        ''' <returns></returns>
        Public Property id As String


        ''' <summary>
        ''' Nombre del punto de pago, o en el API el nombre de la app.
        ''' </summary>
        ''' <returns></returns>
        Public Property name As String


        ''' <summary>
        ''' Tipo de aplicación. Valores esperados: IntegrationPlatform/POS
        ''' </summary>
        ''' <returns></returns>
        Public Property type As String

    End Class

    ''' <summary>
    ''' Extra data attached to the notification. Its only content here is the card-terminal block.
    ''' </summary>
    Public Class p_metadata

        Private _clover As p_clover
        ''' <summary>
        ''' Same lazy pattern as metadata: reading clover always yields an instance, and assigning
        ''' Nothing only lasts until the next read.
        ''' </summary>
        Public Property clover As p_clover
            Set(value As p_clover)
                _clover = value
            End Set
            Get
                If _clover Is Nothing Then
                    _clover = New p_clover
                End If
                Return _clover
            End Get
        End Property

    End Class

    Public Class p_clover

        ''' <summary>
        ''' Almacena el número de serie del datáfono
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>

        Public Property terminal_serial As String

        Public Property merchant_id As String
        Public Property terminal_id As String
    End Class
End Class
End Namespace
