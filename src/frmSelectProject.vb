''' <summary>
''' Lets the user pick one project of the solution. OK (or a double click) returns the chosen
''' project; OK is enabled only while a project is chosen.
''' </summary>
Friend Class frmSelectProject

    Private mProjects As List(Of clsProject)

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Public Function ShowSelectProjectDialog(ByVal Projects As List(Of clsProject), ByRef SelectedProject As clsProject) As DialogResult
        mProjects = Projects
        lbProjects.Items.Clear()
        For Each Prj As clsProject In Projects
            lbProjects.Items.Add(Prj.ProjectName)
        Next
        ' The first active project is preselected, else the first one.
        Dim Index As Integer = -1
        If ActiveProjects IsNot Nothing AndAlso ActiveProjects.Count > 0 Then
            Index = Projects.IndexOf(ActiveProjects(0))
        End If
        If Index < 0 AndAlso Projects.Count > 0 Then Index = 0
        lbProjects.SelectedIndex = Index
        btOK.Enabled = lbProjects.SelectedIndex >= 0

        Me.ShowDialog(controlToolWindow)

        If Me.DialogResult = DialogResult.OK AndAlso lbProjects.SelectedIndex >= 0 Then
            SelectedProject = Projects(lbProjects.SelectedIndex)
        End If
        Return Me.DialogResult
    End Function

    Private Sub lbProjects_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbProjects.SelectedIndexChanged
        btOK.Enabled = lbProjects.SelectedIndex >= 0
    End Sub

    Private Sub lbProjects_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbProjects.DoubleClick
        If lbProjects.SelectedIndex >= 0 Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9065, "Select Project")
        lblTitle.Text = ml_string(9066, "Select the project to work on")
        btOK.Text = ml_string(40, "OK")
        btCancel.Text = ml_string(43, "Cancel")
    End Sub

    Private Sub frmSelectProject_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
