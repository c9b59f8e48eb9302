' Shows enumExtendedCheckboxValue values as icons and lets the user flip the changeable ones. The
' column adds ImageTrue, ImageFalse and RaiseClickEvent to the ImageChecked, ImageUnchecked,
' ImageLeft, ImageRight and ShowRightBorder it inherits. The cell reads all of these from its
' OwningColumn when it paints and when it handles input. A left click inside the icon's horizontal
' span either flips the stored value through GetValue and SetValue or, when RaiseClickEvent is
' set, raises CellContentClick instead. Space flips the value only when RaiseClickEvent is off.
Imports System.ComponentModel

''' <summary>
''' Check box column for enumExtendedCheckboxValue: ImageChecked and ImageUnchecked for values the
''' user may change, ImageTrue and ImageFalse for fixed ones, nothing for AlwaysBlank. A click on
''' the icon of a changeable value toggles it, or, with RaiseClickEvent, raises CellContentClick
''' and leaves the change to the grid's owner.
''' </summary>
Public Class clsDgvExtendedCheckboxColumn
  Inherits clsDgvCheckboxColumn

  Private mImageTrue As Icon
  Private mImageFalse As Icon
  Private mRaiseClickEvent As Boolean

  Public Sub New()
    MyBase.New()
    CellTemplate = New clsDgvExtendedCheckboxCell

    ' Default icons for the fixed values; the icons for changeable values come from the base
    ' column.
    mImageTrue = ProjectResources.Checked
    mImageFalse = ProjectResources.UncheckedDisabled
    mRaiseClickEvent = False
  End Sub

  <Browsable(False)>
  Public Property ImageTrue() As Icon
    Get
      Return mImageTrue
    End Get
    Set(ByVal value As Icon)
      mImageTrue = value
    End Set
  End Property

  <Browsable(False)>
  Public Property ImageFalse() As Icon
    Get
      Return mImageFalse
    End Get
    Set(ByVal value As Icon)
      mImageFalse = value
    End Set
  End Property

  Public Property RaiseClickEvent() As Boolean
    Get
      Return mRaiseClickEvent
    End Get
    Set(ByVal value As Boolean)
      mRaiseClickEvent = value
    End Set
  End Property

  Public Overrides Function Clone() As Object
    ' The base Clone does not know these private fields, so they are copied by hand; otherwise a
    ' cloned column would lose its icons and click mode.
    Dim dataGridViewColumn As clsDgvExtendedCheckboxColumn = CType(MyBase.Clone(), clsDgvExtendedCheckboxColumn)
    dataGridViewColumn.mImageTrue = Me.mImageTrue
    dataGridViewColumn.mImageFalse = Me.mImageFalse
    dataGridViewColumn.mRaiseClickEvent = mRaiseClickEvent
    Return dataGridViewColumn
  End Function

End Class

