' Adds sorting to a data-bound list. When a bound control asks to sort by a property,
' SortableBindingList orders its inner List(Of T) in place with a PropertyComparer and raises
' Reset so that the control rereads the list. PropertyComparer reads the named property from each
' item by reflection and compares the values with the default comparer, swapping the arguments for
' descending order.
Imports System.ComponentModel
Imports System.Reflection

Public Class SortableBindingList(Of T) : Inherits BindingList(Of T)
    Private _isSorted As Boolean
    Private _sortDirection As ListSortDirection
    Private _sortProperty As PropertyDescriptor

    Protected Overrides ReadOnly Property SupportsSortingCore() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property SortDirectionCore() As ListSortDirection
        Get
            Return _sortDirection
        End Get
    End Property

    Protected Overrides ReadOnly Property SortPropertyCore() As PropertyDescriptor
        Get
            Return _sortProperty
        End Get
    End Property

    ''' <summary>
    ''' Sorting happens only when the inner list is a List(Of T); otherwise the list is marked
    ''' unsorted, but Reset is still raised.
    ''' </summary>
    Protected Overrides Sub ApplySortCore(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
        Dim items = TryCast(Me.Items, List(Of T))

        If items IsNot Nothing Then
            Dim pc As New PropertyComparer(Of T)(prop.Name, direction)
            items.Sort(pc)
            _isSorted = True
            _sortDirection = direction
            _sortProperty = prop
        Else
            _isSorted = False
        End If
        ' Reset with index -1 tells bound controls to reread the whole list instead of one item.
        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))

    End Sub

    Protected Overrides ReadOnly Property IsSortedCore() As Boolean
        Get
            Return _isSorted
        End Get
    End Property

    ''' <summary>
    ''' Clears only the flag; the items keep their sorted order.
    ''' </summary>
    Protected Overrides Sub RemoveSortCore()
        _isSorted = False
    End Sub

    Public Sub New(ByVal list As ICollection(Of T))
        ' The collection must also be an IList(Of T), or DirectCast throws InvalidCastException.
        MyBase.New(DirectCast(list, IList(Of T)))
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

End Class

Friend Class PropertyComparer(Of T)
    Implements IComparer(Of T)
    Private _property As PropertyInfo
    Private _sortDirection As ListSortDirection

    Public Sub New(ByVal sortProperty As String, sortDirection As ListSortDirection)
        ' The property is looked up by name on T once, when the comparer is built, rather than on
        ' each comparison.
        _property = GetType(T).GetProperty(sortProperty)
        _sortDirection = sortDirection
    End Sub


    Public Function Compare(ByVal x As T, ByVal y As T) As Integer Implements IComparer(Of T).Compare
        Dim CompareResult As Integer
        If _property.PropertyType Is GetType(String) Then  ' Don't use less than, because that messes with sorting by multiple columns
            Dim sx As String = _property.GetValue(x, Nothing)
            Dim sy As String = _property.GetValue(y, Nothing)
            ' Ampersands are removed before comparing, so "&Open" sorts as "Open", between "Edit"
            ' and "Save".
            If sx IsNot Nothing Then sx = sx.Replace("&", "")
            If sy IsNot Nothing Then sy = sy.Replace("&", "")
            If _sortDirection = ListSortDirection.Ascending Then
                ' Comparer.Default puts Nothing before any string and compares strings using the
                ' current culture.
                CompareResult = Comparer.Default.Compare(sx, sy)
            Else
                ' Descending order comes from swapping the arguments instead of negating the
                ' result.
                CompareResult = Comparer.Default.Compare(sy, sx)
            End If
        Else    ' Don't use less than, because that messes with sorting by multiple columns
            Dim xValue = _property.GetValue(x, Nothing)
            Dim yValue = _property.GetValue(y, Nothing)

            If _sortDirection = ListSortDirection.Ascending Then
                ' For types other than String, the values must implement IComparable, or
                ' Comparer.Default throws when both values are non-null.
                CompareResult = Comparer.Default.Compare(xValue, yValue)
            Else
                CompareResult = Comparer.Default.Compare(yValue, xValue)
            End If
        End If

        Return CompareResult

    End Function

End Class
