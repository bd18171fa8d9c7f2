Namespace tienda_de_puntos_json
''' <summary>
''' Cliente info
''' </summary>
Public Class ClientInfo

    ''' <summary>
    ''' id - cliente
    ''' </summary>
    Public Property id As Integer

    Public Property dni As String

    ''' <summary>
    ''' Typed Object so that any JSON token, null included, fits.
    ''' </summary>
    Public Property firstName As Object

    Public Property lastName As Object

    Public Property user_key As String

End Class
End Namespace
