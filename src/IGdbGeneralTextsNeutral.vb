' Enumerable table of text rows that also carry a NeutralID; unlike IGdbGeneralTexts it has no
' add, find or length member.
Imports System.Collections

Interface IGdbGeneralTextsNeutral
    Inherits IEnumerable

    ReadOnly Property Count() As Integer
    Default ReadOnly Property Item(ByVal index As Integer) As IGdbGeneralTextsNeutralRow
    ReadOnly Property Rows() As Data.DataRowCollection
    Sub Clear()
    Function [Select](ByVal filterExpression As String) As IGdbGeneralTextsNeutralRow()
End Interface
