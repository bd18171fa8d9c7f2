Imports modEntities
Imports MySql.Data.MySqlClient
Imports System.Configuration

''' <summary>The tests that use the database run one at a time, in this collection.</summary>
<CollectionDefinition("db", DisableParallelization:=True)>
Public Class DbCollection
End Class

Public Module Db
    ''' <summary>
    ''' Gives the library the settings of App.config. Mono reads settings only from the entry
    ''' program's .config, and the test host has none, so they are copied over here, once.
    ''' </summary>
    Sub New()
        Dim settings = CType(GetType(ClsMain).Assembly.GetType("My.MySettings").GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        For Each grupo In {"userSettings", "applicationSettings"}
            Dim seccion = CType(ConfigurationManager.GetSection(grupo & "/My.MySettings"), ClientSettingsSection)
            If seccion Is Nothing Then Continue For
            For Each s As SettingElement In seccion.Settings
                ' The addresses of the stand-ins follow STUBS_PORT.
                settings(s.Name) = Convert.ChangeType(s.Value.ValueXml.InnerText.Replace("http://127.0.0.1:18080", Stubs), settings.Properties(s.Name).PropertyType)
            Next
        Next
        If Environment.GetEnvironmentVariable("ERP_DB") <> "" Then settings("db") = Environment.GetEnvironmentVariable("ERP_DB")
    End Sub

    ''' <summary>Where the stand-ins of stubs/ answer (stubs/run.sh).</summary>
    Public ReadOnly Property Stubs As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("STUBS_PORT"), "18080")

    ''' <summary>Runs SQL on the session's connection and returns the first value.</summary>
    Public Function Valor(sql As String, ParamArray valores() As Object) As Object
        Using cmd As New MySqlCommand(sql, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            For i = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, valores(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Empties the tables and the parameters kept in memory.</summary>
    Public Sub Limpiar(ParamArray tablas() As String)
        For Each t In tablas
            Valor("DELETE FROM " & t)
        Next
        ClsEnumerados.Instancia.lstParametros = Nothing
    End Sub
End Module
