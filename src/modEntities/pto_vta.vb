Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' A point of sale (till) of the branch. Its ids in Mercado Pago are extra values: pos_id (the
    ''' till's numeric id there) and external_pos_id (the id that the ERP gave it there).
    ''' </summary>
    Public Class pto_vta
        Inherits ClsAdicionales
        Public Property nro As Integer
        Public Property descripcion As String = ""
        ''' <summary>The branch of the till: the session's branch, whose tills the ERP works with.</summary>
        Public Property Sucursal As sucursal = ClsVariablesSesion.Instancia.Sucursal

        ''' <summary>The number as printed on the documents, e.g. 0003.</summary>
        Public ReadOnly Property vNro As String
            Get
                Return nro.ToString("0000")
            End Get
        End Property

        Public ReadOnly Property vDescripcionNro As String
            Get
                Return String.Format("{0} - {1}", vNro, descripcion)
            End Get
        End Property

        Public ReadOnly Property vPosIdAdic As Integer
            Get
                Return CInt(Val(getAdicional("pos_id")))
            End Get
        End Property

        Public ReadOnly Property vExternalPosIdAdic As String
            Get
                Return getAdicional("external_pos_id")
            End Get
        End Property

        ''' <summary>The id of the till's Clover terminal at PagoTIC (its payments carry it as merchant_id).</summary>
        Public Property vAdicPagoticCloverId As String
            Get
                Return getAdicional("PAGOTIC_CLOVER_ID")
            End Get
            Set(value As String)
                setAdicional("PAGOTIC_CLOVER_ID", value)
            End Set
        End Property

        Public Sub Update(conn As MySqlConnection, trn As MySqlTransaction)
            ClsBaseDatos.Ejecutar("UPDATE pto_vta SET nro = @p0, descripcion = @p1 WHERE id = @p2", conn, trn, nro, descripcion, id)
            GuardarAdicionales(conn, trn)
        End Sub

        ''' <summary>The point of sale of that id, or Nothing.</summary>
        Public Shared Function FillById(id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As pto_vta
            Using cmd As New MySqlCommand("SELECT id, nro, descripcion FROM pto_vta WHERE id = @id", conn, trn)
                cmd.Parameters.AddWithValue("@id", id)
                Using dr = cmd.ExecuteReader()
                    If Not dr.Read() Then Return Nothing
                    Return New pto_vta With {.id = dr.GetInt32("id"), .nro = dr.GetInt32("nro"), .descripcion = dr.GetString("descripcion")}
                End Using
            End Using
        End Function
    End Class
End Namespace
