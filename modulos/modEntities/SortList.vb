Imports System.ComponentModel

''' <summary>Lista enlazable a una grilla que se ordena al hacer clic en la columna.</summary>
Public Class SortList(Of T)
    Inherits BindingList(Of T)

    Private _ordenada As Boolean
    Private _direccion As ListSortDirection
    Private _propiedad As PropertyDescriptor

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(lista As IList(Of T))
        ' Copies the caller's list so sorting reorders only this copy, and so Items is a List(Of
        ' T) for the cast in ApplySortCore.
        MyBase.New(New List(Of T)(lista))
    End Sub

    Protected Overrides ReadOnly Property SupportsSortingCore As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property IsSortedCore As Boolean
        Get
            Return _ordenada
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
        Dim items = DirectCast(Me.Items, List(Of T))
        ' OrderBy is stable, so equal keys keep their order; descending just reverses that result.
        Dim orden = items.OrderBy(Function(x) prop.GetValue(x), Comparer(Of Object).Create(AddressOf Comparar)).ToList
        If direction = ListSortDirection.Descending Then orden.Reverse()
        ' Items is changed directly, which raises no per-item events; the single Reset below is
        ' what makes bound grids redraw.
        items.Clear()
        items.AddRange(orden)
        _ordenada = True
        _direccion = direction
        _propiedad = prop
        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
    End Sub

    Private Shared Function Comparar(a As Object, b As Object) As Integer
        ' Nothing sorts before any value, so it comes first ascending and last descending.
        If a Is Nothing Then Return If(b Is Nothing, 0, -1)
        If b Is Nothing Then Return 1
        If TypeOf a Is IComparable AndAlso a.GetType Is b.GetType Then Return DirectCast(a, IComparable).CompareTo(b)
        ' Values of different types, or values that are not IComparable, compare by text: Integer
        ' 10 against String "9" puts "10" first.
        Return String.Compare(a.ToString, b.ToString, StringComparison.CurrentCulture)
    End Function

    Protected Overrides Sub RemoveSortCore()
        ' Only clears the flag; the items stay in their last sorted order.
        _ordenada = False
    End Sub
End Class
