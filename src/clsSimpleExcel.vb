' Reads and writes a single-worksheet translation layout. Row 1 holds language names and row 2
' language identifiers. Column 1 holds string IDs, starting at the first numeric row.
' CheckWorksheetFormat recognises such a sheet, and GetLanguagesFromWorksheet turns its header
' cells into import candidates that carry their column numbers. ImportFromWorksheet then walks the
' ID rows for each selected candidate and stores the texts in the project. ExportToWorksheet opens
' or creates the workbook and sheet, lets ExportToOpenWorkbook fill it, and then saves and closes
' the file; the workbook-level members of the interface do nothing.
Imports Wintellect.PowerCollections

Partial Friend Class clsSimpleExcel
    Implements ifSpreadsheet

    ''' <summary>
    ''' Classifies a header row by how its first recognisable cell names a language: either as an
    ''' integer locale ID or as a culture name that CultureInfo can resolve.
    ''' </summary>
    Private Enum enumLineType
        ltUnknown = 0
        ltLocaleId = 1
        ltIetfTag = 2
    End Enum

    ''' <summary>
    ''' Export writes IETF tags into row 2 by default; setting ExportIetfTag to False makes it write
    ''' project language IDs instead.
    ''' </summary>
    Public Sub New()
        mExportIetfTag = True
    End Sub

    ''' <summary>
    ''' Import and export raise these events: ProgressInit sets the range, ProgressValue reports the
    ''' count reached so far, and ProgressText names the current step.
    ''' </summary>
    Public Event ProgressText(ByVal Text As String) Implements ifSpreadsheet.ProgressText

    Public Event ProgressInit(ByVal Value As Integer, ByVal Max As Integer) Implements ifSpreadsheet.ProgressInit

    Public Event ProgressValue(ByVal Value As Integer) Implements ifSpreadsheet.ProgressValue

    ''' <summary>
    ''' Both flags report False, so a sheet is treated as one worksheet holding one project.
    ''' </summary>
    Public ReadOnly Property MultipleWorksheet() As Boolean Implements ifSpreadsheet.MultipleWorksheet
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property MultipleProject() As Boolean Implements ifSpreadsheet.MultipleProject
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ifSpreadsheet.Name
        Get
            ' The display name is looked up through MLString, with "Simple" as the default text.
            Return MLString.ml_string(1540, "Simple")
        End Get
    End Property

    ''' <summary>
    ''' Returns True only if column 1 has an unbroken run of numeric values from its first numeric
    ''' row down to LastRow, and some row above that run has a recognisable language cell and no
    ''' "Project" cell. In every other case the initial False assignment is the result.
    ''' </summary>
    Public Function CheckWorksheetFormat(ByVal Sheet As Object) As Boolean Implements ifSpreadsheet.CheckWorksheetFormat
        ' In the simple format the first column contains the string_id, followed by columns with translations
        ' Comments are in the last column. 
        ' Column 1 contains string IDs which should be entered all at once. 
        ' Row 1 contains language names
        ' Row 2 contains ietf tags

        Dim lngStringIdColumn As Integer
        Dim lngCommentColumn As Integer
        Dim lngIdColumn As Integer
        Dim i, j As Integer
        Dim strText As String

        Dim fOk As Boolean
        Dim lngFirstLangRow As Integer
        Dim fFound As Boolean
        Dim lngFirstIeftLine As Integer
        Dim x As Object
        Dim inyColumn(,) As Object
        Dim fIsNumeric As Boolean
        Dim enmLineType As enumLineType
        Dim fEmptyConsistent As Boolean

        fOk = True

        CheckWorksheetFormat = False

        lngIdColumn = 1

        ' The header scan runs through columns 2 up to and including the column that LastColumn
        ' returns.
        lngCommentColumn = LastColumn(Sheet)


        lngFirstLangRow = 0
        ' Finds the first row whose column-1 value is numeric; every later row down to LastRow
        ' must be numeric too. Example: with headers in rows 1 and 2 and the first ID in row 3,
        ' lngFirstLangRow becomes 3 and only rows 1 and 2 are checked as headers.
        For i = 1 To LastRow(Sheet)
            x = Sheet.Cells(i, 1)
            fIsNumeric = IsNumeric(x.Value)
            If lngFirstLangRow = 0 Then
                If fIsNumeric Then
                    lngFirstLangRow = i
                End If
            Else
                If Not fIsNumeric Then
                    fOk = False
                    Exit For
                End If
            End If
        Next

        ' A sheet without any numeric value in column 1 is rejected.
        If fOk AndAlso lngFirstLangRow = 0 Then
            fOk = False
        End If

        If fOk Then
            ' Next make sure that languages are defined in one of the formats
            ' by id and ietf_tag

            For i = 1 To lngFirstLangRow - 1

                ' Skipping empty line
                enmLineType = enumLineType.ltUnknown
                ' fEmptyConsistent becomes False only when a "Project" cell is found, and that
                ' rules out the whole row.
                fEmptyConsistent = True

                For j = 2 To lngCommentColumn
                    x = Sheet.Cells(i, j)
                    strText = x.Text

                    ' A "Project" heading, compared case-insensitively after trimming, marks a
                    ' layout this class does not import, so the row cannot qualify.
                    If String.Compare(strText.Trim, "Project", True) = 0 Then
                        ' Projects need to be imported for each project separately
                        fEmptyConsistent = False
                        Exit For
                    End If

                    If strText.Trim.Length > 0 Then
                        ' Once a row's type is known, Continue For skips the parsing below. Only
                        ' the first recognisable cell is parsed, and later cells are still tested
                        ' for the "Project" heading above.
                        Select Case enmLineType
                            Case enumLineType.ltUnknown
                                ' First cell decides about type of languages
                            Case enumLineType.ltLocaleId
                                ' If this column defined by Id then 
                                ' all other columns must also be defined by Id
                                Continue For

                            Case enumLineType.ltIetfTag
                                ' If this column defined by name then 
                                ' all other columns must also be defined by name
                                Continue For

                            Case Else
                                Continue For
                        End Select

                        Dim lngLcid As Integer
                        Dim cinfLang As Globalization.CultureInfo

                        ' Any integer counts as a locale ID here without a check that it exists.
                        ' Other text must resolve through GetCultureInfo, whose exception is
                        ' swallowed, so an unknown name just leaves the type unset. Example: 1033
                        ' in column 2 of row 2 makes that row ltLocaleId.
                        If Integer.TryParse(strText, lngLcid) Then
                            enmLineType = enumLineType.ltLocaleId
                        Else
                            Try
                                cinfLang = Globalization.CultureInfo.GetCultureInfo(strText)
                            Catch ex As Exception
                                cinfLang = Nothing
                            End Try
                            If cinfLang IsNot Nothing Then
                                enmLineType = enumLineType.ltIetfTag
                            End If
                        End If
                    End If
                Next

                ' The first row that qualifies ends the check with True; rows with no recognisable
                ' cell are passed over.
                If fEmptyConsistent AndAlso enmLineType <> 0 Then
                    ' Found results
                    Return True
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Scans the header rows above the first numeric value in column 1. It returns one item per
    ''' resolved language cell, carrying the culture, whether the project already has it, and the
    ''' cell's column. It returns Nothing if no row ever gets a type.
    ''' </summary>
    Public Function GetLanguagesFromWorksheet(ByVal MLProject As clsProject, _
                                              ByVal Sheet As Object) As List(Of clsImportLangListItem) Implements ifSpreadsheet.GetLanguagesFromWorksheet

        Dim i, j As Integer
        Dim lngStringIdColumn As Integer
        Dim lngCommentColumn As Integer

        Dim strLangName, strLangIetf As String
        Dim strText As String

        Dim blnInProject As Boolean

        Dim fBreakOuterDo As Boolean
        Dim lstLanguages As List(Of clsImportLangListItem)
        Dim lngFirstLangRow As Integer
        Dim fFound As Boolean
        Dim lngFirstIeftLine As Integer
        Dim lineType As enumLineType
        Dim fIsNumeric As Boolean
        Dim x As Object
        Dim inyColumn(,) As Object


        lngStringIdColumn = 1

        lngCommentColumn = LastColumn(Sheet)

        Dim fEmptyConsistent As Boolean

        ' First read all known languages

        ' First find the first line, 
        ' which contains a numeric value in the first column which indicates that it is a language line
        lstLanguages = Nothing

        ' Rows are read from the top until column 1 holds a numeric value, which marks the first
        ' ID row; lineType starts over for each header row.
        For i = 1 To LastRow(Sheet)
            fIsNumeric = IsNumeric(Sheet.Cells(i, 1).Value)
            lineType = enumLineType.ltUnknown

            If fIsNumeric Then
                Exit For
            End If

            ' Each row is scanned for languages

            fEmptyConsistent = True

            For j = 2 To lngCommentColumn
                Dim lngLcid As Integer = 0
                Dim cinfLang As System.Globalization.CultureInfo = Nothing

                x = Sheet.Cells(i, j)
                strText = x.Text

                If strText.Trim.Length = 0 Then
                    ' Empty cells between languages are ignored !
                Else

                    ' Analyse the line to see what type of language refernces are used
                    Select Case lineType
                        ' The first cell that resolves decides the row's type and starts a new
                        ' list, so languages gathered from an earlier locale-ID row are discarded
                        ' when a later row also resolves. An integer that is not a valid LCID
                        ' makes the CultureInfo constructor throw; the cell is then ignored and
                        ' the type stays unknown.
                        Case enumLineType.ltUnknown
                            ' Line types not yet defined

                            If Integer.TryParse(strText, lngLcid) Then
                                Try
                                    cinfLang = New System.Globalization.CultureInfo(lngLcid)
                                    lstLanguages = New List(Of clsImportLangListItem)
                                    lineType = enumLineType.ltLocaleId
                                Catch ex As Exception

                                End Try
                            Else
                                Try
                                    cinfLang = Globalization.CultureInfo.GetCultureInfo(strText)
                                    lstLanguages = New List(Of clsImportLangListItem)
                                    lineType = enumLineType.ltIetfTag
                                Catch ex As Exception
                                End Try
                            End If

                        ' In a locale-ID row, cells that are not integers and integers that are
                        ' not valid LCIDs are skipped.
                        Case enumLineType.ltLocaleId
                            If Integer.TryParse(strText, lngLcid) Then
                                Try
                                    cinfLang = New System.Globalization.CultureInfo(lngLcid)
                                Catch ex As Exception

                                End Try
                            End If
                        ' In a tag row every non-empty cell is looked up as a culture name, and
                        ' names that fail are skipped.
                        Case enumLineType.ltIetfTag
                            Try
                                cinfLang = Globalization.CultureInfo.GetCultureInfo(strText)
                            Catch ex As Exception
                            End Try
                    End Select

                    If cinfLang IsNot Nothing Then

                        ' Membership is tested by the culture's Name, whether the cell gave an
                        ' LCID or a tag.
                        blnInProject = MLProject.Languages.ExistsByIetfTag(cinfLang.Name)


                        ' j becomes the item's ExcelColumn, the column that ImportFromWorksheet
                        ' later reads the texts from.
                        Dim imlLItm As New clsImportLangListItem(cinfLang, blnInProject, j)
                        ' The project's original language is offered but starts unselected.
                        If MLProject.IsOriginalLanguage(cinfLang) Then
                            imlLItm.Selected = False
                        End If

                        lstLanguages.Add(imlLItm)
                    End If
                End If
            Next ' Column

            ' A tag row is taken as final. After a locale-ID row the scan goes on, so a following
            ' tag row replaces its list. Example: "de-DE" in column 2 of row 2 yields one item at
            ' column 2, and the scan stops.
            If lineType = enumLineType.ltIetfTag Then
                Exit For
            End If
        Next ' Lines

        Return lstLanguages

    End Function

    ''' <summary>
    ''' For each selected item, reads that item's column from row 3 to the last used row and applies
    ''' each cell to the ID in column 1: empty cells drop the translation, and other cells are
    ''' stored. New languages are added first and reported through LangAdded. The project name is
    ''' used as the key in OrigIDsForProject for every newly created ID and for each
    ''' original-language ID that is dropped or changed.
    ''' </summary>
    Public Sub ImportFromWorksheet(ByVal MLProject As clsProject, _
                                   ByVal Sheet As Object, _
                                   ByVal UpdateStatusOfAllTexts As Boolean, _
                                   ByVal UseEscapeSequences As Boolean, _
                                   ByVal LanguageList As List(Of clsImportLangListItem), _
                                   ByRef LangAdded As Boolean, _
                                   ByRef OrigIDsForProject As OrderedMultiDictionary(Of String, Integer)) _
                                   Implements ifSpreadsheet.ImportFromWorksheet

        ' Import texts into the project database
        ' The columns for each language do not need to be in the same position in different worksheets

        Dim lngStringIdField As Integer
        Dim lngLangColumn As Integer
        Dim lngProgress As Integer
        Dim lngColumnCount, lngRowCount As Integer
        Dim i As Integer
        Dim lngStringId As Integer
        Dim strText As String
        Dim intCount As Integer
        Dim objUsedRange As Object
        Dim imlLItm As clsImportLangListItem
        Dim CultureInfo As MyCultureInfo
        Dim cinfLang As System.Globalization.CultureInfo
        Dim fLangInDb As Boolean

        Dim lngNewStringsFound As Integer
        Dim intStatus As Integer
        Dim lngColumn As Integer
        Dim blnOriginalLanguage As Boolean

        Dim dctStringIdsWithTexts As OrderedMultiDictionary(Of Integer, clsFormOrControl)

        Try
            ' LangAdded starts False and is set True only when a language is added.
            LangAdded = False

            ' Bulk update mode stays on for the whole import, and the Finally block turns it off
            ' even when the import stops early or throws.
            MLProject.TranslationStore.BulkUpdate = True

            ' The status option is saved to settings before any cell is read.
            AddInSettings.ImportSetStatusOfAllTexts = UpdateStatusOfAllTexts
            AddInSettings.SaveToRegistry()

            ' Row and column counts come from UsedRange, and cells are addressed through it. Sheet
            ' positions and range positions therefore agree only when the used range starts at
            ' cell A1.
            objUsedRange = Sheet.UsedRange
            lngRowCount = CInt(objUsedRange.Rows.Count)
            lngColumnCount = CInt(objUsedRange.Columns.Count)

            ' Get number of selected languages
            ' --------------------------------------------------

            intCount = 0
            ' Only selected items are counted; with none selected nothing is imported, but the
            ' completion text is still raised.
            For Each imlLItm In LanguageList
                If imlLItm.Selected Then
                    intCount += 1
                End If
            Next

            Log("Importing from strings worksheet")
            Log("{0} languages to import", intCount)
            Log("Excel range contains {0} lines and {1} columns", lngRowCount, lngColumnCount)


            ' Import strings for each language
            ' ================================

            If intCount > 0 Then

                lngProgress = 0

                RaiseEvent ProgressText(MLString.ml_string(333, "Importing"))
                ' Progress covers every data row of each selected language, since rows 1 and 2 are
                ' headers. Example: 2 languages and 52 used rows give a maximum of 100.
                RaiseEvent ProgressInit(0, intCount * (lngRowCount - 2))

                ' Maps each string ID to the forms and controls that show it, built from enabled
                ' grid rows. The False argument stores a repeated ID and control pair only once,
                ' and rows with StringId -1 or an unknown component are skipped.
                dctStringIdsWithTexts = New OrderedMultiDictionary(Of Integer, clsFormOrControl)(False)

                Dim lstActiveRecords As List(Of clsLanguageGridRow)
                lstActiveRecords = GetEnabledNodesForProjectAllGrids(MLProject)

                Dim itmGridRow As clsLanguageGridRow
                Dim itmFormOrControl As clsFormOrControl

                For Each itmGridRow In lstActiveRecords
                    If itmGridRow.StringId <> -1 Then
                        itmFormOrControl = MLProject.FormsAndControls.FindByInternalName(itmGridRow.ComponentName)
                        If itmFormOrControl IsNot Nothing Then
                            dctStringIdsWithTexts.Add(itmGridRow.StringId, itmFormOrControl)
                        End If
                    End If
                Next

                For Each imlLItm In LanguageList
                    If imlLItm.Selected Then

                        CultureInfo = Nothing

                        ' InProject comes from the item list; any other language is first added to
                        ' the project database under a culture built from its tag.
                        If imlLItm.InProject Then
                            ' Use existing project language for import
                            CultureInfo = MLProject.Languages.GetByIetfTag(imlLItm.IetfTag)
                        Else
                            ' Add new project language to project
                            cinfLang = New System.Globalization.CultureInfo(imlLItm.IetfTag)
                            CultureInfo = New MyCultureInfo(cinfLang)

                            MLProject.Languages.AddToPdb(CultureInfo, MLProject.TranslationStore)
                            LangAdded = True

                        End If

                        ' The original language is tracked so that its dropped or changed IDs can
                        ' be reported through OrigIDsForProject.
                        blnOriginalLanguage = MLProject.IsOriginalLanguage(imlLItm.IetfTag)

                        ' Language column contains texts in all languages
                        lngLangColumn = imlLItm.ExcelColumn

                        ' The column's row-1 heading is shown as the progress text for this
                        ' language.
                        strText = CStr(objUsedRange.Cells(1, lngLangColumn).Value)

                        LogHorizontalLine()
                        Log("Importing texts from column {0}, Language {1}", lngLangColumn, CultureInfo.IetfTag)
                        LogHorizontalLine()

                        RaiseEvent ProgressText(strText)

                        ' Data starts at row 3. Column 1 is converted with CInt, so an ID cell
                        ' that is not numeric throws and ends the import, while Finally still
                        ' resets bulk mode. Texts come from the cell's Text, the value as Excel
                        ' displays it.
                        For i = 3 To lngRowCount

                            lngStringId = CInt(objUsedRange.Cells(i, 1).Value)
                            strText = CStr(objUsedRange.Cells(i, lngLangColumn).Text)

                            Log("StringID {0}: {1}", lngStringId, strText)

                            If strText.Length = 0 Then
                                ' An empty cell removes the translation, and the ID is reported
                                ' only when DropText returns True.
                                If MLProject.DropText(lngStringId, CultureInfo) Then
                                    If blnOriginalLanguage Then
                                        OrigIDsForProject.Add(MLProject.ProjectName, lngStringId)
                                    End If
                                End If
                            Else

                                ' If the string ID is new to the project, then add it to the database
                                If MLProject.TranslationStore.GetStringID(lngStringId) Is Nothing Then
                                    Log("Adding new StringID {0} to project database", lngStringId)
                                    ' A new ID is created and immediately filled from the columns
                                    ' of every unselected language the project already has, then
                                    ' reported as new.
                                    MLProject.TranslationStore.NewStringID(lngStringId)

                                    For Each imlLI In LanguageList
                                        If imlLI.Selected = False Then
                                            If imlLI.InProject Then
                                                Dim cinf As MyCultureInfo
                                                Dim lngCol As Integer
                                                Dim strTxt As String

                                                cinf = MLProject.Languages.GetByIetfTag(imlLI.IetfTag)

                                                lngCol = imlLI.ExcelColumn

                                                strTxt = CStr(objUsedRange.Cells(i, lngCol).Text)

                                                MLProject.StoreText(lngStringId, cinf, strTxt, ITranslation.enumTranslationStatus.tsExcelImport)
                                            End If
                                        End If
                                    Next
                                    OrigIDsForProject.Add(MLProject.ProjectName, lngStringId)
                                End If


                                ' Escape sequences are decoded before storing, which reverses the
                                ' escaping that export applies when the same option is used.
                                If UseEscapeSequences Then
                                    strText = UnEscape(strText, enumProgrammingLanguage.clExcelExport, False)
                                End If

                                intStatus = MLProject.StoreText(lngStringId, CultureInfo, strText, ITranslation.enumTranslationStatus.tsExcelImport)

                                ' A Cancelled status stops the import at once, skipping the rest
                                ' of this column and every later language; bulk mode is still
                                ' reset in Finally.
                                If intStatus = ITranslationStore.AddTranslationStatus.Cancelled Then
                                    RaiseEvent ProgressText(String.Format(MLString.ml_string(800, "Limited to {0} strings in the unlicensed version"), 100))
                                    Log("Aborting excel import. Limit reached in unlicensed version")
                                    Exit Sub
                                End If

                                ' Only a status other than IdenticalText marks the mapped forms
                                ' and controls dirty for this language and reports
                                ' original-language IDs.
                                If intStatus <> ITranslationStore.AddTranslationStatus.IdenticalText Then

                                    ' The Gui shows the language for the selected screen or control only
                                    ' It should therefore be marked as changed even if the text is not changed

                                    For Each itmFormOrControl In dctStringIdsWithTexts(lngStringId)
                                        itmFormOrControl.SetDirtyLanguage(imlLItm.IetfTag)
                                    Next

                                    If blnOriginalLanguage Then
                                        OrigIDsForProject.Add(MLProject.ProjectName, lngStringId)
                                    End If
                                End If

                            End If
                            ' Progress advances once per data row, whatever happened to the cell.
                            lngProgress += 1
                            RaiseEvent ProgressValue(lngProgress)
                        Next
                    End If
                Next
            End If

            ' Raised also when no language was selected.
            RaiseEvent ProgressText(MLString.ml_string(337, "Import complete"))
        Finally
            MLProject.TranslationStore.BulkUpdate = False
        End Try
    End Sub

    ''' <summary>
    ''' Writes the selected languages into a worksheet of DestinationFile and saves it, returning
    ''' True only when a save succeeded. With no language selected, nothing is written and False is
    ''' returned.
    ''' </summary>
    Public Function ExportToWorksheet(ByVal MLProject As clsProject, _
                                      ByVal ExcelApp As Object, _
                                      ByVal DestinationFile As String, _
                                      ByVal WorksheetName As String, _
                                      ByVal UseResourceFallback As Boolean, _
                                      ByVal OnlySelectedStatus As Boolean, _
                                      ByVal UseBackgroundColour As Boolean, _
                                      ByVal UseEscapeSequences As Boolean, _
                                      ByVal ExportNonSelectedTexts As Boolean) _
                                      As Boolean _
                                      Implements ifSpreadsheet.ExportToWorksheet

        Dim wksExl As Object = Nothing
        Dim bkkExl As Object = Nothing
        Dim blnNewWorkbook As Boolean
        Dim i As Integer
        Dim strInvalidWorksheetChars As String
        Dim chrInvalid As Char
        Dim fSuccess As Boolean
        Dim strVersion As String
        Dim dotpos As Integer
        Dim intExcelVersion As Integer

        Try
            Log("Excel simple format export started")

            If MLProject.Languages.AnySelected Then

                ' Prepare the worksheetname
                ' -----------------------------------------------------------------------------------
                ' Replace characters in worksheet name which are invalid in an excel file

                WorksheetName = Left(WorksheetName, 31)

                ' Invalid Microsoft Excel Sheet Names Characters   : : \ / ? * [ ]

                strInvalidWorksheetChars = ":\/?*[]"
                For i = 0 To strInvalidWorksheetChars.Length - 1
                    chrInvalid = strInvalidWorksheetChars.Chars(i)
                    WorksheetName = WorksheetName.Replace(chrInvalid, " "c)
                Next



                ' Get empty workbook 
                ' -----------------------------------------------------------------------------------

                If IO.File.Exists(DestinationFile) Then
                    blnNewWorkbook = False

                    bkkExl = ExcelApp.Workbooks.Open(DestinationFile)

                    Dim xlsImp As New clsStructuredExcel

                    ' If clsStructuredExcel accepts the workbook, the export stops here and
                    ' Finally closes the file without saving.
                    If xlsImp.CheckWorkbookFormat(bkkExl, Nothing) Then
                        clsMessage.ShowMessage(MLString.ml_string(2186, "This excel file already contains translations in the 3-Worksheet structured format.") & vbCrLf & _
                                                    MLString.ml_string(2187, "Either choose a different filename or delete the existing file first."), _
                                               System.Windows.Forms.MessageBoxButtons.OK, _
                                               System.Windows.Forms.MessageBoxIcon.None, _
                                               System.Windows.Forms.MessageBoxDefaultButton.Button1)
                        Return False
                    End If

                    ' Check whether worksheet exists
                    Try
                        Log("Try to open existing worksheet {0}", WorksheetName)
                        ' Any error while fetching the sheet by name is treated as "sheet not
                        ' present" by the Catch below.
                        wksExl = bkkExl.Worksheets.Item(WorksheetName)

                        ' worksheet already exists. Delete all cells
                        wksExl.Cells.Clear()

                    Catch
                        ' Woksheet doesn't exist so far
                        Log("Add new worksheet {0}", WorksheetName)
                        wksExl = bkkExl.Worksheets.Add
                        wksExl.Name = WorksheetName
                    End Try
                Else
                    Log("Create new workbook {0}", DestinationFile)
                    Log("Worksheet name {0}", WorksheetName)
                    blnNewWorkbook = True

                    ' A new workbook is created with a single worksheet, and that sheet receives
                    ' the export.
                    bkkExl = ExcelApp.Workbooks.Add(XlWBATemplate.xlWBATWorksheet)

                    wksExl = bkkExl.ActiveSheet

                    wksExl.Name = WorksheetName
                End If

                ' Export Translations
                ' ------------------------------------------------------------------------------------------

                ExportToOpenWorkbook(MLProject, wksExl, _
                                     UseResourceFallback, _
                                     OnlySelectedStatus, _
                                     UseBackgroundColour, _
                                     UseEscapeSequences)


                wksExl = Nothing

                ' Workbook events stay off while saving, and Finally turns them back on.
                ExcelApp.EnableEvents = False

                If blnNewWorkbook Then
                    Try
                        ' Turning off CheckCompatibility keeps Excel's compatibility checker from
                        ' running on save; failure to set it is ignored.
                        bkkExl.CheckCompatibility = False
                    Catch ex As Exception

                    End Try

                    ' The major version is the text before the first dot or comma. Example: "16.0"
                    ' gives dotpos 2 and version 16, so the file is saved as xlExcel8, while a
                    ' version below 12 uses xlWorkbookNormal. A string without a separator is
                    ' converted whole.
                    strVersion = ExcelApp.Version
                    dotpos = strVersion.IndexOfAny(".,".ToCharArray)

                    If dotpos > 0 Then
                        strVersion = strVersion.Substring(0, dotpos)
                    End If

                    intExcelVersion = CInt(strVersion)

                    Log("Writing new Excel file {0}", DestinationFile)

                    Try
                        If intExcelVersion < 12 Then
                            bkkExl.SaveAs(DestinationFile, XlFileFormat.xlWorkbookNormal)
                        Else
                            bkkExl.SaveAs(DestinationFile, XlFileFormat.xlExcel8)
                        End If
                        fSuccess = True
                    Catch ex As System.Runtime.InteropServices.COMException
                        fSuccess = False
                    End Try
                Else
                    Log("Saving to existing Excel file")
                    Try
                        bkkExl.Save()
                        fSuccess = True
                    Catch ex As System.Runtime.InteropServices.COMException
                        fSuccess = False
                    End Try
                End If

                If Not fSuccess Then
                    clsMessage.ShowMessage(String.Format(MLString.ml_string(2188, "Failed to write Excel file{0}{1}{0}This might mean that it is write protected, or that you cancelled the operation."), vbCrLf, DestinationFile), _
                                           System.Windows.Forms.MessageBoxButtons.OK, _
                                           System.Windows.Forms.MessageBoxIcon.None, _
                                           System.Windows.Forms.MessageBoxDefaultButton.Button1)
                End If

            End If

        Finally
            ' ----------------------------------------------------------------------------
            ' Close new workbook or exit file
            ' ----------------------------------------------------------------------------
            wksExl = Nothing

            ' The workbook is closed without saving further changes on every path, including the
            ' early return and errors.
            If bkkExl IsNot Nothing Then
                bkkExl.Close(False)
                bkkExl = Nothing
            End If
            ExcelApp.EnableEvents = True
        End Try

        ' fSuccess stays False unless a save succeeded.
        Return fSuccess

    End Function

    ''' <summary>
    ''' Always returns False, so this format is never matched at workbook level.
    ''' </summary>
    Public Function CheckWorkbookFormat(ByVal Book As Object, ByVal Sheet As Object) As Boolean Implements ifSpreadsheet.CheckWorkbookFormat
        ' This format does not support multiple sheets

        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing, meaning no workbook-level language list.
    ''' </summary>
    Public Function GetLanguagesFromWorkbook(ByVal MLProject As clsProject, ByVal Book As Object) As List(Of clsImportLangListItem) Implements ifSpreadsheet.GetLanguagesFromWorkbook
        ' This format does not support multiple sheets
        Return Nothing
    End Function

    ''' <summary>
    ''' Does nothing and leaves LangAdded and OrigIDsForProject untouched.
    ''' </summary>
    Public Sub ImportFromWorkbook(ByVal MLProject As clsProject, _
                                  ByVal Book As Object, _
                                  ByVal UpdateStatusOfAllTexts As Boolean, _
                                  ByVal UseEscapeSequences As Boolean, _
                                  ByVal LanguageList As List(Of clsImportLangListItem), _
                                  ByRef LangAdded As Boolean, _
                                  ByRef OrigIDsForProject As OrderedMultiDictionary(Of String, Integer)) Implements ifSpreadsheet.ImportFromWorkbook

        ' This format does not support multiple sheets

    End Sub

    ''' <summary>
    ''' ExportToOpenWorkbook reads this flag to decide what goes into row 2; the constructor sets it
    ''' to True.
    ''' </summary>
    Private mExportIetfTag As Boolean
    Friend Property ExportIetfTag() As Boolean
        Get
            Return mExportIetfTag
        End Get
        Set(ByVal value As Boolean)
            mExportIetfTag = value
        End Set
    End Property

End Class
