Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' The session of the ERP: the open connection to the database, the current transaction and
    ''' the user, branch and company that work in it. The ERP (the library's caller) sets it up.
    ''' </summary>
    Public Class ClsVariablesSesion
        Private Shared _instancia As ClsVariablesSesion
        Private _conn As MySqlConnection
        Private _trn As MySqlTransaction

        Public Shared ReadOnly Property Instancia As ClsVariablesSesion
            Get
                If _instancia Is Nothing Then _instancia = New ClsVariablesSesion
                Return _instancia
            End Get
        End Property

        ''' <summary>Where the session is connected: the database host and name.</summary>
        Public Shared ReadOnly Property DbDomain As String
            Get
                Return My.Settings.host & "/" & My.Settings.db
            End Get
        End Property

        Public Property Usuario As usuario = New usuario
        Public Property Sucursal As sucursal = New sucursal
        Public Property Empresa As empresa = New empresa

        Public ReadOnly Property FechaHora As DateTime
            Get
                Return CDate(New MySqlCommand("SELECT NOW()", getConn(), _trn).ExecuteScalar())
            End Get
        End Property

        Public ReadOnly Property FechaHoy As Date
            Get
                Return FechaHora.Date
            End Get
        End Property

        ''' <summary>The open connection, made from the settings host, db, User and Pass.</summary>
        Public Function getConn() As MySqlConnection
            If _conn Is Nothing Then
                Dim csb As New MySqlConnectionStringBuilder With {
                    .Server = My.Settings.host, .Database = My.Settings.db,
                    .UserID = My.Settings.User, .Password = My.Settings.Pass,
                    .CharacterSet = "utf8mb4", .SslMode = MySqlSslMode.Disabled, .AllowUserVariables = True}
                _conn = New MySqlConnection(csb.ConnectionString)
            End If
            If _conn.State <> ConnectionState.Open Then _conn.Open()
            Return _conn
        End Function

        ''' <summary>The transaction last begun by IniciarTrn, or Nothing.</summary>
        Public Function getTrn() As MySqlTransaction
            Return _trn
        End Function

        Public Sub IniciarTrn()
            _trn = getConn().BeginTransaction()
        End Sub
    End Class
End Namespace
