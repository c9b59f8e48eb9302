' Stand-in for Wintellect.PowerCollections.Set(Of T) and OrderedSet(Of T): a set without
' order (hash based) and a set kept in sorted order. Only the members MultiLang calls.
Namespace Wintellect.PowerCollections

    ''' <summary>A set of distinct items, held in a hash table.</summary>
    Public Class [Set](Of T)
        Implements ICollection(Of T)

        Private ReadOnly mItems As HashSet(Of T)

        Public Sub New()
            mItems = New HashSet(Of T)()
        End Sub

        Public Sub New(collection As IEnumerable(Of T))
            mItems = New HashSet(Of T)(collection)
        End Sub

        Public Sub New(equalityComparer As IEqualityComparer(Of T))
            mItems = New HashSet(Of T)(equalityComparer)
        End Sub

        ''' <summary>Adds the item; returns True when it was in the set already.</summary>
        Public Function Add(item As T) As Boolean
            ' When an equal item is already in the set, HashSet.Add keeps the stored item and
            ' drops the new one, unlike PowerCollections, which replaces the stored item with the
            ' one passed in; the same holds for the ICollection Add below.
            Return Not mItems.Add(item)
        End Function

        Private Sub AddItem(item As T) Implements ICollection(Of T).Add
            mItems.Add(item)
        End Sub

        Public Function Contains(item As T) As Boolean Implements ICollection(Of T).Contains
            Return mItems.Contains(item)
        End Function

        Public Function Remove(item As T) As Boolean Implements ICollection(Of T).Remove
            Return mItems.Remove(item)
        End Function

        Public Sub Clear() Implements ICollection(Of T).Clear
            mItems.Clear()
        End Sub

        Public ReadOnly Property Count As Integer Implements ICollection(Of T).Count
            Get
                Return mItems.Count
            End Get
        End Property

        Public Function ToArray() As T()
            Dim result(mItems.Count - 1) As T
            mItems.CopyTo(result)
            Return result
        End Function

        Public Sub CopyTo(array() As T, arrayIndex As Integer) Implements ICollection(Of T).CopyTo
            mItems.CopyTo(array, arrayIndex)
        End Sub

        Private ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of T).IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return mItems.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>A set of distinct items, enumerated in sorted order.</summary>
    Public Class OrderedSet(Of T)
        Implements ICollection(Of T)

        Private ReadOnly mItems As SortedSet(Of T)

        Public Sub New()
            mItems = New SortedSet(Of T)(Comparer(Of T).Default)
        End Sub

        ''' <summary>Adds the item; returns True when it was in the set already.</summary>
        Public Function Add(item As T) As Boolean
            ' SortedSet.Add keeps the stored item when one comparing equal is present, whereas
            ' PowerCollections replaces it with the item passed in.
            Return Not mItems.Add(item)
        End Function

        Private Sub AddItem(item As T) Implements ICollection(Of T).Add
            mItems.Add(item)
        End Sub

        Public Function Contains(item As T) As Boolean Implements ICollection(Of T).Contains
            Return mItems.Contains(item)
        End Function

        Public Function Remove(item As T) As Boolean Implements ICollection(Of T).Remove
            Return mItems.Remove(item)
        End Function

        Public Sub Clear() Implements ICollection(Of T).Clear
            mItems.Clear()
        End Sub

        Public ReadOnly Property Count As Integer Implements ICollection(Of T).Count
            Get
                Return mItems.Count
            End Get
        End Property

        ''' <summary>Runs the action for each item, in sorted order.</summary>
        Public Sub ForEach(action As Action(Of T))
            For Each item In mItems
                action(item)
            Next
        End Sub

        Public Sub CopyTo(array() As T, arrayIndex As Integer) Implements ICollection(Of T).CopyTo
            mItems.CopyTo(array, arrayIndex)
        End Sub

        Private ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of T).IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return mItems.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace
