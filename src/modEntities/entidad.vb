Namespace modEntities
    ''' <summary>A person or company that the ERP deals with: client, supplier, ...</summary>
    Public Class entidad
        ''' <summary>The tax id (CUIT/CUIL).</summary>
        Public Property cuil As String = ""
    End Class
End Namespace
