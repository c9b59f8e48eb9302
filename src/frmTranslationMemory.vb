' Runs a modal dialog that suggests a translation for one source text, from earlier translations
' in the translation memory or from the Microsoft or Google online translators.
' ShowTranslationMemory loads the texts and shows the dialog. On its first activation the form
' splits the source text into a set of words, loads their rows into the words table, keeps the IDs
' of words not marked ignored and fills the tree grid with stored translations that share those
' words. Double-clicking a translation row, restoring the original or calling an online translator
' replaces the translation text box. On OK the text and a status are handed back through the ByRef
' parameters.
Imports System.Net.Http
Imports System.Text
Imports Google.Cloud.Translation.V2
Imports Newtonsoft.Json
Imports Wintellect.PowerCollections

Friend Class frmTranslationMemory

    ''' <summary>
    ''' Column indexes of the tree grid, used by CellValueNeeded to decide which item property a
    ''' cell shows.
    ''' </summary>
    Private Enum enumTranslationColumns
        tcOriginalText = 0
        tcNewText = 1
    End Enum

    ''' <summary>
    ''' Dialog result of the current showing; it stays Cancel until ShowDialog returns something
    ''' else.
    ''' </summary>
    Private Response As DialogResult

    Private mMlProject As clsProject
    Private mOriginalText As String
    ''' <summary>
    ''' The translation passed in by the caller, kept so btRestore can put it back.
    ''' </summary>
    Private mOrigTranslation As String
    ''' <summary>
    ''' The last string given to ShowTranslation, before its line endings were normalised; it is
    ''' returned on OK when the user has not typed in the box since.
    ''' </summary>
    Private mUneditedTranslation As String
    Private mOriginal As MyCultureInfo
    Private mNew As MyCultureInfo

    ''' <summary>
    ''' Guards the Activated/Shown handler so the word lookup and grid fill run only once per
    ''' showing.
    ''' </summary>
    Private mActivated As Boolean = False
    Private mGridInitialised As Boolean = False
    Private mStatus As ITranslation.enumTranslationStatus

    Private mOriginalEdited As Boolean = False
    Private mTranslationEdited As Boolean = False

    ''' <summary>
    ''' Distinct words of the source text, plus any additional words, that are looked up in the
    ''' words table.
    ''' </summary>
    Private mWordSet As [Set](Of String)
    ''' <summary>
    ''' WordIDs of looked-up words not flagged Ignored; FindTranslations queries the memory with
    ''' exactly these IDs.
    ''' </summary>
    Private mWordIdsNotIgnored As [Set](Of Integer)

    Public Overloads Function ShowTranslationMemory(ByVal MLProject As clsProject,
                                                    ByVal OriginalCulture As MyCultureInfo,
                                                    ByVal NewCulture As MyCultureInfo,
                                                    ByVal OriginalText As String, ByRef Translation As String,
                                                    ByRef Status As ITranslation.enumTranslationStatus) As DialogResult

        Response = DialogResult.Cancel

        mMlProject = MLProject
        mOriginal = OriginalCulture
        mNew = NewCulture
        mOriginalText = OriginalText
        mOrigTranslation = Translation
        mStatus = Status

        lblOriginalLanguage.Text = mOriginal.CultureInfo.DisplayName
        lblNewLanguage.Text = mNew.CultureInfo.DisplayName

        ' Any mix of CRLF, lone CR and lone LF becomes CRLF, so the text box shows every break;
        ' for example "a" CR "b" LF "c" becomes "a" CRLF "b" CRLF "c".
        Dim newString As String = OriginalText.Replace(vbCrLf, vbLf)
        newString = newString.Replace(vbCr, vbLf)
        newString = newString.Replace(vbLf, vbCrLf)
        txtOriginalText.Text = newString
        ' Setting the text above raised TextChanged, which set this flag, so it is cleared to mean
        ' "not edited by the user".
        mOriginalEdited = False

        ShowTranslation(Translation)
        ' Set again after ShowTranslation, whose TextChanged sets tsEdited.
        mStatus = Status

        Tabber.SelectedTab = tpTranslationMemory

        ' Reset so the Activated/Shown handler builds the word set and grid again for this
        ' showing.
        mActivated = False
        mGridInitialised = False

        ' Both buttons stay enabled even when a service cannot be used; clicking one then explains
        ' why, and the flat Popup style only marks it as unavailable.
        btMicrosoftTranslator.Enabled = True
        btGoogleTranslator.Enabled = True

        If ((MicrosoftTranslatorReallyAvailable(MLProject)) AndAlso (NewCulture.MicrosoftTranslatorSupport)) Then
            btMicrosoftTranslator.FlatStyle = FlatStyle.Standard
        Else
            btMicrosoftTranslator.FlatStyle = FlatStyle.Popup
        End If
        If ((GoogleTranslatorReallyAvailable(MLProject)) AndAlso (NewCulture.GoogleTranslatorSupport)) Then
            btGoogleTranslator.FlatStyle = FlatStyle.Standard
        Else
            btGoogleTranslator.FlatStyle = FlatStyle.Popup
        End If

        Response = ShowDialog(controlToolWindow)

        If (Response = System.Windows.Forms.DialogResult.OK) Then
            ' Typed edits are returned as shown in the box; otherwise the string last given to
            ' ShowTranslation is returned with its own line endings.
            If (mTranslationEdited) Then
                Translation = txtTranslation.Text
            Else
                Translation = mUneditedTranslation
            End If
            Status = mStatus
        End If

        ' Runs whether the dialog was accepted or cancelled.
        gdb.Words_Update()

        ShowTranslationMemory = Response
    End Function

    ''' <summary>
    ''' Builds the tree: one top-level group per word or word combination, with the matching memory
    ''' entries as children. Rows are read in the order gdb.TranslationMemory returns them. A new
    ''' group starts only when both WordID and WordText change, so rows are appended to the current
    ''' group until then. Children with the same TextIDInTargetLanguage are then merged: a duplicate
    ''' under the same group is dropped, and a match across groups moves into a group named by the
    ''' union of both groups' words. Finally groups are sorted so those covering more words come
    ''' first.
    ''' </summary>
    Private Sub FindTranslations(ByVal OrigMci As MyCultureInfo, ByVal TargetMci As MyCultureInfo)
        Dim activeRow As Integer
        Dim LastWordId As Integer = -1
        Dim group As clsTransMemoryGridItem
        Dim baserow As clsTransMemoryGridItem = Nothing
        Dim container2 As clsTransMemoryGridItem
        Dim container3 As clsTransMemoryGridItem
        Dim basecontainer As String
        Dim addrow As Boolean

        tgvTranslations.Nodes.Clear()
        ' With no usable word IDs nothing is queried and the grid stays empty, but it is still
        ' sorted and marked initialised below.
        If mWordIdsNotIgnored.Count > 0 Then
            Const defaultnumberofwords As Integer = 1
            Dim lastaddedoriginaltext As String = ""

            Dim neutraloriginalid As Integer = OrigMci.GdbNeutralId
            Dim neutraltargetid As Integer = TargetMci.GdbNeutralId

            gdb.TranslationMemory_FillByNeutralIDsAndWordList(neutraloriginalid, neutraltargetid, mWordIdsNotIgnored)

            For Each Row As IGdbTranslationMemoryRow In gdb.TranslationMemory
                If LastWordId <> Row.WordID Then

                    If lastaddedoriginaltext <> Row.WordText Then
                        lastaddedoriginaltext = Row.WordText

                        baserow = New clsTransMemoryGridItem
                        baserow.NumberOfWords = defaultnumberofwords
                        baserow.OriginalText = lastaddedoriginaltext
                        tgvTranslations.Nodes.Add(baserow)
                    End If
                    LastWordId = Row.WordID
                End If

                ' Each memory row becomes a child of the current group; baserow is set on the
                ' first row, because LastWordId starts at -1.
                Dim container1 As New clsTransMemoryGridItem
                container1.TextIDInTargetLanguage = Row.TextID
                container1.StringID = Row.StringID
                container1.OriginalText = Row.OriginalText.ToString()
                container1.Translation = Row.TargetText.ToString()
                baserow.Nodes.Add(container1)
            Next

            ' A flat list of all children, so each pair can be compared regardless of which group
            ' holds them.
            Dim GridList = New List(Of clsTransMemoryGridItem)()

            'Make a List of all the nodes
            For Each baserow In tgvTranslations.Nodes
                For Each childrow As clsTransMemoryGridItem In baserow.Nodes
                    GridList.Add(childrow)
                Next
            Next

            'Merge all nodes with similar translation
            activeRow = 0
            ' O(n²) pairwise scan: each entry is compared with every later one, and removals step
            ' nextrow back so the element moved into the freed slot is not skipped.
            While activeRow < GridList.Count

                container2 = GridList(activeRow)
                Dim StringIDInTargetLanguage As Integer = container2.TextIDInTargetLanguage
                Dim nextrow As Integer = activeRow + 1
                While nextrow < GridList.Count
                    container3 = GridList(nextrow)
                    If StringIDInTargetLanguage = container3.TextIDInTargetLanguage Then

                        Dim ContainerAct As clsTransMemoryGridItem = container2.Parent
                        Dim ContainerAct1 As clsTransMemoryGridItem = container3.Parent

                        ' Same group and same target text means a duplicate entry, so only the
                        ' later one is dropped.
                        If ContainerAct Is ContainerAct1 Then
                            ContainerAct1.Nodes.Remove(container3)

                            GridList.RemoveAt(nextrow)
                            nextrow = nextrow - 1

                        Else


                            ' Example: the entry is under "save" and its twin under "file", so the
                            ' merged group text is "file save".
                            basecontainer = MergeWordLists(ContainerAct.OriginalText, ContainerAct1.OriginalText)

                            addrow = False
                            For Each group In tgvTranslations.Nodes

                                ' An existing group with the same merged word list is reused
                                ' rather than duplicated.
                                If group.OriginalText = basecontainer Then
                                    addrow = True
                                    Exit For
                                End If
                            Next

                            If Not addrow Then

                                group = New clsTransMemoryGridItem
                                ' The new group's word count is the sum of both groups' counts,
                                ' for example 1 + 1 = 2 for "file save", which ranks it above
                                ' single-word groups when sorted.
                                group.NumberOfWords = ContainerAct.NumberOfWords + ContainerAct1.NumberOfWords
                                group.OriginalText = basecontainer
                                tgvTranslations.Nodes.Add(group)
                            End If

                            ' The first entry moves into the merged group and its twin is dropped,
                            ' so the shared translation appears once, under the combined words.
                            ContainerAct.Nodes.Remove(container2)
                            group.Nodes.Add(container2)

                            ContainerAct1.Nodes.Remove(container3)
                            GridList.RemoveAt(nextrow)
                            nextrow = nextrow - 1

                            ' Groups left without children are removed so no empty headers remain.
                            If ContainerAct.Nodes.Count = 0 Then
                                tgvTranslations.Nodes.Remove(ContainerAct)
                            End If

                            If ContainerAct1.Nodes.Count = 0 Then
                                tgvTranslations.Nodes.Remove(ContainerAct1)
                            End If

                        End If
                    End If
                    nextrow = nextrow + 1
                End While

                activeRow = activeRow + 1

            End While

        End If

        ' Sorted by descending NumberOfWords, so entries matching more of the source words are
        ' listed first.
        tgvTranslations.Nodes.Sort(AddressOf clsTransMemoryGridItem.CompareNumberOfWordsDesc)
        tgvTranslations.ExpandAll()
        mGridInitialised = True

    End Sub

    ''' <summary>
    ''' Reloads the words table for the current word set in the source language, so the Ignored
    ''' flags shown in dgvIgnored and read by CreateSqlInUsed belong to these words.
    ''' </summary>
    Private Sub MarkIgnoredWords()
        If mWordSet IsNot Nothing AndAlso mWordSet.Count > 0 Then
            gdb.Words_FillByNeutralIdAndWordList(mOriginal.GdbNeutralId, mWordSet)
            dgvIgnored.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Trims and collapses double spaces, splits on single spaces, and lets the set drop repeats;
    ''' "save the file the" gives {save, the, file}.
    ''' </summary>
    Private Sub CreateWordSet(ByVal Text As String)
        Text = TrimAndRemoveDoubleSpaces(Text, mOriginal.CultureInfo)
        Dim WordArray() As String
        WordArray = Split(Text, " ")
        mWordSet = New [Set](Of String)(WordArray)

        Me.dgvIgnored.AutoGenerateColumns = False
        ' Binds the ignored-words grid to the words table that MarkIgnoredWords fills next.
        Me.dgvIgnored.DataSource = gdb.Words

    End Sub

    ''' <summary>
    ''' Gathers the WordIDs of rows in gdb.Words whose Ignored flag is off; it must run after
    ''' MarkIgnoredWords has loaded the rows for the current word set.
    ''' </summary>
    Private Sub CreateSqlInUsed()
        mWordIdsNotIgnored = New [Set](Of Integer)
        For Each Row As IGdbWordsRow In gdb.Words
            Dim CurrentRow As IGdbWordsRow = Row
            If Not CurrentRow.Ignored Then
                mWordIdsNotIgnored.Add(CurrentRow.WordID)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the sorted union of two space-separated word lists with repeats removed; "file save"
    ''' and "open file" sort to file, file, open, save and yield "file open save". Duplicates are
    ''' skipped because sorting makes them adjacent. An empty word is skipped too, since LastWord
    ''' starts as String.Empty.
    ''' </summary>
    Private Function MergeWordLists(ByVal List1 As String, ByVal List2 As String) As String
        Dim singleword As String
        Dim Arr1() As String = List1.Split(" ")
        Dim Arr2() As String = List2.Split(" ")
        Dim MainArray As ArrayList = New ArrayList
        Dim LastWord As String = String.Empty

        MainArray.AddRange(Arr1)
        MainArray.AddRange(Arr2)
        MainArray.Sort()


        MergeWordLists = String.Empty

        For Each singleword In MainArray
            If singleword <> LastWord Then
                If MergeWordLists.Length > 0 Then MergeWordLists += " "
                MergeWordLists += singleword
                LastWord = singleword
            End If

        Next

    End Function

    ''' <summary>
    ''' Wired to both Activated and Shown; the mActivated flag makes the lookup run once, in the
    ''' order word set, word rows, non-ignored IDs, then grid.
    ''' </summary>
    Private Sub frmTranslationMemory_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.Shown
        Try
            If (mActivated = False) Then
                mActivated = True

                Me.Cursor = Cursors.WaitCursor
                Me.Refresh()

                CreateWordSet(mOriginalText)
                MarkIgnoredWords()
                CreateSqlInUsed()
                FindTranslations(mOriginal, mNew)
            End If
        Catch ex As Exception
            Dim ErrForm As New frmError
            ErrForm.ShowError(ex, "Unhandled error")
        Finally
            Me.Cursor = Cursors.Default
            Me.Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' Runs Words_Update and then recomputes the non-ignored IDs from gdb.Words, so Ignored boxes
    ''' toggled in dgvIgnored take effect; the word set itself is not rebuilt.
    ''' </summary>
    Private Sub btUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btUpdate.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.Refresh()

            gdb.Words_Update()

            Tabber.SelectedTab = tpTranslationMemory
            CreateSqlInUsed()
            FindTranslations(mOriginal, mNew)

        Catch ex As Exception
            Dim ErrForm As New frmError
            ErrForm.ShowError(ex, "Unhandled error")
        Finally
            Me.Cursor = Cursors.Default
            Me.Refresh()
        End Try

    End Sub

    ''' <summary>
    ''' Puts back the caller's translation; through TextChanged the status becomes tsEdited, and the
    ''' edited flag is cleared by ShowTranslation.
    ''' </summary>
    Private Sub btRestore_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btRestore.Click
        Try
            ShowTranslation(mOrigTranslation)
        Catch ex As Exception
            Dim ErrForm As New frmError
            ErrForm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Sets every caption from ml_string, passing an ID and a default text; it also runs whenever
    ''' the runtime language changes.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(875, "Translation Memory")
        Me.btCancel.Text = ml_string(43, "Cancel")
        Me.btGoogleTranslator.Text = ml_string(3786, "Google Translator")
        Me.btHelp.Text = ml_string(44, "Help")
        Me.btMicrosoftTranslator.Text = ml_string(3787, "Microsoft Translator")
        Me.btOK.Text = ml_string(40, "OK")
        Me.btUpdate.Text = ml_string(912, "Refresh translation list")
        Me.btUpdateWithAdditionalWords.Text = ml_string(912, "Refresh translation list")
        Me.ClsDgvCheckboxColumn1.HeaderText = ml_string(1160, "Ignored")
        Me.colIgnored.HeaderText = ml_string(1160, "Ignored")
        Me.colOriginal.HeaderText = ml_string(1159, "Original")
        Me.colTranslation.HeaderText = ml_string(879, "Translation")
        Me.colWord.HeaderText = ml_string(1161, "Word")
        Me.DataGridViewTextBoxColumn1.HeaderText = ml_string(1161, "Word")
        Me.lblAdditionalWords.Text = ml_string(1021, "Here you can enter additional words to search for:")
        Me.lblNewTextCaption.Text = ml_string(879, "Translation")
        Me.lblOriginalLanguage.Text = ml_string(5, "English")
        Me.lblOriginalTextCaption.Text = ml_string(876, "Original Text")
        Me.tpAdditionalWords.Text = ml_string(1019, "Additional Words")
        Me.tpIgnoredWords.Text = ml_string(880, "Ignored Words")
        Me.tpTranslationMemory.Text = ml_string(875, "Translation Memory")
    End Sub

    Public Sub New()
        mActivated = False
        mGridInitialised = False
        mOriginalEdited = False
        mTranslationEdited = False

        InitializeComponent()
        ml_UpdateControls()
        Me.HelpProvider1.HelpNamespace = AddInSettings.HelpFileName

        ' Unsubscribed in the Disposed handler, so the event stops calling into this form once it
        ' is disposed.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls

    End Sub

    Private Sub btHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btHelp.Click
        Try
            Help.ShowHelp(Me, AddInSettings.HelpFileName, HelpProvider1.GetHelpKeyword(Me))
        Catch ex As Exception
            Dim ErrForm As New frmError
            ErrForm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Appends the user's additional words to the stored source text, not to any edited text, and
    ''' runs the whole lookup again.
    ''' </summary>
    Private Sub btUpdateWithAdditionalWords_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btUpdateWithAdditionalWords.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.Refresh()

            Tabber.SelectedTab = tpTranslationMemory

            CreateWordSet(mOriginalText + " " + txtAdditionalWords.Text)
            MarkIgnoredWords()
            CreateSqlInUsed()
            FindTranslations(mOriginal, mNew)

        Catch ex As Exception
            Dim ErrForm As New frmError
            ErrForm.ShowError(ex, "Unhandled error")
        Finally
            Me.Cursor = Cursors.Default
            Me.Refresh()
        End Try

    End Sub

    Private Sub tgvTranslations_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles tgvTranslations.CellDoubleClick
        Try
            If e.RowIndex >= 0 Then
                Dim container As clsTransMemoryGridItem = tgvTranslations.GetNodeForVirtualIndex(e.RowIndex)

                ' Only level-2 rows hold a memory entry with a translation; level-1 rows are word
                ' groups.
                If container.Level = 2 Then
                    ' ShowTranslation clears mTranslationEdited, but TextChanged has already set
                    ' mStatus to tsEdited.
                    ShowTranslation(container.Translation)
                End If
            End If
        Catch ex As Exception
            Dim ErrForm As New frmError
            ErrForm.ShowError(ex, "Unhandled error")
        End Try

    End Sub

    Private Sub tgvTranslations_CellValidated(sender As Object, e As DataGridViewCellEventArgs) Handles tgvTranslations.CellValidated
        Try
            ' After the grid is filled, a validated cell in column 1 is invalidated so it is
            ' redrawn.
            If mGridInitialised AndAlso e.ColumnIndex = 1 Then
                tgvTranslations.InvalidateCell(e.ColumnIndex, e.RowIndex)
            End If
        Catch ex As Exception
            Dim ErrForm As New frmError
            ErrForm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub btMicrosoftTranslator_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btMicrosoftTranslator.Click
        Try
            ' The dialog explains only the first failing reason, checked in order: setting off,
            ' service status, no project, no original language, then source and target support.
            If Not MicrosoftTranslatorReallyAvailable(mMlProject) OrElse Not mNew.MicrosoftTranslatorSupport Then
                Dim initialmessage As String
                initialmessage = ml_string(3678, "Not available because: ") + vbCrLf
                If Not AddInSettings.UseMicrosoftTranslator Then
                    initialmessage += ml_string(3679, "Microsoft translator disabled in Multi-Language settings")
                ElseIf MTStatus <> enumMtStatus.mtAvailable Then
                    initialmessage += OnlineTranslationStatusText(MTStatus)
                ElseIf mMlProject Is Nothing Then
                    initialmessage += ml_string(3680, "No current project !!!")
                ElseIf Not mMlProject.OriginalLanguageDefined Then
                    initialmessage += ml_string(3681, "Current project has no original language")
                ElseIf Not mMlProject.OriginalLanguage.MicrosoftTranslatorSupport Then
                    initialmessage += ml_string(3682, "Microsoft translator does not support original language")
                ElseIf Not mNew.MicrosoftTranslatorSupport Then
                    initialmessage += ml_string(3683, "Microsoft translator does not support target language")
                End If
                clsMessage.ShowMessage(initialmessage, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            ' Text the user has edited in the source box is translated instead of the stored
            ' source text.
            Dim originalText As String = If(mOriginalEdited, txtOriginalText.Text, mOriginalText)
            originalText = PreProcessOnlineTranslation(originalText)

            ' Texts longer than 10240 characters are only logged and not sent, and no message is
            ' shown.
            If originalText.Length > 10240 Then
                Log("Skipping translation of string > 10240 characters")
                Exit Sub
            End If


            Const apiControllerName As String = "translate"    'Translate API
            'Cognitive Service API Documentation: https://docs.microsoft.com/en-us/azure/cognitive-services/translator/quickstart-translator
            ' V2: https://docs.azure.cn/en-us/cognitive-services/translator/translator-text-api
            ' V3: https://docs.azure.cn/en-us/cognitive-services/translator/reference/v3-0-reference
            Dim djson As String = JsonConvert.SerializeObject(New Object() {New With {.Text = originalText}})
            ' The interpolated part yields the base address and route, then String.Format fills
            ' {0} and {1} with the source and target tags, giving
            ' ".../translate?api-version=3.0&from=en&to=de" for English to German.
            Dim apiControllerUrl As String = String.Format(
                $"{GeneralSettings.MicrosoftTranslatorAddress}/{apiControllerName}?api-version=3.0" +
                    "&from={0}&to={1}",
                    mOriginal.MicrosoftTranslatorIetfTag,
                    mNew.MicrosoftTranslatorIetfTag)
            Dim jsonresult As String
            Using client As HttpClient = New HttpClient()
                Using request As HttpRequestMessage = New HttpRequestMessage()
                    'Set the method to POST
                    request.Method = HttpMethod.Post
                    'construct the URI and add headers
                    request.RequestUri = New Uri(apiControllerUrl)
                    request.Content = New StringContent(djson, Encoding.UTF8, "application/json")
                    request.Headers.Add("Ocp-Apim-Subscription-Key", "YOUR_TRANSLATOR_SUBSCRIPTION_KEY")
                    request.Headers.Add("Ocp-Apim-Subscription-Region", "global")
                    Log("About to call Microsoft Translator Text API v3")
                    'Send the request and get response
                    jsonresult = client.SendAsync(request).Result.Content.ReadAsStringAsync().Result
                    Try
                        ' Expects a response such as
                        ' [{"translations":[{"text":"Hallo","to":"de"}]}] and takes the text of
                        ' the first translation of the first element.
                        Dim result = (JsonConvert.DeserializeObject(Of List(Of Dictionary(Of String, List(Of Dictionary(Of String, String)))))(jsonresult))
                        Log("Results from Microsoft Translator")
                        Dim Translation As String = result.Item(0)("translations").Item(0)("text")
                        Translation = PostProcessOnlineTranslation(Translation)
                        ShowTranslation(Translation)

                        ' Set after ShowTranslation, because its TextChanged had set tsEdited.
                        mStatus = ITranslation.enumTranslationStatus.tsOnlineTranslation

                    Catch ex As JsonSerializationException
                        Log("JsonSerializationException with the following text")
                        Log(jsonresult)

                        Using ErrForm As New frmError
                            ErrForm.ShowError(ex, "Error deserializing json response from Microsoft Translator")
                        End Using
                    End Try
                End Using
            End Using

        Catch ex As Exception
            Dim ErrForm As New frmError
            ErrForm.ShowError(ex, "Error in Microsoft translation")
        End Try
    End Sub

    Private Sub txtTranslation_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtTranslation.TextChanged
        mStatus = ITranslation.enumTranslationStatus.tsEdited
        mTranslationEdited = True
    End Sub

    Private Sub txtOriginalText_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtOriginalText.TextChanged
        mOriginalEdited = True
    End Sub

    Private Sub btGoogleTranslator_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btGoogleTranslator.Click
        Try
            If Not (GoogleTranslatorReallyAvailable(mMlProject)) OrElse Not (mNew.GoogleTranslatorSupport) Then
                Dim initialmessage As String
                initialmessage = ml_string(3678, "Not available because: ") + vbCrLf
                If Not (AddInSettings.UseGoogleTranslator) Then
                    initialmessage += ml_string(3684, "Google translator disabled in Multi-Language settings")
                ElseIf (GTStatus <> enumMtStatus.mtAvailable) Then
                    initialmessage += OnlineTranslationStatusText(GTStatus)
                ElseIf mMlProject Is Nothing Then
                    initialmessage += ml_string(3680, "No current project !!!")
                ElseIf Not (mMlProject.OriginalLanguageDefined) Then
                    initialmessage += ml_string(3681, "Current project has no original language")
                ElseIf Not (mMlProject.OriginalLanguage.GoogleTranslatorSupport) Then
                    initialmessage += ml_string(3685, "Google translator does not support original language")
                ElseIf Not (mNew.GoogleTranslatorSupport) Then
                    initialmessage += ml_string(3686, "Google translator does not support target language")
                End If
                clsMessage.ShowMessage(initialmessage, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            ' As for Microsoft, edited source text is used when the user changed it.
            Dim originalText As String = If(mOriginalEdited, txtOriginalText.Text, mOriginalText)

            Dim tctl = GoogleTranslationClient()

            Dim matchCollection As System.Text.RegularExpressions.MatchCollection = Nothing
            ' The match collection filled during pre-processing is handed to post-processing,
            ' unlike the Microsoft path, which uses the overloads without it.
            originalText = PreProcessOnlineTranslation(originalText, matchCollection)
            ' The client takes the target language before the source language.
            Dim translation As String = tctl.TranslateText(originalText, mNew.GoogleTranslatorIetfTag, mOriginal.GoogleTranslatorIetfTag).TranslatedText
            translation = PostProcessOnlineTranslation(translation, matchCollection)
            ShowTranslation(translation)

            ' Overrides the tsEdited status set by TextChanged in ShowTranslation.
            mStatus = ITranslation.enumTranslationStatus.tsOnlineTranslation

        Catch ex As Exception
            Dim ErrForm As New frmError
            ErrForm.ShowError(ex, "Error in Google translation")
        End Try
    End Sub

    ''' <summary>
    ''' Remembers the raw string, shows it with CRLF line endings, then clears mTranslationEdited
    ''' after TextChanged has set it; mStatus stays as TextChanged left it, so callers reset it
    ''' where needed.
    ''' </summary>
    Private Sub ShowTranslation(ByVal Translation As String)
        mUneditedTranslation = Translation
        Dim newString As String = Translation.Replace(vbCrLf, vbLf)
        newString = newString.Replace(vbCr, vbLf)
        newString = newString.Replace(vbLf, vbCrLf)
        txtTranslation.Text = newString
        mTranslationEdited = False
    End Sub


    Private Sub frmTranslationMemory_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' The grid asks for cell values on demand. Column 0 gets the group word list or the memory
    ''' entry's source text, column 1 the translation, which group rows do not set. Rows without a
    ''' node get no value.
    ''' </summary>
    Private Sub tgvTranslations_CellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs) Handles tgvTranslations.CellValueNeeded
        Dim container As clsTransMemoryGridItem = tgvTranslations.GetNodeForVirtualIndex(e.RowIndex)

        If container IsNot Nothing Then
            Select Case e.ColumnIndex
                Case enumTranslationColumns.tcOriginalText
                    e.Value = container.OriginalText
                Case enumTranslationColumns.tcNewText
                    e.Value = container.Translation
            End Select
        End If

    End Sub
End Class
