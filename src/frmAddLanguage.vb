''' <summary>
''' Picks a language to add to the active projects and whether its texts are filled at once from
''' the global translations database and the online translators (the translators only when they
''' are switched on in the options). A language that every active project already has is refused.
''' </summary>
Friend Class frmAddLanguage

    ''' <summary>
    ''' Stays Cancel unless cmdOK_Click accepts a selection, so closing the box in any other way
    ''' reports Cancel to the caller.
    ''' </summary>
    Private Response As DialogResult
    ''' <summary>
    ''' Set only by cmdOK_Click once both checks pass; AddLanguage hands it to the caller only on
    ''' OK.
    ''' </summary>
    Private NewCulture As MyCultureInfo

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        Me.HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' The ByRef flags work both ways: they preset the check boxes, and they are overwritten with
    ''' the user's choices only when the result is OK, so on Cancel every argument keeps the
    ''' caller's value.
    ''' </summary>
    Public Function AddLanguage(ByRef NewLanguage As MyCultureInfo, _
                                ByRef TranslateAllFromGlobalDb As Boolean, _
                                ByRef MicrosoftTranslateAll As Boolean, _
                                ByRef GoogleTranslateAll As Boolean) As DialogResult
        ' Reset on each call so a result from an earlier showing of this instance is never
        ' returned again.
        Me.Response = DialogResult.Cancel
        NewCulture = Nothing
        cbTranslateAll.Checked = TranslateAllFromGlobalDb
        ' A translator box is enabled only when its option is on and its status is mtAvailable,
        ' and a disabled box is never checked; with the Google option off, cbGoogleTranslator ends
        ' unchecked whatever GoogleTranslateAll was.
        cbMicrosoftTranslator.Enabled = AddInSettings.UseMicrosoftTranslator AndAlso MTStatus = enumMtStatus.mtAvailable
        cbMicrosoftTranslator.Checked = MicrosoftTranslateAll AndAlso cbMicrosoftTranslator.Enabled
        cbGoogleTranslator.Enabled = AddInSettings.UseGoogleTranslator AndAlso GTStatus = enumMtStatus.mtAvailable
        cbGoogleTranslator.Checked = GoogleTranslateAll AndAlso cbGoogleTranslator.Enabled

        Me.ShowDialog(controlToolWindow)

        If Me.Response = DialogResult.OK Then
            NewLanguage = NewCulture
            TranslateAllFromGlobalDb = cbTranslateAll.Checked
            MicrosoftTranslateAll = cbMicrosoftTranslator.Checked
            GoogleTranslateAll = cbGoogleTranslator.Checked
        End If
        Return Me.Response
    End Function

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Dim mci As MyCultureInfo = Me.LocaleList.SelectedMyCulture
            If mci Is Nothing Then
                clsMessage.ShowMessage(ml_string(570, "No language selected"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            ' With no active projects the language counts as missing, so any selected language is
            ' accepted.
            Dim MissingSomewhere As Boolean = ActiveProjects Is Nothing OrElse ActiveProjects.Count = 0
            ' A single active project without the IETF tag, such as "de-DE", is enough to accept
            ' the language; it is refused only when every active project already has it.
            If Not MissingSomewhere Then
                For Each Prj As clsProject In ActiveProjects
                    If Not Prj.Languages.ExistsByIetfTag(mci.CultureInfo.Name) Then
                        MissingSomewhere = True
                        Exit For
                    End If
                Next
            End If
            If Not MissingSomewhere Then
                clsMessage.ShowMessage(String.Format(ml_string(9141, "{0} ({1}) is already present in the active projects."), mci.CultureInfo.DisplayName, mci.CultureInfo.Name), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            NewCulture = mci
            Me.Response = DialogResult.OK
            ' Response is set before closing, so ShowDialog returns to AddLanguage with OK and
            ' NewCulture filled.
            Me.Close()
        Catch ex As Exception
            ' Any error is shown in the error form and the dialog stays open with Response
            ' unchanged.
            Dim ErrFrm As New frmError
            ErrFrm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Try
            ' Opens the help file at the keyword assigned to this form in HelpProvider1.
            Help.ShowHelp(Me, AddInSettings.HelpFileName, Me.HelpProvider1.GetHelpKeyword(Me))
        Catch ex As Exception
            Dim ErrFrm As New frmError
            ErrFrm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9140, "Add Language")
        cbTranslateAll.Text = ml_string(9142, "Translate all texts from the global translations database")
        cbMicrosoftTranslator.Text = ml_string(9143, "Translate all texts with Microsoft Translator")
        cbGoogleTranslator.Text = ml_string(9144, "Translate all texts with Google Translate")
        cmdCancel.Text = ml_string(43, "Cancel")
        cmdHelp.Text = ml_string(44, "Help")
        cmdOK.Text = ml_string(40, "OK")
    End Sub

    Private Sub frmAddLanguage_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
