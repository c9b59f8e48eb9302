Imports System.ComponentModel

''' <summary>
''' Read-only column of Boolean values: ImageTrue for True, ImageFalse for False. Layout, painting
''' and the right border come from clsDgvCheckboxColumn; a click changes nothing.
''' </summary>
Public Class clsDgvBooleanColumn
  Inherits clsDgvCheckboxColumn

  Public Sub New()
    MyBase.New()
    CellTemplate = New clsDgvBooleanCell

    ImageTrue = ProjectResources.CheckMarkSmallIcon
    ImageFalse = ProjectResources.RedCrossSmall
  End Sub

  <Browsable(False)>
  Public Property ImageTrue() As Icon
    Get
      Return ImageChecked
    End Get
    Set(ByVal value As Icon)
      ImageChecked = value
    End Set
  End Property

  <Browsable(False)>
  Public Property ImageFalse() As Icon
    Get
      Return ImageUnchecked
    End Get
    Set(ByVal value As Icon)
      ImageUnchecked = value
    End Set
  End Property

End Class

''' <summary>
''' Boolean cell painted like clsDgvCheckboxCell; mouse and Space leave the value alone.
''' </summary>
Friend Class clsDgvBooleanCell
  Inherits clsDgvCheckboxCell

  Protected Overrides Sub OnMouseClick(e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
  End Sub

  Protected Overrides Sub OnKeyDown(e As System.Windows.Forms.KeyEventArgs, rowIndex As Integer)
  End Sub

End Class
