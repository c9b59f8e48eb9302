''' <summary>
''' Tree column whose cells colour each row by the Level of its clsTransMemoryGridItem. Level-1 rows
''' get a khaki background and are painted as wide as the grid. Deeper rows get light blue, and
''' negative row indexes are passed to the base paint unchanged.
''' </summary>
Public Class clsDgvTransMemTreeColumn
  Inherits TreeGridViewVirtual.TreeGridColumn

  Public Sub New()
    MyBase.New()
    CellTemplate = New clsDgvTransMemTreeCell

  End Sub

  Public Overrides Function Clone() As Object
    Dim dataGridViewColumn As clsDgvTransMemTreeColumn = CType(MyBase.Clone, clsDgvTransMemTreeColumn)
    Return dataGridViewColumn
  End Function

End Class

Public Class clsDgvTransMemTreeCell
  Inherits TreeGridViewVirtual.TreeGridCell

  Public Sub New()
  End Sub

  Protected Overrides Sub Paint(graphics As System.Drawing.Graphics, clipBounds As System.Drawing.Rectangle, cellBounds As System.Drawing.Rectangle, rowIndex As Integer, cellState As System.Windows.Forms.DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As System.Windows.Forms.DataGridViewCellStyle, advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, paintParts As System.Windows.Forms.DataGridViewPaintParts)
    If rowIndex >= 0 Then
      ' The node must be a clsTransMemoryGridItem, or this line throws.
      Dim level As Integer = CType(GetVirtualNode(DataGridView, rowIndex), clsTransMemoryGridItem).Level
      If level = 1 Then
        cellStyle.BackColor = Color.Khaki
        ' The bounds grow to the grid width minus 2 (798 pixels in an 800-pixel grid), so the base
        ' paint gets a cell spanning the grid.
        cellBounds.Width = DataGridView.Width - 2
      Else
        cellStyle.BackColor = Color.LightBlue
      End If
    End If
    MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
  End Sub
End Class
