' Declares plain data types nested in ent_zalritix with no logic of their own, so callers fill and
' read their properties directly. The order part adds extra order fields, which can carry a
' payment response made of an id, a status and a list of labelled entries. Separate types describe
' a delivery address and an order line.
Namespace modWebServices
Partial Public Class ent_zalritix
    Partial Public Class order
        Implements ent_zalritix.IWebObject

        ''' <summary>
        ''' cartId is nullable, so an order without a cart keeps Nothing instead of a misleading 0.
        ''' </summary>
        Public Class datos_adicionales
            Public Property pagoEnLaEntrega As Boolean
            Public Property cartId As Nullable(Of Integer)
            Public Property medioDePagoEnLaEntrega As String

            ''' <summary>
            ''' Links to json_Mobbex below, which nests a status object and a List of Data. Each of
            ''' these stays Nothing until assigned, so readers check every level before
            ''' dereferencing.
            ''' </summary>
            Public Property jsonMobbex As json_Mobbex


        End Class

        Public Class json_Mobbex
            Public Property id As String
            Public Property status As status
            Public Property data As List(Of Data)
        End Class

        Public Class status
            Public Property code As String
            Public Property message As String
            Public Property text As String
        End Class

        ''' <summary>
        ''' Every field, including priority and visibility, is a String, so callers convert any
        ''' numeric or flag meaning themselves.
        ''' </summary>
        Public Class Data
            Public Property type As String
            Public Property key As String
            Public Property label As String
            Public Property value As String
            Public Property priority As String
            Public Property visibility As String
        End Class
    End Class

    ''' <summary>
    ''' Nullable IDs sit beside a non-nullable userAddressId that defaults to 0 when unset. latitud
    ''' and longitud are nullable so a missing location is not read as 0,0.
    ''' </summary>
    Public Class Address
        Public Property addressId As Integer?
        Public Property userAddressId As Integer
        Public Property contactName As String
        Public Property addressLine1 As String
        Public Property addressLine2 As String
        Public Property districtId As Integer?
        Public Property districtName As String
        Public Property zipCode As String
        Public Property stateOrProvinceId As Integer?
        Public Property stateOrProvinceName As String
        Public Property cityName As String
        Public Property countryId As String
        Public Property countryName As String
        Public Property isDistrictEnabled As Boolean
        Public Property isZipCodeEnabled As Boolean
        Public Property isCityEnabled As Boolean
        Public Property referencia As String
        Public Property phone As String
        Public Property ubicacion As String
        Public Property latitud As Double?
        Public Property longitud As Double?
        Public Property isDefaultShippingAddress As Boolean
        Public Property addressType As Integer?
        Public Property addressTypeString As String
    End Class

    ''' <summary>
    ''' No member derives total or rowTotal from price, quantity, tax or discount, so the stored
    ''' amounts are taken as given.
    ''' </summary>
    Public Class orderItem

        Public Property id As Integer
        Public Property productId As Integer
        Public Property productName As String
        Public Property productPrice As Decimal
        Public Property quantity As Integer
        Public Property taxAmount As Decimal
        Public Property taxPercent As Decimal
        Public Property discountAmount As Decimal
        Public Property total As Decimal
        Public Property taxIncludedAmount As Decimal
        Public Property rowTotal As Decimal


    End Class

    Partial Public Class product
        Implements ent_zalritix.IWebObject

    End Class
End Class
End Namespace
