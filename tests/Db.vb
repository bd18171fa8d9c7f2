Imports modEntities
Imports MySql.Data.MySqlClient
Imports System.Configuration
Imports System.Net
Imports Newtonsoft.Json.Linq

''' <summary>The tests that use the database run one at a time, in this collection.</summary>
<CollectionDefinition("db", DisableParallelization:=True)>
Public Class DbCollection
End Class

Public Module Db
    ''' <summary>
    ''' The library takes its settings from App.config; ERP_DB and STUBS_PORT move them to another
    ''' database and to the stand-ins on another port.
    ''' </summary>
    Sub New()
        For Each p As SettingsProperty In Settings.Properties
            If TypeOf Settings(p.Name) Is String Then Settings(p.Name) = CStr(Settings(p.Name)).Replace("http://127.0.0.1:18080", Stubs)
        Next
        If Environment.GetEnvironmentVariable("ERP_DB") <> "" Then Settings("db") = Environment.GetEnvironmentVariable("ERP_DB")
    End Sub

    ''' <summary>The library's App.config settings, which a test may point elsewhere for a while.</summary>
    Public ReadOnly Property Settings As ApplicationSettingsBase = CType(GetType(ClsMain).Assembly.GetType("My.MySettings").GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)

    ''' <summary>Where the stand-ins of stubs/ answer (stubs/run.sh).</summary>
    Public ReadOnly Property Stubs As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("STUBS_PORT"), "18080")

    ''' <summary>What the web store's stand-in holds: recursos, stock, depositoProductos, mails and recibido (every request).</summary>
    Public Function Tienda() As JObject
        Using c As New WebClient With {.Encoding = Text.Encoding.UTF8}
            Return JObject.Parse(c.DownloadString(Stubs & "/store/_estado"))
        End Using
    End Function

    Public Function Recurso(nombre As String) As List(Of JObject)
        Dim r = Tienda()("recursos")(nombre)
        Return If(r Is Nothing, New List(Of JObject), r.Cast(Of JObject).ToList)
    End Function

    ''' <summary>Runs SQL on the session's connection and returns the first value.</summary>
    Public Function Valor(sql As String, ParamArray valores() As Object) As Object
        Using cmd As New MySqlCommand(sql, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            For i = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, valores(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Inserts a row and gives its id.</summary>
    Public Function Fila(sql As String, ParamArray valores() As Object) As Integer
        Return CInt(Valor(sql & "; SELECT LAST_INSERT_ID()", valores))
    End Function

    ''' <summary>Stores an extra value of a row.</summary>
    Public Sub Adic(tabla As String, id As Integer, clave As String, valor As Object)
        Db.Valor("REPLACE INTO adicional (tabla, registro_id, clave, valor) VALUES (@p0, @p1, @p2, @p3)", tabla, id, clave, CStr(valor))
    End Sub

    ''' <summary>An extra value of a row, or Nothing.</summary>
    Public Function AdicDe(tabla As String, id As Integer, clave As String) As String
        Return CStr(Valor("SELECT valor FROM adicional WHERE tabla = @p0 AND registro_id = @p1 AND clave = @p2", tabla, id, clave))
    End Function

    ''' <summary>Empties the tables and the parameters kept in memory.</summary>
    Public Sub Limpiar(ParamArray tablas() As String)
        For Each t In tablas
            Valor("DELETE FROM " & t)
        Next
        ClsEnumerados.Instancia.lstParametros = Nothing
    End Sub
End Module
