''' <summary>
''' Shows a text cell normally when the row's project contains the column's language. Otherwise it
''' fills the cell with a grey diagonal hatch and draws only the border, so any text stays hidden.
''' Editing uses cldDgvLanguageTextBoxEditingControl, which keeps Up, Down, Home and End inside the
''' editor instead of leaving edit mode. The two status fields start as tsUnknown and are only
''' stored and returned here.
''' </summary>
Public Class clsDgvLanguageTextCell
  Inherits DataGridViewTextBoxCell

  Private mIsFallBack As Boolean = False

  Private mLanguageInProject As Boolean = False
  Private mInternalUpdate As Boolean = False

  Private mEditStatus As ITranslation.enumTranslationStatus = ITranslation.enumTranslationStatus.tsUnknown
  Private mNewEditStatus As ITranslation.enumTranslationStatus = ITranslation.enumTranslationStatus.tsUnknown

  Public Sub New()
    MyBase.New()
  End Sub

  Public Overrides ReadOnly Property EditType() As System.Type
    Get
      Return GetType(cldDgvLanguageTextBoxEditingControl)
    End Get
  End Property

  Friend Property LanguageInProject() As Boolean
    Get
      Return mLanguageInProject
    End Get
    Set(value As Boolean)
      mLanguageInProject = value
    End Set
  End Property

  Friend Property EditStatus() As ITranslation.enumTranslationStatus
    Get
      Return mEditStatus
    End Get
    Set(value As ITranslation.enumTranslationStatus)
      mEditStatus = value
    End Set
  End Property

  Friend Property NewEditStatus() As ITranslation.enumTranslationStatus
    Get
      Return mNewEditStatus
    End Get
    Set(value As ITranslation.enumTranslationStatus)
      mNewEditStatus = value
    End Set
  End Property

  Protected Overloads Overrides Sub Paint(graphics As System.Drawing.Graphics, clipBounds As System.Drawing.Rectangle, cellBounds As System.Drawing.Rectangle, rowIndex As Integer, cellState As System.Windows.Forms.DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As System.Windows.Forms.DataGridViewCellStyle, advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, paintParts As System.Windows.Forms.DataGridViewPaintParts)
    Dim IsInProject As Boolean = False
    Dim clm = TryCast(OwningColumn, clsDgvLanguageTextColumn)
    ' The node from GetVirtualNode must be a clsLanguageGridRow or the cast throws. A Nothing row,
    ' or a column of another type, leaves IsInProject False, so the cell is hatched.
    Dim row = CType(GetVirtualNode(DataGridView, rowIndex), clsLanguageGridRow)
    If clm IsNot Nothing AndAlso row IsNot Nothing Then
      ' The check runs on every paint with no caching, so a change to the project's languages
      ' shows on the next repaint.
      IsInProject = row.MLProject.Languages.ExistsByIetfTag(clm.LanguageIetfTag)
    End If

    If IsInProject Then
      MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
    Else
      Using textureBrush As New System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.ForwardDiagonal, SystemColors.ControlDark, Color.White)
        graphics.FillRectangle(textureBrush, cellBounds)
      End Using
      MyBase.PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle)
    End If
  End Sub
End Class
