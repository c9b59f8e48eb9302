Imports System.Globalization

''' <summary>
''' Shown the first time a project is localized: asks for the language its texts are written in
''' (the original language) and whether its controls and its source code are localized. OK hands
''' back the culture and sets the two support flags on the project; Cancel leaves both alone.
''' </summary>
Friend Class frmNewProjectWizard

    Private mMLProject As clsProject
    ''' <summary>
    ''' The culture chosen in cmdOK_Click. It is reset at each ShowLangDialog so an earlier run's
    ''' choice never becomes this run's result.
    ''' </summary>
    Private mCulture As CultureInfo

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        Me.HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' Starts from the option defaults. The default original language is preselected when one is
    ''' set; otherwise the list keeps its own selection. Both check boxes take their default values.
    ''' </summary>
    Public Function ShowLangDialog(ByVal MLProject As clsProject, ByRef OriginalCulture As CultureInfo) As DialogResult
        mMLProject = MLProject
        mCulture = Nothing
        lblTitle.Text = MLProject.ProjectName
        Dim DefaultCulture As CultureInfo = AddInSettings.DefaultOriginalLanguage
        If DefaultCulture IsNot Nothing Then
            LocaleList.SelectedIetfTag = DefaultCulture.Name
        End If
        cbSupportControls.Checked = AddInSettings.DefaultSupportControls
        cbSupportSourceCode.Checked = AddInSettings.DefaultSupportSourceCode

        ' Any close other than through cmdOK_Click leaves Cancel.
        Me.DialogResult = DialogResult.Cancel
        Me.ShowDialog(controlToolWindow)

        ' OriginalCulture and the project's two support flags are written only here, after an OK
        ' close, so Cancel changes neither the caller's variable nor the project.
        If Me.DialogResult = DialogResult.OK Then
            OriginalCulture = mCulture
            MLProject.SupportControls = cbSupportControls.Checked
            MLProject.SupportSourceCode = cbSupportSourceCode.Checked
        End If
        Return Me.DialogResult
    End Function

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        mCulture = LocaleList.SelectedCulture
        ' The dialog stays open without a selected culture, so after OK OriginalCulture is never
        ' Nothing.
        If mCulture Is Nothing Then
            clsMessage.ShowMessage(ml_string(570, "No language selected"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Try
            Help.ShowHelp(Me, AddInSettings.HelpFileName, Me.HelpProvider1.GetHelpKeyword(Me))
        Catch ex As Exception
            Dim ErrFrm As New frmError
            ErrFrm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9160, "New Project")
        lblExplain.Text = ml_string(9161, "Select the language in which the texts of this project are written (its original language).")
        cbSupportControls.Text = ml_string(9162, "Localize the controls")
        cbSupportSourceCode.Text = ml_string(9163, "Localize the source code")
        cmdCancel.Text = ml_string(43, "Cancel")
        cmdHelp.Text = ml_string(44, "Help")
        cmdOK.Text = ml_string(40, "OK")
    End Sub

    ''' <summary>
    ''' The runtime event is shared. Removing the handler stops language changes from reaching this
    ''' disposed form.
    ''' </summary>
    Private Sub frmNewProjectWizard_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
