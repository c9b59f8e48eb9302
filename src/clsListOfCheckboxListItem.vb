' A list of check-box items with text lookup: Find returns the first item the text-compare
' predicate matches, or Nothing, and Contains tests that result.
Option Strict On

Imports System.Collections.Generic

Friend Class clsListOfCheckboxListItem
  Inherits List(Of clsCheckboxListItem)

  Public Shadows Function Contains(Text As String) As Boolean
    Return Me.Find(Text) IsNot Nothing
  End Function

  Public Shadows Function Find(Text As String) As clsCheckboxListItem
    Find = MyBase.Find(AddressOf New clsCheckboxListItemTextCompare(Text).Matches)
  End Function
End Class
