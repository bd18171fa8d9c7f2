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
        Private _lstMarca As List(Of marca)

        ''' <summary>Every brand. Read once; set it to Nothing to read again.</summary>
        Public Property lstMarca As List(Of marca)
            Get
                If _lstMarca Is Nothing Then _lstMarca = marca.FillList(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lstMarca
            End Get
            Set(value As List(Of marca))
                _lstMarca = value
            End Set
        End Property

        Private _lstPromocionLinea As List(Of promocion_linea)

        ''' <summary>Every line of every promotion. Read once; set it to Nothing to read again.</summary>
        Public Property lstPromocionLinea As List(Of promocion_linea)
            Get
                If _lstPromocionLinea Is Nothing Then _lstPromocionLinea = promocion_linea.FillList(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lstPromocionLinea
            End Get
            Set(value As List(Of promocion_linea))
                _lstPromocionLinea = value
            End Set
        End Property

        Private _lst_Rubro As List(Of rubro)

        ''' <summary>Every rubro. Read once; set it to Nothing to read again.</summary>
        Public Property lst_Rubro As List(Of rubro)
            Get
                If _lst_Rubro Is Nothing Then _lst_Rubro = rubro.FillList(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lst_Rubro
            End Get
            Set(value As List(Of rubro))
                _lst_Rubro = value
            End Set
        End Property

        Private _Paises As List(Of pais)

        ''' <summary>Every country. Read once; set it to Nothing to read again.</summary>
        Public Property Paises As List(Of pais)
            Get
                If _Paises Is Nothing Then _Paises = pais.FillList(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _Paises
            End Get
            Set(value As List(Of pais))
                _Paises = value
            End Set
        End Property

        Private _Provincias As List(Of provincia)

        ''' <summary>Every province. Read once; set it to Nothing to read again.</summary>
        Public Property Provincias As List(Of provincia)
            Get
                If _Provincias Is Nothing Then _Provincias = provincia.FillList(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _Provincias
            End Get
            Set(value As List(Of provincia))
                _Provincias = value
            End Set
        End Property

        Private _Localidades As List(Of localidad)

        ''' <summary>Every town. Read once; set it to Nothing to read again.</summary>
        Public Property Localidades As List(Of localidad)
            Get
                If _Localidades Is Nothing Then _Localidades = localidad.FillList(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _Localidades
            End Get
            Set(value As List(Of localidad))
                _Localidades = value
            End Set
        End Property

        Private _lst_PropiedadActivas As List(Of propiedad)

        ''' <summary>The properties in use. Read once; set it to Nothing to read again.</summary>
        Public Property lst_PropiedadActivas As List(Of propiedad)
            Get
                If _lst_PropiedadActivas Is Nothing Then _lst_PropiedadActivas = propiedad.FillListActivas(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lst_PropiedadActivas
            End Get
            Set(value As List(Of propiedad))
                _lst_PropiedadActivas = value
            End Set
        End Property

        Private _lst_Deposito As List(Of deposito)

        ''' <summary>Every warehouse. Read once; set it to Nothing to read again.</summary>
        Public Property lst_Deposito As List(Of deposito)
            Get
                If _lst_Deposito Is Nothing Then _lst_Deposito = deposito.FillList(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lst_Deposito
            End Get
            Set(value As List(Of deposito))
                _lst_Deposito = value
            End Set
        End Property

        Private _lst_DepositoSucursal As List(Of deposito)

        ''' <summary>The warehouses of the session's branch. Read once; set it to Nothing to read again.</summary>
        Public Property lst_DepositoSucursal As List(Of deposito)
            Get
                If _lst_DepositoSucursal Is Nothing Then _lst_DepositoSucursal = lst_Deposito.FindAll(Function(d) d.Sector.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id)
                Return _lst_DepositoSucursal
            End Get
            Set(value As List(Of deposito))
                _lst_DepositoSucursal = value
            End Set
        End Property

        Private _lst_Usuario As List(Of usuario)

        ''' <summary>Every user. Read once; set it to Nothing to read again.</summary>
        Public Property lst_Usuario As List(Of usuario)
            Get
                If _lst_Usuario Is Nothing Then _lst_Usuario = usuario.FillList(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lst_Usuario
            End Get
            Set(value As List(Of usuario))
                _lst_Usuario = value
            End Set
        End Property

        Private _lst_SucursalActivas As List(Of sucursal)

        ''' <summary>The branches in use. Read once; set it to Nothing to read again.</summary>
        Public Property lst_SucursalActivas As List(Of sucursal)
            Get
                If _lst_SucursalActivas Is Nothing Then _lst_SucursalActivas = sucursal.FillListActivas(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lst_SucursalActivas
            End Get
            Set(value As List(Of sucursal))
                _lst_SucursalActivas = value
            End Set
        End Property

        Private _lstTarjetaBanco As List(Of tarjeta_banco)

        ''' <summary>Every card taken. Read once; set it to Nothing to read again.</summary>
        Public Property lstTarjetaBanco As List(Of tarjeta_banco)
            Get
                If _lstTarjetaBanco Is Nothing Then _lstTarjetaBanco = tarjeta_banco.FillList(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lstTarjetaBanco
            End Get
            Set(value As List(Of tarjeta_banco))
                _lstTarjetaBanco = value
            End Set
        End Property

        Private _lstPtoVtaSucursal As List(Of pto_vta)

        ''' <summary>The points of sale of the session's branch. Read once; set it to Nothing to read again.</summary>
        Public Property lstPtoVtaSucursal As List(Of pto_vta)
            Get
                If _lstPtoVtaSucursal Is Nothing Then _lstPtoVtaSucursal = pto_vta.FillListBySucursal(ClsVariablesSesion.Instancia.Sucursal.id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _lstPtoVtaSucursal
            End Get
            Set(value As List(Of pto_vta))
                _lstPtoVtaSucursal = value
            End Set
        End Property

        Private _Formas_Pago As List(Of forma_pago)

        ''' <summary>Every payment form. Read once; set it to Nothing to read again.</summary>
        Public Property Formas_Pago As List(Of forma_pago)
            Get
                If _Formas_Pago Is Nothing Then _Formas_Pago = forma_pago.FillList(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Return _Formas_Pago
            End Get
            Set(value As List(Of forma_pago))
                _Formas_Pago = value
            End Set
        End Property
    End Class
End Namespace
