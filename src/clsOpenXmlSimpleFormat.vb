' Reads and writes a single-worksheet layout: column 1 holds numeric string IDs, the rows above
' the first ID are header rows, and each later column holds one language. Row 1 carries display
' names, row 2 carries the language identifier, and data starts at row 3. CheckWorksheetFormat
' recognises the layout, GetLanguagesFromWorksheet turns the header rows into a language list, and
' ImportFromWorksheet imports the entries of that list that are marked Selected. The export
' methods write the same layout back, with a comment column after the languages. Every cell access
' goes through the shared mUtil helper.
Imports System.Globalization
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Wintellect.PowerCollections

Partial Friend Class clsOpenXmlSimpleFormat
    Implements ifSpreadsheet

    ''' <summary>
    ''' Chooses what the export writes into row 2 of each language column: the IETF tag when True,
    ''' otherwise the project's numeric language ID. Both forms are accepted again on import.
    ''' </summary>
    Private mExportIetfTag As Boolean = True
    ''' <summary>
    ''' The single helper used for sizing the sheet and for reading and writing cells and formats.
    ''' It can be replaced through Util, and all methods here then use the new instance.
    ''' </summary>
    Private mUtil As clsOpenXmlUtil = New clsOpenXmlUtil

    Friend Property ExportIetfTag As Boolean
        Get
            Return mExportIetfTag
        End Get
        Set(value As Boolean)
            mExportIetfTag = value
        End Set
    End Property

    Friend Property Util As clsOpenXmlUtil
        Get
            Return mUtil
        End Get
        Set(value As clsOpenXmlUtil)
            mUtil = value
        End Set
    End Property

    ''' <summary>
    ''' Classifies a header row by the kind of language identifier its first usable cell holds.
    ''' Within one row, every later cell is read as the same kind.
    ''' </summary>
    Private Enum enumLineType
        ltUnknown
        ltLocaleId
        ltIetfTag
    End Enum

    Public Event ProgressText(ByVal Text As String) Implements ifSpreadsheet.ProgressText
    Public Event ProgressInit(ByVal Value As Integer, ByVal Max As Integer) Implements ifSpreadsheet.ProgressInit
    Public Event ProgressValue(ByVal Value As Integer) Implements ifSpreadsheet.ProgressValue

    ''' <summary>
    ''' Each sheet is read on its own and holds only one project's data, so the multi-sheet and
    ''' multi-project modes are never offered for this format.
    ''' </summary>
    Public ReadOnly Property MultipleWorksheet As Boolean Implements ifSpreadsheet.MultipleWorksheet
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property MultipleProject As Boolean Implements ifSpreadsheet.MultipleProject
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property Name As String Implements ifSpreadsheet.Name
        Get
            ' Display name of the format, looked up in the localized string table with "Simple" as
            ' the default text.
            Return MLString.ml_string(1540, "Simple")
        End Get
    End Property

    ''' <summary>
    ''' Accepts the sheet only if column 1 has a run of integer IDs that continues to the last row,
    ''' and a header row above that run names at least one language.
    ''' </summary>
    Public Function CheckWorksheetFormat(ExlBookPart As WorkbookPart, ExlSheetPart As WorksheetPart) As Boolean _
        Implements ifSpreadsheet.CheckWorksheetFormat
        Dim Sheet As Worksheet = ExlSheetPart?.Worksheet
        Dim NumColumns, NumRows As Integer
        Call mUtil.CalculateDataTableSize(Sheet, NumColumns, NumRows)
        Dim InhibitIsNumeric As Boolean = True
        Dim tCell As String
        Dim CheckResult As Boolean = False
        Dim DataStartsAtLine As Integer = 0
        ' Finds the first row whose column-1 cell parses as an integer. After that row, any
        ' non-integer cell in column 1 (an empty one included) rejects the sheet.
        For RowIndex As Integer = 1 To NumRows
            tCell = mUtil.GetStringFromCell(1, RowIndex, ExlBookPart, ExlSheetPart)
            Dim StringIdInt As Integer
            Dim IsNumber As Boolean = Integer.TryParse(tCell, StringIdInt)
            If DataStartsAtLine = 0 Then
                If IsNumber Then
                    DataStartsAtLine = RowIndex
                End If
            Else
                If Not IsNumber Then
                    InhibitIsNumeric = False
                    Exit For
                End If
            End If
        Next
        If InhibitIsNumeric AndAlso DataStartsAtLine = 0 Then
            'no numeric string IDs found
            InhibitIsNumeric = False
        End If
        If InhibitIsNumeric Then
            ' Col here walks the header rows above the first ID, and the inner RowIndex walks the
            ' columns from 2 onward. For example, with IDs starting at row 3, rows 1 and 2 are
            ' checked.
            For Col As Integer = 1 To DataStartsAtLine - 1
                Dim LineType As enumLineType = enumLineType.ltUnknown
                Dim IgnoreLine As Boolean = False
                For RowIndex As Integer = 2 To NumColumns
                    tCell = mUtil.GetStringFromCell(RowIndex, Col, ExlBookPart, ExlSheetPart)
                    ' A "Project" cell, matched trimmed and case-insensitively, rejects the row:
                    ' projects are imported separately.
                    If String.Compare(tCell.Trim(), "Project", True) = 0 Then
                        IgnoreLine = True
                        Exit For
                    End If
                    If HasContent(tCell) Then
                        ' Only the first content cell that yields a language decides the row. Once
                        ' LineType is set, the remaining cells are skipped but are still checked
                        ' for "Project". If a content cell is neither an integer nor a known
                        ' culture name, the next one is tried.
                        Select Case LineType
                            Case enumLineType.ltUnknown
                                'OK
                            Case enumLineType.ltLocaleId
                                Continue For
                            Case enumLineType.ltIetfTag
                                Continue For
                            Case Else
                                Continue For
                        End Select

                        Dim LocaleId As Integer
                        ' An integer counts as a locale ID without checking that a culture exists
                        ' for it. A text cell must resolve through GetCultureInfo, which throws
                        ' for unknown names, and the exception is caught here.
                        If Integer.TryParse(tCell, LocaleId) Then
                            LineType = enumLineType.ltLocaleId
                        Else
                            Dim cInfo As CultureInfo
                            Try
                                cInfo = CultureInfo.GetCultureInfo(tCell)
                            Catch ex As Exception
                                cInfo = Nothing
                            End Try
                            If cInfo IsNot Nothing Then
                                LineType = enumLineType.ltIetfTag
                            End If
                        End If
                    End If
                Next
                ' A row containing "Project" cannot make the check succeed, even if one of its
                ' cells held a valid language before the "Project" cell.
                If IgnoreLine Then
                    Continue For
                End If
                If LineType = enumLineType.ltUnknown Then
                    'no language found
                Else
                    ' One language row is enough. For example, rows "English" and "en-US" above ID
                    ' 100 in row 3 succeed through the "en-US" row.
                    CheckResult = True
                    Exit For
                End If
            Next
        End If
        Return CheckResult
    End Function

    ''' <summary>
    ''' Builds the import language list from the header rows above the first ID. It returns Nothing
    ''' when no row yields a valid culture.
    ''' </summary>
    Public Function GetLanguagesFromWorksheet(MLProject As clsProject, ExlBookPart As WorkbookPart, _
                                              ExlSheetPart As WorksheetPart) _
        As List(Of clsImportLangListItem) Implements ifSpreadsheet.GetLanguagesFromWorksheet
        Dim Sheet As Worksheet = ExlSheetPart?.Worksheet
        Dim LanguageList As List(Of clsImportLangListItem) = Nothing
        Dim NumColumns, NumRows As Integer
        Call mUtil.CalculateDataTableSize(Sheet, NumColumns, NumRows)
        Dim tCell As String
        For RowIndex As Integer = 1 To NumRows
            Dim StringIdInt As Integer
            tCell = mUtil.GetStringFromCell(1, RowIndex, ExlBookPart, ExlSheetPart)
            ' The first numeric ID in column 1 ends the header area, so data rows are never read
            ' as language rows.
            If Integer.TryParse(tCell, StringIdInt) Then
                Exit For
            End If
            Dim LineType As enumLineType = enumLineType.ltUnknown
            For ColumnIndex As Integer = 2 To NumColumns
                Dim LocaleId As Integer = 0
                Dim cInfo As CultureInfo = Nothing
                tCell = mUtil.GetStringFromCell(ColumnIndex, RowIndex, ExlBookPart, ExlSheetPart)
                If String.IsNullOrWhiteSpace(tCell) Then
                    Continue For
                End If
                ' The first cell that produces a valid culture fixes the row's type and starts a
                ' fresh list, discarding any list built from an earlier row. Later cells are
                ' parsed by the same rule, and cells that fail are skipped silently.
                Select Case LineType
                    Case enumLineType.ltUnknown
                        ' A numeric cell must also construct a CultureInfo. An integer with no
                        ' matching culture leaves the row undecided, and the next cell is tried.
                        If Integer.TryParse(tCell, LocaleId) Then
                            Try
                                cInfo = New CultureInfo(LocaleId)
                                LanguageList = New List(Of clsImportLangListItem)
                                LineType = enumLineType.ltLocaleId
                            Catch ex As Exception
                                'Invalid locale id
                            End Try
                        Else
                            Try
                                cInfo = CultureInfo.GetCultureInfo(tCell)
                                LanguageList = New List(Of clsImportLangListItem)
                                LineType = enumLineType.ltIetfTag
                            Catch ex As Exception
                                'Invalid IETF Tag
                            End Try
                        End If
                    Case enumLineType.ltLocaleId
                        If Integer.TryParse(tCell, LocaleId) Then
                            Try
                                cInfo = New CultureInfo(LocaleId)
                            Catch ex As Exception
                                'Invalid locale id
                            End Try
                        End If
                    Case enumLineType.ltIetfTag
                        Try
                            cInfo = CultureInfo.GetCultureInfo(tCell)
                        Catch ex As Exception
                            'Invalid IETF Tag
                        End Try
                End Select
                If cInfo IsNot Nothing Then
                    Dim AlreadyInProject As Boolean = MLProject.Languages.ExistsByIetfTag(cInfo.Name)
                    ' Each item remembers its sheet column, which ImportFromWorksheet later reads
                    ' texts from. InProject tells the import whether to reuse the project language
                    ' or create a new one.
                    Dim li As clsImportLangListItem = New clsImportLangListItem(cInfo, AlreadyInProject, ColumnIndex)
                    ' The project's original language is listed but deselected by default, so its
                    ' texts are only overwritten if the user selects it on purpose.
                    If MLProject.IsOriginalLanguage(cInfo) Then
                        li.Selected = False
                    End If
                    LanguageList.Add(li)
                End If
            Next
            ' An IETF tag row ends the search, while a locale-ID row lets later header rows
            ' continue. As a result, an IETF row below a locale-ID row replaces the list built
            ' from it.
            If LineType = enumLineType.ltIetfTag Then
                Exit For
            End If
        Next
        Return LanguageList
    End Function

    ''' <summary>
    ''' Imports the selected columns of LanguageList, as built by GetLanguagesFromWorksheet, into
    ''' the project. Data rows run from 3 to the last row. OrigIDsForProject must be an existing
    ''' collection; it collects the IDs whose original-language text changed.
    ''' </summary>
    Public Sub ImportFromWorksheet(MLProject As clsProject, ExlBookPart As WorkbookPart, _
                                   ExlSheetPart As WorksheetPart, ByVal UpdateStatusOfAllTexts As Boolean, _
                                   ByVal UseEscapeSequences As Boolean, ByVal LanguageList As List(Of clsImportLangListItem), _
                                   ByRef LangAdded As Boolean, ByRef OrigIDsForProject As OrderedMultiDictionary(Of String, Integer)) _
        Implements ifSpreadsheet.ImportFromWorksheet
        Dim Sheet As Worksheet = ExlSheetPart?.Worksheet
        ' BulkUpdate stays on for the whole import and is reset in Finally, including after the
        ' early Return when the store cancels.
        Try
            LangAdded = False
            MLProject.TranslationStore.BulkUpdate = True
            AddInSettings.ImportSetStatusOfAllTexts = UpdateStatusOfAllTexts
            AddInSettings.SaveToRegistry()
            Dim NumColumns, NumRows As Integer
            Call mUtil.CalculateDataTableSize(Sheet, NumColumns, NumRows)
            Dim ImportLanguageCount As Integer = LanguageList.Where(Function(x) x.Selected).Count()
            Log("Importing from strings worksheet")
            Log("{0} languages to import", ImportLanguageCount)
            Log("Excel range contains {0} lines and {1} columns", NumRows, NumColumns)
            If ImportLanguageCount > 0 Then


                Dim OperationCount As Integer = 0
                RaiseEvent ProgressText(MLString.ml_string(333, "Importing"))
                ' One step per data row and language. For example, 2 selected languages and 12
                ' rows give 2 × (12 − 2) = 20 steps, which matches the per-row increments below.
                RaiseEvent ProgressInit(0, ImportLanguageCount * (NumRows - 2))

                ' Maps each string ID to the forms whose grid rows use it, so that a changed text
                ' can mark those forms dirty for the language. Rows with ID −1 and components not
                ' found in the project are left out.
                Dim OrigIdsForImportedForms As OrderedMultiDictionary(Of Integer, clsFormOrControl) = _
                    New OrderedMultiDictionary(Of Integer, clsFormOrControl)(False)
                Dim AllGridNodes As List(Of clsLanguageGridRow) = GetEnabledNodesForProjectAllGrids(MLProject)
                For Each LangRow As clsLanguageGridRow In AllGridNodes
                    If LangRow.StringId = -1 Then
                        Continue For
                    End If
                    Dim frm As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(LangRow.ComponentName)
                    If frm Is Nothing Then
                        Continue For
                    End If
                    OrigIdsForImportedForms.Add(LangRow.StringId, frm)
                Next


                For Each LangItem As clsImportLangListItem In LanguageList.Where(Function(x) x.Selected)
                    Dim ImportLanguage As MyCultureInfo = Nothing
                    ' A language not yet in the project is created from its IETF tag and added to
                    ' the project database first. LangAdded reports this to the caller.
                    If LangItem.InProject Then
                        ImportLanguage = MLProject.Languages.GetByIetfTag(LangItem.IetfTag)
                    Else
                        Dim Lang As CultureInfo = New CultureInfo(LangItem.IetfTag)
                        ImportLanguage = New MyCultureInfo(Lang)
                        MLProject.Languages.AddToPdb(ImportLanguage, MLProject.TranslationStore)
                        LangAdded = True
                    End If
                    Dim IsOriginalLanguage As Boolean = MLProject.IsOriginalLanguage(LangItem.IetfTag)
                    Dim ltColumn As Integer = LangItem.ExcelColumn
                    ' Row 1 of the column holds the display name, and it is shown as progress text
                    ' while this column is imported.
                    Dim ltText As String = mUtil.GetStringFromCell(ltColumn, 1, ExlBookPart, ExlSheetPart)
                    LogHorizontalLine()
                    Log("Importing texts from column {0}, Language {1}", ltColumn, ImportLanguage.IetfTag)
                    LogHorizontalLine()
                    RaiseEvent ProgressText(ltText)
                    For RowIndex As Integer = 3 To NumRows
                        Dim StringIdText As String = ""
                        Dim StringIdInt As Integer
                        StringIdText = mUtil.GetStringFromCell(1, RowIndex, ExlBookPart, ExlSheetPart)
                        Integer.TryParse(StringIdText, StringIdInt)
                        Dim Cell As String = mUtil.GetStringFromCell(ltColumn, RowIndex, ExlBookPart, ExlSheetPart)
                        Log("StringID {0}: {1}", StringIdInt, Cell)

                        ' An empty cell removes the existing translation. The ID is recorded only
                        ' when DropText reports a removal and the column is the original language.
                        If String.IsNullOrEmpty(Cell) Then
                            If MLProject.DropText(StringIdInt, ImportLanguage) Then
                                If IsOriginalLanguage Then
                                    OrigIDsForProject.Add(MLProject.ProjectName, StringIdInt)
                                End If
                            End If
                        Else
                            ' An ID new to the database is created first. Its texts for in-project
                            ' languages that are not being imported are then filled from their own
                            ' columns. Selected languages are not filled here because each one
                            ' gets its own pass.
                            If MLProject.TranslationStore.GetStringID(StringIdInt) Is Nothing Then
                                Log("Adding new StringID {0} to project database", StringIdInt)
                                MLProject.TranslationStore.NewStringID(StringIdInt)
                                For Each ieForOtherLang As clsImportLangListItem In LanguageList
                                    If ieForOtherLang.Selected OrElse Not ieForOtherLang.InProject Then
                                        'selected languages are imported separately, languages not in the project are skipped
                                    Else
                                        Dim LangOther As MyCultureInfo = MLProject.Languages.GetByIetfTag(ieForOtherLang.IetfTag)
                                        Dim ltColumnOther As Integer = ieForOtherLang.ExcelColumn
                                        Dim textOtherLanguage As String = _
                                            mUtil.GetStringFromCell(ltColumnOther, RowIndex, ExlBookPart, ExlSheetPart)
                                        ' These texts for other languages are stored as they are,
                                        ' without the unescaping applied to the imported column.
                                        MLProject.StoreText(StringIdInt, LangOther, textOtherLanguage, ITranslation.enumTranslationStatus.tsExcelImport)
                                    End If
                                Next
                                OrigIDsForProject.Add(MLProject.ProjectName, StringIdInt)
                            End If
                            If UseEscapeSequences Then
                                Cell = UnEscape(Cell, enumProgrammingLanguage.clExcelExport, False)
                            End If
                            Dim status As ITranslationStore.AddTranslationStatus = _
                                MLProject.StoreText(StringIdInt, ImportLanguage, Cell, ITranslation.enumTranslationStatus.tsExcelImport)
                            ' A cancelled store ends the whole import at once: later rows and
                            ' languages are skipped, and the completion message is not shown.
                            If status = ITranslationStore.AddTranslationStatus.Cancelled Then
                                RaiseEvent ProgressText(String.Format(MLString.ml_string(800, "Limited to {0} strings in the unlicensed version"), 100))
                                Log("Aborting excel import. Limit reached in unlicensed version")
                                Return
                            End If
                            ' Only a real change marks the forms dirty and records the ID, so
                            ' re-importing unchanged texts leaves forms untouched.
                            If status <> ITranslationStore.AddTranslationStatus.IdenticalText Then
                                For Each frm As clsFormOrControl In OrigIdsForImportedForms(StringIdInt)
                                    frm.SetDirtyLanguage(LangItem.IetfTag)
                                Next
                                If IsOriginalLanguage Then
                                    OrigIDsForProject.Add(MLProject.ProjectName, StringIdInt)
                                End If
                            End If
                        End If
                        ' Empty cells count as well, so the progress bar reaches exactly the
                        ' maximum set by ProgressInit.
                        OperationCount += 1
                        RaiseEvent ProgressValue(OperationCount)
                    Next
                Next
            End If
            RaiseEvent ProgressText(MLString.ml_string(337, "Import complete"))
        Finally
            MLProject.TranslationStore.BulkUpdate = False
        End Try
    End Sub
    ''' <summary>
    ''' Writes this format into the sheet WorksheetName of DestinationFile, a new workbook when the
    ''' file does not exist; an existing sheet of that name is overwritten.
    ''' </summary>
    Public Function ExportToWorksheet(MLProject As clsProject, DestinationFile As String, WorksheetName As String, UseResourceFallback As Boolean, OnlySelectedStatus As Boolean, UseBackgroundColour As Boolean, UseEscapeSequences As Boolean, ExportNonSelectedTexts As Boolean) As Boolean Implements ifSpreadsheet.ExportToWorksheet
        ' Opens or creates the workbook and sheet through the helper, and creates the style sheet
        ' before any cell is written, since the cell formats used by the export refer to it. The
        ' sheet and workbook are saved, and the document is closed in Finally even when writing
        ' fails.
        Log("Excel simple format export started (OpenXML)")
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
        ' Returns True whenever no exception occurs. A failure propagates to the caller after the
        ' document is closed.
        Return True
    End Function


    ''' <summary>
    ''' Clears the sheet and writes the full layout. String IDs go in column 1 from row 3, each
    ''' selected language gets one column from column 2, ordered by the store's column number, and
    ''' comments go in the next column.
    ''' </summary>
    Public Sub ExportToOpenWorkbook(ByVal MLProject As clsProject, ByVal ExlSheet As WorksheetPart, _
                                    ByVal UseResourceFallback As Boolean, ByVal OnlySelectedStatus As Boolean, _
                                    ByVal UseBackgroundColour As Boolean, ByVal UseEscapeSequences As Boolean) _
        Implements ifSpreadsheet.ExportToOpenWorkbook
        Log("Excel simple format export started (OpenXML)")
        Dim sheet As Worksheet = ExlSheet.Worksheet
        Dim SheetColumns As Columns = Nothing
        ' Existing rows and column definitions are removed first, so an overwritten sheet keeps
        ' nothing from an earlier export.
        Dim SheetDataElement As SheetData = sheet.GetFirstChild(Of SheetData)()
        SheetDataElement.RemoveAllChildren()
        SheetColumns = sheet.GetFirstChild(Of Columns)()
        ' Columns is inserted as the first child of the worksheet so that it sits ahead of
        ' SheetData.
        If SheetColumns Is Nothing Then
            SheetColumns = New Columns()
            sheet.InsertAt(SheetColumns, 0)
        End If
        SheetColumns.RemoveAllChildren()
        Dim TranslationsNeutral As Dictionary(Of Integer, ITranslation) = Nothing
        Dim TranslationsOriginalLanguage As Dictionary(Of Integer, ITranslation) = Nothing
        Dim TranslationsFallback As Dictionary(Of Integer, ITranslation) = Nothing
        Dim ColumnNumber As Integer
        Dim RowId As Integer
        Dim EI As Hashtable = New Hashtable()

        Log("Excel simple format export started (OpenXML Worksheet)")

        Dim IDs As List(Of Integer) = ListOfUsedIDs(MLProject)

        ' count the selected languages
        Dim NumLanguages As Integer = MLProject.Languages.Where(Function(x) x.Selected).Count()

        If NumLanguages > 0 Then
            Log(NumLanguages & " Languages")

            Dim IDStoExport As List(Of Integer)
            ' With OnlySelectedStatus, the rows are limited to the IDs that ListOfUntranslatedIds
            ' returns for the tags of languages that are both selected and filtered.
            If OnlySelectedStatus Then
                Dim filter As List(Of String) = _
                    MLProject.Languages.Where(Function(x) x.Selected AndAlso x.Filtered).Select(Function(x) x.IetfTag).ToList()
                IDStoExport = ListOfUntranslatedIds(MLProject.TranslationStore, IDs, filter)
            Else
                IDStoExport = IDs
            End If

            'write all string ids to first column
            Dim SelectedLanguages As IOrderedEnumerable(Of MyCultureInfo) = _
                MLProject.Languages.Where(Function(x) x.Selected).OrderBy(Function(x) MLProject.TranslationStore.GetLanguage(x.IetfTag).ColumnNumber)
            Log("Write string IDs to first column")
            EI.Clear()
            RowId = 3
            ' EI maps each ID to its fixed row, starting at 3, in list order. Later loops
            ' enumerate the Hashtable in its own order but place each cell by this lookup, so rows
            ' stay consistent. A repeated ID would make Add throw.
            For Each key As Integer In IDStoExport
                EI.Add(key, RowId)
                mUtil.InsertNumericCellInWorksheet(1, RowId, sheet, key)
                RowId += 1
            Next

            'Initialise the progress bar
            Log("Initialise the progress bar")
            ' The extra one covers the comment column. For example, 50 IDs and 3 languages give 50
            ' × 4 = 200 steps.
            Dim ProgressRangeValue As Integer = RowId - 3
            Dim OperationCount As Integer = 0
            RaiseEvent ProgressInit(0, ProgressRangeValue * (NumLanguages + 1))
            RaiseEvent ProgressText(MLString.ml_string(338, "Exporting"))
            ' The original language's texts are the last fallback, and they are loaded only once
            ' for all languages.
            If UseResourceFallback AndAlso MLProject.OriginalLanguageDefined Then
                Log("Read strings in original language for resource fallback: " & MLProject.OriginalCultureInfo.EnglishName)
                TranslationsFallback = MLProject.TranslationStore.TranslationsMapForLang(MLProject.OriginalIetfTag)
            Else
                TranslationsFallback = Nothing
            End If
            ColumnNumber = 2
            For Each ExportLanguage As MyCultureInfo In SelectedLanguages
                Dim ProjLanguageId As Integer = ExportLanguage.ProjLanguageId
                Dim LanguageName As String = ExportLanguage.VisibleName
                Dim IetfTag As String = ExportLanguage.IetfTag
                Dim CINeutral As CultureInfo = ExportLanguage.CultureInfo
                RaiseEvent ProgressText(LanguageName)
                Log("Start export: " & LanguageName)
                mUtil.InsertHeaderCellInWorksheet(ColumnNumber, sheet, LanguageName)
                Dim langCol As String = If(mExportIetfTag, IetfTag, ProjLanguageId.ToString())
                mUtil.InsertSubHeaderCellInWorksheet(ColumnNumber, sheet, langCol)
                TranslationsNeutral = MLProject.TranslationStore.TranslationsMapForLang(IetfTag)
                ' A parent fallback exists only for specific cultures whose parent is not the
                ' invariant culture. For example, de-AT would fall back to the texts of de, while
                ' de itself has none.
                If Not UseResourceFallback OrElse CINeutral.IsNeutralCulture OrElse CINeutral.Parent Is CultureInfo.InvariantCulture Then
                    TranslationsOriginalLanguage = Nothing
                Else
                    TranslationsOriginalLanguage = MLProject.TranslationStore.TranslationsMapForLang(CINeutral.Parent.Name)
                End If
                For Each key As Integer In EI.Keys
                    Dim cell As String = ""
                    Dim translatedCell As Boolean = False
                    Dim CellFormat As Integer = mUtil.CellFormat_LanguageText
                    RowId = CInt(EI(key))
                    ' The lookup order is the language's own text, then the parent culture's, then
                    ' the original language's. Status colouring applies only to the language's own
                    ' text; fallback texts keep the plain language format.
                    If TranslationsNeutral.ContainsKey(key) Then
                        cell = TranslationsNeutral(key).Text
                        translatedCell = True
                        Log("StringID: " & CStr(key) & " - " & cell)
                        If UseBackgroundColour Then
                            CellFormat = mUtil.GetCellFormatForStatus(TranslationsNeutral(key).Status)
                        End If
                    End If
                    If Not translatedCell AndAlso UseResourceFallback AndAlso TranslationsOriginalLanguage IsNot Nothing Then
                        If TranslationsOriginalLanguage.ContainsKey(key) Then
                            cell = TranslationsOriginalLanguage(key).Text
                            translatedCell = True
                            Log("StringID: " & CStr(key) & " - (Fallback to neutral) - " & cell)
                        End If
                    End If
                    If Not translatedCell AndAlso UseResourceFallback AndAlso TranslationsFallback IsNot Nothing Then
                        If TranslationsFallback.ContainsKey(key) Then
                            cell = TranslationsFallback(key).Text
                            Log("StringID: " & CStr(key) & " - (Fallback to original) - " & cell)
                        End If
                    End If
                    ' Empty cells are not escaped, but every row still gets a cell written, so a
                    ' missing translation produces an empty cell rather than a gap.
                    If cell.Length > 0 AndAlso UseEscapeSequences Then
                        cell = Escape(cell, enumProgrammingLanguage.clExcelExport, False)
                    End If
                    mUtil.InsertTextCellInWorksheetWithFormat(ColumnNumber, RowId, sheet, cell, CellFormat)
                    OperationCount += 1
                    RaiseEvent ProgressValue(OperationCount)
                Next
                ColumnNumber += 1
            Next
            ' After the loop, ColumnNumber points one past the last language. For example, 3
            ' languages span columns 2 to 4 at width 25, and column 5 becomes the comment column.
            SheetColumns.Append(New Column() With _
                      {.Min = 2UI, .Max = CUInt(ColumnNumber - 1), .Width = 25.0R, .CustomWidth = True})
            'write the comments
            RaiseEvent ProgressText(MLString.ml_string(1113, "Comments"))
            Log("Start export of comments")
            mUtil.InsertHeaderCellInWorksheet(ColumnNumber, sheet, MLString.ml_string(1103, "Comment"))
            mUtil.InsertSubHeaderCellInWorksheet(ColumnNumber, sheet, "")
            ' Only IDs that still exist in the store get a comment cell, but every ID advances the
            ' progress counter so the total matches ProgressInit.
            For Each key As Integer In EI.Keys
                Dim sid As IStringID = MLProject.TranslationStore.GetStringID(key)
                If sid IsNot Nothing Then
                    Dim comment As String = sid.Comment
                    RowId = CInt(EI(key))
                    mUtil.InsertTextCellInWorksheetWithFormat(ColumnNumber, RowId, sheet, comment, mUtil.CellFormat_CommentText)
                    If HasContent(comment) Then
                        Log("StringID {0} - Comment {1}", key, comment)
                    Else
                        Log("StringID {0} - No Comment", key)
                    End If
                End If
                OperationCount += 1
                RaiseEvent ProgressValue(OperationCount)
            Next
            ' The comment column gets its own wider width. With no selected language, nothing
            ' after the clearing is written, and the sheet is saved later by ExportToWorksheet.
            SheetColumns.Append(New Column() With {.Min = CUInt(ColumnNumber), .Max = CUInt(ColumnNumber), .Width = 50.0R, .CustomWidth = True})
            sheet.Save()
        End If
        RaiseEvent ProgressText(MLString.ml_string(1541, "Export complete"))
    End Sub

    Public Function CheckWorkbookFormat(ByVal Book As WorkbookPart, ByVal Sheet As WorksheetPart) As Boolean _
        Implements ifSpreadsheet.CheckWorkbookFormat
        ' Always False, so this format never claims a workbook as a whole, and the two workbook
        ' methods below are not reached through detection.
        Return False
    End Function

    Public Function GetLanguagesFromWorkbook(ByVal MLProject As clsProject, ByVal Book As WorkbookPart) As List(Of clsImportLangListItem) _
        Implements ifSpreadsheet.GetLanguagesFromWorkbook
        Return Nothing
    End Function

    Public Sub ImportFromWorkbook(ByVal MLProject As clsProject, ByVal Book As WorkbookPart, ByVal UpdateStatusOfAllTexts As Boolean, ByVal UseEscapeSequences As Boolean, ByVal LanguageList As List(Of clsImportLangListItem), ByRef LangAdded As Boolean, ByRef OrigIDsForProject As OrderedMultiDictionary(Of String, Integer)) _
        Implements ifSpreadsheet.ImportFromWorkbook
    End Sub

End Class
