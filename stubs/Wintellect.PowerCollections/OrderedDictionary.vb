' Stand-in for Wintellect.PowerCollections.OrderedDictionary(Of TKey, TValue): a dictionary
' whose keys (and values) are enumerated in sorted key order. Only the members MultiLang calls.
Namespace Wintellect.PowerCollections

    Public Class OrderedDictionary(Of TKey, TValue)
        Implements IEnumerable(Of KeyValuePair(Of TKey, TValue))

        Private ReadOnly mMap As New SortedDictionary(Of TKey, TValue)()

        Public Sub Add(key As TKey, value As TValue)
            mMap.Add(key, value)
        End Sub

        Public Function ContainsKey(key As TKey) As Boolean
            Return mMap.ContainsKey(key)
        End Function

        Default Public Property Item(key As TKey) As TValue
            Get
                Return mMap(key)
            End Get
            Set(value As TValue)
                mMap(key) = value
            End Set
        End Property

        Public Sub Clear()
            mMap.Clear()
        End Sub

        ''' <summary>The keys in sorted order.</summary>
        Public ReadOnly Property Keys As ICollection(Of TKey)
            Get
                Return mMap.Keys
            End Get
        End Property

        ''' <summary>The values in the sorted order of their keys.</summary>
        Public ReadOnly Property Values As ICollection(Of TValue)
            Get
                Return mMap.Values
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return mMap.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of TKey, TValue)) Implements IEnumerable(Of KeyValuePair(Of TKey, TValue)).GetEnumerator
            Return mMap.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace
