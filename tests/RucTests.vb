Imports modWebServices

''' <summary>
''' Mono's WebBrowser has no engine on this system (it never navigates), so ClsRUC's lookup can't
''' run here; this checks how a row of the page's table fills the name boxes.
''' </summary>
Public Class RucTests

    <Fact>
    Public Sub BusinessNameSplitsIntoSurnameAndName()
        Dim persona As New ClsRUC.datos_persona With {.ruc = "1234567-8", .razon_social = "PEREZ GOMEZ, JUAN CARLOS"}
        Assert.Equal("PEREZ GOMEZ", persona.vApellido)
        Assert.Equal("JUAN CARLOS", persona.vNombre)

        Dim empresa As New ClsRUC.datos_persona With {.ruc = "80012345-6", .razon_social = "COMERCIAL DEL ESTE S.A."}
        Assert.Equal("COMERCIAL DEL ESTE S.A.", empresa.vApellido)
        Assert.Equal("", empresa.vNombre)
    End Sub

End Class
