Imports System.Windows.Forms


''' <summary>
''' Value of a text-image cell: an action state with the text shown next to its icon; both are fixed
''' at construction.
''' </summary>
Class clsStatusAndText

  Private mStatus As clsActionListItem.enumActionState
  Private mText As String


  Public Sub New(Status As clsActionListItem.enumActionState, Text As String)

    mStatus = Status
    mText = Text

  End Sub


  Public ReadOnly Property Status As clsActionListItem.enumActionState
    Get
      Return mStatus
    End Get
  End Property


  Public ReadOnly Property Text As String
    Get
      Return mText
    End Get
  End Property


End Class 'clsStatusAndText


''' <summary>
''' Text column that draws a done or not-done icon at the left of each cell's text.
''' </summary>
Public Class clsDgvTextImageColumn
  Inherits DataGridViewTextBoxColumn


  '   =========================================================================================


  Private mImageFalse As System.Drawing.Icon = ProjectResources.RedCrossSmall
  Private mImageTrue As System.Drawing.Icon = ProjectResources.CheckMarkSmallIcon


  '   =========================================================================================


  Public Sub New()
    MyBase.New()

    MyBase.CellTemplate = New clsDgvTextImageCell()
  End Sub  'New


  '   =========================================================================================


  Public ReadOnly Property ImageFalse As System.Drawing.Icon
    Get
      Return mImageFalse
    End Get
  End Property


  Public ReadOnly Property ImageTrue As System.Drawing.Icon
    Get
      Return mImageTrue
    End Get
  End Property


  Public ReadOnly Property ImageWidth As Integer
    Get
      ' The check mark width serves as the icon width for both images, so both are assumed to be
      ' the same size.
      Return mImageTrue.Size.Width
    End Get
  End Property


  '   =========================================================================================


  ''' <summary>
  ''' Clones all custom properties in addition to the inherited properties.
  ''' </summary>
  ''' 
  ''' <returns>Returns a cloned object of the <see cref="clsDgvTextImageColumn"/> type with all the custom properties
  ''' of the original column set to it.</returns>
  ''' 
  Public Overrides Function Clone() As Object

    Dim Result As clsDgvTextImageColumn

    Result = DirectCast(MyBase.Clone(), clsDgvTextImageColumn)
    Result.mImageTrue = mImageTrue
    Result.mImageFalse = mImageFalse

    Return Result

  End Function 'Clone


End Class 'clsDgvTextImageColumn


Class clsDgvTextImageCell
  Inherits DataGridViewTextBoxCell


  '   =========================================================================================


  Public Sub New()
    MyBase.New()
  End Sub  'New


  '   =========================================================================================


  Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer, cellState As DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As DataGridViewCellStyle, advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)

    If rowIndex >= 0 Then

      Dim ActionItem = TryCast(Me.DataGridView.Rows(rowIndex).DataBoundItem, clsActionListItem)
      ' Rows whose initial state is asNotApplicable paint nothing here; clsDgvMergingTextCell
      ' widens its cell across the grid for such rows.
      If ActionItem Is Nothing _
      OrElse ActionItem.InitialState <> clsActionListItem.enumActionState.asNotApplicable Then
        Dim Info = TryCast(value, clsStatusAndText)
        Dim Column = TryCast(OwningColumn, clsDgvTextImageColumn)
        Dim Icon As Drawing.Icon = Nothing

        ' Values that are not clsStatusAndText paint nothing, not even background.
        If Info IsNot Nothing _
        AndAlso Column IsNot Nothing Then
          '================================
          'Paint the text
          '   Move the original content over to the right to leave space for the icon

          'The default padding is 3 - but the text must not overlap with the icons (if the text is larger than the cell)
          'The left padding is increased by the width of the checkmark icon so all texts are left-aligned.
          cellStyle.Padding = New Padding(cellStyle.Padding.Left + Column.ImageWidth, cellStyle.Padding.Top, cellStyle.Padding.Right, cellStyle.Padding.Bottom)

          MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, Info.Text, Info.Text, errorText, cellStyle, advancedBorderStyle, paintParts)

          '==============================================
          'Display the icon

          Select Case Info.Status
            Case clsActionListItem.enumActionState.asNotApplicable
              Icon = Nothing
            Case clsActionListItem.enumActionState.asNotDone
              Icon = Column.ImageFalse
            Case clsActionListItem.enumActionState.asDone
              Icon = Column.ImageTrue
          End Select

          If Icon IsNot Nothing Then

            Dim CurrentState = graphics.BeginContainer() 'save the original state of the graphics object
            graphics.SetClip(cellBounds)
            Dim y As Integer = cellBounds.Y + cellBounds.Bottom
            ' Icon is centred vertically and placed at the left edge of the cell, inside the space
            ' the widened padding left free.
            y = CInt((y - Icon.Height) / 2)
            graphics.DrawIcon(Icon, cellBounds.X, y)
            graphics.EndContainer(CurrentState) 'restore the original state of the graphics object

          End If  'Icon IsNot Nothing
        End If  'Info IsNot Nothing AndAlso Column IsNot Nothing

      End If  'Row <> asNotApplicable
    End If  '.rowindex >= 0

  End Sub 'Paint


End Class 'clsDgvTextImageCell