''' <summary>
''' Cell holding an enumExtendedCheckboxValue. Only values with the MaskEnabled bit change: the
''' click or Space flips their MaskSelected bit.
''' </summary>
Friend Class clsDgvExtendedCheckboxCell
  Inherits DataGridViewCell

  Public Sub New()
    MyBase.New()
  End Sub

  Public Overrides ReadOnly Property FormattedValueType As Type
    Get
      Return GetType(enumExtendedCheckboxValue)
    End Get
  End Property

  Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, valueTypeConverter As System.ComponentModel.TypeConverter, formattedValueTypeConverter As System.ComponentModel.TypeConverter, context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object
    ' An empty cell formats as AlwaysBlank, the value that shows no icon.
    If value Is Nothing Then
      Return enumExtendedCheckboxValue.AlwaysBlank
    Else
      Return CType(value, enumExtendedCheckboxValue)
    End If
  End Function

  Protected Overrides Sub OnMouseClick(e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
    Try
      MyBase.OnMouseClick(e)
      Dim clm = CType(OwningColumn, clsDgvExtendedCheckboxColumn)
      ' Only the x position is tested, relative to the cell, so a click anywhere in height between
      ' ImageLeft and ImageRight counts.
      If e.Button = MouseButtons.Left AndAlso e.X >= clm.ImageLeft AndAlso e.X < clm.ImageRight Then
        If clm.RaiseClickEvent Then
          RaiseCellContentClick(New DataGridViewCellEventArgs(e.ColumnIndex, e.RowIndex))
        Else
          Toggle(e.RowIndex)
        End If
      End If
    Catch ex As Exception
      Using frm As New frmError
        frm.ShowError(ex, "Error in Checkbox cell")
      End Using
    End Try
  End Sub

  Protected Overrides Sub OnKeyDown(e As System.Windows.Forms.KeyEventArgs, rowIndex As Integer)
    Try
      MyBase.OnKeyDown(e, rowIndex)
      Dim clm = CType(OwningColumn, clsDgvExtendedCheckboxColumn)
      If e.KeyCode = Keys.Space AndAlso Not clm.RaiseClickEvent Then
        ' Space toggles every selected row, not just the current one; Toggle skips fixed values,
        ' and when no whole rows are selected nothing changes.
        For Each Row As DataGridViewRow In DataGridView.SelectedRows
          Toggle(Row.Index)
        Next
      End If
    Catch ex As Exception
      Using frm As New frmError
        frm.ShowError(ex, "Error in Checkbox cell")
      End Using
    End Try
  End Sub

  ''' <summary>
  ''' Checked becomes Unchecked and back; fixed values stay.
  ''' </summary>
  Private Sub Toggle(ByVal rowIndex As Integer)
    Dim val As Object = GetValue(rowIndex)
    ' A row without a value has nothing to flip.
    If val Is Nothing Then Return
    Dim ecb As enumExtendedCheckboxValue = CType(val, enumExtendedCheckboxValue)
    ' Only values carrying the MaskEnabled bit change; Xor flips the MaskSelected bit alone and
    ' keeps MaskEnabled and any other bits as they are.
    If (ecb And enumExtendedCheckboxValue.MaskEnabled) <> 0 Then
      SetValue(rowIndex, ecb Xor enumExtendedCheckboxValue.MaskSelected)
      DataGridView.InvalidateCell(ColumnIndex, rowIndex)
    End If
  End Sub

  Protected Overrides Sub Paint(graphics As System.Drawing.Graphics, clipBounds As System.Drawing.Rectangle, cellBounds As System.Drawing.Rectangle, rowIndex As Integer, elementState As System.Windows.Forms.DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As System.Windows.Forms.DataGridViewCellStyle, advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, paintParts As System.Windows.Forms.DataGridViewPaintParts)
    If rowIndex >= 0 Then
      Dim col = TryCast(OwningColumn, clsDgvExtendedCheckboxColumn)
      Dim cellIcon As Icon = Nothing
      Dim container = graphics.BeginContainer
      graphics.SetClip(cellBounds)

      ' The base Paint is not called, so the background is cleared here, in the selection colour
      ' for selected cells.
      If (elementState And DataGridViewElementStates.Selected) <> 0 Then
        graphics.Clear(cellStyle.SelectionBackColor)
      Else
        graphics.Clear(cellStyle.BackColor)
      End If

      ' The border style is changed before PaintBorder so that the right line is left out when
      ' ShowRightBorder is off.
      If col IsNot Nothing AndAlso Not col.ShowRightBorder Then
        advancedBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.None
      End If

      MyBase.PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle)

      If col IsNot Nothing AndAlso value IsNot Nothing Then
        ' Any value that matches none of these cases, such as AlwaysBlank, leaves cellIcon Nothing
        ' and the cell shows only background and border.
        Select Case CType(value, enumExtendedCheckboxValue)
          Case enumExtendedCheckboxValue.Checked
            cellIcon = col.ImageChecked
          Case enumExtendedCheckboxValue.Unchecked
            cellIcon = col.ImageUnchecked
          Case enumExtendedCheckboxValue.AlwaysTrue
            cellIcon = col.ImageTrue
          Case enumExtendedCheckboxValue.AlwaysFalse
            cellIcon = col.ImageFalse
        End Select
      End If

      If cellIcon IsNot Nothing Then
        ' col cannot be Nothing here, because cellIcon is only set when col exists; the icon sits
        ' ImageLeft pixels from the cell's left edge and is centred vertically.
        graphics.DrawIcon(cellIcon, cellBounds.X + col.ImageLeft,
                          CInt((cellBounds.Y + cellBounds.Bottom - cellIcon.Height) / 2))
      End If
      graphics.EndContainer(container)
    End If
  End Sub

End Class
