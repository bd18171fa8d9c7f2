' Gathers the Mercado Pago API base address, the private key and the relative paths for in-store
' QR orders, QR creation and payment lookup, together with classes that incoming JSON is mapped
' onto. The path properties only format their arguments into strings, and callers combine them
' with vPrefijoUrl and KeyPriv. The nested classes hold no logic and rely on Newtonsoft.Json
' matching their property names to JSON keys, so renaming a property changes what gets filled.
Imports Newtonsoft.Json
Imports modEntities

Namespace modWebServices
Public Class mp

    Public Shared ReadOnly Property vPrefijoUrl As String = "https://api.mercadopago.com"
    ''' <summary>
    ''' Reads the configuration value on every access without caching it, so a changed setting
    ''' applies to the next request.
    ''' </summary>
    Public Shared ReadOnly Property KeyPriv As String
        Get
            Return cfg_Configuracion.Param_MP_USER_KEY
        End Get
    End Property

    ''' <summary>
    ''' Arguments are inserted unescaped and the result has no leading slash, unlike the other
    ''' paths; for example user 123, store S1 and POS P1 give
    ''' instore/qr/seller/collectors/123/stores/S1/pos/P1/orders.
    ''' </summary>
    Public Shared ReadOnly Property vUrlApiOrden(user_id As String, external_store_id As String, external_pos_id As String) As String
        Get
            Return $"instore/qr/seller/collectors/{user_id}/stores/{external_store_id}/pos/{external_pos_id}/orders"
        End Get
    End Property

    Public Shared ReadOnly Property vUrlApiOrdenModeloDinamico(user_id As String, external_pos_id As String) As String
        Get
            Return $"/instore/orders/qr/seller/collectors/{user_id}/pos/{external_pos_id}/qrs"
        End Get
    End Property

    Public Shared ReadOnly Property vPrefijoPago(pagoID As String) As String
        Get
            Return $"/v1/payments/{pagoID}"
        End Get
    End Property

    ''' <summary>
    ''' Uses the same collector and POS segments as the store order path, but drops the store
    ''' segment.
    ''' </summary>
    Public Shared ReadOnly Property vUrlApiEliminarOrden(user_id As String, external_pos_id As String) As String
        Get
            Return $"/instore/qr/seller/collectors/{user_id}/pos/{external_pos_id}/orders"
        End Get
    End Property

    ''' <summary>
    ''' live_mode is typed Object, so whatever JSON token type arrives for it is accepted as is.
    ''' </summary>
    Public Class notificacion_mercadopago
        Public Property id As String
        Public Property user_id As String
        Public Property action As String
        Public Property api_version As String
        Public Property data As data_notificacion_mp
        Public Property date_created As String
        Public Property live_mode As Object
        Public Property type As String
    End Class

    Public Class data_notificacion_mp
        Public Property id As String
    End Class

    Public Class mp_pos
        Public Property id As Integer
        Public Property qr As mp_pos_qr
        Public Property status As String
        Public Property date_created As String
        Public Property date_last_updated As String
        Public Property uuid As String
        ''' <summary>
        ''' As UInteger, a negative or oversized user_id in the JSON fails to convert during
        ''' deserialization.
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
        Public Property token_type As String                '"bearer",
        ''' <summary>
        ''' Typed as String, so a numeric JSON value arrives as text and must be parsed before any
        ''' arithmetic.
        ''' </summary>
        Public Property expires_in As String                '21600,
        Public Property scope As String                     '"offline_access read write",
        Public Property user_id As String
        Public Property refresh_token As String
        Public Property public_key As String
        Public Property live_mode As String                 '"true"
    End Class

    Public Class mp_mjs_error
        Public Property message As String
        Public Property status As String
    End Class

End Class
End Namespace
