' Stand-in of the tax-id (RUC) lookup page of Paraguay that ClsRUC opens in a WebBrowser
' (https://py.tributalo.com, setting modWebServices_ClsRUC_Url): GET /ruc/ is the search form
' (box #CompaniesName, submit button "Buscar"); GET /ruc/?CompaniesName=x adds the table
' #list_table with a row per taxpayer whose RUC starts with x or whose name contains x, each cell
' marked with data-label. The taxpayers are read from stubs/ruc.csv (ruc;razon_social;estado).
Namespace Stubs
    Public Class Ruc
        Implements IServicio

        Public ReadOnly Property Prefijo As String = "ruc" Implements IServicio.Prefijo

        Private ReadOnly Property Contribuyentes As List(Of String())
            Get
                Dim archivo = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ruc.csv")
                Return File.ReadAllLines(archivo, Encoding.UTF8).Skip(1).Where(Function(l) l.Trim <> "").Select(Function(l) l.Split(";"c)).ToList()
            End Get
        End Property

        Public Sub Atender(ctx As HttpListenerContext, ruta As String) Implements IServicio.Atender
            Dim buscado = Trim(ctx.Request.QueryString("CompaniesName"))
            Dim html As New StringBuilder
            html.Append("<!DOCTYPE html><html><head><meta charset=""utf-8""><title>Consulta de RUC</title>")
            html.Append("<script>function Salir() { alert('Debe iniciar sesion para continuar'); window.location = '/ruc/'; }</script></head><body>")
            html.Append("<form method=""get"" action=""/ruc/""><label for=""CompaniesName"">RUC o Razon Social</label> ")
            html.AppendFormat("<input type=""text"" id=""CompaniesName"" name=""CompaniesName"" value=""{0}""> ", WebUtility.HtmlEncode(buscado))
            html.Append("<input type=""submit"" value=""Buscar""></form>")
            If buscado <> "" Then
                html.Append("<table id=""list_table""><thead><tr><th>RUC</th><th>Razon Social</th><th>Estado</th></tr></thead><tbody>")
                For Each c In Contribuyentes.Where(Function(x) x(0).Split("-"c)(0).StartsWith(buscado.Split("-"c)(0)) OrElse
                                                              x(1).IndexOf(buscado, StringComparison.OrdinalIgnoreCase) >= 0)
                    html.AppendFormat("<tr><td data-label=""RUC"">{0}</td><td data-label=""Razon Social"">{1}</td><td data-label=""Estado"">{2}</td></tr>",
                                      WebUtility.HtmlEncode(c(0)), WebUtility.HtmlEncode(c(1)), WebUtility.HtmlEncode(c(2)))
                Next
                html.Append("</tbody></table>")
            End If
            html.Append("</body></html>")
            Http.Responder(ctx, 200, "text/html", html.ToString)
        End Sub
    End Class
End Namespace
