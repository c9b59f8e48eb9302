Option Strict On

Imports System.ComponentModel

Namespace Global.TreeGridViewVirtual

  ''' <summary>
  ''' Column that shows the tree: indent by level, a +/- box for nodes with children, the node
  ''' image and the cell text.
  ''' </summary>
  Public Class TreeGridColumn
    Inherits DataGridViewTextBoxColumn

    ''' <summary>
    ''' Shared by all cells of this column through their DefaultNodeImage property. While it is
    ''' Nothing, a node without an ImageIndex gets no image and no image space.
    ''' </summary>
    Private mDefaultNodeImage As Image


    '   ==================================================================================================


    Public Sub New()
      MyBase.New()
      ' The grid creates each cell of this column from this template, so every cell is a
      ' TreeGridCell.
      CellTemplate = New TreeGridCell
    End Sub

    ''' <summary>
    ''' Image drawn for nodes whose ImageIndex finds no image in the grid's ImageList.
    ''' </summary>
    <DefaultValue(GetType(Image), Nothing)>
    Public Property DefaultNodeImage As Image
      Get
        Return mDefaultNodeImage
      End Get
      Set(ByVal value As Image)
        mDefaultNodeImage = value
      End Set
    End Property

    Public Overrides Function Clone() As Object
      ' MyBase.Clone creates the new TreeGridColumn but does not know this field, so the image is
      ' carried over here.
      Dim Column As TreeGridColumn = DirectCast(MyBase.Clone(), TreeGridColumn)
      Column.mDefaultNodeImage = mDefaultNodeImage
      Return Column
    End Function

  End Class


  ''' <summary>
  ''' Cell of a TreeGridColumn. A click on the +/- box opens or closes the node; a click on the
  ''' node image raises the grid's TreeGridCellImageClick.
  ''' </summary>
  Public Class TreeGridCell
    Inherits DataGridViewTextBoxCell

    ''' <summary>
    ''' Pixel layout of a row: IndentWidth per level, a GlyphWidth slot for the +/- box, a BoxSize
    ''' square inside it, and ImageGap between the image and the text.
    ''' </summary>
    Private Const IndentWidth As Integer = 16
    Private Const GlyphWidth As Integer = 16
    Private Const BoxSize As Integer = 9
    Private Const ImageGap As Integer = 3

    ''' <summary>
    ''' Set on every mouse press, and False for rows that have no node.
    ''' </summary>
    Private mLastClickWasOnImage As Boolean


    '   ==================================================================================================


    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' True when the last mouse press on this cell, with any button, landed on the node image.
    ''' </summary>
    Public ReadOnly Property LastClickWasOnImage As Boolean
      Get
        Return mLastClickWasOnImage
      End Get
    End Property

    Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer,
                                  cellState As DataGridViewElementStates, value As Object, formattedValue As Object,
                                  errorText As String, cellStyle As DataGridViewCellStyle,
                                  advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)
      ' No node means the grid is not a TreeGridView, the row index is negative, or the grid gave
      ' no node. Such cells paint as plain text cells.
      Dim Node As TreeGridNode = NodeOfRow(rowIndex)
      If Node Is Nothing Then
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
        Return
      End If

      ' The base paints background, border and selection but not its own text, which is drawn
      ' below at the indented position.
      MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle,
                   paintParts And Not DataGridViewPaintParts.ContentForeground)
      ' When the caller did not ask for the foreground, the glyph, image and text are left out
      ' too.
      If (paintParts And DataGridViewPaintParts.ContentForeground) = 0 Then Return

      ' Left is where the glyph slot starts. Example: level 3, padding 2, cell at 100 gives 100 +
      ' 2 + 32 = 134.
      Dim Left As Integer = cellBounds.Left + cellStyle.Padding.Left + GlyphOffset(Node)
      Dim MidY As Integer = cellBounds.Top + cellBounds.Height \ 2

      If Node.HasChildren Then
        ' Box example with Left = 134 and MidY = 50: the box starts at x 137, y 46 with size 8,
        ' and DrawRectangle covers 9 pixels, matching BoxSize.
        Dim Box As New Rectangle(Left + (GlyphWidth - BoxSize) \ 2, MidY - BoxSize \ 2, BoxSize - 1, BoxSize - 1)
        Dim MidX As Integer = Box.Left + Box.Width \ 2
        graphics.FillRectangle(Brushes.White, Box)
        graphics.DrawRectangle(Pens.Gray, Box)
        graphics.DrawLine(Pens.Black, Box.Left + 2, MidY, Box.Right - 2, MidY)
        ' A collapsed node shows a plus, made by the vertical bar on top of the minus line.
        If Not Node.IsExpanded Then graphics.DrawLine(Pens.Black, MidX, Box.Top + 2, MidX, Box.Bottom - 2)
      End If

      Dim ImageSize As Size = NodeImageSize(Node)
      If ImageSize.Width > 0 Then
        Dim Location As New Point(Left + GlyphWidth, MidY - ImageSize.Height \ 2)
        Dim Grid As TreeGridView = TryCast(DataGridView, TreeGridView)
        ' With an ImageList and an ImageIndex, the image is drawn only if the index lies inside
        ' the list; otherwise the list-sized space stays blank. Without them, DefaultNodeImage is
        ' drawn.
        If Grid.ImageList IsNot Nothing AndAlso Node.ImageIndex >= 0 Then
          If HasListImage(Node) Then Grid.ImageList.Draw(graphics, Location, Node.ImageIndex)
        Else
          graphics.DrawImage(DefaultNodeImage, New Rectangle(Location, ImageSize))
        End If
      End If

      Dim Text As String = TryCast(formattedValue, String)
      ' While the cell is being edited, the editing control shows the text, so painting it here
      ' would show it twice.
      Dim Editing As Boolean = DataGridView IsNot Nothing AndAlso DataGridView.IsCurrentCellInEditMode _
                               AndAlso DataGridView.CurrentCellAddress = New Point(ColumnIndex, rowIndex)
      If Not String.IsNullOrEmpty(Text) AndAlso Not Editing Then
        ' Starts the text at the cell's text offset (glyph slot, image and gap), measured from
        ' Left.
        Dim TextLeft As Integer = Left + TextOffset(Node) - GlyphOffset(Node)
        Dim TextBounds As New Rectangle(TextLeft, cellBounds.Top + cellStyle.Padding.Top,
                                        cellBounds.Right - cellStyle.Padding.Right - TextLeft - 1,
                                        cellBounds.Height - cellStyle.Padding.Vertical - 1)
        ' A column too narrow for the indent and image leaves no room, and the text is skipped.
        If TextBounds.Width > 0 Then
          Dim Selected As Boolean = (cellState And DataGridViewElementStates.Selected) <> 0
          TextRenderer.DrawText(graphics, Text, cellStyle.Font, TextBounds,
                                If(Selected, cellStyle.SelectionForeColor, cellStyle.ForeColor), TextFlags(cellStyle))
        End If
      End If
    End Sub

    ''' <summary>
    ''' The editing control starts where the text starts.
    ''' </summary>
    Public Overrides Sub PositionEditingControl(setLocation As Boolean, setSize As Boolean, cellBounds As Rectangle, cellClip As Rectangle,
                                                cellStyle As DataGridViewCellStyle, singleVerticalBorderAdded As Boolean,
                                                singleHorizontalBorderAdded As Boolean, isFirstDisplayedColumn As Boolean,
                                                isFirstDisplayedRow As Boolean)
      Dim Node As TreeGridNode = NodeOfRow(RowIndex)
      If Node IsNot Nothing Then
        ' Clamped so the editing control keeps at least one pixel of width. Example: TextOffset 51
        ' in a 40-pixel cell gives an offset of 39.
        Dim Offset As Integer = Math.Min(TextOffset(Node), Math.Max(0, cellBounds.Width - 1))
        cellBounds = New Rectangle(cellBounds.Left + Offset, cellBounds.Top, cellBounds.Width - Offset, cellBounds.Height)
        ' The clip is narrowed to the shifted bounds so the control does not cover the glyph or
        ' image.
        cellClip.Intersect(cellBounds)
      End If
      MyBase.PositionEditingControl(setLocation, setSize, cellBounds, cellClip, cellStyle, singleVerticalBorderAdded,
                                    singleHorizontalBorderAdded, isFirstDisplayedColumn, isFirstDisplayedRow)
    End Sub

    Protected Overrides Sub OnMouseDown(e As DataGridViewCellMouseEventArgs)
      Dim Node As TreeGridNode = NodeOfRow(e.RowIndex)
      Dim X As Integer = 0, ImageWidth As Integer = 0
      If Node IsNot Nothing Then
        ' X is measured from the start of the glyph slot, with the same padding and indent that
        ' Paint uses.
        X = e.X - GetInheritedStyle(Nothing, e.RowIndex, False).Padding.Left - GlyphOffset(Node)
        ImageWidth = NodeImageSize(Node).Width
      End If
      ' Example: level 2 with no padding gives a glyph offset of 16. A press at e.X 40 gives X =
      ' 24, which lies within 16 to 32 for a 16-pixel image, so it counts as on the image.
      mLastClickWasOnImage = ImageWidth > 0 AndAlso X >= GlyphWidth AndAlso X < GlyphWidth + ImageWidth
      If Node IsNot Nothing AndAlso e.Button = MouseButtons.Left Then
        ' Only the left button toggles. A press on the box slot of a node without children does
        ' nothing.
        If X >= 0 AndAlso X < GlyphWidth Then
          If Node.HasChildren Then
            If Node.IsExpanded Then Node.Collapse() Else Node.Expand()
          End If
        ElseIf ImageWidth > 0 AndAlso X >= GlyphWidth AndAlso X < GlyphWidth + ImageWidth Then
          Dim Grid As TreeGridView = DirectCast(DataGridView, TreeGridView)
          Grid.RaiseTreeGridCellImageClick(New TreeGridCellImageClickEventArgs(Node, Grid.Rows(e.RowIndex)))
        End If
      End If
      ' The base handling, such as selecting the cell, still runs after a toggle or an image
      ' click.
      MyBase.OnMouseDown(e)
    End Sub


    '   ==================================================================================================


    Private Function NodeOfRow(ByVal Row As Integer) As TreeGridNode
      Dim Grid As TreeGridView = TryCast(DataGridView, TreeGridView)
      ' A negative row is a header row and has no node.
      If Grid Is Nothing OrElse Row < 0 Then Return Nothing
      Return Grid.GetNodeForVirtualIndex(Row)
    End Function

    Private ReadOnly Property DefaultNodeImage As Image
      Get
        Dim Column As TreeGridColumn = TryCast(OwningColumn, TreeGridColumn)
        ' A cell outside a TreeGridColumn has no default image.
        If Column Is Nothing Then Return Nothing
        Return Column.DefaultNodeImage
      End Get
    End Property

    Private Function HasListImage(ByVal Node As TreeGridNode) As Boolean
      Dim Grid As TreeGridView = TryCast(DataGridView, TreeGridView)
      ' Checks the upper bound of ImageIndex as well, so ImageList.Draw is never called with an
      ' index past the list.
      Return Grid IsNot Nothing AndAlso Grid.ImageList IsNot Nothing AndAlso Node.ImageIndex >= 0 _
             AndAlso Node.ImageIndex < Grid.ImageList.Images.Count
    End Function

    ''' <summary>
    ''' Space of the node image. A node with an ImageIndex gets the ImageList's size even where the
    ''' list holds no image at that index, so rows keep one layout.
    ''' </summary>
    Private Function NodeImageSize(ByVal Node As TreeGridNode) As Size
      Dim Grid As TreeGridView = TryCast(DataGridView, TreeGridView)
      If Grid IsNot Nothing AndAlso Grid.ImageList IsNot Nothing AndAlso Node.ImageIndex >= 0 Then Return Grid.ImageList.ImageSize
      If DefaultNodeImage IsNot Nothing Then Return DefaultNodeImage.Size
      Return Size.Empty
    End Function

    ''' <summary>
    ''' Left edge of the +/- box: one indent per level below the top level.
    ''' </summary>
    Private Shared Function GlyphOffset(ByVal Node As TreeGridNode) As Integer
      ' Levels 0 and 1 both give 0. Example: level 3 gives 2 * 16 = 32.
      Return Math.Max(0, Node.Level - 1) * IndentWidth
    End Function

    Private Function TextOffset(ByVal Node As TreeGridNode) As Integer
      Dim ImageWidth As Integer = NodeImageSize(Node).Width
      ' Example: level 2 with a 16-pixel image gives 16 + 16 + 16 + 3 = 51. Without an image the
      ' gap is dropped, giving 32.
      Return GlyphOffset(Node) + GlyphWidth + If(ImageWidth > 0, ImageWidth + ImageGap, 0)
    End Function

    Private Shared Function TextFlags(ByVal cellStyle As DataGridViewCellStyle) As TextFormatFlags
      ' Text is always left-aligned. NoPrefix shows & literally, and EndEllipsis cuts off long
      ' text with an ellipsis.
      Dim Flags As TextFormatFlags = TextFormatFlags.Left Or TextFormatFlags.NoPrefix Or TextFormatFlags.EndEllipsis
      Select Case cellStyle.Alignment
        Case DataGridViewContentAlignment.TopLeft, DataGridViewContentAlignment.TopCenter, DataGridViewContentAlignment.TopRight
          Flags = Flags Or TextFormatFlags.Top
        Case DataGridViewContentAlignment.BottomLeft, DataGridViewContentAlignment.BottomCenter, DataGridViewContentAlignment.BottomRight
          Flags = Flags Or TextFormatFlags.Bottom
        Case Else
          ' The middle alignments and NotSet center the text vertically.
          Flags = Flags Or TextFormatFlags.VerticalCenter
      End Select
      ' Wrapping is used only when WrapMode is True. NotSet counts as single line here.
      If cellStyle.WrapMode = DataGridViewTriState.True Then
        Flags = Flags Or TextFormatFlags.WordBreak
      Else
        Flags = Flags Or TextFormatFlags.SingleLine
      End If
      Return Flags
    End Function

  End Class

End Namespace
