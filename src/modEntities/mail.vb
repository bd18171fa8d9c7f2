Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' A mail address of an entity (direccion@dominio). An address that the company sends from
    ''' keeps its SMTP account in extra values (USUARIO, PASSWORD, SERVIDOR SMTP, PUERTO, DESDE
    ''' NOMBRE, SSL).
    ''' </summary>
    Public Class mail
        Inherits ClsAdicionales
        Public Property entidad_id As Integer
        Public Property direccion As String = ""
        Public Property dominio As String = ""
        ''' <summary>The address as it was given, or the name of whom it reaches.</summary>
        Public Property contacto As String = ""

        Private Const COLUMNAS As String = "id, entidad_id, direccion, dominio, contacto"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            entidad_id = CInt(dr("entidad_id"))
            direccion = CStr(dr("direccion"))
            dominio = CStr(dr("dominio"))
            contacto = CStr(dr("contacto"))
        End Sub

        Public Shared Function FillListByEntidad(entidad_id As Integer, conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of mail)
            Return ClsBaseDatos.Lista(Of mail)("SELECT " & COLUMNAS & " FROM mail WHERE entidad_id = @p0 ORDER BY id", conn, trn, Sub(o, dr) o.Cargar(dr), entidad_id)
        End Function

        ''' <summary>Reads the row again, on the session's connection and transaction.</summary>
        Public Sub Refresh()
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM mail WHERE id = @p0", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, id)
        End Sub

        Public Function Insert(conn As MySqlConnection, trn As MySqlTransaction) As Integer
            id = ClsBaseDatos.Ejecutar("INSERT INTO mail (entidad_id, direccion, dominio, contacto) VALUES (@p0, @p1, @p2, @p3)", conn, trn, entidad_id, direccion, dominio, contacto)
            GuardarAdicionales(conn, trn)
            Return id
        End Function

        ''' <summary>The whole address, or "" where it has none.</summary>
        Public ReadOnly Property v_email As String
            Get
                If direccion = "" Then Return ""
                Return direccion & "@" & dominio
            End Get
        End Property

        Public Property vUsuarioAdic As String
            Get
                Return getAdicional("USUARIO")
            End Get
            Set(value As String)
                setAdicional("USUARIO", value)
            End Set
        End Property

        Public Property vPasswordAdic As String
            Get
                Return getAdicional("PASSWORD")
            End Get
            Set(value As String)
                setAdicional("PASSWORD", value)
            End Set
        End Property

        Public Property vServidorSMTPAdic As String
            Get
                Return getAdicional("SERVIDOR SMTP")
            End Get
            Set(value As String)
                setAdicional("SERVIDOR SMTP", value)
            End Set
        End Property

        ''' <summary>The SMTP port (0: the default port).</summary>
        Public Property vPuertoAdic As Integer
            Get
                Return CInt(Val(getAdicional("PUERTO")))
            End Get
            Set(value As Integer)
                setAdicional("PUERTO", value)
            End Set
        End Property

        ''' <summary>The name that the mails sent from the address show as their sender.</summary>
        Public Property vDesdeNombreAdic As String
            Get
                Return getAdicional("DESDE NOMBRE")
            End Get
            Set(value As String)
                setAdicional("DESDE NOMBRE", value)
            End Set
        End Property

        Public Property vIsEnableSslAdic As Boolean
            Get
                Return getAdicional("SSL") = "1"
            End Get
            Set(value As Boolean)
                setAdicional("SSL", If(value, "1", "0"))
            End Set
        End Property
    End Class
End Namespace
