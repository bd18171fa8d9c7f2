Namespace modEntities
    ''' <summary>
    ''' The values that stand for "not set" in the entities' columns.
    ''' </summary>
    Public Class dbCOLUMNS
        Public Shared Function getDefaultValue(tipo As Type) As Object
            If tipo Is GetType(DateTime) Then Return New DateTime(1900, 1, 1)
            If tipo Is GetType(String) Then Return ""
            If tipo.IsValueType Then Return Activator.CreateInstance(tipo)
            Return Nothing
        End Function
    End Class
End Namespace
