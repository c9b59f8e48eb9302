''' <summary>
''' Changes the culture under which a language's translations are kept, e.g. "de" to "de-DE", in
''' every active project that has it: the new language is added to the project store, the
''' translations are transferred to it and the old language is removed. The caller then
''' retargets the grid columns and the resource files. The original language of a project is not
''' changed here, and a language that an active project already has is refused.
''' </summary>
Friend Class frmChangeLanguage

    Private mOldLanguage As MyCultureInfo
    Private mNewLanguage As MyCultureInfo

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Public Function ChangeLanguage(ByVal OldLanguage As MyCultureInfo, ByRef NewLanguage As MyCultureInfo) As DialogResult
        mOldLanguage = OldLanguage
        mNewLanguage = Nothing
        lblTitle.Text = String.Format(ml_string(9151, "Keep the texts of {0} ({1}) under this language instead:"), OldLanguage.CultureInfo.DisplayName, OldLanguage.IetfTag)
        LocaleList.SelectedIetfTag = OldLanguage.IetfTag

        Me.DialogResult = DialogResult.Cancel
        Me.ShowDialog(controlToolWindow)

        If Me.DialogResult = DialogResult.OK Then
            NewLanguage = mNewLanguage
        End If
        Return Me.DialogResult
    End Function

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Dim mci As MyCultureInfo = LocaleList.SelectedMyCulture
            If mci Is Nothing Then
                clsMessage.ShowMessage(ml_string(570, "No language selected"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If
            Dim OldTag As String = mOldLanguage.IetfTag
            Dim NewTag As String = mci.CultureInfo.Name

            For Each Prj As clsProject In ActiveProjects
                If Prj.Languages.ExistsByIetfTag(NewTag) Then
                    clsMessage.ShowMessage(String.Format(ml_string(9152, "Project {0} already has the language {1}."), Prj.ProjectName, mci.CultureInfo.DisplayName), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    Exit Sub
                End If
                If Prj.IsOriginalLanguage(OldTag) Then
                    clsMessage.ShowMessage(String.Format(ml_string(9153, "{0} is the original language of project {1} and cannot be changed here."), mOldLanguage.CultureInfo.DisplayName, Prj.ProjectName), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    Exit Sub
                End If
            Next

            Me.Cursor = Cursors.WaitCursor
            Try
                For Each Prj As clsProject In ActiveProjects
                    If Prj.Languages.ExistsByIetfTag(OldTag) Then
                        Dim Store As ITranslationStore = Prj.TranslationStore
                        Prj.Languages.AddToPdb(mci, Store)
                        ' AddToPdb adds nothing when the project has a language with the same LCID.
                        If Not Prj.Languages.ExistsByIetfTag(NewTag) Then Continue For
                        Store.Transfer(Store.GetLanguage(NewTag), Store.GetLanguage(OldTag))
                        Prj.Languages.RemoveFromPdb(Store, OldTag)
                        Prj.Dirty = True
                    End If
                Next
            Finally
                Me.Cursor = Cursors.Default
            End Try

            mNewLanguage = mci
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Dim ErrFrm As New frmError
            ErrFrm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9150, "Change Language Identification")
        cmdCancel.Text = ml_string(43, "Cancel")
        cmdOK.Text = ml_string(40, "OK")
    End Sub

    Private Sub frmChangeLanguage_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
