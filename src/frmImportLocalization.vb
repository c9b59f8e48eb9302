' Dialog that scans the project's form and control sources with a user-supplied regular
' expression, matches each hit against the strings of a chosen neutral resx file, and then
' rewrites the matched calls into ml_string calls with new string IDs. ShowImportLocalization
' fills the combo boxes from the registry and the project tree, then shows the form modally.
' btSearch_Click fills Hits, the resource item ResPit and the compiled RegExOb. btImport_Click
' consumes all three, so it depends on a prior search. After rewriting the sources, the import
' pulls translations from sibling culture resx files through ImportedResources.
Imports EnvDTE
Imports System.Globalization
Imports System.IO
Imports System.Resources
Imports System.Text
Imports System.Text.RegularExpressions

Friend Class frmImportLocalization


    ''' <summary>
    ''' Accepts a name of the form base.resx or base.tag.resx, where the base has no dots, and
    ''' captures the optional middle part as the ietf group used by AddChildren.
    ''' </summary>
    Private mResxRegEx As Regex = New Regex("^[^\.]*?\.(?:(?<ietf>[^\.]+)\.)?resx$", RegexOptions.IgnoreCase)
    Private mMLProject As clsProject
    Private Response As DialogResult

    ''' <summary>
    ''' Compiled in btSearch_Click with the case option chosen there, then applied to each file by
    ''' ScanFullText.
    ''' </summary>
    Private RegExOb As Regex
    ''' <summary>
    ''' Resource item selected at search time; btImport_Click also derives the culture file pattern
    ''' from its file name.
    ''' </summary>
    Private ResPit As ProjectItem = Nothing

    ''' <summary>
    ''' Hits in scan order, files in collection order and matches in ascending offset within a file;
    ''' the grid is bound to this list and btImport_Click relies on that ordering.
    ''' </summary>
    Private Hits As New List(Of clsExistingLocalization)
    Private mLangAdded As Boolean = False
    ''' <summary>
    ''' Maps each imported resource key to the string ID assigned on import, so repeated keys reuse
    ''' one ID and culture files can be matched back by key.
    ''' </summary>
    Private ImportedResources As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Returns OK only when btImport_Click completes and closes the form; LanguageAdded is written
    ''' after the modal dialog returns.
    ''' </summary>
    Public Function ShowImportLocalization(ByVal MLProject As clsProject, ByRef LanguageAdded As Boolean) As DialogResult

        mMLProject = MLProject
        Response = DialogResult.Cancel

        Dim rkSettings As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(AddInSettings.RegKeySettings)
        ' The flag is written as a Long by btSearch_Click, and CBool turns it back into a Boolean.
        chkCaseSensitive.Checked = CBool(rkSettings.GetValue("ImportCaseSensitive", False))
        rkSettings.Close()

        btImport.Enabled = False
        LoadStrings()
        LoadResxFileList()

        ' Blocks until the form closes; mLangAdded and Response are set by the handlers during the
        ' dialog.
        Me.ShowDialog(controlToolWindow)

        LanguageAdded = mLangAdded

        Return Response

    End Function

    Private ReadOnly Property RegExRegKey() As String
        Get
            Return AddInSettings.RegKeySettings & "\RecentImportRegEx"
        End Get
    End Property

    Private Sub frmImportLocalization_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
    End Sub
    ''' <summary>
    ''' Reads the saved patterns RegEx000, RegEx001 and so on until the first missing value, at most
    ''' 50, and shows the newest one.
    ''' </summary>
    Private Sub LoadStrings()

        Dim i As Integer
        Dim NewStr As String

        Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(RegExRegKey)
        For i = 0 To 49
            NewStr = CStr(rk.GetValue(KeyString(i)))
            If NewStr Is Nothing Then Exit For
            cboRegEx.Items.Add(NewStr)
        Next
        rk.Close()

        If cboRegEx.Items.Count > 0 Then cboRegEx.Text = CStr(cboRegEx.Items.Item(0))

    End Sub
    ''' <summary>
    ''' Rewrites the most-recently-used list so NewString becomes RegEx000, followed by the earlier
    ''' combo entries without duplicates, capped at 50 values in total.
    ''' </summary>
    Private Sub StoreStrings(ByVal NewString As String)

        Dim i As Integer
        Dim j As Integer
        Dim s As String

        Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(RegExRegKey)

        ' Clearing every value first prevents stale higher-numbered entries from surviving when
        ' the list gets shorter.
        For Each s In rk.GetValueNames
            rk.DeleteValue(s)
        Next

        i = 0
        rk.SetValue(KeyString(i), NewString)
        i = i + 1
        ' Runs backward so RemoveAt does not shift indices that have not been checked yet.
        For j = cboRegEx.Items.Count - 1 To 0 Step -1
            s = CStr(cboRegEx.Items.Item(j))
            If s = NewString Then
                cboRegEx.Items.RemoveAt(j)
            End If
        Next j

        For j = 0 To cboRegEx.Items.Count - 1
            s = CStr(cboRegEx.Items.Item(j))
            If Not String.IsNullOrEmpty(s) Then
                rk.SetValue(KeyString(i), s)
                i = i + 1
                ' i already counts RegEx000, so at most 49 older entries are kept.
                If i >= 50 Then Exit For
            End If
        Next
        rk.Close()

        ' Inserted after the registry write so the combo matches the stored order, with the newest
        ' entry first.
        cboRegEx.Items.Insert(0, NewString)
        cboRegEx.Text = NewString

    End Sub
    ''' <summary>
    ''' Builds zero-padded value names, for example index 7 gives RegEx007.
    ''' </summary>
    Private Function KeyString(ByVal Index As Integer) As String

        Dim s As String
        s = "RegEx" & Format(Index, "000")
        Return s

    End Function

    ''' <summary>
    ''' Fills the resource combo with candidate items from the whole project tree and preselects the
    ''' first one.
    ''' </summary>
    Private Sub LoadResxFileList()

        AddChildren(mMLProject.Project.ProjectItems)

        If cboResourceFile.Items.Count > 0 Then
            Dim Pit As ProjectItem = TryCast(cboResourceFile.Items(0), ProjectItem)
            If Pit IsNot Nothing Then cboResourceFile.Text = Pit.Name
        End If

    End Sub

    ''' <summary>
    ''' Walks the project items recursively. An item of the given Kind is a candidate when its name
    ''' matches mResxRegEx and is either untagged or carries a middle part that is not a known
    ''' culture. For example, Form1.resx is listed, while Form1.de.resx is skipped because de builds
    ''' a CultureInfo. Any other item is searched through its children.
    ''' </summary>
    Private Sub AddChildren(ByVal Pits As ProjectItems)

        Dim fOK As Boolean
        For Each Pit As ProjectItem In Pits
            Select Case Pit.Kind
                Case "{6BB5F8EE-4483-11D3-8BCF-00C04F8EC28C}"
                    fOK = False
                    Dim m As Match = mResxRegEx.Match(Pit.Name)
                    If m.Success Then
                        Dim ietfTag As String = m.Groups("ietf").Value
                        If String.IsNullOrEmpty(ietfTag) Then
                            fOK = True
                        Else
                            Try
                                ' Only used to test the tag; success marks the file as
                                ' culture-specific and therefore not a candidate.
                                Dim ResourceCulture As New CultureInfo(ietfTag)
                                fOK = False
                            Catch ex As CultureNotFoundException
                                fOK = True
                            End Try
                        End If
                    End If
                    If fOK Then cboResourceFile.Items.Add(Pit)
                Case Else
                    If Pit.ProjectItems IsNot Nothing Then
                        AddChildren(Pit.ProjectItems)
                    End If
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Validates the pattern and the selected resource, saves the settings, loads the string
    ''' entries of the selected resx, scans every form or control that has code elements, and
    ''' rebinds the grid to the new hits.
    ''' </summary>
    Private Sub btSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSearch.Click

        Try

            Dim fOK As Boolean = True

            Dim CaseSensitive As Boolean = chkCaseSensitive.Checked
            Dim RegString As String = cboRegEx.Text
            ' An empty pattern makes fOK false, which skips every later step and leaves the old
            ' results displayed.
            fOK = RegString.Length > 0
            Dim ResxMap As New SortedList(Of String, String)

            If fOK Then

                ' Cleared only when a pattern is given; the later steps add to the new list.
                Hits.Clear()

                StoreStrings(RegString)
                Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(AddInSettings.RegKeySettings)
                rk.SetValue("ImportCaseSensitive", CLng(CaseSensitive))
                rk.Close()

                Dim ro As RegexOptions = RegexOptions.None
                ' IgnoreCase is the only option here, so a case-sensitive search uses
                ' RegexOptions.None.
                If Not CaseSensitive Then ro = RegexOptions.IgnoreCase
                Try
                    RegExOb = New Regex(RegString, ro)
                Catch ex As System.ArgumentException
                    clsMessage.ShowMessage(MLString.ml_string(989, "Error parsing Regular Expression") & vbCrLf & ex.Message, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                    RegExOb = Nothing
                End Try
                fOK = RegExOb IsNot Nothing
            End If

            If fOK Then
                fOK = cboResourceFile.Items.Count > 0
            End If
            If fOK Then
                ResPit = CType(cboResourceFile.SelectedItem, ProjectItem)
                fOK = ResPit IsNot Nothing
            End If
            If fOK Then
                ' The project's type resolver is passed so resx entries that reference project
                ' types can be read; BasePath makes relative file references resolve against the
                ' resx folder.
                Using rr As New ResXResourceReader(ResPit.FileNames(0), mMLProject.TypeResolver)
                    fOK = rr IsNot Nothing
                    If fOK Then rr.BasePath = Path.GetDirectoryName(ResPit.FileNames(0))
                    If fOK Then
                        ResxMap.Clear()
                        Dim de As DictionaryEntry
                        Dim ide As IDictionaryEnumerator = rr.GetEnumerator()
                        Do While ide.MoveNext
                            de = CType(ide.Current, DictionaryEntry)
                            ' Only string-valued entries go into the lookup; images and other
                            ' objects are ignored.
                            If TypeOf (de.Value) Is String Then
                                ResxMap.Add(CStr(de.Key), de.Value.ToString)
                            End If
                        Loop
                    End If

                    If fOK Then

                        With spProgress
                            .Text = MLString.ml_string(990, "Scanning components")
                            .Value = 0
                            .Maximum = mMLProject.FormsAndControls.Files.Count
                            .Minimum = 0
                        End With
                        For Each cf As clsFile In mMLProject.FormsAndControls.Files
                            spProgress.Text = cf.InternalName
                            If ContainsCodeElements(cf.Pit) Then
                                Using txt As New TextViewWrapper(cf.Pit, False)
                                    Dim FullText As String = txt.FullText
                                    ScanFullText(cf, FullText, ResxMap)
                                End Using
                            End If
                            ' The guard keeps Value from going past Maximum.
                            If spProgress.Value < spProgress.Maximum Then spProgress.Value += 1
                        Next
                        spProgress.Text = MLString.ml_string(991, "Scan completed")

                        ' Setting DataSource to Nothing first forces the binding source to reread
                        ' Hits, because the same list instance is bound again.
                        bsResults.DataSource = Nothing
                        bsResults.Clear()
                        bsResults.DataSource = Hits
                        dgResults.Refresh()
                        btImport.Enabled = Hits.Count > 0
                    End If
                End Using
            End If

        Catch ex As Exception
            Dim ef As New frmError
            ef.ShowError(ex, "Unhandled error importing existing localization")
        End Try

    End Sub

    ''' <summary>
    ''' Every regex match becomes a hit, found or not. A hit is marked as existing only when its
    ''' Param is non-empty and is a key in the resx map, in which case the resource text is copied
    ''' onto it.
    ''' </summary>
    Private Sub ScanFullText(ByVal cf As clsFile, ByVal FullText As String, ByVal ResMap As SortedList(Of String, String))

        Dim hit As clsExistingLocalization
        For Each foundMatch As Match In RegExOb.Matches(FullText)
            hit = New clsExistingLocalization(cf, foundMatch)
            If hit.Param.Length > 0 AndAlso ResMap.ContainsKey(hit.Param) Then
                hit.ResourceExists = True
                hit.ResourceText = ResMap.Item(hit.Param)
            End If
            Hits.Add(hit)
        Next

    End Sub

    ''' <summary>
    ''' Hits are walked from last to first, so within one file each replacement happens at a higher
    ''' offset than the ones still pending. Earlier Match.Index values therefore stay valid in
    ''' newText. Each file is checked out and opened once, and it is written back when the loop
    ''' moves to a different item or ends. Afterwards, translations are imported from the matching
    ''' culture resx files and the dialog closes with OK.
    ''' </summary>
    Private Sub btImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btImport.Click

        Dim txt As TextViewWrapper = Nothing
        Try

            Dim hit As clsExistingLocalization
            Dim Ind As Integer
            Dim NewPit As ProjectItem
            Dim OldPit As ProjectItem = Nothing
            Dim oldText As String = Nothing
            Dim newText As StringBuilder = Nothing
            Dim id As Integer
            Dim fCancelled As Boolean = False

            ImportedResources.Clear()

            For Ind = Hits.Count - 1 To 0 Step -1

                hit = Hits(Ind)
                ' Hits without a matching resource, shown grey in the grid, are left untouched.
                If hit.ResourceExists Then
                    NewPit = hit.Pit
                    ' Works because Hits groups each file's matches contiguously, so a change of
                    ' item means the previous file is finished and can be saved.
                    If NewPit IsNot OldPit Then
                        If OldPit IsNot Nothing Then
                            txt.FullText = newText.ToString
                            txt.Save()
                            txt.Dispose()
                            txt = Nothing
                        End If
                        OldPit = NewPit
                        CheckOutProjectItem(NewPit)
                        txt = New TextViewWrapper(NewPit, True)
                        ' oldText stays unmodified, so the hit offsets can be checked against the
                        ' text as it was scanned, even after edits to newText.
                        oldText = txt.FullText
                        newText = New StringBuilder(oldText)
                    End If

                    ' Guards against edits made between search and import; the loop stops, and
                    ' later hits in this file and in earlier files are not rewritten.
                    If oldText.Substring(hit.Match.Index, hit.Match.Length) <> hit.Text Then
                        clsMessage.ShowMessage(MLString.ml_string(992, "Text in file has changed"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                        Exit For
                    End If

                    If ImportedResources.ContainsKey(hit.Param) Then
                        id = ImportedResources(hit.Param)
                    Else
                        ' A key seen for the first time gets a fresh ID, and its resx text is
                        ' stored as the original-language text when that language is defined.
                        id = mMLProject.GetNewStringIDValue(Nothing)
                        ImportedResources.Add(hit.Param, id)

                        If mMLProject.OriginalLanguageDefined Then
                            mMLProject.StoreText(id, mMLProject.OriginalLanguage, hit.ResourceText, ITranslation.enumTranslationStatus.tsOriginalText)
                        End If

                    End If
                    Dim strReplacement As String = Nothing
                    ' Builds the call in the syntax of the file's code model language, for example
                    ' ID 12 with text Hello in a VB file gives ml_string(12,"Hello").
                    Select Case NewPit.FileCodeModel.Language
                        Case CodeModelLanguageConstants.vsCMLanguageVB
                            strReplacement = String.Format("ml_string({0},""{1}"")", id, hit.ResourceText)
                        Case CodeModelLanguageConstants.vsCMLanguageCSharp
                            strReplacement = String.Format("ml.ml_string({0}, ""{1}"")", id, hit.ResourceText)
                        Case CodeModelLanguageConstants.vsCMLanguageVC
                            strReplacement = String.Format("ML_STRING({0}, ""{1}"")", id, hit.ResourceText)
                    End Select

                    newText.Remove(hit.Match.Index, hit.Match.Length)
                    newText.Insert(hit.Match.Index, strReplacement)
                End If
            Next
            ' Saves the last file visited, which the change-of-item test in the loop never
            ' reaches.
            If OldPit IsNot Nothing Then
                txt.FullText = newText.ToString
                txt.Save()
                txt.Dispose()
                txt = Nothing
            End If


            Dim fnResx As String = ResPit.FileNames(0)
            ' For a selected Strings.resx, the pattern is ^Strings\.([a-z\-]*)\.resx$, which
            ' matches names such as Strings.de-DE.resx and captures de-DE.
            Dim rxPattern As String = "^" & Regex.Escape(Path.GetFileNameWithoutExtension(fnResx)) & "\.([a-z\-]*)\.resx$"
            Dim rx As New Regex(rxPattern, RegexOptions.IgnoreCase)
            ImportCultureResxFiles(mMLProject.Project.ProjectItems, rx, fCancelled)
            Response = System.Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception
            Dim ef As New frmError
            ef.ShowError(ex, "Unhandled error importing existing localization")
        Finally
            If txt IsNot Nothing Then txt.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Recursively finds resx files named after the selected resource with a known culture tag. For
    ''' each one, it ensures the culture exists as a project language, adding it and setting
    ''' mLangAdded if it is missing. It then stores that file's string for every key in
    ''' ImportedResources as an imported translation under the assigned ID. Cancelled is ByRef so a
    ''' cancel deep in the tree stops all enclosing loops.
    ''' </summary>
    Private Sub ImportCultureResxFiles(ByVal Pits As ProjectItems, ByVal rx As Regex, ByRef Cancelled As Boolean)

        Dim fnResx As String
        Dim ResourceMap As New SortedList(Of String, String)

        For Each Pit As ProjectItem In Pits
            Select Case Pit.Kind
                Case "{6BB5F8EE-4483-11D3-8BCF-00C04F8EC28C}"
                    Dim m As Match = rx.Match(Pit.Name)
                    If m.Success AndAlso IsKnownCulture(m.Groups(1).ToString) Then
                        Dim ietfTag As String = m.Groups(1).ToString

                        ' Files whose tag is not a known culture are skipped by the test
                        ' above.
                        Dim ResourceCulture As New CultureInfo(ietfTag)

                        Dim mlCulture As MyCultureInfo
                        With mMLProject.Languages
                            mlCulture = .GetByIetfTag(ietfTag)
                            If mlCulture Is Nothing Then
                                mlCulture = New MyCultureInfo(ResourceCulture)
                                .AddToPdb(mlCulture, mMLProject.TranslationStore)
                                mLangAdded = True
                            End If
                        End With

                        fnResx = Pit.FileNames(0)
                        ' ResourceMap is reused for each file and cleared here, so keys from one
                        ' culture file never leak into another.
                        Using rr As New ResXResourceReader(fnResx, mMLProject.TypeResolver)
                            ResourceMap.Clear()
                            If rr IsNot Nothing Then
                                rr.BasePath = Path.GetDirectoryName(Pit.FileNames(0))
                                Dim de As DictionaryEntry
                                Dim ide As IDictionaryEnumerator = rr.GetEnumerator()
                                Do While ide.MoveNext
                                    de = CType(ide.Current, DictionaryEntry)
                                    If TypeOf (de.Value) Is String Then
                                        ResourceMap.Add(CStr(de.Key), de.Value.ToString)
                                    End If
                                Loop
                            End If
                        End Using

                        For Each kvp As KeyValuePair(Of String, Integer) In ImportedResources
                            If ResourceMap.ContainsKey(kvp.Key) Then
                                ' StoreText reporting Cancelled ends this file's loop; the check
                                ' after the Select then stops the item loop as well.
                                If mMLProject.StoreText(kvp.Value, mlCulture, ResourceMap.Item(kvp.Key), ITranslation.enumTranslationStatus.tsImportedLocalization) = ITranslationStore.AddTranslationStatus.Cancelled Then
                                    Cancelled = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                Case Else
                    If Pit.ProjectItems IsNot Nothing Then
                        ImportCultureResxFiles(Pit.ProjectItems, rx, Cancelled)
                    End If
            End Select
            ' Also catches a cancel raised inside the recursive call for a child collection.
            If Cancelled Then Exit For
        Next

    End Sub

    ''' <summary>
    ''' Treats a tag as a culture exactly when the CultureInfo constructor does not throw
    ''' CultureNotFoundException.
    ''' </summary>
    Private Function IsKnownCulture(ByVal ietfTag As String) As Boolean
        Try
            Dim ci As New CultureInfo(ietfTag)
            Return True
        Catch ex As CultureNotFoundException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shades rows whose hit has no matching resource, so they are visibly excluded from the
    ''' import.
    ''' </summary>
    Private Sub dgResults_RowPrePaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPrePaintEventArgs) Handles dgResults.RowPrePaint

        Try

            Dim nExL As clsExistingLocalization = TryCast(dgResults.Rows(e.RowIndex).DataBoundItem, clsExistingLocalization)
            If nExL IsNot Nothing Then
                If Not nExL.ResourceExists Then
                    ' Rows are only ever set to grey here and never reset, which works because the
                    ' grid is rebound after each search.
                    dgResults.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.Gainsboro
                End If
            End If

        Catch ex As Exception
            'problems painting the row - ignore

        End Try

    End Sub

    ''' <summary>
    ''' Logs grid data errors instead of letting the grid show its default error dialog.
    ''' </summary>
    Private Sub dgResults_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgResults.DataError

        Log("dgResults_DataError")

    End Sub

    Private Sub btHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btHelp.Click

        Try
            System.Windows.Forms.Help.ShowHelp(Me, AddInSettings.HelpFileName, HelpProvider1.GetHelpKeyword(Me))
        Catch ex As Exception
            Dim ef As New frmError
            ef.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Applies the current UI language to the form's captions and column headers; it runs at
    ''' construction and again whenever the runtime language changes.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()

        Me.Text = MLString.ml_string(980, "Import Existing Localization")
        btCancel.Text = MLString.ml_string(43, "Cancel")
        btHelp.Text = MLString.ml_string(44, "Help")
        btImport.Text = MLString.ml_string(109, "Import")
        btSearch.Text = MLString.ml_string(169, "Search")
        chkCaseSensitive.Text = MLString.ml_string(183, "Case Sensitive")
        FileDataGridViewTextBoxColumn.HeaderText = MLString.ml_string(983, "File")
        lblPattern.Text = MLString.ml_string(982, "Regular expression for localization function calls")
        lblTitle.Text = MLString.ml_string(980, "Import Existing Localization")
        lbResourceFile.Text = MLString.ml_string(988, "Resource File")
        ParamDataGridViewTextBoxColumn.HeaderText = MLString.ml_string(1536, "Param")
        ResourceExists.HeaderText = MLString.ml_string(986, "Exists?")
        ResourceText.HeaderText = MLString.ml_string(987, "Resource String")
        TextDataGridViewTextBoxColumn.HeaderText = MLString.ml_string(984, "Text")
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ml_UpdateControls()
        HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        ' Subscribes to the shared language event so the captions update while the form exists.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' Unsubscribes so the static event no longer holds a reference to this disposed form or calls
    ''' into it.
    ''' </summary>
    Private Sub frmImportLocalization_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub
End Class
