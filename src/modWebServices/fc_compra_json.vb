' Models a purchase invoice as exchanged in JSON. Header fields and line items are kept as strings
' exactly as received, while JsonIgnore-marked properties hold data the application attaches
' (date, currency, product, expense type, tax, selection and validation flags) that is never
' serialized. The nested line class converts its string amounts to decimals through IsNumeric
' checks, falling back to zero, and then to currency or percentage text for display, mostly
' returning an empty string when the amount is not positive. Discount handling turns on
' npImporteIncluyeBonificacion, which says whether the amount already has the discount taken off.
' Lazy getters create empty moneda, impuesto, producto and gasto_tipo objects on each read that
' finds Nothing, so callers never get Nothing from them.
Imports Newtonsoft.Json
Imports modEntities

Namespace modWebServices
Public Class fc_compra_json
    Public Property fecha As String
    Public Property nro_factura As String
    Public Property tipo As String
    Public Property total As String
    Public Property vencimiento As String
    ''' <summary>
    ''' Stays Nothing when the JSON has no lineas member, so callers must check before iterating.
    ''' </summary>
    Public Property lineas As List(Of ln_fc_compra)
    <JsonIgnore>
    Private Property _npFecha As Date
    <JsonIgnore>
    Public Property npFecha As Date
        Get
            Return Me._npFecha

        End Get
        Set(value As Date)
            Me._npFecha = value
        End Set
    End Property
    <JsonIgnore>
    Private Property _MonedaCarga As moneda
    <JsonIgnore>
    Public Property MonedaCarga As moneda
        Get
            ' Created on first read, and again after a setter stores Nothing, so the getter never
            ' returns Nothing.
            If IsNothing(Me._MonedaCarga) Then
                Me._MonedaCarga = New moneda
            End If
            Return Me._MonedaCarga
        End Get
        Set(value As moneda)
            Me._MonedaCarga = value
        End Set
    End Property
    <JsonIgnore>
    Public ReadOnly Property vFecha() As Date
        Get
            Dim oValor As Date
            Try
                ' Implicit String to Date conversion under the current culture; unparsable text
                ' throws, and the catch falls back to the session's current date instead of
                ' failing.
                oValor = Me.fecha
            Catch ex As Exception
                oValor = ClsVariablesSesion.Instancia.FechaHoy
            End Try
            Return oValor
        End Get
    End Property
    ''' <summary>
    ''' One invoice line; the string fields come from JSON, and the rest is filled in by the
    ''' application while lines are matched and validated.
    ''' </summary>
    Public Class ln_fc_compra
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
        Public Property importe_con_iva As String = ""
        <JsonIgnore>
        Public Property subtotal_con_iva As String = ""
        <JsonIgnore>
        Private Property _npSeleccionado As Boolean = True
        <JsonIgnore>
        Public Property npSelecionado As Boolean
            Get
                Return Me._npSeleccionado
            End Get
            Set(value As Boolean)
                Me._npSeleccionado = value
            End Set
        End Property
        <JsonIgnore>
        Private Property _npImpIVa As impuesto
        <JsonIgnore>
        Public Property npImpIva As impuesto
            Get
                If IsNothing(Me._npImpIVa) Then
                    Me._npImpIVa = New impuesto
                End If
                Return Me._npImpIVa
            End Get
            Set(value As impuesto)
                Me._npImpIVa = value
            End Set
        End Property
        <JsonIgnore>
        Private Property _npImporteIncluyeBonificacion As Boolean
        <JsonIgnore>
        Public Property npImporteIncluyeBonificacion As Boolean
            Get
                Return Me._npImporteIncluyeBonificacion
            End Get
            Set(value As Boolean)
                Me._npImporteIncluyeBonificacion = value
            End Set
        End Property
        <JsonIgnore>
        Private Property _npEsValido As Boolean
        <JsonIgnore>
        Public Property npEsValido As Boolean
            Get
                Return Me._npEsValido
            End Get
            Set(value As Boolean)
                Me._npEsValido = value
            End Set
        End Property
        <JsonIgnore>
        Private Property _npProducto As producto
        <JsonIgnore>
        Public Property npProducto As producto
            Get
                ' Same lazy creation as npImpIva: a read that finds Nothing installs a new empty
                ' producto.
                If IsNothing(Me._npProducto) Then Me._npProducto = New producto
                Return Me._npProducto
            End Get
            Set(value As producto)
                Me._npProducto = value
            End Set
        End Property
        Private Property _npGastoTipo As gasto_tipo
        <JsonIgnore>
        Public Property npGastoTipo As gasto_tipo
            Get
                If IsNothing(Me._npGastoTipo) Then
                    Me._npGastoTipo = New gasto_tipo
                End If
                Return Me._npGastoTipo
            End Get
            Set(value As gasto_tipo)
                Me._npGastoTipo = value
            End Set
        End Property
        <JsonIgnore>
        Public Property npVencimientoGasto As Date
        <JsonIgnore>
        Public Property npSucursalGastoId As Integer
        <JsonIgnore>
        Public Property strValidacionesCampos As String
        <JsonIgnore>
        Public ReadOnly Property vCantDecimal As Decimal
            Get
                Dim CantidadDecimal As Decimal
                If IsNumeric(Me.cantidad) Then
                    ' IsNumeric and CDec both use the current culture; Math.Round defaults to
                    ' half-to-even, so 2.345 becomes 2.34, and non-numeric text gives 0.
                    CantidadDecimal = Math.Round(CDec(Me.cantidad), 2)
                Else
                    CantidadDecimal = 0
                End If
                Return CantidadDecimal
            End Get
        End Property
        <JsonIgnore>
        Public ReadOnly Property vCantidad As String
            Get
                If IsNumeric(Me.cantidad) Then
                    ' Numeric text goes through Decimal and back to String, normalising it, while
                    ' non-numeric text is returned unchanged so the raw value stays visible.
                    Return CDec(Me.cantidad)
                Else
                    Return Me.cantidad
                End If
            End Get
        End Property
        <JsonIgnore>
        Public ReadOnly Property vImporteDec() As Decimal
            Get
                If IsNumeric(Me.importe) Then
                    ' Implicit String to Decimal conversion, reached only after IsNumeric accepts
                    ' the text.
                    Return Me.importe
                Else
                    Return 0
                End If
            End Get
        End Property
        <JsonIgnore>
        Public ReadOnly Property vImporteSinBonificacionDec() As Decimal
            Get
                ' Grosses a discounted amount back up, e.g. importe 90 with bonificacion 10 gives
                ' 90 / (1 - 0.10) = 100; the < 100 guard keeps the divisor above zero.
                If Me.vBonificacionDec <> 0 AndAlso Me.npImporteIncluyeBonificacion AndAlso Me.vBonificacionDec < 100 Then
                    Return Me.vImporteDec / (1 - (Me.vBonificacionDec / 100))
                Else
                    Return Me.vImporteDec
                End If
            End Get
        End Property
        <JsonIgnore>
        Public ReadOnly Property vBonificacionDec As Decimal
            Get
                If IsNumeric(Me.bonificacion) Then
                    Return Me.bonificacion
                Else
                    Return 0
                End If
            End Get
        End Property
        <JsonIgnore>
        Public ReadOnly Property vBonificacion() As String
            Get
                Dim oBonificacion As Decimal = Me.vBonificacionDec
                If oBonificacion = 0 Then
                    Return ""
                ElseIf Not String.IsNullOrWhiteSpace(Me.tipo_bonificacion) AndAlso Me.tipo_bonificacion.ToUpper.StartsWith("IMP") Then
                    ' A type starting with IMP, in any case, is a fixed amount shown as currency;
                    ' any other type, empty included, is shown as a percentage.
                    Return String.Format("{0:C2}", oBonificacion)
                Else
                    Return String.Format("{0:N2} %", oBonificacion)
                End If
            End Get
        End Property
        <JsonIgnore>
        Public ReadOnly Property vImporte() As String
            Get
                Dim oValor As Decimal = Me.vImporteDec
                ' Zero, negative and non-numeric amounts all display as an empty string.
                If oValor > 0 Then
                    Return String.Format("{0:C2}", oValor)
                Else
                    Return ""
                End If
            End Get
        End Property
        <JsonIgnore>
        Public ReadOnly Property vImporteConBonificacion() As String
            Get
                'si tiene bonificacion
                'si el importe no incluye la bonificacion
                'de lo contrario ya esta incluido en el importe
                'Booleana me dira si el importe incluye la bonificacion o no
                If Me.vBonificacionDec = 0 Then
                    Return Me.vImporte
                ElseIf Me.npImporteIncluyeBonificacion Then
                    Return Me.vImporte
                Else
                    ' Only the exact uppercase PORCENTAJE is a percentage here, e.g. 200 at 15
                    ' gives 200 - 30 = 170; anything else, empty included, is subtracted as a
                    ' fixed amount, e.g. 200 - 15 = 185.
                    If Me.tipo_bonificacion = "PORCENTAJE" Then
                        Dim importe_con_bonificacion As Decimal = Me.vImporteDec - (Me.vImporteDec * (Me.vBonificacionDec / 100))
                        ' A discount that consumes the whole amount or more shows as an empty
                        ' string rather than a zero or negative value.
                        If importe_con_bonificacion > 0 Then
                            Return String.Format("{0:C2}", importe_con_bonificacion)
                        Else
                            Return ""
                        End If
                    Else
                        Dim importe_con_bonificacion As Decimal = Me.vImporteDec - Me.vBonificacionDec
                        If importe_con_bonificacion > 0 Then
                            Return String.Format("{0:C2}", importe_con_bonificacion)
                        Else
                            Return ""
                        End If
                    End If
                End If
            End Get
        End Property
        <JsonIgnore>
        Public ReadOnly Property vImporteSinBonificacion() As String
            Get
                If Me.vBonificacionDec = 0 Then
                    Return Me.vImporte
                ElseIf Me.npImporteIncluyeBonificacion AndAlso Me.vBonificacionDec < 100 Then
                    ' Same gross-up as vImporteSinBonificacionDec but formatted, e.g. 90 at 10
                    ' shows as the currency form of 100.
                    Dim Importe_sin_bonificacion = Me.vImporteDec / (1 - (Me.vBonificacionDec / 100))
                    Return String.Format("{0:C2}", Importe_sin_bonificacion)
                Else
                    ' Reached when the discount is 100 or more, or not yet applied to the amount,
                    ' so importe already is the undiscounted value.
                    Return Me.vImporte
                End If
            End Get
        End Property
        <JsonIgnore>
        Public ReadOnly Property vImporteConIVA() As String
            Get
                Dim oValor As Decimal = Me.vImporteConIvaDec
                If oValor > 0 Then
                    Return String.Format("{0:C2}", oValor)
                Else
                    Return ""
                End If
            End Get
        End Property
        <JsonIgnore>
        Public ReadOnly Property vImporteConIvaDec() As Decimal
            Get
                If IsNumeric(Me.importe_con_iva) Then
                    ' importe_con_iva is filled in by other code, since JsonIgnore keeps it out of
                    ' the JSON.
                    Return Me.importe_con_iva
                Else
                    Return 0
                End If
            End Get
        End Property
        <JsonIgnore>
        Public ReadOnly Property vSubtotal() As String
            Get
                Dim oValor As Decimal = Me.vSubtotalDec
                ' Decimal to Boolean treats any non-zero value as True, so unlike the other
                ' display properties negative subtotals are formatted too; only zero gives an
                ' empty string.
                If oValor Then
                    Return String.Format("{0:C2}", oValor)
                Else
                    Return ""
                End If
            End Get
        End Property
        <JsonIgnore>
        Public ReadOnly Property vSubtotalDec() As Decimal
            Get
                If IsNumeric(Me.subtotal) Then
                    Return Me.subtotal
                Else
                    Return 0
                End If
            End Get
        End Property
        <JsonIgnore>
        Public ReadOnly Property vSubtotalConIvaDec() As Decimal
            Get
                ' Same rule as vImporteConIvaDec: zero until other code stores numeric text in
                ' subtotal_con_iva.
                If IsNumeric(Me.subtotal_con_iva) Then
                    Return Me.subtotal_con_iva
                Else
                    Return 0
                End If
            End Get
        End Property
        <JsonIgnore>
        Public ReadOnly Property vSubtotalConIVA() As String
            Get
                Dim oValor As Decimal = Me.vSubtotalConIvaDec
                If oValor > 0 Then
                    Return String.Format("{0:C2}", oValor)
                Else
                    Return ""
                End If
            End Get
        End Property
    End Class
End Class
End Namespace
