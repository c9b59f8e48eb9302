' Draws a Boolean grid column as a centred checked or unchecked icon and flips values by left
' click or Space. A click or Space flips all selected rows together. clsDgvCheckboxColumn holds
' the two icons, the right-border switch and the icon's horizontal band. clsDgvCheckboxCell reads
' those through OwningColumn, both to paint and to decide whether a click hit the icon. The
' constructor installs the cell as CellTemplate, so new rows get it.
Imports System.ComponentModel

Public Class clsDgvCheckboxColumn
  Inherits DataGridViewColumn

  Private mImageUnchecked As Icon
  Private mImageChecked As Icon
  Private mShowRightBorder As Boolean

  Public Sub New()
    MyBase.New()
    CellTemplate = New clsDgvCheckboxCell

    ' Both icons can be replaced through the properties below, which Browsable(False) keeps out of
    ' the property grid.
    mImageUnchecked = ProjectResources.UnChecked
    mImageChecked = ProjectResources.Checked
    mShowRightBorder = False
  End Sub

  <Browsable(False)>
  Public Property ImageUnchecked() As Icon
    Get
      Return mImageUnchecked
    End Get
    Set(ByVal value As Icon)
      mImageUnchecked = value
    End Set
  End Property

  <Browsable(False)>
  Public Property ImageChecked() As Icon
    Get
      Return mImageChecked
    End Get
    Set(ByVal value As Icon)
      mImageChecked = value
    End Set
  End Property

  ''' <summary>
  ''' Width, position and hit band all come from the checked icon, so both states are measured with
  ''' its size.
  ''' </summary>
  Public ReadOnly Property ImageWidth() As Integer
    Get
      Return Me.mImageChecked.Size.Width
    End Get
  End Property

  ''' <summary>
  ''' Integer division centres the icon: for a 50-pixel column and a 16-pixel icon, (50 - 16) \ 2 =
  ''' 17, ImageRight is 33, and clicks at X 17 through 32 hit it.
  ''' </summary>
  Public ReadOnly Property ImageLeft() As Integer
    Get
      Return (Width - Me.mImageChecked.Size.Width) \ 2
    End Get
  End Property

  Public ReadOnly Property ImageRight() As Integer
    Get
      Return ImageLeft + Me.mImageChecked.Size.Width
    End Get
  End Property

  Public Property ShowRightBorder() As Boolean
    Get
      Return mShowRightBorder
    End Get
    Set(ByVal value As Boolean)
      mShowRightBorder = value
    End Set
  End Property

  ''' <summary>
  ''' The base Clone doesn't know the private fields, so they are copied here, and the clone shares
  ''' the same Icon objects.
  ''' </summary>
  Public Overrides Function Clone() As Object
    Dim dataGridViewColumn As clsDgvCheckboxColumn = CType(MyBase.Clone(), clsDgvCheckboxColumn)
    dataGridViewColumn.mImageUnchecked = Me.mImageUnchecked
    dataGridViewColumn.mImageChecked = Me.mImageChecked
    dataGridViewColumn.mShowRightBorder = mShowRightBorder

    Return dataGridViewColumn
  End Function

End Class

Friend Class clsDgvCheckboxCell
  Inherits DataGridViewCell

  Public Sub New()
    MyBase.New()
  End Sub

  Public Overrides ReadOnly Property FormattedValueType As Type
    Get
      Return GetType(Boolean)
    End Get
  End Property

  ''' <summary>
  ''' Nothing formats as False, so an empty cell reads as unchecked. Other values go through the
  ''' standard conversion to the Boolean FormattedValueType.
  ''' </summary>
  Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, valueTypeConverter As System.ComponentModel.TypeConverter, formattedValueTypeConverter As System.ComponentModel.TypeConverter, context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object
    If value Is Nothing Then
      Return False
    Else
      Return MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
    End If
  End Function

  ''' <summary>
  ''' e.X is relative to the cell, so it is compared with the column's ImageLeft and ImageRight. The
  ''' new value is the negation of the clicked row's value. If that row is selected, this one value
  ''' goes to every selected row, so a mixed selection ends up uniform. Otherwise only the clicked
  ''' row changes. Errors, including a failed OwningColumn cast, go to frmError.
  ''' </summary>
  Protected Overrides Sub OnMouseClick(e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
    Try
      MyBase.OnMouseClick(e)
      Dim clm = CType(OwningColumn, clsDgvCheckboxColumn)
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

  ''' <summary>
  ''' Every selected row gets the negation of the first row enumerated from SelectedRows, the same
  ''' uniform rule as a click.
  ''' </summary>
  Protected Overrides Sub OnKeyDown(e As System.Windows.Forms.KeyEventArgs, rowIndex As Integer)
    Try
      MyBase.OnKeyDown(e, rowIndex)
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

  ''' <summary>
  ''' Rows with a negative index paint nothing. The container keeps the cell clip from leaking past
  ''' EndContainer.
  ''' </summary>
  Protected Overrides Sub Paint(graphics As System.Drawing.Graphics, clipBounds As System.Drawing.Rectangle, cellBounds As System.Drawing.Rectangle, rowIndex As Integer, elementState As System.Windows.Forms.DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As System.Windows.Forms.DataGridViewCellStyle, advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, paintParts As System.Windows.Forms.DataGridViewPaintParts)
    If rowIndex >= 0 Then
      Dim col = TryCast(OwningColumn, clsDgvCheckboxColumn)
      Dim cellIcon As Icon = Nothing
      Dim container = graphics.BeginContainer
      graphics.SetClip(cellBounds)

      If (elementState And DataGridViewElementStates.Selected) <> 0 Then
        graphics.Clear(cellStyle.SelectionBackColor)
      Else
        graphics.Clear(cellStyle.BackColor)
      End If

      If col IsNot Nothing AndAlso Not col.ShowRightBorder Then
        advancedBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.None
      End If

      MyBase.PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle)

      If col IsNot Nothing Then
        If CBool(value) Then
          cellIcon = col.ImageChecked
        Else
          cellIcon = col.ImageUnchecked
        End If
      End If

      If cellIcon IsNot Nothing Then
        ' (Y + Bottom - iconHeight) / 2 equals Y + (cellHeight - iconHeight) / 2. For Y 40, height
        ' 22 and a 16-pixel icon, (40 + 62 - 16) / 2 = 43. CInt rounds halves to even.
        graphics.DrawIcon(cellIcon, cellBounds.X + col.ImageLeft,
                          CInt((cellBounds.Y + cellBounds.Bottom - cellIcon.Height) / 2))
      End If
      graphics.EndContainer(container)
    End If
  End Sub

End Class
