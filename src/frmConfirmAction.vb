''' <summary>
''' Asks whether the filter action is to be applied to one matching string. Yes applies it, No
''' skips the string, Yes to All returns Ignore (the caller stops asking), Cancel stops the
''' component.
''' </summary>
Friend Class frmConfirmAction

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Public Function ConfirmAction(ByVal Action As enumFilterAction, _
                                  ByVal SearchString As String, _
                                  ByVal ComponentName As String, _
                                  ByVal LineNumber As Integer) As DialogResult
        Select Case Action
            Case enumFilterAction.faHide
                lblQuestion.Text = ml_string(9021, "Hide this text?")
            Case enumFilterAction.faShow
                lblQuestion.Text = ml_string(9022, "Show this text again?")
            Case enumFilterAction.faSelect
                lblQuestion.Text = ml_string(9023, "Select this text for translation?")
            Case enumFilterAction.faDeselect
                lblQuestion.Text = ml_string(9024, "Deselect this text?")
        End Select
        lblComponent.Text = String.Format(ml_string(9025, "{0}, line {1}"), ComponentName, LineNumber)
        txtText.Text = SearchString
        Return Me.ShowDialog(controlToolWindow)
    End Function

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9020, "Confirm")
        btYes.Text = ml_string(9026, "Yes")
        btNo.Text = ml_string(9027, "No")
        btYesToAll.Text = ml_string(9028, "Yes to All")
        btCancel.Text = ml_string(43, "Cancel")
    End Sub

    Private Sub frmConfirmAction_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
