' Provides a tree column for the virtual tree grid whose cells show the Name of the
' clsLanguageGridRow behind each row instead of a stored cell value. The column installs the
' custom cell as its template. The cell looks up the row's node through GetVirtualNode each time
' the grid asks for a formatted value.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports TreeGridViewVirtual

Public Class clsDgvMultiLangTreeColumn
  Inherits TreeGridColumn


  '   ==================================================================================================


  Public Sub New()
    CellTemplate = New clsDgvMultiLangTreeCell
  End Sub


  '   ==================================================================================================


  Public Overrides Function Clone() As Object

    ' The base Clone builds the runtime type, so the cast holds.
    Return DirectCast(MyBase.Clone(), clsDgvMultiLangTreeColumn)

  End Function 'Clone

End Class 'clsDgvMultiLangTreeColumn


Public Class clsDgvMultiLangTreeCell
  Inherits TreeGridCell


  '   ==================================================================================================


  Protected Overrides Function GetFormattedValue(value As Object,
                                                  rowIndex As Integer,
                                                  ByRef cellStyle As DataGridViewCellStyle,
                                                  valueTypeConverter As TypeConverter,
                                                  formattedValueTypeConverter As TypeConverter,
                                                  context As DataGridViewDataErrorContexts) As Object

    Dim LoManager As clsLanguageGridRow
    Dim Result = ""

    If rowIndex >= 0 Then
      ' The value argument is ignored and the text comes from the row's node. The result is an
      ' empty string when the index is negative or no node is found.
      LoManager = GetVirtualNode(Me.DataGridView, rowIndex)
      If LoManager IsNot Nothing Then
        Result = LoManager.Name
      End If
    End If

    Return Result

  End Function 'GetFormattedValue

End Class 'clsDgvMultiLangTreeCell
