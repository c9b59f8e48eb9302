' Stand-in for Wintellect.PowerCollections.MultiDictionary(Of TKey, TValue) and
' OrderedMultiDictionary(Of TKey, TValue): dictionaries that hold several values per key.
' A key exists while it has at least one value. Reading the indexer for a missing key gives an
' empty collection; the collection it gives is a live view (adding to it adds to the dictionary).
' Only the members MultiLang calls.
Namespace Wintellect.PowerCollections

    ''' <summary>The common part: each key maps to the list of its values.</summary>
    Public MustInherit Class MultiDictionaryBase(Of TKey, TValue)
        Implements IEnumerable(Of KeyValuePair(Of TKey, ICollection(Of TValue)))

        Private ReadOnly mMap As IDictionary(Of TKey, List(Of TValue))
        Private ReadOnly mAllowDuplicateValues As Boolean
        Private ReadOnly mValueComparison As Comparison(Of TValue)

        ''' <param name="valueComparison">Keeps each key's values in this order; Nothing keeps them in the order added.</param>
        Protected Sub New(map As IDictionary(Of TKey, List(Of TValue)), allowDuplicateValues As Boolean, valueComparison As Comparison(Of TValue))
            mMap = map
            mAllowDuplicateValues = allowDuplicateValues
            mValueComparison = valueComparison
        End Sub

        ''' <summary>Adds a value to a key. Without duplicate values, a value equal to one the key holds replaces it.</summary>
        Public Sub Add(key As TKey, value As TValue)
            Dim values As List(Of TValue) = Nothing
            If Not mMap.TryGetValue(key, values) Then
                values = New List(Of TValue)()
                mMap.Add(key, values)
            End If
            If Not mAllowDuplicateValues Then
                Dim i = IndexOfValue(values, value)
                If i >= 0 Then
                    values(i) = value
                    Return
                End If
            End If
            If mValueComparison Is Nothing Then
                values.Add(value)
            Else
                ' after the last value that sorts equal or lower
                Dim pos = values.Count
                While pos > 0 AndAlso mValueComparison(values(pos - 1), value) > 0
                    pos -= 1
                End While
                values.Insert(pos, value)
            End If
        End Sub

        Private Function IndexOfValue(values As List(Of TValue), value As TValue) As Integer
            For i = 0 To values.Count - 1
                If ValuesEqual(values(i), value) Then Return i
            Next
            Return -1
        End Function

        Private Function ValuesEqual(a As TValue, b As TValue) As Boolean
            If mValueComparison IsNot Nothing Then Return mValueComparison(a, b) = 0
            Return EqualityComparer(Of TValue).Default.Equals(a, b)
        End Function

        Public Sub AddMany(key As TKey, values As IEnumerable(Of TValue))
            For Each v In values
                Add(key, v)
            Next
        End Sub

        ''' <summary>Removes one value from a key; the key goes when its last value goes.</summary>
        Public Function Remove(key As TKey, value As TValue) As Boolean
            Dim values As List(Of TValue) = Nothing
            If Not mMap.TryGetValue(key, values) Then Return False
            Dim i = IndexOfValue(values, value)
            If i < 0 Then Return False
            values.RemoveAt(i)
            If values.Count = 0 Then mMap.Remove(key)
            Return True
        End Function

        ''' <summary>Removes a key with all its values.</summary>
        Public Function Remove(key As TKey) As Boolean
            Return mMap.Remove(key)
        End Function

        Public Function ContainsKey(key As TKey) As Boolean
            Return mMap.ContainsKey(key)
        End Function

        Public Function Contains(key As TKey, value As TValue) As Boolean
            Dim values As List(Of TValue) = Nothing
            Return mMap.TryGetValue(key, values) AndAlso IndexOfValue(values, value) >= 0
        End Function

        Public Sub Clear()
            mMap.Clear()
        End Sub

        ''' <summary>The number of keys.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Return mMap.Count
            End Get
        End Property

        Public ReadOnly Property Keys As ICollection(Of TKey)
            Get
                Return mMap.Keys
            End Get
        End Property

        ''' <summary>The values of a key (empty when the key is missing), as a live view. Setting it replaces the key's values.</summary>
        Default Public Property Item(key As TKey) As ICollection(Of TValue)
            Get
                Return New ValuesOfKey(Me, key)
            End Get
            Set(value As ICollection(Of TValue))
                Dim newValues = New List(Of TValue)(value)
                mMap.Remove(key)
                AddMany(key, newValues)
            End Set
        End Property

        Private Function ValuesOf(key As TKey) As List(Of TValue)
            Dim values As List(Of TValue) = Nothing
            If mMap.TryGetValue(key, values) Then Return values
            Return New List(Of TValue)()
        End Function

        Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of TKey, ICollection(Of TValue))) Implements IEnumerable(Of KeyValuePair(Of TKey, ICollection(Of TValue))).GetEnumerator
            Return Pairs().GetEnumerator()
        End Function

        Private Iterator Function Pairs() As IEnumerable(Of KeyValuePair(Of TKey, ICollection(Of TValue)))
            For Each key In mMap.Keys
                Yield New KeyValuePair(Of TKey, ICollection(Of TValue))(key, New ValuesOfKey(Me, key))
            Next
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>The values of one key, read from and written to the dictionary.</summary>
        Private NotInheritable Class ValuesOfKey
            Implements ICollection(Of TValue)

            Private ReadOnly mOwner As MultiDictionaryBase(Of TKey, TValue)
            Private ReadOnly mKey As TKey

            Public Sub New(owner As MultiDictionaryBase(Of TKey, TValue), key As TKey)
                mOwner = owner
                mKey = key
            End Sub

            Public ReadOnly Property Count As Integer Implements ICollection(Of TValue).Count
                Get
                    Return mOwner.ValuesOf(mKey).Count
                End Get
            End Property

            Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of TValue).IsReadOnly
                Get
                    Return False
                End Get
            End Property

            Public Sub Add(item As TValue) Implements ICollection(Of TValue).Add
                mOwner.Add(mKey, item)
            End Sub

            Public Sub Clear() Implements ICollection(Of TValue).Clear
                mOwner.Remove(mKey)
            End Sub

            Public Function Contains(item As TValue) As Boolean Implements ICollection(Of TValue).Contains
                Return mOwner.Contains(mKey, item)
            End Function

            Public Sub CopyTo(array() As TValue, arrayIndex As Integer) Implements ICollection(Of TValue).CopyTo
                mOwner.ValuesOf(mKey).CopyTo(array, arrayIndex)
            End Sub

            Public Function Remove(item As TValue) As Boolean Implements ICollection(Of TValue).Remove
                Return mOwner.Remove(mKey, item)
            End Function

            Public Function GetEnumerator() As IEnumerator(Of TValue) Implements IEnumerable(Of TValue).GetEnumerator
                Return mOwner.ValuesOf(mKey).GetEnumerator()
            End Function

            Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
                Return GetEnumerator()
            End Function
        End Class
    End Class

    ''' <summary>Several values per key; keys and values in the order added.</summary>
    Public Class MultiDictionary(Of TKey, TValue)
        Inherits MultiDictionaryBase(Of TKey, TValue)

        Public Sub New(allowDuplicateValues As Boolean)
            MyBase.New(New Dictionary(Of TKey, List(Of TValue))(), allowDuplicateValues, Nothing)
        End Sub
    End Class

    ''' <summary>Several values per key; keys enumerated in sorted order, each key's values sorted too
    ''' (when the value type can be compared; otherwise in the order added).</summary>
    Public Class OrderedMultiDictionary(Of TKey, TValue)
        Inherits MultiDictionaryBase(Of TKey, TValue)

        Public Sub New(allowDuplicateValues As Boolean)
            Me.New(allowDuplicateValues, AddressOf Comparer(Of TKey).Default.Compare, DefaultValueComparison())
        End Sub

        Public Sub New(allowDuplicateValues As Boolean, keyComparison As Comparison(Of TKey), valueComparison As Comparison(Of TValue))
            MyBase.New(New SortedDictionary(Of TKey, List(Of TValue))(Comparer(Of TKey).Create(keyComparison)), allowDuplicateValues, valueComparison)
        End Sub

        Private Shared Function DefaultValueComparison() As Comparison(Of TValue)
            If GetType(IComparable(Of TValue)).IsAssignableFrom(GetType(TValue)) OrElse GetType(IComparable).IsAssignableFrom(GetType(TValue)) Then
                Return AddressOf Comparer(Of TValue).Default.Compare
            End If
            Return Nothing
        End Function
    End Class

End Namespace
