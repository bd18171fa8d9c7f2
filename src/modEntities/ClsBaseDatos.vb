Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' Runs the entities' SQL on the connection and transaction that the caller gives. The values go
    ''' in as the parameters @p0, @p1, ... in the order given.
    ''' </summary>
    Public Class ClsBaseDatos
        Private Shared Function Comando(sql As String, conn As MySqlConnection, trn As MySqlTransaction, valores() As Object) As MySqlCommand
            Dim cmd As New MySqlCommand(sql, conn, trn)
            For i = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(valores(i), DBNull.Value))
            Next
            Return cmd
        End Function

        ''' <summary>Calls cargar once per row read.</summary>
        Public Shared Sub Leer(sql As String, conn As MySqlConnection, trn As MySqlTransaction, cargar As Action(Of IDataRecord), ParamArray valores() As Object)
            Using cmd = Comando(sql, conn, trn, valores)
                Using dr = cmd.ExecuteReader()
                    While dr.Read()
                        cargar(dr)
                    End While
                End Using
            End Using
        End Sub

        ''' <summary>One new entity per row read, filled by cargar.</summary>
        Public Shared Function Lista(Of T As New)(sql As String, conn As MySqlConnection, trn As MySqlTransaction, cargar As Action(Of T, IDataRecord), ParamArray valores() As Object) As List(Of T)
            Dim lst As New List(Of T)
            Leer(sql, conn, trn, Sub(dr)
                                     Dim o As New T
                                     cargar(o, dr)
                                     lst.Add(o)
                                 End Sub, valores)
            Return lst
        End Function

        ''' <summary>Runs an INSERT, UPDATE or DELETE; returns the id that an INSERT gave.</summary>
        Public Shared Function Ejecutar(sql As String, conn As MySqlConnection, trn As MySqlTransaction, ParamArray valores() As Object) As Integer
            Using cmd = Comando(sql, conn, trn, valores)
                cmd.ExecuteNonQuery()
                Return CInt(cmd.LastInsertedId)
            End Using
        End Function

        ''' <summary>
        ''' The ids as one text "1,2,3", the value of a FIND_IN_SET(column, @p) filter; no ids give
        ''' "", which matches no row.
        ''' </summary>
        Public Shared Function Ids(lst As IEnumerable(Of Integer)) As String
            If lst Is Nothing Then Return ""
            Return String.Join(",", lst)
        End Function
    End Class
End Namespace
