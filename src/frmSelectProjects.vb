''' <summary>
''' Lets the user tick the projects that are to be active. The boxes start from each project's
''' Selected flag; only OK writes the ticks back to Selected. OK needs at least one project.
''' </summary>
Friend Class frmSelectProjects

    Private mProjects As System.ComponentModel.BindingList(Of clsProject)

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Public Function SelectProjects(ByVal Projects As System.ComponentModel.BindingList(Of clsProject)) As DialogResult
        mProjects = Projects
        clbProjects.Items.Clear()
        For Each Prj As clsProject In Projects
            clbProjects.Items.Add(Prj.ProjectName, Prj.Selected)
        Next
        EnableOK()

        Me.ShowDialog(controlToolWindow)

        If Me.DialogResult = DialogResult.OK Then
            For i As Integer = 0 To Projects.Count - 1
                Projects(i).Selected = clbProjects.GetItemChecked(i)
            Next
        End If
        Return Me.DialogResult
    End Function

    Private Sub EnableOK(Optional ByVal ChangingIndex As Integer = -1, Optional ByVal NewValue As CheckState = CheckState.Indeterminate)
        Dim Count As Integer = 0
        For i As Integer = 0 To clbProjects.Items.Count - 1
            Dim Checked As Boolean = clbProjects.GetItemChecked(i)
            If i = ChangingIndex Then
                Checked = NewValue = CheckState.Checked
            End If
            If Checked Then Count += 1
        Next
        btOK.Enabled = Count > 0
    End Sub

    Private Sub clbProjects_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles clbProjects.ItemCheck
        ' ItemCheck fires before the box changes, so the new value is passed in.
        EnableOK(e.Index, e.NewValue)
    End Sub

    Private Sub SetAll(ByVal Value As Boolean)
        For i As Integer = 0 To clbProjects.Items.Count - 1
            clbProjects.SetItemChecked(i, Value)
        Next
        EnableOK()
    End Sub

    Private Sub btAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAll.Click
        SetAll(True)
    End Sub

    Private Sub btNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btNone.Click
        SetAll(False)
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9060, "Select Projects")
        lblTitle.Text = ml_string(9061, "Select the projects to work on")
        btAll.Text = ml_string(123, "All")
        btNone.Text = ml_string(124, "None")
        btOK.Text = ml_string(40, "OK")
        btCancel.Text = ml_string(43, "Cancel")
    End Sub

    Private Sub frmSelectProjects_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
