''' <summary>
''' Text column whose cells show the row's StringId instead of the stored cell value.
''' </summary>
Public Class clsDgvStringIdColumn
  Inherits DataGridViewTextBoxColumn

  Public Sub New()
    MyBase.New()
    CellTemplate = New clsDgvStringIdCell
  End Sub

  Public Overrides Function Clone() As Object
    Dim dataGridViewColumn = CType(MyBase.Clone, clsDgvStringIdColumn)
    Return dataGridViewColumn
  End Function

End Class

Public Class clsDgvStringIdCell
  Inherits DataGridViewTextBoxCell

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' The value argument is ignored. The text is the StringId of the row from GetVirtualNode, shown
  ''' only when IsEnabled accepts the row's NodeType and the id isn't -1. For example, 42 shows as
  ''' "42", while -1, a negative row index or a missing row gives an empty string.
  ''' </summary>
  Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, valueTypeConverter As System.ComponentModel.TypeConverter, formattedValueTypeConverter As System.ComponentModel.TypeConverter, context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object
    Dim str As String = ""
    If rowIndex >= 0 Then
      Dim row = CType(GetVirtualNode(DataGridView, rowIndex), clsLanguageGridRow)
      If row IsNot Nothing AndAlso IsEnabled(row.NodeType) AndAlso row.StringId <> -1 Then
        str = row.StringId.ToString()
      End If
    End If
    Return str
  End Function

End Class
