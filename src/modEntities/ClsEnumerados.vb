Namespace modEntities
    ''' <summary>
    ''' The ERP's enumerations, and the lists of entities that the session keeps in memory.
    ''' </summary>
    Public Class ClsEnumerados
        ''' <summary>Who may see and change a parameter.</summary>
        Public Enum Acceso
            NADIE = 0
            Si = 1
            Publico = 2
            Lectura = 3
            Web = 4
            PRIVADO = 5
            PROFESIONAL = 6
            ADMIN = 7
            ADMINISTRACION = 8
            ADMINISTRADOR = 9
            Arquitectura = 10
            SYS_ADMIN = 11
        End Enum

        ''' <summary>The kind of value that a parameter holds.</summary>
        Public Enum tipoDato
            TEXTO = 0
        End Enum

        Private Shared _instancia As ClsEnumerados

        Public Shared ReadOnly Property Instancia As ClsEnumerados
            Get
                If _instancia Is Nothing Then _instancia = New ClsEnumerados
                Return _instancia
            End Get
        End Property

        Private _lstParametros As List(Of parametro)

        ''' <summary>Every row of the parameter table, read once; set it to Nothing to read them again.</summary>
        Public Property lstParametros As List(Of parametro)
            Get
                If _lstParametros Is Nothing Then _lstParametros = parametro.FillList(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lstParametros
            End Get
            Set(value As List(Of parametro))
                _lstParametros = value
            End Set
        End Property
    End Class
End Namespace
