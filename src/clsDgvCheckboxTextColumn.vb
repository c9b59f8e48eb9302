''' <summary>
''' Draws a text cell with a check icon at its left edge, and toggles its clsBooleanAndText value
''' when the icon is clicked or Space is pressed. clsDgvCheckboxTextColumn supplies the two icons
''' and the icon's horizontal band, placed three pixels inside the inherited left padding.
''' clsDgvCheckboxTextCell uses that band for hit testing. Before painting, it widens the left
''' padding to ImageRight so the text starts after the icon. Each toggle writes the value back,
''' invalidates the cell and raises CellValueChanged.
''' </summary>
Public Class clsDgvCheckboxTextColumn
  Inherits DataGridViewTextBoxColumn

  Private mImageUnchecked As Icon
  Private mImageChecked As Icon

  Public Sub New()
    MyBase.New()
    CellTemplate = New clsDgvCheckboxTextCell

    mImageUnchecked = ProjectResources.UnChecked
    mImageChecked = ProjectResources.Checked

  End Sub

  Public ReadOnly Property ImageUnchecked() As Icon
    Get
      Return mImageUnchecked
    End Get
  End Property

  Public ReadOnly Property ImageChecked() As Icon
    Get
      Return mImageChecked
    End Get
  End Property

  Public ReadOnly Property ImageWidth() As Integer
    Get
      Return Me.mImageChecked.Size.Width
    End Get
  End Property

  ''' <summary>
  ''' With a left padding of 0 and a 16-pixel icon, ImageLeft is 3 and ImageRight 19, so clicks at X
  ''' 3 through 18 toggle.
  ''' </summary>
  Public ReadOnly Property ImageLeft() As Integer
    Get
      Return Me.InheritedStyle.Padding.Left + 3
    End Get
  End Property

  Public ReadOnly Property ImageRight() As Integer
    Get
      Return ImageLeft + Me.mImageChecked.Size.Width
    End Get
  End Property

  ''' <summary>
  ''' Copies the icon references so a cloned column shows the same images.
  ''' </summary>
  Public Overrides Function Clone() As Object
    Dim dataGridViewColumn As clsDgvCheckboxTextColumn = CType(MyBase.Clone(), clsDgvCheckboxTextColumn)
    dataGridViewColumn.mImageUnchecked = Me.mImageUnchecked
    dataGridViewColumn.mImageChecked = Me.mImageChecked
    Return dataGridViewColumn
  End Function

End Class

Friend Class clsDgvCheckboxTextCell
  Inherits DataGridViewTextBoxCell

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Unlike clsDgvCheckboxCell, any mouse button inside the band toggles, and only the clicked row
  ''' changes. The value object's Toggle is called, then the object is stored back with SetValue and
  ''' announced through RaiseCellValueChanged.
  ''' </summary>
  Protected Overrides Sub OnMouseClick(e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
    Try
      MyBase.OnMouseClick(e)
      Dim clm = CType(OwningColumn, clsDgvCheckboxTextColumn)
      If e.X >= clm.ImageLeft AndAlso e.X < clm.ImageRight Then
        Dim val As clsBooleanAndText = CType(Me.GetValue(e.RowIndex), clsBooleanAndText)
        val.Toggle()
        SetValue(e.RowIndex, val)
        Me.DataGridView.InvalidateCell(e.ColumnIndex, e.RowIndex)
        Me.RaiseCellValueChanged(New DataGridViewCellEventArgs(e.ColumnIndex, e.RowIndex))
      End If
    Catch ex As Exception
      Using frm As New frmError
        frm.ShowError(ex, "Error in Checkbox-Text cell")
      End Using
    End Try
  End Sub

  ''' <summary>
  ''' Each selected row is toggled on its own, so a mixed selection stays mixed with every state
  ''' inverted.
  ''' </summary>
  Protected Overrides Sub OnKeyDown(e As System.Windows.Forms.KeyEventArgs, rowIndex As Integer)
    Try
      MyBase.OnKeyDown(e, rowIndex)
      If e.KeyCode = Keys.Space Then
        For Each Row As DataGridViewRow In Me.DataGridView.SelectedRows
          Dim val As clsBooleanAndText = CType(Me.GetValue(Row.Index), clsBooleanAndText)
          val.Toggle()
          SetValue(Row.Index, val)
          Me.DataGridView.InvalidateCell(Me.ColumnIndex, Row.Index)
          Me.RaiseCellValueChanged(New DataGridViewCellEventArgs(Me.ColumnIndex, Row.Index))
        Next
      End If
    Catch ex As Exception
      Using frm As New frmError
        frm.ShowError(ex, "Error in Checkbox-Text cell")
      End Using
    End Try
  End Sub

  Protected Overrides Sub Paint(graphics As System.Drawing.Graphics, clipBounds As System.Drawing.Rectangle, cellBounds As System.Drawing.Rectangle, rowIndex As Integer, cellState As System.Windows.Forms.DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As System.Windows.Forms.DataGridViewCellStyle, advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, paintParts As System.Windows.Forms.DataGridViewPaintParts)
    Dim val As clsBooleanAndText = TryCast(value, clsBooleanAndText)
    Dim clm = TryCast(OwningColumn, clsDgvCheckboxTextColumn)
    Dim cellIcon As Icon = Nothing

    ' Cells whose value isn't a clsBooleanAndText, or whose column isn't a
    ' clsDgvCheckboxTextColumn, are not painted at all.
    If val IsNot Nothing AndAlso clm IsNot Nothing Then
      ' Replacing the left padding with ImageRight makes the base paint start the text past the
      ' icon. The base receives val.Text, not the value object.
      cellStyle.Padding = New Padding(clm.ImageRight, cellStyle.Padding.Top, cellStyle.Padding.Right, cellStyle.Padding.Bottom)
      MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, val.Text, val.Text, errorText, cellStyle, advancedBorderStyle, paintParts)
      If val.BooleanValue Then
        cellIcon = clm.ImageChecked
      Else
        cellIcon = clm.ImageUnchecked
      End If

      If cellIcon IsNot Nothing Then
        'create container so that new clip and transform matrix can be applied.
        Dim container = graphics.BeginContainer
        'Set clip so that it does not paint over the drop down area.
        graphics.SetClip(cellBounds)
        ' The icon is drawn after the text so it sits on top at ImageLeft, vertically centred as Y
        ' + (cell height - icon height) / 2.
        graphics.DrawIcon(cellIcon, cellBounds.X + clm.ImageLeft,
                         CInt((cellBounds.Y + cellBounds.Bottom - cellIcon.Height) / 2))
        'we are done so give back graphic container
        graphics.EndContainer(container)
      End If

    End If
  End Sub

End Class
