''' <summary>
''' Chooses the languages whose resource files (.resx) are written, and two options: scanning the
''' resource names of third-party controls again (only for projects that use them) and removing
''' strings that are no longer used. OK returns a new collection with the project's chosen
''' languages; at least one must be chosen.
''' </summary>
Friend Class frmExportToResX

    ''' <summary>
    ''' This list parallels the list box items, so the CheckedIndices values map straight back to
    ''' languages.
    ''' </summary>
    Private mLanguages As List(Of MyCultureInfo)

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        Me.HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' The ByRef options arrive as initial check-box states. SelectedLanguages and both options are
    ''' overwritten only on OK, so on Cancel the caller's values are left untouched.
    ''' </summary>
    Public Function ExportResx(ByVal MLProject As clsProject, _
                               ByRef SelectedLanguages As MyCultureInfoCollection, _
                               ByRef ScanResourceNames As Boolean, _
                               ByRef CleanUpResourceStrings As Boolean) As DialogResult
        lblTitle.Text = String.Format(ml_string(9231, "Write the resource files of project {0} for these languages:"), MLProject.ProjectName)
        mLanguages = New List(Of MyCultureInfo)
        clbLanguages.Items.Clear()
        For Each mci As MyCultureInfo In MLProject.Languages
            mLanguages.Add(mci)
            ' The original language's files are written only when the project keeps them.
            Dim Check As Boolean = Not MLProject.IsOriginalLanguage(mci) OrElse MLProject.ResxForOriginalLang
            clbLanguages.Items.Add(mci.ToString(), Check)
        Next
        ' The scan option is used only for projects with these controls. Because the checked state
        ' requires the box to be enabled, a True passed in is dropped otherwise.
        cbScanResourceNames.Enabled = MLProject.UsesInfragistics
        cbScanResourceNames.Checked = ScanResourceNames AndAlso cbScanResourceNames.Enabled
        cbCleanUp.Checked = CleanUpResourceStrings

        ' The result is preset to Cancel, so only btOK_Click, after its check passes, yields OK.
        Me.DialogResult = DialogResult.Cancel
        Me.ShowDialog(controlToolWindow)

        If Me.DialogResult = DialogResult.OK Then
            SelectedLanguages = New MyCultureInfoCollection
            ' CheckedIndices come in ascending order, so the returned collection keeps the
            ' project's language order. For example, with items 0 to 2 and 0 and 2 checked, the
            ' first and third languages are returned.
            For Each Index As Integer In clbLanguages.CheckedIndices
                SelectedLanguages.Add(mLanguages(Index))
            Next
            ScanResourceNames = cbScanResourceNames.Checked
            CleanUpResourceStrings = cbCleanUp.Checked
        End If
        Return Me.DialogResult
    End Function

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        ' An empty choice keeps the dialog open instead of closing with OK.
        If clbLanguages.CheckedIndices.Count = 0 Then
            clsMessage.ShowMessage(ml_string(570, "No language selected"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub SetAll(ByVal Value As Boolean)
        For i As Integer = 0 To clbLanguages.Items.Count - 1
            clbLanguages.SetItemChecked(i, Value)
        Next
    End Sub

    Private Sub btAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAll.Click
        SetAll(True)
    End Sub

    Private Sub btNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btNone.Click
        SetAll(False)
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
        Me.Text = ml_string(9230, "Export to Resource Files")
        cbScanResourceNames.Text = ml_string(9232, "Scan the resource names of third-party controls")
        cbCleanUp.Text = ml_string(9233, "Remove strings that are no longer used from the resource files")
        btAll.Text = ml_string(123, "All")
        btNone.Text = ml_string(124, "None")
        btOK.Text = ml_string(40, "OK")
        btCancel.Text = ml_string(43, "Cancel")
        btHelp.Text = ml_string(44, "Help")
    End Sub

    Private Sub frmExportToResX_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' This removes the shared LanguageChanged handler added in New.
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
