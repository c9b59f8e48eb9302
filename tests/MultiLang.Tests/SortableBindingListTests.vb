Imports System.ComponentModel

Public Class SortableBindingListTests
    Public Class Item
        Public Property Name As String
        Public Property Count As Integer
    End Class

    <Fact>
    Public Sub SortsByPropertyIgnoringMnemonicAmpersandsAndBothDirections()
        Dim items As New List(Of Item) From {
            New Item With {.Name = "&Save", .Count = 2},
            New Item With {.Name = "Open", .Count = 3},
            New Item With {.Name = "E&xit", .Count = 1}}
        Dim list As New SortableBindingList(Of Item)(items)
        Dim props = TypeDescriptor.GetProperties(GetType(Item))
        ' Sorting goes through IBindingList, the way a bound grid calls it.
        Dim view As IBindingList = list

        view.ApplySort(props("Name"), ListSortDirection.Ascending)
        ' Without the ampersands the names read Exit, Open, Save, the order expected; in ordinal
        ' order "&Save" would come first, since "&" precedes letters.
        Assert.Equal({"E&xit", "Open", "&Save"}, list.Select(Function(i) i.Name).ToArray())
        Assert.True(view.IsSorted)

        view.ApplySort(props("Count"), ListSortDirection.Descending)
        ' The second sort replaces the first: by Count, highest first.
        Assert.Equal({3, 2, 1}, list.Select(Function(i) i.Count).ToArray())
        ' The list wraps the caller's list, so the caller sees the new order too.
        Assert.Equal(3, items(0).Count)
    End Sub
End Class
