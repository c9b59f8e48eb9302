''' <summary>
''' The properties of one project: what is localized, how texts in the source code are reached,
''' how resources are generated and the options of unmanaged projects. The controls are bound to
''' the project, which is in edit mode while the dialog is open: OK keeps the changes (EndEdit
''' stores them in the project info), Cancel reloads the stored values (CancelEdit).
''' </summary>
Friend Class frmProjectProperties

    Private mMLProject As clsProject

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        Me.HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Public Function ShowProperties(ByVal MLProject As clsProject) As DialogResult
        mMLProject = MLProject
        Me.Text = String.Format(ml_string(9211, "Project Properties - {0}"), MLProject.ProjectName)
        MLProject.BeginEdit()
        ClsProjectBindingSource.DataSource = MLProject
        ' Resource options for alternative support apply to Windows Forms projects only; the
        ' .rc options to unmanaged projects only.
        rbAlternativeSupport.Enabled = MLProject.WindowsForms
        gbUnmanaged.Enabled = Not MLProject.ManagedCode

        Me.DialogResult = DialogResult.Cancel
        Me.ShowDialog(controlToolWindow)

        If Me.DialogResult = DialogResult.OK Then
            MLProject.EndEdit()
        Else
            MLProject.CancelEdit()
        End If
        ' Detached only after the edit has ended, since the binding manager ends the edit of the
        ' item it lets go of.
        ClsProjectBindingSource.DataSource = GetType(clsProject)
        Return Me.DialogResult
    End Function

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        If Not mMLProject.SupportControls AndAlso Not mMLProject.SupportSourceCode Then
            clsMessage.ShowMessage(ml_string(9212, "Select the controls, the source code or both."), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Exit Sub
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
        gbLocalize.Text = ml_string(9213, "Localize")
        cbSupportControls.Text = ml_string(25, "Controls")
        cbSupportSourceCode.Text = ml_string(27, "Source Code")
        gbSourceCode.Text = ml_string(9214, "Texts in the source code")
        rbMlString.Text = ml_string(9215, "Call ml_string()")
        rbNamedResources.Text = ml_string(9216, "Named resources")
        rbLocalizer.Text = ml_string(9217, "String localizer")
        gbResources.Text = ml_string(9107, "Resources")
        rbNativeSupport.Text = ml_string(9218, "Standard .NET localization")
        rbAlternativeSupport.Text = ml_string(9219, "Alternative runtime support")
        cbGenerateMultilangResx.Text = ml_string(9220, "Generate MultiLang.resx files")
        cbResxForOriginalLang.Text = ml_string(9221, "Resource files for the original language")
        gbUnmanaged.Text = ml_string(9222, "Unmanaged projects")
        cbMfcPerLanguageRcFile.Text = ml_string(9223, "One .rc file per language")
        cbMfcSatForOriginalLang.Text = ml_string(9224, "Satellite DLL for the original language")
        lblMlHide.Text = ml_string(9225, "Comment that hides a line:")
        btOK.Text = ml_string(40, "OK")
        btCancel.Text = ml_string(43, "Cancel")
        btHelp.Text = ml_string(44, "Help")
    End Sub

    Private Sub frmProjectProperties_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
