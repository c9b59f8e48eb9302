' Provides a text column whose cells widen themselves when their row is bound to a
' clsActionListItem whose initial state is asNotApplicable. Such a cell is painted out to the
' grid's width on a light yellow background, so its text can run across the row. Rows bound to
' anything else paint as ordinary text cells, and negative row indexes paint nothing.
Imports System.Windows.Forms
Imports System.Drawing


Public Class clsDgvMergingTextColumn
  Inherits DataGridViewTextBoxColumn

  Public Sub New()
    MyBase.New()

    ' The grid clones every cell of this column from this template, so all of them use the merging
    ' paint.
    MyBase.CellTemplate = New clsDgvMergingTextCell()
  End Sub


  '   ==================================================================================================


  'Methods:

  Public Overrides Function Clone() As Object

    ' The base Clone creates an instance of the runtime column type, which is why this cast
    ' succeeds.
    Return DirectCast(MyBase.Clone(), clsDgvMergingTextColumn)

  End Function 'Clone


End Class 'clsDgvMergingTextColumn


Public Class clsDgvMergingTextCell
  Inherits DataGridViewTextBoxCell


  '   ==================================================================================================


  Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer, cellState As DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As DataGridViewCellStyle, advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)

    If rowIndex >= 0 Then

      Dim ActionItem = TryCast(Me.DataGridView.Rows(rowIndex).DataBoundItem, clsActionListItem)
      If ActionItem Is Nothing Then
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
      Else
        If ActionItem.InitialState = clsActionListItem.enumActionState.asNotApplicable Then
          ' Stretches the painted area from this cell's left edge to the grid's width less 2
          ' pixels, so the text can extend over the columns to its right.
          cellBounds.Width = Me.DataGridView.Width - 2
          cellStyle.BackColor = Color.LightGoldenrodYellow
          MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
        Else
          MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
        End If
      End If

    End If

  End Sub 'Paint

End Class 'clsDgvMergingTextCell
