' Shows a modal dialog where the user ticks which forms and controls of a multilanguage project to
' scan. SelectComponents first restores the project's earlier selection, binds the grid to its
' FormsAndControls list and shows the dialog; only an OK result saves the selection back. Every
' path that changes selections (grid edits, All, None and Invert) recounts the selected items and
' enables OK only while at least one is selected. Captions come from localized strings and are
' reapplied whenever the runtime language changes.
Imports MultiLangUtil
Friend Class frmSelectComponents

    Dim mCompCount As Integer
    'number of components selected

    Dim mMLProject As clsProject
    'Multilanguage project

    Public Sub New()

        MyBase.New()

        Me.InitializeComponent()

        ' Captions are set once here, because the language handler below only runs on a later
        ' change.
        Me.ml_UpdateControls()

        Me.HelpProvider1.HelpNamespace = modGlobal.AddInSettings.HelpFileName
        ' The Disposed handler removes this handler again.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls

    End Sub

    Public Function SelectComponents(ByVal MLProject As clsProject) As System.Windows.Forms.DialogResult
        mMLProject = MLProject

        ' The selection is restored before binding so the grid opens with the previously saved
        ' ticks.
        mMLProject.RestoreSelectedComponents()
        ' The columns are defined in the designer, so automatic columns for each property of
        ' clsFormOrControl are switched off.
        Me.dgvComponents.AutoGenerateColumns = False
        Me.dgvComponents.DataSource = mMLProject.FormsAndControls
        Me.mCompCount = mMLProject.FormsAndControls.SelectedCount
        ' If the restored count is 0, OK starts disabled.
        Me.btOK.Enabled = Me.mCompCount > 0
        'Show the form.
        Me.ShowDialog(modGlobal.controlToolWindow)

        ' Any result other than OK skips the save.
        If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
            mMLProject.SaveSelectedComponents()
        End If

        Return Me.DialogResult
    End Function

    Private Sub CountSelectedAndEnableOKButton()
        ' Returns without doing anything until SelectComponents has set the project.
        If mMLProject IsNot Nothing Then
            mCompCount = mMLProject.FormsAndControls.SelectedCount
            Me.btOK.Enabled = mCompCount > 0
        End If
    End Sub

    Private Sub SelectDeselectAllComponents(Value As Boolean)
        Try
            For Each fctl As clsFormOrControl In mMLProject.FormsAndControls
                fctl.Selected = Value
            Next
            ' The flags were changed on the bound objects rather than through the grid cells, so
            ' the grid is repainted to show them.
            Me.dgvComponents.Refresh()
            CountSelectedAndEnableOKButton()
        Catch ex As Exception
            Dim newError As New frmError

            newError.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub btInvert_Click(sender As Object, e As EventArgs) Handles btInvert.Click
        Try
            For Each fctl As clsFormOrControl In mMLProject.FormsAndControls
                fctl.Selected = Not fctl.Selected
            Next
            Me.dgvComponents.Refresh()
            CountSelectedAndEnableOKButton()
        Catch ex As Exception
            Dim newError As New frmError

            newError.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub btAll_Click(sender As Object, e As EventArgs) Handles btAll.Click
        SelectDeselectAllComponents(Value:=True)
    End Sub

    Private Sub btNone_Click(sender As Object, e As EventArgs) Handles btNone.Click
        SelectDeselectAllComponents(Value:=False)
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = MLString.ml_string(498, "Select Components")
        Me.btAll.Text = MLString.ml_string(123, "All")
        Me.btCancel.Text = MLString.ml_string(43, "Cancel")
        Me.btHelp.Text = MLString.ml_string(44, "Help")
        Me.btInvert.Text = MLString.ml_string(125, "Invert")
        Me.btNone.Text = MLString.ml_string(124, "None")
        Me.btOK.Text = MLString.ml_string(40, "OK")
        Me.colComponentName.HeaderText = MLString.ml_string(396, "Language")
        Me.lblTitle.Text = MLString.ml_string(497, "Select components to scan")
    End Sub

    Private Sub btHelp_Click(sender As Object, e As EventArgs) Handles btHelp.Click
        Try
            Help.ShowHelp(Me, modGlobal.AddInSettings.HelpFileName, HelpProvider1.GetHelpKeyword(Me))
        Catch ex As Exception
            Dim newError As New frmError

            newError.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub dgvComponents_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvComponents.CellValueChanged
        ' After each edit in the grid, the selection is recounted and OK is re-enabled or
        ' disabled.
        CountSelectedAndEnableOKButton()
    End Sub

    Private Sub frmSelectComponents_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls

    End Sub

End Class
