Imports System.Text.RegularExpressions

' The reading of a purchase invoice that the stand-ins of the language models share (OpenAI.vb,
' ServicioIA.vb). No model can look at a picture here, so they read the text that the file
' carries: the strings of a PDF, the comment of a JPEG, the text chunks of a PNG, or the text of an
' HTML page. Then they take the invoice from that text as an Argentine invoice shows it: "Factura A",
' "0651-00061778", "CUIT 30-...", "Fecha 05/03/2024", "Vencimiento ...", one line per article
' ("codigo descripcion cantidad precio [bonificacion%] iva% subtotal", amounts as 1.234,56), and
' "Subtotal", "IVA ...", "Total".
Namespace Stubs
    Public Module LecturaFactura
        Private Const N As String = "(-?\d[\d.]*(?:,\d+)?)"
        Private ReadOnly LINEA As New Regex("^(\S+)\s+(.+?)\s+" & N & "\s+" & N & "\s+(?:" & N & "\s*%\s+)?" & N & "\s*%\s+" & N & "$")
        Private ReadOnly FECHAS As New Regex("(\d{1,2})/(\d{1,2})/(\d{4})|(\d{4})-(\d{2})-(\d{2})")

        ''' <summary>The text that the file carries.</summary>
        Public Function Texto(bytes As Byte()) As String
            Dim latin = Encoding.GetEncoding("ISO-8859-1")
            If bytes.Length > 4 AndAlso latin.GetString(bytes, 0, 4) = "%PDF" Then
                Return String.Join(vbLf, Regex.Matches(latin.GetString(bytes), "\(((?:\\.|[^\\)])*)\)\s*Tj").Cast(Of Match).
                    Select(Function(m) Regex.Replace(m.Groups(1).Value, "\\(.)", "$1")))
            End If
            Dim partes As New List(Of String)
            If bytes.Length > 3 AndAlso bytes(0) = &HFF AndAlso bytes(1) = &HD8 Then
                ' JPEG: the segments up to the image data; FE is a comment.
                Dim p = 2
                While p + 4 <= bytes.Length AndAlso bytes(p) = &HFF AndAlso bytes(p + 1) <> &HDA
                    Dim largo = bytes(p + 2) * 256 + bytes(p + 3)
                    If bytes(p + 1) = &HFE Then partes.Add(Encoding.UTF8.GetString(bytes, p + 4, largo - 2))
                    p += 2 + largo
                End While
                Return String.Join(vbLf, partes)
            End If
            If bytes.Length > 8 AndAlso bytes(0) = &H89 AndAlso bytes(1) = &H50 Then
                ' PNG: chunks of length, type, data and CRC; tEXt is "keyword", 0, text.
                Dim p = 8
                While p + 8 <= bytes.Length
                    Dim largo = (CInt(bytes(p)) << 24) Or (CInt(bytes(p + 1)) << 16) Or (CInt(bytes(p + 2)) << 8) Or bytes(p + 3)
                    If latin.GetString(bytes, p + 4, 4) = "tEXt" Then
                        Dim dato = latin.GetString(bytes, p + 8, largo)
                        partes.Add(dato.Substring(dato.IndexOf(ChrW(0)) + 1))
                    End If
                    p += 12 + largo
                End While
                Return String.Join(vbLf, partes)
            End If
            Dim html = Regex.Replace(Encoding.UTF8.GetString(bytes), "<br\s*/?>|</(tr|p|div|li|h\d)>", vbLf, RegexOptions.IgnoreCase)
            Return WebUtility.HtmlDecode(Regex.Replace(html, "<[^>]*>", " "))
        End Function

        ''' <summary>An Argentine amount: the dot groups thousands, the comma marks decimals.</summary>
        Private Function Importe(s As String) As Decimal
            Return Decimal.Parse(s.Replace(".", "").Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Function Fecha(m As Match) As String
            If m.Groups(1).Success Then Return $"{m.Groups(3).Value}-{m.Groups(2).Value.PadLeft(2, "0"c)}-{m.Groups(1).Value.PadLeft(2, "0"c)}"
            Return m.Value
        End Function

        ''' <summary>
        ''' The invoice in the text, in the fields of the schema "factura_compra" (amounts as
        ''' numbers), and the seller's CUIT (digits); Nothing where the text holds no invoice.
        ''' </summary>
        Public Function Leer(texto As String, ByRef cuit As String) As JObject
            Dim fc As New JObject From {{"nro_factura", ""}, {"tipo", ""}, {"fecha", ""}, {"vencimiento", ""},
                                        {"total_neto", 0D}, {"total_iva", 0D}, {"total", 0D}, {"lineas", New JArray}}
            cuit = ""
            For Each l In texto.Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries).Select(Function(x) Regex.Replace(x, "\s+", " ").Trim())
                Dim m = LINEA.Match(l)
                If m.Success Then
                    CType(fc("lineas"), JArray).Add(New JObject From {
                        {"codigo", m.Groups(1).Value}, {"descripcion", m.Groups(2).Value},
                        {"cantidad", Importe(m.Groups(3).Value)}, {"precio_unitario", Importe(m.Groups(4).Value)},
                        {"bonificacion", If(m.Groups(5).Success, Importe(m.Groups(5).Value), 0D)}, {"tipo_bonificacion", "PORCENTAJE"},
                        {"iva", Importe(m.Groups(6).Value)}, {"subtotal", Importe(m.Groups(7).Value)}})
                    Continue For
                End If
                Dim f = FECHAS.Match(l)
                Dim monto = Regex.Match(l, N & "$")
                If CStr(fc("tipo")) = "" AndAlso Regex.IsMatch(l, "\bFACTURA\s+[ABCEM]\b", RegexOptions.IgnoreCase) Then
                    fc("tipo") = Regex.Match(l, "\bFACTURA\s+([ABCEM])\b", RegexOptions.IgnoreCase).Groups(1).Value.ToUpper
                End If
                If CStr(fc("nro_factura")) = "" AndAlso Regex.IsMatch(l, "\b\d{4,5}\s*-\s*\d{8}\b") Then
                    Dim nro = Regex.Match(l, "\b(\d{4,5})\s*-\s*(\d{8})\b")
                    fc("nro_factura") = nro.Groups(1).Value & "-" & nro.Groups(2).Value
                End If
                If cuit = "" AndAlso Regex.IsMatch(l, "CUIT\D{0,3}\d{2}-?\d{8}-?\d", RegexOptions.IgnoreCase) Then
                    cuit = Regex.Replace(Regex.Match(l, "\d{2}-?\d{8}-?\d").Value, "\D", "")
                End If
                If f.Success AndAlso l.IndexOf("venc", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    fc("vencimiento") = Fecha(f)
                ElseIf f.Success AndAlso l.StartsWith("Fecha", StringComparison.OrdinalIgnoreCase) Then
                    fc("fecha") = Fecha(f)
                ElseIf monto.Success AndAlso Regex.IsMatch(l, "^(Subtotal|Neto gravado|Importe neto|Total neto)\b", RegexOptions.IgnoreCase) Then
                    fc("total_neto") = Importe(monto.Value)
                ElseIf monto.Success AndAlso Regex.IsMatch(l, "^IVA\b", RegexOptions.IgnoreCase) Then
                    fc("total_iva") = CDec(fc("total_iva")) + Importe(monto.Value)
                ElseIf monto.Success AndAlso Regex.IsMatch(l, "^Total\b", RegexOptions.IgnoreCase) Then
                    fc("total") = Importe(monto.Value)
                End If
            Next
            If CStr(fc("nro_factura")) = "" AndAlso Not fc("lineas").Any Then Return Nothing
            Return fc
        End Function
    End Module
End Namespace
