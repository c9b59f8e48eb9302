Imports System.ComponentModel

''' <summary>
''' Column of filter toggles (clsDgvFilterCell): ImageFilter for True, ImageUnfilter for False.
''' Layout and the right border come from clsDgvCheckboxColumn.
''' </summary>
Public Class clsDgvFilterColumn
  Inherits clsDgvCheckboxColumn

  Public Sub New()
    MyBase.New()
    CellTemplate = New clsDgvFilterCell
  End Sub

  <Browsable(False)>
  Public Property ImageFilter() As Icon
    Get
      Return ImageChecked
    End Get
    Set(ByVal value As Icon)
      ImageChecked = value
    End Set
  End Property

  <Browsable(False)>
  Public Property ImageUnfilter() As Icon
    Get
      Return ImageUnchecked
    End Get
    Set(ByVal value As Icon)
      ImageUnchecked = value
    End Set
  End Property

End Class
