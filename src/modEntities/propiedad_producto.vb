Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>The value of a property on a product: free text (valor) and, where it is one of the property's values, that value.</summary>
    Public Class propiedad_producto
        Public Property id As Integer
        Public Property producto_id As Integer
        Public Property propiedad_id As Integer
        ''' <summary>
        ''' The value is 0 when there is only free text; the Propiedad_valor getter then gives an
        ''' empty object without a query.
        ''' </summary>
        Public Property propiedad_valor_id As Integer
        Public Property valor As String = ""

        Public Shared Function FillListByProducto(producto_id As Integer, conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of propiedad_producto)
            ' Returns all property values of one product, in id order, on the given connection and
            ' transaction.
            Return ClsBaseDatos.Lista(Of propiedad_producto)("SELECT id, producto_id, propiedad_id, propiedad_valor_id, valor FROM propiedad_producto WHERE producto_id = @p0 ORDER BY id", conn, trn,
                                                            Sub(o, dr)
                                                                o.id = CInt(dr("id"))
                                                                o.producto_id = CInt(dr("producto_id"))
                                                                o.propiedad_id = CInt(dr("propiedad_id"))
                                                                o.propiedad_valor_id = CInt(dr("propiedad_valor_id"))
                                                                o.valor = CStr(dr("valor"))
                                                            End Sub, producto_id)
        End Function

        Private _Propiedad As propiedad
        Public ReadOnly Property Propiedad As propiedad
            Get
                ' The propiedad is read again only when none is held or when propiedad_id has
                ' changed since the last read, so a new propiedad_id is followed on the next
                ' access.
                If _Propiedad Is Nothing OrElse _Propiedad.id <> propiedad_id Then
                    _Propiedad = New propiedad With {.id = propiedad_id}
                    ' An id of 0 or below gives a blank propiedad with its defaults, such as
                    ' nombre "", instead of a query.
                    If propiedad_id > 0 Then _Propiedad.Refresh()
                End If
                Return _Propiedad
            End Get
        End Property

        Private _Propiedad_valor As propiedad_valor
        Public ReadOnly Property Propiedad_valor As propiedad_valor
            Get
                ' Same cache rule as Propiedad, keyed on propiedad_valor_id.
                If _Propiedad_valor Is Nothing OrElse _Propiedad_valor.id <> propiedad_valor_id Then
                    _Propiedad_valor = New propiedad_valor With {.id = propiedad_valor_id}
                    ' Refresh uses the session's connection and transaction, not the ones that
                    ' were passed to FillListByProducto.
                    If propiedad_valor_id > 0 Then _Propiedad_valor.Refresh()
                End If
                Return _Propiedad_valor
            End Get
        End Property

        ''' <summary>The property's name.</summary>
        Public ReadOnly Property vNombreProp As String
            Get
                ' The first access may run a query on the propiedad table; with propiedad_id 0 the
                ' result is "".
                Return Propiedad.nombre
            End Get
        End Property
    End Class
End Namespace
