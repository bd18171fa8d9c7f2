' Writes the response object graph out as JSON using one shared serializer settings instance.
Imports Newtonsoft.Json

Namespace modWebServices
Public Module Serialize
    Public Function ToJson(self As mercadopago_responseJson) As String
        Return JsonConvert.SerializeObject(self, Converter.Settings)
    End Function
End Module

Friend Module Converter
    ''' <summary>
    ''' The read-side options leave $ metadata and date strings uninterpreted, and
    ''' NullValueHandling.Ignore drops null-valued properties when writing.
    ''' </summary>
    Public ReadOnly Settings As JsonSerializerSettings = New JsonSerializerSettings With {
        .MetadataPropertyHandling = MetadataPropertyHandling.Ignore,
        .DateParseHandling = DateParseHandling.None,
        .NullValueHandling = NullValueHandling.Ignore
    }
End Module
End Namespace
