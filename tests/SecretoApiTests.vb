Imports modWebServices

Public Class SecretoApiTests

    <Fact>
    Public Sub SecretEncryptedThenDecryptedComesBackAndPlainTextGivesEmpty()
        Dim guardado = ClsSecretoApi.Encriptar("sk-clave de la API ñ")

        Assert.True(ClsSecretoApi.EstaEncriptado(guardado))
        Assert.DoesNotContain("clave", guardado)
        ' Two encryptions of the same text differ, so equal secrets cannot be spotted by comparing
        ' stored values.
        Assert.NotEqual(guardado, ClsSecretoApi.Encriptar("sk-clave de la API ñ"))
        Assert.Equal("sk-clave de la API ñ", ClsSecretoApi.Desencriptar(guardado))

        Assert.False(ClsSecretoApi.EstaEncriptado("sk-clave de la API"))
        ' Unprefixed text decrypts to an empty string; a prefixed but malformed body throws
        ' instead.
        Assert.Equal("", ClsSecretoApi.Desencriptar("sk-clave de la API"))
        Assert.ThrowsAny(Of Exception)(Function() ClsSecretoApi.Desencriptar(ClsSecretoApi.PREFIJO & "AAAA"))
    End Sub

End Class
