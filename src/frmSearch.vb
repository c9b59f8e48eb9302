''' <summary>
''' The search dialog. It opens on the settings of the last search (modGlobal.SearchInfo) and, on
''' Search, writes the new settings back there, adds the text to the search history and returns
''' OK; the tool window then runs the search.
''' </summary>
Friend Class frmSearch

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ' Captions are filled at once and again on every LanguageChanged, so an open dialog
        ' follows a switch of the UI language; the Disposed handler removes this subscription
        ' again.
        ml_UpdateControls()
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' Loads every control from the shared SearchInfo and then shows the dialog modally. The result
    ''' is OK only after btOK_Click has validated the input and written it back; other ways of
    ''' closing leave SearchInfo unchanged.
    ''' </summary>
    Public Function ShowSearchDialog() As DialogResult
        With SearchInfo
            cboSearchText.Items.Clear()
            ' Newest first: the history keeps the most recent entry last.
            For i As Integer = .SearchHistory.Count - 1 To 0 Step -1
                cboSearchText.Items.Add(.SearchHistory(i))
            Next
            ' The combo shows whichever value the last search used: a stored ID of 42 appears as
            ' "42", while a stored text appears unchanged.
            If .SearchForWhat = enumSearchForWhat.StringID Then
                rbStringID.Checked = True
                cboSearchText.Text = .SearchStringID.ToString()
            Else
                rbText.Checked = True
                cboSearchText.Text = .SearchText
            End If
            ' Each radio is set from a comparison, so the one that matches MatchMode ends up
            ' checked. The False assignments to the other two don't clear it, so the order of
            ' these lines does not matter.
            rbFull.Checked = .MatchMode = enumMatchMode.FullString
            rbPartial.Checked = .MatchMode = enumMatchMode.PartialString
            rbStartsWith.Checked = .MatchMode = enumMatchMode.StartsWith
            cbCaseSensitive.Checked = .CaseSensitive
            cbIgnoreAnd.Checked = .IgnoreAndSigns
            cbSearchHidden.Checked = .SearchHidden
            cbBackwards.Checked = Not .Forwards

            cboLanguage.Items.Clear()
            ' ActiveLanguages may be Nothing; the list then stays empty and the selected-language
            ' option is disabled below.
            If ActiveLanguages IsNot Nothing Then
                For Each mci As MyCultureInfo In ActiveLanguages
                    cboLanguage.Items.Add(mci)
                    ' The stored language is found by its IETF tag. When no tag matches, for
                    ' example after that language was removed, the first language is selected
                    ' instead.
                    If mci.IetfTag = .SearchLangIetfTag Then
                        cboLanguage.SelectedItem = mci
                    End If
                Next
            End If
            If cboLanguage.SelectedIndex < 0 AndAlso cboLanguage.Items.Count > 0 Then
                cboLanguage.SelectedIndex = 0
            End If
            rbSelectedLanguage.Enabled = cboLanguage.Items.Count > 0
            Select Case .LanguageMode
                Case enumSearchLanguages.slCurrentText
                    rbCurrentText.Checked = True
                Case enumSearchLanguages.slSelectedLanguage
                    ' A stored slSelectedLanguage with an empty list sets Checked to False, so
                    ' possibly no radio of the group is checked. On OK that falls through to
                    ' slAllLanguagesAndCurrentText.
                    rbSelectedLanguage.Checked = rbSelectedLanguage.Enabled
                Case enumSearchLanguages.slAllLanguages
                    rbAllLanguages.Checked = True
                ' Covers slAllLanguagesAndCurrentText and any other stored value.
                Case Else
                    rbAllAndCurrent.Checked = True
            End Select

            Select Case .SearchMode
                Case enumSearchMode.smControls
                    rbControls.Checked = True
                Case enumSearchMode.smSourceCode
                    rbSourceCode.Checked = True
                Case enumSearchMode.smAdditionalResources
                    rbResources.Checked = True
                Case Else
                    rbAll.Checked = True
            End Select
        End With
        ' A radio that already had its stored state raises no CheckedChanged, so the enabled
        ' states are set explicitly here.
        EnableControls()

        Me.DialogResult = DialogResult.Cancel
        Me.ShowDialog(controlToolWindow)
        Return Me.DialogResult
    End Function

    Private Sub EnableControls()
        ' A string-ID search compares the ID only, so the text options do not apply.
        gbMatch.Enabled = rbText.Checked
        gbLanguages.Enabled = rbText.Checked
        ' The language combo is enabled only while its own radio is checked. In ID mode the
        ' disabled group hides this anyway.
        cboLanguage.Enabled = rbSelectedLanguage.Checked
    End Sub

    ''' <summary>
    ''' Switching radios raises CheckedChanged on both the old and the new radio, so EnableControls
    ''' runs twice. The result is the same either way.
    ''' </summary>
    Private Sub Option_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbText.CheckedChanged, rbStringID.CheckedChanged, rbSelectedLanguage.CheckedChanged
        EnableControls()
    End Sub

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        Dim Text As String = cboSearchText.Text
        Dim ID As Integer = 0
        ' Only ID mode is validated: " 42 " is accepted as 42, while "4x" shows the message and
        ' keeps the dialog open. SearchInfo stays untouched because nothing is written before this
        ' check.
        If rbStringID.Checked AndAlso Not Integer.TryParse(Text.Trim, ID) Then
            clsMessage.ShowMessage(ml_string(9091, "Please enter a numeric string ID."), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If

        With SearchInfo
            If rbStringID.Checked Then
                .SearchForWhat = enumSearchForWhat.StringID
                ' In text mode SearchStringID keeps its previous value, which is shown again only
                ' if the user switches back to ID mode.
                .SearchStringID = ID
            Else
                .SearchForWhat = enumSearchForWhat.Text
            End If
            If rbFull.Checked Then
                .MatchMode = enumMatchMode.FullString
            ElseIf rbStartsWith.Checked Then
                .MatchMode = enumMatchMode.StartsWith
            Else
                .MatchMode = enumMatchMode.PartialString
            End If
            ' MatchFullString is kept in step with MatchMode, so it is True only for FullString.
            .MatchFullString = rbFull.Checked
            .CaseSensitive = cbCaseSensitive.Checked
            .IgnoreAndSigns = cbIgnoreAnd.Checked
            .SearchHidden = cbSearchHidden.Checked
            .Forwards = Not cbBackwards.Checked

            ' The tag is cleared first, so it holds a value only in selected-language mode.
            .SearchLangIetfTag = String.Empty
            If rbCurrentText.Checked Then
                .LanguageMode = enumSearchLanguages.slCurrentText
            ElseIf rbSelectedLanguage.Checked AndAlso cboLanguage.SelectedItem IsNot Nothing Then
                .LanguageMode = enumSearchLanguages.slSelectedLanguage
                .SearchLangIetfTag = CType(cboLanguage.SelectedItem, MyCultureInfo).IetfTag
            ElseIf rbAllLanguages.Checked Then
                .LanguageMode = enumSearchLanguages.slAllLanguages
            Else
                .LanguageMode = enumSearchLanguages.slAllLanguagesAndCurrentText
            End If

            If rbControls.Checked Then
                .SearchMode = enumSearchMode.smControls
            ElseIf rbSourceCode.Checked Then
                .SearchMode = enumSearchMode.smSourceCode
            ElseIf rbResources.Checked Then
                .SearchMode = enumSearchMode.smAdditionalResources
            Else
                .SearchMode = enumSearchMode.smAll
            End If

            ' Receives the untrimmed combo text, in ID mode too, for example " 42 ".
            .SetSearchText(Text)
        End With

        ' Setting OK before Close is what ShowSearchDialog returns to its caller.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9090, "Search")
        lblSearchFor.Text = ml_string(9092, "Search for:")
        rbText.Text = ml_string(9093, "Text")
        rbStringID.Text = ml_string(9094, "String ID")
        gbMatch.Text = ml_string(9095, "Match")
        rbPartial.Text = ml_string(9096, "Part of the text")
        rbFull.Text = ml_string(9097, "The whole text")
        rbStartsWith.Text = ml_string(9098, "Start of the text")
        cbCaseSensitive.Text = ml_string(9051, "Case sensitive")
        ' A single & in a caption marks the access key, so && displays one literal &.
        cbIgnoreAnd.Text = ml_string(9099, "Ignore && signs")
        cbSearchHidden.Text = ml_string(9100, "Search hidden texts")
        gbLanguages.Text = ml_string(9101, "Languages")
        rbCurrentText.Text = ml_string(9102, "Original text")
        rbSelectedLanguage.Text = ml_string(9103, "This language:")
        rbAllLanguages.Text = ml_string(9104, "All translations")
        rbAllAndCurrent.Text = ml_string(9105, "Original text and all translations")
        gbWhere.Text = ml_string(9106, "Search in")
        rbControls.Text = ml_string(25, "Controls")
        rbSourceCode.Text = ml_string(27, "Source Code")
        rbResources.Text = ml_string(9107, "Resources")
        rbAll.Text = ml_string(123, "All")
        cbBackwards.Text = ml_string(9108, "Search backwards")
        btOK.Text = ml_string(9090, "Search")
        btCancel.Text = ml_string(43, "Cancel")
    End Sub

    Private Sub frmSearch_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
