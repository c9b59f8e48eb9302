''' <summary>
''' Text column for the comment of each string in the tool window's grids. The grid fills it in
''' CellValueNeeded and saves it in CellValuePushed; rows without a string ID keep it read-only.
''' </summary>
Public Class clsDgvCommentColumn
  Inherits DataGridViewTextBoxColumn

  Public Sub New()
    MyBase.New()
  End Sub

End Class
