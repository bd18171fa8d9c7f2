' Data shapes for a purchase invoice exchanged as JSON, plus a field-suggestion request/response
' pair. The serialized members are strings exactly as received. The JsonIgnore members hold
' screen-side state (selection, product, expense type, tax, currency) and read-only v* views that
' parse those strings to Decimal and format positive amounts as currency, with non-numeric text
' read as 0. The lazy getters for moneda, impuesto, producto and gasto_tipo create an empty object
' on first read, so they never return Nothing. A job response carries a parsed invoice in its
' result, and the suggestion response converts to and from JSON, returning Nothing or an empty
' string instead of throwing.
Imports Newtonsoft.Json
Imports modEntities

Namespace modWebServices

    Public Class fc_compra_json


        Public Property fecha As String
        Public Property nro_factura As String
        Public Property tipo As String
        Public Property total As String
        ''' <summary>
        ''' There is no initializer, so lineas stays Nothing when the JSON carries no lineas array;
        ''' callers must check before iterating.
        ''' </summary>
        Public Property lineas As List(Of ln_fc_compra)


        <JsonIgnore>
        Private Property _npFecha As Date
        ''' <summary>
        ''' Plain pass-through to _npFecha, kept out of JSON; it is independent of the string fecha
        ''' and of vFecha.
        ''' </summary>
        <JsonIgnore>
        Public Property npFecha As Date
            Get
                Return _npFecha
            End Get
            Set(value As Date)
                _npFecha = value
            End Set
        End Property

        <JsonIgnore>
        Private Property _MonedaCarga As moneda
        ''' <summary>
        ''' On first read an empty moneda is created and stored, so later reads return the same
        ''' instance and edits to it persist. Assigning Nothing only resets it until the next read.
        ''' </summary>
        <JsonIgnore>
        Public Property MonedaCarga As moneda
            Get
                If (_MonedaCarga Is Nothing) Then
                    _MonedaCarga = New moneda
                End If

                Return _MonedaCarga
            End Get
            Set(value As moneda)
                _MonedaCarga = value
            End Set
        End Property

        ''' <summary>
        ''' Converts the fecha string with CDate. When the conversion throws, it falls back to the
        ''' session's FechaHoy, so a bad or missing date silently becomes today rather than an
        ''' error.
        ''' </summary>
        <JsonIgnore>
        Public ReadOnly Property vFecha As Date
            Get
                Try
                    Return CDate(fecha)
                Catch ex As Exception
                    Return ClsVariablesSesion.Instancia.FechaHoy
                End Try
            End Get
        End Property

        ''' <summary>
        ''' One invoice line. Quantities and amounts arrive as strings, and the v* properties below
        ''' turn them into Decimal values or display text on every read, without caching.
        ''' </summary>
        Public Class ln_fc_compra

            ''' <summary>
            ''' Both con_iva strings start empty, so their Decimal views read 0 and their display
            ''' views read "" until set. Each new line, including one created by deserialization,
            ''' starts selected.
            ''' </summary>
            Public Sub New()
                importe_con_iva = ""
                subtotal_con_iva = ""
                _npSeleccionado = True
            End Sub

            Public Property cantidad As String
            Public Property codigo As String
            Public Property descripcion As String
            Public Property iva As String
            Public Property importe As String
            Public Property bonificacion As String
            Public Property tipo_bonificacion As String
            Public Property subtotal As String

            <JsonIgnore>
            Public Property producto_id As Integer

            <JsonIgnore>
            Public Property gasto_tipo_id As Integer

            <JsonIgnore>
            Public Property importe_con_iva As String

            <JsonIgnore>
            Public Property subtotal_con_iva As String

            <JsonIgnore>
            Private Property _npSeleccionado As Boolean
            <JsonIgnore>
            Public Property npSelecionado() As Boolean
                Get
                    Return _npSeleccionado
                End Get
                Set(value As Boolean)
                    _npSeleccionado = value
                End Set
            End Property

            <JsonIgnore>
            Private Property _npImpIVa As impuesto
            ''' <summary>
            ''' Same lazy pattern as MonedaCarga: the first read stores a new impuesto, so it never
            ''' returns Nothing.
            ''' </summary>
            <JsonIgnore> Public Property npImpIva As impuesto
                Get
                    If (_npImpIVa Is Nothing) Then
                        _npImpIVa = New impuesto
                    End If

                    Return _npImpIVa
                End Get
                Set(value As impuesto)
                    _npImpIVa = value
                End Set
            End Property

            <JsonIgnore>
            Private Property _npImporteIncluyeBonificacion As Boolean
            ''' <summary>
            ''' Decides how importe is read: True means importe already has the discount applied,
            ''' False means the discount is still to be taken off.
            ''' </summary>
            <JsonIgnore>
            Public Property npImporteIncluyeBonificacion() As Boolean
                Get
                    Return _npImporteIncluyeBonificacion
                End Get
                Set(value As Boolean)
                    _npImporteIncluyeBonificacion = value
                End Set
            End Property

            <JsonIgnore>
            Private Property _npEsValido As Boolean
            <JsonIgnore>
            Public Property npEsValido() As Boolean
                Get
                    Return _npEsValido
                End Get
                Set(value As Boolean)
                    _npEsValido = value
                End Set
            End Property

            <JsonIgnore>
            Private Property _npProducto As producto
            ''' <summary>
            ''' The first read stores a new producto so callers can set its fields directly.
            ''' </summary>
            <JsonIgnore>
            Public Property npProducto As producto
                Get
                    If (_npProducto Is Nothing) Then
                        _npProducto = New producto
                    End If

                    Return _npProducto
                End Get
                Set(value As producto)
                    _npProducto = value
                End Set
            End Property

            Private Property _npGastoTipo As gasto_tipo
            <JsonIgnore>
            Public Property npGastoTipo As gasto_tipo
                Get
                    If (_npGastoTipo Is Nothing) Then
                        _npGastoTipo = New gasto_tipo
                    End If

                    Return _npGastoTipo
                End Get
                Set(value As gasto_tipo)
                    _npGastoTipo = value
                End Set
            End Property

            <JsonIgnore>
            Public Property npVencimientoGasto As Date

            <JsonIgnore>
            Public Property npSucursalGastoId As Integer

            <JsonIgnore>
            Public Property strValidacionesCampos As String


            ''' <summary>
            ''' Non-numeric cantidad gives 0. Otherwise it is rounded to 2 places with the default
            ''' banker's rounding, so 2.345 becomes 2.34 and 2.355 becomes 2.36.
            ''' </summary>
            <JsonIgnore>
            Public ReadOnly Property vCantDecimal As Decimal
                Get
                    If IsNumeric(cantidad) Then
                        Return Math.Round(CDec(cantidad), 2)
                    Else
                        Return Nothing
                    End If
                End Get
            End Property

            ''' <summary>
            ''' A numeric cantidad goes through CDec and back to String, which normalizes its text.
            ''' Anything else is returned unchanged, including Nothing.
            ''' </summary>
            <JsonIgnore>
            Public ReadOnly Property vCantidad As String
                Get
                    If IsNumeric(cantidad) Then
                        Return CDec(cantidad)
                    Else
                        Return cantidad
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Decimal form of importe; non-numeric or missing text yields 0, because Nothing
            ''' converts to a Decimal zero.
            ''' </summary>
            <JsonIgnore>
            Public ReadOnly Property vImporteDec As Decimal
                Get
                    If IsNumeric(importe) Then
                        Return CDec(importe)
                    Else
                        Return Nothing
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Parses the display text from vImporteSinBonificacion. When vImporte returns "" (an
            ''' importe of zero or less), this yields 0.
            ''' </summary>
            <JsonIgnore>
            Public ReadOnly Property vImporteSinBonificacionDec As Decimal
                Get
                    If IsNumeric(vImporteSinBonificacion) Then
                        Return CDec(vImporteSinBonificacion)
                    Else
                        Return Nothing
                    End If
                End Get
            End Property

            <JsonIgnore>
            Public ReadOnly Property vBonificacionDec As Decimal
                Get
                    If IsNumeric(bonificacion) Then
                        Return CDec(bonificacion)
                    Else
                        Return Nothing
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Shows importe as currency with two decimals in the current culture; zero, negative
            ''' or non-numeric values give "" rather than a formatted zero.
            ''' </summary>
            <JsonIgnore>
            Public ReadOnly Property vImporte As String
                Get
                    Dim importeUnitarioSinIVA = vImporteDec

                    If importeUnitarioSinIVA > 0 Then
                        Return String.Format("{0:C2}", importeUnitarioSinIVA)
                    Else
                        Return ""
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Discounted unit price for display. With no discount, or when importe already
            ''' includes it, importe is shown as is. PORCENTAJE subtracts a share: 100 with 10 gives
            ''' 90. Any other tipo_bonificacion subtracts a fixed amount: 100 with 15 gives 85. A
            ''' result of zero or less shows "".
            ''' </summary>
            <JsonIgnore>
            Public ReadOnly Property vImporteConBonificacion As String
                Get
                    If vBonificacionDec = 0 Then
                        Return vImporte
                    Else
                        If npImporteIncluyeBonificacion Then
                            Return vImporte
                        Else
                            If tipo_bonificacion = "PORCENTAJE" Then
                                Dim importeUnitarioSinIVA2 = vImporteDec - (vImporteDec * (vBonificacionDec / 100))

                                If importeUnitarioSinIVA2 > 0 Then
                                    Return String.Format("{0:C2}", importeUnitarioSinIVA2)
                                Else
                                    Return ""
                                End If
                            Else
                                Dim importeUnitarioSinIVA2 = vImporteDec - vBonificacionDec

                                If importeUnitarioSinIVA2 > 0 Then
                                    Return String.Format("{0:C2}", importeUnitarioSinIVA2)
                                Else
                                    Return ""
                                End If
                            End If
                        End If
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Pre-discount unit price for display. Unlike its neighbours it has no JsonIgnore, so
            ''' Json.NET writes it out whenever a line is serialized.
            ''' </summary>
            Public ReadOnly Property vImporteSinBonificacion As String
                Get
                    ' With no discount, or when importe does not include it, importe already is
                    ' the pre-discount price.
                    If vBonificacionDec = 0 Then
                        Return vImporte
                    Else
                        If npImporteIncluyeBonificacion Then
                            ' Rebuilds the pre-discount price from an importe that already has the
                            ' discount applied, always reading bonificacion as a percentage.
                            ' Example: 90 with bonificacion 10 gives 90 / 0.9 = 100. A
                            ' bonificacion of 100 cannot be reversed, so importe is shown.
                            If vBonificacionDec = 100 Then
                                Return vImporte
                            End If
                            Dim vImporteSinIva2 = vImporteDec / (1 - (vBonificacionDec / 100))
                            Return String.Format("{0:C2}", vImporteSinIva2)
                        Else
                            Return vImporte
                        End If
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Display form of importe_con_iva, following the same rule as vImporte: only positive
            ''' values are formatted.
            ''' </summary>
            <JsonIgnore>
            Public ReadOnly Property vImporteConIVA As String
                Get
                    Dim importeUnitarioConIva = vImporteConIvaDec


                    If importeUnitarioConIva > 0 Then
                        Return String.Format("{0:C2}", importeUnitarioConIva)
                    Else
                        Return ""
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Decimal form of importe_con_iva. It reads 0 while the string is still the "" set in
            ''' the constructor.
            ''' </summary>
            <JsonIgnore>
            Public ReadOnly Property vImporteConIvaDec As Decimal
                Get
                    If IsNumeric(importe_con_iva) Then
                        Return CDec(importe_con_iva)
                    Else
                        Return Nothing
                    End If
                End Get
            End Property

            ''' <summary>
            ''' The Decimal is used directly as the If condition, which is True for any non-zero
            ''' value. A negative subtotal is therefore formatted here, while the other display
            ''' properties show "" for it.
            ''' </summary>
            <JsonIgnore>
            Public ReadOnly Property vSubtotal As String
                Get
                    Dim vSubtotalV = vSubtotalDec

                    If vSubtotalV Then
                        Return String.Format("{0:C2}", vSubtotalV)
                    Else
                        Return ""
                    End If
                End Get
            End Property

            <JsonIgnore>
            Public ReadOnly Property vSubtotalDec As Decimal
                Get
                    If IsNumeric(subtotal) Then
                        Return CDec(subtotal)
                    Else
                        Return Nothing
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Decimal form of subtotal_con_iva; the constructor's "" reads as 0.
            ''' </summary>
            <JsonIgnore>
            Public ReadOnly Property vSubtotalConIvaDec As Decimal
                Get
                    If IsNumeric(subtotal_con_iva) Then
                        Return CDec(subtotal_con_iva)
                    Else
                        Return Nothing
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Display form of subtotal_con_iva; only positive values are formatted, and anything
            ''' else shows "".
            ''' </summary>
            <JsonIgnore>
            Public ReadOnly Property vSubtotalConIVA As String
                Get
                    Dim importeUnitarioConIva = vSubtotalConIvaDec

                    If importeUnitarioConIva > 0 Then
                        Return String.Format("{0:C2}", importeUnitarioConIva)
                    Else
                        Return ""
                    End If
                End Get
            End Property

        End Class


    End Class

    ''' <summary>
    ''' Status envelope for an invoice job. When present, result holds the invoice as
    ''' fc_compra_json, and the dates stay as raw strings.
    ''' </summary>
    Public Class job_fc_compra_response

        Public Property job_id As String
        Public Property status As String
        Public Property message As String
        Public Property result As fc_compra_json
        Public Property created_at As String
        Public Property updated_at As String
        Public Property auto_deleted As Boolean


    End Class

    ''' <summary>
    ''' One field sent for suggestion: its name, current value and a description.
    ''' </summary>
    Public Class sugerencia_campos_request

        Public Property nombre_campo As String
        Public Property valor_campo As String
        Public Property descripcion_campo As String
    End Class


    ''' <summary>
    ''' Answer to a suggestion request. Each campo_sugerencia pairs a field name with the suggested
    ''' value, and status, success and message report the outcome.
    ''' </summary>
    Public Class sugerencia_campos_response

        Public Property campos As List(Of campo_sugerencia)
        Public Property status As Integer
        Public Property success As Boolean
        Public Property message As String

        Public Class campo_sugerencia
            Public Property nombre_campo As String
            Public Property sugerencia_campo As String

        End Class

        ''' <summary>
        ''' Returns Nothing for blank input, malformed JSON or any other failure, so a Nothing
        ''' result does not say which of these happened.
        ''' </summary>
        Public Overloads Shared Function FromJson(ByVal jsonString As String) As sugerencia_campos_response
            Try
                If String.IsNullOrWhiteSpace(jsonString) Then
                    Return Nothing
                End If
                Dim settings = New JsonSerializerSettings()
                ' Extra JSON properties with no matching member are skipped instead of failing.
                settings.MissingMemberHandling = MissingMemberHandling.Ignore
                ' JSON nulls are not assigned, so those members keep their defaults; campos stays
                ' Nothing if it is null or absent.
                settings.NullValueHandling = NullValueHandling.Ignore

                Return JsonConvert.DeserializeObject(Of sugerencia_campos_response)(jsonString, settings)

            Catch ex As JsonException

                Return Nothing
                ' Handle JSON exception when invalid json string
            Catch ex As Exception
                ' Handle other exception

                Return Nothing
            End Try

        End Function


        ''' <summary>
        ''' Serializes this response. Passing formatear as True produces indented output, and any
        ''' failure returns String.Empty instead of throwing.
        ''' </summary>
        Public Overloads Function ToJson(Optional ByVal formatear As Boolean = False) As String
            Try
                Dim formatOption = If(formatear, Formatting.Indented, Formatting.None)
                ' Members that are Nothing are left out of the output, and a reference back to an
                ' object already being written is skipped rather than raising a loop error.
                Dim jsonSettings = New JsonSerializerSettings With {
                    .NullValueHandling = NullValueHandling.Ignore,
                    .ReferenceLoopHandling = ReferenceLoopHandling.Ignore
                }
                Return JsonConvert.SerializeObject(Me, formatOption, jsonSettings)
            Catch ex As JsonException
                Return String.Empty
                ' Handle JSON exception when invalid json string
            Catch ex As Exception
                Return String.Empty
                ' Handle other exception
            End Try

        End Function


    End Class

End Namespace
