Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' A row of the parameter table: a named value of the ERP's configuration.
    ''' </summary>
    Public Class parametro
        Public Property id As Integer
        Public Property nombre As String = ""
        Public Property valor As String = ""
        Public Property descripcion As String = ""
        ''' <summary>
        ''' A row made without a type is stored as TEXTO.
        ''' </summary>
        Public Property tipo As ClsEnumerados.tipoDato = ClsEnumerados.tipoDato.TEXTO
        Public Property acceso As ClsEnumerados.Acceso = ClsEnumerados.Acceso.ADMINISTRADOR
        Public Property grupo As String = ""
        ''' <summary>
        ''' GetValor and SetValor only create and look up rows with sucursal_id 0.
        ''' </summary>
        Public Property sucursal_id As Integer

        Private Const COLUMNAS As String = "id, nombre, valor, descripcion, tipo, acceso, grupo, sucursal_id"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            nombre = CStr(dr("nombre"))
            valor = CStr(dr("valor"))
            descripcion = CStr(dr("descripcion"))
            ' The stored integer is cast to the enum without a check, so a number with no matching
            ' member still loads.
            tipo = CType(CInt(dr("tipo")), ClsEnumerados.tipoDato)
            acceso = CType(CInt(dr("acceso")), ClsEnumerados.Acceso)
            grupo = CStr(dr("grupo"))
            sucursal_id = CInt(dr("sucursal_id"))
        End Sub

        Public Shared Function FillList(conn As MySqlConnection, trn As MySqlTransaction) As List(Of parametro)
            Return ClsBaseDatos.Lista(Of parametro)("SELECT " & COLUMNAS & " FROM parametro ORDER BY id", conn, trn, Sub(o, dr) o.Cargar(dr))
        End Function

        ''' <summary>The parameter of that name and branch (0: every branch), or Nothing.</summary>
        Public Shared Function ObtenerParametro(nombre As String, sucursal_id As Integer) As parametro
            ' The search runs over the list held by ClsEnumerados.Instancia, not over the table.
            ' Find returns the first match, so with a repeated name and branch the earlier entry
            ' wins.
            Return ClsEnumerados.Instancia.lstParametros.Find(Function(x) x.nombre = nombre AndAlso x.sucursal_id = sucursal_id)
        End Function

        ''' <summary>
        ''' The stored value of the parameter; where the row is missing, it stores the default first.
        ''' </summary>
        Public Shared Function GetValor(nombre As String, valorDefecto As String, descripcion As String,
                                        Optional acceso As ClsEnumerados.Acceso = ClsEnumerados.Acceso.ADMINISTRADOR,
                                        Optional grupo As String = "") As String
            ' Only the branch-0 row is consulted.
            Dim p = ObtenerParametro(nombre, 0)
            If p Is Nothing Then
                ' When the row is missing, the default is inserted and added to the cached list,
                ' so later calls find it. For example, a first GetValor("X", "10", ...) stores and
                ' returns "10". A later GetValor("X", "20", ...) still returns "10".
                p = New parametro With {.nombre = nombre, .valor = valorDefecto, .descripcion = descripcion, .acceso = acceso, .grupo = grupo}
                p.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                ClsEnumerados.Instancia.lstParametros.Add(p)
            End If
            Return p.valor
        End Function

        ''' <summary>Stores the value of the parameter, making its row where it is missing.</summary>
        Public Shared Sub SetValor(nombre As String, valor As String, descripcion As String, tipo As ClsEnumerados.tipoDato,
                                   acceso As ClsEnumerados.Acceso, grupo As String)
            ' GetValor makes sure the row exists, using the new value as its default, so the
            ' lookup below cannot return Nothing.
            GetValor(nombre, valor, descripcion, acceso, grupo)
            Dim p = ObtenerParametro(nombre, 0)
            ' Only valor and tipo change here. An existing row keeps its descripcion, acceso and
            ' grupo, since the arguments for those are used only when the row is created.
            p.valor = valor
            p.tipo = tipo
            p.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End Sub

        Public Function Insert(conn As MySqlConnection, trn As MySqlTransaction) As Integer
            ' If(..., "") writes an empty text instead of null. The enums are stored as integers,
            ' and the value Ejecutar returns becomes id.
            id = ClsBaseDatos.Ejecutar("INSERT INTO parametro (nombre, valor, descripcion, tipo, acceso, grupo, sucursal_id) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                                       conn, trn, nombre, If(valor, ""), If(descripcion, ""), CInt(tipo), CInt(acceso), If(grupo, ""), sucursal_id)
            Return id
        End Function

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            ' The same null handling applies as in Insert. The row is matched by id, so id must
            ' already be set.
            ClsBaseDatos.Ejecutar("UPDATE parametro SET nombre = @p0, valor = @p1, descripcion = @p2, tipo = @p3, acceso = @p4, grupo = @p5, sucursal_id = @p6 WHERE id = @p7",
                                  conn, trn, nombre, If(valor, ""), If(descripcion, ""), CInt(tipo), CInt(acceso), If(grupo, ""), sucursal_id, id)
        End Sub
    End Class
End Namespace
