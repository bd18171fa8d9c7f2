Imports System.Globalization
Imports System.Net
Imports Newtonsoft.Json
Imports RestSharp
Imports modEntities

Namespace modWebServices.Alrero
    ''' <summary>
    ''' The REST API of the routing service ALRERO (parameters URL_API_ALRERO and TOKEN_API_ALRERO):
    ''' route sheets go up with their points, and the points of interest, placed on the service's
    ''' map, come back. Calls return False or an empty list and leave the reason in StrError.
    ''' </summary>
    Public Class api_alrero
        ''' <summary>True when the service answered and accepted the token on construction.</summary>
        Public Property Conectado As Boolean
        Public Property StrError As String = ""

        Private ReadOnly client As RestClient

        Public Sub New()
            Dim url = cfg_Configuracion.Param_URL_API_ALRERO
            Dim token = cfg_Configuracion.Param_TOKEN_API_ALRERO
            If String.IsNullOrWhiteSpace(url) OrElse String.IsNullOrWhiteSpace(token) Then
                StrError = "No se encuentra configurada la URL o el TOKEN de la API de ALRERO"
                Return
            End If
            client = New RestClient(url) With {.Timeout = 30000}
            client.AddDefaultHeader("Authorization", "Bearer " & token)
            client.AddDefaultHeader("Accept", "application/json")
            Dim response = client.Execute(New RestRequest("/api/user", Method.GET))
            Conectado = response.StatusCode = HttpStatusCode.OK
            If Not Conectado Then StrError = MensajeError(response)
        End Sub

        ''' <summary>
        ''' Sends the sheet: code = nro, date = fechahora, one point per delivery, its code the id of
        ''' the client's branch (the code of the point of interest).
        ''' </summary>
        Public Function postRouteSheets(hr As hoja_ruta) As Boolean
            Dim rs As New RouteSheets With {.Code = CStr(hr.nro), .[Date] = hr.fechahora.ToString("yyyy-MM-dd HH:mm:ss"), .Points = New List(Of Point)}
            For Each hrc In hr.lstHojaRutaComprobante
                Dim cs = hrc.Cliente_sucursal
                rs.Points.Add(New Point With {
                    .PointInterestCode = CStr(cs.id), .Sort = CStr(rs.Points.Count + 1), .Visited = "0",
                    .Additional = New Additional With {
                        .Code = CStr(hrc.id), .Name = cs.nombre, .Address = cs.direccion, .Telephone = cs.Cliente?.v_FirstTelefono,
                        .Latitude = cs.punto.latitud.ToString(CultureInfo.InvariantCulture),
                        .Longitude = cs.punto.longitud.ToString(CultureInfo.InvariantCulture)}})
            Next
            Dim request As New RestRequest("/api/route-sheets", Method.POST)
            request.AddParameter("application/json", JsonConvert.SerializeObject(rs), ParameterType.RequestBody)
            Dim response = client.Execute(request)
            If response.StatusCode = HttpStatusCode.OK OrElse response.StatusCode = HttpStatusCode.Created Then Return True
            StrError = MensajeError(response)
            Return False
        End Function

        ''' <summary>The points of interest with that code (an empty list when none or on error).</summary>
        Public Function getPointInteres(code As String) As List(Of point_interest)
            Dim request As New RestRequest("/api/point-interest", Method.GET)
            request.AddParameter("code", code)
            Dim response = client.Execute(request)
            If response.StatusCode = HttpStatusCode.OK Then
                Return JsonConvert.DeserializeObject(Of List(Of point_interest))(response.Content)
            End If
            StrError = MensajeError(response)
            Return New List(Of point_interest)
        End Function

        ''' <summary>The "message" of a JSON error body, else the HTTP status or the transport error.</summary>
        Private Function MensajeError(response As IRestResponse) As String
            If response.ErrorException IsNot Nothing Then Return response.ErrorMessage
            Try
                Dim msg = CStr(Linq.JObject.Parse(response.Content)("message"))
                If Not String.IsNullOrWhiteSpace(msg) Then Return msg
            Catch ex As Exception
            End Try
            Return $"Error HTTP {CInt(response.StatusCode)}: {response.StatusDescription}"
        End Function
    End Class
End Namespace
