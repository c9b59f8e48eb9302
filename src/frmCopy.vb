''' <summary>
''' Advanced copy: from the original text or one language, to one language, all languages, the
''' current text in the project or the designer preview, for one text, a component, the project
''' or all active projects. On Copy the choice is written to modGlobal.CopyInfo (whose node,
''' component and project the caller has already set) and OK is returned; the tool window then
''' runs DoCopyOperation.
''' </summary>
Friend Class frmCopy

    ''' <summary>
    ''' Sets the texts and subscribes to LanguageChanged; the Disposed handler unsubscribes.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' Fills the dialog from the arguments and from CopyInfo, shows it modally, and returns OK only
    ''' when Copy passed its checks.
    ''' </summary>
    Public Function ShowCopyDialog(ByVal MLProject As clsProject, _
                                   ByVal Language As MyCultureInfo, _
                                   ByVal Text As String, _
                                   ByVal StringID As Integer, _
                                   ByVal File As clsFile) As DialogResult
        ' The text line is shown only for a non-negative ID with a non-empty text; ID 12 with
        ' "Save" gives "String ID 12: Save".
        If StringID >= 0 AndAlso Not String.IsNullOrEmpty(Text) Then
            lblText.Text = String.Format(ml_string(9111, "String ID {0}: {1}"), StringID, Text)
        Else
            lblText.Text = ""
        End If

        ' The active languages come first; the project's languages are used only when
        ' ActiveLanguages is Nothing, not when it is empty.
        Dim Languages As IEnumerable(Of MyCultureInfo) = ActiveLanguages
        If Languages Is Nothing AndAlso MLProject IsNot Nothing Then
            Languages = MLProject.Languages
        End If
        ' Both combo boxes are filled from the same sequence, so they hold the same objects; the
        ' identity check in Copy depends on this.
        cboFromLanguage.Items.Clear()
        cboToLanguage.Items.Clear()
        If Languages IsNot Nothing Then
            For Each mci As MyCultureInfo In Languages
                cboFromLanguage.Items.Add(mci)
                cboToLanguage.Items.Add(mci)
            Next
        End If
        ' The language that was clicked is the target; the source starts at the original text.
        If Language IsNot Nothing AndAlso cboToLanguage.Items.Contains(Language) Then
            cboToLanguage.SelectedItem = Language
        ElseIf cboToLanguage.Items.Count > 0 Then
            ' Without a usable clicked language, the last one in the list is the target.
            cboToLanguage.SelectedIndex = cboToLanguage.Items.Count - 1
        End If
        If cboFromLanguage.Items.Count > 0 Then
            cboFromLanguage.SelectedIndex = 0
        End If
        ' With no languages, both language options are disabled and the destination falls back to
        ' all languages.
        rbFromLanguage.Enabled = cboFromLanguage.Items.Count > 0
        rbToLanguage.Enabled = cboToLanguage.Items.Count > 0
        If Not rbToLanguage.Enabled Then rbToAllLanguages.Checked = True

        ' One text needs the clicked node; a component needs its name.
        rbThisText.Enabled = CopyInfo.CurrentNode IsNot Nothing AndAlso StringID >= 0
        rbComponent.Enabled = Not String.IsNullOrEmpty(CopyInfo.ComponentName)
        If File IsNot Nothing Then
            rbComponent.Text = String.Format(ml_string(9112, "Component {0}"), File.InternalName)
        End If
        rbProject.Enabled = MLProject IsNot Nothing
        rbSolution.Enabled = ActiveProjects IsNot Nothing AndAlso ActiveProjects.Count > 0
        ' The narrowest enabled scope is checked, with all active projects as the last fallback.
        If rbThisText.Enabled Then
            rbThisText.Checked = True
        ElseIf rbComponent.Enabled Then
            rbComponent.Checked = True
        ElseIf rbProject.Enabled Then
            rbProject.Checked = True
        Else
            rbSolution.Checked = True
        End If

        ' The kind of texts follows the tab the user came from; any other tab leaves the kind
        ' buttons as they are.
        Select Case CopyInfo.CurrentTab
            Case enumTabNumbers.tnControls
                rbControls.Checked = True
            Case enumTabNumbers.tnSource
                rbSourceCode.Checked = True
            Case enumTabNumbers.tnResources
                rbResources.Checked = True
        End Select
        EnableControls()

        ' Preset to Cancel, so closing the dialog any way other than Copy returns Cancel.
        Me.DialogResult = DialogResult.Cancel
        Me.ShowDialog(controlToolWindow)
        Return Me.DialogResult
    End Function

    Private Sub EnableControls()
        cboFromLanguage.Enabled = rbFromLanguage.Checked
        cboToLanguage.Enabled = rbToLanguage.Checked
        ' A single text needs no choice of grid.
        gbKind.Enabled = Not rbThisText.Checked
    End Sub

    ''' <summary>
    ''' CheckedChanged fires on unchecking as well as checking, so these three handlers also catch
    ''' moves to the other options of their groups.
    ''' </summary>
    Private Sub Option_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbFromLanguage.CheckedChanged, rbToLanguage.CheckedChanged, rbThisText.CheckedChanged
        EnableControls()
    End Sub

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        Dim SourceLang As MyCultureInfo = Nothing
        Dim DestLang As MyCultureInfo = Nothing
        If rbFromLanguage.Checked Then SourceLang = CType(cboFromLanguage.SelectedItem, MyCultureInfo)
        If rbToLanguage.Checked Then DestLang = CType(cboToLanguage.SelectedItem, MyCultureInfo)

        ' A chosen language option with no item selected is refused.
        If (rbFromLanguage.Checked AndAlso SourceLang Is Nothing) OrElse (rbToLanguage.Checked AndAlso DestLang Is Nothing) Then
            clsMessage.ShowMessage(ml_string(570, "No language selected"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If
        ' Compares object identity, which works because both combo boxes hold the same objects;
        ' for example, German to German is refused.
        If SourceLang IsNot Nothing AndAlso SourceLang Is DestLang Then
            clsMessage.ShowMessage(ml_string(9113, "The source and the destination of the copy are the same."), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If
        ' Copying the original text to the current text or to the preview is refused as a copy
        ' onto itself.
        If rbFromOriginal.Checked AndAlso (rbToCurrent.Checked OrElse rbToPreview.Checked) Then
            clsMessage.ShowMessage(ml_string(9113, "The source and the destination of the copy are the same."), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If

        ' Only the source, destination and scope fields are written; node, component and project
        ' keep the values the caller set.
        With CopyInfo
            If rbFromLanguage.Checked Then
                .SourceSelect = enumCopySelect.ctSelectedLang
            Else
                .SourceSelect = enumCopySelect.ctCurrentText
            End If
            ' SourceLang and DestLang stay Nothing unless their language option is chosen.
            .SourceLang = SourceLang

            If rbToLanguage.Checked Then
                .DestSelect = enumCopySelect.ctSelectedLang
            ElseIf rbToAllLanguages.Checked Then
                .DestSelect = enumCopySelect.ctAllLanguages
            ElseIf rbToCurrent.Checked Then
                .DestSelect = enumCopySelect.ctCurrentText
            Else
                ' A destination other than the three above means the designer preview.
                .DestSelect = enumCopySelect.ctCopyToPreview
            End If
            .DestLang = DestLang

            If rbThisText.Checked Then
                .Scope1 = enumCopyScope.csSingleText
            ElseIf rbComponent.Checked Then
                .Scope1 = enumCopyScope.csComponent
            ElseIf rbProject.Checked Then
                .Scope1 = enumCopyScope.csProject
            Else
                .Scope1 = enumCopyScope.csSolution
            End If

            ' Scope2 is written even for a single text, from whichever kind button is still
            ' checked in the disabled group; All maps to smAll.
            If rbControls.Checked Then
                .Scope2 = enumSearchMode.smControls
            ElseIf rbSourceCode.Checked Then
                .Scope2 = enumSearchMode.smSourceCode
            ElseIf rbResources.Checked Then
                .Scope2 = enumSearchMode.smAdditionalResources
            Else
                .Scope2 = enumSearchMode.smAll
            End If
        End With

        ' OK is returned only from here, after all the checks above.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9110, "Copy Texts")
        gbFrom.Text = ml_string(9114, "Copy from")
        rbFromOriginal.Text = ml_string(9102, "Original text")
        rbFromLanguage.Text = ml_string(9115, "Language:")
        gbTo.Text = ml_string(9116, "Copy to")
        rbToLanguage.Text = ml_string(9115, "Language:")
        rbToAllLanguages.Text = ml_string(84, "All Languages")
        rbToCurrent.Text = ml_string(9117, "Current text in the project")
        rbToPreview.Text = ml_string(9118, "Preview in the designer")
        gbScope.Text = ml_string(9119, "Scope")
        rbThisText.Text = ml_string(9120, "This text only")
        rbComponent.Text = ml_string(9121, "Component")
        rbProject.Text = ml_string(9122, "Project")
        rbSolution.Text = ml_string(9123, "All active projects")
        gbKind.Text = ml_string(9124, "Texts")
        rbControls.Text = ml_string(25, "Controls")
        rbSourceCode.Text = ml_string(27, "Source Code")
        rbResources.Text = ml_string(9107, "Resources")
        rbAllKinds.Text = ml_string(123, "All")
        btOK.Text = ml_string(9125, "Copy")
        btCancel.Text = ml_string(43, "Cancel")
    End Sub

    ''' <summary>
    ''' Removes the handler added in the constructor.
    ''' </summary>
    Private Sub frmCopy_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
