' Handles clicks and drop-down openings for the tool window's View, language-column and Tools
' toolbar menus, and most handlers send any exception to ShowErrorAndCleanUp. A typical handler
' opens a modal dialog in a Using block, acts only when the dialog returns OK, and then calls
' StoreDirtyResources, and sometimes CheckForInconsistentCase, for each affected project. The
' three tree grids tgvSource, tgvControls and tgvResources are kept in step, so column sizing and
' language-column visibility changes go to all three. Tools items come in current-project and
' all-projects pairs. tsbToolsMenu_DropDownOpening sets MenuCommandProject, which the
' current-project handlers then read.
Imports System.Resources
Imports EnvDTE
Imports VB = Microsoft.VisualBasic
Imports System.Security.AccessControl
Imports System.Net.WebRequestMethods
Imports System.Diagnostics.Eventing

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

#Region "View Menu Item Events"

    ''' <summary>
    ''' Switches all three grids between fixed column widths and Fill mode, depending on the
    ''' button's checked state after the click.
    ''' </summary>
    Private Sub tsbColumnSizeMode_Click(sender As Object, e As EventArgs) Handles tsbColumnSizeMode.Click
        Try
            If tsbColumnSizeMode.Checked Then
                ' AutoSizeColumnsMode must be None before the widths are set, because in Fill mode
                ' the grid recalculates widths and would override the values below.
                tgvSource.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
                tgvControls.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
                tgvResources.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
                ' Column 1 gets 250 pixels and every column from index 4 upward gets 200. Columns
                ' 0, 2 and 3 keep their current widths. For example, with seven columns, indexes
                ' 4, 5 and 6 become 200 wide.
                tgvSource.Columns(1).Width = 250
                tgvControls.Columns(1).Width = 250
                tgvResources.Columns(1).Width = 250
                ' The loop bound comes from tgvSource alone, so the same index is used on
                ' tgvControls and tgvResources; those grids need at least as many columns as
                ' tgvSource.
                For I = 4 To tgvSource.ColumnCount - 1
                    tgvSource.Columns(I).Width = 200
                    tgvControls.Columns(I).Width = 200
                    tgvResources.Columns(I).Width = 200
                Next
            Else
                ' Fill shares the available width among the visible columns, which undoes the
                ' fixed widths set above.
                tgvSource.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                tgvControls.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                tgvResources.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    Private Sub tsbWrapMode_Click(sender As Object, e As EventArgs) Handles tsbWrapMode.Click
        Try
            ' The setting is saved before EnableDisableWordWrap runs, so the grids pick up the
            ' value that was just stored.
            AddInSettings.WrapText = tsbWrapMode.Checked
            AddInSettings.SaveToRegistry()
            EnableDisableWordWrap()
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the search dialog and then runs the first search in the direction the user chose.
    ''' </summary>
    Private Sub tsbSearch_Click(sender As Object, e As EventArgs) Handles tsbSearch.Click
        Try
            ' Forwards is reset before the dialog opens, so each new search starts out forward;
            ' the dialog may change it before returning OK.
            SearchInfo.Forwards = True

            Using frmSearch As New frmSearch
                If frmSearch.ShowSearchDialog() = DialogResult.OK Then
                    ' The next and previous buttons stay usable only while SearchInfo holds a
                    ' valid search, so they can repeat it later without reopening the dialog.
                    tsbSearchNext.Enabled = SearchInfo.Valid
                    tsbSearchPrev.Enabled = SearchInfo.Valid
                    If SearchInfo.Forwards Then
                        SearchNext(True)
                    Else
                        SearchPrev()
                    End If
                End If
            End Using
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the last search forward, using the state left in SearchInfo by tsbSearch_Click.
    ''' </summary>
    Private Sub tsbSearchNext_Click(sender As Object, e As EventArgs) Handles tsbSearchNext.Click
        Try
            SearchNext(True)
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the last search backward, using the same SearchInfo state.
    ''' </summary>
    Private Sub tsbSearchPrev_Click(sender As Object, e As EventArgs) Handles tsbSearchPrev.Click
        Try
            SearchPrev()
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Collects the current row of the active tab into CopyInfo, shows the copy dialog for that
    ''' row's string, and on OK performs the copy and saves the project.
    ''' </summary>
    Private Sub tsbAdvancedCopy_Click(sender As Object, e As EventArgs) Handles tsbAdvancedCopy.Click
        Try
            Dim CurrentTab = CType(Tabber.SelectedIndex, enumTabNumbers)
            Dim CurrentIndex As Integer
            Dim OriginalText As String = Nothing
            Dim FileCtrl As clsFile = Nothing
            ' Defaults are -1 and Nothing, so for a row whose node type IsEnabled rejects, the
            ' copy dialog gets no string id or text. ComponentName and the project are still read
            ' from that row.
            Dim StringID As Integer = -1
            Dim ComponentName As String = ""
            Dim CurrentNode As clsLanguageGridRow = Nothing
            Dim TheProject As clsProject = Nothing

            With CopyInfo

                ' The three cases differ only in which grid they read. The current row index is
                ' mapped to its tree node through GetNodeForVirtualIndex.
                Select Case CurrentTab

                    Case enumTabNumbers.tnControls
                        CurrentIndex = tgvControls.CurrentRow.Index
                        CurrentNode = CType(tgvControls.GetNodeForVirtualIndex(CurrentIndex), clsLanguageGridRow)
                        If IsEnabled(CurrentNode.NodeType) Then
                            StringID = CurrentNode.StringId
                            OriginalText = CurrentNode.OriginalText
                        End If
                        ComponentName = CurrentNode.ComponentName
                        TheProject = CurrentNode.MLProject
                    Case enumTabNumbers.tnSource
                        CurrentIndex = tgvSource.CurrentRow.Index
                        CurrentNode = CType(tgvSource.GetNodeForVirtualIndex(CurrentIndex), clsLanguageGridRow)
                        If IsEnabled(CurrentNode.NodeType) Then
                            StringID = CurrentNode.StringId
                            OriginalText = CurrentNode.OriginalText
                        End If
                        ComponentName = CurrentNode.ComponentName
                        TheProject = CurrentNode.MLProject
                    Case enumTabNumbers.tnResources
                        CurrentIndex = tgvResources.CurrentRow.Index
                        CurrentNode = CType(tgvResources.GetNodeForVirtualIndex(CurrentIndex), clsLanguageGridRow)
                        If IsEnabled(CurrentNode.NodeType) Then
                            StringID = CurrentNode.StringId
                            OriginalText = CurrentNode.OriginalText
                        End If
                        ComponentName = CurrentNode.ComponentName
                        TheProject = CurrentNode.MLProject
                End Select

                ' An empty ComponentName means the row has no component, so no file is looked up
                ' and FileCtrl stays Nothing for the dialog.
                If ComponentName.Length > 0 Then
                    FileCtrl = TheProject.FormsAndControls.Files.FindByInternalName(ComponentName)
                End If

                ' CopyInfo is filled before the dialog opens, because DoCopyOperation takes its
                ' source row and project from CopyInfo rather than from arguments.
                .CurrentTab = CurrentTab
                .CurrentIndex = CurrentIndex
                .CurrentNode = CurrentNode
                .StringID = StringID
                .ComponentName = ComponentName
                .MLProject = TheProject

                Using frmCopy As New frmCopy

                    If frmCopy.ShowCopyDialog(TheProject, Nothing, OriginalText, StringID, FileCtrl) = DialogResult.OK Then
                        ' After the copy, the project's changed resources are stored and its
                        ' casing is rechecked, in that order.
                        DoCopyOperation()

                        StoreDirtyResources(TheProject, True)

                        TheProject.CheckForInconsistentCase()
                    End If
                End Using
            End With
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the GeneralOptions page and then reapplies the options to this window's UI, since they
    ''' may have changed.
    ''' </summary>
    Private Sub tsbProperties_Click(sender As Object, e As EventArgs) Handles tsbProperties.Click
        Try
            ' Show the Options dialog
            MLPackage.ShowOptionPage(GetType(GeneralOptions))

            ' Initialize the UI according to the new setup options
            InitAccordingToSetupOptions()
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

#End Region

#Region "Language Columns to Show/Hide Menu Item Events"

    ''' <summary>
    ''' Rebuilds the language submenu on every opening, so it always matches the current
    ''' ActiveLanguages. It holds two fixed items (show all, show none) followed by one toggle item
    ''' for each active language.
    ''' </summary>
    Private Sub tsbLanguageColummsMenu_DropDownOpening(sender As Object, e As EventArgs) Handles tsbLanguageColummsMenu.DropDownOpening
        With tsbLanguageColummsMenu.DropDownItems
            ' Show all languages in the Language Column Menu
            .Clear()
            ' These two items have their own click handlers. They are not EnableColumnMenuItem
            ' instances, so DropDownItemClicked ignores them.
            .Add(New ToolStripMenuItem(ml_string(3657, "Show all languages"), Nothing, AddressOf tsmiShowAllLanguageColumns))
            .Add(New ToolStripMenuItem(ml_string(3658, "Show no languages"), Nothing, AddressOf tsmiShowNoLanguageColumns))
            For Each mciLanguage In ActiveLanguages
                .Add(New EnableColumnMenuItem(mciLanguage))
            Next
        End With
    End Sub

    ''' <summary>
    ''' Sets every active language's ColumnVisible flag, and every language text column in all three
    ''' grids, to the same value. The flag and the grid columns stay consistent for the next toggle.
    ''' </summary>
    Private Sub ShowAllOrNoLanguageColumns(ShowThem As Boolean)
        For Each mci As MyCultureInfo In ActiveLanguages
            mci.ColumnVisible = ShowThem
        Next

        ' Show or hide each language String Id column in the "controls" datagridview.
        For Each col As DataGridViewColumn In tgvControls.Columns
            ' TryCast skips non-language columns such as the key and text columns, which always
            ' stay visible.
            Dim LangCol = TryCast(col, clsDgvLanguageTextColumn)
            If LangCol IsNot Nothing Then
                LangCol.Visible = ShowThem
            End If
        Next

        ' Show or hide each language String Id column in the "source code" datagridview.
        For Each col As DataGridViewColumn In tgvSource.Columns
            Dim LangCol = TryCast(col, clsDgvLanguageTextColumn)
            If LangCol IsNot Nothing Then
                LangCol.Visible = ShowThem
            End If
        Next

        For Each col As DataGridViewColumn In tgvResources.Columns
            Dim LangCol = TryCast(col, clsDgvLanguageTextColumn)
            If LangCol IsNot Nothing Then
                LangCol.Visible = ShowThem
            End If
        Next
    End Sub

    Private Sub tsmiShowAllLanguageColumns(sender As Object, e As EventArgs)
        ShowAllOrNoLanguageColumns(True)
    End Sub

    Private Sub tsmiShowNoLanguageColumns(sender As Object, e As EventArgs)
        ShowAllOrNoLanguageColumns(False)
    End Sub

    ''' <summary>
    ''' Runs for every item in the language submenu. Only per-language EnableColumnMenuItem items
    ''' get past the TryCast; each one flips its language's ColumnVisible flag and applies it to the
    ''' matching column in each grid.
    ''' </summary>
    Private Sub tsbLanguageColummsMenu_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles tsbLanguageColummsMenu.DropDownItemClicked
        ' Show or hide a column
        Dim mnuItem As EnableColumnMenuItem = TryCast(e.ClickedItem, EnableColumnMenuItem)
        If mnuItem IsNot Nothing Then
            ' Toggle showing/hiding
            With mnuItem.mci
                ' The flag is flipped once and then copied to the grids, so all three grids end up
                ' with the same visibility even if one had drifted.
                .ColumnVisible = Not .ColumnVisible
                ' Show or hide the language String Id column in the "controls" datagridview.
                For Each col As DataGridViewColumn In tgvControls.Columns
                    Dim LangCol = TryCast(col, clsDgvLanguageTextColumn)
                    ' Columns are matched by IETF tag. Exit For stops at the first match, so only
                    ' one column per language in each grid is changed.
                    If LangCol IsNot Nothing AndAlso LangCol.LanguageIetfTag = .IetfTag Then
                        LangCol.Visible = .ColumnVisible
                        Exit For
                    End If
                Next
                ' Show or hide the language String Id column in the "source code" datagridview.
                For Each col As DataGridViewColumn In tgvSource.Columns
                    Dim LangCol = TryCast(col, clsDgvLanguageTextColumn)
                    If LangCol IsNot Nothing AndAlso LangCol.LanguageIetfTag = .IetfTag Then
                        LangCol.Visible = .ColumnVisible
                        Exit For
                    End If
                Next

                For Each col As DataGridViewColumn In tgvResources.Columns
                    Dim LangCol = TryCast(col, clsDgvLanguageTextColumn)
                    If LangCol IsNot Nothing AndAlso LangCol.LanguageIetfTag = .IetfTag Then
                        LangCol.Visible = .ColumnVisible
                        Exit For
                    End If
                Next
            End With
        End If
    End Sub

    Private Sub tsbLanguageColummsMenu_DropDownClosed(sender As Object, e As EventArgs) Handles tsbLanguageColummsMenu.DropDownClosed
    End Sub

#End Region

#Region "Tools Menu Item Events"

    ''' <summary>
    ''' Before the Tools menu shows, finds the project the commands should act on and enables or
    ''' labels each item to match.
    ''' </summary>
    Private Sub tsbToolsMenu_DropDownOpening(sender As Object, e As EventArgs) Handles tsbToolsMenu.DropDownOpening
        Try
            Dim projItem As ProjectItem = Nothing
            ' Fills MenuCommandProject, which the current-project click handlers below use. It
            ' stays Nothing when no project applies.
            GetCurrentProjectItemAndProject(projItem, MenuCommandProject)
            ' The all-projects items are enabled only when more than one project is active. With a
            ' single project, the current-project items already cover it.
            If ActiveProjects.Count > 1 Then
                tsmiRemoveSupportAllProjects.Enabled = True
                tsmiRemoveUnusedStringIDsAllProjects.Enabled = True
                tsmiLookInGdbAllProjects.Enabled = True
                tsmiSaveAllToGdbAllProjects.Enabled = True
                ' The Microsoft translator item also requires MTStatus to be mtAvailable, while
                ' the Google item has no such check.
                tsmiMicrosoftTranslatorAllProjects.Enabled = MTStatus = enumMtStatus.mtAvailable
                tsmiGoogleTranslatorAllProjects.Enabled = True

            Else
                tsmiRemoveSupportAllProjects.Enabled = False
                tsmiRemoveUnusedStringIDsAllProjects.Enabled = False
                tsmiLookInGdbAllProjects.Enabled = False
                tsmiSaveAllToGdbAllProjects.Enabled = False
                tsmiMicrosoftTranslatorAllProjects.Enabled = False
                tsmiGoogleTranslatorAllProjects.Enabled = False

            End If

            Dim ProjectText As String
            Dim bEnableCurrentProjectMenus As Boolean

            If (MenuCommandProject IsNot Nothing) Then
                ' The project name goes into the shortcut-key area of each current-project item,
                ' so the menu shows which project it acts on, for example "(MyApp)" at the right
                ' edge of the item.
                ProjectText = String.Format("({0})", MenuCommandProject.ProjectName)
                bEnableCurrentProjectMenus = True
            Else
                ProjectText = ml_string(1658, "(Current project)")
                bEnableCurrentProjectMenus = False
            End If

            tsmiRemoveSupportCurrentProject.ShortcutKeyDisplayString = ProjectText
            tsmiRemoveUnusedStringIDsCurrentProject.ShortcutKeyDisplayString = ProjectText
            tsmiLookInGdbCurrentProject.ShortcutKeyDisplayString = ProjectText
            tsmiSaveAllToGdbCurrentProject.ShortcutKeyDisplayString = ProjectText
            tsmiMicrosoftTranslatorCurrentProject.ShortcutKeyDisplayString = ProjectText
            tsmiGoogleTranslatorCurrentProject.ShortcutKeyDisplayString = ProjectText
            tsmiImportExistingLocalization.ShortcutKeyDisplayString = ProjectText
            tsmiUpdateSupportedCultures.ShortcutKeyDisplayString = ProjectText

            ' Every current-project item, including ones with no project label, is disabled when
            ' there is no MenuCommandProject.
            tsmiFilterUsingRegularExpressions.Enabled = bEnableCurrentProjectMenus
            tsmiRemoveSupportCurrentProject.Enabled = bEnableCurrentProjectMenus
            tsmiRemoveUnusedStringIDsCurrentProject.Enabled = bEnableCurrentProjectMenus
            tsmiCleanUpProjectDatabase.Enabled = bEnableCurrentProjectMenus
            tsmiMergeDuplicateStringIDs.Enabled = bEnableCurrentProjectMenus
            tsmiLookInGdbCurrentProject.Enabled = bEnableCurrentProjectMenus
            tsmiSaveAllToGdbCurrentProject.Enabled = bEnableCurrentProjectMenus
            tsmiMicrosoftTranslatorCurrentProject.Enabled = bEnableCurrentProjectMenus
            tsmiGoogleTranslatorCurrentProject.Enabled = bEnableCurrentProjectMenus
            tsmiImportExistingLocalization.Enabled = bEnableCurrentProjectMenus
            tsmiUpdateSupportedCultures.Enabled = bEnableCurrentProjectMenus
            tsmiUpgradeASP_1p1.Enabled = bEnableCurrentProjectMenus
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by the Tools item and three context-menu items. Switches to the source tab, asks for
    ''' a regex filter, and applies it to the source code rows only on OK.
    ''' </summary>
    Private Sub tsmiFilterUsingRegularExpressionsCurrentProject_Click(sender As Object, e As EventArgs) Handles tsmiFilterUsingRegularExpressions.Click, cmiFilterUsingRegex.Click, cmiCBFilterRegEx.Click, cmiSMFilterRegEx.Click
        Try
            Dim pattern As String = Nothing
            Dim FilterAction As enumFilterAction
            Dim CaseSensitive As Boolean
            Dim Prompted As Boolean
            Dim ComparedToWhat As enumSearchOption
            Dim result As DialogResult = DialogResult.Cancel

            ' The source tab is selected before the dialog so the filtered rows are visible once
            ' the filter runs.
            SetTabIndex(enumTabNumbers.tnSource)

            Using frmHideByRegEx As New frmHideByRegEx
                ' The dialog returns its choices through the ByRef arguments. The form is disposed
                ' at End Using before filtering starts, and result stays Cancel unless the dialog
                ' returns otherwise.
                result = frmHideByRegEx.ShowFilterDialog(pattern,
                                                         FilterAction,
                                                         CaseSensitive,
                                                         Prompted,
                                                         ComparedToWhat)
            End Using

            If result = System.Windows.Forms.DialogResult.OK Then
                FilterInSourceCode(pattern,
                                   FilterAction,
                                   CaseSensitive,
                                   Prompted,
                                   ComparedToWhat)
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Hides source-code strings from the source grid's context menu, using the row under the last
    ''' mouse click.
    ''' </summary>
    Private Sub ContextMenuHideString(HideMode As enumHideInSourceCode)
        Try
            Dim rowNodeCurr = CType(tgvSource.GetNodeForVirtualIndex(MouseClickIndex), clsLanguageGridRow)
            If rowNodeCurr IsNot Nothing Then
                Dim rowNodes As New List(Of clsLanguageGridRow)
                ' If the clicked row is not part of the selection, only that row is hidden. If it
                ' is selected, every selected translatable row is hidden. For example, with three
                ' rows selected, right-clicking one of them hides all three, while right-clicking
                ' an unselected row hides only that row.
                If Not rowNodeCurr.Selected Then
                    rowNodes.Add(rowNodeCurr)
                Else
                    GetSelectedTranslatableNodes(tgvSource, rowNodes)
                End If

                ShowOrHideSourceNodes(True, rowNodes, True, HideMode)
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the clicked or selected strings using the double-bracket mode.
    ''' </summary>
    Private Sub cmiSMHideIndividualString_Click(sender As Object, e As EventArgs) Handles cmiSMHideIndividualString.Click
        ContextMenuHideString(enumHideInSourceCode.HideWithDoubleBrackets)
    End Sub

    ''' <summary>
    ''' Hides the clicked or selected lines using the line-comment mode.
    ''' </summary>
    Private Sub cmiSMHideLine_Click(sender As Object, e As EventArgs) Handles cmiSMHideLine.Click
        ContextMenuHideString(enumHideInSourceCode.HideLineWithComment)
    End Sub

    ''' <summary>
    ''' Shows the global translation database in a modal dialog. Nothing here depends on its result.
    ''' </summary>
    Private Sub tsmiViewGlobalDatabase_Click(sender As Object, e As EventArgs) Handles tsmiViewGlobalDatabase.Click
        Try
            Using frmGlobalTranslations As New frmGlobalTranslations
                frmGlobalTranslations.ShowGlobalDatabase()
            End Using
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Passing Nothing to RemoveSupport is the all-projects variant; the current-project handler
    ''' passes MenuCommandProject instead.
    ''' </summary>
    Private Sub tsmiRemoveSupportAllProjects_Click(sender As Object, e As EventArgs) Handles tsmiRemoveSupportAllProjects.Click
        Try
            Using frmRemoveSupportAllProjects As New frmRemoveSupportAllProjects

                If frmRemoveSupportAllProjects.RemoveSupport(Nothing) = DialogResult.OK Then
                    ' After support is removed, every project is closed and the project combo is
                    ' set to NoProject, so the grids no longer show removed data.
                    CloseAllProjects()
                    cboProjects.SelectedItem = NoProject
                End If
            End Using
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Builds used string ids for all projects (Nothing as the project), grouped by translation
    ''' store, and lists the unused ones in a dialog.
    ''' </summary>
    Private Sub tsmiRemoveUnusedStringIDsAllProjects_Click(sender As Object, e As EventArgs) Handles tsmiRemoveUnusedStringIDsAllProjects.Click
        Try
            Dim arrUsedStringIDs As New Dictionary(Of ITranslationStore, UsedIDsInStore)

            ArrayOfUsedStringIDs(Nothing, arrUsedStringIDs)

            Using frmUnusedStringIDs As New frmUnusedStringIDs
                frmUnusedStringIDs.ShowUnusedIDs(arrUsedStringIDs)
            End Using
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Fills each active project from the global database, saving each project's changes before
    ''' moving to the next.
    ''' </summary>
    Private Sub tsmiLookInGdbAllProjects_Click(sender As Object, e As EventArgs) Handles tsmiLookInGdbAllProjects.Click
        Try
            For Each TheProject In ActiveProjects
                Try
                    ' BulkUpdate is on for both the translation store and project info during the
                    ' lookup. The Finally turns it off even if FindGlobalTranslations throws. Such
                    ' an exception still reaches the outer Catch, and the remaining projects are
                    ' skipped.
                    TheProject.TranslationStore.BulkUpdate = True
                    TheProject.ProjectInfo.BulkUpdate = True
                    FindGlobalTranslations(TheProject)
                Finally
                    TheProject.TranslationStore.BulkUpdate = False
                    TheProject.ProjectInfo.BulkUpdate = False
                End Try

                ' Stored after bulk mode is turned off, once per project.
                StoreDirtyResources(TheProject, True)
            Next
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Saves every active project's translations to the global database, one project at a time. An
    ''' exception stops the loop at that project.
    ''' </summary>
    Private Sub tsmiSaveAllToGdbAllProjects_Click(sender As Object, e As EventArgs) Handles tsmiSaveAllToGdbAllProjects.Click
        Try
            For Each TheProject In ActiveProjects
                SaveAllToGlobalDB(TheProject)
            Next
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Merges all projects' languages into one list, lets the user pick target languages once for
    ''' Microsoft translation, then copies the choice back to each project and translates it.
    ''' </summary>
    Private Sub tsmiMicrosoftTranslatorAllProjects_Click(sender As Object, e As EventArgs) Handles tsmiMicrosoftTranslatorAllProjects.Click
        Try
            Dim ans As DialogResult = DialogResult.Cancel

            Dim MyConsolidatedSelectedLanguages As New MyCultureInfoCollection
            ' Loop through all projects used in this solution
            For Each TheProject In ActiveProjects
                For Each mci As MyCultureInfo In TheProject.Languages
                    ' Languages are deduplicated by IETF tag, and the first project that has a tag
                    ' sets its initial Selected value. For example, if project A has fr selected
                    ' and de, and project B has fr unselected and es, the list holds fr
                    ' (selected), de and es.
                    If Not MyConsolidatedSelectedLanguages.ExistsByIetfTag(mci.IetfTag) Then
                        With MyConsolidatedSelectedLanguages.AddIetfTag(mci.IetfTag)
                            .InitMicrosoftTranslatorSupport()
                            .Selected = mci.Selected
                        End With
                    End If
                Next
            Next

            Using frmMicrosoftTranslator As New frmMicrosoftTranslator
                ans = frmMicrosoftTranslator.GetOnlineTranslationLanguages(MyConsolidatedSelectedLanguages, enumOnlineTranslator.otMicrosoft)
            End Using

            If ans = DialogResult.OK Then
                ' Loop through all projects used in this solution
                For Each TheProject In ActiveProjects
                    Try
                        TheProject.TranslationStore.BulkUpdate = True
                        TheProject.ProjectInfo.BulkUpdate = True
                        For Each mci As MyCultureInfo In TheProject.Languages
                            ' Every tag in a project's languages was added to the merged list
                            ' above, so GetByIetfTag finds a match for each.
                            mci.Selected = MyConsolidatedSelectedLanguages.GetByIetfTag(mci.IetfTag).Selected
                        Next
                        ' Languages are reselected inside the bulk-update block, and the
                        ' translation runs on that selection. The project is then stored after the
                        ' Finally.
                        MicrosoftTranslator(TheProject)
                    Finally
                        TheProject.TranslationStore.BulkUpdate = False
                        TheProject.ProjectInfo.BulkUpdate = False
                    End Try

                    StoreDirtyResources(TheProject, True)
                Next
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the Microsoft variant, but it prepares Google support for each language and
    ''' passes otGoogle.
    ''' </summary>
    Private Sub tsmiGoogleTranslatorAllProjects_Click(sender As Object, e As EventArgs) Handles tsmiGoogleTranslatorAllProjects.Click
        Try
            Dim ans As DialogResult = DialogResult.Cancel

            Dim MyConsolidatedSelectedLanguages As New MyCultureInfoCollection
            ' Loop through all projects used in this solution
            For Each TheProject In ActiveProjects
                For Each mci As MyCultureInfo In TheProject.Languages
                    If Not MyConsolidatedSelectedLanguages.ExistsByIetfTag(mci.IetfTag) Then
                        With MyConsolidatedSelectedLanguages.AddIetfTag(mci.IetfTag)
                            .InitGoogleTranslatorSupport()
                            .Selected = mci.Selected
                        End With
                    End If
                Next
            Next

            ' The same dialog class serves both translators; the enumOnlineTranslator argument
            ' picks the service.
            Using frmMicrosoftTranslator As New frmMicrosoftTranslator
                ans = frmMicrosoftTranslator.GetOnlineTranslationLanguages(MyConsolidatedSelectedLanguages, enumOnlineTranslator.otGoogle)
            End Using

            If ans = DialogResult.OK Then
                ' Loop through all projects used in this solution
                For Each TheProject In ActiveProjects
                    Try
                        TheProject.TranslationStore.BulkUpdate = True
                        TheProject.ProjectInfo.BulkUpdate = True
                        For Each mci As MyCultureInfo In TheProject.Languages
                            mci.Selected = MyConsolidatedSelectedLanguages.GetByIetfTag(mci.IetfTag).Selected
                        Next
                        GoogleTranslator(TheProject)
                    Finally
                        TheProject.TranslationStore.BulkUpdate = False
                        TheProject.ProjectInfo.BulkUpdate = False
                    End Try

                    StoreDirtyResources(TheProject, True)
                Next
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Removes support from MenuCommandProject only, then closes just that project and clears the
    ''' project combo.
    ''' </summary>
    Private Sub tsmiRemoveSupportCurrentProject_Click(sender As Object, e As EventArgs) Handles tsmiRemoveSupportCurrentProject.Click
        Try
            Using frmRemoveSupportAllProjects As New frmRemoveSupportAllProjects

                If frmRemoveSupportAllProjects.RemoveSupport(MenuCommandProject) = DialogResult.OK Then
                    ProjectClose(MenuCommandProject)
                    cboProjects.SelectedItem = NoProject
                End If
            End Using
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Finds unused string ids for MenuCommandProject. If the dialog returns OK, it saves and
    ''' rechecks casing for every active project, not just the current one.
    ''' </summary>
    Private Sub tsmiRemoveUnusedStringIDsCurrentProject_Click(sender As Object, e As EventArgs) Handles tsmiRemoveUnusedStringIDsCurrentProject.Click
        Try
            Dim arrUsedStringIDs As New Dictionary(Of ITranslationStore, UsedIDsInStore)

            ArrayOfUsedStringIDs(MenuCommandProject, arrUsedStringIDs)

            Using frmUnusedStringIDs As New frmUnusedStringIDs
                If frmUnusedStringIDs.ShowUnusedIDs(arrUsedStringIDs) = DialogResult.OK Then
                    For Each proj In ActiveProjects
                        StoreDirtyResources(proj, True)
                        proj.CheckForInconsistentCase()
                    Next
                End If
            End Using
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the project database cleanup dialog, then repaints all three grids whatever the dialog
    ''' returned, because cleanup may have changed the rows they display.
    ''' </summary>
    Private Sub tsmiCleanUpProjectDatabase_Click(sender As Object, e As EventArgs) Handles tsmiCleanUpProjectDatabase.Click
        Try
            Using frmCleanup As New frmCleanup
                frmCleanup.ShowCleanupDialog()
            End Using

            ' Make sure the TreeGrid view is updated.
            tgvControls.Invalidate()
            ' Invalidate only queues a repaint; the grids redraw from their current data on the
            ' next paint.
            tgvSource.Invalidate()
            tgvResources.Invalidate()

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

#End Region

End Class
