' Declares a plain data class whose public auto-properties hold one log record; it has no logic of
' its own, so filling and reading these values is left to the code that uses it.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports modEntities
Imports modFunciones
Imports modWebServices
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json.Linq
Imports RestSharp

Namespace modWebServices
Public Class log_pago
    Public Property id As Long
    Public Property fecha As Date
    Public Property nivel As String
    Public Property origen As String
    Public Property evento As String
    ''' <summary>
    ''' Nullable, so a record can leave this empty, whereas id and fecha fall back to 0 and the
    ''' minimum Date when never set.
    ''' </summary>
    Public Property notificacion_id As Integer?
    Public Property clave As String
    Public Property external_reference As String
    Public Property pos_id As String
    Public Property estado As String
    ''' <summary>
    ''' Also nullable, so a record can carry no status code at all rather than a misleading 0.
    ''' </summary>
    Public Property http_status As Integer?
    Public Property mensaje As String
    Public Property detalle As String
End Class
End Namespace
