' Enumerable table of word rows, read by position or Select filter; IGlobalDatabase fills it from
' a word list and writes it back.
Imports System.Collections

Interface IGdbWords
    Inherits IEnumerable

    ReadOnly Property Count() As Integer
    Default ReadOnly Property Item(ByVal index As Integer) As IGdbWordsRow
    ReadOnly Property Rows() As Data.DataRowCollection
    Sub Clear()
    Function [Select](ByVal filterExpression As String) As IGdbWordsRow()

End Interface
