Imports System.Text.RegularExpressions

''' <summary>
''' Asks for the regular expression and the options with which the source-code strings are
''' hidden, shown, selected or deselected. OK closes the dialog only for a pattern that is not
''' empty and that parses; the choices are kept for the next showing in this session.
''' </summary>
Friend Class frmHideByRegEx

    ''' <summary>
    ''' These Shared fields live for the whole session across dialog instances. LastPatterns holds
    ''' the most recent pattern first with no duplicates, and it has no size limit.
    ''' </summary>
    Private Shared LastPatterns As New List(Of String)
    Private Shared LastAction As enumFilterAction = enumFilterAction.faHide
    Private Shared LastCaseSensitive As Boolean = False
    ''' <summary>
    ''' These defaults apply until the first OK: hide, case-insensitive, confirm each text, and
    ''' compare with the string only.
    ''' </summary>
    Private Shared LastPrompted As Boolean = True
    Private Shared LastCompareTo As enumSearchOption = enumSearchOption.soStringOnly

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        Me.HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' The incoming ByRef values are ignored, because the dialog starts from the stored Last*
    ''' choices. They are written only on OK.
    ''' </summary>
    Public Function ShowFilterDialog(ByRef RegExString As String, _
                                     ByRef FilterAction As enumFilterAction, _
                                     ByRef CaseSensitive As Boolean, _
                                     ByRef Prompted As Boolean, _
                                     ByRef ComparedToWhat As enumSearchOption) As DialogResult
        cboPattern.Items.Clear()
        For Each p As String In LastPatterns
            cboPattern.Items.Add(p)
        Next
        If LastPatterns.Count > 0 Then
            ' The most recent pattern is shown ready for editing, and older ones are offered in
            ' the drop-down.
            cboPattern.Text = LastPatterns(0)
        End If
        ' LastAction is exactly one of the four actions, so exactly one radio button ends up
        ' checked.
        rbHide.Checked = LastAction = enumFilterAction.faHide
        rbShow.Checked = LastAction = enumFilterAction.faShow
        rbSelect.Checked = LastAction = enumFilterAction.faSelect
        rbDeselect.Checked = LastAction = enumFilterAction.faDeselect
        cbCaseSensitive.Checked = LastCaseSensitive
        cbPrompt.Checked = LastPrompted
        rbStringOnly.Checked = LastCompareTo = enumSearchOption.soStringOnly
        rbFullCodeLine.Checked = LastCompareTo = enumSearchOption.soFullCodeLine

        ' The result is preset to Cancel, so only a pattern accepted by btOK_Click yields OK.
        Me.DialogResult = DialogResult.Cancel
        Me.ShowDialog(controlToolWindow)

        If Me.DialogResult = DialogResult.OK Then
            ' The pattern is taken from the text box, while the other outputs come from the Shared
            ' fields that btOK_Click has just stored.
            RegExString = cboPattern.Text
            FilterAction = LastAction
            CaseSensitive = LastCaseSensitive
            Prompted = LastPrompted
            ComparedToWhat = LastCompareTo
        End If
        Return Me.DialogResult
    End Function

    ''' <summary>
    ''' Checks the pattern and, when it is usable, keeps the choices and closes with OK.
    ''' </summary>
    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        Dim Pattern As String = cboPattern.Text
        ' An empty pattern is rejected before parsing and the dialog stays open.
        If String.IsNullOrEmpty(Pattern) Then
            clsMessage.ShowMessage(ml_string(9041, "Please enter a regular expression."), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If
        Try
            ' The regex is built only to check the syntax. The Regex constructor throws
            ' ArgumentException for an invalid pattern, and that path keeps the dialog open with
            ' the parser's message.
            Dim Test As New Regex(Pattern)
        Catch ex As ArgumentException
            clsMessage.ShowMessage(ml_string(989, "Error parsing Regular Expression") & vbCrLf & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Exit Sub
        End Try

        ' Removing the pattern and then inserting it at 0 moves a repeated pattern to the front.
        ' For example, ["a","b"] with "b" entered becomes ["b","a"]. The comparison is exact and
        ' case-sensitive.
        LastPatterns.Remove(Pattern)
        LastPatterns.Insert(0, Pattern)
        ' If no other action button is checked, hide is used.
        If rbShow.Checked Then
            LastAction = enumFilterAction.faShow
        ElseIf rbSelect.Checked Then
            LastAction = enumFilterAction.faSelect
        ElseIf rbDeselect.Checked Then
            LastAction = enumFilterAction.faDeselect
        Else
            LastAction = enumFilterAction.faHide
        End If
        LastCaseSensitive = cbCaseSensitive.Checked
        LastPrompted = cbPrompt.Checked
        ' The choice is stored as one of two values, with the string only as the fallback.
        If rbFullCodeLine.Checked Then
            LastCompareTo = enumSearchOption.soFullCodeLine
        Else
            LastCompareTo = enumSearchOption.soStringOnly
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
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
        Me.Text = ml_string(9040, "Filter Using Regular Expressions")
        lblPattern.Text = ml_string(9042, "Regular expression:")
        gbAction.Text = ml_string(9043, "Action")
        rbHide.Text = ml_string(9044, "Hide")
        rbShow.Text = ml_string(9045, "Show")
        rbSelect.Text = ml_string(9046, "Select")
        rbDeselect.Text = ml_string(9047, "Deselect")
        gbCompare.Text = ml_string(9048, "Compare with")
        rbStringOnly.Text = ml_string(9049, "The string only")
        rbFullCodeLine.Text = ml_string(9050, "The full code line")
        cbCaseSensitive.Text = ml_string(9051, "Case sensitive")
        cbPrompt.Text = ml_string(9052, "Confirm each text")
        btOK.Text = ml_string(40, "OK")
        btCancel.Text = ml_string(43, "Cancel")
        btHelp.Text = ml_string(44, "Help")
    End Sub

    Private Sub frmHideByRegEx_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' This removes the shared LanguageChanged handler added in New.
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
