''' <summary>
''' Asked when the tool window is opened again while projects are active: rescan them, pick
''' another project, or leave everything as it is. The check box turns the question off.
''' </summary>
Friend Class frmRescanProject

    Public Enum enumRescanResponse
        rrCancel
        rrRescan
        rrSelectProject
    End Enum

    Private mResponse As enumRescanResponse = enumRescanResponse.rrCancel

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' ProjectNames is the comma-separated list of the active projects; selecting another project
    ''' is offered only when the solution has more than one.
    ''' </summary>
    Public Function ShowRescanDialog(ByVal ProjectNames As String, ByVal ProjectCount As Integer) As enumRescanResponse
        mResponse = enumRescanResponse.rrCancel
        lblProjects.Text = ProjectNames.Replace(",", ", ")
        btSelectProject.Enabled = ProjectCount > 1
        cbNextTime.Checked = AddInSettings.ShowRescanDialog

        Me.ShowDialog(controlToolWindow)

        If cbNextTime.Checked <> AddInSettings.ShowRescanDialog Then
            AddInSettings.ShowRescanDialog = cbNextTime.Checked
            AddInSettings.SaveToRegistry()
        End If
        Return mResponse
    End Function

    Private Sub btRescan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btRescan.Click
        mResponse = enumRescanResponse.rrRescan
        Me.Close()
    End Sub

    Private Sub btSelectProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSelectProject.Click
        mResponse = enumRescanResponse.rrSelectProject
        Me.Close()
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(165, "Rescan")
        lblQuestion.Text = ml_string(9031, "Rescan the active projects?")
        cbNextTime.Text = ml_string(923, "Show this dialog next time")
        btRescan.Text = ml_string(165, "Rescan")
        btSelectProject.Text = ml_string(9032, "Select Project")
        btCancel.Text = ml_string(43, "Cancel")
    End Sub

    Private Sub frmRescanProject_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
