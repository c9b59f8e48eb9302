' Imports and exports translations in a single-worksheet layout. Row 1 holds the headers, with one
' IETF language tag per column from column 5 onward. Each later row holds a location, a comment, a
' string ID, a multiple-usage flag and one text per language. Export builds a usage map (and, on
' request, a list of untranslated IDs) into fields, then writes the headers, which also assigns
' each selected language its column. It then appends rows for controls, source code and additional
' resources, sharing one running row counter. Import groups worksheet rows by string ID and stores
' each group's texts through ImportLine, cloning an ID when a repeated use carries different
' texts, then rewires those locations to the new IDs. The import-only fields are set at the start
' of ImportFromWorksheet and cleared in its Finally block, and progress is reported through three
' events.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports Microsoft.VisualBasic.FileIO
Imports Wintellect.PowerCollections

''' <summary>
''' Import/Export logic for the standard excel (single worksheet) format.
''' </summary>
''' <remarks></remarks>
Friend Class clsStandardExcel
    Implements ifSpreadsheet

    ' Delimiters for splitting component/property from the
    ' location column
    Private DelimCommaSpaceHashPlus As Char() = ", #\+".ToCharArray()

    ''' <summary>
    ''' Languages chosen for the current import, in LanguageList order, each with ExcelColumn set to
    ''' its worksheet column; ImportLine reads from these columns, and item 0 is the search key when
    ''' looking for identical texts elsewhere in the store.
    ''' </summary>
    Private mImportLangs As List(Of MyCultureInfo)

    ''' <summary>
    ''' For the current import, maps a string ID to every form or control whose enabled grid row
    ''' uses it; ImportLine marks those components dirty for a language when a stored text changes.
    ''' </summary>
    Private mStringIdComponentMap As OrderedMultiDictionary(Of Integer, clsFormOrControl)
    ''' <summary>
    ''' Filled by CreateUsageMap at the start of each export; a count of 1 writes "No" in the
    ''' multiple-usage column and any higher count writes "Yes".
    ''' </summary>
    Private mUsageMap As SortedDictionary(Of Integer, Integer)

    ''' <summary>
    ''' Set only when an export asks for selected-status texts; the section writers read it only in
    ''' that case, because the OrElse short-circuits when OnlySelectedStatus is False.
    ''' </summary>
    Private mUntranslatedIds As List(Of Integer)

    'List of the projects' original String IDs found in the input during translation
    Private mOrigIDsForProject As OrderedMultiDictionary(Of String, Integer)

    ' Column constants
    Private Enum enumWorksheetColumns As Integer
        ''' <summary>
        ''' Values are 1-based Excel column numbers and are passed straight to Sheet.Cells as the
        ''' column index.
        ''' </summary>
        wcLocation = 1
        wcComment = 2
        wcStringId = 3
        wcMultiple = 4
        ''' <summary>
        ''' Language columns start here and run one per selected language; the format check and the
        ''' language scan use the literal 5 for the same column.
        ''' </summary>
        wcFirstLanguage = 5
    End Enum


    ' Used for vb import only: tracks the line numbers and which IDs
    ' appear on those lines, for multiple use checking
    Private Class ExcelLineInfo
        ''' <summary>
        ''' Worksheet row of this occurrence, used to read its texts and location cell.
        ''' </summary>
        Public Row As Integer
        ''' <summary>
        ''' ID read from the ID column of this row.
        ''' </summary>
        Public OldId As Integer
        ''' <summary>
        ''' Starts equal to OldId and is replaced by a matched or cloned ID during import; any
        ''' difference from OldId makes the second import pass rewire this row's location.
        ''' </summary>
        Public NewId As Integer

        ''' <summary>
        ''' Setting NewId to OldId means rows that keep their ID are skipped by the rewiring pass.
        ''' </summary>
        Public Sub New(ByVal r As Integer, ByVal o As Integer)
            Row = r
            OldId = o
            NewId = o
        End Sub
    End Class

    ' Used for vb import only: tracks the line numbers of the
    ' places a given string ID is used, so that we can detect
    ' if they are used multiple times, in which case we need
    ' to handle messages differently.
    Private Class StringIdInfo

        ''' <summary>
        ''' Row of the first occurrence of this ID in the worksheet.
        ''' </summary>
        Public Row As Integer
        Public OldId As Integer
        ''' <summary>
        ''' True once a second row with the same ID has been seen.
        ''' </summary>
        Public Multiple As Boolean
        ''' <summary>
        ''' Stays Nothing for single-use IDs; after SetMultiple it holds every occurrence in
        ''' worksheet row order, including the first.
        ''' </summary>
        Public Lines As List(Of ExcelLineInfo)

        Public Sub New(ByVal r As Integer, ByVal o As Integer)
            Row = r
            OldId = o
            Multiple = False
            Lines = Nothing
        End Sub

        ''' <summary>
        ''' Copies the first occurrence into the new list so Lines covers all rows. For example,
        ''' with ID 42 in rows 3 and 7, row 3 creates the entry, and row 7 calls this (adding row 3)
        ''' before the caller adds row 7. Calling it again would discard the list, so the caller
        ''' checks Multiple first.
        ''' </summary>
        Public Sub SetMultiple()
            Multiple = True
            Lines = New List(Of ExcelLineInfo)
            Lines.Add(New ExcelLineInfo(Row, OldId))
        End Sub

    End Class


    ''' <summary>
    ''' Notification of progress through the import/export
    ''' We give newer clients access to the text of the string
    ''' being processed - they can then handle the display as they wish.
    ''' </summary>
    ''' <param name="NewText"></param>
    ''' <remarks></remarks>
    Public Event ProgressText(ByVal NewText As String) Implements ifSpreadsheet.ProgressText
    ''' <summary>
    ''' Initialise the progress bar - called once at the start
    ''' of the Import/Export. StepCount is the number of steps which
    ''' will be indicated.
    ''' </summary>
    ''' <param name="BaseValue"></param>
    ''' <param name="StepCount"></param>
    ''' <remarks></remarks>
    Public Event ProgressInit(ByVal BaseValue As Integer, ByVal StepCount As Integer) Implements ifSpreadsheet.ProgressInit
    ''' <summary>
    ''' Update the progress bar. NewValue will range between BaseValue
    ''' and BaseValue + StepCount, and will be incremented by 1 for
    ''' each line processed.
    ''' </summary>
    ''' <param name="NewValue"></param>
    ''' <remarks></remarks>
    Public Event ProgressValue(ByVal NewValue As Integer) Implements ifSpreadsheet.ProgressValue

    ''' <summary>
    ''' The standard format stores all translations in the one excel worksheet,
    ''' rather than having multiple worksheets for multiple projects.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MultipleWorksheet() As Boolean Implements ifSpreadsheet.MultipleWorksheet
        Get
            ' ImportFromWorksheet and CheckWorksheetFormat work on one sheet, so the
            ' workbook-level members below are not used for this format.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Every string is unique in the standard format, so multiple projects
    ''' can be written in the same worksheet.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MultipleProject() As Boolean Implements ifSpreadsheet.MultipleProject
        Get
            ' Reports False, so callers do not combine several projects in one worksheet of this
            ' format.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Identify this format for picking up the correct entry in the export dialog.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Name() As String Implements ifSpreadsheet.Name
        Get
            ' Localised display name looked up by MLString, with the English text as the default.
            Return MLString.ml_string(1542, "With location and multiple occurrences")
        End Get
    End Property

    ''' <summary>
    ''' To check if this is a standard Excel worksheet we check the cells of row 1
    ''' from column 5 up to the last non-empty column.
    ''' Each non-empty cell there must contain a culture name.
    ''' </summary>
    ''' <param name="Sheet"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckWorksheetFormat(ByVal Sheet As Object) As Boolean Implements ifSpreadsheet.CheckWorksheetFormat
        ' The check runs in two phases. Every non-blank header from column 5 must be a known
        ' culture name, with at least one present. Then every non-blank ID cell from row 2 down
        ' must parse as an integer. FormatOK starts False, so a sheet with no language header
        ' fails.
        Dim FormatOK As Boolean = False
        Dim LanguageCount As Integer = 0
        Dim LastCol As Integer = LastColumn(Sheet)
        Dim LastRw As Integer = LastRow(Sheet)

        ' Check for at least one language in row 1.
        ' Since we can have any language anywhere, we need to check
        ' all of them. Just look for eg "en" or "en-US". There is no
        ' legit reason for anyone to have that string in row 1 of any
        ' other format, whereas we can't guarantee what the langauge
        ' names will be, in respect to char sets, abbreviations e.g. Gr, USA etc

        For i As Integer = 5 To LastCol
            Dim LangString As String
            ' Text gives the cell's displayed string, which is empty for a blank cell, so Trim
            ' below never sees Nothing.
            LangString = Sheet.Cells(1, i).Text
            ' Blank header cells are skipped, so gaps between language columns do not fail the
            ' check.
            If LangString.Trim.Length > 0 Then
                Dim TestCulture As System.Globalization.CultureInfo
                Try
                    ' GetCultureInfo throws for names it does not recognise; the catch turns that
                    ' into Nothing, so a single unknown header fails the whole sheet.
                    TestCulture = System.Globalization.CultureInfo.GetCultureInfo(LangString)
                Catch ex As Exception
                    TestCulture = Nothing
                End Try
                ' The first unrecognised header ends the scan with FormatOK False, even if earlier
                ' columns were valid languages.
                If TestCulture Is Nothing Then
                    FormatOK = False
                    Exit For
                Else
                    FormatOK = True
                    LanguageCount += 1
                End If
            End If
        Next

        ' The ID check runs only if the headers passed. For example, "12" or a blank cell passes,
        ' while "12a" fails the sheet.
        If FormatOK Then
            For i As Integer = 2 To LastRw
                Dim cwf As String
                cwf = Sheet.Cells(i, 3).Text
                If cwf.Trim.Length > 0 Then
                    Dim notused As Integer
                    If Not Integer.TryParse(cwf, notused) Then
                        FormatOK = False
                        Exit For
                    End If
                End If
            Next
        End If

        ' True only when at least one header was a culture name and no ID cell held non-integer
        ' text.
        Return FormatOK
    End Function

    ''' <summary>
    ''' Get a list of available languages
    ''' </summary>
    ''' <param name="MLProject"></param>
    ''' <param name="Sheet"></param>
    ''' <remarks></remarks>
    Public Function GetLanguagesFromWorksheet(ByVal MLProject As clsProject, ByVal Sheet As Object) As System.Collections.Generic.List(Of clsImportLangListItem) Implements ifSpreadsheet.GetLanguagesFromWorksheet
        ' One list item per header cell that maps to a culture; the item records the column so a
        ' later import reads the right column even when there are gaps.
        Dim RetVal As New List(Of clsImportLangListItem)

        For i As Integer = 5 To LastColumn(Sheet)
            Dim LangString As String
            LangString = Sheet.Cells(1, i).Text
            ' Unlike the format check, this tests Length without Trim; any header that fails to
            ' become a culture is dropped by the catch below.
            If LangString.Length > 0 Then
                ' Marks whether the project already has this language, which decides during import
                ' whether the language must be added to the project database first.
                Dim InProject As Boolean = MLProject.Languages.ExistsByIetfTag(LangString)
                Try
                    ' The CultureInfo constructor throws for unknown names; the catch drops that
                    ' column silently.
                    Dim CI As New System.Globalization.CultureInfo(LangString)
                    Dim liNew As New clsImportLangListItem(CI, InProject, i)

                    'Fix the Deselection of "original" language
                    If MLProject.IsOriginalLanguage(CI) Then
                        ' The project's original language starts deselected, and
                        ' ImportFromWorksheet imports only selected items, so that column is
                        ' skipped unless the user selects it again.
                        liNew.Selected = False
                    End If
                    RetVal.Add(liNew)
                Catch ex As Exception
                    ' throw away anything there is no accurate culture mapping for.
                End Try
            End If
        Next
        ' The list is in column order and may be empty when no header maps to a culture.
        Return RetVal
    End Function

    ''' <summary>
    ''' Multiple projects may exist in one worksheet
    ''' We return a dictionary of OldID-to-NewID mappings from any one worksheet.
    ''' </summary>
    ''' <param name="MLProject"></param>
    ''' <param name="Sheet"></param>
    ''' <param name="UpdateStatusOfAllTexts"></param>
    ''' <param name="UseEscapeSequences"></param>
    ''' <param name="LanguageList">List of languages to import from</param>
    ''' <param name="OrigIDsForProject">List of original String IDs for each new project to translate</param>
    ''' <remarks></remarks>
    Public Sub ImportFromWorksheet(ByVal MLProject As clsProject, _
            ByVal Sheet As Object, _
            ByVal UpdateStatusOfAllTexts As Boolean, _
            ByVal UseEscapeSequences As Boolean, _
            ByVal LanguageList As System.Collections.Generic.List(Of clsImportLangListItem), _
            ByRef LangAdded As Boolean, _
            ByRef OrigIDsForProject As OrderedMultiDictionary(Of String, Integer)) Implements ifSpreadsheet.ImportFromWorksheet

        ' Import runs in four steps: resolve the selected languages, group worksheet rows by
        ' string ID, map IDs to components, then store texts per ID. A final pass rewires
        ' locations whose ID changed.
        Try
            Log("Excel single worksheet import started")

            ' Keyed by string ID, so the storing loop handles IDs in ascending numeric order,
            ' whatever their row order.
            Dim entries As New SortedList(Of Integer, StringIdInfo)

            Dim Row As Integer

            Dim StringId As Integer

            ' Set ByRef by ImportLine when the store refuses a text; it stops every loop below.
            Dim LimitReached As Boolean = False

            ' Kept in a field so ImportLine can add to it. The caller's collection receives the
            ' additions because the same object is shared.
            mOrigIDsForProject = OrigIDsForProject

            ' Reported back ByRef so the caller knows a new language was added to the project
            ' database.
            LangAdded = False

            ' Update registry entries
            AddInSettings.ImportSetStatusOfAllTexts = UpdateStatusOfAllTexts
            ' Stores the caller's update-status choice in the add-in settings and saves them
            ' before any text is processed.
            AddInSettings.SaveToRegistry()

            ' Bulk mode stays on for the whole import; the Finally block switches it off again,
            ' even after an exception.
            MLProject.TranslationStore.BulkUpdate = True

            Dim usedRange As Object = Sheet.UsedRange
            ' The used range's row count serves as the last row number, which matches when the
            ' used range begins in row 1, where the header sits.
            Dim LastRow As Integer = usedRange.Rows.Count
            Dim LastColumn As Integer = usedRange.Columns.Count

            ' Rebuilt for every call, so languages from an earlier import never leak in.
            mImportLangs = New List(Of MyCultureInfo)


            ' The values in the excel sheet are cultures - we need to map them to
            ' a language in the project as ImportLine works with MyCultureInfo not
            ' strings.

            For Each itm As clsImportLangListItem In LanguageList
                ' Unselected languages are ignored, including the original language deselected by
                ' GetLanguagesFromWorksheet.
                If itm.Selected Then
                    Dim lang As MyCultureInfo
                    ' A language missing from the project is created from its tag and added to the
                    ' project database before any text for it is stored.
                    If Not itm.InProject Then
                        Dim CI As System.Globalization.CultureInfo
                        Try
                            CI = New System.Globalization.CultureInfo(itm.IetfTag)
                        Catch ex As Exception
                            ' An unparseable tag skips only that language; the import continues
                            ' with the others.
                            Log("Failed to create CultureInfo object for {0}", itm.IetfTag)
                            Continue For
                        End Try
                        Log("Adding language {0} to project database", itm.IetfTag)
                        lang = New MyCultureInfo(CI)
                        MLProject.Languages.AddToPdb(lang, MLProject.TranslationStore)
                        LangAdded = True
                    Else
                        ' Existing languages are reused from the project by tag, so texts go to
                        ' the project's own language object.
                        lang = MLProject.Languages.GetByIetfTag(itm.IetfTag)
                    End If
                    ' Overwrites the project language's column with the one found in this
                    ' worksheet; an export later assigns columns again in WriteColumnHeaders.
                    lang.ExcelColumn = itm.ExcelColumn
                    mImportLangs.Add(lang)
                End If
            Next

            ' Since we allow the StringId to be used multiple times
            ' in the worksheet, we need to identify all the places
            ' where a StringId is used, in order to be able to
            ' determine if the imported text is the same or different
            For Row = 2 To LastRow
                ' The ID cell is converted to Integer under Option Strict Off. A blank cell comes
                ' back as Nothing and converts to 0, and non-numeric text throws into the outer
                ' handler.
                StringId = Sheet.Cells(Row, enumWorksheetColumns.wcStringId).Value()
                Dim si As StringIdInfo
                ' A repeated ID turns the entry into a multiple entry on its second sighting, then
                ' this row is appended.
                If entries.ContainsKey(StringId) Then
                    si = entries(StringId)
                    If Not si.Multiple Then
                        si.SetMultiple()
                    End If
                    si.Lines.Add(New ExcelLineInfo(Row, StringId))
                    si = Nothing
                Else
                    ' First sighting: only the row is recorded, with no list, until a repeat
                    ' appears.
                    entries.Add(StringId, New StringIdInfo(Row, StringId))
                End If
            Next
            ' Reset before the storing loop reads it.
            LimitReached = False

            ' The False argument disallows duplicate values per key, so a component is listed once
            ' for an ID even if several of its rows use that ID.
            mStringIdComponentMap = New OrderedMultiDictionary(Of Integer, clsFormOrControl)(False)

            ' Rows from all grids are scanned; -1 marks a row without a string ID, and rows whose
            ' component cannot be found by internal name are left out of the map.
            Dim LanguageGridNodes As List(Of clsLanguageGridRow) = GetEnabledNodesForProjectAllGrids(MLProject)
            For Each gridRow As clsLanguageGridRow In LanguageGridNodes
                If gridRow.StringId <> -1 Then
                    Dim FormOrControl As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(gridRow.ComponentName)
                    If FormOrControl IsNot Nothing Then
                        mStringIdComponentMap.Add(gridRow.StringId, FormOrControl)
                    End If
                End If
            Next

            Dim valueCount As Integer = 0
            ' One progress step per distinct string ID, not per row. For example, rows holding IDs
            ' 5, 5, 8, 9 and 9 give three steps.
            RaiseEvent ProgressInit(0, entries.Count)
            For Each si As StringIdInfo In entries.Values
                RaiseEvent ProgressText("String ID " & si.OldId)
                ' Single-use IDs are stored straight from their only row, under their own ID.
                If Not si.Multiple Then
                    Row = si.Row
                    StringId = si.OldId
                    ImportLine(MLProject, Sheet, Row, StringId, UseEscapeSequences, LimitReached)
                    ' Once the store refuses a text, no further ID is processed.
                    If LimitReached Then
                        Exit For
                    End If
                Else
                    ' For a repeated ID, every row must end up pointing at an ID whose stored
                    ' texts equal that row's cells. This is either an ID already imported in this
                    ' group, an existing ID anywhere in the store, or a fresh clone.
                    Dim FirstImported As Boolean = True
                    ' IDs whose stored texts came from an earlier row of this group: the original
                    ' ID first, then any clones made for differing rows.
                    Dim alreadyImported As New List(Of Integer)
                    For Each eli As ExcelLineInfo In si.Lines
                        Row = eli.Row
                        StringId = eli.OldId
                        If FirstImported Then
                            ' Since all texts at each line have to be identical, it
                            ' doesn't matter which line we use to check against - the
                            ' first one is fine.
                            FirstImported = False
                            ' The first row always writes its texts under the original ID, so
                            ' later rows compare against what it stored.
                            ImportLine(MLProject, Sheet, Row, StringId, UseEscapeSequences, LimitReached)
                            alreadyImported.Add(StringId)
                            If LimitReached Then
                                Exit For
                            End If
                        Else
                            ' Look to see if this line has already been imported at
                            ' another location - just need to find one to use
                            Dim foundAlready As Boolean = False
                            ' Compare this row with each candidate ID, language by language. A
                            ' blank cell matches only a missing translation, and a non-blank cell
                            ' must equal the stored text exactly. For example, a row with en
                            ' "Save" and a blank de matches ID 42 storing en "Save" and no de.
                            For Each id As Integer In alreadyImported
                                ' Assumed to match until some language differs; an empty import
                                ' language list would count as a match.
                                foundAlready = True
                                For Each MlLang As MyCultureInfo In mImportLangs
                                    ' The raw cell text is compared, without the UnEscape step
                                    ' that ImportLine applies before storing.
                                    Dim NewText As String = Sheet.Cells(Row, MlLang.ExcelColumn).Text

                                    Dim tran As ITranslation = _
                                        MLProject.TranslationStore.TranslationForIDAndLang(id, MlLang.IetfTag)

                                    If NewText.Length = 0 Then
                                        If tran IsNot Nothing Then
                                            foundAlready = False
                                            Exit For
                                        Else
                                            Continue For
                                        End If
                                    Else
                                        If tran IsNot Nothing Then
                                            If Not NewText = tran.Text Then
                                                foundAlready = False
                                                Exit For
                                            End If
                                        Else
                                            foundAlready = False
                                            Exit For
                                        End If
                                    End If
                                Next

                                ' The first matching candidate wins, and this row will be rewired
                                ' to it.
                                If foundAlready Then
                                    eli.NewId = id
                                    Exit For
                                End If

                            Next

                            ' No ID from this group fits, so the whole store is searched for
                            ' another string with identical texts.
                            If Not foundAlready Then
                                ' Check if text has already been imported at a different ID.
                                ' Base check on first column given in import.
                                Dim ml As MyCultureInfo = mImportLangs.Item(0)
                                Dim TestIetf As String = ml.IetfTag
                                Dim TestColumn As Integer = ml.ExcelColumn
                                Dim TestText As String = Sheet.Cells(Row, TestColumn).Text
                                For Each tran As ITranslation In MLProject.TranslationStore.TranslationsForLang(TestIetf, ITranslationStore.SortTranslations.stNone)
                                    If tran.Text = TestText Then
                                        ' Gets every stored language of the candidate ID keyed by
                                        ' tag, so the same per-language rule as above can be
                                        ' applied.
                                        Dim TextIdMap As Dictionary(Of String, ITranslation) = MLProject.TranslationStore.TranslationsMapForID(tran.ID)

                                        foundAlready = True

                                        For Each MlLang As MyCultureInfo In mImportLangs
                                            Dim NewText As String = Sheet.Cells(Row, MlLang.ExcelColumn).Text

                                            If NewText.Length = 0 Then
                                                If TextIdMap.ContainsKey(MlLang.IetfTag) Then
                                                    foundAlready = False
                                                    Exit For
                                                Else
                                                    Continue For
                                                End If
                                            Else
                                                If TextIdMap.ContainsKey(MlLang.IetfTag) Then
                                                    If Not NewText = TextIdMap.Item(MlLang.IetfTag).Text Then
                                                        foundAlready = False
                                                        Exit For
                                                    End If
                                                Else
                                                    foundAlready = False
                                                    Exit For
                                                End If
                                            End If
                                        Next

                                        If foundAlready Then
                                            ' Reuses an existing string elsewhere in the project
                                            ' that already carries exactly these texts, instead of
                                            ' creating a new one.
                                            eli.NewId = tran.ID
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If

                            If Not foundAlready Then
                                ' No match anywhere: the original ID is cloned, this row's texts
                                ' are stored under the clone, and later rows of the group may
                                ' match it.
                                Dim newId As Integer = MLProject.CloneStringId(StringId)
                                ImportLine(MLProject, Sheet, Row, newId, UseEscapeSequences, LimitReached)
                                alreadyImported.Add(newId)
                                eli.NewId = newId
                                If LimitReached Then
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    ' Passes the limit stop from the inner row loop out to the ID loop.
                    If LimitReached Then
                        Exit For
                    End If
                End If
                ' Counted after each ID, matching the step count given to ProgressInit.
                valueCount += 1
                RaiseEvent ProgressValue(valueCount)
            Next

            ' Rewiring runs after all texts are stored. Only multiple entries can have NewId
            ' different from OldId, and each such row is reconnected through its location text.
            For Each si As StringIdInfo In entries.Values()
                If si.Multiple Then
                    For Each eli As ExcelLineInfo In si.Lines
                        If eli.NewId <> eli.OldId Then
                            ' Splitting on comma, space, hash and plus and dropping empties turns
                            ' "Form1, Property Text" into Form1/Property/Text, and "Module1,
                            ' Source Main+005" into Module1/Source/Main/005.
                            Dim cells As String() = _
                                CStr(Sheet.Cells(eli.Row, enumWorksheetColumns.wcLocation).Text).Split(Me.DelimCommaSpaceHashPlus, _
                                    StringSplitOptions.RemoveEmptyEntries)
                            ' Locations with fewer than three tokens cannot name a target and are
                            ' left unchanged.
                            If cells.Length >= 3 Then
                                Dim component As String = cells(0)
                                Dim propname As String, lineNumber As Integer
                                ' The lower-cased second token selects the kind of location; an
                                ' unrecognised keyword leaves the row unchanged.
                                Dim typeName As String = cells(1).ToLower
                                Select Case typeName
                                    Case "property"
                                        propname = cells(2)
                                        ' Property rows go through the controls grid; only the new
                                        ' ID is needed there.
                                        UpdateStringIdForControl(eli.NewId, MLProject, component, propname)
                                    Case "script"
                                        ' The token is converted to an integer line number under
                                        ' Option Strict Off.
                                        lineNumber = cells(2)
                                        UpdateStringIdForScript(MLProject, eli.OldId, eli.NewId, component, lineNumber, False, False)
                                    Case "line"
                                        lineNumber = cells(2)
                                        UpdateStringIdForSource(MLProject, eli.OldId, eli.NewId, component, lineNumber, False, False)
                                    Case "source"
                                        ' A numeric third token, as in "Source 012", is a plain
                                        ' line number. Otherwise it is a function name with an
                                        ' optional offset: "Main+005" gives element Main and
                                        ' position 5, while a bare "Main" keeps position 0.
                                        If IsNumeric(cells(2)) Then
                                            lineNumber = cells(2)
                                            UpdateStringIdForSource(MLProject, eli.OldId, eli.NewId, component, lineNumber, False, False)
                                        Else
                                            Dim elementName As String = cells(2)
                                            Dim cpos As Integer = 0
                                            If cells.Length >= 4 AndAlso IsNumeric(cells(3)) Then
                                                cpos = cells(3)
                                            End If
                                            UpdateStringIdForSourceElement(MLProject, eli.OldId, eli.NewId, component, elementName, cpos, False, False)
                                        End If
                                    Case "resource"
                                        propname = cells(2)
                                        ' Resource rows go through the resources grid, matched by
                                        ' component and resource name.
                                        UpdateStringIdForResource(eli.NewId, MLProject, component, propname)
                                End Select
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            ' Any failure is reported in the error dialog and not rethrown; texts stored before
            ' the failure are kept.
            Dim fe As New frmError
            fe.ShowError(ex, "Unhandled error performing Excel Import")
        Finally
            ' Clears the per-import fields and ends bulk mode whether the import finished, stopped
            ' at the limit or failed.
            mImportLangs = Nothing
            mStringIdComponentMap = Nothing
            mOrigIDsForProject = Nothing
            MLProject.TranslationStore.BulkUpdate = False
        End Try
    End Sub


    ''' <summary>
    ''' Save to excel file
    ''' (Writing to the currently open excel workbook
    ''' is handled by ExportToOpenWorkbook.)
    ''' </summary>
    ''' <param name="MLProject"></param>
    ''' <param name="ExcelApp"></param>
    ''' <param name="DestinationFile"></param>
    ''' <param name="WorksheetName"></param>
    ''' <param name="UseResourceFallback"></param>
    ''' <param name="OnlySelectedStatus"></param>
    ''' <param name="UseBackgroundColour"></param>
    ''' <param name="UseEscapeSequences"></param>
    ''' <param name="ExportNonSelectedTexts"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExportToWorksheet(ByVal MLProject As clsProject, _
            ByVal ExcelApp As Object, _
            ByVal DestinationFile As String, _
            ByVal WorksheetName As String, _
            ByVal UseResourceFallback As Boolean, _
            ByVal OnlySelectedStatus As Boolean, _
            ByVal UseBackgroundColour As Boolean, _
            ByVal UseEscapeSequences As Boolean, ByVal ExportNonSelectedTexts As Boolean) As Boolean Implements ifSpreadsheet.ExportToWorksheet

        ' Workbook template and file-format values are used with the late-bound Excel calls below.
        Const wbTemplate As modExcelDefinitions.XlWBATemplate = modExcelDefinitions.XlWBATemplate.xlWBATWorksheet
        Const xlNormalFileFormat As modExcelDefinitions.XlFileFormat = modExcelDefinitions.XlFileFormat.xlWorkbookNormal
        Dim ExlBook As Object = Nothing
        Dim ExlSheet As Object = Nothing

        ' Stays False unless a save succeeds, so every early exit or exception reports failure.
        Dim bOk As Boolean = False
        Dim NewFile As Boolean

        Try
            Log("Excel standard format export started")

            ' Excel rejects worksheet names longer than 31 characters or containing any of the
            ' characters replaced below; for example, "Proj:A/B" becomes "Proj A B".
            WorksheetName = Left(WorksheetName, 31) ' max length of worksheet name is 31

            For Each c As Char In ":\/?*[]"
                WorksheetName = WorksheetName.Replace(c, " "c)
            Next

            ' An existing file is updated in place, while a missing one gets a new workbook that
            ' is saved with an explicit format.
            If System.IO.File.Exists(DestinationFile) Then
                NewFile = False
                ExlBook = ExcelApp.Workbooks.Open(DestinationFile)

                ' Check that the file isn't already a structured MultiLingual.
                ' excel file
                Dim stEx As New clsStructuredExcel
                ' A workbook already in the structured format is refused; the Finally block still
                ' closes it without saving.
                If stEx.CheckWorkbookFormat(ExlBook, Nothing) Then
                    clsMessage.ShowMessage(MLString.ml_string(2186, "This excel file already contains translations in the 3-Worksheet structured format.") & vbNewLine & _
                        MLString.ml_string(2187, "Either choose a different filename or delete the existing file first."), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                    Return False
                End If

                ' Clear the worksheet if it exists already - since we are generating
                ' a completely new one basing it on the old one just seems stupid.
                Try
                    Log("Try to open existing worksheet {0}", WorksheetName)
                    ' Worksheets.Item throws when no sheet has this name, and the catch then adds
                    ' a new sheet with that name.
                    ExlSheet = ExlBook.Worksheets.Item(WorksheetName)
                    ' Clear removes both contents and formatting from an existing sheet before the
                    ' export rewrites it.
                    ExlSheet.Cells.Clear()
                Catch ex As Exception
                    Log("Add new worksheet {0}", WorksheetName)
                    ExlSheet = ExlBook.Worksheets.Add()
                    ExlSheet.Name = WorksheetName
                End Try
            Else
                Log("Create new workbook {0}", DestinationFile)
                Log("Worksheet name {0}", WorksheetName)
                NewFile = True
                ' The worksheet template gives a workbook containing a single sheet, which is then
                ' renamed.
                ExlBook = ExcelApp.Workbooks.Add(wbTemplate)
                ExlSheet = ExlBook.ActiveSheet
                ExlSheet.Name = WorksheetName
            End If

            ' Writes all rows; ExportToOpenWorkbook does the same work when called directly on a
            ' sheet of an already open workbook.
            ExportToOpenWorkbook(MLProject, ExlSheet, _
                UseResourceFallback, _
                OnlySelectedStatus, _
                UseBackgroundColour, _
                UseEscapeSequences)
            ExlSheet = Nothing

            ' save excel file
            ExcelApp.EnableEvents = False
            ' Events stay off for the save; the Finally block turns them back on.
            If NewFile Then
                Try
                    ' CheckCompatibility suppresses Excel's compatibility check when saving to the
                    ' older format; failures setting it are ignored because the save can go ahead
                    ' anyway.
                    ExlBook.CheckCompatibility = False
                Catch ex2 As Exception

                End Try
                ' Keeps the major version only. For example, "16.0" is cut at the dot to "16",
                ' giving 16; a version with no separator is used whole.
                Dim excelVersion As String = ExcelApp.Version
                Dim pos As Integer = excelVersion.IndexOfAny(".,".ToCharArray())
                If pos > 0 Then
                    excelVersion = excelVersion.Substring(0, pos)
                End If
                ' A non-numeric version string throws here and is reported by the outer handler,
                ' with nothing saved.
                Dim versionAsNumber As Integer = CInt(excelVersion)


                Log("Writing new Excel file {0}", DestinationFile)
                Try
                    If versionAsNumber < 12 Then
                        ' Using Office 2003 or earlier, so 'standard' export gives a 
                        ' 2003-format file.
                        ExlBook.SaveAs(DestinationFile, xlNormalFileFormat)
                    Else
                        ' Using Office 2007, so 'standard' export gives a 2007-format
                        ' file - not what we want.
                        ExlBook.SaveAs(DestinationFile, modExcelDefinitions.XlFileFormat.xlExcel8)
                    End If
                    ' Reached only when SaveAs returned without a COM error.
                    bOk = True
                Catch ex As System.Runtime.InteropServices.COMException
                    ' SaveAs raises a COMException for failures such as a write-protected file or
                    ' a cancelled overwrite, which leads to the message below.
                    bOk = False
                End Try
            Else
                Log("Saving to existing Excel file")
                Try
                    ' An existing file keeps its own format and is saved in place.
                    ExlBook.Save()
                    bOk = True
                Catch ex As System.Runtime.InteropServices.COMException
                    bOk = False
                End Try
            End If
            If Not bOk Then
                ' One message covers both save paths; the function still returns False to the
                ' caller.
                clsMessage.ShowMessage(String.Format(MLString.ml_string(2188, "Failed to write Excel file{0}{1}{0}This might mean that it is write protected, or that you cancelled the operation."), vbNewLine, DestinationFile), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End If
        Catch ex As Exception
            Dim fe As New frmError
            ' Any other error is shown in the error dialog, and bOk keeps its last value.
            fe.ShowError(ex, "Unhandled error performing Excel Export")
        Finally
            ExlSheet = Nothing
            ' The workbook is closed without saving further changes, whatever path led here, so it
            ' is not left open in the Excel instance.
            If Not ExlBook Is Nothing Then
                ExlBook.Close(False)
                ExlBook = Nothing
            End If
            ExcelApp.EnableEvents = True
        End Try

        Return bOk
    End Function

    ''' <summary>
    ''' Write out in standard excel format
    ''' </summary>
    ''' <param name="MLProject"></param>
    ''' <param name="ExlSheet"></param>
    ''' <param name="UseResourceFallback"></param>
    ''' <param name="OnlySelectedStatus"></param>
    ''' <param name="UseBackgroundColour"></param>
    ''' <param name="UseEscapeSequences"></param>
    ''' <remarks></remarks>
    Public Sub ExportToOpenWorkbook(ByVal MLProject As clsProject, _
            ByVal ExlSheet As Object, _
            ByVal UseResourceFallback As Boolean, _
            ByVal OnlySelectedStatus As Boolean, _
            ByVal UseBackgroundColour As Boolean, _
            ByVal UseEscapeSequences As Boolean) Implements ifSpreadsheet.ExportToOpenWorkbook

        ' Built first, so every section can look up how often each ID is used.
        mUsageMap = CreateUsageMap(MLProject)

        ' Only IDs untranslated in the selected non-original languages are exported when
        ' requested; otherwise every enabled row is written.
        If OnlySelectedStatus Then
            Dim LanguageList As New List(Of String)
            For Each lang As MyCultureInfo In MLProject.Languages
                If lang.Selected AndAlso Not MLProject.IsOriginalLanguage(lang) Then
                    LanguageList.Add(lang.IetfTag)
                End If
            Next
            mUntranslatedIds = ListOfUntranslatedIds(MLProject.TranslationStore, LanguageList)
        End If

        ' The fallback choice is saved to the settings only when it changed.
        If AddInSettings.ExportWithResourceFallback <> UseResourceFallback Then
            AddInSettings.ExportWithResourceFallback = UseResourceFallback
            AddInSettings.SaveToRegistry()
        End If

        ExlSheet.Activate()

        ' Clear the existing contents
        ExlSheet.Cells.ClearContents()
        ' The following reset the formatting of CUSTOM cells so that we don't get
        ' any strange leftover handling from the previous project.
        ExlSheet.Cells.Interior.ColorIndex = modExcelDefinitions.XlColorIndex.xlColorIndexNone
        ' Formatting is reset across the whole sheet so fills, borders or sizes from a previous
        ' export do not survive on reused cells.
        ExlSheet.Cells.Font.Size = 10
        ExlSheet.Cells.Borders.LineStyle = modExcelDefinitions.XlConstants.xlNone
        ExlSheet.Cells.VerticalAlignment = modExcelDefinitions.XlConstants.xlTop
        ExlSheet.Cells.HorizontalAlignment = modExcelDefinitions.XlHAlign.xlHAlignLeft

        ' Row 1 is the header, so data starts at row 2. The row counter is passed ByRef so each
        ' section continues where the previous one stopped. Headers are written first because that
        ' step assigns each selected language's ExcelColumn, which all sections use.
        Dim Line As Integer = 2

        ' write header line
        WriteColumnHeaders(MLProject, ExlSheet)

        ' Write translations for sections
        ExportControls(MLProject, ExlSheet, _
            UseResourceFallback, _
            OnlySelectedStatus, _
            UseBackgroundColour, _
            UseEscapeSequences, _
            Line)
        ' Source rows follow the control rows in the same sheet, continuing the shared row
        ' counter.
        ExportSource(MLProject, ExlSheet, _
            UseResourceFallback, _
            OnlySelectedStatus, _
            UseBackgroundColour, _
            UseEscapeSequences, _
            Line)
        ' Resource rows come last, after control and source rows.
        ExportAdditionalResources(MLProject, ExlSheet, _
            UseResourceFallback, _
            OnlySelectedStatus, _
            UseBackgroundColour, _
            UseEscapeSequences, _
            Line)

        ' Try to reformat columns ...
        Try
            ' AutoFit overrides the fixed widths set in WriteColumnHeaders for the first four
            ' columns; any failure leaves those widths in place.
            ExlSheet.Columns(enumWorksheetColumns.wcLocation).AutoFit()
            ExlSheet.Columns(enumWorksheetColumns.wcComment).AutoFit()
            ExlSheet.Columns(enumWorksheetColumns.wcStringId).AutoFit()
            ExlSheet.Columns(enumWorksheetColumns.wcMultiple).AutoFit()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Always false, as this format cannot be only an excel file.
    ''' </summary>
    ''' <param name="Book"></param>
    ''' <param name="Sheet"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckWorkbookFormat(ByVal Book As Object, ByVal Sheet As Object) As Boolean Implements ifSpreadsheet.CheckWorkbookFormat
        ' This format is only recognised per worksheet through CheckWorksheetFormat.
        Return False
    End Function

    ''' <summary>
    ''' Not supported for this format.
    ''' </summary>
    ''' <param name="MLProject"></param>
    ''' <param name="Book"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLanguagesFromWorkbook(ByVal MLProject As clsProject, ByVal Book As Object) As System.Collections.Generic.List(Of clsImportLangListItem) Implements ifSpreadsheet.GetLanguagesFromWorkbook
        ' No languages are offered at workbook level for this format.
        Return Nothing
    End Function

    ''' <summary>
    ''' Not supported for this format.
    ''' </summary>
    ''' <param name="MLProject"></param>
    ''' <param name="Book"></param>
    ''' <param name="UpdateStatusOfAllTexts"></param>
    ''' <param name="UseEscapeSequences"></param>
    ''' <param name="LanguageList">List of languages to import from</param>
    ''' <param name="OrigIDsForProject">List of original String IDs for each imported project</param>
    ''' <remarks></remarks>
    Public Sub ImportFromWorkbook(ByVal MLProject As clsProject, ByVal Book As Object, ByVal UpdateStatusOfAllTexts As Boolean, ByVal UseEscapeSequences As Boolean, ByVal LanguageList As System.Collections.Generic.List(Of clsImportLangListItem), ByRef LangAdded As Boolean, ByRef OrigIDsForProject As OrderedMultiDictionary(Of String, Integer)) Implements ifSpreadsheet.ImportFromWorkbook

    End Sub


    ''' <summary>
    ''' Import from one line of Excel
    ''' </summary>
    ''' <param name="MLProject"></param>
    ''' <param name="Sheet"></param>
    ''' <param name="Row"></param>
    ''' <param name="StringID"></param>
    ''' <param name="UseEscapeSequences"></param>
    ''' <param name="LimitReached"></param>
    ''' <remarks></remarks>
    Private Sub ImportLine(ByVal MLProject As clsProject, ByVal Sheet As Object, ByVal Row As Integer, ByVal StringID As Integer, ByVal UseEscapeSequences As Boolean, ByRef LimitReached As Boolean)

        ' Called once per worksheet row chosen by ImportFromWorksheet, with either the row's own
        ' ID or a cloned ID. For each import language, the text is either dropped (empty cell) or
        ' stored.
        Dim Text As String
        Dim lang As MyCultureInfo
        Dim OriginalText As Boolean
        ' The language loop stops early only when the store refuses a text.
        For Each lang In mImportLangs
            ' Assume that the file hasn't been tampered with - that the
            ' excel column matches the language.

            OriginalText = MLProject.IsOriginalLanguage(lang)

            ' Text is the displayed value, so a leading apostrophe added during export to keep a
            ' value as text is not part of it.
            Text = Sheet.Cells(Row, lang.ExcelColumn).Text

            If Text.Length = 0 Then
                Log("StringID {0}: <empty>", StringID)
            Else
                Log("StringID {0}: {1}", StringID, Text)
            End If

            ' An empty cell asks the project to drop that language's text; only a True result from
            ' DropText for the original language records the ID.
            If Text.Length = 0 Then
                ' No text - file could have been edited in
                ' excel
                If MLProject.DropText(StringID, lang) Then
                    'if we are to drop YES it was an original text
                    If OriginalText Then
                        ' Recorded under the project name, so the caller can tell which
                        ' original-language texts of each project were changed by the import.
                        mOrigIDsForProject.Add(MLProject.ProjectName, StringID)
                    End If


                End If
            Else
                If UseEscapeSequences Then
                    ' Escape sequences written by the export are turned back into their characters
                    ' before storing.
                    Text = UnEscape(Text, enumProgrammingLanguage.clExcelExport, False)
                End If
                ' Texts are stored with the Excel-import status; the returned status decides
                ' between stopping, ignoring and marking dirty.
                Dim RetVal As ITranslationStore.AddTranslationStatus = MLProject.StoreText(StringID, lang, Text, ITranslation.enumTranslationStatus.tsExcelImport)
                ' A Cancelled store is treated as the translation limit. The message is raised,
                ' and LimitReached stops this row and the caller's loops, leaving any later
                ' languages of this row unstored.
                If RetVal = ITranslationStore.AddTranslationStatus.Cancelled Then
                    RaiseEvent ProgressText(String.Format(MLString.ml_string(266, "Unlicensed version is limited to {0} translations."), 100))
                    LimitReached = True
                    Exit For
                Else
                    ' Mark this string as dirty
                    If Not RetVal = ITranslationStore.AddTranslationStatus.IdenticalText Then

                        ' Unless the stored text was identical, every component using this ID is
                        ' marked dirty for this language.
                        For Each fc As clsFormOrControl In mStringIdComponentMap(StringID)
                            fc.SetDirtyLanguage(lang.IetfTag)
                        Next

                        'if the text is translated set its original ID for the project
                        If OriginalText Then
                            ' A changed original-language text is recorded for the project, just
                            ' as a dropped one is above.
                            mOrigIDsForProject.Add(MLProject.ProjectName, StringID)
                        End If

                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' If a control update fails, we might have done an import twice - if so we
    ''' should not have been able to pick up the change.
    ''' </summary>
    ''' <param name="NewId"></param>
    ''' <param name="MLProject"></param>
    ''' <param name="Component"></param>
    ''' <param name="PropertyName"></param>
    ''' <remarks></remarks>
    Private Sub UpdateStringIdForControl(ByVal NewId As Integer, ByVal MLProject As clsProject, ByVal Component As String, ByVal PropertyName As String)
        ' Finds the component in the controls tree, then the property node by its full name. It
        ' updates that single node's string ID through the control tool window only when the ID
        ' differs; a missing component or property leaves everything unchanged.
        Dim compNode As clsLanguageGridRow = FindComponentNodeInControlsTree(MLProject, Component)
        If compNode IsNot Nothing Then
            Dim propertyNode As clsLanguageGridRow = FindNodeWithFullName(compNode.Nodes, PropertyName)
            If propertyNode IsNot Nothing Then
                Log("Property located in controls grid at index {0}", propertyNode.VirtualIndex)
                ' An equal ID means the row was already rewired, so it is only logged.
                If propertyNode.StringId <> NewId Then
                    Dim lst As New List(Of clsLanguageGridRow)
                    lst.Add(propertyNode)
                    controlToolWindow.UpdateStringIdsInPropertiesForNodes(lst, NewId)
                Else
                    Log("New ID already used. Excel file probably imported twice.")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' If a control update fails, we might have done an import twice - if so we
    ''' should not have been able to pick up the change.
    ''' </summary>
    ''' <param name="NewId"></param>
    ''' <param name="MLProject"></param>
    ''' <param name="Component"></param>
    ''' <param name="ResourceName"></param>
    ''' <remarks></remarks>
    Private Sub UpdateStringIdForResource(ByVal NewId As Integer, ByVal MLProject As clsProject, ByVal Component As String, ByVal ResourceName As String)
        ' Works like UpdateStringIdForControl but uses the resources tree and the tool window's
        ' resource update, matching the node by resource name.
        Dim compNode As clsLanguageGridRow = FindComponentNodeInResourcesTree(MLProject, Component)
        If compNode IsNot Nothing Then
            Dim propertyNode As clsLanguageGridRow = FindNodeWithFullName(compNode.Nodes, ResourceName)
            If propertyNode IsNot Nothing Then
                Log("Property located in resources grid at index {0}", propertyNode.VirtualIndex)
                If propertyNode.StringId <> NewId Then
                    Dim lst As New List(Of clsLanguageGridRow)
                    lst.Add(propertyNode)
                    controlToolWindow.UpdateStringIdsInResourcesForNodes(lst, NewId)
                Else
                    Log("New ID already used. Excel file probably imported twice.")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Create a map of StringID to usage count
    ''' </summary>
    ''' <param name="MLProject"></param>
    ''' <remarks></remarks>
    Private Function CreateUsageMap(ByVal MLProject As clsProject) As SortedDictionary(Of Integer, Integer)
        ' Counts the enabled rows per string ID across all grids. For example, rows with IDs 7, 7
        ' and 9 give 7→2 and 9→1, so ID 7 is exported as "Yes" in the multiple-usage column.
        Log("Generating map of string usage")

        Dim RetVal As New SortedDictionary(Of Integer, Integer)
        Dim nodes As List(Of clsLanguageGridRow) = GetEnabledNodesForProjectAllGrids(MLProject)
        For Each nd As clsLanguageGridRow In nodes
            Dim sid As Integer = nd.StringId
            If RetVal.ContainsKey(sid) Then
                RetVal(sid) += 1
            Else
                RetVal.Add(sid, 1)
            End If
        Next

        Return RetVal
    End Function

    ''' <summary>
    ''' Write column headers and language names into ExlSh
    ''' </summary>
    ''' <param name="MLProject"></param>
    ''' <param name="ExlSheet"></param>
    ''' <remarks></remarks>
    Private Sub WriteColumnHeaders(ByVal MLProject As clsProject, ByVal ExlSheet As Object)
        ' Here Line counts columns, not rows: it starts at the first language column and moves
        ' right once per selected language.
        Dim Line As Integer
        Dim ExlCells As Object = Nothing

        Log("Writing column headers to worksheet")

        ' write header line
        ExlSheet.Cells(1, enumWorksheetColumns.wcLocation) = MLString.ml_string(1156, "Location")
        ' The fixed captions are localised through MLString, but the ID caption is written as
        ' plain text.
        ExlSheet.Cells(1, enumWorksheetColumns.wcComment) = MLString.ml_string(1103, "Comment")
        ExlSheet.Cells(1, enumWorksheetColumns.wcStringId) = "ID"
        ExlSheet.Cells(1, enumWorksheetColumns.wcMultiple) = MLString.ml_string(1212, "Multiple usage")
        ' Fixed starting widths; ExportToOpenWorkbook later tries AutoFit on these four columns.
        ExlSheet.Columns(enumWorksheetColumns.wcLocation).ColumnWidth = 25
        ExlSheet.Columns(enumWorksheetColumns.wcComment).ColumnWidth = 25
        ExlSheet.Columns(enumWorksheetColumns.wcStringId).ColumnWidth = 10
        ExlSheet.Columns(enumWorksheetColumns.wcMultiple).ColumnWidth = 10

        ' Each selected language takes the next column and has its ExcelColumn set, so column
        ' order follows the project's language order. For example, selected en, de and fr get
        ' columns 5, 6 and 7.
        Line = enumWorksheetColumns.wcFirstLanguage
        For Each ml As MyCultureInfo In MLProject.Languages
            If ml.Selected Then
                Log("Language {0},{1},{2} Excel Column {3}", ml.VisibleName, ml.CultureInfo.LCID, ml.IetfTag, Line)
                ml.ExcelColumn = Line
                ' The IETF tag is written as the header because CheckWorksheetFormat and
                ' GetLanguagesFromWorksheet turn it back into a culture on import.
                ExlSheet.Cells(1, Line) = ml.IetfTag
                ' Adjust column width
                ExlSheet.Columns(Line).ColumnWidth = 25
                ExlCells = ExlSheet.Cells(1, Line)
                ExlCells.Font.Size = 18
                ' The left border spans rows 1 and 2 of each language column.
                ExlCells = ExlSheet.Range(ExlSheet.Cells(1, Line), ExlSheet.Cells(2, Line))
                ExlCells.Borders(7).LineStyle = 1 ' xlLeft
                Line += 1
            End If
        Next

        ' write colour for title cells
        ExlCells = ExlSheet.Rows(1)
        ' The whole header row gets one fixed fill colour and a right border on its cells.
        ExlCells.Interior.Color = OLECvt.ToOleColor(System.Drawing.Color.FromArgb(255, 192, 192, 192))
        ExlCells.Borders(10).LineStyle = 1 ' xlRight
    End Sub

    ''' <summary>
    ''' Export controls section
    ''' </summary>
    ''' <param name="MLProject"></param>
    ''' <param name="ExlSheet"></param>
    ''' <param name="UseResourceFallback"></param>
    ''' <param name="OnlySelectedStatus"></param>
    ''' <param name="UseBackgroundColour"></param>
    ''' <param name="UseEscapeSequences"></param>
    ''' <param name="Line"></param>
    ''' <remarks></remarks>
    Private Sub ExportControls(ByVal MLProject As clsProject, _
            ByVal ExlSheet As Object, _
            ByVal UseResourceFallback As Boolean, _
            ByVal OnlySelectedStatus As Boolean, _
            ByVal UseBackgroundColour As Boolean, _
            ByVal UseEscapeSequences As Boolean, _
            ByRef Line As Integer)

        ' ExlCells is reused for every formatted cell; after the language loop it still holds the
        ' last language cell of the row, which receives the right border.
        Dim ExlCells As Object = Nothing
        Dim LangCol As Integer
        Dim LocationString As String
        Dim trans As ITranslation
        Dim cnt As Integer

        Log("Exporting controls texts")

        'Fix the Progress not showing - Export
        Dim nodes As New List(Of clsLanguageGridRow)
        ' Only enabled rows of the controls grid are collected; when there are none, no progress
        ' is reported for this section.
        GetEnabledNodesForProject(MLProject, tgvControlsGlobal.Nodes, nodes)
        If nodes.Count > 0 Then
            cnt = 0
            RaiseEvent ProgressInit(0, nodes.Count)
            RaiseEvent ProgressText(MLString.ml_string(1391, "Exporting controls texts"))
            For Each itm As clsLanguageGridRow In nodes
                ' With OnlySelectedStatus, only IDs in mUntranslatedIds are written; other rows
                ' are skipped but still counted for progress.
                If Not OnlySelectedStatus OrElse mUntranslatedIds.Contains(itm.StringId) Then

                    ' ASP script rows are located as "Component, Script n" and all others as
                    ' "Component, Property FullName". The import's second pass splits these back
                    ' into component, keyword and name or line.
                    If IsAspScript(itm.NodeType) Then
                        Dim sp As SubStringInfo = itm.AssociatedObject
                        LocationString = String.Format("{0}, Script {1}", itm.RelativeComponentName, sp.OuterLine)
                    Else
                        LocationString = String.Format("{0}, Property {1}", itm.RelativeComponentName, itm.FullName)
                    End If
                    Log("Property {0} at line number {1}", itm.FullName, Line)
                    ' A missing string ID record leaves the comment cell blank.
                    Dim sid As IStringID = MLProject.TranslationStore.GetStringID(itm.StringId)
                    ExlSheet.Cells(Line, enumWorksheetColumns.wcLocation) = LocationString
                    If sid IsNot Nothing Then
                        ExlSheet.Cells(Line, enumWorksheetColumns.wcComment) = sid.Comment ' comment
                    End If
                    ExlSheet.Cells(Line, enumWorksheetColumns.wcStringId) = itm.StringId
                    ExlCells = ExlSheet.Cells(Line, enumWorksheetColumns.wcLocation)
                    ' The location cell's fill colour differs per section (controls, source,
                    ' resources).
                    ExlCells.Interior.Color = OLECvt.ToOleColor(System.Drawing.Color.FromArgb(255, 204, 255, 204))

                    ' Indexes the usage map, which holds every string ID used by enabled grid
                    ' rows.
                    If mUsageMap.Item(itm.StringId) = 1 Then
                        ExlSheet.Cells(Line, enumWorksheetColumns.wcMultiple) = MLString.ml_string(146, "No")
                    Else
                        ExlSheet.Cells(Line, enumWorksheetColumns.wcMultiple) = MLString.ml_string(145, "Yes")
                        ExlCells = ExlSheet.Cells(Line, enumWorksheetColumns.wcMultiple)
                        ExlCells.Interior.Color = OLECvt.ToOleColor(System.Drawing.Color.FromArgb(255, 204, 255, 255))
                    End If

                    For Each ml As MyCultureInfo In MLProject.Languages
                        If ml.Selected Then
                            LangCol = ml.ExcelColumn
                            Dim Language As String = ml.IetfTag ' abbreviation of language
                            ' First tries the language's own tag. With fallback enabled, a missing
                            ' text is then looked up under the non-empty tag returned by
                            ' ml(MLProject).
                            trans = MLProject.TranslationStore.TranslationForIDAndLang(itm.StringId, Language)
                            If trans Is Nothing Then
                                If UseResourceFallback Then
                                    Dim langFallback As String = ml(MLProject)
                                    If langFallback.Length > 0 Then
                                        trans = MLProject.TranslationStore.TranslationForIDAndLang(itm.StringId, langFallback)
                                    End If
                                End If
                            End If
                            Dim Text As String
                            ' Without a translation and without fallback, the cell stays empty.
                            ' With fallback but still no translation, the row's original text is
                            ' written instead.
                            If trans IsNot Nothing OrElse UseResourceFallback Then
                                If trans IsNot Nothing Then
                                    Text = trans.Text
                                Else
                                    Text = itm.OriginalText
                                End If
                                If Text.Length > 0 Then
                                    If UseEscapeSequences Then
                                        Text = Escape(Text, enumProgrammingLanguage.clExcelExport, False)
                                    End If
                                    ' A leading apostrophe makes Excel keep the value as text:
                                    ' otherwise "=" would start a formula, a leading apostrophe
                                    ' would be swallowed, and a leading digit could become a
                                    ' number. For example, "2 items" becomes "'2 items".
                                    Select Case Text(0)
                                        Case "'"c, "="c
                                            Text = "'" & Text
                                            Log("Leading inverted comma added for Excel")
                                        Case Else
                                            If Char.IsDigit(Text(0)) Then
                                                Text = "'" & Text
                                                Log("Leading inverted comma added for Excel")
                                            End If
                                    End Select
                                End If
                                Log("Cell ({0},{1}) = {2}", Line, LangCol, Text)
                                ExlSheet.Cells(Line, LangCol) = Text
                                ' Status colours are applied only for real stored translations,
                                ' not for fallback original text.
                                If UseBackgroundColour Then
                                    If Not trans Is Nothing Then
                                        ExlCells = ExlSheet.Cells(Line, LangCol)
                                        ExlCells.Interior.Color = OLECvt.ToOleColor(GetStatusColourExcel(trans.Status))
                                    End If
                                End If
                            End If
                            ' Every selected language cell gets a left border, is unlocked and
                            ' wraps, even when it was left empty.
                            ExlCells = ExlSheet.Cells(Line, LangCol)
                            ExlCells.Borders(7).LineStyle = 1 ' xlLEft
                            ExlCells.Locked = False
                            ExlCells.WrapText = True
                        End If
                    Next
                    'formatting of last column of each string
                    ExlCells.Borders(10).LineStyle = 1 'xlright
                    ' Applied to the last language cell of the row, which also got the right
                    ' border.
                    ExlCells.Locked = False
                    ExlCells.WrapText = True

                    ' Only written rows advance the shared row counter, while progress counts
                    ' every node.
                    Line += 1
                End If
                cnt += 1
                RaiseEvent ProgressValue(cnt)
            Next
        End If ' Controls exist
    End Sub

    ''' <summary>
    ''' Export source code section
    ''' </summary>
    ''' <param name="MLProject"></param>
    ''' <param name="ExlSheet"></param>
    ''' <param name="UseResourceFallback"></param>
    ''' <param name="OnlySelectedStatus"></param>
    ''' <param name="UseBackgroundColour"></param>
    ''' <param name="UseEscapeSequences"></param>
    ''' <param name="Line"></param>
    ''' <remarks></remarks>
    Private Sub ExportSource(ByVal MLProject As clsProject, _
            ByVal ExlSheet As Object, _
            ByVal UseResourceFallback As Boolean, _
            ByVal OnlySelectedStatus As Boolean, _
            ByVal UseBackgroundColour As Boolean, _
            ByVal UseEscapeSequences As Boolean, _
            ByRef Line As Integer)

        Dim ExlCells As Object = Nothing
        Dim LangCol As Integer
        Dim LocationString As String
        Dim trans As ITranslation
        Dim cnt As Integer

        Log("Exporting source code texts")

        'Fix the Progress not showing - Export
        Dim nodes As New List(Of clsLanguageGridRow)
        ' Rows come from the source grid, and each row's associated object is expected to be a
        ' SourceNodeInfo.
        GetEnabledNodesForProject(MLProject, tgvSourceGlobal.Nodes, nodes)
        If nodes.Count > 0 Then
            cnt = 0
            RaiseEvent ProgressInit(0, nodes.Count)
            RaiseEvent ProgressText(MLString.ml_string(1392, "Exporting source code texts"))
            For Each itm As clsLanguageGridRow In nodes
                If Not OnlySelectedStatus OrElse mUntranslatedIds.Contains(itm.StringId) Then

                    Dim sid As IStringID = MLProject.TranslationStore.GetStringID(itm.StringId)
                    Dim sni As SourceNodeInfo = itm.AssociatedObject
                    If sni.FunctionName.Length = 0 Then
                        LocationString = String.Format("{0}, Source {1:D3}", itm.RelativeComponentName, sni.LineNumber)
                    Else
                        Dim relLine As Integer = sni.RelativeLineNumber
                        If relLine <= 0 Then
                            ' Multi-line string
                            LocationString = String.Format("{0}, Source {1}", itm.RelativeComponentName, sni.FunctionName)
                        Else
                            LocationString = String.Format("{0}, Source {1}+{2:D3}", itm.RelativeComponentName, sni.FunctionName, relLine)
                        End If
                    End If
                    ExlSheet.Cells(Line, enumWorksheetColumns.wcLocation) = LocationString
                    If sid IsNot Nothing Then
                        ExlSheet.Cells(Line, enumWorksheetColumns.wcComment) = sid.Comment ' comment
                    End If
                    ExlSheet.Cells(Line, enumWorksheetColumns.wcStringId) = itm.StringId
                    ExlCells = ExlSheet.Cells(Line, enumWorksheetColumns.wcLocation)
                    ' Source rows get their own location fill colour, distinct from the control
                    ' and resource rows.
                    ExlCells.Interior.Color = OLECvt.ToOleColor(System.Drawing.Color.FromArgb(255, 255, 255, 153))
                    ' Same usage lookup as for controls: a count of 1 writes "No", anything higher
                    ' writes "Yes" with a highlight.
                    If mUsageMap(itm.StringId) = 1 Then
                        ExlSheet.Cells(Line, enumWorksheetColumns.wcMultiple) = MLString.ml_string(146, "No")
                    Else
                        ExlSheet.Cells(Line, enumWorksheetColumns.wcMultiple) = MLString.ml_string(145, "Yes")
                        ExlCells = ExlSheet.Cells(Line, enumWorksheetColumns.wcMultiple)
                        ExlCells.Interior.Color = OLECvt.ToOleColor(System.Drawing.Color.FromArgb(255, 204, 255, 255))
                    End If
                    Log("Text from code line {0} at excel line number {1}", sni.LineNumber, Line)
                    For Each ml As MyCultureInfo In MLProject.Languages
                        If ml.Selected Then
                            LangCol = ml.ExcelColumn
                            Dim Language As String = ml.IetfTag ' abbreviation of language
                            ' Lookup and fallback follow the same rules as in ExportControls.
                            trans = MLProject.TranslationStore.TranslationForIDAndLang(itm.StringId, Language)
                            If trans Is Nothing Then
                                If UseResourceFallback Then
                                    Dim langFallback As String = ml(MLProject)
                                    If langFallback.Length > 0 Then
                                        trans = MLProject.TranslationStore.TranslationForIDAndLang(itm.StringId, langFallback)
                                    End If
                                End If
                            End If
                            Dim Text As String
                            If trans IsNot Nothing OrElse UseResourceFallback Then
                                If trans IsNot Nothing Then
                                    Text = trans.Text
                                Else
                                    Text = itm.OriginalText
                                End If
                                If Text.Length > 0 Then
                                    If UseEscapeSequences Then
                                        Text = Escape(Text, enumProgrammingLanguage.clExcelExport, False)
                                    End If
                                    ' The same leading-apostrophe rule as in ExportControls keeps
                                    ' formulas, apostrophes and numbers as text.
                                    Select Case Text(0)
                                        Case "'"c, "="c
                                            Text = "'" & Text
                                            Log("Leading inverted comma added for Excel")
                                        Case Else
                                            If Char.IsDigit(Text(0)) Then
                                                Text = "'" & Text
                                                Log("Leading inverted comma added for Excel")
                                            End If
                                    End Select
                                End If
                                Log("Cell ({0},{1}) = {2}", Line, LangCol, Text)
                                ExlSheet.Cells(Line, LangCol) = Text
                                If UseBackgroundColour Then
                                    If Not trans Is Nothing Then
                                        ExlCells = ExlSheet.Cells(Line, LangCol)
                                        ExlCells.Interior.Color = OLECvt.ToOleColor(GetStatusColourExcel(trans.Status))
                                    End If
                                End If
                            End If
                            ' Each selected language cell is bordered, unlocked and wrapped
                            ' whether or not text was written.
                            ExlCells = ExlSheet.Cells(Line, LangCol)
                            ExlCells.Borders(7).LineStyle = 1 ' xlLEft
                            ExlCells.Locked = False
                            ExlCells.WrapText = True
                        End If
                    Next
                    'formatting of last column of each string
                    ExlCells.Borders(10).LineStyle = 1 'xlright

                    ' The counter advances only for rows actually written, so the resource section
                    ' starts right after the last source row.
                    Line += 1
                End If
                cnt += 1
                RaiseEvent ProgressValue(cnt)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Export additional resources
    ''' </summary>
    ''' <param name="MLProject"></param>
    ''' <param name="ExlSheet"></param>
    ''' <param name="UseResourceFallback"></param>
    ''' <param name="OnlySelectedStatus"></param>
    ''' <param name="UseBackgroundColour"></param>
    ''' <param name="UseEscapeSequences"></param>
    ''' <param name="Line"></param>
    ''' <remarks></remarks>
    Private Sub ExportAdditionalResources(ByVal MLProject As clsProject, _
            ByVal ExlSheet As Object, _
            ByVal UseResourceFallback As Boolean, _
            ByVal OnlySelectedStatus As Boolean, _
            ByVal UseBackgroundColour As Boolean, _
            ByVal UseEscapeSequences As Boolean, _
            ByRef Line As Integer)

        Dim ExlCells As Object = Nothing
        Dim LangCol As Integer
        Dim trans As ITranslation
        Dim cnt As Integer

        Log("Exporting additional resource texts")

        'Fix the Progress not showing - Export
        Dim nodes As New List(Of clsLanguageGridRow)
        ' Only the enabled optional nodes of the resources grid are exported in this section.
        GetEnabledOptionalNodesForProject(MLProject, tgvResourcesGlobal.Nodes, nodes)
        If nodes.Count > 0 Then
            cnt = 0
            RaiseEvent ProgressInit(0, nodes.Count)
            RaiseEvent ProgressText(MLString.ml_string(1393, "Exporting additional resources"))
            For Each itm As clsLanguageGridRow In nodes
                ' The same untranslated-only filter as in the other sections.
                If Not OnlySelectedStatus OrElse mUntranslatedIds.Contains(itm.StringId) Then

                    Log("Resource {0} at line number {1}", itm.FullName, Line)

                    Dim sid As IStringID = MLProject.TranslationStore.GetStringID(itm.StringId)

                    ' write line
                    ExlSheet.Cells(Line, enumWorksheetColumns.wcLocation) = String.Format("{0}, Resource {1}", itm.RelativeComponentName, itm.FullName)
                    If sid IsNot Nothing Then
                        ExlSheet.Cells(Line, enumWorksheetColumns.wcComment) = sid.Comment
                    End If
                    ExlSheet.Cells(Line, enumWorksheetColumns.wcStringId) = itm.StringId
                    ExlCells = ExlSheet.Cells(Line, enumWorksheetColumns.wcLocation)
                    ' Resource rows get their own location fill colour.
                    ExlCells.Interior.Color = OLECvt.ToOleColor(System.Drawing.Color.FromArgb(255, 204, 153, 255))
                    If mUsageMap.Item(itm.StringId) = 1 Then
                        ExlSheet.Cells(Line, enumWorksheetColumns.wcMultiple) = MLString.ml_string(146, "No")
                    Else
                        ExlSheet.Cells(Line, enumWorksheetColumns.wcMultiple) = MLString.ml_string(145, "Yes")
                        ExlCells = ExlSheet.Cells(Line, enumWorksheetColumns.wcMultiple)
                        ExlCells.Interior.Color = OLECvt.ToOleColor(System.Drawing.Color.FromArgb(255, 204, 255, 255))
                    End If
                    For Each ml As MyCultureInfo In MLProject.Languages
                        If ml.Selected Then
                            LangCol = ml.ExcelColumn
                            Dim Language As String = ml.IetfTag ' abbreviation of language
                            ' Lookup and fallback follow the same rules as in ExportControls.
                            trans = MLProject.TranslationStore.TranslationForIDAndLang(itm.StringId, Language)
                            If trans Is Nothing Then
                                If UseResourceFallback Then
                                    Dim langFallback As String = ml(MLProject)
                                    If langFallback.Length > 0 Then
                                        trans = MLProject.TranslationStore.TranslationForIDAndLang(itm.StringId, langFallback)
                                    End If
                                End If
                            End If
                            Dim Text As String
                            If trans IsNot Nothing OrElse UseResourceFallback Then
                                If trans IsNot Nothing Then
                                    Text = trans.Text
                                Else
                                    Text = itm.OriginalText
                                End If
                                If Text.Length > 0 Then
                                    If UseEscapeSequences Then
                                        Text = Escape(Text, enumProgrammingLanguage.clExcelExport, False)
                                    End If
                                    ' The same leading-apostrophe rule as in ExportControls.
                                    Select Case Text(0)
                                        Case "'"c, "="c
                                            Text = "'" & Text
                                            Log("Leading inverted comma added for Excel")
                                        Case Else
                                            If Char.IsDigit(Text(0)) Then
                                                Text = "'" & Text
                                                Log("Leading inverted comma added for Excel")
                                            End If
                                    End Select
                                End If
                                Log("Cell ({0},{1}) = {2}", Line, LangCol, Text)
                                ExlSheet.Cells(Line, LangCol) = Text
                                If UseBackgroundColour Then
                                    If Not trans Is Nothing Then
                                        ExlCells = ExlSheet.Cells(Line, LangCol)
                                        ExlCells.Interior.Color = OLECvt.ToOleColor(GetStatusColourExcel(trans.Status))
                                    End If
                                End If
                            End If
                            ' Each selected language cell is bordered, unlocked and wrapped, even
                            ' when empty.
                            ExlCells = ExlSheet.Cells(Line, LangCol)
                            ExlCells.Borders(7).LineStyle = 1 ' xlLEft
                            ExlCells.Locked = False
                            ExlCells.WrapText = True
                        End If
                    Next
                    'formatting of last column of each string
                    ExlCells.Borders(10).LineStyle = 1 'xlright
                    ' Applied to the last language cell of the row, as in ExportControls.
                    ExlCells.Locked = False
                    ExlCells.WrapText = True

                    ' Advancing the shared counter keeps the row numbering continuous to the end
                    ' of the sheet.
                    Line += 1
                End If
                cnt += 1
                ' Progress counts every resource node, including those skipped by the filter.
                RaiseEvent ProgressValue(cnt)
            Next


        End If 'Resources

    End Sub


End Class
