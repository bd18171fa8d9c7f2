' Supplies the base address, the private key and the relative request paths for Mercado Pago
' in-store QR orders and payments, and declares plain data classes for point-of-sale, QR, token,
' error and notification payloads. Every property is shared and stateless: on each access it
' either reads a configuration value or formats its arguments.
Namespace modWebServices
Public Class mp
    ''' <summary>
    ''' Read from application settings on every access; nothing is cached here.
    ''' </summary>
    Public Shared ReadOnly Property vPrefijoUrl As String
        Get
            Return My.Settings.modWebServices_mp_Url
        End Get
    End Property

    ''' <summary>
    ''' Taken from the configuration entity rather than from application settings, and also not
    ''' cached.
    ''' </summary>
    Public Shared ReadOnly Property KeyPriv As String
        Get
            Return modEntities.cfg_Configuracion.Param_MP_USER_KEY
        End Get
    End Property

    ''' <summary>
    ''' Arguments are inserted as given, with no URL encoding. For example, user 1, store S1 and pos
    ''' P1 give instore/qr/seller/collectors/1/stores/S1/pos/P1/orders, which has no leading slash,
    ''' unlike the other paths.
    ''' </summary>
    Public Shared ReadOnly Property vUrlApiOrden(user_id As String, external_store_id As String, external_pos_id As String) As String
        Get
            Return String.Format("instore/qr/seller/collectors/{0}/stores/{1}/pos/{2}/orders", user_id, external_store_id, external_pos_id)
        End Get
    End Property

    ''' <summary>
    ''' Needs no store id; the path sits under /instore/orders/qr and ends in qrs.
    ''' </summary>
    Public Shared ReadOnly Property vUrlApiOrdenModeloDinamico(user_id As String, external_pos_id As String) As String
        Get
            Return String.Format("/instore/orders/qr/seller/collectors/{0}/pos/{1}/qrs", user_id, external_pos_id)
        End Get
    End Property

    ''' <summary>
    ''' For pagoID 123 this yields /v1/payments/123.
    ''' </summary>
    Public Shared ReadOnly Property vPrefijoPago(pagoID As String) As String
        Get
            Return String.Format("/v1/payments/{0}", pagoID)
        End Get
    End Property

    ''' <summary>
    ''' Uses the same collector and pos segments as vUrlApiOrden, but drops the store segment and
    ''' adds a leading slash.
    ''' </summary>
    Public Shared ReadOnly Property vUrlApiEliminarOrden(user_id As String, external_pos_id As String) As String
        Get
            Return String.Format("/instore/qr/seller/collectors/{0}/pos/{1}/orders", user_id, external_pos_id)
        End Get
    End Property

    ''' <summary>
    ''' Lowercase property names mirror payload field names; qr nests an mp_pos_qr.
    ''' </summary>
    Public Class mp_pos
        Public Property id As Integer
        Public Property qr As mp_pos_qr
        Public Property status As String
        Public Property date_created As String
        Public Property date_last_updated As String
        Public Property uuid As String
        ''' <summary>
        ''' Typed UInteger here, while the token and notification classes hold user_id as a String.
        ''' </summary>
        Public Property user_id As UInteger
        Public Property name As String
        Public Property fixed_amuont As Boolean
        Public Property category As Integer
        Public Property store_id As String
        Public Property external_store_id As String
        Public Property external_id As String
        Public Property site As String
        Public Property qr_code As String
    End Class

    Public Class mp_pos_qr
        Public Property image As String
        Public Property template_document As String
        Public Property template_image As String
    End Class

    Public Class mp_resp_token
        Public Property access_token As String
        Public Property token_type As String
        Public Property expires_in As String
        Public Property scope As String
        Public Property user_id As String
        Public Property refresh_token As String
        Public Property public_key As String
        Public Property live_mode As String
    End Class

    Public Class mp_mjs_error
        Public Property message As String
        Public Property status As String
    End Class

    Public Class notificacion_mercadopago
        Public Property id As String
        Public Property user_id As String
        Public Property action As String
        Public Property api_version As String
        Public Property data As data_notificacion_mp
        Public Property date_created As String
        ''' <summary>
        ''' Declared as Object, so it can hold whatever value type the payload carries.
        ''' </summary>
        Public Property live_mode As Object
        Public Property type As String
    End Class

    Public Class data_notificacion_mp
        Public Property id As String
    End Class

End Class
End Namespace
