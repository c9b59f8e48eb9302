' Enumerable table of translation-memory rows, read by position or Select filter; the interface
' has no add, find or update member.
Imports System.Collections

Interface IGdbTranslationMemory
    Inherits IEnumerable

    ReadOnly Property Count() As Integer
    Default ReadOnly Property Item(ByVal index As Integer) As IGdbTranslationMemoryRow
    ReadOnly Property Rows() As Data.DataRowCollection
    Sub Clear()
    Function [Select](ByVal filterExpression As String) As IGdbTranslationMemoryRow()

End Interface
