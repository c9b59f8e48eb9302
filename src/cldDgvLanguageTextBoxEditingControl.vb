Public Class cldDgvLanguageTextBoxEditingControl
  Inherits DataGridViewTextBoxEditingControl

  ''' <summary>
  ''' Modifiers are masked off, so Shift+Home or Ctrl+End also stay in the text box for selecting
  ''' text instead of leaving edit mode.
  ''' </summary>
  Public Overloads Overrides Function EditingControlWantsInputKey(ByVal keyData As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean
    ' If it is just one of the arrow keys, tell the GridView that
    ' it handles it, so we don't exit editing mode.
    Select Case keyData And Keys.KeyCode

      Case Keys.Up, Keys.Down, Keys.Home, Keys.[End]

        Return True
      Case Else

        Return MyBase.EditingControlWantsInputKey(keyData, dataGridViewWantsInputKey)

    End Select
  End Function


End Class
