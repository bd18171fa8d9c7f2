Namespace modEntities
    ''' <summary>A person or company: client, supplier, contact.</summary>
    Public Class entidad
        Inherits ClsAdicionales
        Public Property apellido As String = ""
        Public Property nombre As String = ""

        ''' <summary>Surname and name, as the screens show them.</summary>
        Public ReadOnly Property ApeyNom As String
            Get
                Return (apellido & " " & nombre).Trim
            End Get
        End Property
    End Class
End Namespace
