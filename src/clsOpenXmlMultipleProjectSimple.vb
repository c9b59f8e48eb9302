' Reads and writes one worksheet that holds the texts of several projects: column A carries the
' string ID, column B the project name, each column from C a culture-name header, and an optional
' "Comment" column. CheckWorksheetFormat validates the header row and the ID column, and
' GetLanguagesFromWorksheet turns those headers into import items that remember their column.
' ImportFromWorksheet groups the rows by project name, matches each group to an active project and
' stores the texts of the selected languages. ExportToOpenWorkbook clears a sheet and writes the
' same layout for all active projects, and ExportToWorksheet wraps it in opening and saving a
' file. The workbook-level members report no support and do nothing.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Wintellect.PowerCollections

Friend Class clsOpenXmlMultipleProjectSimple
    Implements ifSpreadsheet

    ''' <summary>
    ''' The only field; every method reads and writes cells through these helpers, so the class
    ''' keeps no other state between calls.
    ''' </summary>
    Private mUtil As New clsOpenXmlUtil

    Public Event ProgressText As ifSpreadsheet.ProgressTextEventHandler Implements ifSpreadsheet.ProgressText
    Public Event ProgressInit As ifSpreadsheet.ProgressInitEventHandler Implements ifSpreadsheet.ProgressInit
    Public Event ProgressValue As ifSpreadsheet.ProgressValueEventHandler Implements ifSpreadsheet.ProgressValue

    ''' <summary>
    ''' Reports one sheet per file; the several projects live in the rows of that sheet, which
    ''' MultipleProject below returns True for.
    ''' </summary>
    Public ReadOnly Property MultipleWorksheet As Boolean Implements ifSpreadsheet.MultipleWorksheet
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property MultipleProject As Boolean Implements ifSpreadsheet.MultipleProject
        Get
            Return True
        End Get
    End Property


    Public ReadOnly Property Name() As String Implements ifSpreadsheet.Name
        Get
            Return ml_string(2184, "Multiple Project")
        End Get
    End Property

    ''' <summary>
    ''' Accepts the sheet only when A1 reads "ID" and B1 reads "Project" (case-insensitive), every
    ''' later header is "Comment" or a name GetCultureInfo accepts, and column A from row 2 is blank
    ''' or an integer. For example, a header row "ID, Name" fails at B1, and an ID cell "12a" fails
    ''' the last loop.
    ''' </summary>
    Public Function CheckWorksheetFormat(ExlBookPart As WorkbookPart,
                                         ExlSheetPart As WorksheetPart) As Boolean _
        Implements ifSpreadsheet.CheckWorksheetFormat

        Dim ColumnCount As Integer
        Dim RowCount As Integer

        Dim ExlSheet = ExlSheetPart?.Worksheet
        Dim sheetData As SheetData = ExlSheet?.GetFirstChild(Of SheetData)()

        ' ColumnCount and RowCount come back ByRef and bound both loops below.
        mUtil.CalculateDataTableSize(ExlSheet, ColumnCount, RowCount)

        ' The header is the Row element whose RowIndex is 1, not simply the first Row in
        ' SheetData, so a sheet without a row 1 is rejected at once.
        Dim ExcelRow = sheetData?.Elements(Of Row).
                                  FirstOrDefault(Function(x) x.RowIndex.Value = 1)

        If ExcelRow Is Nothing Then Return False

        Dim Value = mUtil.GetStringFromCell("A1", ExlBookPart, ExcelRow)
        If String.Compare(Value, "ID", True) <> 0 Then Return False

        Value = mUtil.GetStringFromCell("B1", ExlBookPart, ExcelRow)
        If String.Compare(Value, "Project", True) <> 0 Then Return False

        ' A header that GetCultureInfo rejects throws; the Catch turns that into Nothing and the
        ' whole sheet is rejected.
        For iColumn = 3 To ColumnCount
            Value = mUtil.GetStringFromCell(iColumn, 1, ExlBookPart, ExcelRow)
            If String.Compare(Value, "Comment", True) = 0 Then Continue For

            Dim ci As System.Globalization.CultureInfo
            Try
                ci = System.Globalization.CultureInfo.GetCultureInfo(Value)
            Catch ex As Exception
                ci = Nothing
            End Try
            If ci Is Nothing Then
                Return False
            End If
        Next iColumn

        ' Blank ID cells pass, so rows without an ID do not fail the format check;
        ' ImportFromWorksheet later reads such rows as string ID 0.
        For i = 2 To RowCount
            Value = mUtil.GetStringFromCell(1, i, ExlBookPart, ExlSheetPart)
            Dim intValue As Integer
            If Not String.IsNullOrEmpty(Value) Then
                If Not Integer.TryParse(Value, intValue) Then Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Builds one item per non-empty header from column 3, skipping "Comment" and any name the
    ''' CultureInfo constructor rejects, which the empty Catch drops silently. Each item records its
    ''' column, for ImportFromWorksheet to read the cells from, and whether the tag exists among
    ''' ActiveLanguages rather than in MLProject.
    ''' </summary>
    Public Function GetLanguagesFromWorksheet(MLProject As clsProject,
                                              ExlBookPart As WorkbookPart,
                                              ExlSheetPart As WorksheetPart) As List(Of clsImportLangListItem) _
        Implements ifSpreadsheet.GetLanguagesFromWorksheet

        Dim ExlSheet = ExlSheetPart?.Worksheet

        Dim LanguageList = New List(Of clsImportLangListItem)

        Dim ColumnCount As Integer
        Dim RowCount As Integer
        mUtil.CalculateDataTableSize(ExlSheet, ColumnCount, RowCount)

        ' Find the languages in the columns
        For iColumn As Integer = 3 To ColumnCount
            Dim IetfTag As String = mUtil.GetStringFromCell(iColumn, 1,
                                                            ExlBookPart, ExlSheetPart)
            If Not HasContent(IetfTag) Then Continue For
            If String.Compare(IetfTag, "Comment", True) = 0 Then Continue For

            Dim bLangExists As Boolean = ActiveLanguages.ExistsByIetfTag(IetfTag)
            Try
                Dim ci As New System.Globalization.CultureInfo(IetfTag)
                Dim newImportLangListItem = New clsImportLangListItem(ci, bLangExists, iColumn)
                ' ImportFromWorksheet reads only Selected items, so the project's original
                ' language is left out unless Selected is set again.
                If MLProject.IsOriginalLanguage(ci) Then
                    newImportLangListItem.Selected = False
                End If
                LanguageList.Add(newImportLangListItem)
            Catch ex As Exception
            End Try
        Next

        Return LanguageList
    End Function

    ''' <summary>
    ''' NotUsedProjectParam is ignored; the target projects come from column B of each row.
    ''' OrigIDsForProject gets, keyed by the sheet's project name, every string ID that was created,
    ''' or whose original-language text was dropped or changed.
    ''' </summary>
    Public Sub ImportFromWorksheet(NotUsedProjectParam As clsProject,
                                   ExlBookPart As WorkbookPart,
                                   ExlSheetPart As WorksheetPart,
                                   UpdateStatusOfAllTexts As Boolean,
                                   UseEscapeSequences As Boolean,
                                   LanguageList As List(Of clsImportLangListItem),
                                   ByRef LangAdded As Boolean,
                                   ByRef OrigIDsForProject As OrderedMultiDictionary(Of String, Integer)) _
        Implements ifSpreadsheet.ImportFromWorksheet

        Log("Multiple project simple excel import started")

        Dim ExlSheet = ExlSheetPart?.Worksheet

        ' Reset first so the caller sees True only if a language was added to some project during
        ' this call.
        LangAdded = False

        AddInSettings.ImportSetStatusOfAllTexts = UpdateStatusOfAllTexts
        AddInSettings.SaveToRegistry()

        Dim ColumnCount As Integer
        Dim RowCount As Integer
        mUtil.CalculateDataTableSize(ExlSheet, ColumnCount, RowCount)

        ' Collects the row numbers of each project name. For example, rows 2 to 4 with B =
        ' "Alpha", "Beta", "Alpha" give Alpha → {2, 4} and Beta → {3}; row numbers are distinct,
        ' so disallowing duplicate values drops nothing.
        Dim ProjectsAndRows = New OrderedMultiDictionary(Of String, Integer)(False)

        For iRow = 2 To RowCount
            Dim ProjectName As String
            ProjectName = mUtil.GetStringFromCell(2, iRow, ExlBookPart, ExlSheetPart)
            ProjectsAndRows.Add(ProjectName, iRow)
        Next

        For Each kvp In ProjectsAndRows
            Dim ProjectNameUpper = kvp.Key.ToUpper
            ' Names match case-insensitively by comparing their upper-case forms, so "alpha" in
            ' the sheet finds project "Alpha".
            Dim MLProj = ActiveProjects.Find(Function(mlp) mlp.ProjectName.ToUpper = ProjectNameUpper)

            ' Rows of an unknown project name are skipped after a log entry and a message; the
            ' other projects still import.
            If MLProj Is Nothing Then
                Log("Not importing project {0}", kvp.Key)
                clsMessage.ShowMessage(String.Format(ml_string(2185, "Not importing project {0}"), kvp.Key), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                Continue For
            End If

            Log("Importing project {0}", kvp.Key)

            Try
                ' BulkUpdate stays on for this project's whole import; the Finally turns it off
                ' again even when the licence limit returns early below.
                MLProj.TranslationStore.BulkUpdate = True

                Dim LangsToImport = New List(Of MyCultureInfo)
                ' A selected language the project lacks is added only when at least one of this
                ' project's rows has text in its column, so a column that is empty for all of
                ' Beta's rows adds nothing to Beta.
                For Each ImportLanguage In LanguageList.Where(Function(x) x.Selected)
                    Dim mlLang = MLProj.Languages.GetByIetfTag(ImportLanguage.IetfTag)

                    If mlLang Is Nothing Then
                        Dim HasImportText As Boolean = False
                        For Each RowIndex In kvp.Value
                            If HasContent(mUtil.GetStringFromCell(ImportLanguage.ExcelColumn, RowIndex, ExlBookPart, ExlSheetPart)) Then
                                HasImportText = True
                                Exit For
                            End If
                        Next RowIndex

                        If HasImportText Then
                            Dim ci As System.Globalization.CultureInfo
                            Try
                                ci = New System.Globalization.CultureInfo(ImportLanguage.IetfTag)
                            Catch ex As Exception
                                Log("Failed to create CultureInfo object for {0}", ImportLanguage.IetfTag)
                                ' Skips this language only; the loop moves on to the next selected
                                ' language.
                                Continue For
                            End Try

                            Log("Adding language {0} to project {1}", ImportLanguage.IetfTag, kvp.Key)
                            mlLang = New MyCultureInfo(ci)
                            MLProj.Languages.AddToPdb(mlLang, MLProj.TranslationStore)
                            LangAdded = True
                        End If
                    End If

                    If mlLang IsNot Nothing Then
                        ' The column goes onto the project's own language object, and the row loop
                        ' below reads each text through it.
                        mlLang.ExcelColumn = ImportLanguage.ExcelColumn
                        LangsToImport.Add(mlLang)
                    End If
                Next

                Log("{0} lines and {1} languages to import", kvp.Value.Count, LangsToImport.Count)

                If LangsToImport.Count > 0 Then
                    Dim RowsProcessed = 0
                    RaiseEvent ProgressText(kvp.Key)
                    RaiseEvent ProgressInit(0, kvp.Value.Count)

                    ' Maps each string ID to the forms and controls of the enabled grid rows that
                    ' use it, leaving out StringId -1, so a changed text can mark them dirty for
                    ' its language; disallowing duplicates keeps one entry per control and ID.
                    Dim FormsAndControlsForStringID = New OrderedMultiDictionary(Of Integer, clsFormOrControl)(False)
                    Dim NodesForProject As List(Of clsLanguageGridRow)
                    NodesForProject = GetEnabledNodesForProjectAllGrids(MLProj)

                    For Each LGR In NodesForProject
                        If LGR.StringId <> -1 Then
                            Dim FoC As clsFormOrControl = MLProj.FormsAndControls.FindByInternalName(LGR.ComponentName)
                            If FoC IsNot Nothing Then
                                FormsAndControlsForStringID.Add(LGR.StringId, FoC)
                            End If
                        End If
                    Next LGR

                    For Each RowIndex In kvp.Value

                        Dim iStringID As Integer
                        ' The result of TryParse is ignored: a blank or non-numeric ID cell leaves
                        ' iStringID at 0, so the row is stored under ID 0.
                        Integer.TryParse(mUtil.GetStringFromCell(1, RowIndex, ExlBookPart, ExlSheetPart), iStringID)

                        For Each LanguageToImport In LangsToImport
                            Dim bIsOrigLang As Boolean = MLProj.IsOriginalLanguage(LanguageToImport)
                            Dim Text As String = mUtil.GetStringFromCell(LanguageToImport.ExcelColumn, RowIndex, ExlBookPart, ExlSheetPart)

                            If HasContent(Text) Then
                                Log("StringID {0}: {1}", iStringID, Text)
                            Else
                                Log("StringID {0}: <empty>", iStringID)
                            End If

                            ' An empty cell removes the text for this language; only a drop
                            ' DropText reports in the original language records the ID for the
                            ' project.
                            If IsNullOrEmpty(Text) Then
                                If MLProj.DropText(iStringID, LanguageToImport) Then
                                    If bIsOrigLang Then
                                        OrigIDsForProject.Add(kvp.Key, iStringID)
                                    End If
                                End If
                                Continue For
                            End If

                            ' An ID the store lacks is created first, then the non-selected
                            ' columns the project already has as languages are stored too, so the
                            ' new ID gets those texts, and the ID is recorded for the project.
                            If MLProj.TranslationStore.GetStringID(iStringID) Is Nothing Then
                                Log("Adding new StringID {0} to project database", iStringID)
                                MLProj.TranslationStore.NewStringID(iStringID)
                                For Each IL In LanguageList
                                    If IL.Selected Then Continue For
                                    Dim mlLang = MLProj.Languages.GetByIetfTag(IL.IetfTag)
                                    If mlLang Is Nothing Then Continue For
                                    Dim RowOffset = IL.ExcelColumn
                                    Dim TextForIdAndLang = mUtil.GetStringFromCell(RowOffset, RowIndex, ExlBookPart, ExlSheetPart)
                                    MLProj.StoreText(iStringID, mlLang, TextForIdAndLang, ITranslation.enumTranslationStatus.tsExcelImport)
                                Next
                                OrigIDsForProject.Add(kvp.Key, iStringID)
                            End If

                            ' Unescaping applies to the selected language's text only, after the
                            ' empty check, so an escaped but non-empty cell is never dropped.
                            If UseEscapeSequences Then
                                Text = UnEscape(Text, enumProgrammingLanguage.clExcelExport, False)
                            End If

                            ' Cancelled stops the whole import, including later projects, with no
                            ' "Import complete" text; IdenticalText changes nothing, and any other
                            ' status marks the controls of this ID dirty for the language.
                            Dim Status As ITranslationStore.AddTranslationStatus = MLProj.StoreText(iStringID, LanguageToImport, Text, ITranslation.enumTranslationStatus.tsExcelImport)
                            If Status = ITranslationStore.AddTranslationStatus.Cancelled Then
                                RaiseEvent ProgressText(String.Format(ml_string(800, "Limited to {0} strings in the unlicensed version"), 100))
                                Log("Aborting excel import. Limit reached in unlicensed version")
                                Return
                            ElseIf Status <> ITranslationStore.AddTranslationStatus.IdenticalText Then
                                For Each FoC In FormsAndControlsForStringID(iStringID)
                                    FoC.SetDirtyLanguage(LanguageToImport.IetfTag)
                                Next

                                If bIsOrigLang Then
                                    OrigIDsForProject.Add(kvp.Key, iStringID)
                                End If
                            End If

                        Next LanguageToImport
                        ' Counts spreadsheet rows, not texts, matching the range of 0 to the
                        ' project's row count given to ProgressInit.
                        RowsProcessed += 1
                        RaiseEvent ProgressValue(RowsProcessed)
                    Next RowIndex
                End If
            Finally
                MLProj.TranslationStore.BulkUpdate = False
            End Try
        Next

        RaiseEvent ProgressText(ml_string(337, "Import complete"))
    End Sub

    ''' <summary>
    ''' Writes this format into the sheet WorksheetName of DestinationFile, a new workbook when the
    ''' file does not exist; an existing sheet of that name is overwritten.
    ''' </summary>
    Public Function ExportToWorksheet(MLProject As clsProject, DestinationFile As String, WorksheetName As String, UseResourceFallback As Boolean, OnlySelectedStatus As Boolean, UseBackgroundColour As Boolean, UseEscapeSequences As Boolean, ExportNonSelectedTexts As Boolean) As Boolean Implements ifSpreadsheet.ExportToWorksheet
        Log("Excel multiple project simple format export started (OpenXML)")
        ' Doc is closed in the Finally even when the export throws; True is returned only when
        ' nothing threw.
        Dim Doc As SpreadsheetDocument = Nothing
        Try
            Dim SheetPart As WorksheetPart = mUtil.OpenWorksheetForExport(DestinationFile, WorksheetName, Doc)
            mUtil.CreateStyleSheet(Doc.WorkbookPart)
            ExportToOpenWorkbook(MLProject, SheetPart, UseResourceFallback, OnlySelectedStatus, UseBackgroundColour, UseEscapeSequences)
            SheetPart.Worksheet.Save()
            Doc.WorkbookPart.Workbook.Save()
        Finally
            If Doc IsNot Nothing Then Doc.Close()
        End Try
        Return True
    End Function


    ''' <summary>
    ''' NotUsedProjectParam is ignored: every project in ActiveProjects is written, one after
    ''' another, using the selected languages of ActiveLanguages as columns.
    ''' </summary>
    Public Sub ExportToOpenWorkbook(
        NotUsedProjectParam As clsProject,
        ExlSheet As WorksheetPart,
        UseResourceFallback As Boolean,
        OnlySelectedStatus As Boolean,
        UseBackgroundColour As Boolean,
        UseEscapeSequences As Boolean) _
        Implements ifSpreadsheet.ExportToOpenWorkbook

        Log("Excel multiple project simple format export started (OpenXML)")

        Dim CommentColumn As Integer
        Dim iColumn As Integer
        Dim iRow As Integer

        Dim IDSs As List(Of Integer)
        Dim UntranslatedIds As List(Of Integer)

        Dim sheetRoot = ExlSheet.Worksheet
        Dim ColumnDefinition = CType(Nothing, Columns)
        ' Existing rows and column widths are removed first, so rewriting an existing sheet leaves
        ' no cells or widths from an earlier export.
        sheetRoot.GetFirstChild(Of SheetData)().RemoveAllChildren()
        ColumnDefinition = sheetRoot.GetFirstChild(Of Columns)
        If ColumnDefinition Is Nothing Then
            ColumnDefinition = New Columns
            sheetRoot.InsertAt(ColumnDefinition, 0)
        End If
        ColumnDefinition.RemoveAllChildren()

        mUtil.InsertHeaderCellInWorksheet(1, sheetRoot, "ID")
        mUtil.InsertHeaderCellInWorksheet(2, sheetRoot, "Project")

        ColumnDefinition.Append(New Column With {
                                .Min = 1UI,
                                .Max = 1UI,
                                .Width = 10,
                                .CustomWidth = True
                                })

        ColumnDefinition.Append(New Column With {
                                .Min = 2UI,
                                .Max = 2UI,
                                .Width = 30,
                                .CustomWidth = True
                                })


        iColumn = 3
        ' Language columns start at 3 in the order of ActiveLanguages, and each language's
        ' ExcelColumn is set here so the row loop below writes into the same column. With two
        ' selected languages they take columns 3 and 4, the width range is 3 to 4 and the Comment
        ' column becomes 5.
        For Each Lang In ActiveLanguages.Where(Function(x) x.Selected)
            Log("Language {0},{1},{2} Excel Column {3}", Lang.VisibleName, Lang.CultureInfo.LCID, Lang.IetfTag, iColumn)

            Lang.ExcelColumn = iColumn
            mUtil.InsertHeaderCellInWorksheet(iColumn, sheetRoot, Lang.IetfTag)
            iColumn += 1
        Next
        ColumnDefinition.Append(New Column With {
                                .Min = 3UI,
                                .Max = CUInt(iColumn - 1),
                                .Width = 25,
                                .CustomWidth = True
                                })

        ' The Comment column follows directly after the last language column.
        CommentColumn = iColumn
        ' The header stays "Comment" in every UI language: CheckWorksheetFormat and
        ' GetLanguagesFromWorksheet take only that word, or a culture name, as a header.
        mUtil.InsertHeaderCellInWorksheet(CommentColumn, sheetRoot, "Comment")

        ColumnDefinition.Append(New Column With {
                                .Min = CUInt(CommentColumn),
                                .Max = CUInt(CommentColumn),
                                .Width = 50,
                                .CustomWidth = True
                                })

        ' Rows run on across projects: a project with three IDs fills rows 2 to 4 and the next one
        ' starts at row 5.
        iRow = 2
        For Each MLProj In ActiveProjects
            Dim ProjectName As String = MLProj.ProjectName
            Dim OriginalIetfTag As String = MLProj.OriginalIetfTag
            IDSs = ListOfUsedIDs(MLProj)

            ' With OnlySelectedStatus, only IDs that ListOfUntranslatedIds picks for the languages
            ' both selected and filtered in the project are written; otherwise every used ID is.
            If OnlySelectedStatus Then
                Dim FilteredLanguages = New List(Of String)(
                    From Lang In MLProj.Languages Where Lang.Selected AndAlso Lang.Filtered Select Lang.IetfTag)

                UntranslatedIds = ListOfUntranslatedIds(MLProj.TranslationStore, IDSs, FilteredLanguages)
            Else
                UntranslatedIds = IDSs
            End If

            Dim RowsProcessed = 0
            RaiseEvent ProgressText(ProjectName)
            RaiseEvent ProgressInit(0, UntranslatedIds.Count)

            For Each ID In UntranslatedIds

                Dim SID As IStringID

                Dim iFormat As Integer

                mUtil.InsertNumericCellInWorksheet(1, iRow, sheetRoot, ID)
                mUtil.InsertTextCellInWorksheet(2, iRow, sheetRoot, ProjectName)

                ' With UseResourceFallback, a missing text is looked up in the language's fallback
                ' tag for this project when one exists, then in the original language; without a
                ' text the cell is not written at all.
                For Each Lang In ActiveLanguages.Where(Function(x) x.Selected)
                    iColumn = Lang.ExcelColumn
                    Dim Txt As ITranslation = MLProj.TranslationStore.TranslationForIDAndLang(ID, Lang.IetfTag)
                    If Txt Is Nothing AndAlso UseResourceFallback Then
                        Dim FallbackIetf = Lang.FallbackIetfTagInProject(MLProj)
                        If FallbackIetf.Length > 0 Then
                            Txt = MLProj.TranslationStore.TranslationForIDAndLang(ID, FallbackIetf)
                        End If
                    End If
                    If Txt Is Nothing AndAlso UseResourceFallback Then
                        Txt = MLProj.TranslationStore.TranslationForIDAndLang(ID, OriginalIetfTag)
                    End If

                    If Txt IsNot Nothing Then
                        Dim TxtText As String = Txt.Text
                        iFormat = mUtil.CellFormat_LanguageText
                        If UseEscapeSequences Then
                            TxtText = Escape(TxtText, enumProgrammingLanguage.clExcelExport, False)
                        End If

                        ' The status-based format replaces the plain language format, so the fill
                        ' reflects the status of the text actually written, which may be a
                        ' fallback's.
                        If UseBackgroundColour Then iFormat = mUtil.GetCellFormatForStatus(Txt.Status)
                        Log("Cell ({0},{1}) = {2}", iRow, iColumn, TxtText)

                        mUtil.InsertTextCellInWorksheetWithFormat(iColumn, iRow, sheetRoot, TxtText, iFormat)
                    End If
                Next Lang

                ' The comment cell is written only when the store knows the ID; otherwise the row
                ' has no comment cell.
                SID = MLProj.TranslationStore.GetStringID(ID)

                If SID IsNot Nothing Then
                    mUtil.InsertTextCellInWorksheetWithFormat(CommentColumn, iRow, sheetRoot, SID.Comment, mUtil.CellFormat_CommentText)
                End If

                RowsProcessed += 1
                RaiseEvent ProgressValue(RowsProcessed)
                iRow += 1
            Next
        Next MLProj

        RaiseEvent ProgressText(ml_string(1541, "Export complete"))
    End Sub

    ''' <summary>
    ''' This layout is never reported as a workbook format, so GetLanguagesFromWorkbook returning
    ''' Nothing and the empty ImportFromWorkbook below do no work.
    ''' </summary>
    Public Function CheckWorkbookFormat(Book As WorkbookPart,
                                        Sheet As WorksheetPart) As Boolean _
        Implements ifSpreadsheet.CheckWorkbookFormat

        Return False
    End Function

    Public Function GetLanguagesFromWorkbook(MLProject As clsProject,
                                             Book As WorkbookPart) As List(Of clsImportLangListItem) _
        Implements ifSpreadsheet.GetLanguagesFromWorkbook
        Return Nothing
    End Function

    Public Sub ImportFromWorkbook(MLProject As clsProject,
                                  Book As WorkbookPart,
                                  UpdateStatusOfAllTexts As Boolean,
                                  UseEscapeSequences As Boolean,
                                  LanguageList As List(Of clsImportLangListItem),
                                  ByRef LangAdded As Boolean,
                                  ByRef OrigIDsForProject As OrderedMultiDictionary(Of String, Integer)) _
        Implements ifSpreadsheet.ImportFromWorkbook

    End Sub


End Class
