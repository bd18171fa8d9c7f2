Imports System.Security.Cryptography
Imports System.Text

Namespace modWebServices
    ''' <summary>
    ''' Encriptación simétrica de los secretos de API que se guardan en la base.
    ''' El valor encriptado se guarda como "ENC1:" seguido de Base64 (el vector
    ''' de inicialización y luego el criptograma).
    '''
    ''' La clave AES de 256 bits se deriva por PBKDF2 desde una frase y una sal
    ''' fijas; cada encriptación usa un vector de inicialización nuevo.
    ''' Si la frase o la sal se cambian, todo lo encriptado antes se pierde.
    ''' </summary>
    Public Class ClsSecretoApi
        ''' <summary>Prefijo que marca un valor ya encriptado guardado en la base.</summary>
        Public Const PREFIJO As String = "ENC1:"

        ''' <summary>Frase de la que se deriva la clave. Cambiarla pierde todo lo encriptado.</summary>
        Private Const FRASE As String = "<FRASE_SECRETA>"

        ''' <summary>Sal para PBKDF2, fija para que la clave no varíe entre instalaciones.</summary>
        Private Shared ReadOnly SAL As Byte() = Encoding.UTF8.GetBytes("<SAL_SECRETA>")

        ''' <summary>Clave AES de 256 bits, derivada de la frase y la sal.</summary>
        Private Shared Function Clave() As Byte()
            ' 20000 PBKDF2 iterations produce 32 bytes for AES-256. Changing the iterations, FRASE
            ' or SAL makes every stored value unreadable. The key is derived again on each call.
            Using pbkdf2 As New Rfc2898DeriveBytes(FRASE, SAL, 20000)
                Return pbkdf2.GetBytes(32)
            End Using
        End Function

        Public Shared Function EstaEncriptado(valor As String) As Boolean
            Return Not String.IsNullOrWhiteSpace(valor) AndAlso valor.StartsWith(PREFIJO)
        End Function

        Public Shared Function Encriptar(texto As String) As String
            Using algoritmo As Aes = Aes.Create()
                algoritmo.Key = Clave()
                ' A fresh random IV means the same text gives a different stored value each time.
                algoritmo.GenerateIV()
                Using encryptor As ICryptoTransform = algoritmo.CreateEncryptor()
                    Dim bytes As Byte() = Encoding.UTF8.GetBytes(texto)
                    Dim cifrado As Byte() = encryptor.TransformFinalBlock(bytes, 0, bytes.Length)
                    ' Layout is "ENC1:" plus base 64 of the 16-byte IV followed by the ciphertext.
                    ' A 51-byte secret pads to 64 bytes, giving 80 bytes and 108 base 64
                    ' characters.
                    Return PREFIJO & Convert.ToBase64String(algoritmo.IV.Concat(cifrado).ToArray())
                End Using
            End Using
        End Function

        Public Shared Function Desencriptar(valor As String) As String
            ' Anything without the prefix, including plain text, yields "".
            If Not EstaEncriptado(valor) Then Return ""
            Dim bytes As Byte() = Convert.FromBase64String(valor.Substring(PREFIJO.Length))
            Using algoritmo As Aes = Aes.Create()
                algoritmo.Key = Clave()
                ' The first 16 bytes are the IV and the rest is ciphertext. With a wrong key or
                ' corrupt data, the decryptor's exception is not caught here.
                algoritmo.IV = bytes.Take(16).ToArray()
                Using decryptor As ICryptoTransform = algoritmo.CreateDecryptor()
                    Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(bytes, 16, bytes.Length - 16))
                End Using
            End Using
        End Function
    End Class
End Namespace
