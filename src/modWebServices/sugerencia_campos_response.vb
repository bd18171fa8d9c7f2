' Holds a field-suggestion reply and converts it to and from JSON with Newtonsoft. FromJson and
' ToJson catch every exception and return Nothing or an empty string instead, so callers must
' check for those values rather than catch errors.
Imports Newtonsoft.Json

Namespace modWebServices
Public Class sugerencia_campos_response
    Public Property campos As List(Of campo_sugerencia)
    Public Property status As Integer
    Public Property success As Boolean
    Public Property message As String

    Public Class campo_sugerencia
        Public Property nombre_campo As String
        Public Property sugerencia_campo As String

    End Class

    ''' <summary>
    ''' Blank or whitespace input returns Nothing without parsing; unknown members are ignored and
    ''' JSON nulls leave properties at their defaults, so campos can still be Nothing in a parsed
    ''' reply.
    ''' </summary>
    Public Shared Function FromJson(jsonString As String) As sugerencia_campos_response
        Try
            If String.IsNullOrWhiteSpace(jsonString) Then
                Return Nothing
            End If
            Dim settings As New JsonSerializerSettings With {
                        .MissingMemberHandling = MissingMemberHandling.Ignore,
                        .NullValueHandling = NullValueHandling.Ignore
                    }
            Return JsonConvert.DeserializeObject(Of sugerencia_campos_response)(jsonString, settings)
        Catch ex As JsonException
            ' Manejar errores específicos de JSON
            Return Nothing
        Catch ex As Exception
            ' Manejar otros errores
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' formatear True gives indented output; null properties are left out and reference loops are
    ''' skipped instead of raising an error.
    ''' </summary>
    Public Function ToJson(Optional formatear As Boolean = False) As String
        Try
            Dim formato As Formatting = If(formatear, Formatting.Indented, Formatting.None)
            Dim settings As New JsonSerializerSettings With {
                .NullValueHandling = NullValueHandling.Ignore,
                .ReferenceLoopHandling = ReferenceLoopHandling.Ignore
            }
            Return JsonConvert.SerializeObject(Me, formato, settings)
        Catch ex As JsonException
            ' Manejar errores específicos de JSON
            Return String.Empty
        Catch ex As Exception
            ' Manejar otros errores
            Return String.Empty
        End Try
    End Function
End Class
End Namespace
