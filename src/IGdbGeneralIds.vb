' Enumerable table of string-ID rows that can be read by position, filtered with a Select
' expression, or looked up by StringID, with the raw DataRowCollection also exposed.
Imports System.Collections

Interface IGdbGeneralIds
    Inherits IEnumerable

    ReadOnly Property Count() As Integer
    Default ReadOnly Property Item(ByVal index As Integer) As IGdbGeneralIdsRow
    ReadOnly Property Rows() As Data.DataRowCollection
    Sub Clear()
    Function [Select](ByVal filterExpression As String) As IGdbGeneralIdsRow()

    Function FindByStringID(ByVal StringID As Integer) As IGdbGeneralIdsRow

End Interface
