Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp
Imports modEntities

Namespace modWebServices
    ''' <summary>
    ''' Lectura de facturas de compra con la API de OpenAI: en vez de cargar
    ''' la factura a mano, le mandamos el archivo (html, pdf o imagen) y la IA
    ''' nos devuelve sus datos estructurados.
    ''' </summary>
    Public Class api_openai

        Public Shared ReadOnly URL_API As String = My.Settings.modWebServices_api_openai_URL_API

        ''' <summary>Clave de la API de OpenAI, guardada encriptada en el parámetro "OPENAI API KEY".</summary>
        Public Shared ReadOnly Property vApiKey As String
            Get
                ' The parameter defaults to "", and Desencriptar turns any unprefixed value into
                ' "".
                Return ClsSecretoApi.Desencriptar(parametro.GetValor("OPENAI API KEY", "", "Clave de la API de OpenAI, encriptada (ENC1:...). Se usa para importar facturas de compra con IA.", ClsEnumerados.Acceso.ADMIN, "API IA"))
            End Get
        End Property

        ''' <summary>
        ''' Modelo de OpenAI para la lectura de facturas de compra.
        ''' </summary>
        Public Shared ReadOnly Property vModeloFacturaCompra As String
            Get
                Return parametro.GetValor("OPENAI MODELO FACTURA COMPRA", "gpt-5.5", "Modelo de OpenAI que se usa para leer las facturas de compra.", ClsEnumerados.Acceso.ADMIN, "API IA")
            End Get
        End Property

        Public Shared ReadOnly Property EstaConfigurado As Boolean
            Get
                ' This decrypts on every read, with a 20000-iteration key derivation. A plain-text
                ' value counts as not configured, and so does one that does not decrypt.
                Try
                    Return Not String.IsNullOrWhiteSpace(vApiKey)
                Catch
                    Return False
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Pide a OpenAI que lea una factura de compra y devuelva sus datos,
        ''' validados contra un esquema JSON, en la misma estructura de dtos
        ''' que usa el módulo de facturas de compra.
        ''' </summary>
        ''' <param name="lstArchivosBase64">Archivos de la factura (html, pdf o imagen), en base 64.</param>
        ''' <param name="Proveedor">Proveedor al que se le compra, sólo por contexto para la IA.</param>
        ''' <param name="strTiposIva">Alícuotas de IVA que el sistema acepta, separadas por coma.</param>
        ''' <param name="strTiposFc">Tipos de comprobante (letras) que el sistema acepta, separados por coma.</param>
        ''' <param name="strError">Mensaje de error en caso de fallo de comunicación, de API o de respuesta mal formada.</param>
        ''' <param name="strAdvertencia">Descuadres detectados entre las líneas de la factura y el total neto: pueden ser la falta (o sobra) de una línea, o defectos de lectura de la IA.</param>
        ''' <param name="apiKey">Clave de OpenAI. Si se omite, se usa la del parámetro.</param>
        ''' <param name="modelo">Modelo a usar. Si se omite, el del parámetro.</param>
        Public Shared Function ExtraerFacturaCompra(
            lstArchivosBase64 As List(Of String),
            Proveedor As modEntities.proveedor,
            strTiposIva As String,
            strTiposFc As String,
            Optional ByRef strError As String = "",
            Optional ByRef strAdvertencia As String = "",
            Optional apiKey As String = Nothing,
            Optional modelo As String = Nothing) As fc_compra_json

            ' Both ByRef messages are cleared first so a reused variable never carries an old
            ' message. On failure the function returns Nothing with strError set.
            strError = ""
            strAdvertencia = ""

            Try
                ' Only Nothing falls back to the parameter. Passing "" skips the parameter and
                ' ends at the missing-key error.
                If apiKey Is Nothing Then apiKey = vApiKey
                If modelo Is Nothing Then modelo = vModeloFacturaCompra
                ' Desencriptar returns "" for any value without the ENC1: prefix. A key stored in
                ' plain text is therefore reported as not configured.
                If String.IsNullOrWhiteSpace(apiKey) Then
                    strError = "No está configurada la clave de OpenAI (parámetro OPENAI API KEY, encriptado)."
                    Return Nothing
                End If

                Dim cuerpo As New JArray
                ' Proveedor and its Entidad must not be Nothing. Otherwise the exception is caught
                ' below and returned in strError.
                cuerpo.Add(New JObject From {
                    {"type", "text"},
                    {"text", String.Format("Proveedor de la factura: {0} (CUIT {1}). Extraé los datos de la factura adjunta.", Proveedor.razon_social, Proveedor.Entidad.cuil)}
                })

                Dim nro As Integer = 0
                ' Numbering starts at 1 so each PDF gets a distinct file name. An empty list sends
                ' only the supplier text.
                For Each archivo In lstArchivosBase64
                    nro += 1
                    cuerpo.Add(ParteArchivo(archivo, nro))
                Next

                Dim body As New JObject From {
                    {"model", modelo},
                    {"messages", New JArray From {
                        New JObject From {
                            {"role", "system"},
                            {"content", Prompt(strTiposIva, strTiposFc)}
                        },
                        New JObject From {
                            {"role", "user"},
                            {"content", cuerpo}
                        }
                    }},
                    {"response_format", New JObject From {
                        {"type", "json_schema"},
                        {"json_schema", New JObject From {
                            {"name", "factura_compra"},
                            {"strict", True},
                            {"schema", Esquema()}
                        }}
                    }}
                }

                ' Por las dudas, TLS 1.2 cuando la versión del framework no lo asume
                Net.ServicePointManager.SecurityProtocol = Net.ServicePointManager.SecurityProtocol Or Net.SecurityProtocolType.Tls12

                ' The timeout is in milliseconds: 300000 is five minutes for the whole request.
                Dim rClient As New RestClient(URL_API) With {.Timeout = 300000}
                Dim rRequest As New RestRequest("chat/completions", Method.POST)
                rRequest.AddHeader("Authorization", String.Format("Bearer {0}", apiKey))
                rRequest.AddParameter("application/json", body.ToString(Formatting.None), ParameterType.RequestBody)
                Dim response As IRestResponse = rClient.Execute(rRequest)

                ' Transport failures also arrive here without an OK status. MensajeError tells
                ' them apart from API errors.
                If response.StatusCode <> Net.HttpStatusCode.OK Then
                    strError = MensajeError(response)
                    Return Nothing
                End If

                ' Only the first choice is read. With structured output, the invoice JSON arrives
                ' as a string in content and is parsed again at the return.
                Dim mensaje = JObject.Parse(response.Content)("choices")(0)("message")
                ' A normal response has "refusal" present but null, so both checks are needed
                ' before treating it as a refusal.
                If mensaje("refusal") IsNot Nothing AndAlso mensaje("refusal").Type <> JTokenType.Null Then
                    strError = String.Format("OpenAI no procesó el archivo: {0}", mensaje("refusal"))
                    Return Nothing
                End If

                Return Convertir(JObject.Parse(mensaje("content").ToString()), strAdvertencia)
            Catch ex As Exception
                strError = String.Format("Error al leer la factura con OpenAI: {0}", ex.Message)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Arma la parte del mensaje con un archivo de la factura: el pdf va
        ''' como archivo y las imágenes como imagen.
        ''' Si no se reconoce el formato, va como texto (el html).
        ''' </summary>
        Private Shared Function ParteArchivo(b64 As String, nro As Integer) As JObject
            ' Invalid base 64 throws here, and ExtraerFacturaCompra turns that into strError.
            Dim bytes As Byte() = Convert.FromBase64String(b64)

            ' PDF files start with "%PDF". Files of four bytes or fewer never match.
            If bytes.Length > 4 AndAlso System.Text.Encoding.ASCII.GetString(bytes, 0, 4) = "%PDF" Then
                Return New JObject From {
                    {"type", "file"},
                    {"file", New JObject From {
                        {"filename", String.Format("factura{0}.pdf", nro)},
                        {"file_data", String.Format("data:application/pdf;base64,{0}", b64)}
                    }}
                }
            End If

            Dim mime As String = Nothing
            ' PNG starts with 0x89 'P' and JPEG with 0xFF 0xD8. Only the first two bytes are
            ' compared.
            If bytes.Length > 4 AndAlso bytes(0) = &H89 AndAlso bytes(1) = &H50 Then mime = "image/png"
            If bytes.Length > 3 AndAlso bytes(0) = &HFF AndAlso bytes(1) = &HD8 Then mime = "image/jpeg"

            If mime IsNot Nothing Then
                Return New JObject From {
                    {"type", "image_url"},
                    {"image_url", New JObject From {
                        {"url", String.Format("data:{0};base64,{1}", mime, b64)},
                        {"detail", "high"}
                    }}
                }
            End If

            ' Any other content, including other image formats, is decoded as UTF-8 text and sent
            ' as HTML.
            Return New JObject From {
                {"type", "text"},
                {"text", String.Format("Contenido HTML de la factura:{0}{1}", vbLf, System.Text.Encoding.UTF8.GetString(bytes))}
            }
        End Function

        ''' <summary>
        ''' Field names and rules here must match Esquema and Convertir. Rule 5 defines the
        ''' bonificacion meaning that Convertir's expected amount relies on.
        ''' </summary>
        Private Shared Function Prompt(strTiposIva As String, strTiposFc As String) As String
            Return String.Join(vbLf, {
                "Sos un asistente que lee facturas de compra argentinas y devuelve sus datos exactos. La empresa que compra es el cliente; los datos que importan son los del comprobante y sus líneas.",
                "Reglas:",
                "1. Incluí TODAS las líneas de artículos de TODAS las páginas, en el orden en que aparecen. No juntes líneas repetidas ni omitas ninguna. Si una línea queda cortada entre dos páginas, es una sola línea.",
                "2. Los importes van como números JSON con punto decimal. En las facturas argentinas el punto separa miles y la coma los decimales: '1.234.567,89' es 1234567.89. Revisá que la magnitud sea la correcta.",
                "3. precio_unitario: el precio unitario tal como figura en la línea, sin IVA si la factura discrimina IVA.",
                "4. subtotal: el importe total de la línea tal como figura (neto, sin IVA).",
                "5. bonificacion: sólo si el precio unitario es ANTES del descuento, es decir si cantidad x precio_unitario es mayor que el subtotal. En ese caso poné el porcentaje con tipo_bonificacion PORCENTAJE, o el importe total descontado de la línea con tipo_bonificacion IMPORTE. Si cantidad x precio_unitario ya da el subtotal (el precio ya viene con el descuento aplicado, aunque la factura muestre una columna de descuento), poné bonificacion 0 y tipo_bonificacion PORCENTAJE.",
                String.Format("6. iva: la alícuota de IVA de la línea en porcentaje. Tiene que ser una de estas: {0}. Si la línea no la muestra, usá la que corresponda al IVA total de la factura.", strTiposIva),
                String.Format("7. tipo: la letra del comprobante, una de estas: {0}.", strTiposFc),
                "8. nro_factura: punto de venta y número separados por guion, sin la letra (ej. 0651-00061778).",
                "9. fecha y vencimiento en formato yyyy-MM-dd. Si no figura el vencimiento, dejalo vacío.",
                "10. total_neto: el total sin IVA ni percepciones; total_iva: el IVA total; total: el total final de la factura.",
                "11. codigo: el código de artículo del proveedor; vacío si no tiene. descripcion: el texto completo del artículo.",
                "No inventes datos: si algo no figura, dejalo vacío o en 0."
            })
        End Function

        ''' <summary>
        ''' In strict mode every property must be listed in required, and additionalProperties must
        ''' be false at each object level. Each call of numero or texto builds a new object.
        ''' </summary>
        Private Shared Function Esquema() As JObject
            Dim numero = Function() New JObject From {{"type", "number"}}
            Dim texto = Function() New JObject From {{"type", "string"}}

            Return New JObject From {
                {"type", "object"},
                {"properties", New JObject From {
                    {"nro_factura", texto()},
                    {"tipo", texto()},
                    {"fecha", texto()},
                    {"vencimiento", texto()},
                    {"total_neto", numero()},
                    {"total_iva", numero()},
                    {"total", numero()},
                    {"lineas", New JObject From {
                        {"type", "array"},
                        {"items", New JObject From {
                            {"type", "object"},
                            {"properties", New JObject From {
                                {"codigo", texto()},
                                {"descripcion", texto()},
                                {"cantidad", numero()},
                                {"precio_unitario", numero()},
                                {"bonificacion", numero()},
                                {"tipo_bonificacion", New JObject From {
                                    {"type", "string"},
                                    {"enum", New JArray From {"PORCENTAJE", "IMPORTE"}}
                                }},
                                {"iva", numero()},
                                {"subtotal", numero()}
                            }},
                            {"required", New JArray From {"codigo", "descripcion", "cantidad", "precio_unitario", "bonificacion", "tipo_bonificacion", "iva", "subtotal"}},
                            {"additionalProperties", False}
                        }}
                    }}
                }},
                {"required", New JArray From {"nro_factura", "tipo", "fecha", "vencimiento", "total_neto", "total_iva", "total", "lineas"}},
                {"additionalProperties", False}
            }
        End Function

        ''' <summary>
        ''' Pasa el JSON que devuelve OpenAI a los dtos de la pantalla de
        ''' facturas de compra. Los números van como string en la cultura
        ''' actual.
        ''' </summary>
        Public Shared Function Convertir(j As JObject, Optional ByRef strAdvertencia As String = "") As fc_compra_json
            ' Numbers are written in the current culture, so 1234.5 becomes "1234,5" under an
            ' Argentine culture. The screen has to parse them with the same culture.
            Dim ci = Globalization.CultureInfo.CurrentCulture

            Dim resultado As New fc_compra_json() With {
                .nro_factura = j.Value(Of String)("nro_factura"),
                .tipo = j.Value(Of String)("tipo"),
                .fecha = j.Value(Of String)("fecha"),
                .vencimiento = j.Value(Of String)("vencimiento")
            }

            ' resultado.total receives total_neto, the same value the line sum is checked against.
            Dim total = j.Value(Of Decimal)("total_neto")
            resultado.total = total.ToString(ci)
            resultado.lineas = New List(Of fc_compra_json.ln_fc_compra)

            ' Coherencia: la suma de las líneas debe dar el total neto.
            ' Un descuadre puede ser una línea que falta o que sobra
            ' (paginado), o una línea mal leída por la IA. No se bloquea:
            ' se avisa.
            Dim sumaLineas As Decimal = 0
            Dim advertencias As New List(Of String)

            ' The strict schema makes every line field required, so these reads never find a
            ' missing key.
            For Each l In j("lineas")
                Dim cantidad = l.Value(Of Decimal)("cantidad")
                Dim precio = l.Value(Of Decimal)("precio_unitario")
                Dim bonificacion = l.Value(Of Decimal)("bonificacion")
                Dim subtotal = l.Value(Of Decimal)("subtotal")
                Dim tipoBonificacion = l.Value(Of String)("tipo_bonificacion")

                ' Precio ya con el descuento aplicado (la factura muestra
                ' igual una columna de descuento): el descuento queda adentro
                ' del precio y no se carga.
                If bonificacion <> 0 AndAlso Math.Abs(cantidad * precio - subtotal) <= Tolerancia(cantidad) Then
                    bonificacion = 0
                    tipoBonificacion = "PORCENTAJE"
                End If

                ' Precio con diferencia de redondeo: el precio neto sale de
                ' subtotal / cantidad (el subtotal siempre es sin IVA).
                If bonificacion = 0 AndAlso cantidad <> 0 AndAlso cantidad * precio <> subtotal AndAlso Math.Abs(cantidad * precio - subtotal) <= Tolerancia(cantidad) Then
                    ' Example: cantidad 3, precio 33.33, subtotal 100. The difference of 0.01 is
                    ' within 0.05, so the price becomes 33.3333. After rounding to 4 decimals,
                    ' cantidad x precio can still differ slightly from the subtotal.
                    precio = Math.Round(subtotal / cantidad, 4, MidpointRounding.AwayFromZero)
                End If

                resultado.lineas.Add(New fc_compra_json.ln_fc_compra() With {
                    .codigo = l.Value(Of String)("codigo"),
                    .descripcion = l.Value(Of String)("descripcion"),
                    .cantidad = cantidad.ToString(ci),
                    .importe = precio.ToString(ci),
                    .bonificacion = bonificacion.ToString(ci),
                    .tipo_bonificacion = tipoBonificacion,
                    .iva = l.Value(Of Decimal)("iva").ToString(ci),
                    .subtotal = subtotal.ToString(ci)
                })
                sumaLineas += subtotal

                ' Expected line amount from the possibly adjusted price. With cantidad 10 and
                ' precio 100: bonificacion 5 PORCENTAJE gives 1000 - 50 = 950, while bonificacion
                ' 5 IMPORTE gives 1000 - 5 = 995. This only holds if bonificacion follows rule 5
                ' of Prompt.
                Dim esperado As Decimal = cantidad * precio - If(tipoBonificacion = "IMPORTE", bonificacion, cantidad * precio * bonificacion / 100)
                If Math.Abs(esperado - subtotal) > Tolerancia(cantidad) Then
                    advertencias.Add(String.Format("Línea {0} {1}: cantidad x precio - bonificación da {2:N2} y el subtotal de la factura es {3:N2}.",
                                l.Value(Of String)("codigo"), l.Value(Of String)("descripcion"), esperado, subtotal))
                End If
            Next

            ' The total check uses a fixed tolerance of 1, however many lines there are. It is
            ' skipped when total_neto is 0, which Prompt asks for when the total is not shown.
            ' This warning goes first in the list.
            If total <> 0 AndAlso Math.Abs(sumaLineas - total) > 1 Then
                advertencias.Insert(0, String.Format("La suma de las líneas ({0:N2}) no coincide con el total neto de la factura ({1:N2}): puede faltar o sobrar alguna línea.", sumaLineas, total))
            End If
            strAdvertencia = String.Join(vbCrLf, advertencias)

            Return resultado
        End Function

        ''' <summary>Tolerancia por redondeo de facturas simplificadas.</summary>
        Private Shared Function Tolerancia(cant As Decimal) As Decimal
            ' There is a floor of 0.05, plus 0.006 per unit of quantity. A quantity of 20 allows
            ' 0.12, and a quantity of 5 stays at 0.05. Abs lets negative quantities use the same
            ' tolerance.
            Return Math.Max(0.05D, Math.Abs(cant) * 0.006D)
        End Function

        ''' <summary>
        ''' The API's own error message is tried first. Non-JSON content, such as an empty body
        ''' after a connection failure, throws and is ignored so the next checks run.
        ''' </summary>
        Private Shared Function MensajeError(response As IRestResponse) As String
            Try
                Dim err = JObject.Parse(response.Content)("error")
                If err IsNot Nothing Then
                    Return String.Format("OpenAI respondió {0}: {1}", CInt(response.StatusCode), err("message"))
                End If
            Catch
            End Try

            If response.ErrorException IsNot Nothing Then
                Return String.Format("No se pudo conectar con OpenAI: {0}", response.ErrorException.Message)
            End If
            Return String.Format("OpenAI respondió {0}: {1}", CInt(response.StatusCode), response.Content)
        End Function

    End Class
End Namespace
