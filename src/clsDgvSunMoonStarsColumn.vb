' Provides a column that shows one icon per row for the hidden state of a translatable text and
' lets the user change that state. The cell's value is a Boolean derived from the row's
' clsLanguageGridRow on every read. Writing the value sets the node's IsHidden flag unless the
' node lies in a hidden block. Painting picks a stars, solar-eclipse, moon or sun bitmap from the
' node's flags. A left click inside the image's horizontal span is raised as a content click. The
' column owns the bitmaps and the image geometry that the cell uses for both drawing and hit
' testing.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing


Public Class clsDgvSunMoonStarsColumn
  Inherits DataGridViewColumn

  ''' <summary>
  ''' Loaded from project resources when the column is created. Clone copies the references, so
  ''' clones share these bitmaps.
  ''' </summary>
  Private mImageSun As Bitmap = ProjectResources.sun_16_16
  Private mImageMoon As Bitmap = ProjectResources.moon_16_16
  Private mImageStars As Bitmap = ProjectResources.stars_16_16
  Private mImageSolarEclipse As Bitmap = ProjectResources.solar_eclipse_6


  '   =======================================================================================================


  Public Sub New()
    MyBase.New(New clsDgvSunMoonStarsCell)

  End Sub  'New


  '   =======================================================================================================


  Public ReadOnly Property ImageSun As Bitmap
    Get
      Return mImageSun
    End Get
  End Property


  Public ReadOnly Property ImageMoon As Bitmap
    Get
      Return mImageMoon
    End Get
  End Property


  Public ReadOnly Property ImageStars As Bitmap
    Get
      Return mImageStars
    End Get
  End Property


  Public ReadOnly Property ImageSolarEclipse As Bitmap
    Get
      Return mImageSolarEclipse
    End Get
  End Property


  ''' <summary>
  ''' ImageWidth and ImageRight both use the sun bitmap's width, so the click span assumes all four
  ''' images are the same width.
  ''' </summary>
  Public ReadOnly Property ImageWidth As Integer
    Get
      Return mImageSun.Size.Width
    End Get
  End Property


  Public ReadOnly Property ImageLeft As Integer
    Get
      ' The offset is relative to the cell's left edge. For example, left padding 2 gives an image
      ' start of 5, and with a 16 px image ImageRight is 21.
      Return Me.InheritedStyle.Padding.Left + 3
    End Get
  End Property


  Public ReadOnly Property ImageRight As Integer
    Get
      Return ImageLeft + mImageSun.Size.Width
    End Get
  End Property


  '   =======================================================================================================


  Public Overrides Function Clone() As Object

    Dim Result As clsDgvSunMoonStarsColumn

    Result = DirectCast(MyBase.Clone(), clsDgvSunMoonStarsColumn)
    ' The base Clone copies only the inherited column settings, so the image fields are copied
    ' here by hand.
    Result.mImageSun = mImageSun
    Result.mImageMoon = mImageMoon
    Result.mImageStars = mImageStars
    Result.mImageSolarEclipse = mImageSolarEclipse

    Return Result

  End Function 'Clone


End Class 'clsDgvSunMoonStarsColumn


