Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' Base of the service classes: the session's connection, transaction and date.
    ''' </summary>
    Public Class ClsMain
        Public Function getConn() As MySqlConnection
            Return ClsVariablesSesion.Instancia.getConn()
        End Function

        Public Function getTrn() As MySqlTransaction
            Return ClsVariablesSesion.Instancia.getTrn()
        End Function

        Public Shared ReadOnly Property FechaHora As DateTime
            Get
                Return ClsVariablesSesion.Instancia.FechaHora
            End Get
        End Property
    End Class
End Namespace
