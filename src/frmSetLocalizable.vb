''' <summary>
''' Sets the Localizable property of Windows Forms designers, showing the progress while the
''' designers are opened one after the other. For a whole project these are the components with a
''' designer that are Windows Forms and not ignored; for a list, the components given. The names
''' of components whose property could not be set are shown at the end.
''' </summary>
Friend Class frmSetLocalizable

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Public Sub SetLocalizable(ByVal MLProject As clsProject, ByVal NewState As Boolean)
        Dim Facs As New List(Of clsFormOrControl)
        If MLProject.WindowsForms Then
            For Each foc As clsFormOrControl In MLProject.FormsAndControls
                If foc.HasDesigner AndAlso IsWinForms(foc.UiType) AndAlso _
                   Not MLProject.ProjectInfo.IsIgnoredModule(foc.InternalName) Then
                    Facs.Add(foc)
                End If
            Next
        End If
        SetLocalizable(Facs, NewState)
    End Sub

    Public Sub SetLocalizable(ByVal Facs As List(Of clsFormOrControl), ByVal NewState As Boolean)
        If Facs.Count = 0 Then Exit Sub

        Dim Failed As New List(Of String)
        pbProgress.Minimum = 0
        pbProgress.Maximum = Facs.Count
        pbProgress.Value = 0
        If NewState Then
            lblTitle.Text = ml_string(9191, "Making the forms localizable")
        Else
            lblTitle.Text = ml_string(9192, "Making the forms not localizable")
        End If
        Me.Show()
        Try
            For Each foc As clsFormOrControl In Facs
                lblComponent.Text = foc.InternalName
                Me.Refresh()
                If Not foc.MLProject.ResXUtil.SetLocalizableFoc(foc, NewState) Then
                    Log("SetLocalizable: could not set Localizable={0} for {1}", NewState, foc.InternalName)
                    Failed.Add(foc.InternalName)
                End If
                pbProgress.Value += 1
            Next
        Finally
            Me.Hide()
        End Try

        If Failed.Count > 0 Then
            clsMessage.ShowMessage(ml_string(9193, "The Localizable property could not be set for:") & vbCrLf & String.Join(vbCrLf, Failed.ToArray()), _
                                   MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        End If
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9190, "Localizable")
    End Sub

    Private Sub frmSetLocalizable_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
