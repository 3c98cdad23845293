Imports System.ComponentModel

Namespace BusinessLayer

    ''' <summary>
    ''' A BindingList that a bound DataGridView can sort by one of the items' properties.
    ''' </summary>
    Public Class SortableBindingList(Of T)
        Inherits BindingList(Of T)

        ''' <summary>
        ''' This is set only by ApplySortCore. It stays Nothing until the first sort, which is what
        ''' IsSortedCore tests.
        ''' </summary>
        Private _sortProperty As PropertyDescriptor
        Private _sortDirection As ListSortDirection

        ''' <summary>
        ''' As with BindingList(Of T), the given list is wrapped rather than copied, so a sort also
        ''' reorders the caller's list.
        ''' </summary>
        Public Sub New(ByVal list As IList(Of T))
            MyBase.New(list)
        End Sub

        Protected Overrides ReadOnly Property SupportsSortingCore() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides ReadOnly Property IsSortedCore() As Boolean
            Get
                Return _sortProperty IsNot Nothing
            End Get
        End Property

        Protected Overrides ReadOnly Property SortPropertyCore() As PropertyDescriptor
            Get
                Return _sortProperty
            End Get
        End Property

        Protected Overrides ReadOnly Property SortDirectionCore() As ListSortDirection
            Get
                Return _sortDirection
            End Get
        End Property

        ''' <summary>
        ''' Orders the items by the property's values; equal values keep their order.
        ''' </summary>
        Protected Overrides Sub ApplySortCore(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
            Dim sorted As List(Of T)
            If direction = ListSortDirection.Ascending Then
                ' Comparer(Of Object).Default needs the property's values to implement
                ' IComparable, and it puts Nothing before any other value.
                sorted = Items.OrderBy(Function(item) prop.GetValue(item), Comparer(Of Object).Default).ToList()
            Else
                sorted = Items.OrderByDescending(Function(item) prop.GetValue(item), Comparer(Of Object).Default).ToList()
            End If

            ' Writing to Items goes straight to the wrapped list and bypasses SetItem, so no
            ' ListChanged event is raised per item. Bound controls reread everything on the single
            ' Reset sent below.
            For index As Integer = 0 To sorted.Count - 1
                Items(index) = sorted(index)
            Next

            _sortProperty = prop
            _sortDirection = direction
            OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
        End Sub

    End Class

End Namespace
