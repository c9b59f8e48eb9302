' Provides a checkbox column that draws a tick icon in checked cells and leaves unchecked cells
' blank. The base checkbox cell still holds the value and takes part in painting, but its box
' glyph is excluded. The cell then clears its own area, draws borders without a right edge and
' centres the column's icon when the value is True. ImageTrue can be replaced on the column, and
' Clone carries it over.
Imports System.Windows.Forms


Public Class clsDgvTickOrNothingColumn
  Inherits DataGridViewCheckBoxColumn


  '   =========================================================================================


  Private mImageTrue As System.Drawing.Icon = ProjectResources.CheckMarkSmallIcon


  '   =========================================================================================


  Public Sub New()
    MyBase.New()

    ' The grid clones every cell from this template, so all cells in the column paint the
    ' tick-or-nothing way.
    MyBase.CellTemplate = New clsDgvTickOrNothingCell()
  End Sub  'New


  '   =========================================================================================


  Public Property ImageTrue As System.Drawing.Icon
    Get
      Return mImageTrue
    End Get
    Set(value As System.Drawing.Icon)

      mImageTrue = value

    End Set
  End Property  'Image


  '   =========================================================================================


  Public Overrides Function Clone() As Object

    Dim Result As clsDgvTickOrNothingColumn

    Result = DirectCast(MyBase.Clone(), clsDgvTickOrNothingColumn)
    ' The base Clone does not know this field, so the icon reference is copied explicitly and
    ' shared with the clone.
    Result.mImageTrue = mImageTrue

    Return Result

  End Function  'Clone


End Class 'clsDgvTickOrNothingColumn


Public Class clsDgvTickOrNothingCell
  Inherits DataGridViewCheckBoxCell


  '   =========================================================================================


  ''' <summary>
  ''' Overridden to paint a tick icon for checked cells and nothing for unchecked cells.
  ''' </summary>
  ''' 
  Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer, elementState As DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As DataGridViewCellStyle, advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)

    If rowIndex >= 0 Then
      ' Masking out ContentBackground and ContentForeground stops the base class from drawing the
      ' checkbox glyph while it still paints the remaining parts.
      Dim PaintParts_ As DataGridViewPaintParts = paintParts _
                                                  And Not (DataGridViewPaintParts.ContentBackground _
                                                   Or DataGridViewPaintParts.ContentForeground)

      MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, elementState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, PaintParts_)

      '================================

      Dim Column As clsDgvTickOrNothingColumn = Nothing
      Dim Icon As Drawing.Icon = Nothing

      Column = TryCast(OwningColumn, clsDgvTickOrNothingColumn)

      If Column IsNot Nothing Then
        ' CBool turns a Nothing value into False, so a cell without a value stays blank.
        If CBool(value) Then
          Icon = Column.ImageTrue
        Else
          Icon = Nothing
        End If
      End If

      Dim StateSave = graphics.BeginContainer() 'save the original state of the graphics object  
      graphics.SetClip(cellBounds)
      ' Clear fills the whole clipped cell, which covers anything the base call painted, so only
      ' the border and icon remain visible.
      If (elementState And DataGridViewElementStates.Selected) <> DataGridViewElementStates.None Then
        graphics.Clear(cellStyle.SelectionBackColor)
      Else
        graphics.Clear(cellStyle.BackColor)
      End If

      advancedBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.None
      PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle)

      'Centre the image in the Cell
      If Icon IsNot Nothing Then
        ' Centred in both directions. For example, left 100, right 140 and width 16 give x =
        ' (100+140−16)/2 = 112.
        graphics.DrawIcon(Icon,
                          CInt((cellBounds.Left + cellBounds.Right - Icon.Width) / 2),
                          CInt((cellBounds.Top + cellBounds.Bottom - Icon.Height) / 2))
      End If

      ' Ending the container removes the clip set above.
      graphics.EndContainer(StateSave) 'restore the original state of the graphics object
    End If  'Row >= 0

  End Sub 'Paint


End Class 'clsDgvTickOrNothingCell
