' Asks, when a project is reopened, whether its controls and source code should be rescanned or
' restored from saved scan results, and hands the choices back to the caller. ShowInitOptions
' picks default actions from the saved results and the project's always-rescan flags. It binds the
' project to the form, shows the form modally, and reads the actions back from the project. It
' then stores them as the flags for next time. The constructor loads localized captions and
' subscribes to language changes, and the Disposed handler unsubscribes.
Imports MultiLang.modGlobal

Friend Class frmProjectReopened
    ''' <summary>
    ''' Set by ShowInitOptions to the same object passed in as MLProject.
    ''' </summary>
    Private mMLProject As clsProject

    Public Function ShowInitOptions( _
            ByVal MLProject As clsProject, _
            ByRef ControlsAction As enumScanRestore, _
            ByRef SourceCodeAction As enumScanRestore, _
            ByRef ScanInitializeComponents As Boolean _
        ) As System.Windows.Forms.DialogResult
        mMLProject = MLProject

        Dim ControlsResultAvailable = mMLProject.ControlsScanResultsAvailable
        Dim SourceCodeResultAvailable = mMLProject.SourceScanResultsAvailable

        ' Defaults: Rescan when results exist and the flag is set, Restore when results exist
        ' without it, and Rescan when there are no results. For example, with no saved control
        ' results the action is Rescan whatever AlwaysRescanControls holds.
        If ControlsResultAvailable AndAlso mMLProject.AlwaysRescanControls Then
            MLProject.RescanControlsAction = enumScanRestore.Rescan
        ElseIf ControlsResultAvailable Then
            MLProject.RescanControlsAction = enumScanRestore.Restore
        Else
            MLProject.RescanControlsAction = enumScanRestore.Rescan
        End If

        If SourceCodeResultAvailable AndAlso mMLProject.AlwaysRescanSource Then
            MLProject.RescanSourceAction = enumScanRestore.Rescan
        ElseIf SourceCodeResultAvailable Then
            MLProject.RescanSourceAction = enumScanRestore.Restore
        Else
            MLProject.RescanSourceAction = enumScanRestore.Rescan
        End If

        ' Bound only after the defaults are set, so the dialog opens showing them.
        ClsProjectBindingSource.DataSource = MLProject

        cbNextTime.Checked = True

        lblTitle.Text = mMLProject.ProjectName
        ' The dialog's own result is not used, and the function returns OK however it closes.
        ShowDialog(controlToolWindow)

        ' The user's choice becomes the flag for next time: Rescan sets it True and Restore sets
        ' it False. Any other value leaves it unchanged.
        Select Case MLProject.RescanControlsAction
        Case enumScanRestore.Rescan
            mMLProject.AlwaysRescanControls = True
        Case enumScanRestore.Restore
            mMLProject.AlwaysRescanControls = False
        End Select

        Select Case MLProject.RescanSourceAction
        Case enumScanRestore.Rescan
            mMLProject.AlwaysRescanSource = True
        Case enumScanRestore.Restore
            mMLProject.AlwaysRescanSource = False
        End Select

        ' Applied after the flags are stored, so an unsupported kind still keeps the user's choice
        ' as its flag but reports NoAction to the caller.
        If Not MLProject.SupportControls Then
            MLProject.RescanControlsAction = enumScanRestore.NoAction
        End If
        If Not MLProject.SupportSourceCode Then
            MLProject.RescanSourceAction = enumScanRestore.NoAction
        End If

        ControlsAction = MLProject.RescanControlsAction
        SourceCodeAction = MLProject.RescanSourceAction
        ' Always reported as False here.
        ScanInitializeComponents = False

        ' The checkbox starts checked, so the setting stays on unless the user clears it.
        AddInSettings.ShowReselectedDialog = cbNextTime.Checked

        Log("frmProjectReopened - ControlsAction: {0}, SourceCodeAction: {1}, Via source code: {2}", _
            ControlsAction, _
            SourceCodeAction, _
            ScanInitializeComponents)


        Return System.Windows.Forms.DialogResult.OK
    End Function

    '   Purpose:
    '       This function is called after a new language is loaded. It
    '       traverses thru the dialog controls and assigns the new text to
    '       each control.
    Protected Overridable Sub ml_UpdateControls()
        ' Identical captions share an id, such as 921 for both "Do not initialise" buttons.
        Me.Text = MLString.ml_string(928, "Project selected")
        btHelp.Text = MLString.ml_string(44, "Help")
        btOK.Text = MLString.ml_string(40, "OK")
        cbNextTime.Text = MLString.ml_string(923, "Show this dialog next time")
        frameControls.Text = MLString.ml_string(25, "Controls")
        frameSourceCode.Text = MLString.ml_string(27, "Source Code")
        rbNoControls.Text = MLString.ml_string(921, "Do not initialise")
        rbNoSourceCode.Text = MLString.ml_string(921, "Do not initialise")
        rbRescanControls.Text = MLString.ml_string(165, "Rescan")
        rbRescanSourceCode.Text = MLString.ml_string(165, "Rescan")
        rbRestoreControls.Text = MLString.ml_string(922, "Restore from project database")
        rbRestoreSourceCode.Text = MLString.ml_string(922, "Restore from project database")
    End Sub


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The UpdateControls interface will be called when a new language is reported.
        ml_UpdateControls()
        ' Used again by btHelp_Click as the help file to open.
        HelpProvider1.HelpNamespace = AddInSettings.HelpFileName

        ' Setting up the UpdateControls interface for the configuration dialog
        ' This helps to update the texts in the form after the user clicks 
        ' on a new language.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Private Sub btHelp_Click( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.EventArgs _
        ) Handles btHelp.Click
        ' A failure to open help is shown in an error form instead of propagating out of the click
        ' handler.
        Try
            'Call the HtmlHelp
            Call Help.ShowHelp(Me, AddInSettings.HelpFileName, HelpProvider1.GetHelpKeyword(Me))
        Catch ex As Exception
            Dim frm As New frmError
            frm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub frmProjectReopened_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        ' Matches the AddHandler in New, so language changes no longer call into a disposed form.
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf Me.ml_UpdateControls
    End Sub
End Class
