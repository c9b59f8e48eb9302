' Reads and writes translations for several projects in a single worksheet. Row 1 holds "ID" and
' "Project" headers, followed by one column per language tag and a "Comment" column.
' CheckWorksheetFormat validates that layout and GetLanguagesFromWorksheet turns the header into a
' language list. ImportFromWorksheet then groups the data rows by the project name in column 2 and
' stores each cell into the matching loaded project. ExportToWorksheet opens or creates the file
' and calls ExportToOpenWorkbook, which writes every active project's rows one after another in
' the same layout. The Excel column of each language is kept on the language objects, and the row
' loops read it from there.
Imports System.Globalization

''' <summary>
''' Class to cope with the "simple" multiple project template, which uses
''' 1 worksheet with a list of all projects, ID and language translations in
''' separate columns.
''' </summary>
''' <remarks></remarks>
Friend Class clsMultipleProjectSimpleExcel
	Implements ifSpreadsheet

	''' <summary>
	''' Raised during import and export: ProgressText names the current project or the final status,
	''' ProgressInit resets the range per project, and ProgressValue counts the rows done.
	''' </summary>
	Public Event ProgressText(ByVal Text As String) Implements ifSpreadsheet.ProgressText
	Public Event ProgressInit(ByVal MinValue As Integer, ByVal MaxValue As Integer) Implements ifSpreadsheet.ProgressInit
	Public Event ProgressValue(ByVal Value As Integer) Implements ifSpreadsheet.ProgressValue

	''' <summary>
	''' All projects share one sheet, so the workbook-level members below are not used for this
	''' format.
	''' </summary>
	Public ReadOnly Property MultipleWorksheet() As Boolean Implements ifSpreadsheet.MultipleWorksheet
		Get
			Return False
		End Get
	End Property

	Public ReadOnly Property MultipleProject() As Boolean Implements ifSpreadsheet.MultipleProject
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
	''' Accepts a sheet only if the first two headers are exactly "ID" and "Project"
	''' (case-insensitive). Every further header must be "Comment" or a culture name that .NET
	''' recognises. Every non-blank cell in column 1 below the header must be numeric.
	''' </summary>
	Public Function CheckWorksheetFormat(ByVal Sheet As Object) As Boolean Implements ifSpreadsheet.CheckWorksheetFormat
        ' The header scan runs to the last used column and the ID scan runs to the last used row.
        Dim NumCols As Integer = LastColumn(Sheet)
        Dim NumRows As Integer = LastRow(Sheet)

        With Sheet
            Dim Str As String
            Dim i As Integer
            Dim j As Integer

            ' Check for key.
            Str = .Cells(1, 1).Text
            If String.Compare(Str, "ID", True) <> 0 Then
                Return False
            End If

            ' Check for Project
            Str = .Cells(1, 2).Text
            If String.Compare(Str, "Project", True) <> 0 Then
                Return False
            End If

            For i = 3 To NumCols
                Str = .Cells(1, i).Text
                ' "Comment" may sit in any column from 3 on. Every other header must resolve to a
                ' culture.
                If String.Compare(Str, "Comment", True) <> 0 Then
                    Dim objCulture As System.Globalization.CultureInfo
                    Try
                        ' GetCultureInfo throws for an unknown name. The Catch turns that into
                        ' Nothing, so a header such as "xx-nonsense" makes the whole sheet fail
                        ' the check.
                        objCulture = System.Globalization.CultureInfo.GetCultureInfo(Str)
                    Catch ex As Exception
                        objCulture = Nothing
                    End Try
                    If objCulture Is Nothing Then
                        Return False
                    End If
                End If
            Next i

            ' Check for integer ID
            For j = 2 To NumRows
                ' Blank ID cells are tolerated here. Only cells that contain something must be
                ' numeric.
                Str = .Cells(j, 1).Text
                If Str.Length <> 0 Then
                    If Not IsNumeric(.Cells(j, 1).Value) Then
                        Return False
                    End If
                End If
            Next

            Return True
        End With
    End Function

	''' <summary>
	''' Builds one import item per language header from column 3 onward, skipping empty cells and
	''' "Comment". Each item records its column index, which the import later uses to read the
	''' cells. A header that CultureInfo rejects is dropped silently instead of failing the whole
	''' list.
	''' </summary>
	Public Function GetLanguagesFromWorksheet(ByVal MLProject As clsProject, ByVal Sheet As Object) As List(Of clsImportLangListItem) Implements ifSpreadsheet.GetLanguagesFromWorksheet
		Dim i As Integer
		Dim LangList As New List(Of clsImportLangListItem)

		With Sheet
			Dim Str As String

			For i = 3 To LastColumn(Sheet)
				Str = .Cells(1, i).Text
				If Str.Length > 0 Then
					If String.Compare(Str, "Comment", True) <> 0 Then

						Dim blnInAddIn As Boolean
						Dim LangInfo As CultureInfo

						' Records whether the tag is among the languages the add-in already knows.
						' This flag is passed into the item.
						blnInAddIn = ActiveLanguages.ExistsByIetfTag(Str)
						Try
							LangInfo = New CultureInfo(Str)

							Dim Item As New clsImportLangListItem(LangInfo, blnInAddIn, i)
							' The original language stays in the list but is deselected. During
							' import, unselected columns are only used to seed the text of newly
							' created string IDs.
							If MLProject.IsOriginalLanguage(LangInfo) Then
								' Don't select languages which may be
								' in the project but is the Original Language
								Item.Selected = False
							End If
							LangList.Add(Item)
						Catch ex As Exception
							' ignore exceptions
						End Try
					End If
				End If
			Next
		End With

		Return LangList
	End Function

	''' <summary>
	''' Imports every data row into the loaded project whose name matches column 2. Each selected
	''' language column becomes a stored translation, and an empty cell drops any existing
	''' translation. LangAdded reports whether any language had to be created. OrigIDsForProject
	''' must be an existing instance; it collects, per project name, the IDs whose original-language
	''' text was created, changed or dropped.
	''' </summary>
	Public Sub ImportFromWorksheet(ByVal NotUsedProjectParam As clsProject, _
							ByVal Sheet As Object, _
							ByVal UpdateStatusOfAllTexts As Boolean, _
							ByVal UseEscapeSequences As Boolean, _
							ByVal LanguageList As List(Of clsImportLangListItem), _
							ByRef LangAdded As Boolean, _
							ByRef OrigIDsForProject As Wintellect.PowerCollections.OrderedMultiDictionary(Of String, Integer)) Implements ifSpreadsheet.ImportFromWorksheet

		Dim r As Integer
		Dim j As Integer
		Dim ID As Integer
		Dim Text As String
		Dim Key As String
		Dim objProject As clsProject
		Dim objLang As MyCultureInfo
		Dim Status As ITranslationStore.AddTranslationStatus
		Dim NumRows As Integer
		Dim dictIDsForProject As Wintellect.PowerCollections.OrderedMultiDictionary(Of String, Integer)
		Dim LanguagesToAdd As List(Of MyCultureInfo)
		Dim blnHasData As Boolean

		Log("Multiple project simple excel import started")
		LangAdded = False

		' UpdateStatusOfAllTexts is used here only by persisting it into the settings before the
		' import begins.
		AddInSettings.ImportSetStatusOfAllTexts = UpdateStatusOfAllTexts
		AddInSettings.SaveToRegistry()

		' List of ProjectName keys, accessing all IDs for the project
		dictIDsForProject = New Wintellect.PowerCollections.OrderedMultiDictionary(Of String, Integer)(False)

		' Rows are grouped by project name. For example, rows 2 and 3 with "ProjA" and row 4 with
		' "ProjB" give ProjA → {2, 3} and ProjB → {4}. Each project is then handled with its own
		' row set.
		With Sheet
			NumRows = LastRow(Sheet)
			' we have to search whole screen for project names: that has to
			' play the role of the key in dictIDsForProject
			For r = 2 To NumRows
				' The exact cell text is the key, so names differing only in case form separate
				' groups. Each group still matches the same project in the case-insensitive lookup
				' below.
				Key = .Cells(r, 2).Text
				dictIDsForProject.Add(Key, r)
			Next r

		For Each X In dictIDsForProject
            Key = X.Key
            Dim CheckKey As String = Key.ToUpper
            ' Upper-casing both sides makes "proja" in the sheet match a project named "ProjA".
            objProject = ActiveProjects.Find(Function(mlp) mlp.ProjectName.ToUpper = CheckKey)
            If objProject Is Nothing Then
                Log("Not importing project {0}", Key)
                ' A project name that isn't loaded is reported and its rows are skipped. The other
                ' projects continue.
                clsMessage.ShowMessage(String.Format(ml_string(2185, "Not importing project {0}"), Key), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            Else
                Log("Importing project {0}", Key)
                Try
                    ' Ensure events (especially languageadded) are disabled
                    objProject.TranslationStore.BulkUpdate = True

                    ' Find out if texts are available for each language in this project
                    ' and if so create language in the project
                    LanguagesToAdd = New List(Of MyCultureInfo)
                    ' Only selected columns are imported. A language the project lacks is added
                    ' only if at least one of this project's rows has text in its column, so empty
                    ' columns never create languages.
                    For Each objImportLang As clsImportLangListItem In LanguageList
                        If objImportLang.Selected Then
                            objLang = objProject.Languages.GetByIetfTag(objImportLang.IetfTag)
                            If objLang Is Nothing Then
                                ' See if there is any data in the file for that language
                                blnHasData = False
                                For Each r In X.Value
                                    If .Cells(r, objImportLang.ExcelColumn).Text.Length > 0 Then
                                        blnHasData = True
                                        Exit For
                                    End If
                                Next
                                If blnHasData Then
                                    Dim NewCulture As System.Globalization.CultureInfo
                                    Try
                                        NewCulture = New System.Globalization.CultureInfo(objImportLang.IetfTag)
                                    Catch ex As Exception
                                        Log("Failed to create CultureInfo object for {0}", objImportLang.IetfTag)
                                        ' An invalid tag skips just this language column and moves
                                        ' on to the next import item.
                                        Continue For
                                    End Try
                                    Log("Adding language {0} to project {1}", objImportLang.IetfTag, Key)
                                    objLang = New MyCultureInfo(NewCulture)
                                    objProject.Languages.AddToPdb(objLang, objProject.TranslationStore)
                                    LangAdded = True
                                End If
                            End If
                            ' objLang is Nothing only when the language was missing and had no
                            ' data or could not be created. In that case the column is ignored for
                            ' this project.
                            If objLang IsNot Nothing Then
                                ' The sheet's column is written onto the project's language object
                                ' so the row loop below can read the cell directly.
                                objLang.ExcelColumn = objImportLang.ExcelColumn
                                LanguagesToAdd.Add(objLang)
                            End If
                        End If
                    Next

                    Log("{0} lines and {1} languages to import", X.Value.Count, LanguagesToAdd.Count)

                    If LanguagesToAdd.Count > 0 Then
                        ' Then we should link texts to forms
                        j = 0
                        RaiseEvent ProgressText(Key)
                        RaiseEvent ProgressInit(0, X.Value.Count)

                        ' Make a map of all forms and controls
                        Dim objIDToImplementationMap As Wintellect.PowerCollections.OrderedMultiDictionary(Of Integer, clsFormOrControl) = New Wintellect.PowerCollections.OrderedMultiDictionary(Of Integer, clsFormOrControl)(False)
                        Dim objIDs As List(Of clsLanguageGridRow) = GetEnabledNodesForProjectAllGrids(objProject)

                        For Each objID As clsLanguageGridRow In objIDs
                            If objID.StringId <> -1 Then
                                Dim objFC As clsFormOrControl = objProject.FormsAndControls.FindByInternalName(objID.ComponentName)
                                If objFC IsNot Nothing Then
                                    objIDToImplementationMap.Add(objID.StringId, objFC)
                                End If
                            End If
                        Next

                        For Each ExcelRow In X.Value
                            ' Column 1 supplies the numeric string ID, which CheckWorksheetFormat
                            ' has required to be numeric.
                            ID = .Cells(ExcelRow, 1).Value
                            For Each objLang In LanguagesToAdd
                                Dim blnIsOriginalLang As Boolean = objProject.IsOriginalLanguage(objLang)

                                Text = .Cells(ExcelRow, objLang.ExcelColumn).Text
                                If Text.Length = 0 Then
                                    Log("StringID {0}: <empty>", ID)
                                Else
                                    Log("StringID {0}: {1}", ID, Text)
                                End If

                                If Text.Length = 0 Then
                                    ' Any text into any language to drop?
                                    If objProject.DropText(ID, objLang) Then
                                        If blnIsOriginalLang Then
                                            OrigIDsForProject.Add(Key, ID)
                                        End If
                                    End If
                                Else

                                    ' If String ID is not known to the translation store,
                                    ' add it with the Original text in the first language
                                    ' where found
                                    If objProject.TranslationStore.GetStringID(ID) Is Nothing Then
                                        ' A new ID receives its text from the unselected columns,
                                        ' normally the deselected original language, provided the
                                        ' project has that language. This happens before the
                                        ' selected language's translation is stored.
                                        Log("Adding new StringID {0} to project database", ID)
                                        objProject.TranslationStore.NewStringID(ID)
                                        For Each objImportLang As clsImportLangListItem In LanguageList
                                            If Not objImportLang.Selected Then
                                                Dim objOrigLang As MyCultureInfo = objProject.Languages.GetByIetfTag(objImportLang.IetfTag)
                                                If objOrigLang IsNot Nothing Then
                                                    Dim LangColumn As Integer
                                                    Dim TextForOrigLang As String

                                                    LangColumn = objImportLang.ExcelColumn
                                                    TextForOrigLang = .Cells(ExcelRow, LangColumn).Text
                                                    objProject.StoreText(ID, objOrigLang, TextForOrigLang, ITranslation.enumTranslationStatus.tsExcelImport)
                                                End If
                                            End If
                                        Next
                                        ' A newly created ID is always reported as an
                                        ' original-language change for this project.
                                        OrigIDsForProject.Add(Key, ID)
                                    End If

                                    If UseEscapeSequences Then
                                        ' Reverses the escaping that ExportToWorksheet applies
                                        ' with the same setting, so the stored text matches what
                                        ' was exported.
                                        Text = UnEscape(Text, enumProgrammingLanguage.clExcelExport, False)
                                    End If

                                    ' This is not the Original Language.
                                    Status = objProject.StoreText(ID, objLang, Text, ITranslation.enumTranslationStatus.tsExcelImport)
                                    ' Cancelled means the store refused another string. The whole
                                    ' import ends here, including any remaining projects. The
                                    ' Finally below still switches BulkUpdate off, but "Import
                                    ' complete" is not raised.
                                    If Status = ITranslationStore.AddTranslationStatus.Cancelled Then
                                        RaiseEvent ProgressText(String.Format(ml_string(800, "Limited to {0} strings in the unlicensed version"), 100))
                                        Log("Aborting excel import. Limit reached in unlicensed version")
                                        Exit Sub
                                    End If

                                    ' A text equal to the stored one changes nothing. Any other
                                    ' status is a new or updated translation, so every component
                                    ' using the ID is marked dirty for that language.
                                    If ITranslationStore.AddTranslationStatus.IdenticalText <> Status Then
                                        ' not "identical" = new or updated translation
                                        For Each objCont As clsFormOrControl In objIDToImplementationMap.Item(ID)
                                            objCont.SetDirtyLanguage(objLang.IetfTag)
                                        Next
                                        If blnIsOriginalLang Then
                                            OrigIDsForProject.Add(Key, ID)
                                        End If
                                    End If
                                End If
                            Next

                            ' Progress counts sheet rows, not cells, matching the ProgressInit
                            ' range of this project's row count.
                            j += 1
                            RaiseEvent ProgressValue(j)
                        Next
                    End If
                Catch ex As Exception
                    ' Any other failure stops only the current project: it is logged and shown,
                    ' and the loop moves on to the next project name.
                    Log("Import of project {0} failed: {1}", Key, ex.Message)
                    clsMessage.ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                Finally
                    ' Runs on every exit path, including the early Exit Sub, so bulk mode never
                    ' stays on for a project.
                    objProject.TranslationStore.BulkUpdate = False
                End Try
            End If
        Next
		End With

        RaiseEvent ProgressText(ml_string(337, "Import complete"))
    End Sub

    ''' <summary>
    ''' Exports all active projects into one sheet of DestinationFile. An existing file is reused
    ''' unless it already holds the structured three-worksheet format. Returns True only when the
    ''' workbook was saved. It returns False when no language is selected, when the file is refused,
    ''' or when saving fails. The workbook is always closed in the Finally.
    ''' </summary>
    Public Function ExportToWorksheet(ByVal MLProject As clsProject, _
                ByVal ExcelApp As Object, _
                ByVal DestinationFile As String, _
                ByVal WorksheetName As String, _
                ByVal UseResourceFallback As Boolean, _
                ByVal OnlySelectedStatus As Boolean, _
                ByVal UseBackgroundColour As Boolean, _
                ByVal UseEscapeSequences As Boolean, _
                ByVal ExportNonSelectedTexts As Boolean) As Boolean Implements ifSpreadsheet.ExportToWorksheet

        Dim ExcelBook As Object = Nothing
        Dim ExlSheet As Object = Nothing
        Dim blnOpenNew As Boolean

        Try
            Dim iCurrentFileFormatVersion As Integer
            Dim CurrentFileVersionAsString As String
            Dim ix As Integer
            Dim blnWriteOK As Boolean = False

            Log("Excel multiple project simple format export started")

            If ActiveLanguages.AnySelected Then
                'make sure the worksheet name is valid...
                WorksheetName = Left(WorksheetName, 31)
                For Each c In ":\/?*[]"
                    WorksheetName = WorksheetName.Replace(c, " "c)
                Next

                If IO.File.Exists(DestinationFile) Then
                    ' Get existing sheet
                    blnOpenNew = False
                    ExcelBook = ExcelApp.Workbooks.Open(DestinationFile)
                    Dim structured As New clsStructuredExcel
                    ' A file in the structured format is refused so it isn't mixed with this
                    ' layout. Exit Function still runs the Finally, which closes the book, and the
                    ' function returns False.
                    If structured.CheckWorkbookFormat(ExcelBook, Nothing) Then
                        clsMessage.ShowMessage(ml_string(2186, "This excel file already contains translations in the 3-Worksheet structured format.") & vbCrLf & ml_string(2187, "Either choose a different filename or delete the existing file first."), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                        Exit Function
                    End If
                    Try
                        Log("Try to open existing worksheet {0}", WorksheetName)
                        ' Item throws when no sheet has that name, and the Catch then adds one. A
                        ' found sheet is cleared so rows left over from a longer earlier export do
                        ' not remain.
                        ExlSheet = ExcelBook.Worksheets.Item(WorksheetName)
                        ExlSheet.Cells.Clear()
                    Catch
                        Log("Add new worksheet {0}", WorksheetName)
                        ExlSheet = ExcelBook.Worksheets.Add
                        ExlSheet.Name = WorksheetName
                    End Try
                Else
                    ' Create new excel file
                    Log("Create new workbook {0}", DestinationFile)
                    Log("Worksheet name {0}", WorksheetName)
                    blnOpenNew = True
                    ' A new workbook is created from the single-worksheet template, so its active
                    ' sheet is the one renamed and filled.
                    ExcelBook = ExcelApp.Workbooks.Add(modExcelDefinitions.XlWBATemplate.xlWBATWorksheet)
                    ExlSheet = ExcelBook.ActiveSheet
                    ExlSheet.Name = WorksheetName
                End If

                ' Export the stuff
                Me.ExportToOpenWorkbook(MLProject, ExlSheet, UseResourceFallback, OnlySelectedStatus, UseBackgroundColour, UseEscapeSequences)
                ExlSheet = Nothing

                ' Excel events are off while saving. The Finally turns them back on whatever
                ' happens.
                ExcelApp.EnableEvents = False

                ' Save it to the original filename
                If blnOpenNew Then

                    ' A failure to set CheckCompatibility is ignored so that saving still
                    ' proceeds.
                    Try
                        ' This will cause an exception when using Office2003
                        ExcelBook.CheckCompatibility = False
                    Catch ex As Exception

                    End Try

                    ' Versuchen, die Version festzustellen (z.B. "12.0" = Excel 2007)
                    CurrentFileVersionAsString = ExcelApp.Version
                    ' Version wegschneiden (z.B. aus "12.0" wird "12")
                    ix = CurrentFileVersionAsString.IndexOfAny(".,".ToCharArray)
                    If ix > 0 Then
                        CurrentFileVersionAsString = CurrentFileVersionAsString.Substring(0, ix)
                    End If
                    ' Only the major version is kept: "12.0" becomes 12 and selects xlExcel8,
                    ' while "11.0" becomes 11 and selects xlWorkbookNormal.
                    iCurrentFileFormatVersion = CInt(CurrentFileVersionAsString)

                    Log("Writing new Excel file {0}", DestinationFile)

                    Try
                        If iCurrentFileFormatVersion < 12 Then
                            ExcelBook.SaveAs(DestinationFile, modExcelDefinitions.XlFileFormat.xlWorkbookNormal)
                        Else
                            ExcelBook.SaveAs(DestinationFile, modExcelDefinitions.XlFileFormat.xlExcel8)
                        End If
                        blnWriteOK = True
                    Catch ex As System.Runtime.InteropServices.COMException
                        blnWriteOK = False
                    End Try
                Else

                    Log("Saving to existing Excel file")
                    ' Save it to the original filename
                    Try
                        ' An existing file is saved in place in its own format.
                        ExcelBook.Save()
                        blnWriteOK = True
                    Catch ex As System.Runtime.InteropServices.COMException
                        blnWriteOK = False
                    End Try
                End If
                If Not blnWriteOK Then
                    clsMessage.ShowMessage(String.Format(ml_string(2188, "Failed to write Excel file{0}{1}{0}This might mean that it is write protected, or that you cancelled the operation."), vbCrLf, DestinationFile), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                End If
                Return blnWriteOK

            End If

        Finally
            ExlSheet = Nothing
            If ExcelBook IsNot Nothing Then
                ' The book was already saved above, so it is closed without saving to avoid a
                ' prompt. This also runs after an early exit.
                ExcelBook.Close(False)
                ExcelBook = Nothing
            End If
            ExcelApp.EnableEvents = True
        End Try

        ' Reached when no language is selected. Nothing is written in that case.
        Return False

    End Function

    ''' <summary>
    ''' Writes the header and then one row per string ID of every active project into an already
    ''' open sheet. The project parameter is ignored; all projects in ActiveProjects are exported.
    ''' Each selected language's column number is stored on its language object for the row loop.
    ''' </summary>
    Public Sub ExportToOpenWorkbook(ByVal NotUsedProjectParam As clsProject, _
                ByVal ExlSheet As Object, _
                ByVal UseResourceFallback As Boolean, _
                ByVal OnlySelectedStatus As Boolean, _
                ByVal UseBackgroundColour As Boolean, _
                ByVal UseEscapeSequences As Boolean) Implements ifSpreadsheet.ExportToOpenWorkbook

        Dim r As Integer
        Dim c As Integer
        Dim cf As Integer
        Dim ExcelRange As Object = Nothing
        Dim objP As clsProject

        Log("Excel multiple project simple format export started")

        ' Text links linksbündig ausrichten
        ExlSheet.Cells.HorizontalAlignment = modExcelDefinitions.XlHAlign.xlHAlignLeft

        ' Write header
        ExlSheet.Cells(1, 1) = "ID"
        ExlSheet.Cells(1, 2) = "Project"

        ' Language columns start at 3 and follow the order of ActiveLanguages.
        cf = 3
        For Each objLang In ActiveLanguages
            If objLang.Selected Then
                ExlSheet.Cells(1, cf) = objLang.IetfTag
                With ExlSheet.Columns(cf)
                    .ColumnWidth = 25
                End With
                ExcelRange = ExlSheet.Cells(1, cf)

                With ExcelRange.Interior
                    .Color = MultiLang.modGlobal.OLECvt.ToOleColor(System.Drawing.Color.FromArgb(255, 192, 192, 192))
                End With
                With ExcelRange.Font
                    ' Schriftgröße des Headers hochsetzen
                    .Size = 18
                End With

                ' Store excel column into language object
                objLang.ExcelColumn = cf
                cf += 1
            End If
        Next
        ' Column width for comments
        Dim iCommentColumn As Integer = cf
        ExlSheet.Cells(1, iCommentColumn) = "Comment"
        With ExlSheet.Columns(iCommentColumn)
            .ColumnWidth = 50
        End With
        ExcelRange = ExlSheet.Cells(1, iCommentColumn)
        With ExcelRange.Interior
            .Color = MultiLang.modGlobal.OLECvt.ToOleColor(System.Drawing.Color.FromArgb(255, 192, 192, 192))
        End With
        With ExcelRange.Font
            ' Schriftgröße des Headers hochsetzen
            .Size = 18
        End With

        r = 2
        ' r is not reset per project, so projects follow each other in one sheet. Column 2 carries
        ' the project name that ImportFromWorksheet groups on.
        For Each objP In ActiveProjects

            Dim strProjectName As String
            Dim strOriginalIetfTag As String
            Dim colUsed As List(Of Integer) = ListOfUsedIDs(objP)
            Dim colFinal As List(Of Integer)

            strProjectName = objP.ProjectName
            strOriginalIetfTag = objP.OriginalIetfTag

            ' With OnlySelectedStatus, only IDs lacking a translation in the project's languages
            ' that are both selected and filtered are exported. Otherwise every used ID is
            ' exported.
            If OnlySelectedStatus Then
                Dim SelectedLanguages As New List(Of String)
                For Each lang As MyCultureInfo In objP.Languages
                    If lang.Selected AndAlso lang.Filtered Then
                        SelectedLanguages.Add(lang.IetfTag)
                    End If
                Next
                colFinal = ListOfUntranslatedIds(objP.TranslationStore, colUsed, SelectedLanguages)
            Else
                colFinal = colUsed
            End If

            Dim nProgressCount As Integer = 0
            RaiseEvent ProgressText(strProjectName)
            RaiseEvent ProgressInit(0, colFinal.Count)

            For Each i As Integer In colFinal
                ' Add a line
                ExlSheet.Cells(r, 1) = i

                ExlSheet.Cells(r, 2) = strProjectName

                For Each objLang In ActiveLanguages
                    If objLang.Selected Then
                        c = objLang.ExcelColumn

                        ' Lookup order: the exact language first. With UseResourceFallback, it
                        ' then tries the tag given by objLang(objP) if non-empty, and finally the
                        ' project's original language.
                        Dim Translation As ITranslation = objP.TranslationStore.TranslationForIDAndLang(i, objLang.IetfTag)
                        ' Records whether the text came from the exact language. Only such cells
                        ' are status-coloured, so fallback text stays uncoloured.
                        Dim TransFound As Boolean = Translation IsNot Nothing
                        If Translation Is Nothing Then
                            If UseResourceFallback Then
                                Dim strOtherIetfTag As String
                                strOtherIetfTag = objLang(objP)
                                If strOtherIetfTag.Length > 0 Then
                                    ' See if there is a translation in this language
                                    Translation = objP.TranslationStore.TranslationForIDAndLang(i, strOtherIetfTag)
                                End If
                            End If
                        End If
                        If Translation Is Nothing Then
                            If UseResourceFallback Then
                                ' If there is still not a translation available,
                                ' use the original text from the original language.
                                Translation = objP.TranslationStore.TranslationForIDAndLang(i, strOriginalIetfTag)
                            End If
                        End If

                        If Translation IsNot Nothing Then
                            Dim strText As String

                            strText = Translation.Text

                            If UseEscapeSequences Then
                                strText = Escape(strText, enumProgrammingLanguage.clExcelExport, False)
                            End If
                            ' Excel would read text starting with "=" as a formula and "007" as
                            ' the number 7. A leading apostrophe makes Excel keep the cell as
                            ' text.
                            If strText.Length > 0 AndAlso (strText(0) = "'"c OrElse strText(0) = "="c OrElse Char.IsDigit(strText(0))) Then
                                ' Make sure that excel puts a string in.
                                strText = "'" & strText
                                Log("Leading inverted comma added for Excel")
                            End If
                            Log("Cell ({0},{1}) = {2}", r, c, strText)
                            ExlSheet.Cells(r, c) = strText

                            If UseBackgroundColour Then

                                ' Colour background cells for each status.
                                If TransFound Then
                                    ExcelRange = ExlSheet.Cells(r, c)
                                    With ExcelRange.Interior
                                        .Color = MultiLang.modGlobal.OLECvt.ToOleColor(GetStatusColourExcel(Translation.Status))
                                    End With
                                End If
                            End If
                        End If

                        ' Draw frame around each cell
                        ExcelRange = ExlSheet.Cells(r, c)
                        With ExcelRange.Borders(7)
                            .LineStyle = 1
                        End With
                    End If
                Next

                ' An ID unknown to the store gets no comment text, but its comment cell is still
                ' formatted.
                Dim sid As IStringID = objP.TranslationStore.GetStringID(i)
                If sid IsNot Nothing Then
                    ExlSheet.Cells(r, iCommentColumn) = sid.Comment
                End If

                ' Print comment text into commentColumn
                ExcelRange = ExlSheet.Cells(r, iCommentColumn)
                With ExcelRange.Borders(7)
                    .LineStyle = 1
                End With
                With ExcelRange.Borders(10)
                    .LineStyle = 1
                End With
                ' When too long, make sure comments don't overflow into next column 
                ExcelRange.WrapText = True

                With ExcelRange.Font
                    .Italic = True
                End With
                nProgressCount += 1
                RaiseEvent ProgressValue(nProgressCount)

                ' Next row
                r += 1
            Next
        Next

        RaiseEvent ProgressText(ml_string(1541, "Export complete"))
    End Sub

	''' <summary>
	''' Always False, so this format never claims a whole workbook. Workbook-level import goes to
	''' another implementation.
	''' </summary>
	Public Function CheckWorkbookFormat(ByVal Book As Object, ByVal Sheet As Object) As Boolean Implements ifSpreadsheet.CheckWorkbookFormat
		Return False
	End Function

	''' <summary>
	''' Returns Nothing, since languages are read per worksheet by GetLanguagesFromWorksheet.
	''' </summary>
	Public Function GetLanguagesFromWorkbook(ByVal MLProject As clsProject, ByVal Book As Object) As System.Collections.Generic.List(Of clsImportLangListItem) Implements ifSpreadsheet.GetLanguagesFromWorkbook
		Return Nothing
	End Function

	''' <summary>
	''' Does nothing, because importing is done through ImportFromWorksheet.
	''' </summary>
	Public Sub ImportFromWorkbook(ByVal MLProject As clsProject, ByVal Book As Object, ByVal UpdateStatusOfAllTexts As Boolean, ByVal UseEscapeSequences As Boolean, ByVal LanguageList As System.Collections.Generic.List(Of clsImportLangListItem), ByRef LangAdded As Boolean, ByRef OrigIDsForProject As Wintellect.PowerCollections.OrderedMultiDictionary(Of String, Integer)) Implements ifSpreadsheet.ImportFromWorkbook
	End Sub

End Class
