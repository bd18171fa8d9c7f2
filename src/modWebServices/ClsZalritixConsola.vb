Namespace modWebServices
    ''' <summary>
    ''' The console log of the store sync, which api_zalritix writes to while ClsZalritix.vb is not
    ''' built yet. EscribirLinea and its buffers are those of ClsZalritix.vb: this file goes when
    ''' ClsZalritix.vb joins the build.
    ''' </summary>
    Partial Public Class ClsZalritix
        Protected Shared strMjeLocal As String = ""
        Protected Shared strMensajes As String

        Public Shared Sub EscribirLinea(ByVal strLinea As String)
            strMensajes &= strLinea & vbCrLf
            strMjeLocal &= strLinea & vbCrLf
            Console.WriteLine(strLinea)
        End Sub
    End Class
End Namespace