Friend Class clsDgvSunMoonStarsCell
  Inherits DataGridViewCell


  '   =======================================================================================================


  Protected Overrides Function GetValue(rowIndex As Integer) As Object

    '------------------------------------------------------------------------
    ' Extracts the boolean content of the cell
    '   ReturnValue = True        = Text is hidden
    '               = False       = Text is not hidden
    '------------------------------------------------------------------------

    Dim ValueBool = False

    If rowIndex >= 0 Then
      ' DirectCast fails if the row's node is some other type. A Nothing node passes through and
      ' leaves the value False.
      Dim TransCell = DirectCast(GetVirtualNode(DataGridView, rowIndex), clsLanguageGridRow)


      If TransCell IsNot Nothing _
        AndAlso TransCell.MLProject IsNot Nothing _
        AndAlso TransCell.MLProject.TranslationStore IsNot Nothing _
        AndAlso IsTranslatable(TransCell.NodeType) Then

        ' Enabled nodes always read as not hidden. For disabled nodes, any one of the three hidden
        ' flags makes the value True.
        If IsEnabled(TransCell.NodeType) Then
          'Enabled Node
          ValueBool = False
        Else
          'Disabled Node
          If TransCell.IsHiddenBlock Then
            ValueBool = True
          ElseIf TransCell.IsHidden Then
            ValueBool = True
          ElseIf TransCell.IsHiddenString Then
            ValueBool = True
          Else
            ValueBool = False
          End If
        End If
      End If
    End If  'rowIndex >= 0

    Return ValueBool

  End Function 'GetValue


  '   =======================================================================================================


  Protected Overrides Function SetValue(rowIndex As Integer, value As Object) As Boolean

    Dim TransCell As clsLanguageGridRow
    Dim Result = False

    If rowIndex >= 0 Then
      TransCell = DirectCast(GetVirtualNode(DataGridView, rowIndex), clsLanguageGridRow)

      ' A node inside a hidden block cannot be changed on its own, so SetValue returns False and
      ' leaves the node untouched.
      If TransCell IsNot Nothing _
      AndAlso TransCell.MLProject IsNot Nothing _
      AndAlso TransCell.MLProject.TranslationStore IsNot Nothing _
      AndAlso IsTranslatable(TransCell.NodeType) _
      AndAlso TransCell.IsHiddenBlock = False Then
        TransCell.IsHidden = value
        ' Returning True tells the grid the value was accepted.
        Result = True
      End If

    End If

    Return Result

  End Function 'SetValue



  '   ==================================================================================================


  Public Overrides ReadOnly Property FormattedValueType As Type
    Get
      Return GetType(Boolean)
    End Get
  End Property 'FormattedValueType


  '   =========================================================================================


  Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, valueTypeConverter As TypeConverter, formattedValueTypeConverter As TypeConverter, context As DataGridViewDataErrorContexts) As Object

    Dim Result As Object

    If value Is Nothing Then
      'Select-state temporarily undefined, eg. while loading
      Result = False
    Else
      Result = MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
    End If

    Return Result

  End Function  'GetFormattedValue


  '   =========================================================================================


  Protected Overrides Sub OnMouseClick(e As DataGridViewCellMouseEventArgs)

    Try
      MyBase.OnMouseClick(e)

      ' DirectCast requires the owning column to be a clsDgvSunMoonStarsColumn. Any other owner
      ' throws, and the Catch below handles it.
      Dim Column = DirectCast(OwningColumn, clsDgvSunMoonStarsColumn)

      ' e.X is measured from the cell's left edge, like ImageLeft and ImageRight. With ImageLeft 5
      ' and a 16 px image, X values 5 through 20 count and 21 does not. Right and middle clicks
      ' never count.
      If e.Button = System.Windows.Forms.MouseButtons.Left _
      AndAlso e.X >= Column.ImageLeft _
      AndAlso e.X < Column.ImageRight Then
        RaiseCellContentClick(New DataGridViewCellEventArgs(ColumnIndex, e.RowIndex))
      End If

    Catch ex As Exception
      ' Exceptions are shown in an error dialog instead of propagating out of the grid's mouse
      ' handling.
      Using frmErr As New frmError
        frmErr.ShowError(ex, "Error in SunMoonStars cell")
      End Using
    End Try

  End Sub 'OnMouseClick


  '   =======================================================================================================


  Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer, elementState As DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As DataGridViewCellStyle, advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)


    If rowIndex >= 0 Then

      Dim Column As clsDgvSunMoonStarsColumn = TryCast(OwningColumn, clsDgvSunMoonStarsColumn)
      Dim Bitmap As Bitmap = Nothing
      Dim TransCell As clsLanguageGridRow

      ' The container is ended at the bottom, which undoes the SetClip below so later cells are
      ' not clipped to this one.
      Dim StateSave = graphics.BeginContainer() 'save the original state of the graphics object

      graphics.SetClip(cellBounds)
      'Erase the cell
      If (elementState And DataGridViewElementStates.Selected) <> DataGridViewElementStates.None Then
        graphics.Clear(cellStyle.SelectionBackColor)
      Else
        graphics.Clear(cellStyle.BackColor)
      End If

      'Draw the cell border
      advancedBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.None
      ' The right border was switched off just above, so no right edge is drawn for this cell.
      PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle)


      'Select the visualisation icon
      TransCell = DirectCast(GetVirtualNode(DataGridView, rowIndex), clsLanguageGridRow)
      ' Only translatable nodes that are not enabled reach the drawing code. Enabled nodes leave
      ' the cell cleared with no icon.
      If TransCell IsNot Nothing _
      AndAlso TransCell.MLProject IsNot Nothing _
      AndAlso TransCell.MLProject.TranslationStore IsNot Nothing _
      AndAlso IsTranslatable(TransCell.NodeType) _
      AndAlso IsEnabled(TransCell.NodeType) = False Then

        If IsEnabled(TransCell.NodeType) Then
          Bitmap = Column.ImageSun
        Else
          ' The order differs from GetValue. A hidden block wins first, then a hidden string, then
          ' the node's own flag, so a node with both string and own flag set shows the solar
          ' eclipse.
          If TransCell.IsHiddenBlock Then
            Bitmap = Column.ImageStars
          ElseIf TransCell.IsHiddenString Then
            Bitmap = Column.ImageSolarEclipse
          ElseIf TransCell.IsHidden Then
            Bitmap = Column.ImageMoon
          Else
            Bitmap = Column.ImageSun
          End If
        End If


        'Centre the image veretically 
        Dim ImageLocation As New Point(cellBounds.X + Column.ImageLeft, CInt(((cellBounds.Y + cellBounds.Bottom) - Bitmap.Height) / 2))
        ' The vertical position is (top + bottom − height) / 2. For example, top 40, bottom 62 and
        ' height 16 give (40+62−16)/2 = 43, which centres the image in the 22 px row.
        graphics.DrawImage(Bitmap, ImageLocation)

      End If

      graphics.EndContainer(StateSave)  'restore the original state of the graphics object

    End If  'Row >= 0

  End Sub 'Paint

End Class 'clsDgvSunMoonStarsCell
