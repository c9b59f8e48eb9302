''' <summary>
''' Image column that owns the seven bitmaps its clsDvgFlagIconsCell cells can draw, plus the pixel
''' offsets for placing them. The constructor loads the bitmaps from ProjectResources. The offsets
''' sit one pixel inside the column's inherited padding. Clone copies all seven references, so
''' cloned columns share the same bitmaps.
''' </summary>
Public Class clsDvgFlagIconsColumn
  Inherits DataGridViewImageColumn

  Private mImageVerbatim As Bitmap
  Private mImageEscape As Bitmap
  Private mImageLineBreak As Bitmap
  Private mImageAttribute As Bitmap
  Private mImageDuplicate As Bitmap
  Private mImageInconsistentCase As Bitmap
  Private mImageInterpolatedString As Bitmap

  Public Sub New()
    MyBase.New()
    CellTemplate = New clsDvgFlagIconsCell

    mImageVerbatim = ProjectResources.Verbatim_image
    mImageEscape = ProjectResources.Escape_image
    mImageLineBreak = ProjectResources.WrapText_Grey
    mImageAttribute = ProjectResources.Attribute_image
    mImageDuplicate = ProjectResources.duplicate4
    mImageInconsistentCase = ProjectResources.duplicate3
    mImageInterpolatedString = ProjectResources.Interpolated_image
  End Sub

  Public ReadOnly Property ImageVerbatim() As Bitmap
    Get
      Return mImageVerbatim
    End Get
  End Property

  Public ReadOnly Property ImageEscape() As Bitmap
    Get
      Return mImageEscape
    End Get
  End Property

  Public ReadOnly Property ImageLineBreak() As Bitmap
    Get
      Return mImageLineBreak
    End Get
  End Property

  Public ReadOnly Property ImageAttribute() As Bitmap
    Get
      Return mImageAttribute
    End Get
  End Property

  Public ReadOnly Property ImageDuplicate() As Bitmap
    Get
      Return mImageDuplicate
    End Get
  End Property

  Public ReadOnly Property ImageInconsistentCase() As Bitmap
    Get
      Return mImageInconsistentCase
    End Get
  End Property
  Public ReadOnly Property ImageInterpolatedString() As Bitmap
    Get
      Return mImageInterpolatedString
    End Get
  End Property

  ''' <summary>
  ''' With a left padding of 2, ImageLeft is 3.
  ''' </summary>
  Public ReadOnly Property ImageLeft() As Integer
    Get
      Return Me.InheritedStyle.Padding.Left + 1
    End Get
  End Property

  ''' <summary>
  ''' ImageRight adds the Verbatim bitmap's width, so a 16-pixel bitmap ends at 19. Only that width
  ''' is used, whichever image is drawn.
  ''' </summary>
  Public ReadOnly Property ImageRight() As Integer
    Get
      Return ImageLeft + Me.mImageVerbatim.Size.Width
    End Get
  End Property

  ''' <summary>
  ''' ImageTop is one pixel below the inherited top padding; with padding 0 it is 1.
  ''' </summary>
  Public ReadOnly Property ImageTop() As Integer
    Get
      Return Me.InheritedStyle.Padding.Top + 1
    End Get
  End Property


  ''' <summary>
  ''' The base Clone doesn't copy these fields, so each bitmap reference is copied by hand. The
  ''' bitmaps themselves are shared, not duplicated.
  ''' </summary>
  Public Overrides Function Clone() As Object
    Dim dataGridViewColumn As clsDvgFlagIconsColumn = CType(MyBase.Clone(), clsDvgFlagIconsColumn)
    dataGridViewColumn.mImageVerbatim = Me.mImageVerbatim
    dataGridViewColumn.mImageEscape = Me.mImageEscape
    dataGridViewColumn.mImageLineBreak = Me.mImageLineBreak
    dataGridViewColumn.mImageAttribute = Me.mImageAttribute
    dataGridViewColumn.mImageDuplicate = Me.mImageDuplicate
    dataGridViewColumn.mImageInconsistentCase = Me.mImageInconsistentCase
    dataGridViewColumn.mImageInterpolatedString = Me.mImageInterpolatedString
    Return dataGridViewColumn
  End Function

End Class
