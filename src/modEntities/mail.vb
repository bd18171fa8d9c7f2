Namespace modEntities
    ''' <summary>A mail address of a person (entidad), kept as its two halves.</summary>
    Public Class mail
        Public Property id As Integer
        Public Property entidad_id As Integer
        Public Property direccion As String = ""
        Public Property dominio As String = ""

        ''' <summary>The whole address, or "" where it has none.</summary>
        Public ReadOnly Property v_email As String
            Get
                If direccion = "" Then Return ""
                Return direccion & "@" & dominio
            End Get
        End Property
    End Class
End Namespace
