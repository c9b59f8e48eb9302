' Runs a modal dialog for choosing a culture to add to the global translations database. A caller
' invokes AddLanguage, which shows the form and then returns the chosen culture through its ByRef
' parameter, with Response as the result. OK accepts a selection only when its IETF tag is not yet
' in gdb.Languages; otherwise it shows a message and the dialog stays open. Captions are localized
' at construction and again on each LanguageChanged event until the form is disposed.
Imports MultiLangUtil

Friend Class frmGlobalAddLanguage

    Private Response As DialogResult
    Private NewCulture As System.Globalization.CultureInfo

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ml_UpdateControls()
        Me.HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub
    Public Function AddLanguage(ByRef NewCi As System.Globalization.CultureInfo) As DialogResult
        ' Defaulting to Cancel means any close that skips the OK branch, such as the Cancel button
        ' or title bar, reports Cancel.
        Me.Response = DialogResult.Cancel
        Me.ShowDialog(controlToolWindow)
        ' Copied even on Cancel, so NewCi may be Nothing or a culture that was rejected as a
        ' duplicate.
        NewCi = NewCulture
        AddLanguage = Me.Response
    End Function

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        'Display Help for this screen.
        Try
            Help.ShowHelp(Me, AddInSettings.HelpFileName, Me.HelpProvider1.GetHelpKeyword(Me))
        Catch ex As Exception
            Dim ErrFrm As New frmError
            ErrFrm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Dim mci As MyCultureInfo = Me.LocaleList.SelectedMyCulture
            If mci Is Nothing Then
                clsMessage.ShowMessage(ml_string(570, "No language selected"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If
            ' Set before the duplicate check, so a rejected choice still stays stored here.
            NewCulture = mci.CultureInfo

            If gdb.Languages.FindByIetfTag(mci.IetfTag) Is Nothing Then
                ' not found so database ok.
                Me.Response = DialogResult.OK
                Me.Close()
            Else
                clsMessage.ShowMessage(String.Format(ml_string(884, "{0} ({1}) is already present in the global translations database."), NewCulture.DisplayName, NewCulture.Name), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            End If
        Catch ex As Exception
            Dim ErrFrm As New frmError
            ErrFrm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(531, "Add Language for Global Translations")
        cmdCancel.Text = ml_string(43, "Cancel")
        cmdHelp.Text = ml_string(44, "Help")
        cmdOK.Text = ml_string(40, "OK")
    End Sub

    Private Sub frmGlobalAddLanguage_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Detaching here stops LanguageChanged from calling into a disposed form.
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
