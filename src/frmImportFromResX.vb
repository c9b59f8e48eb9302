Imports System.Globalization

''' <summary>
''' Chooses the languages whose translations are read back from the project's resource files.
''' Offered are the cultures of the project's .resx files (e.g. Form1.de-DE.resx) and the
''' project's own languages, the original language excepted. OK returns a new collection: the
''' project's own language objects, and new ones for cultures the project does not have yet (the
''' caller adds those to the project).
''' </summary>
Friend Class frmImportFromResX

    ''' <summary>
    ''' Runs parallel to the items of clbLanguages. ImportResx fills both in the same order, so a
    ''' checked index in the list box is the index of that language here.
    ''' </summary>
    Private mLanguages As List(Of MyCultureInfo)

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        Me.HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' The culture tags found in the names of the project's resource files, e.g. "de-DE" in
    ''' "Form1.de-DE.resx".
    ''' </summary>
    Friend Shared Function CulturesInResxFiles(ByVal MLProject As clsProject) As List(Of String)
        Dim Tags As New List(Of String)
        For Each Pit As EnvDTE.ProjectItem In New clsProjectItemArray(MLProject.Project, clsProjectItemArray.enumFilter.OnlyResX)
            ' Example: Form1.de-DE.resx splits into Form1, de-DE and resx, so the tag is the part
            ' just before the extension. Form1.resx has only two parts and is skipped.
            Dim Parts() As String = Pit.Name.Split("."c)
            If Parts.Length >= 3 Then
                Dim Tag As String = Parts(Parts.Length - 2)
                ' A tag is kept only when MyCultureInfo.DoesCultureExist accepts it, and only
                ' once. A second file whose tag differs only in letter case (de-de) adds nothing,
                ' and the first spelling stays.
                If MyCultureInfo.DoesCultureExist(Tag) AndAlso Not Tags.Contains(Tag, StringComparer.OrdinalIgnoreCase) Then
                    Tags.Add(Tag)
                End If
            End If
        Next
        Return Tags
    End Function

    ''' <summary>
    ''' The list is rebuilt from scratch on each call. SelectedLanguages is replaced only on OK; on
    ''' any other result the caller's variable keeps its value.
    ''' </summary>
    Public Function ImportResx(ByVal MLProject As clsProject, ByRef SelectedLanguages As MyCultureInfoCollection) As DialogResult
        lblTitle.Text = String.Format(ml_string(9241, "Read the translations of project {0} from the resource files of these languages:"), MLProject.ProjectName)
        mLanguages = New List(Of MyCultureInfo)
        clbLanguages.Items.Clear()
        Dim InFiles As List(Of String) = CulturesInResxFiles(MLProject)
        For Each mci As MyCultureInfo In MLProject.Languages
            If Not MLProject.IsOriginalLanguage(mci) Then
                mLanguages.Add(mci)
                ' A language the project already has is pre-checked only when a resource file with
                ' its tag exists, compared without regard to letter case.
                clbLanguages.Items.Add(mci.ToString(), InFiles.Contains(mci.IetfTag, StringComparer.OrdinalIgnoreCase))
            End If
        Next
        For Each Tag As String In InFiles
            Dim ci As New CultureInfo(Tag)
            ' The lookup uses ci.Name, the culture's own spelling of the tag. Languages already in
            ' the project and the original language are therefore not listed a second time.
            If MLProject.Languages.GetByIetfTag(ci.Name) Is Nothing AndAlso Not MLProject.IsOriginalLanguage(ci) Then
                Dim mci As New MyCultureInfo(ci)
                mLanguages.Add(mci)
                ' Cultures that are new to the project start checked, like project languages that
                ' have resource files.
                clbLanguages.Items.Add(String.Format(ml_string(9242, "{0} (new)"), mci.ToString()), True)
            End If
        Next

        ' Closing by the title bar or by Cancel leaves this value, so only btOK_Click produces OK.
        Me.DialogResult = DialogResult.Cancel
        Me.ShowDialog(controlToolWindow)

        If Me.DialogResult = DialogResult.OK Then
            SelectedLanguages = New MyCultureInfoCollection
            For Each Index As Integer In clbLanguages.CheckedIndices
                SelectedLanguages.Add(mLanguages(Index))
            Next
        End If
        Return Me.DialogResult
    End Function

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        ' The dialog stays open while nothing is checked, so an OK result always carries at least
        ' one language.
        If clbLanguages.CheckedIndices.Count = 0 Then
            clsMessage.ShowMessage(ml_string(570, "No language selected"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Used by the All and None buttons to check or clear every row.
    ''' </summary>
    Private Sub SetAll(ByVal Value As Boolean)
        For i As Integer = 0 To clbLanguages.Items.Count - 1
            clbLanguages.SetItemChecked(i, Value)
        Next
    End Sub

    Private Sub btAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAll.Click
        SetAll(True)
    End Sub

    Private Sub btNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btNone.Click
        SetAll(False)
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
        Me.Text = ml_string(9240, "Import from Resource Files")
        btAll.Text = ml_string(123, "All")
        btNone.Text = ml_string(124, "None")
        btOK.Text = ml_string(40, "OK")
        btCancel.Text = ml_string(43, "Cancel")
        btHelp.Text = ml_string(44, "Help")
    End Sub

    ''' <summary>
    ''' The runtime event is shared. Without this the disposed form would still be called on each
    ''' language change.
    ''' </summary>
    Private Sub frmImportFromResX_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
