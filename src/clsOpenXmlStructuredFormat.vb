' Exports a project to a macro-enabled workbook made from a template and reads such a workbook
' back, using three worksheets identified by code name: controls, source code and texts. On export
' it copies the template, hides and renames the worksheets, writes the controls and source rows
' itself, and passes the texts worksheet to a clsOpenXmlSimpleFormat instance that shares the same
' mUtil and its styles. On import the texts worksheet goes to the simple format first; then the
' controls and source rows are scanned for edited string IDs or changed "Selected" marks, which
' are applied to the project. Export and import rely on the same fixed columns and on data rows
' starting at row 3. While a simple-format helper is assigned to the WithEvents field, its
' progress events are relayed as this object's own.
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Packaging
Imports Wintellect.PowerCollections


''' <summary>
''' Implements the multi-worksheet side of ifSpreadsheet; the per-worksheet members are stubs that
''' return False or Nothing, do nothing or throw.
''' </summary>
Class clsOpenXmlStructuredFormat
  Implements ifSpreadsheet


  ''' <summary>
  ''' Holds the helper only during one import or export call and is reset to Nothing afterwards, so
  ''' the Handles methods at the end of the class relay its progress events only while that call
  ''' runs.
  ''' </summary>
  Private WithEvents SimpleExcelImport As ifSpreadsheet

  ''' <summary>
  ''' A single instance is used for cell access and styles. ExportToWorksheet builds the style sheet
  ''' through it and then gives the same instance to the texts exporter, so style indices such as
  ''' CellFormat_ComponentHeader mean the same thing on all three worksheets.
  ''' </summary>
  Private mUtil As New clsOpenXmlUtil
  ''' <summary>A list of string IDs to be exported. Non-enabled IDs that are used in the current project may be missing for languages in a new project.</summary>
  Private mExportedIDs As List(Of Integer)

  ''' --------------------------------------------------
  ''' <summary>
  ''' This format has more than one worksheet. Some of the other import and export formats expect
  ''' the complete project and extract the selected worksheet data inside the ifSpreadsheet class.
  ''' This format queries the selected worksheets and calls the ifSpreadsheet worksheet import
  ''' and export routines directly.
  ''' </summary>
  ''' --------------------------------------------------
  Public ReadOnly Property MultipleWorksheet As Boolean Implements ifSpreadsheet.MultipleWorksheet
    Get
      Return True
    End Get
  End Property

  Public Event ProgressText(Text As String) Implements ifSpreadsheet.ProgressText
  Public Event ProgressInit(Value As Integer, Max As Integer) Implements ifSpreadsheet.ProgressInit
  Public Event ProgressValue(Value As Integer) Implements ifSpreadsheet.ProgressValue

  ''' --------------------------------------------------
  ''' <summary>
  ''' This format cannot store multiple independent projects in one workbook. It
  ''' saves the complete project and not just the selected worksheet.
  ''' </summary>
  ''' --------------------------------------------------
  Public ReadOnly Property MultipleProject As Boolean Implements ifSpreadsheet.MultipleProject
    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property Name() As String Implements ifSpreadsheet.Name
    Get
      Return ml_string(1543, "3 worksheet structured format")
    End Get
  End Property

  ''' --------------------------------------------------
  ''' <summary>
  ''' This routine scans the workbook for the three worksheets of this format.
  ''' </summary>
  ''' --------------------------------------------------
  Function CheckWorkbookFormat(ExlBookPart As WorkbookPart, _
                               ExlSheetPart As WorksheetPart) As Boolean Implements ifSpreadsheet.CheckWorkbookFormat
    ' Each worksheet is matched on its VBA code name, not its visible name, so a user can rename
    ' tabs without breaking detection. The null-conditional chain makes a worksheet without
    ' SheetProperties fail to match instead of throwing.
    Dim ControlsSheet As WorksheetPart = ExlBookPart.WorksheetParts.FirstOrDefault(Function(s) CStr(s.Worksheet?.SheetProperties?.CodeName) = "VBAControls")
    Dim SourceSheet As WorksheetPart = ExlBookPart.WorksheetParts.FirstOrDefault(Function(s) CStr(s.Worksheet?.SheetProperties?.CodeName) = "VBASource")
    Dim TextsSheet As WorksheetPart = ExlBookPart.WorksheetParts.FirstOrDefault(Function(s) CStr(s.Worksheet?.SheetProperties?.CodeName) = "VBATexts")

    ' All three code-named worksheets must exist; if any is missing the workbook is not in this
    ' format.
    If ControlsSheet Is Nothing Then Return False
    If SourceSheet Is Nothing Then Return False
    If TextsSheet Is Nothing Then Return False

    ' With no particular worksheet given, the whole workbook counts as a match. With one given, it
    ' must be one of the three format worksheets; any other worksheet in the same workbook returns
    ' False.
    If ExlSheetPart Is Nothing Then Return True
    If ControlsSheet Is ExlSheetPart OrElse SourceSheet Is ExlSheetPart OrElse TextsSheet Is ExlSheetPart Then Return True

    Return False
  End Function

  ''' --------------------------------------------------
  ''' <summary>
  ''' This routine searches the texts worksheet and reads its languages via the simple format.
  ''' </summary>
  ''' <param name="MLProject">The destination project.</param>
  ''' --------------------------------------------------
  Function GetLanguagesFromWorkbook(MLProject As clsProject, ExlBookPart As WorkbookPart) As List(Of clsImportLangListItem) Implements ifSpreadsheet.GetLanguagesFromWorkbook
    Dim ExlSheetPart As WorksheetPart
    Dim Result As List(Of clsImportLangListItem) = Nothing

    ' Only the texts worksheet has language columns, so language detection goes to the simple
    ' format for that one sheet. If the workbook has no worksheet with code name VBATexts, Nothing
    ' is returned instead of an empty list.
    ExlSheetPart = ExlBookPart.WorksheetParts.FirstOrDefault(Function(s) CStr(s.Worksheet?.SheetProperties?.CodeName) = "VBATexts")
    If ExlSheetPart IsNot Nothing Then
      ' The helper is assigned to the WithEvents field so its progress events are relayed while it
      ' runs; setting it to Nothing afterwards detaches those handlers.
      SimpleExcelImport = New clsOpenXmlSimpleFormat
      Result = SimpleExcelImport.GetLanguagesFromWorksheet(MLProject, ExlBookPart, ExlSheetPart)
      SimpleExcelImport = Nothing
    End If

    Return Result
  End Function

  ''' --------------------------------------------------
  ''' <summary>
  ''' Import all worksheets: texts, controls and source code.
  ''' </summary>
  ''' <param name="MLProject">The destination project.</param>
  ''' --------------------------------------------------
  Public Sub ImportFromWorkbook(MLProject As clsProject, ExlBookPart As WorkbookPart, UpdateStatusOfAllTexts As Boolean, UseEscapeSequences As Boolean, LanguageList As List(Of clsImportLangListItem), ByRef LangAdded As Boolean, ByRef OrigIDsForProject As OrderedMultiDictionary(Of String, Integer)) Implements ifSpreadsheet.ImportFromWorkbook
    Log("Excel import")

    ' No Nothing check is made here, so all three worksheets are expected to exist, which is what
    ' CheckWorkbookFormat tests. A missing worksheet is passed to the import routines as Nothing.
    Dim ControlsSheet As WorksheetPart = ExlBookPart.WorksheetParts.FirstOrDefault(Function(s) CStr(s.Worksheet?.SheetProperties?.CodeName) = "VBAControls")
    Dim SourceSheet As WorksheetPart = ExlBookPart.WorksheetParts.FirstOrDefault(Function(s) CStr(s.Worksheet?.SheetProperties?.CodeName) = "VBASource")
    Dim TextsSheet As WorksheetPart = ExlBookPart.WorksheetParts.FirstOrDefault(Function(s) CStr(s.Worksheet?.SheetProperties?.CodeName) = "VBATexts")

    ' Texts are imported first through the simple format, which can add languages and reports that
    ' through the ByRef LangAdded; the string ID changes in the controls and source worksheets are
    ' applied after that.
    SimpleExcelImport = New clsOpenXmlSimpleFormat
    SimpleExcelImport.ImportFromWorksheet(MLProject, ExlBookPart, TextsSheet, UpdateStatusOfAllTexts, UseEscapeSequences, LanguageList, LangAdded, OrigIDsForProject)
    SimpleExcelImport = Nothing

    ImportFromControlsWorksheet(MLProject, ExlBookPart, ControlsSheet)
    ImportFromSourceWorksheet(MLProject, ExlBookPart, SourceSheet)

    RaiseEvent ProgressText(ml_string(337, "Import complete"))
  End Sub


  ''' <summary>
  ''' Always False, so a single worksheet is never taken to be this format; only the workbook-level
  ''' check can match.
  ''' </summary>
  Function CheckWorksheetFormat(Book As WorkbookPart, Sheet As WorksheetPart) As Boolean Implements ifSpreadsheet.CheckWorksheetFormat
    Return False
  End Function

  ''' --------------------------------------------------
  ''' <summary>
  ''' Not supported by this reader.
  ''' </summary>
  ''' <param name="MLProject">The destination project.</param>
  ''' --------------------------------------------------
  Function GetLanguagesFromWorksheet(MLProject As clsProject, Book As WorkbookPart, Sheet As WorksheetPart) As List(Of clsImportLangListItem) Implements ifSpreadsheet.GetLanguagesFromWorksheet
    Return Nothing
  End Function

  ''' <summary>
  ''' Left empty: MultipleWorksheet returns True, so importing goes through ImportFromWorkbook,
  ''' which handles all three worksheets.
  ''' </summary>
  Public Sub ImportFromWorksheet(MLProject As clsProject, Book As WorkbookPart, Sheet As WorksheetPart, UpdateStatusOfAllTexts As Boolean, UseEscapeSequences As Boolean, LanguageList As List(Of clsImportLangListItem), ByRef LangAdded As Boolean, ByRef OrigIDsForProject As OrderedMultiDictionary(Of String, Integer)) Implements ifSpreadsheet.ImportFromWorksheet

  End Sub


  ''' --------------------------------------------------
  ''' <summary>
  ''' Export to the 3 worksheet excel format.
  ''' </summary>
  ''' <param name="MLProject">The project to be exported</param>
  ''' <param name="DestinationFile">The destination XLSX or XLSM file.</param>
  ''' <param name="WorksheetName">Not used.</param>
  ''' <param name="UseResourceFallback">If this parameter is set the resource fallback is used for the export.</param>
  ''' <param name="OnlySelectedStatus">Export only entries that are marked as selected.</param>
  ''' <param name="UseBackgroundColour">Use background colours to distinguish texts that changed in status.</param>
  ''' <param name="UseEscapeSequences">Replace control characters with escape sequences.</param>
  ''' <param name="ExportNonSelectedTexts">Export also texts that are not marked as selected. Can be used to export the strings that are no longer in the source code.</param>
  ''' --------------------------------------------------
  Public Function ExportToWorksheet(MLProject As clsProject, _
      DestinationFile As String, _
      WorksheetName As String, _
      UseResourceFallback As Boolean, _
      OnlySelectedStatus As Boolean, _
      UseBackgroundColour As Boolean, _
      UseEscapeSequences As Boolean, _
      ExportNonSelectedTexts As Boolean) As Boolean Implements ifSpreadsheet.ExportToWorksheet

    Dim SourceFile As String
    Dim MySpreadSheet As SpreadsheetDocument
    Dim MyWorkbookPart As WorkbookPart = Nothing
    Dim MyWorkbook As Workbook = Nothing
    Dim MyAgrSheet As Sheet = Nothing
    Dim MySourceSheet As Sheet = Nothing
    Dim MyTextsSheet As Sheet = Nothing
    Dim MyMacrosSheet As Sheet = Nothing
    Dim AgrSheetPart As WorksheetPart = Nothing
    Dim SourceSheetPart As WorksheetPart = Nothing
    Dim TextsSheetPart As WorksheetPart = Nothing
    Dim MacrosSheetPart As WorksheetPart = Nothing
    Dim ControlsSheet As Worksheet = Nothing
    Dim SourceSheet As Worksheet = Nothing
    Dim TextsSheet As Worksheet = Nothing

    Log("Excel 3 worksheet export started")

    ' The full list of used IDs; it is exported as is unless OnlySelectedStatus narrows it below.
    Dim AllIDs As List(Of Integer) = ListOfUsedIDs(MLProject)

    ' Open and import into a new document

    SourceFile = AddInSettings.ExcelTemplate
    ' Change extension to xlsm
    SourceFile = System.IO.Path.ChangeExtension(SourceFile, ".xlsm")

    If SourceFile.Length = 0 Then
      clsMessage.ShowMessage(ml_string(518, "No template file for Excel export.") & vbCrLf & _
                  ml_string(519, "You can configure the location of the template via the Multi-Language for Visual Studio settings dialog."), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
      Return False
    End If
    If Not System.IO.File.Exists(SourceFile) Then
      clsMessage.ShowMessage("Template file for Excel Export missing." & vbCrLf & _
                  ml_string(519, "You can configure the location of the template via the Multi-Language for Visual Studio settings dialog."), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
      Return False
    End If
    Log("Copy Excel worksheet from template")
    ' The output is always saved as .xlsm, whatever extension the caller gives. For example
    ' "C:\out\proj.xlsx" becomes "C:\out\proj.xlsm", matching the template extension set above.
    DestinationFile = System.IO.Path.ChangeExtension(DestinationFile, ".xlsm")

    ' The template is copied over any existing file with that name, and the copy is then opened
    ' writable, so the template itself is never changed.
    System.IO.File.Copy(SourceFile, DestinationFile, True)
    MySpreadSheet = SpreadsheetDocument.Open(DestinationFile, True)
    ' Each Return False inside this block still runs the Finally clause, so the document is
    ' closed. The copied file stays on disk as the unmodified template copy.
    Try
    MyWorkbookPart = MySpreadSheet.WorkbookPart
    MyWorkbook = MyWorkbookPart.Workbook

    ' locate the worksheets of the template
    AgrSheetPart = MyWorkbookPart.WorksheetParts.FirstOrDefault(Function(s) CStr(s.Worksheet.SheetProperties.CodeName) = "VBAControls")
    SourceSheetPart = MyWorkbookPart.WorksheetParts.FirstOrDefault(Function(s) CStr(s.Worksheet.SheetProperties.CodeName) = "VBASource")
    TextsSheetPart = MyWorkbookPart.WorksheetParts.FirstOrDefault(Function(s) CStr(s.Worksheet.SheetProperties.CodeName) = "VBATexts")
    MacrosSheetPart = MyWorkbookPart.WorksheetParts.FirstOrDefault(Function(s) CStr(s.Worksheet.SheetProperties.CodeName) = "WelcomePage")
    If AgrSheetPart Is Nothing Then
      clsMessage.ShowMessage(ml_string(520, "Controls worksheet (CodeName=""VBAControls"") not found in Excel template"), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
      Return False
    End If
    If SourceSheetPart Is Nothing Then
      clsMessage.ShowMessage(ml_string(521, "Source code worksheet (CodeName=""VBASource"") not found in Excel template"), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
      Return False
    End If
    If TextsSheetPart Is Nothing Then
      clsMessage.ShowMessage(ml_string(522, "Texts worksheet (CodeName=""VBATexts"") not found in Excel template"), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
      Return False
    End If
    If MacrosSheetPart Is Nothing Then
      clsMessage.ShowMessage("Welcome worksheet (CodeName=""WelcomePage"") not found in Excel template", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
      Return False
    End If

    ' The Sheet entry in workbook.xml refers to its worksheet part through the relationship ID, so
    ' the part's ID is used to find the entry whose name and visibility can be set.
    Dim SheetId As String = MyWorkbookPart.GetIdOfPart(AgrSheetPart)
    MyAgrSheet = MyWorkbook.Descendants(Of Sheet).FirstOrDefault(Function(s) CStr(s.Id) = SheetId)
    If MyAgrSheet IsNot Nothing Then
      MyAgrSheet.Name = "Controls"
      ' VeryHidden worksheets cannot be unhidden from Excel's normal Unhide dialog, so the three
      ' data worksheets stay out of the user's view while the workbook's own macros can still use
      ' them.
      MyAgrSheet.State = SheetStateValues.VeryHidden
    End If

    SheetId = MyWorkbookPart.GetIdOfPart(SourceSheetPart)
    MySourceSheet = MyWorkbook.Descendants(Of Sheet).FirstOrDefault(Function(s) CStr(s.Id) = SheetId)
    If MySourceSheet IsNot Nothing Then
      MySourceSheet.Name = "Source Code"
      MySourceSheet.State = SheetStateValues.VeryHidden
    End If

    SheetId = MyWorkbookPart.GetIdOfPart(TextsSheetPart)
    MyTextsSheet = MyWorkbook.Descendants(Of Sheet).FirstOrDefault(Function(s) CStr(s.Id) = SheetId)
    If MyTextsSheet IsNot Nothing Then
      MyTextsSheet.Name = "Texts"
      MyTextsSheet.State = SheetStateValues.VeryHidden
    End If

    SheetId = MyWorkbookPart.GetIdOfPart(MacrosSheetPart)
    MyMacrosSheet = MyWorkbook.Descendants(Of Sheet).FirstOrDefault(Function(s) CStr(s.Id) = SheetId)
    ' Only the welcome worksheet stays visible, under the name "Macros", so it is the sheet a user
    ' sees when opening the file.
    If MyMacrosSheet IsNot Nothing Then
      MyMacrosSheet.Name = "Macros"
      MyMacrosSheet.State = SheetStateValues.Visible
    End If

    ' Styles must exist before any cell is written, because the export routines and the texts
    ' exporter use the style indices this call sets up.
    mUtil.CreateStyleSheet(MyWorkbookPart)

    ControlsSheet = AgrSheetPart.Worksheet
    SourceSheet = SourceSheetPart.Worksheet
    TextsSheet = TextsSheetPart.Worksheet

    ' Create a list of ID that are to be exported
    If OnlySelectedStatus Then
      ' With OnlySelectedStatus set, only languages that are both Selected and Filtered decide
      ' which IDs count as untranslated, and only those IDs are kept in mExportedIDs.
      Dim SelectedLanguages As New List(Of String)
      For Each MyLanguage In MLProject.Languages
        If MyLanguage.Selected AndAlso MyLanguage.Filtered Then SelectedLanguages.Add(MyLanguage.IetfTag)
      Next
      mExportedIDs = ListOfUntranslatedIds(MLProject.TranslationStore, AllIDs, SelectedLanguages)
    Else
      mExportedIDs = AllIDs
    End If

    ' The controls and source worksheets are written directly from the node trees; the texts
    ' worksheet is written last by the simple format into the open part.
    ExportControls(MLProject, ControlsSheet, UseResourceFallback, ExportNonSelectedTexts)
    ExportSource(MLProject, SourceSheet, UseResourceFallback, ExportNonSelectedTexts)
    Dim NewSimpleExcel As New clsOpenXmlSimpleFormat
    ' The simple exporter gets this class's mUtil, so the styles created above are reused rather
    ' than built again; ExportIetfTag is switched off for the texts worksheet of this format.
    NewSimpleExcel.ExportIetfTag = False
    NewSimpleExcel.Util = mUtil
    SimpleExcelImport = NewSimpleExcel
    SimpleExcelImport.ExportToOpenWorkbook(MLProject, TextsSheetPart, UseResourceFallback, OnlySelectedStatus, UseBackgroundColour, UseEscapeSequences)

    ' Add sheet protection to the texts worksheet
    Dim SheetProtection As SheetProtection = TextsSheet.GetFirstChild(Of SheetProtection)
    ' If the template has no protection element one is created and placed before PageMargins,
    ' because the worksheet schema requires sheetProtection to come before pageMargins.
    If SheetProtection Is Nothing Then
      SheetProtection = New SheetProtection
      Dim PageMargins As PageMargins = TextsSheet.GetFirstChild(Of PageMargins)
      TextsSheet.InsertBefore(SheetProtection, PageMargins)
    End If
    SheetProtection.Sheet = True
    SheetProtection.Objects = True
    SheetProtection.Scenarios = True

    SimpleExcelImport = Nothing

    ' Saving the workbook part writes the changes into the copied file; Close in the Finally
    ' clause then releases it.
    MyWorkbook.Save()
    Finally
      MySpreadSheet.Close()
    End Try

    Return True
  End Function

  Public Sub ExportToOpenWorkbook(MLProject As clsProject, ExlSheet As WorksheetPart, UseResourceFallback As Boolean, OnlySelectedStatus As Boolean, UseBackgroundColour As Boolean, UseEscapeSequences As Boolean) Implements ifSpreadsheet.ExportToOpenWorkbook
    ' Never valid for this format; ExportToWorksheet calls ExportToOpenWorkbook only on the
    ' simple-format helper.
    Throw New Exception("Internal error. ExportToOpenWorkbook not supported by clsStructuredExcel.")
  End Sub

  ''' <summary>
  ''' Scans the controls worksheet from row 3 until the first row with an empty Type cell, and
  ''' applies each changed string ID or Selected mark to the matching node in the controls tree.
  ''' </summary>
  Private Sub ImportFromControlsWorksheet(MLProject As clsProject, Book As WorkbookPart, ControlsSheet As WorksheetPart)
    Dim Line As Integer
    Dim Flag As String
    Dim Type As String
    Dim Component As String
    Dim Name As String
    Dim OldIDAsText As String
    Dim NewIDAsText As String
    Dim OldID As Integer
    Dim NewID As Integer
    Dim Selected As Boolean = False
    Dim SelectedInXl As Boolean
    Dim AlreadySelectedInGui As Boolean

    ' replace string id in controls
    Log("Looking for modified string IDs in the Controls worksheet")
    RaiseEvent ProgressText(ml_string(529, "Looking for changed StringIDs in controls worksheet"))

    ' Find out if there is a Selected column
    Flag = mUtil.GetStringFromCell(CInt(enumControlsWorksheetColumns.csNextColumn), 1, Book, ControlsSheet)
    ' The export writes the header "Selected" into column 6 only when non-selected texts were
    ' exported. Without it, column 6 holds the first language, so selection marks are read only
    ' when this header is found (case-insensitive).
    If String.Compare(Flag, "Selected", True) = 0 Then Selected = True

    ' Rows 1 and 2 hold the header and the language-ID subheader written by the export, so data
    ' starts at row 3.
    Line = 3
    Do
      Type = mUtil.GetStringFromCell(CInt(enumControlsWorksheetColumns.csType), Line, Book, ControlsSheet)
      ' Only Text and HtmlText rows are handled; "Component" header rows are skipped but do not
      ' end the loop, since their Type cell is not empty.
      If (String.Compare(Type, "Text", True) = 0) Or (String.Compare(Type, "HtmlText", True) = 0) Then
        OldIDAsText = mUtil.GetStringFromCell(CInt(enumControlsWorksheetColumns.csOldStringID), Line, Book, ControlsSheet)
        NewIDAsText = mUtil.GetStringFromCell(CInt(enumControlsWorksheetColumns.csNewStringID), Line, Book, ControlsSheet)
        ' TryParse sets the value to 0 when the cell is empty or not a number, so an emptied New
        ' ID cell with Old ID 17 gives NewID 0 and counts as a changed ID.
        Integer.TryParse(OldIDAsText, OldID)
        Integer.TryParse(NewIDAsText, NewID)

        ' Both flags are declared inside the loop, so they are reset to False for every row.
        Dim StringIdChanged As Boolean = OldID <> NewID
        Dim Selected_Changed_To_False As Boolean = False
        Dim Selected_Changed_To_True As Boolean = False

        If Selected Then
          SelectedInXl = HasContent(mUtil.GetStringFromCell(CInt(enumControlsWorksheetColumns.csNextColumn), Line, Book, ControlsSheet).Trim)
          ' An Old ID of -1 means the text was not selected at export time. For example Old ID -1
          ' with "x" in the Selected column sets Selected_Changed_To_True; Old ID 42 with an empty
          ' Selected cell sets Selected_Changed_To_False.
          AlreadySelectedInGui = OldID <> -1
          If Not AlreadySelectedInGui AndAlso SelectedInXl Then
            ' Text got selected in Excel file
            Selected_Changed_To_True = True
          ElseIf AlreadySelectedInGui AndAlso Not SelectedInXl Then
            ' Text got de-selected in Excel file
            Selected_Changed_To_False = True
          End If
        End If

        ' Rows with the same ID and no change of selection are skipped without any lookup in the
        ' project.
        If StringIdChanged OrElse Selected_Changed_To_True OrElse Selected_Changed_To_False Then
          Component = mUtil.GetStringFromCell(CInt(enumControlsWorksheetColumns.csComponent), Line, Book, ControlsSheet)
          Name = mUtil.GetStringFromCell(CInt(enumControlsWorksheetColumns.csName), Line, Book, ControlsSheet)

          Log("Modified ID found at line {0}, Component {1}, Name {2}", Line, Component, Name)
          ' Script rows are exported as "Script:" plus a line number, so characters from index 7
          ' on are the number. For example "Script:42" gives LineNo 42; a name whose rest is not a
          ' number is ignored.
          If Name.StartsWith("Script:") Then
            Dim LineNo As Integer
            If Integer.TryParse(Name.Substring(7), LineNo) Then
              UpdateStringIdForScript(MLProject, OldID, NewID, Component, LineNo, Selected_Changed_To_True, Selected_Changed_To_False)
            End If
          Else
            ' Find the component in the control tree
            Dim MyComponent As clsLanguageGridRow
            Dim MyItem As clsLanguageGridRow

            ' The component is found by its internal name, then the property by its full name
            ' among the component's nodes. If either is not found, the row is skipped without a
            ' message.
            MyComponent = FindComponentInControlsTreeByInternalName(MLProject, Component)
            If MyComponent IsNot Nothing Then
              MyItem = FindNodeWithFullNameRecursive(MyComponent.Nodes, Name)
              If MyItem IsNot Nothing Then
                Log("Property located in controls grid at index {0}", MyItem.VirtualIndex)
                Dim SelectedItem As New List(Of clsLanguageGridRow)
                SelectedItem.Add(MyItem)
                ' A deselection only deselects the node and applies no ID change; the web and
                ' non-web projects use separate selection routines.
                If Selected_Changed_To_False Then
                  If MLProject.WebProject Then
                    controlToolWindow.SelectOrDeselectHtmlNodes(MLProject, False, SelectedItem)
                  Else
                    controlToolWindow.SelectOrDeselectControlsNodes(MLProject, False, SelectedItem)
                  End If
                Else
                  If Selected_Changed_To_True Then
                    If MLProject.WebProject Then
                      controlToolWindow.SelectOrDeselectHtmlNodes(MLProject, True, SelectedItem)
                    Else
                      controlToolWindow.SelectOrDeselectControlsNodes(MLProject, True, SelectedItem)
                    End If
                  End If
                  ' If the node already has the new ID, nothing is updated and the case is only
                  ' logged, so importing the same file twice changes nothing more.
                  If MyItem.StringId <> NewID Then
                    controlToolWindow.UpdateStringIdsInPropertiesForNodes(SelectedItem, NewID)
                  Else
                    Log("New ID already used. Excel file probably imported twice.")
                  End If
                End If
              End If
            End If
          End If
        End If
      End If
      ' The loop runs its body once before testing, so the first row with an empty Type cell ends
      ' the scan after it is checked; any rows after a blank one are never read.
      Line += 1
    Loop While Not String.IsNullOrEmpty(Type)

  End Sub

  ''' <summary>
  ''' Mirrors the controls import for the source worksheet, but accepts only Text rows and finds the
  ''' source location by parsing the Name cell instead of looking up a tree node.
  ''' </summary>
  Private Sub ImportFromSourceWorksheet(MLProject As clsProject, Book As WorkbookPart, SourceSheet As WorksheetPart)
    Dim Line As Integer
    Dim Flag As String
    Dim Type As String
    Dim Component As String
    Dim Name As String
    Dim OldIDAsText As String
    Dim NewIDAsText As String
    Dim OldID As Integer
    Dim NewID As Integer
    Dim Selected As Boolean = False
    Dim SelectedInXl As Boolean
    Dim AlreadySelectedInGui As Boolean

    ' replace string id in source code
    Log("Looking for modified string IDs in the Source Code worksheet")
    RaiseEvent ProgressText(ml_string(530, "Looking for changed StringIDs in source code worksheet"))

    Flag = mUtil.GetStringFromCell(CInt(enumSourceWorksheetColumns.csNextColumn), 1, Book, SourceSheet)
    If String.Compare(Flag, "Selected", True) = 0 Then Selected = True

    Line = 3
    Do
      Type = mUtil.GetStringFromCell(CInt(enumSourceWorksheetColumns.csType), Line, Book, SourceSheet)
      ' Only "Text" rows are handled here; the source worksheet has no HtmlText type.
      If String.Compare(Type, "Text", True) = 0 Then
        OldIDAsText = mUtil.GetStringFromCell(CInt(enumSourceWorksheetColumns.csOldStringID), Line, Book, SourceSheet)
        NewIDAsText = mUtil.GetStringFromCell(CInt(enumSourceWorksheetColumns.csNewStringID), Line, Book, SourceSheet)
        Integer.TryParse(OldIDAsText, OldID)
        Integer.TryParse(NewIDAsText, NewID)
        Dim StringIdChanged As Boolean = OldID <> NewID
        Dim Selected_Changed_To_False As Boolean = False
        Dim Selected_Changed_To_True As Boolean = False

        If Selected Then
          SelectedInXl = HasContent(mUtil.GetStringFromCell(CInt(enumSourceWorksheetColumns.csNextColumn), Line, Book, SourceSheet).Trim)
          AlreadySelectedInGui = OldID <> -1
          If Not AlreadySelectedInGui AndAlso SelectedInXl Then
            ' Text got selected in Excel file
            Selected_Changed_To_True = True
          ElseIf AlreadySelectedInGui AndAlso Not SelectedInXl Then
            ' Text got de-selected in Excel file
            Selected_Changed_To_False = True
          End If
        End If
        If StringIdChanged OrElse Selected_Changed_To_True OrElse Selected_Changed_To_False Then
          Component = mUtil.GetStringFromCell(CInt(enumSourceWorksheetColumns.csComponent), Line, Book, SourceSheet)
          Name = mUtil.GetStringFromCell(CInt(enumSourceWorksheetColumns.csName), Line, Book, SourceSheet)
          Dim SearchString As Integer
          Dim SearchKey As String = Nothing
          Dim SearchNumber As Integer

          ' A Name that is only a number is passed on as a number. For example "57" gives 57,
          ' passed to UpdateStringIdForSource.
          If Integer.TryParse(Name, SearchString) Then
            UpdateStringIdForSource(MLProject, OldID, NewID, Component, SearchString, Selected_Changed_To_True, Selected_Changed_To_False)
          Else
            Dim RegexObj As Regex

            ' Matches a key, a "+" and digits. For example "Resource+3" gives SearchKey "Resource"
            ' and SearchNumber 3; the key may not contain spaces, and an empty key before "+" also
            ' matches.
            RegexObj = New Regex("([^ ]*)\+([0-9]+)")
            Dim MatchResult As Match = RegexObj.Match(Name)
            If MatchResult.Success Then
              SearchKey = MatchResult.Groups.Item(1).Value
              SearchNumber = CInt(MatchResult.Groups.Item(2).Value)
              UpdateStringIdForSourceElement(MLProject, OldID, NewID, Component, SearchKey, SearchNumber, Selected_Changed_To_True, Selected_Changed_To_False)
            Else
              ' Text(xyz 123)
              RegexObj = New Regex(".* ([0-9]+)")
              ' Takes the digits after the last space that is followed by a number. For example
              ' "Text xyz 123" gives 123, which is then handled like a plain numeric Name.
              MatchResult = RegexObj.Match(Name)
              If MatchResult.Success Then
                SearchString = CInt(MatchResult.Groups.Item(1).Value)
                UpdateStringIdForSource(MLProject, OldID, NewID, Component, SearchString, Selected_Changed_To_True, Selected_Changed_To_False)
              Else
                ' If no pattern matches, the whole trimmed Name is used as the key with number 0.
                SearchKey = Name.Trim
                SearchNumber = 0
                UpdateStringIdForSourceElement(MLProject, OldID, NewID, Component, SearchKey, SearchNumber, Selected_Changed_To_True, Selected_Changed_To_False)
              End If
            End If
          End If
        End If


      End If
      Line += 1
    Loop While Not String.IsNullOrEmpty(Type)

  End Sub

  ''' --------------------------------------------------
  ''' <summary>
  ''' Export the controls worksheet into the given worksheet.
  ''' </summary>
  ''' --------------------------------------------------
  Private Sub ExportControls(MLProject As clsProject, ControlsSheet As Worksheet, UseResourceFallback As Boolean, ExportNonSelectedTexts As Boolean)
    ' Rebuilds the controls worksheet from the project's controls tree. The header, column widths,
    ' protection and merge ranges are reset first, then one merged header row is written per
    ' component followed by one row per exported node.
    Dim Columns As Columns = Nothing

    Log("Exporting to strings worksheet")

    Dim sheetData1 As SheetData
    Dim Line As Integer
    Dim NewCell As Cell
    Dim NextColumn As Integer
    Dim LanguageID As Integer
    Dim LanguageName As String
    Dim TranslationText As String
    Dim LanguagesList As New List(Of typeSelectedLanguage)
    Dim Lang As typeSelectedLanguage
    Dim Node As clsLanguageGridRow
    Dim MyTranslation As ITranslation
    Dim MergeCellsStartColumn As Integer
    Dim CommentColumn As Integer
    Dim LanguagesStartColumn As Integer

    sheetData1 = ControlsSheet.GetFirstChild(Of SheetData)()
    ' Worksheet can be re-used, therefore all existing data must be cleared (not the header)
    sheetData1.RemoveAllChildren(Of Row)()
    sheetData1.RemoveAllChildren(Of ProtectedRanges)()
    ' Add sheet protection
    Dim SheetProtection As SheetProtection = ControlsSheet.GetFirstChild(Of SheetProtection)
    ' Protection is created before pageMargins when the template has none, and its Sheet, Objects
    ' and Scenarios flags are always set to True.
    If SheetProtection Is Nothing Then
      SheetProtection = New SheetProtection
      Dim PageMargins As PageMargins = ControlsSheet.GetFirstChild(Of PageMargins)
      ControlsSheet.InsertBefore(SheetProtection, PageMargins)
    End If
    SheetProtection.Sheet = True
    SheetProtection.Objects = True
    SheetProtection.Scenarios = True

    ' check for merge cells node
    Dim MergeCells As MergeCells = ControlsSheet.GetFirstChild(Of MergeCells)
    ' A new MergeCells element is placed right after SheetProtection, since mergeCells follows
    ' sheetProtection in the worksheet schema.
    If MergeCells Is Nothing Then
      MergeCells = New MergeCells
      ControlsSheet.InsertAfter(MergeCells, SheetProtection)
    End If
    ' Clear the Column information of the worksheet, create it if it does not exist
    Columns = ControlsSheet.GetFirstChild(Of Columns)
    ' All column definitions are removed and rebuilt below, because the number of language columns
    ' depends on the current selection.
    If Columns Is Nothing Then
      Columns = New Columns
      ControlsSheet.InsertAt(Columns, 0)
    End If
    Columns.RemoveAllChildren()

    ' Column Numbers:
    ' Common header columns are component, control, property, old string ID
    ' Columns are automatically adjusted for the current openxml implementation where all currently used columns have to be inserted explicitly.
    ' Therefore it is not a good idea to hard code column numbers.

    mUtil.InsertHeaderCellInWorksheet(1, ControlsSheet, "Type")
    ' The first five headers match enumControlsWorksheetColumns (Type 1 to New ID 5), which the
    ' import uses to read the same cells back.
    mUtil.InsertHeaderCellInWorksheet(2, ControlsSheet, "Component")
    mUtil.InsertHeaderCellInWorksheet(3, ControlsSheet, "Name")
    mUtil.InsertHeaderCellInWorksheet(4, ControlsSheet, "Old ID")
    mUtil.InsertHeaderCellInWorksheet(5, ControlsSheet, "New ID")

    ' Adapt column properties to the needs of this worksheet
    Columns.Append(New Column() With {.Min = CUInt(1), .Max = CUInt(3), .Width = CDbl(25), .CustomWidth = True})
    Columns.Append(New Column() With {.Min = CUInt(4), .Max = CUInt(5), .Width = CDbl(10), .CustomWidth = True})

    ' Column 6 becomes "Selected" only when non-selected texts are exported; the import finds it
    ' by this header text. With two languages selected, the languages use columns 7 and 8 and the
    ' comment column 9; without the Selected column they use 6 and 7 and the comment 8.
    NextColumn = 6
    If ExportNonSelectedTexts Then
      mUtil.InsertHeaderCellInWorksheet(NextColumn, ControlsSheet, "Selected")
      ' Adapt column properties to the needs of this worksheet
      Columns.Append(New Column() With {.Min = CUInt(NextColumn), .Max = CUInt(NextColumn), .Width = CDbl(10), .CustomWidth = True})
      NextColumn += 1
    End If

    LanguagesStartColumn = NextColumn

    ' Add languages
    For Each MyLanguage As MyCultureInfo In MLProject.Languages.Where(Function(x) x.Selected).OrderBy(Function(x) MLProject.TranslationStore.GetLanguage(x.IetfTag).ColumnNumber)
      ' Only selected languages are exported, ordered by their ColumnNumber in the translation
      ' store, so the column order follows the store and not the project language list.
      LanguageID = MyLanguage.ProjLanguageId
      LanguageName = MyLanguage.VisibleName
      Log("Language {0} ID {1} Excel Column {2}", LanguageName, LanguageID, NextColumn)
      mUtil.InsertHeaderCellInWorksheet(NextColumn, ControlsSheet, LanguageName)
      mUtil.InsertSubHeaderCellInWorksheet(NextColumn, ControlsSheet, LanguageID.ToString)
      Lang.ExcelColumn = NextColumn
      Lang.IetfTag = MyLanguage.IetfTag
      ' The fallback tag comes from the language using the project; later it is read only when
      ' UseResourceFallback is set and the tag is not empty.
      Lang.FallbackIetfTag = MyLanguage(MLProject)
      LanguagesList.Add(Lang)
      NextColumn += 1
    Next

    ' Adapt column properties to the needs of this worksheet
    Columns.Append(New Column() With {.Min = CUInt(LanguagesStartColumn), .Max = CUInt(NextColumn - 1), .Width = CDbl(25), .CustomWidth = True})

    ' The comment column always comes right after the last language column and is also the last
    ' column of each merged component header.
    mUtil.InsertHeaderCellInWorksheet(NextColumn, ControlsSheet, ml_string(1103, "Comment"))
    mUtil.InsertSubHeaderCellInWorksheet(NextColumn, ControlsSheet, "")
    ' Adapt column properties to the needs of this worksheet
    Columns.Append(New Column() With {.Min = CUInt(NextColumn), .Max = CUInt(NextColumn), .Width = CDbl(50), .CustomWidth = True})
    CommentColumn = NextColumn

    MergeCellsStartColumn = CommentColumn

    ' Node rows start at row 3, below the header and the language-ID subheader, which is where the
    ' import starts reading.
    Line = 3

    Dim ComponentNumber As Integer
    ' get a list of all component nodes. They have to be sorted since we do not know in which order they appear in the nodes collection
    Dim ComponentList As New List(Of clsLanguageGridRow)

    ' Component nodes are collected from the controls root into a flat list; progress is reported
    ' once per component, including components that end up with no exported rows.
    GetComponentNodes(MLProject.RootNodeControls.Nodes, ComponentList)
    If ComponentList.Count > 0 Then
      ComponentNumber = 0
      RaiseEvent ProgressInit(0, ComponentList.Count)
      RaiseEvent ProgressText(ml_string(523, "Exporting controls worksheet"))
      For Each ComponentNode As clsLanguageGridRow In ComponentList
        Dim NonHiddenNodes As New List(Of clsLanguageGridRow)
        ' With ExportNonSelectedTexts every translatable node that is not hidden is exported,
        ' enabled or not. Otherwise only enabled nodes whose StringId is in mExportedIDs are kept.
        If ExportNonSelectedTexts Then
          GetNonHiddenTranslatableNodes(ComponentNode.Nodes, NonHiddenNodes)
        Else
          ' If ExportNonSelectedTexts is false it is necessary to check which nodes are supposed to be exported
          GetEnabledNodes(ComponentNode, NonHiddenNodes)
          ' Delete all nodes from NonHiddenNodes where the ID is not contained in mExportedIDs
          For ii As Integer = NonHiddenNodes.Count - 1 To 0 Step -1
            ' Removal runs from the end of the list backwards, so removing one item does not shift
            ' the indices still to be checked.
            If Not mExportedIDs.Contains(NonHiddenNodes(ii).StringId) Then NonHiddenNodes.RemoveAt(ii)
          Next
        End If
        ' Skip the export of a component if it has no nodes in it
        If NonHiddenNodes.Count > 0 Then
          ' A component header row is written only if at least one node remains; empty components
          ' leave no row.
          Log("Component {0} at line number {1}", ComponentNode.ComponentName, Line)
          ' Add the component name part
          NewCell = mUtil.InsertCellInWorksheet(CInt(enumControlsWorksheetColumns.csType), Line, ControlsSheet)
          NewCell.CellValue = New CellValue("Component")
          NewCell.DataType = CellValues.String
          NewCell.StyleIndex = mUtil.CellFormat_ComponentHeader

          NewCell = mUtil.InsertCellInWorksheet(CInt(enumControlsWorksheetColumns.csComponent), Line, ControlsSheet)
          NewCell.CellValue = New CellValue(ComponentNode.RelativeComponentName)
          NewCell.DataType = CellValues.String
          NewCell.StyleIndex = mUtil.CellFormat_ComponentHeader


          ' Merge the cells of the component header row
          Dim FirstColumn As String = mUtil.GetExcelColumnName(CInt(enumControlsWorksheetColumns.csComponent))
          ' The merge spans from the Component column to the comment column. For example, on row 3
          ' with the comment in column 9 the reference is "B3:I3".
          Dim LastColumn As String = mUtil.GetExcelColumnName(MergeCellsStartColumn)
          Dim ReferenceString As String = String.Format("{0}{1}:{2}{3}", FirstColumn, Line, LastColumn, Line)
          Dim MyMergeCell As New MergeCell() With {.Reference = ReferenceString}

          MergeCells.Append(MyMergeCell)

          ' Components
          For ii As Integer = CInt(enumControlsWorksheetColumns.csName) To MergeCellsStartColumn
            ' Each cell from Name to the comment column is created empty with the header style, so
            ' the whole merged row has one look.
            NewCell = mUtil.InsertCellInWorksheet(ii, Line, ControlsSheet)
            NewCell.CellValue = New CellValue()
            NewCell.DataType = CellValues.String
            NewCell.StyleIndex = mUtil.CellFormat_ComponentHeader
          Next

          Line += 1

          For Each Node In NonHiddenNodes

            Log("Property {0} at line number {1}", Node.FullName, Line)

            ' name of property
            Dim NodeName As String
            ' ASP script nodes have no usable full name and are written as "Script:" plus their
            ' outer line, the form the controls import parses back.
            If IsAspScript(Node.NodeType) Then
              Dim MyLineInfo As SubStringInfo
              MyLineInfo = CType(Node.AssociatedObject, SubStringInfo)
              NodeName = String.Format("Script:{0}", MyLineInfo.OuterLine)
            Else
              NodeName = Node.FullName
            End If

            ' type of the control
            mUtil.InsertTextCellInWorksheet(CInt(enumControlsWorksheetColumns.csType), Line, ControlsSheet, "Text")

            ' Component name
            mUtil.InsertTextCellInWorksheet(CInt(enumControlsWorksheetColumns.csComponent), Line, ControlsSheet, ComponentNode.ComponentName)

            mUtil.InsertTextCellInWorksheet(CInt(enumControlsWorksheetColumns.csName), Line, ControlsSheet, NodeName)

            ' old string ID
            mUtil.InsertNumericCellInWorksheet(CInt(enumControlsWorksheetColumns.csOldStringID), Line, ControlsSheet, Node.StringId)
            ' current (new) string ID
            mUtil.InsertNumericCellInWorksheet(CInt(enumControlsWorksheetColumns.csNewStringID), Line, ControlsSheet, Node.StringId)
            ' Selected
            If ExportNonSelectedTexts Then
              ' Output the selection status as "x"
              NewCell = mUtil.InsertCellInWorksheet(CInt(enumControlsWorksheetColumns.csNextColumn), Line, ControlsSheet)
              ' Enabled nodes are marked "x", others get an empty cell; on import a non-empty cell
              ' means selected.
              If IsEnabled(Node.NodeType) Then
                NewCell.CellValue = New CellValue("x")
              Else
                NewCell.CellValue = New CellValue("")
              End If
              NewCell.DataType = CellValues.String
              NewCell.StyleIndex = mUtil.CellFormat_LanguageText
            End If

            ' the language sub rows
            For Each Lang In LanguagesList
              NextColumn = Lang.ExcelColumn
              TranslationText = String.Empty
              ' For enabled nodes the language's own translation is used. If none is found and
              ' fallback is on with a non-empty fallback tag, the fallback language's translation
              ' is tried.
              If IsEnabled(Node.NodeType) Then
                MyTranslation = MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, Lang.IetfTag)
                If MyTranslation Is Nothing AndAlso UseResourceFallback AndAlso Lang.FallbackIetfTag.Length > 0 Then
                  MyTranslation = MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, Lang.FallbackIetfTag)
                End If
                ' If no translation exists and fallback is on, the original text is written; if
                ' fallback is off, the cell stays empty.
                If MyTranslation IsNot Nothing OrElse UseResourceFallback Then
                  If MyTranslation IsNot Nothing Then
                    TranslationText = MyTranslation.Text
                  Else
                    TranslationText = Node.OriginalText
                  End If
                End If
              Else
                ' Disabled nodes show their original text in every language column, since they
                ' have no translations of their own.
                TranslationText = Node.OriginalText
              End If

              Log("Cell ({0},{1}) = {2}", Line, NextColumn, TranslationText)

              NewCell = mUtil.InsertCellInWorksheet(NextColumn, Line, ControlsSheet)
              NewCell.CellValue = New CellValue(TranslationText)
              NewCell.DataType = CellValues.String
              NewCell.StyleIndex = mUtil.CellFormat_LanguageText
            Next

            ' Add the comment
            Dim NewCodeComment As String
            ' Comments come from the translation store by StringId. An ID that is not in the store
            ' gives Nothing and is written as an empty comment.
            NewCodeComment = MLProject.TranslationStore.GetStringID(Node.StringId)?.Comment
            If NewCodeComment Is Nothing Then NewCodeComment = ""
            mUtil.InsertTextCellInWorksheetWithFormat(CommentColumn, Line, ControlsSheet, NewCodeComment, mUtil.CellFormat_CommentText)

            Line += 1
          Next
        End If
        ' The counter advances for each component, exported or skipped, so progress reaches the
        ' total from ProgressInit.
        ComponentNumber += 1
        RaiseEvent ProgressValue(ComponentNumber)
      Next
    End If
    ' If every component was skipped, no merge range was added and the empty element must be
    ' removed.
    If MergeCells.HasChildren = False Then
      ' no children, but it is not allowed to have empty parent
      ControlsSheet.RemoveAllChildren(Of MergeCells)()
    End If

  End Sub

  ''' --------------------------------------------------
  ''' <summary>
  ''' Export the source worksheet.
  ''' </summary>
  ''' --------------------------------------------------
  Private Sub ExportSource(MLProject As clsProject, SourceSheet As Worksheet, UseResourceFallback As Boolean, ExportNonSelectedTexts As Boolean)
    ' Same layout and rules as ExportControls, but it reads the source-code tree and writes each
    ' node's plain Name, which the source import parses back as a number, a "key+number" pair or a
    ' key.
    Dim Columns As Columns = Nothing

    Log("Exporting to strings worksheet")

    Dim sheetData1 As SheetData
    Dim Line As Integer
    Dim NewCell As Cell
    Dim NextColumn As Integer
    Dim LanguageID As Integer
    Dim LanguageName As String
    Dim TranslationText As String
    Dim LanguagesList As New List(Of typeSelectedLanguage)
    Dim Lang As typeSelectedLanguage
    Dim Node As clsLanguageGridRow
    Dim MyTranslation As ITranslation
    Dim MergeCellsStartColumn As Integer
    Dim CommentColumn As Integer
    Dim LanguagesStartColumn As Integer

    sheetData1 = SourceSheet.GetFirstChild(Of SheetData)()
    ' Worksheet can be re-used, therefore all existing data must be cleared (not the header)
    sheetData1.RemoveAllChildren(Of Row)()
    sheetData1.RemoveAllChildren(Of ProtectedRanges)()
    ' Add sheet protection
    Dim SheetProtection As SheetProtection = SourceSheet.GetFirstChild(Of SheetProtection)
    If SheetProtection Is Nothing Then
      SheetProtection = New SheetProtection
      Dim PageMargins As PageMargins = SourceSheet.GetFirstChild(Of PageMargins)
      SourceSheet.InsertBefore(SheetProtection, PageMargins)
    End If
    SheetProtection.Sheet = True
    SheetProtection.Objects = True
    SheetProtection.Scenarios = True


    ' check for merge cells node
    Dim MergeCells As MergeCells = SourceSheet.GetFirstChild(Of MergeCells)
    If MergeCells Is Nothing Then
      MergeCells = New MergeCells
      SourceSheet.InsertAfter(MergeCells, SheetProtection)
    End If
    ' Clear the Column information of the worksheet, create it if it does not exist
    Columns = SourceSheet.GetFirstChild(Of Columns)
    If Columns Is Nothing Then
      Columns = New Columns
      SourceSheet.InsertAt(Columns, 0)
    End If
    Columns.RemoveAllChildren()

    ' Column Numbers:
    ' Common header columns are component, control, property, old string ID
    ' Columns are automatically adjusted for the current openxml implementation where all currently used columns have to be inserted explicitly.
    ' Therefore it is not a good idea to hard code column numbers.

    mUtil.InsertHeaderCellInWorksheet(1, SourceSheet, "Type")
    mUtil.InsertHeaderCellInWorksheet(2, SourceSheet, "Component")
    mUtil.InsertHeaderCellInWorksheet(3, SourceSheet, "Name")
    mUtil.InsertHeaderCellInWorksheet(4, SourceSheet, "Old ID")
    mUtil.InsertHeaderCellInWorksheet(5, SourceSheet, "New ID")

    ' Adapt column properties to the needs of this worksheet
    Columns.Append(New Column() With {.Min = CUInt(1), .Max = CUInt(3), .Width = CDbl(25), .CustomWidth = True})
    Columns.Append(New Column() With {.Min = CUInt(4), .Max = CUInt(5), .Width = CDbl(10), .CustomWidth = True})

    NextColumn = 6
    If ExportNonSelectedTexts Then
      mUtil.InsertHeaderCellInWorksheet(NextColumn, SourceSheet, "Selected")
      ' Adapt column properties to the needs of this worksheet
      Columns.Append(New Column() With {.Min = CUInt(NextColumn), .Max = CUInt(NextColumn), .Width = CDbl(10), .CustomWidth = True})
      NextColumn += 1
    End If

    LanguagesStartColumn = NextColumn

    ' Add languages
    For Each MyLanguage As MyCultureInfo In MLProject.Languages.Where(Function(x) x.Selected).OrderBy(Function(x) MLProject.TranslationStore.GetLanguage(x.IetfTag).ColumnNumber)
      LanguageID = MyLanguage.ProjLanguageId
      LanguageName = MyLanguage.VisibleName
      Log("Language {0} ID {1} Excel Column {2}", LanguageName, LanguageID, NextColumn)
      mUtil.InsertHeaderCellInWorksheet(NextColumn, SourceSheet, LanguageName)
      mUtil.InsertSubHeaderCellInWorksheet(NextColumn, SourceSheet, LanguageID.ToString)
      Lang.ExcelColumn = NextColumn
      Lang.IetfTag = MyLanguage.IetfTag
      Lang.FallbackIetfTag = MyLanguage(MLProject)
      LanguagesList.Add(Lang)
      NextColumn += 1
    Next

    ' Adapt column properties to the needs of this worksheet
    Columns.Append(New Column() With {.Min = CUInt(LanguagesStartColumn), .Max = CUInt(NextColumn - 1), .Width = CDbl(25), .CustomWidth = True})

    mUtil.InsertHeaderCellInWorksheet(NextColumn, SourceSheet, ml_string(1103, "Comment"))
    mUtil.InsertSubHeaderCellInWorksheet(NextColumn, SourceSheet, "")
    ' Adapt column properties to the needs of this worksheet
    Columns.Append(New Column() With {.Min = CUInt(NextColumn), .Max = CUInt(NextColumn), .Width = CDbl(50), .CustomWidth = True})
    CommentColumn = NextColumn

    MergeCellsStartColumn = CommentColumn

    Line = 3

    Dim ComponentNumber As Integer
    ' get a list of all component nodes. They have to be sorted since we do not know in which order they appear in the nodes collection
    Dim ComponentList As New List(Of clsLanguageGridRow)

    ' Components come from the source root instead of the controls root; everything else in the
    ' loop follows the controls export.
    GetComponentNodes(MLProject.RootNodeSource.Nodes, ComponentList)
    If ComponentList.Count > 0 Then
      ComponentNumber = 0
      RaiseEvent ProgressInit(0, ComponentList.Count)
      RaiseEvent ProgressText(ml_string(524, "Exporting source code worksheet"))
      For Each ComponentNode As clsLanguageGridRow In ComponentList
        Dim NonHiddenNodes As New List(Of clsLanguageGridRow)
        If ExportNonSelectedTexts Then
          GetNonHiddenTranslatableNodes(ComponentNode.Nodes, NonHiddenNodes)
        Else
          ' If ExportNonSelectedTexts is false it is necessary to check which nodes are supposed to be exported
          GetEnabledNodes(ComponentNode, NonHiddenNodes)
          ' Delete all nodes from NonHiddenNodes where the ID is not contained in mExportedIDs
          For ii As Integer = NonHiddenNodes.Count - 1 To 0 Step -1
            If Not mExportedIDs.Contains(NonHiddenNodes(ii).StringId) Then NonHiddenNodes.RemoveAt(ii)
          Next
        End If
        ' Skip the export of a component if it has no nodes in it
        If NonHiddenNodes.Count > 0 Then
          Log("Component {0} at line number {1}", ComponentNode.ComponentName, Line)
          ' Add the component name part
          NewCell = mUtil.InsertCellInWorksheet(CInt(enumSourceWorksheetColumns.csType), Line, SourceSheet)
          NewCell.CellValue = New CellValue("Component")
          NewCell.DataType = CellValues.String
          NewCell.StyleIndex = mUtil.CellFormat_ComponentHeader

          NewCell = mUtil.InsertCellInWorksheet(CInt(enumSourceWorksheetColumns.csComponent), Line, SourceSheet)
          NewCell.CellValue = New CellValue(ComponentNode.RelativeComponentName)
          NewCell.DataType = CellValues.String
          NewCell.StyleIndex = mUtil.CellFormat_ComponentHeader

          ' Merge the cells of the component header row
          Dim FirstColumn As String = mUtil.GetExcelColumnName(CInt(enumSourceWorksheetColumns.csComponent))
          Dim LastColumn As String = mUtil.GetExcelColumnName(MergeCellsStartColumn)
          Dim ReferenceString As String = String.Format("{0}{1}:{2}{3}", FirstColumn, Line, LastColumn, Line)
          Dim MyMergeCell As New MergeCell() With {.Reference = ReferenceString}

          MergeCells.Append(MyMergeCell)

          ' Components
          For ii As Integer = CInt(enumSourceWorksheetColumns.csName) To MergeCellsStartColumn
            NewCell = mUtil.InsertCellInWorksheet(ii, Line, SourceSheet)
            NewCell.CellValue = New CellValue()
            NewCell.DataType = CellValues.String
            NewCell.StyleIndex = mUtil.CellFormat_ComponentHeader
          Next

          Line += 1

          For Each Node In NonHiddenNodes

            ' The Name column gets Node.Name unchanged, unlike the controls export, which writes
            ' full names or the Script form.
            Log("Property {0} at line number {1}", Node.FullName, Line)

            ' type of the control
            mUtil.InsertTextCellInWorksheet(CInt(enumSourceWorksheetColumns.csType), Line, SourceSheet, "Text")

            ' Component name
            mUtil.InsertTextCellInWorksheet(CInt(enumSourceWorksheetColumns.csComponent), Line, SourceSheet, ComponentNode.ComponentName)

            ' Name of text element
            mUtil.InsertTextCellInWorksheet(CInt(enumSourceWorksheetColumns.csName), Line, SourceSheet, Node.Name)

            ' old string ID
            mUtil.InsertNumericCellInWorksheet(CInt(enumSourceWorksheetColumns.csOldStringID), Line, SourceSheet, Node.StringId)
            ' current (new) string ID
            mUtil.InsertNumericCellInWorksheet(CInt(enumSourceWorksheetColumns.csNewStringID), Line, SourceSheet, Node.StringId)

            ' Selected
            If ExportNonSelectedTexts Then
              ' Output the selection status as "x"
              NewCell = mUtil.InsertCellInWorksheet(CInt(enumSourceWorksheetColumns.csNextColumn), Line, SourceSheet)
              If IsEnabled(Node.NodeType) Then
                NewCell.CellValue = New CellValue("x")
              Else
                NewCell.CellValue = New CellValue("")
              End If
              NewCell.DataType = CellValues.String
              NewCell.StyleIndex = mUtil.CellFormat_LanguageText
            End If

            ' the language sub rows
            For Each Lang In LanguagesList
              NextColumn = Lang.ExcelColumn
              TranslationText = String.Empty
              ' The same translation choice as in the controls export: own language, then fallback
              ' language, then the original text only when fallback is on; disabled nodes always
              ' show the original text.
              If IsEnabled(Node.NodeType) Then
                MyTranslation = MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, Lang.IetfTag)
                If MyTranslation Is Nothing AndAlso UseResourceFallback AndAlso Lang.FallbackIetfTag.Length > 0 Then
                  MyTranslation = MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, Lang.FallbackIetfTag)
                End If
                If MyTranslation IsNot Nothing OrElse UseResourceFallback Then
                  If MyTranslation IsNot Nothing Then
                    TranslationText = MyTranslation.Text
                  Else
                    TranslationText = Node.OriginalText
                  End If
                End If
              Else
                TranslationText = Node.OriginalText
              End If

              Log("Cell ({0},{1}) = {2}", Line, NextColumn, TranslationText)

              NewCell = mUtil.InsertCellInWorksheet(NextColumn, Line, SourceSheet)
              NewCell.CellValue = New CellValue(TranslationText)
              NewCell.DataType = CellValues.String
              NewCell.StyleIndex = mUtil.CellFormat_LanguageText
            Next

            ' Add the comment
            Dim NewCodeComment As String
            NewCodeComment = MLProject.TranslationStore.GetStringID(Node.StringId)?.Comment
            If NewCodeComment Is Nothing Then NewCodeComment = ""
            mUtil.InsertTextCellInWorksheetWithFormat(CommentColumn, Line, SourceSheet, NewCodeComment, mUtil.CellFormat_CommentText)


            Line += 1
          Next
        End If
        ComponentNumber += 1
        RaiseEvent ProgressValue(ComponentNumber)
      Next
    End If
    If MergeCells.HasChildren = False Then
      ' no children, but it is not allowed to have empty parent
      SourceSheet.RemoveAllChildren(Of MergeCells)()
    End If

  End Sub

  ''' <summary>
  ''' Relays the helper's progress start to this object's listeners; it fires only while
  ''' SimpleExcelImport holds an instance.
  ''' </summary>
  Private Sub SimpleExcelImport_ProgressInit(Value As Integer, Max As Integer) Handles SimpleExcelImport.ProgressInit
    RaiseEvent ProgressInit(Value, Max)
  End Sub

  Private Sub SimpleExcelImport_ProgressText(Text As String) Handles SimpleExcelImport.ProgressText
    RaiseEvent ProgressText(Text)
  End Sub

  Private Sub SimpleExcelImport_ProgressValue(Value As Integer) Handles SimpleExcelImport.ProgressValue
    RaiseEvent ProgressValue(Value)
  End Sub

  ''' <summary>
  ''' Enumeration of excel columns in the controls worksheet
  ''' </summary>
  Private Enum enumControlsWorksheetColumns
    ''' <summary>
    ''' Column positions shared by export and import of the controls worksheet; data rows and both
    ''' header rows use the same numbers.
    ''' </summary>
    csType = 1
    csComponent = 2
    csName = 3
    csOldStringID = 4
    csNewStringID = 5
    csNextColumn = 6
    ''' <summary>
    ''' csSelected and csNextColumn are both 6: the column holds "Selected" when non-selected texts
    ''' were exported and the first language otherwise.
    ''' </summary>
    csSelected = 6
  End Enum

  ''' <summary>
  ''' Enumeration of excel columns in the source code worksheet
  ''' </summary>
  Private Enum enumSourceWorksheetColumns
    ''' <summary>
    ''' Same positions as the controls worksheet, so both worksheets are read and written the same
    ''' way.
    ''' </summary>
    csType = 1
    csComponent = 2
    csName = 3
    csOldStringID = 4
    csNewStringID = 5
    csNextColumn = 6
    csSelected = 6
  End Enum

  ''' <summary>
  ''' One entry per exported language, built while the headers are written and used again for each
  ''' row to find the column and the tags to look up.
  ''' </summary>
  Private Structure typeSelectedLanguage
    Public ExcelColumn As Integer
    Public IetfTag As String
    Public FallbackIetfTag As String
  End Structure

End Class
