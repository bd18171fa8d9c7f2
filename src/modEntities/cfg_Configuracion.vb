Namespace modEntities
    ''' <summary>
    ''' The configuration of the ERP: each Param_X reads parameter X from the parameter table, storing
    ''' its default the first time.
    ''' </summary>
    Public Class cfg_Configuracion

        ''' <summary>
        ''' Each Param_ property calls parametro.GetValor on every read, passing the key, the
        ''' default text, a description, an access level and a group. This class keeps no copy of
        ''' its own. This property and the others in the MERCADOPAGO group default to empty text,
        ''' except where shown below.
        ''' </summary>
        Public Shared ReadOnly Property Param_MP_USER_ID As String
            Get
                Return parametro.GetValor("MP_USER_ID", "", "Id del usuario (collector) de la cuenta de Mercado Pago.", ClsEnumerados.Acceso.ADMINISTRADOR, "MERCADOPAGO")
            End Get
        End Property

        Public Shared ReadOnly Property Param_MP_USER_KEY As String
            Get
                Return parametro.GetValor("MP_USER_KEY", "", "Access token de la cuenta de Mercado Pago.", ClsEnumerados.Acceso.ADMINISTRADOR, "MERCADOPAGO")
            End Get
        End Property

        Public Shared ReadOnly Property Param_MP_USER_REFRESH_KEY As String
            Get
                Return parametro.GetValor("MP_USER_REFRESH_KEY", "", "Refresh token de la cuenta de Mercado Pago.", ClsEnumerados.Acceso.ADMINISTRADOR, "MERCADOPAGO")
            End Get
        End Property

        ''' <summary>
        ''' The date stays text here and is never parsed. Whoever reads it must expect the
        ''' yyyy-MM-dd HH:mm:ss form, or empty text when no renewal has been stored.
        ''' </summary>
        Public Shared ReadOnly Property Param_MP_FECHA_RENOVACION_USER_KEY As String
            Get
                Return parametro.GetValor("MP_FECHA_RENOVACION_USER_KEY", "", "Fecha y hora (yyyy-MM-dd HH:mm:ss) de la ultima renovacion del access token de Mercado Pago.", ClsEnumerados.Acceso.ADMINISTRADOR, "MERCADOPAGO")
            End Get
        End Property

        ''' <summary>
        ''' CInt converts the stored text. The default "180" gives 180 days, and "180.6" would round
        ''' to 181. Empty or non-numeric text makes CInt throw InvalidCastException instead of
        ''' falling back to the default.
        ''' </summary>
        Public Shared ReadOnly Property Param_MP_EXPIRACION_USER_KEY As Integer
            Get
                Return CInt(parametro.GetValor("MP_EXPIRACION_USER_KEY", "180", "Dias de validez del access token de Mercado Pago.", ClsEnumerados.Acceso.ADMINISTRADOR, "MERCADOPAGO"))
            End Get
        End Property

        Public Shared ReadOnly Property Param_MP_CLIENT_ID As String
            Get
                Return parametro.GetValor("MP_CLIENT_ID", "", "Client id de la aplicacion de Mercado Pago.", ClsEnumerados.Acceso.ADMINISTRADOR, "MERCADOPAGO")
            End Get
        End Property

        Public Shared ReadOnly Property Param_MP_CLIENT_SECRET As String
            Get
                Return parametro.GetValor("MP_CLIENT_SECRET", "", "Client secret de la aplicacion de Mercado Pago.", ClsEnumerados.Acceso.ADMINISTRADOR, "MERCADOPAGO")
            End Get
        End Property

        Public Shared ReadOnly Property Param_MP_AUTH_CODE As String
            Get
                Return parametro.GetValor("MP_AUTH_CODE", "", "Codigo de autorizacion de Mercado Pago.", ClsEnumerados.Acceso.ADMINISTRADOR, "MERCADOPAGO")
            End Get
        End Property

        Public Shared ReadOnly Property Param_MP_URL_REDIRECT As String
            Get
                Return parametro.GetValor("MP_URL_REDIRECT", "", "URL de redireccion de la aplicacion de Mercado Pago.", ClsEnumerados.Acceso.ADMINISTRADOR, "MERCADOPAGO")
            End Get
        End Property

        ''' <summary>
        ''' This is the only MERCADOPAGO key whose default is not empty text. The default is
        ''' returned as it stands.
        ''' </summary>
        Public Shared ReadOnly Property Param_MP_SPONSOR_ID As String
            Get
                Return parametro.GetValor("MP_SPONSOR_ID", "<MP_SPONSOR_ID>", "Id del sponsor para las ordenes de Mercado Pago.", ClsEnumerados.Acceso.ADMINISTRADOR, "MERCADOPAGO")
            End Get
        End Property

        ''' <summary>
        ''' Yields True only when the stored text is exactly "1". The default "0", and also "true",
        ''' "S" or " 1", all read as False.
        ''' </summary>
        Public Shared ReadOnly Property Param_REGISTRA_LOG_PAGO_QR_MERCADOPAGO As Boolean
            Get
                Return (parametro.GetValor("REGISTRA_LOG_PAGO_QR_MERCADOPAGO", "0", "1=Registra en el servidor de notificaciones el log de los pagos QR de Mercado Pago.", ClsEnumerados.Acceso.ADMINISTRADOR, "MERCADOPAGO") = "1")
            End Get
        End Property

        ''' <summary>
        ''' Same CInt conversion as the token lifetime. The default "5" gives 5 minutes back from
        ''' now, and text that is not a number throws rather than giving 5.
        ''' </summary>
        Public Shared ReadOnly Property Param_MARGEN_DEMORA_RESPUESTA_PAGOS As Integer
            Get
                Return CInt(parametro.GetValor("MARGEN_DEMORA_RESPUESTA_PAGOS", "5", "Minutos hacia atras desde los que se buscan las notificaciones de pago.", ClsEnumerados.Acceso.ADMINISTRADOR, "MERCADOPAGO"))
            End Get
        End Property

        ''' <summary>
        ''' The key, description, access level and group are the same as in the SetValor call in
        ''' Program.Main, so the URL set there is the one read here.
        ''' </summary>
        Public Shared ReadOnly Property Param_URL_API_NOTIFICACION_PAGOS As String
            Get
                Return parametro.GetValor("URL_API_NOTIFICACION_PAGOS", "", "URL del servidor de notificaciones de pagos.", ClsEnumerados.Acceso.ADMINISTRADOR, "NOTIFICACION PAGOS")
            End Get
        End Property

        ''' <summary>
        ''' The default path starts with "/". Each payment provider has its own path key in the
        ''' NOTIFICACION PAGOS group, next to the server URL and token.
        ''' </summary>
        Public Shared ReadOnly Property Param_PREFIJO_URL_NOTIFICACION_PAGOS_MERCADOPAGO As String
            Get
                Return parametro.GetValor("PREFIJO_URL_NOTIFICACION_PAGOS_MERCADOPAGO", "/pagos/mercadopago", "Ruta de las notificaciones de Mercado Pago en el servidor de notificaciones.", ClsEnumerados.Acceso.ADMINISTRADOR, "NOTIFICACION PAGOS")
            End Get
        End Property

        ''' <summary>
        ''' Same shape as the Mercado Pago path, with its own default path.
        ''' </summary>
        Public Shared ReadOnly Property Param_PREFIJO_URL_NOTIFICACION_PAGOS_PAGOTIC As String
            Get
                Return parametro.GetValor("PREFIJO_URL_NOTIFICACION_PAGOS_PAGOTIC", "/pagos/paypertic", "Ruta de las notificaciones de PagoTIC en el servidor de notificaciones.", ClsEnumerados.Acceso.ADMINISTRADOR, "NOTIFICACION PAGOS")
            End Get
        End Property

        ''' <summary>
        ''' Defaults to empty text, like the server URL.
        ''' </summary>
        Public Shared ReadOnly Property Param_TOKEN_API_NOTIFICACION_PAGOS As String
            Get
                Return parametro.GetValor("TOKEN_API_NOTIFICACION_PAGOS", "", "Token del servidor de notificaciones de pagos.", ClsEnumerados.Acceso.ADMINISTRADOR, "NOTIFICACION PAGOS")
            End Get
        End Property

        ''' <summary>
        ''' This key and the four that follow make up the PAYPERTIC group, and all of them default
        ''' to empty text.
        ''' </summary>
        Public Shared ReadOnly Property Param_PAGOTIC_CLIENT_ID As String
            Get
                Return parametro.GetValor("PAGOTIC_CLIENT_ID", "", "Client id de PagoTIC.", ClsEnumerados.Acceso.ADMINISTRADOR, "PAYPERTIC")
            End Get
        End Property

        Public Shared ReadOnly Property Param_PAGOTIC_CLIENT_SECRET As String
            Get
                Return parametro.GetValor("PAGOTIC_CLIENT_SECRET", "", "Client secret de PagoTIC.", ClsEnumerados.Acceso.ADMINISTRADOR, "PAYPERTIC")
            End Get
        End Property

        Public Shared ReadOnly Property Param_PAGOTIC_USER As String
            Get
                Return parametro.GetValor("PAGOTIC_USER", "", "Usuario de PagoTIC.", ClsEnumerados.Acceso.ADMINISTRADOR, "PAYPERTIC")
            End Get
        End Property

        Public Shared ReadOnly Property Param_PAGOTIC_CLAVE As String
            Get
                Return parametro.GetValor("PAGOTIC_CLAVE", "", "Clave de PagoTIC.", ClsEnumerados.Acceso.ADMINISTRADOR, "PAYPERTIC")
            End Get
        End Property

        Public Shared ReadOnly Property Param_PAGOTIC_COLECTOR_ID As String
            Get
                Return parametro.GetValor("PAGOTIC_COLECTOR_ID", "", "Id del colector de PagoTIC.", ClsEnumerados.Acceso.ADMINISTRADOR, "PAYPERTIC")
            End Get
        End Property

        ''' <summary>
        ''' The base URL and the service name have defaults. The token, channel and webhook of the
        ''' SLACK group default to empty text.
        ''' </summary>
        Public Shared ReadOnly Property Param_SLACK_URL_BASE As String
            Get
                Return parametro.GetValor("SLACK_URL_BASE", "https://slack.com/api/", "URL base de la API de Slack.", ClsEnumerados.Acceso.ADMINISTRADOR, "SLACK")
            End Get
        End Property

        Public Shared ReadOnly Property Param_SLACK_SERVICE_POSTMESSAGE As String
            Get
                Return parametro.GetValor("SLACK_SERVICE_POSTMESSAGE", "chat.postMessage", "Servicio de la API de Slack para enviar mensajes.", ClsEnumerados.Acceso.ADMINISTRADOR, "SLACK")
            End Get
        End Property

        Public Shared ReadOnly Property Param_SLACK_TOKEN As String
            Get
                Return parametro.GetValor("SLACK_TOKEN", "", "Token de la aplicacion de Slack.", ClsEnumerados.Acceso.ADMINISTRADOR, "SLACK")
            End Get
        End Property

        Public Shared ReadOnly Property Param_SLACK_CHANNEL_NAME As String
            Get
                Return parametro.GetValor("SLACK_CHANNEL_NAME", "", "Canal de Slack al que se envian los mensajes.", ClsEnumerados.Acceso.ADMINISTRADOR, "SLACK")
            End Get
        End Property

        Public Shared ReadOnly Property Param_SLACK_WEBHOOK As String
            Get
                Return parametro.GetValor("SLACK_WEBHOOK", "", "Webhook de Slack.", ClsEnumerados.Acceso.ADMINISTRADOR, "SLACK")
            End Get
        End Property

        ''' <summary>
        ''' The URL and token of the API IA group default to empty text. The two paths below have
        ''' defaults that start with "/".
        ''' </summary>
        Public Shared ReadOnly Property Param_URL_API_IA_ZENTANIX As String
            Get
                Return parametro.GetValor("URL_API_IA_ZENTANIX", "", "URL de la API de IA.", ClsEnumerados.Acceso.ADMINISTRADOR, "API IA")
            End Get
        End Property

        Public Shared ReadOnly Property Param_TOKEN_API_IA_ZENTANIX As String
            Get
                Return parametro.GetValor("TOKEN_API_IA_ZENTANIX", "", "Token de la API de IA.", ClsEnumerados.Acceso.ADMINISTRADOR, "API IA")
            End Get
        End Property

        Public Shared ReadOnly Property Param_PREFIJO_URL_IMPORTAR_FACTURA_IA As String
            Get
                Return parametro.GetValor("PREFIJO_URL_IMPORTAR_FACTURA_IA", "/extract_data_from_fc_compra", "Ruta de la API de IA para leer facturas de compra.", ClsEnumerados.Acceso.ADMINISTRADOR, "API IA")
            End Get
        End Property

        Public Shared ReadOnly Property Param_PREFIJO_URL_SUGERENCIA_CAMPOS_IA As String
            Get
                Return parametro.GetValor("PREFIJO_URL_SUGERENCIA_CAMPOS_IA", "/get_autocomplete_info", "Ruta de la API de IA para las sugerencias de campos.", ClsEnumerados.Acceso.ADMINISTRADOR, "API IA")
            End Get
        End Property

        ''' <summary>
        ''' This key and the token below form the TIENDA DE PUNTOS group, and both default to empty
        ''' text.
        ''' </summary>
        Public Shared ReadOnly Property Param_URL_API_TIEDA_DE_PUNTOS As String
            Get
                Return parametro.GetValor("URL_API_TIEDA_DE_PUNTOS", "", "URL de la API de la tienda de puntos.", ClsEnumerados.Acceso.ADMINISTRADOR, "TIENDA DE PUNTOS")
            End Get
        End Property

        Public Shared ReadOnly Property Param_TOKEN_TIENDA_DE_PUNTOS As String
            Get
                Return parametro.GetValor("TOKEN_TIENDA_DE_PUNTOS", "", "Clave (x-api-key) de la API de la tienda de puntos.", ClsEnumerados.Acceso.ADMINISTRADOR, "TIENDA DE PUNTOS")
            End Get
        End Property

        ''' <summary>
        ''' The URL and token of the ALRERO group both default to empty text.
        ''' </summary>
        Public Shared ReadOnly Property Param_URL_API_ALRERO As String
            Get
                Return parametro.GetValor("URL_API_ALRERO", "", "URL de la API del servicio de recorridos ALRERO.", ClsEnumerados.Acceso.ADMINISTRADOR, "ALRERO")
            End Get
        End Property

        Public Shared ReadOnly Property Param_TOKEN_API_ALRERO As String
            Get
                Return parametro.GetValor("TOKEN_API_ALRERO", "", "Token (Bearer) de la API del servicio de recorridos ALRERO.", ClsEnumerados.Acceso.ADMINISTRADOR, "ALRERO")
            End Get
        End Property

        ''' <summary>
        ''' The only property here with access SYS_ADMIN (11); every other one passes ADMINISTRADOR
        ''' (9). It reads as True only for the exact text "1".
        ''' </summary>
        Public Shared ReadOnly Property Param_USA_WEBSERVICE_FOTOS As Boolean
            Get
                Return (parametro.GetValor("USA_WEBSERVICE_FOTOS", "0", "1=Las fotos se guardan en el servicio web de fotos.", ClsEnumerados.Acceso.SYS_ADMIN, "IMAGENES") = "1")
            End Get
        End Property

        ''' <summary>
        ''' The default "0" gives 0. As with the other integer parameters, empty or non-numeric text
        ''' makes CInt throw.
        ''' </summary>
        Public Shared ReadOnly Property Param_USUARIO_ID_ZENTANIX As Integer
            Get
                Return CInt(parametro.GetValor("USUARIO_ID_ZENTANIX", "0", "Id del usuario con el que se ejecutan los procesos automaticos de la WEB.", ClsEnumerados.Acceso.ADMINISTRADOR, "WEB"))
            End Get
        End Property

        ''' <summary>
        ''' This flag and the next one in the WEB group read as True only for "1", and both default
        ''' to "0", so they are off until someone sets them.
        ''' </summary>
        Public Shared ReadOnly Property Param_STOCK_DE_COMBOS_AUTOMATICO As Boolean
            Get
                Return (parametro.GetValor("STOCK_DE_COMBOS_AUTOMATICO", "0", "1=El stock de los combos se calcula con el de sus productos.", ClsEnumerados.Acceso.ADMINISTRADOR, "WEB") = "1")
            End Get
        End Property

        Public Shared ReadOnly Property Param_MOSTRAR_STOCK_DE_COMBOS_Y_FRACCIONES As Boolean
            Get
                Return (parametro.GetValor("MOSTRAR_STOCK_DE_COMBOS_Y_FRACCIONES", "0", "1=Se envia a la WEB el stock de los combos y fracciones.", ClsEnumerados.Acceso.ADMINISTRADOR, "WEB") = "1")
            End Get
        End Property

        ''' <summary>
        ''' Returns the property name as text. The default is "VARIACION", not empty text.
        ''' </summary>
        Public Shared ReadOnly Property Param_NOMBRE_PROPIEDAD_VARIACION_PRODUCTO As String
            Get
                Return parametro.GetValor("NOMBRE_PROPIEDAD_VARIACION_PRODUCTO", "VARIACION", "Nombre de la propiedad cuyos valores forman las variaciones de los productos.", ClsEnumerados.Acceso.ADMINISTRADOR, "WEB")
            End Get
        End Property
    End Class
End Namespace
