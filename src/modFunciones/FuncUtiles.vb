Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace modFunciones
    ''' <summary>
    ''' General helpers of the ERP: text, numbers, dates, files, images, Base64 and the progress window.
    ''' </summary>
    Public NotInheritable Class FuncUtiles

        ''' <summary>A pair of texts: an id and its value.</summary>
        Public Class datoCadena
            Public Property id As String
            Public Property valor As String

            Public Sub New(id As String, valor As String)
                Me.id = id
                Me.valor = valor
            End Sub
        End Class

        ''' <summary>A number with its text, for lists and combo boxes.</summary>
        Public Class datoEntero
            Public Property id As Integer
            Public Property valor As String

            Public Sub New(id As Integer, valor As String)
                Me.id = id
                Me.valor = valor
            End Sub
        End Class

#Region "Text and numbers"
        ''' <summary>The value padded on the left with caracter up to largo characters; with recortar, a longer value keeps its last largo characters.</summary>
        Public Shared Function CerosAIzq(valor As Object, largo As Integer, Optional caracter As String = "0", Optional recortar As Boolean = False) As String
            Dim texto As String = CStr(valor).PadLeft(largo, CChar(caracter))
            If recortar AndAlso texto.Length > largo Then texto = texto.Substring(texto.Length - largo)
            Return texto
        End Function

        ''' <summary>The text without the characters of invalidos.</summary>
        Public Shared Function SinCaracteresInvalidos(texto As String, invalidos As String) As String
            Return New String(If(texto, "").Where(Function(c) Not invalidos.Contains(c)).ToArray)
        End Function

        ''' <summary>The text with its accents taken off and only letters, digits and spaces left.</summary>
        Public Shared Function SinCaracteresEspeciales(texto As String) As String
            Dim sb As New StringBuilder
            For Each c In If(texto, "").Normalize(NormalizationForm.FormD)
                If CharUnicodeInfo.GetUnicodeCategory(c) = UnicodeCategory.NonSpacingMark Then Continue For
                If Char.IsLetterOrDigit(c) OrElse c = " "c Then sb.Append(c)
            Next
            Return sb.ToString.Normalize(NormalizationForm.FormC)
        End Function

        ''' <summary>True when the CUIT/CUIL has 11 digits and a right check digit.</summary>
        Public Shared Function CuitValido(cuit As String) As Boolean
            Dim digitos = New String(If(cuit, "").Where(Function(c) Char.IsDigit(c)).ToArray)
            If digitos.Length <> 11 OrElse If(cuit, "").Any(Function(c) Not Char.IsDigit(c) AndAlso c <> "-"c) Then Return False
            Dim pesos = {5, 4, 3, 2, 7, 6, 5, 4, 3, 2}
            Dim suma = Enumerable.Range(0, 10).Sum(Function(i) pesos(i) * (AscW(digitos(i)) - 48))
            Dim verificador = 11 - (suma Mod 11)
            If verificador = 11 Then verificador = 0
            If verificador = 10 Then Return False
            Return verificador = AscW(digitos(10)) - 48
        End Function
#End Region

#Region "Dates"
        Public Shared Function FechaHoraDesdeInicio(fecha As DateTime) As DateTime
            Return fecha.Date
        End Function

        Public Shared Function FechaHoraHastaFin(fecha As DateTime) As DateTime
            Return fecha.Date.AddDays(1).AddSeconds(-1)
        End Function
#End Region

#Region "Files, images and Base64"
        ''' <summary>The file's name, without its folder and extension.</summary>
        Public Shared Function GetFileNameFromPath(ruta As String) As String
            Return Path.GetFileNameWithoutExtension(If(ruta, "").Replace("\", "/"))
        End Function

        ''' <summary>The file's extension, without the dot.</summary>
        Public Shared Function GetExtensionFromPath(ruta As String) As String
            Return Path.GetExtension(If(ruta, "").Replace("\", "/")).TrimStart("."c)
        End Function

        Public Shared Function Bytes2Image(bytes As Byte()) As Image
            Return Image.FromStream(New MemoryStream(bytes))
        End Function

        Public Shared Function Image2Bytes(img As Image) As Byte()
            Using ms As New MemoryStream
                img.Save(ms, If(img.RawFormat.Guid = ImageFormat.MemoryBmp.Guid, ImageFormat.Png, img.RawFormat))
                Return ms.ToArray
            End Using
        End Function

        Public Shared Function ImageToBase64String(img As Image, formato As ImageFormat) As String
            Using ms As New MemoryStream
                img.Save(ms, formato)
                Return Convert.ToBase64String(ms.ToArray)
            End Using
        End Function

        Public Shared Function BytesToBase64String(bytes As Byte()) As String
            Return Convert.ToBase64String(bytes)
        End Function

        Public Shared Function BytesFromBase64String(texto As String) As Byte()
            Return Convert.FromBase64String(texto)
        End Function
#End Region

#Region "Progress window"
        ''' <summary>Shows a small window with a running progress bar and the message; CerrarBarraDeProgreso closes it.</summary>
        Public Shared Function CargarBarraDeProgreso(Optional mensaje As String = "Procesando...") As Form
            Dim frm As New Form With {.FormBorderStyle = FormBorderStyle.FixedToolWindow, .StartPosition = FormStartPosition.CenterScreen,
                                      .Size = New Size(360, 90), .ControlBox = False, .ShowInTaskbar = False, .TopMost = True, .Text = mensaje}
            frm.Controls.Add(New ProgressBar With {.Style = ProgressBarStyle.Marquee, .Dock = DockStyle.Bottom})
            frm.Controls.Add(New Label With {.Text = mensaje, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
            frm.Show()
            Application.DoEvents()
            Return frm
        End Function

        Public Shared Sub CerrarBarraDeProgreso(frm As Form)
            If frm IsNot Nothing Then
                frm.Close()
                frm.Dispose()
            End If
        End Sub
#End Region

#Region "Text files"
        ''' <summary>
        ''' Writes the text to a file of that name in the user's desktop folder (made where it is
        ''' missing), then shows the message with the file's path; returns the path.
        ''' </summary>
        Public Shared Function CrearArchivoTxt(mensaje As String, texto As String, nombreArchivo As String) As String
            Dim carpeta = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory, Environment.SpecialFolderOption.Create)
            If String.IsNullOrEmpty(carpeta) Then carpeta = Path.GetTempPath
            Directory.CreateDirectory(carpeta)
            Dim ruta = Path.Combine(carpeta, nombreArchivo)
            File.WriteAllText(ruta, If(texto, ""), Encoding.UTF8)
            If Not String.IsNullOrEmpty(mensaje) Then MessageBox.Show(mensaje & vbCrLf & ruta)
            Return ruta
        End Function

        ''' <summary>
        ''' Writes the text (after the header, where one is given) to the file of that name in the
        ''' folder, adding the extension where the name lacks it; crearCarpeta makes a missing
        ''' folder. Shows the message with the path when mostrarMensaje is set, opens the file when
        ''' abrirArchivo is. Returns "" when the file is written, else why it is not.
        ''' </summary>
        Public Shared Function CrearArchivoTxt(mostrarMensaje As Boolean, mensaje As String, carpeta As String, texto As String, nombreArchivo As String,
                                               extension As String, codificacion As Encoding, abrirArchivo As Boolean,
                                               Optional crearCarpeta As Boolean = False, Optional encabezado As String = "") As String
            Try
                If crearCarpeta Then Directory.CreateDirectory(carpeta)
                If Not Directory.Exists(carpeta) Then Return $"No existe la carpeta {carpeta}."
                If Not String.IsNullOrEmpty(extension) AndAlso Not nombreArchivo.EndsWith(extension, StringComparison.OrdinalIgnoreCase) Then nombreArchivo &= extension
                Dim ruta = Path.Combine(carpeta, nombreArchivo.TrimStart(Path.DirectorySeparatorChar))
                File.WriteAllText(ruta, If(encabezado, "") & If(texto, ""), If(codificacion, Encoding.UTF8))
                If mostrarMensaje Then MessageBox.Show(mensaje & vbCrLf & ruta)
                If abrirArchivo Then Process.Start(ruta)
                Return ""
            Catch ex As Exception
                Return $"No se pudo crear el archivo {nombreArchivo}: {ex.Message}"
            End Try
        End Function
#End Region

#Region "Mails and file upload"
        ''' <summary>
        ''' A mail to send from the address through its SMTP account (port 0: 25). mensaje gets why
        ''' the account cannot send, where it cannot.
        ''' </summary>
        Public Shared Function CrearMail(desde As String, usuario As String, password As String, servidorSMTP As String, puerto As Integer,
                                         desdeNombre As String, enableSsl As Boolean, ByRef mensaje As String) As ClsEnvioMail
            If String.IsNullOrWhiteSpace(servidorSMTP) Then mensaje = $"La cuenta {desde} no tiene servidor SMTP."
            Return New ClsEnvioMail With {.Desde = desde, .Usuario = usuario, .Password = password, .ServidorSMTP = servidorSMTP,
                                          .Puerto = If(puerto > 0, puerto, 25), .DesdeNombre = desdeNombre, .EnableSsl = enableSsl}
        End Function

        ''' <summary>
        ''' Sends the mail to the addresses (separated by commas or semicolons), with its
        ''' attachments. Returns False where it could not be sent.
        ''' </summary>
        Public Shared Function EnviarMail(mail As ClsEnvioMail, para As String, asunto As String, cuerpo As String, esHtml As Boolean) As Boolean
            Try
                Using msj As New Net.Mail.MailMessage()
                    msj.From = New Net.Mail.MailAddress(mail.Desde, mail.DesdeNombre)
                    For Each direccion In para.Split({","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
                        msj.To.Add(direccion.Trim)
                    Next
                    msj.Subject = If(String.IsNullOrEmpty(asunto), mail.Asunto, asunto)
                    msj.Body = cuerpo
                    msj.IsBodyHtml = esHtml
                    mail.Adjuntos.ForEach(Sub(a) msj.Attachments.Add(a))
                    Using smtp As New Net.Mail.SmtpClient(mail.ServidorSMTP, mail.Puerto)
                        smtp.EnableSsl = mail.EnableSsl
                        If Not String.IsNullOrEmpty(mail.Usuario) Then smtp.Credentials = New Net.NetworkCredential(mail.Usuario, mail.Password)
                        smtp.Send(msj)
                    End Using
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>Uploads the file of the folder by SFTP to the user's folder on the host (port "": 22), replacing it.</summary>
        Public Shared Sub SubirArchivoSFTP(host As String, usuario As String, clave As String, puerto As String, carpeta As String, nombreArchivo As String)
            Using sftp As New Renci.SshNet.SftpClient(host, If(String.IsNullOrWhiteSpace(puerto), 22, CInt(puerto)), usuario, clave)
                sftp.Connect()
                Using arch = File.OpenRead(Path.Combine(carpeta, nombreArchivo))
                    sftp.UploadFile(arch, nombreArchivo, True)
                End Using
                sftp.Disconnect()
            End Using
        End Sub
#End Region
    End Class
End Namespace
