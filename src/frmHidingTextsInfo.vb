''' <summary>
''' Tells the user how hidden texts are marked in the source code before the first text of a
''' session is hidden. Ticking the box turns the information off in the options.
''' </summary>
Friend Class frmHidingTextsInfo

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        Me.HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Public Sub ShowInfo()
        cbDontShowAgain.Checked = False
        Me.ShowDialog(controlToolWindow)
        If cbDontShowAgain.Checked Then
            GeneralSettings.ShowMLHideInfo = False
            GeneralSettings.SaveSettingsToStorage()
        End If
    End Sub

    Private Sub btHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btHelp.Click
        Try
            Help.ShowHelp(Me, AddInSettings.HelpFileName, Me.HelpProvider1.GetHelpKeyword(Me))
        Catch ex As Exception
            Dim ErrFrm As New frmError
            ErrFrm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9010, "Hiding Texts")
        lblInfo.Text = ml_string(9011, "Hidden texts are no longer offered for translation. They stay in your code unchanged; the mark that hides them is written into the source code itself (a comment 'MLHIDE at the end of the line, or the string enclosed in double brackets, as chosen in the options)." & vbCrLf & vbCrLf & "To show a hidden text again, select it in the source code grid with hidden texts shown and choose Show.")
        cbDontShowAgain.Text = ml_string(9012, "Do not show this information again")
        btOK.Text = ml_string(40, "OK")
        btHelp.Text = ml_string(44, "Help")
    End Sub

    Private Sub frmHidingTextsInfo_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
