''' <summary>
''' Shows an exception that a handler caught: the caller's text, the exception's message and its
''' full details (type, inner exceptions, stack trace), which the user can copy for a report.
''' </summary>
Friend Class frmError

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls

    End Sub

    ''' <summary>Shows the dialog modally for ex, under the heading Text.</summary>
    Public Sub ShowError(ByVal ex As Exception, ByVal Text As String)
        lblTitle.Text = Text
        If ex IsNot Nothing Then
            lblMessage.Text = ex.Message
            txtDetails.Text = ex.ToString()
        Else
            lblMessage.Text = String.Empty
            txtDetails.Text = String.Empty
        End If
        Trace.WriteLine(Text & Environment.NewLine & txtDetails.Text)
        ShowDialog()
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(247, "Error")
        btOK.Text = ml_string(40, "OK")
        btCopy.Text = ml_string(3914, "Copy to clipboard")
    End Sub

    Private Sub btCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btCopy.Click
        Clipboard.SetText(lblTitle.Text & Environment.NewLine & txtDetails.Text)
    End Sub

    Private Sub frmError_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub
End Class
