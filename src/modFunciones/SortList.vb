Imports System.ComponentModel

Namespace modFunciones
    ''' <summary>
    ''' A binding list that a grid can sort by clicking a column's header.
    ''' </summary>
    Public Class SortList(Of T)
        Inherits BindingList(Of T)

        Private _ordenado As Boolean
        Private _direccion As ListSortDirection
        Private _propiedad As PropertyDescriptor

        Public Sub New(lista As IEnumerable(Of T))
            MyBase.New(New List(Of T)(lista))
        End Sub

        Protected Overrides ReadOnly Property SupportsSortingCore As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides ReadOnly Property IsSortedCore As Boolean
            Get
                Return _ordenado
            End Get
        End Property

        Protected Overrides ReadOnly Property SortDirectionCore As ListSortDirection
            Get
                Return _direccion
            End Get
        End Property

        Protected Overrides ReadOnly Property SortPropertyCore As PropertyDescriptor
            Get
                Return _propiedad
            End Get
        End Property

        Protected Overrides Sub ApplySortCore(prop As PropertyDescriptor, direction As ListSortDirection)
            Dim items = CType(Me.Items, List(Of T))
            Dim comparar As Comparison(Of T) = Function(a, b) Comparer.Default.Compare(prop.GetValue(a), prop.GetValue(b))
            items.Sort(If(direction = ListSortDirection.Ascending, comparar, Function(a, b) comparar(b, a)))
            _propiedad = prop
            _direccion = direction
            _ordenado = True
            OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
        End Sub

        Protected Overrides Sub RemoveSortCore()
            _ordenado = False
        End Sub
    End Class
End Namespace
