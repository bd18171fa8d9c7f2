Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' Base of the entities that keep extra values: one row of the table adicional per key of each
    ''' entity row (tabla, registro_id, clave, valor). Values set before the row exists are kept in
    ''' memory and stored by GuardarAdicionales, which Insert and Update call.
    ''' </summary>
    Public MustInherit Class ClsAdicionales
        Public Property id As Integer
        Private _adicionales As Dictionary(Of String, String)

        Private ReadOnly Property Adicionales As Dictionary(Of String, String)
            Get
                If _adicionales Is Nothing Then
                    _adicionales = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    If id > 0 Then
                        ClsBaseDatos.Leer("SELECT clave, valor FROM adicional WHERE tabla = @p0 AND registro_id = @p1",
                                          ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn,
                                          Sub(dr) _adicionales(CStr(dr(0))) = CStr(dr(1)), Me.GetType.Name, id)
                    End If
                End If
                Return _adicionales
            End Get
        End Property

        Public Function hasAdicional(clave As String) As Boolean
            Return Adicionales.ContainsKey(clave)
        End Function

        ''' <summary>The entity has that extra value under that key.</summary>
        Public Function hasAdicional(clave As String, valor As String) As Boolean
            Return hasAdicional(clave) AndAlso getAdicional(clave) = valor
        End Function

        ''' <summary>The extra value of that key, or "" where it has none.</summary>
        Public Function getAdicional(clave As String) As String
            Dim valor As String = Nothing
            Return If(Adicionales.TryGetValue(clave, valor), valor, "")
        End Function

        Public Sub setAdicional(clave As String, valor As Object)
            Adicionales(clave) = CStr(If(valor, ""))
        End Sub

        ''' <summary>The row's id in the web store (extra value ID WEB; 0: not sent yet).</summary>
        Public Property vIdWebAdic As Integer
            Get
                Return CInt(Val(getAdicional("ID WEB")))
            End Get
            Set(value As Integer)
                setAdicional("ID WEB", value)
            End Set
        End Property

        Protected Sub GuardarAdicionales(conn As MySqlConnection, trn As MySqlTransaction)
            If _adicionales Is Nothing Then Return
            For Each kv In _adicionales
                ClsBaseDatos.Ejecutar("REPLACE INTO adicional (tabla, registro_id, clave, valor) VALUES (@p0, @p1, @p2, @p3)", conn, trn,
                                      Me.GetType.Name, id, kv.Key, kv.Value)
            Next
        End Sub
    End Class
End Namespace
