' Reads an OpenDocument spreadsheet and imports its translated texts into one or more localization
' projects, refreshing the tool window's grids for the affected string IDs. ShowOpenDocumentImport
' seeds the form's fields and a suggested file path, then shows the dialog modally. The open
' button loads the file, lists its tables and derives the language columns from the first two rows
' of the first table. The import button then walks the data rows from the third row on, grouped by
' project, and stores or deletes texts per selected language. The fields mDoc, mTable, mLangs and
' mMultipleProject carry state from the open step to the import step, so a spreadsheet must be
' opened before importing.
Imports AODL.Document.Content.Tables
Imports AODL.Document.SpreadsheetDocuments
Imports EnvDTE
Imports MultiLangUtil
Imports Wintellect.PowerCollections

Friend Class frmOpenDocumentImport
    ''' <summary>
    ''' Resets per-run state and shows the dialog modally. The call returns only after the dialog
    ''' closes. LanguageAdded reports whether any import run in this dialog added a language to a
    ''' project, because DoImport sets mLangAdded when it calls AddToPdb.
    ''' </summary>
    Public Function ShowOpenDocumentImport(ByVal MLProject As clsProject, ByVal IsLicensed As Boolean, ByVal OutputPane As OutputWindowPane, ByRef LanguageAdded As Boolean) As DialogResult

        DialogResult = DialogResult.Cancel
        mMLProject = MLProject
        mLangAdded = False
        mIsLicensed = IsLicensed
        mOutputPane = OutputPane

        ' Suggest file name 
        Dim strSuggestedFileName As String
        ' With exactly one active project the suggested name comes from that project; otherwise it
        ' comes from the solution file. For example, with solution C:\Src\App.sln in
        ' project-directory mode, the suggestion is C:\Src\App.ods.
        If ActiveProjects.Count = 1 Then
            If GeneralSettings.ExcelDirectoryMode = clsAddInSettings.ExportPathMode.UseProjectDirectory Then
                strSuggestedFileName = mMLProject.DataDirectory & "\" & mMLProject.ProjectName & ".ods"
            Else
                strSuggestedFileName = AddInSettings.ExcelRecentDirectory & "\" & mMLProject.ProjectName & ".ods"
            End If
        Else
            If GeneralSettings.ExcelDirectoryMode = clsAddInSettings.ExportPathMode.UseProjectDirectory Then
                strSuggestedFileName = System.IO.Path.GetDirectoryName(oDte.Solution.FileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(oDte.Solution.FileName) & ".ods"
            Else
                strSuggestedFileName = AddInSettings.ExcelRecentDirectory & "\" & System.IO.Path.GetFileNameWithoutExtension(oDte.Solution.FileName) & ".ods"
            End If
        End If
        ' This only pre-fills the path; nothing is read until the open button is clicked.
        fnSpreadsheetFile.FileName = strSuggestedFileName

        cbUpdateStatusOfAll.Checked = AddInSettings.ImportSetStatusOfAllTexts


        cbEscapeSequences.Checked = MLProject.ReallyShowEscapeSequences


        ' Blocks here until the user closes the dialog; DialogResult then holds the value the form
        ' closed with.
        ShowDialog(controlToolWindow)
        LanguageAdded = mLangAdded
        Return DialogResult

    End Function

    ''' <summary>
    ''' Expects row 0 to be a header row, row 1 to hold a numeric LCID above each language column,
    ''' and column 0 to hold string IDs. For example, a header row [ID, Project, en, de] over [..,
    ''' .., 1033, 1031] sets multiple-project mode and lists 1033 at column 2 and 1031 at column 3.
    ''' </summary>
    Private Sub btOpenSpreadsheet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOpenSpreadsheet.Click
        Try

            Me.Cursor = Cursors.WaitCursor
            Log("Reading languages from spreadsheet")
            ' A fresh list on every open discards the selections made for an earlier file; the
            ' grid is rebound to it further down.
            mLangs = New System.Collections.Generic.List(Of clsImportLangListItem)

            ' Cleared first because it is set again only when column 1's header says Project.
            mMultipleProject = False
            cboTables.Items.Clear()
            OpenSpreadsheetFile()
            ' mDoc stays Nothing when the path is empty or the file is missing, so the grid is
            ' bound to an empty list and Import stays disabled.
            If mDoc IsNot Nothing AndAlso mDoc.IsLoadedFile Then


                For Each t As Table In mDoc.TableCollection
                    cboTables.Items.Add(t)
                Next
                If mDoc.TableCount > 0 Then
                    ' The first table is used by default; the tables are listed in cboTables for
                    ' display.
                    mTable = mDoc.TableCollection.Item(0)
                    cboTables.SelectedItem = mTable
                    ' At least two rows are needed, the header and the LCID row; otherwise no
                    ' languages are found.
                    If mTable.RowCollection.Count >= 2 Then
                        Dim headerRow As Row
                        Dim r2 As Row
                        headerRow = mTable.RowCollection.Item(0)
                        r2 = mTable.RowCollection.Item(1)
                        Dim colCount = headerRow.CellCollection.Count
                        ' Limits the scan to the shorter of the two rows so each examined column
                        ' has both a header and an LCID cell.
                        If colCount > r2.CellCollection.Count Then colCount = r2.CellCollection.Count
                        For j = 1 To colCount - 1
                            Dim cell = SimpleTextFromCellOnRow(headerRow, j)
                            Dim t = SimpleTextFromCellOnRow(r2, j)
                            ' Only column 1 is tested for the Project header, and the comparison
                            ' ignores case. That column is then never parsed as a language, and
                            ' every later column is checked against all active languages instead
                            ' of this project's languages.
                            If j = 1 AndAlso String.Compare(SimpleTextFromCellOnRow(headerRow, 1).Trim, "Project", True) = 0 Then
                                mMultipleProject = True
                            ElseIf t.Length > 0 AndAlso IsNumeric(t) Then
                                ' CLng first accepts decimal text such as "1033.0". A value
                                ' outside the Integer range throws to the outer handler, which
                                ' skips the grid binding below.
                                Dim lcid = CInt(CLng(t))
                                Dim exist As Boolean
                                If mMultipleProject Then
                                    exist = ActiveLanguages.ExistsByLCID(lcid)
                                Else
                                    exist = mMLProject.Languages.ExistsByLCID(lcid)
                                End If
                                ' The CultureInfo constructor throws for LCIDs the system does not
                                ' know; the empty Catch drops that column from the list.
                                Try
                                    Dim ci As New System.Globalization.CultureInfo(lcid)
                                    Dim langListItem As New clsImportLangListItem(ci, exist, j)
                                    ' The project's original language is listed but starts
                                    ' unselected, so its source texts are imported only when the
                                    ' user ticks it.
                                    If mMLProject.IsOriginalLanguage(ci) Then
                                        langListItem.Selected = False
                                    End If
                                    mLangs.Add(langListItem)
                                Catch ex As Exception
                                End Try
                            End If
                        Next
                    End If
                End If
            End If

            ' Stops the grid from adding a column for every property of the list item; only the
            ' designer columns show.
            dgvLanguages.AutoGenerateColumns = False
            dgvLanguages.DataSource = mLangs
            ' Import is enabled only while at least one listed language is selected.
            CheckSelectedLanguages()

        Catch ex As Exception
            Dim ef As New frmError
            ef.ShowError(ex, "Unhandled error")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' The previous document is dropped first, so a missing file leaves mDoc Nothing rather than
    ''' the old spreadsheet. The directory is written to the registry only when it changed. Load
    ''' errors propagate to the caller's handler.
    ''' </summary>
    Private Sub OpenSpreadsheetFile()

        CloseSpreadsheetFile()

        Dim strPath As String = fnSpreadsheetFile.FileName
        If strPath.Length > 0 Then
            If System.IO.File.Exists(strPath) Then
                ' Save directory
                Dim strDir As String = IO.Path.GetDirectoryName(fnSpreadsheetFile.FileName)
                If AddInSettings.ExcelRecentDirectory <> strDir Then
                    AddInSettings.ExcelRecentDirectory = strDir
                    AddInSettings.SaveToRegistry()
                End If

                Log("Opening Spreadsheet " & strPath)

                mDoc = New SpreadsheetDocument()
                mDoc.Load(strPath)
            Else
                clsMessage.ShowMessage(String.Format(ml_string(528, "File does not exist: {0}"), strPath), _
                    MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Drops only the references; the shown code does nothing else to release the document.
    ''' </summary>
    Private Sub CloseSpreadsheetFile()
        mTable = Nothing
        mDoc = Nothing

    End Sub

    ''' <summary>
    ''' The buttons are disabled for the duration of the import. The Finally block re-enables every
    ''' button except Import, which comes back only after a selection change or after opening a
    ''' spreadsheet again. The import needs mTable and mLangs from the open step.
    ''' </summary>
    Private Sub DoImport()

        Me.Cursor = Cursors.WaitCursor
        btCancel.Enabled = False
        btHelp.Enabled = False
        btImport.Enabled = False
        btOpenSpreadsheet.Enabled = False

        Try

            Dim cellContent As String
            Dim lRow As Integer
            Dim eStringID As String
            Dim lStringID As Integer
            Dim lExcelRow As Integer
            Dim r As Row
            ' Read once, so toggling the checkbox mid-import has no effect.
            Dim bEscapeSequences = cbEscapeSequences.Checked

            ' Persist settings
            AddInSettings.ImportSetStatusOfAllTexts = cbUpdateStatusOfAll.Checked
            AddInSettings.SaveToRegistry()

            ' This count includes the header and LCID rows, so the data rows are indices 2 through
            ' lExcelRow - 1.
            lExcelRow = mTable.RowCollection.Count
            Dim colCount = mTable.ColumnCollection.Count

            ' Calculate number of selected languages
            Dim SelectionCount As Integer = 0
            For Each langlistitem In mLangs
                If langlistitem.Selected Then SelectionCount = SelectionCount + 1
            Next

            ' With no language selected nothing is imported, and the Finally block just restores
            ' the buttons.
            If SelectionCount > 0 Then
                ' set progress bar
                With spProgress
                    .Text = ml_string(333, "Importing")
                    .Value = 0
                    ' One step per selected language per data row. For example, 3 languages and 12
                    ' rows give 3 × (12 - 2) = 30. Rows without a numeric ID, and languages
                    ' dropped for a project, add no steps.
                    .Maximum = SelectionCount * (lExcelRow - 2)
                    .Minimum = 0
                End With

                ' Groups data row indices by project name. Keys are compared with the default
                ' case-sensitive string comparer, so "App" and "APP" form separate groups even
                ' though both resolve to the same project below.
                Dim mp As New OrderedMultiDictionary(Of String, Integer)(False)
                Dim projectName As String
                ' In multiple-project mode each row's project comes from column 1; otherwise every
                ' data row belongs to the current project.
                If mMultipleProject Then
                    For lRow = 2 To lExcelRow - 1
                        r = mTable.RowCollection.Item(lRow)
                        projectName = SimpleTextFromCellOnRow(r, 1)
                        mp.Add(projectName, lRow)
                    Next
                Else
                    For lRow = 2 To lExcelRow - 1
                        mp.Add(mMLProject.ProjectName, lRow)
                    Next
                End If

                ' Each item pairs a project name with that project's row indices, and the groups
                ' are processed one project at a time.
                For Each item In mp
                    projectName = item.Key
                    ' Matching ignores case. An unknown name shows one message per group and skips
                    ' all of that group's rows.
                    Dim ml = ActiveProjects.Find(Function(mlp) mlp.ProjectName.ToUpper = projectName.ToUpper)
                    If ml Is Nothing Then
                        Log("Not importing project {0}", projectName)
                        clsMessage.ShowMessage(String.Format(ml_string(2185, "Not importing project {0}"), projectName), _
                        MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                    Else
                        Log("Importing project {0}", projectName)
                        spProgress.Text = projectName
                        ' Make set of affected languages
                        Dim ss As New [Set](Of Integer)
                        ' Fill list of languages to import
                        Try
                            ' Bulk-update mode is switched on for this project's store before any
                            ' text is written.
                            ml.TranslationStore.BulkUpdate = True
                            Dim lCols As New List(Of MyCultureInfo)
                            ' Each selected language is resolved by its IETF tag. A language the
                            ' project lacks is added only if at least one of this project's rows
                            ' has text in that column, so empty columns do not create languages.
                            For Each lst In mLangs
                                If lst.Selected Then
                                    Dim lang = ml.Languages.GetByIetfTag(lst.IetfTag)
                                    If lang Is Nothing Then
                                        ' Create new language included in import but not allready part of project.
                                        Dim newLanguageFromSheet As Boolean = False
                                        For Each lineNumberInExcelSheet As Integer In item.Value
                                            r = mTable.RowCollection.Item(lineNumberInExcelSheet)
                                            cellContent = SimpleTextFromCellOnRow(r, lst.ExcelColumn)
                                            If cellContent.Length > 0 Then
                                                newLanguageFromSheet = True
                                                Exit For
                                            End If
                                        Next
                                        If newLanguageFromSheet Then
                                            Dim ci As System.Globalization.CultureInfo
                                            Try
                                                ci = New System.Globalization.CultureInfo(lst.IetfTag)
                                            Catch ex As Exception
                                                Log("Failed to create CultureInfo object for {0}", lst.IetfTag)
                                                ' Skips only this language; the other selected
                                                ' languages are still processed.
                                                Continue For
                                            End Try
                                            Log("Adding language {0} to project {1}", lst.IetfTag, projectName)
                                            lang = New MyCultureInfo(ci)
                                            ml.Languages.AddToPdb(lang, ml.TranslationStore)
                                            mLangAdded = True
                                        End If
                                    End If
                                    If lang IsNot Nothing Then
                                        ' Records the sheet column on the project's language
                                        ' object, because the row loop reads each cell through
                                        ' lcol.ExcelColumn.
                                        lang.ExcelColumn = lst.ExcelColumn
                                        lCols.Add(lang)
                                    End If
                                End If
                            Next
                            Log("{0} lines and {1} languages to import", item.Value.Count, lCols.Count)
                            If lCols.Count > 0 Then
                                ' Import texts 	
                                ' Make Multidiactionary StringID -> Forms/Control
                                Dim stringID_FormOrControl As New OrderedMultiDictionary(Of Integer, clsFormOrControl)(False)
                                Dim nodesAllGrids = GetEnabledNodesForProjectAllGrids(ml)
                                For Each lgr In nodesAllGrids
                                    ' Grid rows with StringId -1 carry no string ID and are not
                                    ' mapped.
                                    If lgr.StringId <> -1 Then

                                        Dim fc As clsFormOrControl = ml.FormsAndControls.FindByInternalName(lgr.ComponentName)
                                        If Not fc Is Nothing Then
                                            stringID_FormOrControl.Add(lgr.StringId, fc)
                                        End If
                                    End If
                                Next
                                For Each lineNumberInExcelSheet As Integer In item.Value
                                    r = mTable.RowCollection.Item(lineNumberInExcelSheet)
                                    ' Column 0 holds the string ID. Rows where it is empty or not
                                    ' numeric are skipped entirely and do not advance the progress
                                    ' bar.
                                    eStringID = SimpleTextFromCellOnRow(r, 0)
                                    If eStringID.Length > 0 AndAlso IsNumeric(eStringID) Then
                                        ' A numeric StringID outside the Integer range throws
                                        ' here. The Catch below reports it, which ends this
                                        ' project's import; the view refresh and the next project
                                        ' still run.
                                        lStringID = CInt(CLng(eStringID))
                                        For Each lcol In lCols
                                            ' Only changes to the original language add an ID to
                                            ' the refresh set; translations alone do not.
                                            Dim fOrigianlLanguage = ml.IsOriginalLanguage(lcol)
                                            cellContent = SimpleTextFromCellOnRow(r, lcol.ExcelColumn)

                                            If cellContent.Length = 0 Then
                                                Log("StringID {0}: <empty>", lStringID)
                                            Else
                                                Log("StringID {0}: {1}", lStringID, cellContent)
                                            End If

                                            ' An empty cell deletes the stored text. The ID is
                                            ' queued for refresh only when DropText reports a
                                            ' deletion and this is the original language.
                                            If cellContent.Length = 0 Then
                                                ' Empty content. Delete text
                                                If ml.DropText(lStringID, lcol) Then
                                                    If fOrigianlLanguage Then
                                                        ss.Add(lStringID)
                                                    End If
                                                End If
                                            Else
                                                ' For a new ID, the texts of every unselected column
                                                ' whose language the project has are stored too, so
                                                ' the new entry is not left without them. These
                                                ' copies are stored as read, without unescaping. The
                                                ' ID is always queued for refresh.
                                                If ml.TranslationStore.GetStringID(lStringID) Is Nothing Then
                                                    Log("Adding new StringID {0} to project database", lStringID)
                                                    ml.TranslationStore.NewStringID(lStringID)
                                                    ' Copy all languages to imported text
                                                    For Each lst In mLangs
                                                        If Not lst.Selected Then
                                                            Dim l = ml.Languages.GetByIetfTag(lst.IetfTag)
                                                            If Not l Is Nothing Then
                                                                Dim otherContent = SimpleTextFromCellOnRow(r, lst.ExcelColumn)
                                                                ml.StoreText(lStringID, l, otherContent, ITranslation.enumTranslationStatus.tsExcelImport)
                                                            End If
                                                        End If
                                                    Next
                                                    ss.Add(lStringID)
                                                End If
                                                ' Check of escape sequences option is checked
                                                If bEscapeSequences Then
                                                    ' Unescaping applies only to the selected language's
                                                    ' cell, after the new-ID copy above.
                                                    cellContent = UnEscape(cellContent, enumProgrammingLanguage.clExcelExport, False)
                                                End If
                                                Dim status = ml.StoreText(lStringID, lcol, cellContent, ITranslation.enumTranslationStatus.tsExcelImport)
                                                ' Cancelled means the unlicensed limit was hit. Exit
                                                ' Sub leaves DoImport entirely, skipping the
                                                ' remaining rows, projects and grid refresh; the
                                                ' Finally block still restores the buttons.
                                                If status = ITranslationStore.AddTranslationStatus.Cancelled Then
                                                    ' When limit is reached, do not import any more 
                                                    spProgress.Text = String.Format(ml_string(800, "Limited to {0} strings in the unlicensed version"), 100)
                                                    Log("Aborting open office import. Limit reached in unlicensed version")
                                                    Exit Sub
                                                ElseIf status <> ITranslationStore.AddTranslationStatus.IdenticalText Then
                                                    ' Only maek dirty when there is an actual change. 
                                                    For Each fc As clsFormOrControl In stringID_FormOrControl.Item(lStringID)
                                                        ' Because ml.StoreText did not process this, we must do it here.
                                                        fc.SetDirtyLanguage(lcol.IetfTag)
                                                    Next
                                                    If fOrigianlLanguage Then
                                                        ss.Add(lStringID)
                                                    End If
                                                End If
                                            End If
                                            ' Advances once per language per row that has a
                                            ' numeric ID, matching how the maximum was computed.
                                            spProgress.Value += 1
                                        Next
                                    End If
                                Next
                            End If
                        Catch ex As Exception
                            ' Bulk-update mode is switched off before the error is reported.
                            ml.TranslationStore.BulkUpdate = False
                            Dim ef As New frmError
                            ef.ShowError(ex, "Unhandled error performing Open Document Import")
                        End Try

                        ' Update GUI
                        If ss.Count > 0 Then

                            ' Update the current screen 
                            CopyInfo.SourceSelect = enumCopySelect.ctSelectedLang
                            ' Sets the shared copy settings to selected-language mode with the
                            ' original language as source before the CopyToCurrent calls below.
                            CopyInfo.SourceLang = ml.OriginalLanguage

                            ' Form or controls
                            Dim lc = New List(Of clsLanguageGridRow)
                            ' The set removes duplicate component names, so each form or file is
                            ' refreshed once even when several of its IDs changed.
                            Dim so As New OrderedSet(Of String)
                            ' Collects the control tree's grid rows that carry any of the IDs in
                            ' ss.
                            GetEnabledNodesForProjectStringIDs(ml, tgvControlsGlobal.Nodes, ss, lc)
                            For Each lgr In lc
                                so.Add(lgr.ComponentName)
                            Next
                            For Each s In so
                                Dim cf As clsFormOrControl = ml.FormsAndControls.FindByInternalName(s)
                                If Not cf Is Nothing Then
                                    ' Web projects are refreshed through the HTML path rather than
                                    ' the controls path.
                                    If ml.WebProject Then
                                        controlToolWindow.CopyToCurrentForHTML(cf, False, ss)
                                    Else
                                        controlToolWindow.CopyToCurrentForControls(cf, False, ss)
                                    End If
                                End If
                            Next

                            ' Source

                            lc = New List(Of clsLanguageGridRow)
                            so = New OrderedSet(Of String)
                            GetEnabledNodesForProjectStringIDs(ml, tgvSourceGlobal.Nodes, ss, lc)
                            For Each lgr In lc
                                so.Add(lgr.ComponentName)
                            Next
                            For Each s In so
                                ' Source components are looked up among the project's files, not
                                ' its forms and controls.
                                Dim fs As clsFile = ml.FormsAndControls.Files.FindByInternalName(s)
                                If Not fs Is Nothing Then
                                    controlToolWindow.CopyToCurrentForSource(fs, ss)
                                End If
                            Next

                            ' Resources
                            lc = New List(Of clsLanguageGridRow)
                            so = New OrderedSet(Of String)
                            ' Same pattern as above, applied to the resources tree.
                            GetEnabledNodesForProjectStringIDs(ml, tgvResourcesGlobal.Nodes, ss, lc)
                            For Each lgr In lc
                                so.Add(lgr.ComponentName)
                            Next
                            For Each s In so
                                Dim cf As clsFormOrControl = ml.FormsAndControls.FindByInternalName(s)
                                If Not cf Is Nothing Then
                                    controlToolWindow.CopyToCurrentForResources(cf, ss)
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Dim ef As New frmError
            ef.ShowError(ex, "Unhandled error performing Open Document Import")

        Finally
            btCancel.Enabled = True
            btHelp.Enabled = True
            btImport.Enabled = False
            btOpenSpreadsheet.Enabled = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btImport.Click
        DoImport()
    End Sub


    Private Sub btHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btHelp.Click
        Try
            Help.ShowHelp(Me, AddInSettings.HelpFileName, HelpProvider1.GetHelpKeyword(Me))
        Catch ex As Exception
            Dim ef As New frmError
            ef.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Returns only the first text item of the cell's first paragraph. An out-of-range column, an
    ''' empty cell or non-paragraph content all return an empty string, never Nothing, so callers
    ''' can test Length directly. Text split across several text items returns only its first part.
    ''' </summary>
    Private Function SimpleTextFromCellOnRow(ByVal Ro As Row, ByVal Col As Integer) As String
        ' Find first paragraph and return the first text
        Dim strCellContent As String = ""

        ' Rows can have fewer cells than the header; this check keeps the index inside the row.
        If Col < Ro.CellCollection.Count Then

            Dim oContent As AODL.Document.Content.IContentCollection
            oContent = Ro.CellCollection(Col).Content

            If oContent.Count > 0 Then
                Dim aPara As AODL.Document.Content.Text.Paragraph = TryCast(oContent(0), AODL.Document.Content.Text.Paragraph)

                If Not aPara Is Nothing Then
                    If aPara.TextContent.Count > 0 Then
                        If Not aPara.TextContent(0).Text Is Nothing Then
                            strCellContent = aPara.TextContent(0).Text
                        End If
                    End If
                End If
            End If
        End If
        Return strCellContent

    End Function

#Region "GUI related"
    ''' <summary>
    ''' Points the help provider at the help file; the constructor sets the same namespace.
    ''' </summary>
    Private Sub frmOpenDocumentImport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Intialize help 
        HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
    End Sub

    ''' <summary>
    ''' Re-applies the localized captions whenever the runtime UI language changes.
    ''' </summary>
    Private Sub LanguageChangedHandler()
        ml_UpdateControls()
    End Sub

    ''' <summary>
    ''' Each caption is looked up by a numeric string ID, with the given English text used as the
    ''' fallback.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        Text = ml_string(973, "OpenDocument Import")
        btCancel.Text = ml_string(43, "Cancel")
        btHelp.Text = ml_string(44, "Help")
        btImport.Text = ml_string(109, "Import")
        btLangAll.Text = ml_string(123, "All")
        tt.SetToolTip(Me.btLangAll, ml_string(1666, "Select all languages"))
        btLangInvert.Text = ml_string(125, "Invert")
        tt.SetToolTip(Me.btLangInvert, ml_string(1664, "Toggle language selection"))
        btLangNone.Text = ml_string(124, "None")
        tt.SetToolTip(Me.btLangNone, ml_string(1665, "Deselect all languages"))
        btOpenSpreadsheet.Text = ml_string(974, "Open Spreadsheet file")
        cbEscapeSequences.Text = ml_string(1717, "Use escape sequences")
        tt.SetToolTip(Me.cbEscapeSequences, ml_string(1719, "Convert C-Syntax escape sequences"))
        tt.SetToolTip(Me.cbProjectDirectory, ml_string(3843, "Use project directory or recent directory."))
        cbUpdateStatusOfAll.Text = ml_string(1419, "Update status of all texts (even if not modified)")
        colIetfTag.HeaderText = ml_string(1236, "IETF Tag")
        colLanguage.HeaderText = ml_string(396, "Language")
        fnSpreadsheetFile.DialogTitle = ml_string(972, "OpenDocument Spreadsheet Export")
        fnSpreadsheetFile.Filter = ml_string(971, "OpenDocument spreadsheet files (*.ods)|*.ods|All files (*.*)|*.*")
        lblExcelFile.Text = ml_string(969, "Spreadsheet File")
        lblOpenSource.Text = ml_string(970, "This function uses the AODL Library from the ODF Toolkit under the GNU Lesser General Public License")
        lblSubtitle.Text = ml_string(975, "from the OpenOffice Spreadsheet format (.ods)")
        lblTables.Text = ml_string(976, "Tables")
        lblTitle.Text = ml_string(973, "OpenDocument Import")

    End Sub

    ''' <summary>
    ''' Subscribes to a shared LanguageChanged event. The Disposed handler removes the subscription,
    ''' so the event no longer holds a reference to a closed form.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ml_UpdateControls()
        HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf LanguageChangedHandler

    End Sub
    Private Sub frmOpenDocumentImport_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf LanguageChangedHandler
    End Sub

#End Region
    Private Sub dgvLanguages_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvLanguages.CellValueChanged
        CheckSelectedLanguages()
    End Sub
    ''' <summary>
    ''' Handling this event only to log keeps the grid from showing its default error dialog for bad
    ''' cell values.
    ''' </summary>
    Private Sub dgvLanguages_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles dgvLanguages.DataError
        Log("dgvLanguages_DataError")
    End Sub

    ''' <summary>
    ''' Recomputed after every selection change so Import is enabled only while at least one
    ''' language is selected; it stays disabled before a spreadsheet is opened.
    ''' </summary>
    Private Sub CheckSelectedLanguages()
        Dim bFound As Boolean = False
        If Not mLangs Is Nothing Then
            For Each l In mLangs
                If l.Selected Then
                    bFound = True
                    Exit For
                End If
            Next
        End If
        btImport.Enabled = bFound
    End Sub

    Private Sub btLangAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btLangAll.Click
        SelectDeselectAllLanguages(True)
    End Sub

    Private Sub btLangNone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btLangNone.Click
        SelectDeselectAllLanguages(False)
    End Sub

    Private Sub btLangInvert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btLangInvert.Click
        ' Nothing is listed until a spreadsheet has been opened.
        If mLangs Is Nothing Then Exit Sub
        Try


            For Each l In mLangs
                l.Selected = Not l.Selected
            Next
            ' The grid is bound to a plain List, which does not report changes, so the grid must
            ' be redrawn to show the new check states.
            dgvLanguages.Refresh()
            CheckSelectedLanguages()

        Catch ex As Exception
            Dim ef As New frmError
            ef.ShowError(ex, "Unhandled error")
        End Try
    End Sub
    Private Sub SelectDeselectAllLanguages(ByVal Value As Boolean)
        ' Same guard as Invert: there is nothing to change before a spreadsheet is opened.
        If mLangs Is Nothing Then Exit Sub
        Try


            For Each l In mLangs
                l.Selected = Value
            Next
            ' Redraws for the same reason as in Invert, then updates the Import button.
            dgvLanguages.Refresh()
            CheckSelectedLanguages()

        Catch ex As Exception
            Dim ef As New frmError
            ef.ShowError(ex, "Unhandled error")
        End Try
    End Sub


    ''' <summary>
    ''' Target project for a single-project import, also used for the suggested file name.
    ''' </summary>
    Private mMLProject As clsProject
    Private mIsLicensed As Boolean
    ''' <summary>
    ''' Set by DoImport when a language is added, and returned through ShowOpenDocumentImport's
    ''' LanguageAdded argument.
    ''' </summary>
    Private mLangAdded As Boolean
    Dim mOutputPane As OutputWindowPane
    Private InternalChange As Boolean = False
    ''' <summary>
    ''' Languages read from the LCID row, bound to dgvLanguages; each item remembers its sheet
    ''' column.
    ''' </summary>
    Dim mLangs As List(Of clsImportLangListItem)
    ''' <summary>
    ''' True when column 1's header is Project, meaning each row names its target project.
    ''' </summary>
    Dim mMultipleProject As Boolean
    ''' <summary>
    ''' The loaded spreadsheet, or Nothing when no file has been opened successfully.
    ''' </summary>
    Dim mDoc As AODL.Document.SpreadsheetDocuments.SpreadsheetDocument
    ''' <summary>
    ''' The table the import reads, set to the first table when a file is opened.
    ''' </summary>
    Dim mTable As Table
    ''' <summary>
    ''' Rebuilds the suggested path using the same rules as ShowOpenDocumentImport, but takes the
    ''' directory choice from the checkbox instead of the saved setting. The choice itself is not
    ''' persisted here.
    ''' </summary>
    Private Sub cbProjectDirectory_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbProjectDirectory.CheckedChanged
        Try
            If Not InternalChange Then


                Dim strSuggestedFileName As String
                If ActiveProjects.Count = 1 Then
                    If cbProjectDirectory.Checked Then
                        strSuggestedFileName = mMLProject.DataDirectory & "\" & mMLProject.ProjectName & ".ods"
                    Else
                        strSuggestedFileName = AddInSettings.ExcelRecentDirectory & "\" & mMLProject.ProjectName & ".ods"
                    End If
                Else
                    If cbProjectDirectory.Checked Then
                        strSuggestedFileName = System.IO.Path.GetDirectoryName(oDte.Solution.FileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(oDte.Solution.FileName) & ".ods"
                    Else
                        strSuggestedFileName = AddInSettings.ExcelRecentDirectory & "\" & System.IO.Path.GetFileNameWithoutExtension(oDte.Solution.FileName) & ".ods"
                    End If
                End If
                fnSpreadsheetFile.FileName = strSuggestedFileName

            End If
        Catch ex As Exception
            Dim ef As New frmError
            ef.ShowError(ex, "Unhandled error")
        End Try
    End Sub
End Class
