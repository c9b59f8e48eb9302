''' <summary>
''' Lets the user compare one project string's translations with one entry in the global database,
''' language by language, choose a copy direction per row, and then apply those choices. SyncSingle
''' asks frmGlobalFindMatch for the matching global string id, keeps it in mGlobalStringID (-1 means
''' no global entry), and shows the form modally. InitFromProjectAndGlobal fills the tree grid
''' through AddSingleItem: one top-level row per global language, plus child rows for further global
''' texts. The grid is virtual, so CellValueNeeded reads each cell from these rows. The buttons and
''' clicks on the action column only change each row's Action; cmdSynchronize writes to the project
''' or the database and then rebuilds the grid from the stored data.
''' </summary>
Friend Class frmGlobalSyncString

    Private mMLProject As clsProject
    ''' <summary>
    ''' Id of the global string being compared. -1 means no entry is matched or chosen yet;
    ''' cmdSynchronize then creates one on the first write to global.
    ''' </summary>
    Private mGlobalStringID As Integer
    Private mOriginalLangID As Integer
    ''' <summary>
    ''' The project string being synchronised. Its StringId is used for FindMatch, for reading the
    ''' project texts and for StoreText.
    ''' </summary>
    Private mNode As clsLanguageGridRow

    ''' <summary>
    ''' The member order must match the grid's column order, because these values are compared with
    ''' e.ColumnIndex and passed to InvalidateCell and InvalidateColumn.
    ''' </summary>
    Private Enum enumColumns As Integer
        colGlobalLang
        colGlobalText
        colAction
        colProjectText
        colProjectLang
    End Enum


    ''' <summary>
    ''' Entry point. It stores the context, looks up the best global match, builds the grid and then
    ''' blocks in ShowDialog until the form is closed.
    ''' </summary>
    Public Sub SyncSingle(ByVal MLProject As clsProject, ByVal Node As clsLanguageGridRow, _
            ByVal OriginalLangID As Integer)

        mMLProject = MLProject
        mNode = Node
        mGlobalStringID = -1
        mOriginalLangID = OriginalLangID

        Dim NoneUseStringId As Integer
        Dim TranslationCount As Integer

        Dim fCompare As frmGlobalFindMatch = Nothing

        Try
            fCompare = New frmGlobalFindMatch

            ' FindMatch returns the global string id and fills TranslationCount through its ByRef
            ' argument. The finder form is disposed in the Finally block whether or not the lookup
            ' throws.
            mGlobalStringID = fCompare.FindMatch(mMLProject, mNode.StringId, mOriginalLangID, NoneUseStringId, TranslationCount)
        Finally
            fCompare.Dispose()
            fCompare = Nothing
        End Try

        ' Other Matches only makes sense when the finder reports more than one candidate
        ' translation.
        cmdOtherMatches.Enabled = TranslationCount > 1

        InitFromProjectAndGlobal()

        ' The dialog is owned by controlToolWindow, so that window is disabled until this form
        ' closes.
        Me.ShowDialog(controlToolWindow)

    End Sub


    ''' <summary>
    ''' Rebuilds the whole grid from the current project texts and mGlobalStringID. The buttons call
    ''' it again after the match changes or after a synchronisation, so every action is recomputed
    ''' from stored data.
    ''' </summary>
    Private Sub InitFromProjectAndGlobal()

        Dim ProjectTexts As Dictionary(Of String, ITranslation)
        Dim GlobalLangID As Integer
        Dim GlobalNeutralID As Integer
        Dim FoundMatch As Boolean
        Dim AddedText As Boolean

        ' The map is keyed by IETF culture name; AddSingleItem looks up each row's text with
        ' mci.CultureInfo.Name.
        ProjectTexts = mMLProject.TranslationStore.TranslationsMapForID(mNode.StringId)

        ' Clearing first keeps repeated calls from adding the same language rows twice.
        tgvAlternatives.Nodes.Clear()

        For Each mci As MyCultureInfo In mMLProject.Languages
            GlobalLangID = mci.GdbLanguageId
            GlobalNeutralID = mci.GdbNeutralId

            AddedText = False

            FoundMatch = False
            ' Two project cultures can share one neutral language, so the neutral row is added
            ' only if no top-level row has that language id yet.
            For Each GlobalSyncRow As clsGlobalSyncGridRow In tgvAlternatives.Nodes
                If GlobalSyncRow.GlobalLangID = GlobalNeutralID Then
                    FoundMatch = True
                    Exit For
                End If
            Next
            If Not FoundMatch Then
                ' This runs before the neutral language is looked up in gdb.Languages on the next
                ' line.
                mci.AddNeutralToGdb()

                AddedText = AddedText Or AddSingleItem(gdb.Languages.FindByLanguageID(GlobalNeutralID), mci, ProjectTexts)
            End If
            ' A culture that is itself neutral already got its row above, so it is not added a
            ' second time.
            If GlobalLangID <> GlobalNeutralID Then
                mci.AddToGdb()
                AddedText = AddedText Or AddSingleItem(gdb.Languages.FindByLanguageID(GlobalLangID), mci, ProjectTexts)
            End If

            If Not AddedText Then
                ' If there were no texts found yet for this language, search among all languages associated with the neutral language
                ' If none of them have a translation, do add a "neutral" node.  We need this for adding.
                For Each LanguageRow As IGdbLanguagesRow In gdb.Languages.Select("NeutralID = " & CStr(GlobalNeutralID))
                    Dim TempLangID As Integer = LanguageRow.LanguageID
                    ' The neutral language and the culture's own language already have rows, so
                    ' only the other languages grouped under this neutral are considered here.
                    If Not TempLangID = GlobalNeutralID AndAlso Not TempLangID = GlobalLangID Then
                        FoundMatch = False
                        For Each GlobalSyncRow As clsGlobalSyncGridRow In tgvAlternatives.Nodes
                            If GlobalSyncRow.GlobalLangID = TempLangID Then
                                FoundMatch = True
                                Exit For
                            End If
                        Next
                        If Not FoundMatch Then
                            ' The return value is ignored here. A row is added even when the
                            ' language has no text, so it is available as a target for copying to
                            ' global.
                            AddSingleItem(LanguageRow, mci, ProjectTexts)
                        End If
                    End If
                Next LanguageRow
            End If
        Next

    End Sub


    ''' <summary>
    ''' Adds one top-level row for a global language. The first global text for mGlobalStringID in
    ''' that language becomes the main row, and each further text becomes a child row. Returns True
    ''' when at least one global text exists.
    ''' </summary>
    Private Function AddSingleItem(ByVal LangRow As IGdbLanguagesRow, ByVal mci As MyCultureInfo, _
            ByVal ProjectTexts As Dictionary(Of String, ITranslation)) _
            As Boolean

        Dim AddedText As Boolean = False

        Dim GlobalLangID As Integer = LangRow.LanguageID
        Dim GlobalLangName As String = LangRow.LanguageName
        Dim ProjectLangName As String = mci.CultureInfo.DisplayName
        Dim ietfName As String = mci.CultureInfo.Name

        Dim ProjectText As String = ""
        Dim GlobalText As String = ""
        Dim GlobalTextRow As IGdbGeneralTextsRow
        Dim GlobalTextID As Integer
        Dim ProjectAccelPos As Integer = -1
        Dim GlobalAccelPos As Integer = -1

        GlobalTextID = -1

        ' Loads gdb.GeneralTexts with the texts for this string and language; everything below
        ' reads from that table.
        gdb.GeneralTexts_FillByStringIDAndLanguageID(mGlobalStringID, GlobalLangID)

        Dim NodeMain As New clsGlobalSyncGridRow
        ' The row is added to the grid before its fields are set; only the top-level row receives
        ' GlobalLangName.
        tgvAlternatives.Nodes.Add(NodeMain)
        With NodeMain
            .GlobalLangName = GlobalLangName
            .ProjectLangName = ProjectLangName
            .FontName = LangRow.PreferredFont
            .FontSize = LangRow.PreferredSize
            .GlobalLangID = GlobalLangID
            .IetfTag = ietfName


            ' Expanded so that any alternative child rows are visible straight away.
            .Expand()

            If ProjectTexts.ContainsKey(ietfName) Then
                ProjectText = ProjectTexts(ietfName).Text
                ' Only the first "&" is treated as the accelerator and removed. For example, "Save
                ' &As" gives ProjectAccelPos 5 and ProjectText "Save As"; a text without "&" keeps
                ' -1.
                ProjectAccelPos = ProjectText.IndexOf("&"c)
                If ProjectAccelPos >= 0 Then
                    ProjectText = Replace(ProjectText, "&", "", 1, 1)
                End If

                .ProjectAccelPos = ProjectAccelPos
                .ProjectText = ProjectText
            End If
            ' Row 0 becomes the main row; rows 1 and above are added as children by the loop
            ' further down.
            If gdb.GeneralTexts.Count > 0 Then
                GlobalTextRow = gdb.GeneralTexts(0)

                AddedText = True

                GlobalText = GlobalTextRow.LanguageText
                .GlobalText = GlobalText
                GlobalTextID = GlobalTextRow.TextID
                .GlobalTextID = GlobalTextID
                ' A null accelerator position is read as -1, the same "none" value the project
                ' side uses.
                If GlobalTextRow.IsAcceleratorPositionNull Then
                    GlobalAccelPos = -1
                Else
                    GlobalAccelPos = GlobalTextRow.AcceleratorPosition
                End If
                .GlobalAccelPos = GlobalAccelPos
            End If

            ' No project text and no global text gives Null; global text only gives ToProject;
            ' project text only gives ToGlobal; both present gives Same or NotEqual. The
            ' comparison ignores accelerators, so "&Open" and a global "Open" with any position
            ' count as Same.
            If ProjectText.Length = 0 Then
                If GlobalTextID = -1 Then
                    .Action = clsGlobalSyncGridRow.enumAction.actionNull
                Else
                    .Action = clsGlobalSyncGridRow.enumAction.actionToProject
                End If
            Else
                If GlobalTextID = -1 Then
                    .Action = clsGlobalSyncGridRow.enumAction.actionToGlobal
                Else
                    If ProjectText = GlobalText Then
                        .Action = clsGlobalSyncGridRow.enumAction.actionSame
                    Else
                        .Action = clsGlobalSyncGridRow.enumAction.actionNotEqual
                    End If
                End If
            End If

            ' Child rows carry only the global side. ProjectText is left unset, and cmdSynchronize
            ' reads the project text from the parent row instead.
            For i As Integer = 1 To gdb.GeneralTexts.Count - 1
                GlobalTextRow = gdb.GeneralTexts(i)

                Dim SubNode As New clsGlobalSyncGridRow
                .Nodes.Add(SubNode)
                SubNode.ProjectLangName = ProjectLangName
                SubNode.FontName = LangRow.PreferredFont
                SubNode.FontSize = LangRow.PreferredSize

                GlobalText = GlobalTextRow.LanguageText
                SubNode.GlobalText = GlobalText
                SubNode.GlobalLangID = GlobalLangID
                SubNode.IetfTag = ietfName
                SubNode.GlobalTextID = GlobalTextRow.TextID
                SubNode.ProjectAccelPos = -1

                If GlobalTextRow.IsAcceleratorPositionNull Then
                    SubNode.GlobalAccelPos = -1
                Else
                    SubNode.GlobalAccelPos = GlobalTextRow.AcceleratorPosition
                End If

                ' If an alternative equals the project text, that child is marked Same and the
                ' main row becomes Alternative, so the matching child is the one shown as chosen.
                If GlobalText = ProjectText Then
                    SubNode.Action = clsGlobalSyncGridRow.enumAction.actionSame
                    .Action = clsGlobalSyncGridRow.enumAction.actionAlternative
                Else
                    SubNode.Action = clsGlobalSyncGridRow.enumAction.actionAlternative
                End If
            Next
        End With

        Return AddedText

    End Function

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        ' Closing ends the ShowDialog call in SyncSingle; a modal form is not disposed by it (Mono
        ' leaves the owner disabled when a modal form is only hidden).
        Me.Close()
    End Sub

    Private Sub cmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHelp.Click
        Try
            ' Opens the help file at this form's keyword; errors are reported through frmError
            ' instead of escaping the event handler.
            Help.ShowHelp(Me, AddInSettings.HelpFileName, HelpProvider1.GetHelpKeyword(Me))
        Catch ex As Exception
            Dim ferror As New frmError
            ferror.ShowError(ex, "Unhandled error")
        End Try

    End Sub

    ''' <summary>
    ''' Cancels every pending copy. Rows with no global text fall back to None, and the others fall
    ''' back to NotEqual.
    ''' </summary>
    Private Sub cmdNoAction_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNoAction.Click
        Try
            ' The tree is flattened two levels deep, top-level rows and then their children. The
            ' other bulk buttons and cmdSynchronize walk the rows in this same order.
            Dim GlobalDiscrepancies As New List(Of clsGlobalSyncGridRow)

            For Each RowLang As clsGlobalSyncGridRow In tgvAlternatives.Nodes
                GlobalDiscrepancies.Add(RowLang)
                For Each Row As clsGlobalSyncGridRow In RowLang.Nodes
                    GlobalDiscrepancies.Add(Row)
                Next
            Next

            For Each Row As clsGlobalSyncGridRow In GlobalDiscrepancies

                Select Case Row.Action
                    Case clsGlobalSyncGridRow.enumAction.actionToGlobal, _
                        clsGlobalSyncGridRow.enumAction.actionToProject

                        ' Skip "No Action" for rows added later
                        If Row.GlobalTextID = -1 Then
                            Row.Action = clsGlobalSyncGridRow.enumAction.actionNone
                        Else
                            Row.Action = clsGlobalSyncGridRow.enumAction.actionNotEqual
                        End If

                        ' Only rows with a non-negative virtual index are repainted.
                        If Row.VirtualIndex >= 0 Then
                            tgvAlternatives.InvalidateCell(enumColumns.colAction, Row.VirtualIndex)
                        End If
                End Select
            Next Row

        Catch ex As Exception
            Dim ferror As New frmError
            ferror.ShowError(ex, "Unhandled error")
        End Try

    End Sub

    ''' <summary>
    ''' Asks the finder again and replaces mGlobalStringID with whatever it returns, then rebuilds
    ''' every row against that entry.
    ''' </summary>
    Private Sub cmdOtherMatches_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOtherMatches.Click

        Dim NoneUseStringId As Integer
        Dim TranslationCount As Integer

        Try

            Dim fCompare As frmGlobalFindMatch = Nothing

            Try
                fCompare = New frmGlobalFindMatch

                mGlobalStringID = fCompare.FindMatch(mMLProject, mNode.StringId, mOriginalLangID, NoneUseStringId, TranslationCount)
            Finally
                fCompare.Dispose()
                fCompare = Nothing
            End Try

            InitFromProjectAndGlobal()
        Catch ex As Exception
            Dim ferror As New frmError
            ferror.ShowError(ex, "Unhandled error")
        End Try

    End Sub


    ''' <summary>
    ''' Drops the match so that the grid shows the project texts with no global counterpart. Rows
    ''' with project text then become ToGlobal, and Copy Now creates a new global string id.
    ''' </summary>
    Private Sub cmdNewEntry_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewEntry.Click
        Try
            mGlobalStringID = -1
            InitFromProjectAndGlobal()
            ' Re-enabled so the user can go back to an existing match after choosing a new entry.
            cmdOtherMatches.Enabled = True
        Catch ex As Exception
            Dim ferror As New frmError
            ferror.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Sets every None, NotEqual or ToProject row to ToGlobal. Same, Null and alternative rows keep
    ''' their actions; rows without project text are later skipped by cmdSynchronize.
    ''' </summary>
    Private Sub cmdToGlobal_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdToGlobal.Click

        Try
            Dim GlobalDiscrepancies As New List(Of clsGlobalSyncGridRow)
            For Each RowLang As clsGlobalSyncGridRow In tgvAlternatives.Nodes
                GlobalDiscrepancies.Add(RowLang)
                For Each Row As clsGlobalSyncGridRow In RowLang.Nodes
                    GlobalDiscrepancies.Add(Row)
                Next
            Next

            For Each Row As clsGlobalSyncGridRow In GlobalDiscrepancies
                Select Case Row.Action
                    Case clsGlobalSyncGridRow.enumAction.actionNone, _
                        clsGlobalSyncGridRow.enumAction.actionNotEqual, _
                        clsGlobalSyncGridRow.enumAction.actionToProject

                        Row.Action = clsGlobalSyncGridRow.enumAction.actionToGlobal

                        If Row.VirtualIndex >= 0 Then
                            tgvAlternatives.InvalidateCell(enumColumns.colAction, Row.VirtualIndex)
                        End If
                End Select
            Next Row
        Catch ex As Exception
            Dim ferror As New frmError
            ferror.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Sets None, NotEqual and ToGlobal rows to ToProject, but a row with no global text has
    ''' nothing to copy and becomes None instead.
    ''' </summary>
    Private Sub cmdToProject_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdToProject.Click

        Try
            Dim GlobalDiscrepancies As New List(Of clsGlobalSyncGridRow)

            For Each RowLang As clsGlobalSyncGridRow In tgvAlternatives.Nodes
                GlobalDiscrepancies.Add(RowLang)
                For Each Row As clsGlobalSyncGridRow In RowLang.Nodes
                    GlobalDiscrepancies.Add(Row)
                Next
            Next

            For Each Row As clsGlobalSyncGridRow In GlobalDiscrepancies
                Select Case Row.Action
                    Case clsGlobalSyncGridRow.enumAction.actionNone, _
                        clsGlobalSyncGridRow.enumAction.actionNotEqual, _
                        clsGlobalSyncGridRow.enumAction.actionToGlobal

                        If Row.GlobalTextID = -1 Then
                            Row.Action = clsGlobalSyncGridRow.enumAction.actionNone
                        Else
                            Row.Action = clsGlobalSyncGridRow.enumAction.actionToProject
                        End If

                        If Row.VirtualIndex >= 0 Then
                            tgvAlternatives.InvalidateCell(enumColumns.colAction, Row.VirtualIndex)
                        End If

                End Select
            Next Row
        Catch ex As Exception
            Dim ferror As New frmError
            ferror.ShowError(ex, "Unhandled error")
        End Try


    End Sub
    ''' <summary>
    ''' Applies each row's action: ToGlobal and NewAlternative write the project text to the
    ''' database, and ToProject stores the global text in the project. It then rebuilds the grid.
    ''' </summary>
    Private Sub cmdSynchronize_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSynchronize.Click

        Try
            Dim AffectedTextNodes As List(Of clsLanguageGridRow) = Nothing
            Dim DontAllowSynchronize As Boolean = False
            Dim ProjectText As String
            Dim AccelPos As Integer
            Dim TextID As Integer
            Dim SettingAccelerators As Boolean = False
            Dim GlobalGeneralID As IGdbGeneralIdsRow = Nothing
            Dim NoActionPerformed As Boolean = False

            Dim GlobalDiscrepancies As New List(Of clsGlobalSyncGridRow)
            For Each RowLang As clsGlobalSyncGridRow In tgvAlternatives.Nodes
                GlobalDiscrepancies.Add(RowLang)
                For Each Row As clsGlobalSyncGridRow In RowLang.Nodes
                    GlobalDiscrepancies.Add(Row)
                Next
            Next

            ' Only writes to the project can affect other places that use this string, so the
            ' multiple-use check runs only when some row is ToProject.
            SettingAccelerators = False
            For Each GlobalRow As clsGlobalSyncGridRow In GlobalDiscrepancies
                If GlobalRow.Action = clsGlobalSyncGridRow.enumAction.actionToProject Then
                    SettingAccelerators = True
                    Exit For
                End If
            Next

            If SettingAccelerators Then
                ' Collects the project nodes that show this string. CheckForMultipleUse2 may
                ' narrow that list or set DontAllowSynchronize, which aborts before anything is
                ' written.
                controlToolWindow.GetNodesForStringIdWithLineCheck(mNode.MLProject.TranslationStore, mNode.StringId, mNode, AffectedTextNodes)

                AffectedTextNodes = controlToolWindow.CheckForMultipleUse2(mNode, AffectedTextNodes, ml_string(1395, "Texts from global database"), _
                    "", False, False, mNode.StringId, DontAllowSynchronize)

                If DontAllowSynchronize Then
                    Exit Sub
                End If
            End If

            ' For an existing entry, its GeneralIds row is loaded, because new text rows are added
            ' under it.
            If mGlobalStringID > 0 Then
                gdb.GeneralIds_FillByStringID(mGlobalStringID)
                GlobalGeneralID = gdb.GeneralIds.FindByStringID(mGlobalStringID)
            End If

            For Each GlobalSyncRow As clsGlobalSyncGridRow In GlobalDiscrepancies
                Dim GlobalLangRow As IGdbLanguagesRow = gdb.Languages.FindByLanguageID(GlobalSyncRow.GlobalLangID)

                Select Case GlobalSyncRow.Action
                    Case clsGlobalSyncGridRow.enumAction.actionToGlobal, _
                        clsGlobalSyncGridRow.enumAction.actionNewAlternative

                        ' The first row that writes to global creates the string id, using that
                        ' row's language; every later row in the same pass reuses it.
                        If mGlobalStringID = -1 Then
                            mGlobalStringID = gdb.NewStringId(GlobalSyncRow.GlobalLangID)
                            gdb.GeneralIds_FillByStringID(mGlobalStringID)
                            GlobalGeneralID = gdb.GeneralIds.FindByStringID(mGlobalStringID)
                        End If

                        Dim MainRow As clsGlobalSyncGridRow = Nothing
                        ' Level 1 rows hold their own project text; child rows take the project
                        ' text from their parent, since AddSingleItem never sets ProjectText on
                        ' children.
                        If GlobalSyncRow.Level = 1 Then
                            MainRow = GlobalSyncRow
                        Else
                            MainRow = CType(GlobalSyncRow.Parent, clsGlobalSyncGridRow)
                        End If

                        ProjectText = MainRow.ProjectText
                        ' With an empty project text there is nothing to write, so rows such as a
                        ' ToGlobal set by the bulk button are passed over here.
                        If ProjectText.Length > 0 Then
                            Dim DebugString As String = "Lang=" & CStr(GlobalSyncRow.GlobalLangID) & vbNewLine & _
                                "G-ID=" & CStr(mGlobalStringID) & vbNewLine & _
                                "Text=" & ProjectText

                            AccelPos = GlobalSyncRow.ProjectAccelPos

                            TextID = GlobalSyncRow.GlobalTextID

                            ' A known TextID means an update: the texts are reloaded so the lookup
                            ' sees current data. If there is no id or no row is found, a new text
                            ' row is added.
                            Dim GTRow As IGdbGeneralTextsRow = Nothing
                            If Not TextID = -1 Then
                                gdb.GeneralTexts_FillByStringIDAndLanguageID(mGlobalStringID, GlobalSyncRow.GlobalLangID)
                                GTRow = gdb.GeneralTexts.FindByTextID(TextID)
                            End If
                            If GTRow Is Nothing Then
                                ' The last argument is True only for a plain ToGlobal action and
                                ' False for a NewAlternative.
                                GTRow = gdb.GeneralTexts.AddGeneralTextsRow(GlobalGeneralID, _
                                    GlobalLangRow, ProjectText, AccelPos, GlobalSyncRow.Action = clsGlobalSyncGridRow.enumAction.actionToGlobal)

                                ' A negative position is stored as database null, the form that
                                ' AddSingleItem reads back as -1.
                                If AccelPos < 0 Then
                                    GTRow.SetAcceleratorPositionNull()
                                End If

                                gdb.GeneralTexts_Update(GTRow)

                                ' The new text's id is read back as the highest TextID after the
                                ' update and recorded on the grid row.
                                TextID = gdb.GeneralTexts_GetMaxTextID()

                                GlobalSyncRow.GlobalTextID = TextID
                            Else
                                ' Make sure, indexes are on latest
                                GTRow = gdb.GeneralTexts.FindByTextID(TextID)

                                GTRow.LanguageText = ProjectText
                                If AccelPos < 0 Then
                                    GTRow.SetAcceleratorPositionNull()
                                Else
                                    GTRow.AcceleratorPosition = AccelPos
                                End If

                                gdb.GeneralTexts_Update(GTRow)

                            End If
                            ' Each text written to global is also added to the word index, using
                            ' the culture found from the row's IETF tag.
                            gdb.AddWordIndex(ProjectText, GlobalSyncRow.GlobalLangID, mMLProject.Languages.GetByIetfTag(GlobalSyncRow.IetfTag).CultureInfo, TextID)

                        End If

                    Case clsGlobalSyncGridRow.enumAction.actionToProject
                        ProjectText = GlobalSyncRow.GlobalText
                        AccelPos = GlobalSyncRow.GlobalAccelPos
                        If AccelPos <> -1 Then
                            ' The stripped global text gets its accelerator back at the stored
                            ' position before it goes into the project.
                            ProjectText = modGlobalDbUtil.InsertAccelerator(ProjectText, AccelPos)
                        End If
                        ' After one StoreText call returns Cancelled, the remaining ToProject rows
                        ' are skipped, while ToGlobal rows in the same pass are still written.
                        If Not NoActionPerformed Then
                            Dim ci As MyCultureInfo = mMLProject.Languages.GetByIetfTag(GlobalSyncRow.IetfTag)
                            If mMLProject.StoreText(mNode.StringId, ci, ProjectText, ITranslation.enumTranslationStatus.tsGlobalDatabase) = ITranslationStore.AddTranslationStatus.Cancelled Then
                                NoActionPerformed = True
                            End If
                        End If

                End Select
            Next GlobalSyncRow

            If SettingAccelerators Then
                ' Repaints the project nodes collected before the writes.
                InvalidateNodes(AffectedTextNodes)
            End If


            ' Rebuilds the grid so that new TextIDs and the new equal or different states are
            ' shown.
            InitFromProjectAndGlobal()
        Catch ex As Exception
            Dim ferror As New frmError
            ferror.ShowError(ex, "Unhandled error")
        End Try

    End Sub
    ''' <summary>
    ''' Context-menu action for the row last clicked. It demotes the row's group to Alternative and
    ''' adds a child row that will save the project text as an extra global text.
    ''' </summary>
    Private Sub cmiAddAsAlternativeTranslation_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmiAddAsAlternativeTranslation.Click
        Try
            Dim NewRow As clsGlobalSyncGridRow

            If Not MouseClickRow Is Nothing Then
                Dim ProjectRow As clsGlobalSyncGridRow
                ' A click on a child row acts on its top-level parent, which holds the project
                ' text.
                If MouseClickRow.Level = 1 Then
                    ProjectRow = MouseClickRow
                Else
                    ProjectRow = CType(MouseClickRow.Parent, clsGlobalSyncGridRow)
                End If
                ProjectRow.Action = clsGlobalSyncGridRow.enumAction.actionAlternative
                For Each Row As clsGlobalSyncGridRow In ProjectRow.Nodes
                    Row.Action = clsGlobalSyncGridRow.enumAction.actionAlternative
                Next

                NewRow = New clsGlobalSyncGridRow

                ProjectRow.Nodes.Add(NewRow)
                NewRow.FontName = ProjectRow.FontName
                NewRow.FontSize = ProjectRow.FontSize
                NewRow.GlobalText = ProjectRow.ProjectText
                NewRow.GlobalLangID = ProjectRow.GlobalLangID
                NewRow.IetfTag = ProjectRow.IetfTag
                ' With no TextID, cmdSynchronize adds a new row rather than updating one. The
                ' project accelerator position moves to the global side.
                NewRow.GlobalTextID = -1
                NewRow.ProjectAccelPos = -1
                NewRow.GlobalAccelPos = ProjectRow.ProjectAccelPos

                NewRow.Action = clsGlobalSyncGridRow.enumAction.actionNewAlternative
            End If
        Catch ex As Exception
            Dim ferror As New frmError
            ferror.ShowError(ex, "Unhandled error")
        End Try
    End Sub
    ''' <summary>
    ''' Moves a row to its next action when the action icon is clicked. NotEqual goes to ToGlobal,
    ''' or to ToProject when copying to global is not allowed. ToGlobal goes to ToProject, or to
    ''' None without a global text. ToProject returns to NotEqual, and Null rows are left unchanged.
    ''' </summary>
    Private Sub CycleAction(ByVal Row As clsGlobalSyncGridRow)
        Dim Action As clsGlobalSyncGridRow.enumAction
        Dim GlobalTextID As Integer

        Dim MakeOtherAlternative As Boolean = False

        Action = Row.Action
        GlobalTextID = Row.GlobalTextID

        Select Case Action
            Case clsGlobalSyncGridRow.enumAction.actionNone
                Row.Action = clsGlobalSyncGridRow.enumAction.actionToGlobal
            Case clsGlobalSyncGridRow.enumAction.actionNotEqual
                If IsToGlobalPossible(Row) Then
                    Row.Action = clsGlobalSyncGridRow.enumAction.actionToGlobal
                Else
                    Row.Action = clsGlobalSyncGridRow.enumAction.actionToProject
                End If
            Case clsGlobalSyncGridRow.enumAction.actionToGlobal
                If GlobalTextID = -1 Then
                    Row.Action = clsGlobalSyncGridRow.enumAction.actionNone
                Else
                    Row.Action = clsGlobalSyncGridRow.enumAction.actionToProject
                End If
            Case clsGlobalSyncGridRow.enumAction.actionToProject
                Row.Action = clsGlobalSyncGridRow.enumAction.actionNotEqual
            ' Choosing an alternative sets it to ToProject and demotes the rest of its group, so
            ' only one text in a group is copied.
            Case clsGlobalSyncGridRow.enumAction.actionAlternative
                Row.Action = clsGlobalSyncGridRow.enumAction.actionToProject
                MakeOtherAlternative = True
            Case clsGlobalSyncGridRow.enumAction.actionSame
                MakeOtherAlternative = True
            Case clsGlobalSyncGridRow.enumAction.actionNewAlternative
                MakeOtherAlternative = True
            Case clsGlobalSyncGridRow.enumAction.actionNewDisabled
                Row.Action = clsGlobalSyncGridRow.enumAction.actionNewAlternative
                MakeOtherAlternative = True
        End Select

        ' Only one row per group may stay chosen. A top-level row keeps its own action and demotes
        ' its children; a child row also demotes its parent.
        If MakeOtherAlternative Then
            Dim Parent As clsGlobalSyncGridRow
            If Row.Level = 1 Then
                Parent = Row
            Else
                Parent = CType(Row.Parent, clsGlobalSyncGridRow)
                Action = Parent.Action
                If Action = clsGlobalSyncGridRow.enumAction.actionNewAlternative Then
                    ' A NewAlternative parent becomes NewDisabled rather than Alternative, so it
                    ' stays marked as an unsaved new entry that can be enabled again later.
                    Parent.Action = clsGlobalSyncGridRow.enumAction.actionNewDisabled
                ElseIf Not Action = clsGlobalSyncGridRow.enumAction.actionNewDisabled Then
                    Parent.Action = clsGlobalSyncGridRow.enumAction.actionAlternative
                End If
            End If


            ' Siblings are demoted the same way: NewAlternative becomes NewDisabled, a NewDisabled
            ' row stays as it is, and any other action becomes Alternative.
            For Each ChildRowParam As clsGlobalSyncGridRow In Parent.Nodes
                If Not ChildRowParam Is Row Then
                    Action = ChildRowParam.Action
                    If Action = clsGlobalSyncGridRow.enumAction.actionNewAlternative Then
                        ChildRowParam.Action = clsGlobalSyncGridRow.enumAction.actionNewDisabled
                    ElseIf Action <> clsGlobalSyncGridRow.enumAction.actionNewDisabled Then
                        ChildRowParam.Action = clsGlobalSyncGridRow.enumAction.actionAlternative
                    End If
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Maps each action to a key in ilSync. Alternative, NewDisabled, Null and unknown values all
    ''' share the "no action" image.
    ''' </summary>
    Private Function ImageForAction(ByVal Action As clsGlobalSyncGridRow.enumAction) As System.Drawing.Image
        Dim ImageStr As String

        Select Case Action
            Case clsGlobalSyncGridRow.enumAction.actionNone
                ImageStr = "imNoAction"

            Case clsGlobalSyncGridRow.enumAction.actionNotEqual
                ImageStr = "imNotEquals"

            Case clsGlobalSyncGridRow.enumAction.actionToGlobal
                ImageStr = "imLeft"

            Case clsGlobalSyncGridRow.enumAction.actionToProject
                ImageStr = "imRight"

            Case clsGlobalSyncGridRow.enumAction.actionAlternative
                ImageStr = "imNoAction"

            Case clsGlobalSyncGridRow.enumAction.actionSame
                ImageStr = "imEquals"

            Case clsGlobalSyncGridRow.enumAction.actionNewAlternative
                ImageStr = "imNew"

            Case clsGlobalSyncGridRow.enumAction.actionNewDisabled
                ImageStr = "imNoAction"

            Case clsGlobalSyncGridRow.enumAction.actionNull
                ImageStr = "imNoAction"

            Case Else
                ImageStr = "imNoAction"
        End Select

        Return ilSync.Images(ImageStr)

    End Function

    ''' <summary>
    ''' A row without a global text has nothing to stand beside, so it cannot get an alternative;
    ''' otherwise the ToGlobal rules decide.
    ''' </summary>
    Private Function IsAlternativePossible(ByVal Row As clsGlobalSyncGridRow) As Boolean
        If Row.GlobalTextID = -1 Then
            IsAlternativePossible = False
        Else
            IsAlternativePossible = IsToGlobalPossible(Row)
        End If
    End Function

    ''' <summary>
    ''' Copying to global is refused for Same, Null and new-alternative rows and for an empty
    ''' project text. It is also refused when the group already has a Same or NewAlternative row.
    ''' For example, a NotEqual parent with one Same child returns False, and CycleAction then
    ''' offers ToProject.
    ''' </summary>
    Private Function IsToGlobalPossible(ByVal Row As clsGlobalSyncGridRow) As Boolean
        Select Case Row.Action
            Case clsGlobalSyncGridRow.enumAction.actionSame, _
                clsGlobalSyncGridRow.enumAction.actionNull, _
                clsGlobalSyncGridRow.enumAction.actionNewAlternative, _
                clsGlobalSyncGridRow.enumAction.actionNewDisabled
                Return False
        End Select

        If String.IsNullOrEmpty(Row.ProjectText) Then
            Return False
        End If

        Dim Parent As clsGlobalSyncGridRow
        ' A top-level row with no children can always be copied to global.
        If Row.Level = 1 AndAlso Row.Nodes.Count = 0 Then
            ' If there level 1 texts are not acessible from level2, because the "Other Translation" button doesn't create a higher level
            ' So we allow adding only if level one doesn't have subrows.
            Return True
        ElseIf Row.Level = 1 Then
            Parent = Row
        Else
            Parent = CType(Row.Parent, clsGlobalSyncGridRow)
            Select Case Parent.Action
                Case clsGlobalSyncGridRow.enumAction.actionSame, _
                    clsGlobalSyncGridRow.enumAction.actionNewAlternative
                    Return False
            End Select
        End If

        For Each Row2 As clsGlobalSyncGridRow In Parent.Nodes
            Select Case Row2.Action
                Case clsGlobalSyncGridRow.enumAction.actionSame, _
                    clsGlobalSyncGridRow.enumAction.actionNewAlternative
                    Return False
            End Select
        Next
        Return True
    End Function

    ''' <summary>
    ''' Fonts are cached by name and size for the text cells and are disposed when the form is
    ''' disposed.
    ''' </summary>
    Private mCellFonts As New clsFontCache

    ''' <summary>
    ''' Virtual-mode handler: the grid row index is mapped to the tree node, and values are read
    ''' from it. A row that can't be found gets no value.
    ''' </summary>
    Private Sub tgvAlternatives_CellValueNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValueEventArgs) Handles tgvAlternatives.CellValueNeeded
        Dim Row As clsGlobalSyncGridRow = CType(tgvAlternatives.GetNodeForVirtualIndex(e.RowIndex), clsGlobalSyncGridRow)
        Dim CellFont As System.Drawing.Font = Nothing

        If Not Row Is Nothing Then
            Select Case e.ColumnIndex
                Case enumColumns.colGlobalLang
                    e.Value = Row.GlobalLangName

                Case enumColumns.colGlobalText
                    e.Value = Row.GlobalText
                    ' Text cells use the language's preferred font so that scripts the default
                    ' font lacks still render.
                    CellFont = mCellFonts.GetFont(Row.FontName, Row.FontSize)
                    tgvAlternatives.Rows(e.RowIndex).Cells(e.ColumnIndex).Style.Font = CellFont

                Case enumColumns.colAction
                    e.Value = ImageForAction(Row.Action)

                Case enumColumns.colProjectText
                    e.Value = Row.ProjectText
                    CellFont = mCellFonts.GetFont(Row.FontName, Row.FontSize)
                    tgvAlternatives.Rows(e.RowIndex).Cells(e.ColumnIndex).Style.Font = CellFont

                Case enumColumns.colProjectLang
                    e.Value = Row.ProjectLangName
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The row under the last mouse-up; the context-menu handler reads it after the menu opens.
    ''' </summary>
    Private MouseClickRow As clsGlobalSyncGridRow = Nothing
    Private Sub tgvAlternatives_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tgvAlternatives.MouseUp
        Try
            Dim hti As DataGridView.HitTestInfo = tgvAlternatives.HitTest(e.X, e.Y)

            If hti.RowIndex >= 0 Then
                MouseClickRow = CType(tgvAlternatives.GetNodeForVirtualIndex(hti.RowIndex), clsGlobalSyncGridRow)
                If Not MouseClickRow Is Nothing Then
                    ' A right-click opens the menu, with its item enabled only when an alternative
                    ' is possible. A click in the action column with any other button cycles the
                    ' action.
                    If e.Button = System.Windows.Forms.MouseButtons.Right Then
                        cmiAddAsAlternativeTranslation.Enabled = IsAlternativePossible(MouseClickRow)
                        cmPopup.Show(tgvAlternatives, e.Location)
                    ElseIf hti.ColumnIndex = enumColumns.colAction Then
                        CycleAction(MouseClickRow)
                        ' The whole column is repainted because CycleAction can also change the
                        ' parent and sibling rows.
                        tgvAlternatives.InvalidateColumn(enumColumns.colAction)
                    End If
                End If
            End If
        Catch ex As Exception
            Dim ferror As New frmError
            ferror.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Sets every visible caption through ml_string, which takes a text id and a default text. It
    ''' runs at construction and again on each LanguageChanged event.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(544, "Compare to Global Database")
        cmdClose.Text = ml_string(63, "Close")
        cmdHelp.Text = ml_string(44, "Help")
        cmdNewEntry.Text = ml_string(551, "New Translation")
        cmdNoAction.Text = ml_string(547, "don't copy")
        cmdOtherMatches.Text = ml_string(552, "Other Matches")
        cmdSynchronize.Text = ml_string(545, "Copy Now")
        cmdToGlobal.Text = ml_string(548, "to Global")
        cmdToProject.Text = ml_string(546, "to Project")
        cmiAddAsAlternativeTranslation.Text = ml_string(553, "Add as alternative translation")
        colGlobalLanguage.HeaderText = ml_string(1166, "Global Language")
        colGlobalText.HeaderText = ml_string(1167, "Global Text")
        colProjectLanguage.HeaderText = ml_string(1169, "Project Language")
        colProjectText.HeaderText = ml_string(1168, "Project Text")
        lblCopyDirection.Text = ml_string(550, "Select the copy direction")
        lblOrClickOnAnIcon.Text = ml_string(549, "or click on an icon in the grid, to cycle through the options.")
    End Sub

    ''' <summary>
    ''' Removes the LanguageChanged handler added in New, so the runtime no longer calls into a
    ''' disposed form, and then releases the cached fonts.
    ''' </summary>
    Private Sub frmGlobalSyncString_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
        mCellFonts.Dispose()
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Captions are set once here and later refreshed through the handler added below.
        ml_UpdateControls()

        ' Both the help button and HelpProvider1 use the same help file.
        HelpProvider1.HelpNamespace = AddInSettings.HelpFileName

        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
