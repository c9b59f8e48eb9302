Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms
Imports MultiLangUtil

''' <summary>
''' Structured format that handles a whole workbook of three sheets (Controls, Source Code, Texts)
''' found by code name. Single-sheet calls are refused or do nothing, and the Texts sheet is
''' delegated to clsSimpleExcel.
''' </summary>
Friend Class clsStructuredExcel
	Implements ifSpreadsheet

	''' <summary>
	''' Declared WithEvents so the clsSimpleExcel helper's progress events are forwarded by the
	''' handlers below. Setting it to Nothing after each use unhooks them.
	''' </summary>
	Private WithEvents SimpleExcelImport As ifSpreadsheet

	Private mExportedIDs As List(Of Integer)

	Public Event ProgressText As ifSpreadsheet.ProgressTextEventHandler Implements ifSpreadsheet.ProgressText
	Public Event ProgressInit As ifSpreadsheet.ProgressInitEventHandler Implements ifSpreadsheet.ProgressInit
	Public Event ProgressValue As ifSpreadsheet.ProgressValueEventHandler Implements ifSpreadsheet.ProgressValue

	Public Function CheckWorkbookFormat(ByVal Book As Object, ByVal Sheet As Object) As Boolean Implements ifSpreadsheet.CheckWorkbookFormat
		Dim Matched As Boolean

		Matched = False
		Dim ControlsSheet As Object
		Dim SourceSheet As Object
		Dim TextsSheet As Object

		'Look for the three worksheets
		ControlsSheet = GetSheetByCodeName(Book.Worksheets, "VBAControls")
		SourceSheet = GetSheetByCodeName(Book.Worksheets, "VBASource")
		TextsSheet = GetSheetByCodeName(Book.Worksheets, "VBATexts")

		If ControlsSheet Is Nothing Then
			Exit Function
		End If
		If SourceSheet Is Nothing Then
			Exit Function
		End If
		If TextsSheet Is Nothing Then
			Exit Function
		End If

		' With no Sheet, the workbook matches as long as all three sheets exist. With a Sheet, it
		' must be one of those three.
		If Sheet Is Nothing Then
			'If Sheet object not passed (to this and verified on other called routines) then
			'we're checking if we can use book for import and export.
			'(If Nothing is passed for Sheet it is also passed in Book parameter, so don't need to check that)
			Matched = True
		Else
			'If the Sheet object is on a recognised sheet then return True
			If ControlsSheet Is Sheet Then
				Matched = True
			ElseIf SourceSheet Is Sheet Then
				Matched = True
			ElseIf TextsSheet Is Sheet Then
				Matched = True
			End If
		End If

		CheckWorkbookFormat = Matched
	End Function

	Public Function GetLanguagesFromWorkbook(ByVal MLProject As clsProject, ByVal Book As Object) As List(Of clsImportLangListItem) Implements ifSpreadsheet.GetLanguagesFromWorkbook
		Dim TextsSheet As Object

		TextsSheet = GetSheetByCodeName(Book.Worksheets, "VBATexts")
		If TextsSheet Is Nothing Then
			GetLanguagesFromWorkbook = Nothing
			Exit Function
		End If

		'Use the standard simple Excel function
		SimpleExcelImport = New MultiLang.clsSimpleExcel
		GetLanguagesFromWorkbook = SimpleExcelImport.GetLanguagesFromWorksheet(MLProject, TextsSheet)
		SimpleExcelImport = Nothing

	End Function

	Public Sub ImportFromWorkbook(ByVal MLProject As clsProject, ByVal Book As Object, ByVal UpdateStatusOfAllTexts As Boolean, ByVal UseEscapeSequences As Boolean, ByVal LanguageList As List(Of clsImportLangListItem), _
									ByRef LangAdded As Boolean, ByRef OrigIDsForProject As Wintellect.PowerCollections.OrderedMultiDictionary(Of String, Integer)) Implements ifSpreadsheet.ImportFromWorkbook

		' Assumes all three sheets exist, as CheckWorkbookFormat checks; nothing here tests them
		' for Nothing.
		Dim ControlsSheet As Object
		Dim SourceSheet As Object
		Dim TextsSheet As Object

		Log("Excel import")
		'Look for the three worksheets
		ControlsSheet = GetSheetByCodeName(Book.Worksheets, "VBAControls")
		SourceSheet = GetSheetByCodeName(Book.Worksheets, "VBASource")
		TextsSheet = GetSheetByCodeName(Book.Worksheets, "VBATexts")

		'Import the translations
		SimpleExcelImport = New MultiLang.clsSimpleExcel
		' Translations from the Texts sheet are read before the ID changes in the Controls and
		' Source sheets are applied.
		SimpleExcelImport.ImportFromWorksheet(MLProject, TextsSheet, UpdateStatusOfAllTexts, UseEscapeSequences, LanguageList, LangAdded, OrigIDsForProject)
		SimpleExcelImport = Nothing

		'Import changes to string IDs
		ImportFromControlsWorksheet(MLProject, ControlsSheet)
		ImportFromSourceWorksheet(MLProject, SourceSheet)

		RaiseEvent ProgressText(MLString.ml_string(337, "Import complete"))

	End Sub

	''' <summary>
	''' Columns 1 to 5 are fixed. Column 6 is the Selected column when present; otherwise the
	''' languages start there. csNextColumn and csSelected share the value 6 for that reason.
	''' </summary>
	Private Enum enumControlsWorksheetColumns As Integer
		csType = 1
		csComponent = 2
		csName = 3
		csOldStringID = 4
		csNewStringID = 5
		csNextColumn = 6
		csSelected = 6					'Deprecated
	End Enum
	Private Enum enumSourceWorksheetColumns As Integer
		csType = 1
		csComponent = 2
		csName = 3
		csOldStringID = 4
		csNewStringID = 5
		csNextColumn = 6
		csSelected = 6					'Deprecated
	End Enum

	''' <summary>
	''' One entry per exported language, recording the sheet column its translations were written
	''' to.
	''' </summary>
	Private Structure typeSelectedLanguage
		Dim ExcelColumn As Integer
		Dim IetfTag As String
		Dim FallbackIetfTag As String
	End Structure


	Private Sub ImportFromControlsWorksheet(ByVal MLProject As clsProject, ByVal ControlsSheet As Object)
		Dim Row As Integer
		Dim ColAText As String
		Dim OldID As Integer
		Dim NewID As Integer
		Dim Component As String
		Dim CName As String
		Dim AlreadySelected As Boolean

		AlreadySelected = False
		Log("Looking for modified string IDs in the Controls worksheet")
		RaiseEvent ProgressText(MLString.ml_string(529, "Looking for changed StringIDs in controls worksheet"))
		' Only sheets exported with ExportNonSelectedTexts have "Selected" in row 1, column 6.
		' Otherwise column 6 holds the first language, so the deselect and reselect tests must
		' stay off.
		If String.Compare(ControlsSheet.Cells(1, enumControlsWorksheetColumns.csNextColumn).Text, "Selected", True) = 0 Then
			AlreadySelected = True
		End If

		' Row 1 holds headings and row 2 the language IDs, so data starts at row 3.
		Row = 3
		Do
			ColAText = ControlsSheet.Cells(Row, enumControlsWorksheetColumns.csType).Text
			If String.Compare(ColAText, "Text", True) = 0 _
			Or String.Compare(ColAText, "HtmlText", True) = 0 Then
				' CInt throws on an ID cell that is not numeric, which ends the import of this
				' sheet. An empty cell reads as 0.
				OldID = CInt(ControlsSheet.Cells(Row, enumControlsWorksheetColumns.csOldStringID).Value)
				NewID = CInt(ControlsSheet.Cells(Row, enumControlsWorksheetColumns.csNewStringID).Value)
				Dim SimpleChange As Boolean
				Dim Deselected As Boolean
				Dim Reselected As Boolean
				SimpleChange = (OldID <> NewID)
				If AlreadySelected Then
					'Pre V2.4 Excel imports do not have a Selected checkbox
					'in the Controls sheet. For these, the NewID will always
					'be set to the current ID as the line is not editable,
					'which is OK because nothing is selected to cause a
					'reselection, nor can the user restore an ID.
					'
					'For Excel files generated for V2.4 or later, these
					'operations are complicated by the need to set (or
					'clear) the Selected checkbox of the control on the form.
					Deselected = ((OldID <> -1) And HasContent(ControlsSheet.Cells(Row, enumControlsWorksheetColumns.csNextColumn).Text.Trim) = False)
					Reselected = ((OldID = -1) And HasContent(ControlsSheet.Cells(Row, enumControlsWorksheetColumns.csNextColumn).Text.Trim) = True)
				Else
					Deselected = False
					Reselected = False
				End If

				If SimpleChange Or Deselected Or Reselected Then
					Component = ControlsSheet.Cells(Row, enumControlsWorksheetColumns.csComponent).Text
					CName = ControlsSheet.Cells(Row, enumControlsWorksheetColumns.csName).Text
					Log("Modified ID found at line {0}, Component {1}, Name {2}", Row, Component, CName)
					' ASP script texts are exported as "Script:<line>" rather than by property
					' name, so they are matched by line number instead of through the controls
					' tree.
					If CName.StartsWith("Script:") Then
						'Value of OldID could be -1. If so, then when the row was exported, the control was
						'disabled, but text exists for the script (from an old import for example)
						Dim LineNumber As Integer
						' "Script:" is 7 characters, so Substring(7) keeps only the line number
						' written on export, e.g. "Script:42" gives 42. A name that does not parse
						' is skipped without any change.
						If Integer.TryParse(CName.Substring(7), LineNumber) Then
							UpdateStringIdForScript(MLProject, OldID, NewID, Component, LineNumber, Reselected, Deselected)
						End If
					Else
						Dim ComponentNode As clsLanguageGridRow
						Dim PropertyNode As clsLanguageGridRow
						ComponentNode = FindComponentNodeInControlsTree(MLProject, Component)
						If ComponentNode IsNot Nothing Then
							PropertyNode = FindNodeWithFullName(ComponentNode.Nodes, CName)
							If PropertyNode IsNot Nothing Then
								Log("Property located in controls grid at index {0}", PropertyNode.VirtualIndex)
								Dim ChangedRows As New List(Of clsLanguageGridRow)
								ChangedRows.Add(PropertyNode)
								' A deselect wins over an ID change on the same row, so a new ID
								' typed on a deselected row is not applied.
								If Deselected Then
									controlToolWindow.SelectOrDeselectControlsNodes(MLProject, False, ChangedRows)
								Else
									If Reselected Then
										controlToolWindow.SelectOrDeselectControlsNodes(MLProject, True, ChangedRows)
									End If
									' A property that already carries NewID is left alone, so
									' importing the same file twice changes nothing the second
									' time.
									If PropertyNode.StringId <> NewID Then
										controlToolWindow.UpdateStringIdsInPropertiesForNodes(ChangedRows, NewID)
									Else
										Log("New ID already used. Excel file probably imported twice.")
									End If
								End If
							End If
						End If
					End If
				End If
			End If
			Row = Row + 1
		Loop While ColAText.Length
	End Sub

	Private Sub ImportFromSourceWorksheet(ByVal MLProject As clsProject, ByVal SourceSheet As Object)
		Dim Row As Integer
		Dim ColAText As String
		Dim OldID As Integer
		Dim NewID As Integer
		Dim AlreadySelected As Boolean
		Dim ColBRange As Object
		Dim ColBResult As Object
		Dim LastColInRow As Integer

		AlreadySelected = False
		Log("Looking for modified string IDs in the Source Code worksheet")
		RaiseEvent ProgressText(MLString.ml_string(530, "Looking for changed StringIDs in source code worksheet"))
		If String.Compare(SourceSheet.Cells(1, enumSourceWorksheetColumns.csNextColumn).Text, "Selected", True) = 0 Then
			AlreadySelected = True
		End If

		'Find the last column
		ColBRange = SourceSheet.Rows(2)
		ColBResult = ColBRange.Find(MLProject.OriginalLanguageID, , XlFindLookIn.xlValues, XlLookAt.xlWhole)
		If ColBResult IsNot Nothing Then
			LastColInRow = CInt(ColBResult.Column)
		End If

		Row = 3
		Do
			ColAText = SourceSheet.Cells(Row, enumSourceWorksheetColumns.csType).Text
			If String.Compare(ColAText, "Text", True) = 0 Then
				OldID = CInt(SourceSheet.Cells(Row, enumSourceWorksheetColumns.csOldStringID).Value)
				NewID = CInt(SourceSheet.Cells(Row, enumSourceWorksheetColumns.csNewStringID).Value)

				Dim SimpleChange As Boolean
				Dim Deselected As Boolean
				Dim Reselected As Boolean
				SimpleChange = (OldID <> NewID)
				If AlreadySelected Then
					'Pre V2.4 Excel imports do not have a Selected checkbox
					'in the Controls sheet. For these, the NewID will always
					'be set to the current ID as the line is not editable,
					'which is OK because nothing is selected to cause a
					'reselection, nor can the user restore an ID.
					'
					'For Excel files generated for V2.4 or later, these
					'operations are complicated by the need to set (or
					'clear) the Selected checkbox of the control on the form.
					Deselected = ((OldID <> -1) And HasContent(SourceSheet.Cells(Row, enumSourceWorksheetColumns.csNextColumn).Text.Trim) = False)
					Reselected = ((OldID = -1) And HasContent(SourceSheet.Cells(Row, enumSourceWorksheetColumns.csNextColumn).Text.Trim) = True)
				Else
					Deselected = False
					Reselected = False
				End If

				If SimpleChange Or Deselected Or Reselected Then
					Dim ComponentName As String
					Dim SourceText As String
					Dim LineNo As Integer
					Dim ElementType As String

					ComponentName = SourceSheet.Cells(Row, enumSourceWorksheetColumns.csComponent).Text
					SourceText = SourceSheet.Cells(Row, enumSourceWorksheetColumns.csName).Text
					' The Line column holds one of several forms: a plain line number,
					' "Element+offset", older "text <number>" entries, or a bare virtual name.
					' They are tried in that order.
					If Integer.TryParse(SourceText, LineNo) Then
						'It's a simple line number
						UpdateStringIdForSource(MLProject, OldID, NewID, ComponentName, LineNo, Reselected, Deselected)
					Else
						'It's a + notation (ElementType+Offset)
						Dim Match As System.Text.RegularExpressions.Match
						' The pattern is unanchored and splits at the last "+" followed by digits,
						' e.g. "Element+5" gives ElementType "Element" and offset 5.
						Dim PlusNotation As New System.Text.RegularExpressions.Regex("([^ ]*)\+([0-9]+)")
						Match = PlusNotation.Match(SourceText)
						If Match.Success Then
							ElementType = Match.Groups(1).Value
							LineNo = CInt(Match.Groups(2).Value)
							UpdateStringIdForSourceElement(MLProject, OldID, NewID, ComponentName, ElementType, LineNo, Reselected, Deselected)
						Else
							'Is it still a line number (after the pre V3.0 compatibility text)
							Dim SourceLineNo As New System.Text.RegularExpressions.Regex(".* ([0-9]+)")
							Match = SourceLineNo.Match(SourceText)
							If Match.Success Then
								LineNo = CInt(Match.Groups(1).Value)
								UpdateStringIdForSource(MLProject, OldID, NewID, ComponentName, LineNo, Reselected, Deselected)
							Else
								'So it must be a VirtualName (script like <% %>)
								ElementType = SourceText.Trim
								LineNo = 0
								UpdateStringIdForSourceElement(MLProject, OldID, NewID, ComponentName, ElementType, LineNo, Reselected, Deselected)
							End If
						End If
					End If
				End If
			End If


			Row = Row + 1
		Loop While ColAText.Length
	End Sub

	Private Sub ExportControls(ByVal MLProject As clsProject, ByVal ControlsSheet As Object, ByVal UseResourceFallback As Boolean, ByVal ExportNonSelectedTexts As Boolean)
		Dim ColumnOffset1 As Integer
		Dim ColumnOffset2 As Integer
		Dim iRow As Integer
		Dim iCol As Integer
		Dim LangName As String
		Dim LangID As Integer
		Dim DefaultStatusBackColour As Object
		Dim LanguageList As List(Of typeSelectedLanguage)
		Dim SelectedLanguage As typeSelectedLanguage
		Dim rRange As Object
		Dim rCell As Object

		Log("Exporting to strings worksheet")

		ControlsSheet.Activate()
		ControlsSheet.Unprotect()

		'Clear the sheet
		ControlsSheet.Cells.ClearContents()
		ControlsSheet.Cells.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
		ControlsSheet.Cells.Font.Size = 10
		ControlsSheet.Cells.Borders.LineStyle = XlConstants.xlNone

		ControlsSheet.Cells.Locked = True

		'Set up the column headings
		ControlsSheet.Name = "Controls"
		ControlsSheet.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft

		ControlsSheet.Cells(1, enumControlsWorksheetColumns.csType) = "Type"
		ControlsSheet.Cells(1, enumControlsWorksheetColumns.csComponent) = "Component"
		ControlsSheet.Cells(1, enumControlsWorksheetColumns.csName) = "Name"
		ControlsSheet.Cells(1, enumControlsWorksheetColumns.csOldStringID) = "Old ID"
		ControlsSheet.Cells(1, enumControlsWorksheetColumns.csNewStringID) = "New ID"

		ControlsSheet.Columns(enumControlsWorksheetColumns.csType).ColumnWidth = 25
		ControlsSheet.Columns(enumControlsWorksheetColumns.csComponent).ColumnWidth = 25
		ControlsSheet.Columns(enumControlsWorksheetColumns.csName).ColumnWidth = 25
		ControlsSheet.Columns(enumControlsWorksheetColumns.csOldStringID).ColumnWidth = 10
		ControlsSheet.Columns(enumControlsWorksheetColumns.csNewStringID).ColumnWidth = 10

		'Set up the language columns
		iCol = enumControlsWorksheetColumns.csNextColumn

		If ExportNonSelectedTexts Then
			ControlsSheet.Cells(1, iCol) = "Selected"
			ControlsSheet.Columns(iCol).ColumnWidth = 10
			iCol = iCol + 1
		End If

		LanguageList = New List(Of typeSelectedLanguage)
		For Each MLLanguage In MLProject.Languages
			If MLLanguage.Selected Then
				LangID = MLLanguage.ProjLanguageId
				LangName = MLLanguage.VisibleName
				Log("Language {0} ID {1} Excel Column {2}", LangName, LangID, iCol)
				ControlsSheet.Cells(1, iCol) = LangName
				ControlsSheet.Cells(2, iCol) = LangID
				ControlsSheet.Columns(iCol).ColumnWidth = 25
				SelectedLanguage = New typeSelectedLanguage
				SelectedLanguage.ExcelColumn = iCol
				SelectedLanguage.IetfTag = MLLanguage.IetfTag
				SelectedLanguage.FallbackIetfTag = MLLanguage(MLProject)
				LanguageList.Add(SelectedLanguage)
				' The row 2 cell under each language name holds its project language ID.
				DefaultStatusBackColour = ControlsSheet.Cells(1, iCol)
				DefaultStatusBackColour.Interior.Color = OLECvt.ToOleColor(Color.FromArgb(255, 192, 192, 192))
				DefaultStatusBackColour.Font.Size = 18
				rRange = ControlsSheet.Range(ControlsSheet.Cells(1, iCol), ControlsSheet.Cells(2, iCol))
				rRange.Borders(XlBordersIndex.xlEdgeLeft).LineStyle = XlLineStyle.xlContinuous
				iCol = iCol + 1
			End If
		Next

		'Add comment column after the languages - it will be exported blank
		ControlsSheet.Cells(1, iCol) = MLString.ml_string(1103, "Comment")
		ControlsSheet.Cells(2, iCol) = ""
		ControlsSheet.Columns(iCol).ColumnWidth = 50

		DefaultStatusBackColour = ControlsSheet.Cells(1, iCol)
		DefaultStatusBackColour.Interior.Color = OLECvt.ToOleColor(Color.FromArgb(255, 192, 192, 192))
		DefaultStatusBackColour.Font.Size = 18
		rRange = ControlsSheet.Range(ControlsSheet.Cells(1, iCol), ControlsSheet.Cells(2, iCol))
		rRange.Borders(XlBordersIndex.xlEdgeLeft).LineStyle = XlLineStyle.xlContinuous
		' ColumnOffset1 is the comment column; ColumnOffset2 is one past it and bounds the
		' component header band (columns 1 to ColumnOffset2 - 1).
		ColumnOffset1 = iCol
		iCol = iCol + 1
		rRange.Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlContinuous
		ColumnOffset2 = iCol

		'Export the contents
		iRow = 3
		Dim ControlsCount As Integer
		Dim RootNodes As List(Of clsLanguageGridRow)
		RootNodes = New List(Of clsLanguageGridRow)

		'Export all rows, or just those using the translations?
		GetComponentNodes(tgvControlsGlobal.Nodes, RootNodes)
		ControlsCount = 0

		RaiseEvent ProgressInit(0, RootNodes.Count)
		RaiseEvent ProgressText(MLString.ml_string(523, "Exporting controls worksheet"))
		For Each ComponentNode In RootNodes

			Dim PropertyList As List(Of clsLanguageGridRow)
			PropertyList = New List(Of clsLanguageGridRow)

			'Export all text, or just translatable / enabled text? E.g. we don't export VB
			'code disabled strings. (These just export the string IDs so that the translations
			'can be maintained)
			'
			'Export just non-hidden text - we should not see disabled controls anyway because
			'ExportSelectedLanguagesOnly is also true - but also the "Other Strings" nodes, as
			'these objects are disabled for editing
			If ExportNonSelectedTexts Then
				GetNonHiddenTranslatableNodes(ComponentNode.Nodes, PropertyList)
			Else
				GetEnabledNodes(ComponentNode, PropertyList)
				' Walked backwards so RemoveAt does not shift entries not yet checked. This relies
				' on mExportedIDs having been filled by ExportToWorksheet first.
				For idx As Integer = (PropertyList.Count - 1) To 0 Step -1
					If mExportedIDs.Contains(PropertyList(idx).StringId) = False Then
						PropertyList.RemoveAt(idx)
					End If
				Next
			End If

			If PropertyList.Count Then

				Dim Node As clsLanguageGridRow
				Dim StringID As IStringID
				Dim lr As SubStringInfo
				Dim WorkingText As String
				Dim trn As ITranslation

				Log("Component {0} at line number {1}", ComponentNode.ComponentName, iRow)
				'Record the control name and basic details
				ControlsSheet.Cells(iRow, enumControlsWorksheetColumns.csType) = "Component"
				ControlsSheet.Cells(iRow, enumControlsWorksheetColumns.csComponent) = ComponentNode.RelativeComponentName

				rRange = ControlsSheet.Range(ControlsSheet.Cells(iRow, 1), ControlsSheet.Cells(iRow, ColumnOffset2 - 1))
				rRange.Interior.Color = OLECvt.ToOleColor(Color.FromArgb(255, 255, 255, 153))
				rRange.BorderAround(XlLineStyle.xlContinuous, XlBorderWeight.xlMedium, XlColorIndex.xlColorIndexAutomatic)
				rRange.Font.Size = 18
				iRow = iRow + 1

				For Each Node In PropertyList
					Log("Property {0} at line number {1}", Node.FullName, iRow)
					ControlsSheet.Cells(iRow, enumControlsWorksheetColumns.csType) = "Text"
					ControlsSheet.Cells(iRow, enumControlsWorksheetColumns.csComponent) = Node.ComponentName
					If IsAspScript(Node.NodeType) Then
						lr = CType(Node.AssociatedObject, SubStringInfo)
						' Written in the "Script:<line>" form that ImportFromControlsWorksheet
						' parses back.
						ControlsSheet.Cells(iRow, enumControlsWorksheetColumns.csName) = String.Format("Script:{0}", lr.OuterLine)
					Else
						ControlsSheet.Cells(iRow, enumControlsWorksheetColumns.csName) = Node.FullName
					End If
					ControlsSheet.Cells(iRow, enumControlsWorksheetColumns.csOldStringID) = Node.StringId
					' Old and New ID start equal; import acts only on rows where the user makes
					' them differ or changes the Selected cell.
					ControlsSheet.Cells(iRow, enumControlsWorksheetColumns.csNewStringID) = Node.StringId

					If ExportNonSelectedTexts Then
						If IsEnabled(Node.NodeType) Then
							' "x" marks an enabled text. Import treats any non-blank text here as
							' selected.
							ControlsSheet.Cells(iRow, enumControlsWorksheetColumns.csNextColumn) = "x"
						End If
						rCell = ControlsSheet.Cells(iRow, enumControlsWorksheetColumns.csNextColumn)
						rCell.Locked = False
					End If

					For Each SelectedLanguage In LanguageList

						iCol = SelectedLanguage.ExcelColumn

						WorkingText = String.Empty
						If IsEnabled(Node.NodeType) Then
							'Enabled item. Translate just enabled (i.e. not missing) items when partially translated
							trn = MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, SelectedLanguage.IetfTag)
							If trn Is Nothing Then
								'No exact match. Look for a close match if flow control is On
								If UseResourceFallback Then
									If SelectedLanguage.FallbackIetfTag.Length > 0 Then
										'Look for a relative match. If used, put Right-to-left characters at start of string
										trn = MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, SelectedLanguage.FallbackIetfTag)
									End If
								End If
							End If

							If trn IsNot Nothing OrElse UseResourceFallback Then
								'Translate the text
								If trn IsNot Nothing Then
									WorkingText = trn.Text
								Else
									WorkingText = Node.OriginalText
								End If
							End If
						Else
							'Disabled item. Just translate the original text
							WorkingText = Node.OriginalText
						End If

						'Excel wants instructing to treat the value as text - if it is text. For example
						'if it starts with "=" or a digit. This strikes me as a bug in Excel, because
						'the inverted comma is not displayed as the first character of the Cell in Excel.
						If WorkingText.Length > 0 Then
							' Example: "007" is written as "'007" and "=A1" as "'=A1". Excel keeps
							' both as text and hides the added quote, and a text already starting
							' with a quote gets a second one so its own quote survives.
							Select Case WorkingText.Chars(0)
								Case "'"c, "="c
									'Already starts with an inverted comma, or would be interpreted as a formula
									WorkingText = "'" & WorkingText
									Log("Leading inverted comma added for Excel")
								Case Else
									If Char.IsDigit(WorkingText.Chars(0)) Then
										'Otherwise Excel trims trailing zeros from whole numbers 
										'and may on some systems convert numbers to its internal format which has loss of
										'accuracy. As a text string, it's converted back to a number by visual basic when read.
										WorkingText = "'" & WorkingText
										Log("Leading inverted comma added for Excel")
									End If
							End Select
						End If

						Log("Cell ({0},{1}) = {2}", iRow, iCol, WorkingText)
						ControlsSheet.Cells(iRow, iCol) = WorkingText
						rCell = ControlsSheet.Cells(iRow, iCol)
						rCell.Borders(XlBordersIndex.xlEdgeLeft).LineStyle = XlLineStyle.xlContinuous
						' Only translation, comment and Selected cells are unlocked; everything
						' else stays read-only once the sheet is protected.
						rCell.Locked = False
						rCell.WrapText = True
					Next

					StringID = MLProject.TranslationStore.GetStringID(Node.StringId)
					If StringID IsNot Nothing Then
						ControlsSheet.Cells(iRow, ColumnOffset1) = StringID.Comment
					End If

					rCell = ControlsSheet.Cells(iRow, ColumnOffset1)
					rCell.Font.Italic = True
					rCell.Borders(XlBordersIndex.xlEdgeLeft).LineStyle = XlLineStyle.xlContinuous
					rCell.Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlContinuous
					rCell.Locked = False
					rCell.WrapText = True

					iRow = iRow + 1
				Next

			End If

			ControlsCount = ControlsCount + 1
			RaiseEvent ProgressValue(ControlsCount)
		Next ComponentNode

		Log("Protecting controls worksheet")

		' Protection is applied only after all cells are written, since writing to locked cells of
		' a protected sheet fails.
		ControlsSheet.Protect()

		'Autofit all columns except comment heading
		Try
			ControlsSheet.Columns(enumControlsWorksheetColumns.csType).AutoFit()
			ControlsSheet.Columns(enumControlsWorksheetColumns.csName).AutoFit()
			ControlsSheet.Columns(enumControlsWorksheetColumns.csOldStringID).AutoFit()
			ControlsSheet.Columns(enumControlsWorksheetColumns.csNewStringID).AutoFit()
			ControlsSheet.Columns(enumControlsWorksheetColumns.csNextColumn).AutoFit()
		Catch
			'Might throw an error for some locales because column width is measured
			'as an integer. Is better than my kluge of splitting column 7 into 3
			'different sized columns.
		End Try

	End Sub

	Private Sub ExportSource(ByVal MLProject As clsProject, ByVal SourceSheet As Object, ByVal UseResourceFallback As Boolean, ByVal ExportNonSelectedTexts As Boolean)
		Dim ColumnOffset1 As Integer
		Dim ColumnOffset2 As Integer
		Dim iRow As Integer
		Dim iCol As Integer
		Dim LangName As String
		Dim LangID As Integer
		Dim DefaultStatusBackColour As Object
		Dim LanguageList As List(Of typeSelectedLanguage)
		Dim SelectedLanguage As typeSelectedLanguage
		Dim rRange As Object
		Dim rCell As Object

		Log("Exporting to strings worksheet")

		SourceSheet.Activate()
		SourceSheet.Unprotect()

		'Clear the sheet
		SourceSheet.Cells.ClearContents()
		SourceSheet.Cells.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
		SourceSheet.Cells.Font.Size = 10
		SourceSheet.Cells.Borders.LineStyle = XlConstants.xlNone

		SourceSheet.Cells.Locked = True

		'Set up the column headings
		SourceSheet.Name = "Source Code"
		SourceSheet.Cells.HorizontalAlignment = XlHAlign.xlHAlignLeft

		SourceSheet.Cells(1, enumSourceWorksheetColumns.csType) = "Type"
		SourceSheet.Cells(1, enumSourceWorksheetColumns.csComponent) = "Component"
		SourceSheet.Cells(1, enumSourceWorksheetColumns.csName) = "Line"
		SourceSheet.Cells(1, enumSourceWorksheetColumns.csOldStringID) = "Old ID"
		SourceSheet.Cells(1, enumSourceWorksheetColumns.csNewStringID) = "New ID"

		SourceSheet.Columns(enumSourceWorksheetColumns.csType).ColumnWidth = 25
		SourceSheet.Columns(enumSourceWorksheetColumns.csComponent).ColumnWidth = 25
		SourceSheet.Columns(enumSourceWorksheetColumns.csName).ColumnWidth = 25
		SourceSheet.Columns(enumSourceWorksheetColumns.csOldStringID).ColumnWidth = 10
		SourceSheet.Columns(enumSourceWorksheetColumns.csNewStringID).ColumnWidth = 10

		'Set up the language columns
		iCol = enumSourceWorksheetColumns.csNextColumn

		If ExportNonSelectedTexts Then
			SourceSheet.Cells(1, iCol) = "Selected"
			SourceSheet.Columns(iCol).ColumnWidth = 10
			iCol = iCol + 1
		End If

		LanguageList = New List(Of typeSelectedLanguage)
		For Each MLLanguage In MLProject.Languages
			If MLLanguage.Selected Then
				LangID = MLLanguage.ProjLanguageId
				LangName = MLLanguage.VisibleName
				Log("Language {0} ID {1} Excel Column {2}", LangName, LangID, iCol)
				SourceSheet.Cells(1, iCol) = LangName
				SourceSheet.Cells(2, iCol) = LangID
				SourceSheet.Columns(iCol).ColumnWidth = 25
				SelectedLanguage = New typeSelectedLanguage
				SelectedLanguage.ExcelColumn = iCol
				SelectedLanguage.IetfTag = MLLanguage.IetfTag
				SelectedLanguage.FallbackIetfTag = MLLanguage(MLProject)
				LanguageList.Add(SelectedLanguage)
				DefaultStatusBackColour = SourceSheet.Cells(1, iCol)
				DefaultStatusBackColour.Interior.Color = OLECvt.ToOleColor(Color.FromArgb(255, 192, 192, 192))
				DefaultStatusBackColour.Font.Size = 18
				rRange = SourceSheet.Range(SourceSheet.Cells(1, iCol), SourceSheet.Cells(2, iCol))
				rRange.Borders(XlBordersIndex.xlEdgeLeft).LineStyle = XlLineStyle.xlContinuous
				iCol = iCol + 1
			End If
		Next

		'Add comment column after the languages - it will be exported blank
		SourceSheet.Cells(1, iCol) = MLString.ml_string(1103, "Comment")
		SourceSheet.Cells(2, iCol) = ""
		SourceSheet.Columns(iCol).ColumnWidth = 50

		DefaultStatusBackColour = SourceSheet.Cells(1, iCol)
		DefaultStatusBackColour.Interior.Color = OLECvt.ToOleColor(Color.FromArgb(255, 192, 192, 192))
		DefaultStatusBackColour.Font.Size = 18
		rRange = SourceSheet.Range(SourceSheet.Cells(1, iCol), SourceSheet.Cells(2, iCol))
		rRange.Borders(XlBordersIndex.xlEdgeLeft).LineStyle = XlLineStyle.xlContinuous
		ColumnOffset1 = iCol
		iCol = iCol + 1
		rRange.Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlContinuous
		ColumnOffset2 = iCol

		'Export the contents
		iRow = 3
		Dim ControlsCount As Integer
		Dim RootNodes As List(Of clsLanguageGridRow)
		RootNodes = New List(Of clsLanguageGridRow)

		'Export all rows, or just those using the translations?
		GetComponentNodes(tgvSourceGlobal.Nodes, RootNodes)
		ControlsCount = 0

		RaiseEvent ProgressInit(0, RootNodes.Count)
		RaiseEvent ProgressText(MLString.ml_string(524, "Exporting source code worksheet"))
		For Each ComponentNode In RootNodes

			Dim PropertyList As List(Of clsLanguageGridRow)
			PropertyList = New List(Of clsLanguageGridRow)

			'Export all text, or just translatable / enabled text? E.g. we don't export VB
			'code disabled strings. (These just export the string IDs so that the translations
			'can be maintained)
			'
			'Export just non-hidden text - we should not see disabled controls anyway because
			'ExportSelectedLanguagesOnly is also true - but also the "Other Strings" nodes, as
			'these objects are disabled for editing
			If ExportNonSelectedTexts Then
				GetNonHiddenTranslatableNodes(ComponentNode.Nodes, PropertyList)
			Else
				GetEnabledNodes(ComponentNode, PropertyList)
				For idx As Integer = (PropertyList.Count - 1) To 0 Step -1
					If mExportedIDs.Contains(PropertyList(idx).StringId) = False Then
						PropertyList.RemoveAt(idx)
					End If
				Next
			End If

			If PropertyList.Count Then

				Dim Node As clsLanguageGridRow
				Dim StringID As IStringID
				Dim WorkingText As String
				Dim trn As ITranslation

				Log("Component {0} at line number {1}", ComponentNode.ComponentName, iRow)
				'Record the control name and basic details
				SourceSheet.Cells(iRow, enumSourceWorksheetColumns.csType) = "Component"
				SourceSheet.Cells(iRow, enumSourceWorksheetColumns.csComponent) = ComponentNode.RelativeComponentName

				rRange = SourceSheet.Range(SourceSheet.Cells(iRow, 1), SourceSheet.Cells(iRow, ColumnOffset2 - 1))
				rRange.Interior.Color = OLECvt.ToOleColor(Color.FromArgb(255, 255, 255, 153))
				rRange.BorderAround(XlLineStyle.xlContinuous, XlBorderWeight.xlMedium, XlColorIndex.xlColorIndexAutomatic)
				rRange.Font.Size = 18
				iRow = iRow + 1

				For Each Node In PropertyList
					Log("Property {0} at line number {1}", Node.FullName, iRow)
					SourceSheet.Cells(iRow, enumSourceWorksheetColumns.csType) = "Text"
					SourceSheet.Cells(iRow, enumSourceWorksheetColumns.csComponent) = Node.ComponentName
					' Node.Name is written as is; ImportFromSourceWorksheet recognises the forms
					' it may take.
					SourceSheet.Cells(iRow, enumSourceWorksheetColumns.csName) = Node.Name
					SourceSheet.Cells(iRow, enumSourceWorksheetColumns.csOldStringID) = Node.StringId
					SourceSheet.Cells(iRow, enumSourceWorksheetColumns.csNewStringID) = Node.StringId

					If ExportNonSelectedTexts Then
						If IsEnabled(Node.NodeType) Then
							SourceSheet.Cells(iRow, enumSourceWorksheetColumns.csNextColumn) = "x"
						End If
						rCell = SourceSheet.Cells(iRow, enumSourceWorksheetColumns.csNextColumn)
						rCell.Locked = False
					End If

					For Each SelectedLanguage In LanguageList

						iCol = SelectedLanguage.ExcelColumn

						WorkingText = String.Empty
						If IsEnabled(Node.NodeType) Then
							'Enabled item. Translate just enabled (i.e. not missing) items when partially translated
							trn = MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, SelectedLanguage.IetfTag)
							If trn Is Nothing Then
								'No exact match. Look for a close match if flow control is On
								If UseResourceFallback Then
									If SelectedLanguage.FallbackIetfTag.Length > 0 Then
										'Look for a relative match. If used, put Right-to-left characters at start of string
										trn = MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, SelectedLanguage.FallbackIetfTag)
									End If
								End If
							End If

							If trn IsNot Nothing OrElse UseResourceFallback Then
								'Translate the text
								If trn IsNot Nothing Then
									WorkingText = trn.Text
								Else
									WorkingText = Node.OriginalText
								End If
							End If
						Else
							'Disabled item. Just translate the original text
							WorkingText = Node.OriginalText
						End If

						'Excel wants instructing to treat the value as text - if it is text. For example
						'if it starts with "=" or a digit. This strikes me as a bug in Excel, because
						'the inverted comma is not displayed as the first character of the Cell in Excel.
						If WorkingText.Length > 0 Then
							Select Case WorkingText.Chars(0)
								Case "'"c, "="c
									'Already starts with an inverted comma, or would be interpreted as a formula
									WorkingText = "'" & WorkingText
									Log("Leading inverted comma added for Excel")
								Case Else
									If Char.IsDigit(WorkingText.Chars(0)) Then
										'Otherwise Excel trims trailing zeros from whole numbers 
										'and may on some systems convert numbers to its internal format which has loss of
										'accuracy. As a text string, it's converted back to a number by visual basic when read.
										WorkingText = "'" & WorkingText
										Log("Leading inverted comma added for Excel")
									End If
							End Select
						End If

						Log("Cell ({0},{1}) = {2}", iRow, iCol, WorkingText)
						SourceSheet.Cells(iRow, iCol) = WorkingText
						rCell = SourceSheet.Cells(iRow, iCol)
						rCell.Borders(XlBordersIndex.xlEdgeLeft).LineStyle = XlLineStyle.xlContinuous
						rCell.Locked = False
						rCell.WrapText = True
					Next

					StringID = MLProject.TranslationStore.GetStringID(Node.StringId)
					If StringID IsNot Nothing Then
						SourceSheet.Cells(iRow, ColumnOffset1) = StringID.Comment
					End If

					rCell = SourceSheet.Cells(iRow, ColumnOffset1)
					rCell.Font.Italic = True
					rCell.Borders(XlBordersIndex.xlEdgeLeft).LineStyle = XlLineStyle.xlContinuous
					rCell.Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlContinuous
					rCell.Locked = False
					rCell.WrapText = True

					iRow = iRow + 1
				Next

			End If

			ControlsCount = ControlsCount + 1
			RaiseEvent ProgressValue(ControlsCount)
		Next ComponentNode

		Log("Protecting source code worksheet")

		SourceSheet.Protect()

		'Autofit all columns except comment heading
		Try
			SourceSheet.Columns(enumSourceWorksheetColumns.csType).AutoFit()
			SourceSheet.Columns(enumSourceWorksheetColumns.csName).AutoFit()
			SourceSheet.Columns(enumSourceWorksheetColumns.csOldStringID).AutoFit()
			SourceSheet.Columns(enumSourceWorksheetColumns.csNewStringID).AutoFit()
			SourceSheet.Columns(enumSourceWorksheetColumns.csNextColumn).AutoFit()
		Catch
			'Might throw an error for some locales because column width is measured
			'as an integer. Is better than my kluge of splitting column 7 into 3
			'different sized columns.
		End Try
	End Sub

	Private Sub SimpleExcelImport_ProgressInit(ByVal Value As Integer, ByVal Max As Integer) Handles SimpleExcelImport.ProgressInit
		RaiseEvent ProgressInit(Value, Max)
	End Sub

	Private Sub SimpleExcelImport_ProgressText(ByVal Text As String) Handles SimpleExcelImport.ProgressText
		RaiseEvent ProgressText(Text)
	End Sub

	Private Sub SimpleExcelImport_ProgressValue(ByVal Value As Integer) Handles SimpleExcelImport.ProgressValue
		RaiseEvent ProgressValue(Value)
	End Sub

	Public ReadOnly Property MultipleWorksheet() As Boolean Implements ifSpreadsheet.MultipleWorksheet
		Get
			MultipleWorksheet = True
		End Get
	End Property

	Public ReadOnly Property MultipleProject() As Boolean Implements ifSpreadsheet.MultipleProject
		Get
			MultipleProject = False
		End Get
	End Property

	Public ReadOnly Property Name() As String Implements ifSpreadsheet.Name
		Get
			Name = MLString.ml_string(1543, "3 worksheet structured format")
		End Get
	End Property

	Public Function CheckWorksheetFormat(ByVal Sheet As Object) As Boolean Implements ifSpreadsheet.CheckWorksheetFormat
		' Always False, so this format is never offered for a single worksheet.
		Return False
	End Function

	Public Function GetLanguagesFromWorksheet(ByVal MLProject As clsProject, ByVal Sheet As Object) As List(Of clsImportLangListItem) Implements ifSpreadsheet.GetLanguagesFromWorksheet
		Return Nothing
	End Function

	Public Sub ImportFromWorksheet(ByVal MLProject As clsProject, ByVal Sheet As Object, ByVal UpdateStatusOfAllTexts As Boolean, _
										ByVal UseEscapeSequences As Boolean, ByVal LanguageList As List(Of clsImportLangListItem), _
									   ByRef LangAdded As Boolean, ByRef OrigIDsForProject As Wintellect.PowerCollections.OrderedMultiDictionary(Of String, Integer)) Implements ifSpreadsheet.ImportFromWorksheet
	End Sub

	Public Function ExportToWorksheet(ByVal MLProject As clsProject, _
									  ByVal ExcelApp As Object, _
									  ByVal DestinationFile As String, _
									  ByVal WorksheetName As String, _
									  ByVal UseResourceFallback As Boolean, _
									  ByVal OnlySelectedStatus As Boolean, _
									  ByVal UseBackgroundColour As Boolean, _
									  ByVal UseEscapeSequences As Boolean, _
									  ByVal ExportNonSelectedTexts As Boolean) As Boolean Implements ifSpreadsheet.ExportToWorksheet

		Dim ExcelApplication As Object = Nothing
		Dim ControlsSheet As Object = Nothing
		Dim SourceSheet As Object = Nothing
		Dim TextsSheet As Object = Nothing
		Dim ProjectSheet As Object = Nothing
		Dim ExportedOK As Boolean = False

		Try

			Dim WorksheetPtr As Integer = 1
			Dim UsedIDs As List(Of Integer)

			Log("Excel 3 worksheet export started")

			UsedIDs = ListOfUsedIDs(MLProject)

			If WorksheetPtr = 1 Then

				' An empty template setting stops the export before Excel opens anything, so
				' Finally has nothing to save or close.
				Dim TemplateFile As String = AddInSettings.ExcelTemplate
				If TemplateFile.Length = 0 Then
					clsMessage.ShowMessage(MLString.ml_string(518, "No template file for Excel export.") & vbCrLf _
							& MLString.ml_string(519, "You can configure the location of the template via the Multi-Language for Visual Studio settings dialog."), _
							MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
					Exit Try
				End If

				Dim Version As String
				Dim Pos As Integer
				Dim ExcelVersion As Integer

				Log("Create Excel worksheet from template")

				'Create a new file from the template file. Might be a file suitable for a different
				'locale
				ExcelApplication = ExcelApp.Workbooks.Open(TemplateFile)

				Try
					' Turns off the compatibility checker so saving in the older format does not
					' stop on its dialog.
					ExcelApplication.CheckCompatibility = False
				Catch ex As Exception
					'The Excel template doesn't have the property e.g. it's A3 or Xls
				End Try

				Version = CStr(ExcelApp.Version)
				' Keeps the major part of the version string, e.g. "14.0" gives 14.
				Pos = Version.IndexOfAny(".,".ToCharArray)
				If Pos > 0 Then
					Version = Version.Substring(0, Pos)
				End If
				ExcelVersion = CInt(Version)

				' Stops workbook event macros in the template from running while the sheets are
				' rewritten. Finally turns events back on.
				ExcelApp.EnableEvents = False

				Try
					'It's possible that the user will cancel the Excel save dialog so
					'that the file is not written. For repeated exports to the same
					'place, it would be tedious to have to answer "No" to use the same
					'file name every time. So we trap the cancellation here and report
					'to the user that the export or import failed, and offer no help.
					If ExcelVersion < 12 Then
						' Either branch saves in the binary .xls format; the constant differs by
						' Excel version.
						ExcelApplication.SaveAs(DestinationFile, XlFileFormat.xlWorkbookNormal)
					Else
						ExcelApplication.SaveAs(DestinationFile, XlFileFormat.xlExcel8)
					End If

					ExportedOK = True
				Catch ex As System.Runtime.InteropServices.COMException
					ExportedOK = False
				End Try

				If Not ExportedOK Then
					clsMessage.ShowMessage(String.Format(MLString.ml_string(2188, "Failed to write Excel file{0}{1}{0}This might mean that it is write protected, or that you cancelled the operation."), vbCrLf, DestinationFile), _
							MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
					Exit Try
				End If

				'Get the list of selected languages
				If OnlySelectedStatus Then
					'Get list of exported IDs list from translation store
					Dim ExportedLanguages As List(Of String)
					ExportedLanguages = New List(Of String)
					For Each MLLanguage In MLProject.Languages
						If MLLanguage.Selected Then
							If MLLanguage.Filtered Then
								ExportedLanguages.Add(MLLanguage.IetfTag)
							End If
						End If
					Next
					mExportedIDs = ListOfUntranslatedIds(MLProject.TranslationStore, UsedIDs, ExportedLanguages)
				Else
					'Exported ID list is just all IDs
					mExportedIDs = UsedIDs
				End If

				'Locate each of the component worksheets
				ControlsSheet = GetSheetByCodeName(ExcelApplication.Worksheets, "VBAControls")
				SourceSheet = GetSheetByCodeName(ExcelApplication.Worksheets, "VBASource")
				TextsSheet = GetSheetByCodeName(ExcelApplication.Worksheets, "VBATexts")
				ProjectSheet = GetSheetByCodeName(ExcelApplication.Worksheets, "WelcomePage")

				If ControlsSheet Is Nothing Then
					clsMessage.ShowMessage(MLString.ml_string(520, "Controls worksheet (CodeName=""VBAControls"") not found in Excel template"), _
							MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
					ExportedOK = False
					Exit Try
				End If

				If SourceSheet Is Nothing Then
					clsMessage.ShowMessage(MLString.ml_string(521, "Source code worksheet (CodeName=""VBASource"") not found in Excel template"), _
							MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
					ExportedOK = False
					Exit Try
				End If

				If TextsSheet Is Nothing Then
					clsMessage.ShowMessage(MLString.ml_string(522, "Texts worksheet (CodeName=""VBATexts"") not found in Excel template"), _
							MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
					ExportedOK = False
					Exit Try
				End If

				'Export each of the component worksheets
				ExportControls(MLProject, ControlsSheet, UseResourceFallback, ExportNonSelectedTexts)

				ExportSource(MLProject, SourceSheet, UseResourceFallback, ExportNonSelectedTexts)

				'Export all of the texts to the texts worksheet, using standard code. Tell the
				'Simple code to not export the IetfTag in the first column (The Simple is only
				'creating one sheet, and its primary key is "English text", the primary key of the
				'Excel template sheet is LangCode)
				Dim SimpleExcel As clsSimpleExcel
				SimpleExcel = New clsSimpleExcel
				' The Texts sheet is filled through clsSimpleExcel with its language tag column
				' turned off, to match the template's Texts layout.
				SimpleExcel.ExportIetfTag = False

				SimpleExcelImport = SimpleExcel
				TextsSheet.Unprotect()
				' Clear also removes formatting, unlike ClearContents on the other two sheets.
				TextsSheet.Cells.Clear()
				TextsSheet.Cells.Locked = True
				SimpleExcelImport.ExportToOpenWorkbook(MLProject, TextsSheet, UseResourceFallback, OnlySelectedStatus, UseBackgroundColour, UseEscapeSequences)
				TextsSheet.Protect()
				SimpleExcelImport = Nothing
			End If

		Catch ex As Exception
			Dim ErrForm As New frmError
			ErrForm.ShowError(ex, "Unhandled error performing Excel Export")
			ExportedOK = False
		Finally

			' The sheet switch happens only when the template has a WelcomePage sheet. Very hidden
			' sheets cannot be unhidden from Excel's own menus, only from code.
			If ProjectSheet IsNot Nothing Then
				ProjectSheet.Visible = XlSheetVisibility.xlSheetVisible

				If ControlsSheet IsNot Nothing Then ControlsSheet.Visible = XlSheetVisibility.xlSheetVeryHidden
				If SourceSheet IsNot Nothing Then SourceSheet.Visible = XlSheetVisibility.xlSheetVeryHidden
				If TextsSheet IsNot Nothing Then TextsSheet.Visible = XlSheetVisibility.xlSheetVeryHidden
			End If

			ControlsSheet = Nothing
			SourceSheet = Nothing
			TextsSheet = Nothing

			ProjectSheet = Nothing

			' Save writes under the DestinationFile name given to SaveAs. Close(False) then
			' discards any unsaved changes, including after an error.
			If ExportedOK Then
				Log("Saving Excel file")
				ExcelApplication.Save()
			End If
			If ExcelApplication IsNot Nothing Then
				ExcelApplication.Close(False)
			End If
			ExcelApplication = Nothing

			ExcelApp.EnableEvents = True

		End Try

		Return ExportedOK

	End Function

	Public Sub ExportToOpenWorkbook(ByVal MLProject As clsProject, ByVal ExlSheet As Object, ByVal UseResourceFallback As Boolean, ByVal OnlySelectedStatus As Boolean, ByVal UseBackgroundColour As Boolean, ByVal UseEscapeSequences As Boolean) Implements ifSpreadsheet.ExportToOpenWorkbook
		' This format exports only through ExportToWorksheet, which builds all three sheets from
		' the template.
		Throw New Exception("Internal error. ExportToOpenWorkbook not supported by clsStructuredExcel.")
	End Sub

End Class
