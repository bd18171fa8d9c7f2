Namespace modEntities
    ''' <summary>The process (the sale, the collection, ...) that a document belongs to, of a category.</summary>
    Public Class proceso
        Public Property id As Integer
        Public Property proceso_cat_id As Integer

        ''' <summary>The process of that id, or Nothing.</summary>
        Public Shared Function FillById(id As Integer, conn As MySql.Data.MySqlClient.MySqlConnection, trn As MySql.Data.MySqlClient.MySqlTransaction) As proceso
            Return ClsBaseDatos.Lista(Of proceso)("SELECT id, proceso_cat_id FROM proceso WHERE id = @p0", conn, trn,
                                                  Sub(o, dr)
                                                      o.id = CInt(dr("id"))
                                                      o.proceso_cat_id = CInt(dr("proceso_cat_id"))
                                                  End Sub, id).FirstOrDefault
        End Function
    End Class
End Namespace
