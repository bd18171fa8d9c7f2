Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>A branch of the company.</summary>
    Public Class sucursal
        Inherits ClsAdicionales
        Public Property nombre As String = ""
        Public Property telefono As String = ""
        Public Property direccion As String = ""
        Public Property localidad_id As Integer
        Public Property Empresa As empresa = New empresa
        Public Property nro As Integer
        Public Property activa As Boolean = True

        Private Const COLUMNAS As String = "id, nombre, telefono, direccion, localidad_id, nro, activa"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            nombre = CStr(dr("nombre"))
            telefono = CStr(dr("telefono"))
            direccion = CStr(dr("direccion"))
            localidad_id = CInt(dr("localidad_id"))
            nro = CInt(dr("nro"))
            activa = CBool(dr("activa"))
        End Sub

        ''' <summary>The branches in use.</summary>
        Public Shared Function FillListActivas(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of sucursal)
            Return ClsBaseDatos.Lista(Of sucursal)("SELECT " & COLUMNAS & " FROM sucursal WHERE activa = 1 ORDER BY id", conn, trn, Sub(o, dr) o.Cargar(dr))
        End Function

        ''' <summary>The branch sells to clients (extra value VENTAS = "1").</summary>
        Public Property vVentasAdic As Boolean
            Get
                Return getAdicional("VENTAS") = "1"
            End Get
            Set(value As Boolean)
                setAdicional("VENTAS", If(value, "1", "0"))
            End Set
        End Property

        ''' <summary>Reads the row again, on the session's connection and transaction.</summary>
        Public Sub Refresh()
            ClsBaseDatos.Leer("SELECT " & COLUMNAS & " FROM sucursal WHERE id = @p0", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn, AddressOf Cargar, id)
        End Sub

        Private _Localidad As localidad
        Public ReadOnly Property Localidad As localidad
            Get
                If _Localidad Is Nothing OrElse _Localidad.id <> localidad_id Then
                    _Localidad = New localidad With {.id = localidad_id}
                    If localidad_id > 0 Then _Localidad.Refresh()
                End If
                Return _Localidad
            End Get
        End Property

        ''' <summary>The name of the company that the branch belongs to.</summary>
        Public ReadOnly Property v_EmpresaNombre As String
            Get
                Return Empresa.nombre
            End Get
        End Property

        ''' <summary>The number of the branch as shown on screens, e.g. 001.</summary>
        Public ReadOnly Property vNro As String
            Get
                Return nro.ToString("000")
            End Get
        End Property

        ''' <summary>The id that the ERP gave the branch as a store in Mercado Pago (extra value external_store_id).</summary>
        Public ReadOnly Property vExternalStoreIdAdic As String
            Get
                Return getAdicional("external_store_id")
            End Get
        End Property
    End Class
End Namespace
