''' <summary>
''' Paints a Boolean filter flag as a centred icon and flips it by left click or Space, for all
''' selected rows at once. It reads its icons, hit band and right-border switch from an owning
''' clsDgvFilterColumn. ImageFilter shows for True and ImageUnfilter otherwise. Nothing formats as
''' False, matching the Boolean FormattedValueType.
''' </summary>
Friend Class clsDgvFilterCell
  Inherits DataGridViewCell

  Public Sub New()
    MyBase.New()
  End Sub

  Public Overrides ReadOnly Property FormattedValueType As Type
    Get
      Return GetType(Boolean)
    End Get
  End Property

  Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, valueTypeConverter As System.ComponentModel.TypeConverter, formattedValueTypeConverter As System.ComponentModel.TypeConverter, context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object
    If value Is Nothing Then
      Return False
    Else
      Return MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
    End If
  End Function

  Protected Overrides Sub OnMouseClick(e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
    Try
      MyBase.OnMouseClick(e)
      Dim clm = CType(OwningColumn, clsDgvFilterColumn)
      ' e.X is cell-relative. A left click between ImageLeft and ImageRight negates the clicked
      ' row's value. If that row is selected, the one result is written to every selected row;
      ' clicking a True row in a selection of three sets all three to False. Otherwise only the
      ' clicked row changes.
      If e.Button = MouseButtons.Left AndAlso e.X >= clm.ImageLeft AndAlso e.X < clm.ImageRight Then
        Dim val = CBool(Not GetValue(e.RowIndex))
        If DataGridView.Rows(e.RowIndex).Selected Then
          For Each Row As DataGridViewRow In DataGridView.SelectedRows
            SetValue(Row.Index, val)
            DataGridView.InvalidateCell(ColumnIndex, Row.Index)
          Next
        Else
          SetValue(e.RowIndex, val)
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
      ' Space applies the negation of the first row enumerated from SelectedRows to all of them.
      If e.KeyCode = Keys.Space Then
        Dim firstRow = True
        Dim val As Boolean
        For Each Row As DataGridViewRow In DataGridView.SelectedRows
          If firstRow Then
            val = CBool(Not GetValue(Row.Index))
            firstRow = False
          End If
          SetValue(Row.Index, val)
          DataGridView.InvalidateCell(ColumnIndex, Row.Index)
        Next
      End If
    Catch ex As Exception
      Using frm As New frmError
        frm.ShowError(ex, "Error in Checkbox cell")
      End Using
    End Try
  End Sub

  Protected Overrides Sub Paint(graphics As System.Drawing.Graphics, clipBounds As System.Drawing.Rectangle, cellBounds As System.Drawing.Rectangle, rowIndex As Integer, elementState As System.Windows.Forms.DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As System.Windows.Forms.DataGridViewCellStyle, advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, paintParts As System.Windows.Forms.DataGridViewPaintParts)
    If rowIndex >= 0 Then
      Dim col = TryCast(OwningColumn, clsDgvFilterColumn)
      Dim cellIcon As Icon = Nothing
      ' The container scopes the clip to this cell, and EndContainer restores the previous state.
      ' Rows with a negative index are skipped.
      Dim container = graphics.BeginContainer
      graphics.SetClip(cellBounds)

      If (elementState And DataGridViewElementStates.Selected) <> 0 Then
        graphics.Clear(cellStyle.SelectionBackColor)
      Else
        graphics.Clear(cellStyle.BackColor)
      End If

      ' The right border is left out unless the column's ShowRightBorder is True.
      If col IsNot Nothing AndAlso Not col.ShowRightBorder Then
        advancedBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.None
      End If

      MyBase.PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle)

      If col IsNot Nothing Then
        If CBool(value) Then
          cellIcon = col.ImageFilter
        Else
          cellIcon = col.ImageUnfilter
        End If
      End If

      If cellIcon IsNot Nothing Then
        ' Convert.ToInt32 rounds halves to even. With Y 40, height 21 and a 16-pixel icon, (40 +
        ' 61 - 16) / 2 = 42.5 becomes 42.
        graphics.DrawIcon(cellIcon, cellBounds.X + col.ImageLeft,
                          Convert.ToInt32((cellBounds.Y + cellBounds.Bottom - cellIcon.Height) / 2))
      End If
      graphics.EndContainer(container)
    End If
  End Sub

End Class
