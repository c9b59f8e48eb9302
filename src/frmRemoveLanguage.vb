''' <summary>
''' Confirms removing a language and asks whether it goes from the current project only or from
''' all active projects. Yes means remove. With no current project, or with only one active
''' project, there is nothing to choose and AllProjects comes back True.
''' </summary>
Friend Class frmRemoveLanguage

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Public Function RemoveLanguage(ByVal LanguageName As String, _
                                   ByVal Projects As List(Of clsProject), _
                                   ByVal CurrentProject As clsProject, _
                                   ByRef AllProjects As Boolean) As DialogResult
        Dim ProjectCount As Integer = 0
        If Projects IsNot Nothing Then ProjectCount = Projects.Count

        lblQuestion.Text = String.Format(ml_string(9071, "Remove the language {0} and all its translations?"), LanguageName)
        rbAllProjects.Text = String.Format(ml_string(9072, "From all active projects ({0})"), ProjectCount)
        If CurrentProject IsNot Nothing Then
            rbCurrentProject.Text = String.Format(ml_string(9073, "Only from project {0}"), CurrentProject.ProjectName)
        Else
            rbCurrentProject.Text = ml_string(9074, "Only from the current project")
        End If

        Dim CanChoose As Boolean = CurrentProject IsNot Nothing AndAlso ProjectCount > 1
        rbCurrentProject.Enabled = CanChoose
        rbAllProjects.Enabled = CanChoose
        If CanChoose AndAlso Not AllProjects Then
            rbCurrentProject.Checked = True
        Else
            rbAllProjects.Checked = True
        End If

        Dim Result As DialogResult = Me.ShowDialog(controlToolWindow)

        If Result = DialogResult.Yes Then
            AllProjects = Not (CanChoose AndAlso rbCurrentProject.Checked)
        End If
        Return Result
    End Function

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9070, "Remove Language")
        lblWarning.Text = ml_string(9075, "The translations of this language are deleted from the project database and its resource files are removed. The original language is never removed.")
        btYes.Text = ml_string(9076, "Remove")
        btNo.Text = ml_string(43, "Cancel")
    End Sub

    Private Sub frmRemoveLanguage_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
