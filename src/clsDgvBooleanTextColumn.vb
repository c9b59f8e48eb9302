' Draws a tristate value as an icon in front of a text. The column holds the two icons and gives
' its cells their indent through ImageWidth. Each cell's Paint takes a clsTristateAndText value
' and draws its Text moved right by that width, then draws the icon for IsTrue or IsFalse at the
' cell's left edge. Header rows, other value types and cells outside this column type are painted
' as ordinary text cells.
Imports System.ComponentModel

''' <summary>
''' Read-only text column whose cells hold a clsTristateAndText: ImageTrue or ImageFalse left of the
''' text, and no icon while the value is undefined.
''' </summary>
Public Class clsDgvBooleanTextColumn
  Inherits DataGridViewTextBoxColumn


  '   =========================================================================================


  Private mImageFalse As System.Drawing.Icon = ProjectResources.RedCrossSmall
  Private mImageTrue As System.Drawing.Icon = ProjectResources.CheckMarkSmallIcon


  '   =========================================================================================


  Public Sub New()
    MyBase.New()

    MyBase.CellTemplate = New clsDgvBooleanTextCell()
  End Sub  'New


  '   =========================================================================================


  <Browsable(False)>
  Public Property ImageFalse As System.Drawing.Icon
    Get
      Return mImageFalse
    End Get
    Set(value As System.Drawing.Icon)
      mImageFalse = value
    End Set
  End Property


  <Browsable(False)>
  Public Property ImageTrue As System.Drawing.Icon
    Get
      Return mImageTrue
    End Get
    Set(value As System.Drawing.Icon)
      mImageTrue = value
    End Set
  End Property


  ''' <summary>
  ''' Every row is indented by the width of ImageTrue, including rows showing ImageFalse or no icon,
  ''' so all texts start at the same x.
  ''' </summary>
  Public ReadOnly Property ImageWidth As Integer
    Get
      Return mImageTrue.Size.Width
    End Get
  End Property


  '   =========================================================================================


  Public Overrides Function Clone() As Object

    Dim Result As clsDgvBooleanTextColumn

    ' MyBase.Clone copies only the base column's settings; the two icons are private fields and
    ' are copied here, or the clone would paint with the default icons.
    Result = DirectCast(MyBase.Clone(), clsDgvBooleanTextColumn)
    Result.mImageTrue = mImageTrue
    Result.mImageFalse = mImageFalse

    Return Result

  End Function 'Clone


End Class 'clsDgvBooleanTextColumn


Friend Class clsDgvBooleanTextCell
  Inherits DataGridViewTextBoxCell


  '   =========================================================================================


  Public Sub New()
    MyBase.New()
  End Sub  'New


  '   =========================================================================================


  Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer, cellState As DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As DataGridViewCellStyle, advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)

    Dim Info = TryCast(value, clsTristateAndText)
    Dim Column = TryCast(OwningColumn, clsDgvBooleanTextColumn)

    If rowIndex < 0 OrElse Info Is Nothing OrElse Column Is Nothing Then
      MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
      Return
    End If

    ' The text starts after the icon space, so texts of all rows stay aligned.
    cellStyle.Padding = New Padding(cellStyle.Padding.Left + Column.ImageWidth, cellStyle.Padding.Top, cellStyle.Padding.Right, cellStyle.Padding.Bottom)
    ' Info.Text is passed as both value and formatted value, so the base cell draws the text
    ' itself rather than the clsTristateAndText object.
    MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, Info.Text, Info.Text, errorText, cellStyle, advancedBorderStyle, paintParts)

    Dim Icon As Drawing.Icon = Nothing
    ' A TristateValue other than IsTrue or IsFalse leaves Icon Nothing, so only the indented text
    ' appears.
    Select Case Info.TristateValue
      Case enumTristate.IsTrue
        Icon = Column.ImageTrue
      Case enumTristate.IsFalse
        Icon = Column.ImageFalse
    End Select

    If Icon IsNot Nothing Then
      ' The container keeps the clip set for the icon from outlasting this paint; the clip stops
      ' the icon from drawing past the cell.
      Dim CurrentState = graphics.BeginContainer()
      graphics.SetClip(cellBounds)
      ' The icon is centred vertically: a cell from y 20 to 42 with a 16-pixel icon gives (20 + 42
      ' - 16) / 2 = 23, leaving 3 pixels above and below.
      graphics.DrawIcon(Icon, cellBounds.X, CInt((cellBounds.Y + cellBounds.Bottom - Icon.Height) / 2))
      graphics.EndContainer(CurrentState)
    End If

  End Sub 'Paint


End Class 'clsDgvBooleanTextCell
