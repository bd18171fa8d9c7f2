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
#End Region
    End Class
End Namespace
