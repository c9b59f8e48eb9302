' Provides a text column for a translation-memory grid whose cells paint according to the level of
' the row's clsTransMemoryGridItem. On level-1 rows the cell draws no content and keeps only its
' right border setting, so those rows read as unbroken bands. Rows at other levels paint as
' ordinary text cells.
Imports System.Windows.Forms
Imports System.Drawing


Public Class clsDvgTransMemMergeIntoColumn
  Inherits DataGridViewTextBoxColumn

  Public Sub New()
    MyBase.New()

    ' The grid clones every cell from this template.
    MyBase.CellTemplate = New clsDvgTransMemMergeIntoCell()
  End Sub


  '   ==================================================================================================


  Public Overrides Function Clone() As Object

    Return DirectCast(MyBase.Clone(), clsDvgTransMemMergeIntoColumn)

  End Function 'Clone


End Class


Public Class clsDvgTransMemMergeIntoCell
  Inherits DataGridViewTextBoxCell


  '   ==================================================================================================


  Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer, cellState As DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As DataGridViewCellStyle, advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)

    If rowIndex >= 0 Then
      Dim Manager As clsTransMemoryGridItem

      ' There is no check here, so each row must resolve to a clsTransMemoryGridItem that is not
      ' Nothing.
      Manager = GetVirtualNode(DataGridView, rowIndex)
      If Manager.Level = 1 Then
        advancedBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.None
        advancedBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None
        advancedBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
        ' Only the border is painted, with no background or text, and the right border keeps the
        ' style the grid passed in.
        PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle)
      Else

        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)

      End If  'Manager.Level = 1
    End If  'rowIndex >= 0

  End Sub 'Paint


End Class 'clsDvgTransMemMergeIntoCell
