' Drives a modal Excel import dialog built on the Open XML SDK. ShowExcelImport prepares the list
' of format detectors, proposes a default file path and shows the form. Opening a file loads the
' workbook read-only and fills the worksheet combo. Selecting a worksheet detects the format,
' taking the first detector that accepts it, and loads that format's languages into the grid. The
' import button runs the detected format and then pushes the imported string ids to the control
' tool window, project by project. The Exl* fields are filled in two steps (file open, then sheet
' selection) and CloseExcelFile clears them all together, so import depends on both steps having
' run.
Imports System.IO
Imports System.Runtime.InteropServices
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Wintellect.PowerCollections

Friend Class frmExcelCommonImport

    Private mMLProject As clsProject
    ''' <summary>
    ''' When True, cbProjectDirectory_CheckedChanged returns at once instead of rebuilding the
    ''' suggested file name.
    ''' </summary>
    Private InternalChange As Boolean = False

    ' flag if the current project has a valid license
    Private mIsLicensed As Boolean
    ''' <summary>
    ''' Reset to False at the start of each ShowExcelImport call and handed to the format's import
    ''' call. Its value is copied to the caller's LanguageAdded once the dialog closes.
    ''' </summary>
    Private mLangAdded As Boolean

    ''' <summary>
    ''' One spreadsheet line with its row and an id. The constructor starts NewId equal to OldId, so
    ''' the id reads as unchanged until NewId is reassigned.
    ''' </summary>
    Private Class ExcelLineInfo
        Public Row As Integer
        Public OldId As Integer
        Public NewId As Integer
        Public Sub New(ByVal r As Integer, ByVal o As Integer)
            Row = r
            OldId = o
            NewId = o
        End Sub
    End Class

    ''' <summary>
    ''' Combo item that holds an Open XML Sheet. ToString returns the sheet name so the ComboBox
    ''' displays names, while the selection handler gets the Sheet object back from SelectedItem.
    ''' </summary>
    Private Class SheetWrapper
        Property Sheet() As Sheet

        Sub New(ByVal ExlSheet As Sheet)
            Sheet = ExlSheet
        End Sub

        ReadOnly Property Name() As String
            Get
                Return Sheet.Name.Value
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' Handles to the open workbook. Document, book part and book are set when a file is opened.
    ''' Sheet, sheet part and worksheet are set when a combo entry is selected. CloseExcelFile
    ''' resets all six at once.
    ''' </summary>
    Private ExlDocument As SpreadsheetDocument = Nothing
    Private ExlBookPart As WorkbookPart = Nothing
    Private ExlBook As Workbook = Nothing
    Private ExlSheet As Sheet = Nothing
    Private ExlSheetPart As WorksheetPart = Nothing
    Private ExlWorksheet As Worksheet = Nothing
    ''' <summary>
    ''' Languages reported by the detected format, bound to the grid through bsImportLang. It is
    ''' Nothing when no format matched. The Selected flags set here control btImport and are passed
    ''' to the import call.
    ''' </summary>
    Private mLangs As List(Of clsImportLangListItem)

    ''' <summary>
    ''' Candidate formats in detection order. GetExcelFormat keeps the first one whose check
    ''' succeeds, so the order in ShowExcelImport decides which format wins when several would
    ''' accept a workbook.
    ''' </summary>
    Private ExcelFormats As List(Of ifSpreadsheet)

    ''' <summary>
    ''' Declared WithEvents so the ProgressInit/ProgressText/ProgressValue handlers below update
    ''' spProgress. Assigning a new instance in GetExcelFormat moves those handlers to that
    ''' instance.
    ''' </summary>
    Private WithEvents ExcelFormat As ifSpreadsheet

    ''' <summary>
    ''' Entry point. Initialises the per-call state, proposes a file name, shows the dialog modally
    ''' and always closes any open workbook before returning. Exceptions are reported in frmError,
    ''' and the form's DialogResult is still returned afterwards.
    ''' </summary>
    Public Function ShowExcelImport(ByVal MLProject As clsProject, ByVal IsLicensed As Boolean, _
                                    ByRef LanguageAdded As Boolean) As DialogResult
        Try
            mMLProject = MLProject
            mLangAdded = False
            mIsLicensed = IsLicensed

            ' The list is rebuilt on every call with fresh instances, in the fixed order used for
            ' detection.
            ExcelFormats = New List(Of ifSpreadsheet)
            ExcelFormats.Add(New clsOpenXmlMultipleProjectSimple())
            ExcelFormats.Add(New clsOpenXmlStructuredFormat())
            ExcelFormats.Add(New clsOpenXmlStandardFormat())
            ExcelFormats.Add(New clsOpenXmlSimpleFormat())

            Dim FileName As String
            ' Default file name. With one active project named "Demo" and the project-directory
            ' mode, the result is DataDirectory\Demo.xlsx. With several projects it is the
            ' solution folder plus the solution file name, e.g. C:\Sln\App.sln gives
            ' C:\Sln\App.xlsx. The other mode uses the last Excel directory instead.
            If ActiveProjects.Count = 1 Then
                If GeneralSettings.ExcelDirectoryMode = clsAddInSettings.ExportPathMode.UseProjectDirectory Then
                    FileName = mMLProject.DataDirectory + "\" + mMLProject.ProjectName + ".xlsx"
                Else
                    FileName = AddInSettings.ExcelRecentDirectory + "\" + mMLProject.ProjectName + ".xlsx"
                End If
            Else
                If GeneralSettings.ExcelDirectoryMode = clsAddInSettings.ExportPathMode.UseProjectDirectory Then
                    FileName = Path.GetDirectoryName(oDte.Solution.FileName) + "\" + _
                        Path.GetFileNameWithoutExtension(oDte.Solution.FileName) + ".xlsx"
                Else
                    FileName = AddInSettings.ExcelRecentDirectory + "\" + _
                        Path.GetFileNameWithoutExtension(oDte.Solution.FileName) + ".xlsx"
                End If
            End If

            ' Only the path is proposed here; nothing is opened until the open button or a browse
            ' selection fires btOpenSpreadsheet_Click.
            fnSpreadsheetFile.FileName = FileName
            cbUpdateStatusOfAll.Checked = AddInSettings.ImportSetStatusOfAllTexts

            cbEscapeSequences.Checked = MLProject.ReallyShowEscapeSequences
            ' Blocks until the dialog closes. The workbook is closed afterwards, even when the
            ' user cancels, so no file handle outlives the dialog.
            Me.ShowDialog(controlToolWindow)

            CloseExcelFile()
            LanguageAdded = mLangAdded
        Catch ex As Exception
            Using frmError As New frmError()
                frmError.ShowError(ex, "Unhandled error in Excel Import dialog")
            End Using
        End Try
        Return Me.DialogResult
    End Function

    ''' <summary>
    ''' Closes the document and clears every Exl* handle. When no document is open it does nothing,
    ''' so it can be called before each open and again in Finally blocks.
    ''' </summary>
    Private Sub CloseExcelFile()
        If Me.ExlDocument IsNot Nothing Then
            Log("Closing Excel workbook")
            Me.ExlDocument.Close()
            Me.ExlDocument = Nothing
            Me.ExlBookPart = Nothing
            Me.ExlBook = Nothing
            Me.ExlSheet = Nothing
            Me.ExlSheetPart = Nothing
            Me.ExlWorksheet = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs for the open button and after a browse selection. It closes any previous workbook first
    ''' so only one stays open. An empty file name does nothing, and a missing file shows a message.
    ''' </summary>
    Private Sub btOpenSpreadsheet_Click(sender As Object, e As EventArgs) Handles btOpenSpreadsheet.Click, fnSpreadsheetFile.FileSelectedViaBrowse
        Dim FullFileName, Directory As String
        Dim item As Integer
        Dim ProjectSheet As String
        Dim SheetToBeSelected As Integer

        Dim comboItems As ComboBox.ObjectCollection

        Try
            CloseExcelFile()

            FullFileName = fnSpreadsheetFile.FileName
            If HasContent(FullFileName) Then
                If File.Exists(FullFileName) Then
                    Directory = Path.GetDirectoryName(fnSpreadsheetFile.FileName)
                    ' The recent directory is written to the registry only when it actually
                    ' changes.
                    If AddInSettings.ExcelRecentDirectory <> Directory Then
                        AddInSettings.ExcelRecentDirectory = Directory
                        AddInSettings.SaveToRegistry()
                    End If

                    LogHorizontalLine()
                    Log("Opening Excel workbook " + FullFileName)
                    LogHorizontalLine()

                    ' The second argument False opens the package read-only.
                    Me.ExlDocument = SpreadsheetDocument.Open(FullFileName, False)
                    Me.ExlBookPart = Me.ExlDocument.WorkbookPart
                    Me.ExlBook = Me.ExlBookPart.Workbook

                    ' Fill combobox with table names
                    ProjectSheet = mMLProject.Project.Name
                    SheetToBeSelected = -1

                    comboItems = Me.cboTables.Items
                    comboItems.Clear()

                    ' Sheets are listed in workbook order, skipping any tab named Macros in any
                    ' letter case. A sheet whose name exactly matches the project name, with case
                    ' counting here, is remembered for preselection.
                    For Each BookSheet As Sheet In Me.ExlBook.Descendants(Of Sheet)()
                        ' Exclude Macros tab 
                        If String.Compare(BookSheet.Name.Value, "Macros", True) <> 0 Then
                            item = comboItems.Add(New SheetWrapper(BookSheet))
                            If BookSheet.Name.Value = ProjectSheet Then
                                SheetToBeSelected = item
                            End If
                        End If
                    Next
                    comboItems = Nothing

                    ' Example: sheets Macros, Demo and Other with project Demo give combo entries
                    ' Demo(0) and Other(1), and index 0 is selected. With no match the first entry
                    ' is used. With no entries the index stays -1. Setting the index raises
                    ' cboTables_SelectedIndexChanged, which loads the sheet.
                    If SheetToBeSelected = -1 AndAlso cboTables.Items.Count > 0 Then
                        cboTables.SelectedIndex = 0
                    Else
                        cboTables.SelectedIndex = SheetToBeSelected
                    End If
                Else
                    clsMessage.ShowMessage(String.Format(ml_string(528, "File does not exist: {0}"), FullFileName), _
                                MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                End If
            End If
        Catch ex As Exception
            Using frmError As New frmError()
                frmError.ShowError(ex, "Unhandled error opening Excel Spreadsheet")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Binds the chosen sheet, detects its format and reloads the language grid. It returns early
    ''' when the selection was cleared.
    ''' </summary>
    Private Sub cboTables_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTables.SelectedIndexChanged
        Try
            If Me.cboTables.SelectedItem Is Nothing Then Return

            Dim Wrapper As SheetWrapper = TryCast(cboTables.SelectedItem, SheetWrapper)
            Me.ExlSheet = Wrapper.Sheet
            ' The Sheet element holds only a relationship id. The worksheet data is reached by
            ' resolving that id in the workbook part.
            Me.ExlSheetPart = DirectCast(Me.ExlBookPart.GetPartById(Me.ExlSheet.Id), WorksheetPart)
            Me.ExlWorksheet = Me.ExlSheetPart.Worksheet

            Dim ProjectSheet As String = ExlSheet.Name.Value

            ' The grid is unbound before mLangs is replaced so it never shows the previous sheet's
            ' languages. If no format matches it stays empty.
            Me.bsImportLang.DataSource = Nothing
            Me.bsImportLang.Clear()

            mLangs = Nothing

            ' Needs ExlBookPart and ExlSheetPart set just above, because the format checks receive
            ' both.
            GetExcelFormat()

            ' Get languages defined in the Spreadsheet
            If Me.ExcelFormat IsNot Nothing Then
                ' Multi-worksheet formats gather languages from the whole workbook; the others
                ' read only the selected sheet.
                If Me.ExcelFormat.MultipleWorksheet Then
                    mLangs = Me.ExcelFormat.GetLanguagesFromWorkbook(mMLProject, ExlBookPart)
                Else
                    mLangs = Me.ExcelFormat.GetLanguagesFromWorksheet(mMLProject, ExlBookPart, ExlSheetPart)
                End If
            End If

            Me.bsImportLang.DataSource = mLangs
            Me.dgvLanguages.Refresh()

            CheckSelectedLanguages()

        Catch ex As Exception
            Using frmError As New frmError()
                frmError.ShowError(ex, "Unhandled error opening Excel Spreadsheet")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Re-evaluates btImport whenever a grid cell, such as a language checkbox, changes.
    ''' </summary>
    Private Sub dgvLanguages_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
                                                Handles dgvLanguages.CellValueChanged
        Try
            CheckSelectedLanguages()
        Catch ex As Exception
            Using frmError As New frmError()
                frmError.ShowError(ex, "Unhandled error opening Excel Spreadsheet")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Handling DataError keeps the grid from showing its default error dialog; the error is only
    ''' logged.
    ''' </summary>
    Private Sub dgvLanguages_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvLanguages.DataError
        Log("dgvLanguages_DataError")
    End Sub

    ''' <summary>
    ''' Enables import only if at least one language is selected. A Nothing list disables it.
    ''' </summary>
    Private Sub CheckSelectedLanguages()
        Dim sel As Boolean = False

        If mLangs IsNot Nothing Then
            For Each li As clsImportLangListItem In mLangs
                If li.Selected Then
                    sel = True
                    Exit For
                End If
            Next
        End If
        btImport.Enabled = sel
    End Sub

    ''' <summary>
    ''' Runs the detected format's import and then copies the resulting string ids into the
    ''' controls, source and resources views of each affected project.
    ''' </summary>
    Private Sub btImport_Click(sender As Object, e As EventArgs) Handles btImport.Click
        Dim StringID As String

        Try
            Me.Cursor = Cursors.WaitCursor

            ' Buttons stay disabled while the import runs so the file cannot be reopened or the
            ' dialog cancelled midway. Finally restores them.
            Me.btOpenSpreadsheet.Enabled = False
            Me.btCancel.Enabled = False
            Me.btHelp.Enabled = False
            Me.btImport.Enabled = False

            ' Filled by the import call: each key is matched to a project name below and its
            ' values are the string ids handed to the copy methods. The False argument means a key
            ' never holds the same value twice.
            Dim Lines As New OrderedMultiDictionary(Of String, Integer)(False)

            ' With no detected format, or with the workbook handles cleared, Lines stays empty and
            ' the loop below does nothing.
            If Me.ExcelFormat IsNot Nothing Then
                If Me.ExcelFormat.MultipleWorksheet Then
                    ' New Excel import
                    If Me.ExlBookPart IsNot Nothing Then
                        Me.ExcelFormat.ImportFromWorkbook(mMLProject, Me.ExlBookPart, _
                                                           Me.cbUpdateStatusOfAll.Checked, _
                                                           Me.cbEscapeSequences.Checked, mLangs, _
                                                           mLangAdded, Lines)
                    End If
                Else
                    If Me.ExlBookPart IsNot Nothing AndAlso Me.ExlSheetPart IsNot Nothing Then
                        Me.ExcelFormat.ImportFromWorksheet(mMLProject, Me.ExlBookPart, Me.ExlSheetPart, _
                                                           Me.cbUpdateStatusOfAll.Checked, _
                                                           Me.cbEscapeSequences.Checked, mLangs, _
                                                           mLangAdded, Lines)
                    End If
                End If
            End If

            ' Each key is compared to active project names ignoring case, so "demo" finds project
            ' "Demo". Keys with no project or no ids are skipped.
            For Each item In Lines
                Dim prj As clsProject
                StringID = item.Key
                Dim UpperStringID As String = StringID.ToUpper()
                prj = ActiveProjects.Find(Function(mlp) mlp.ProjectName.ToUpper() = UpperStringID)
                If prj IsNot Nothing AndAlso item.Value.Count > 0 Then
                    ' CopyInfo is set to copy from the project's original language before any
                    ' CopyToCurrent call reads it.
                    CopyInfo.SourceSelect = enumCopySelect.ctSelectedLang
                    CopyInfo.SourceLang = prj.OriginalLanguage
                    Dim rows As New List(Of clsLanguageGridRow)
                    ' Each of the three passes collects grid rows for the ids, reduces them to
                    ' distinct component names in first-seen order, and calls the copy method once
                    ' per component found in the project.
                    GetEnabledNodesForProjectStringIDs(prj, tgvControlsGlobal.Nodes, item.Value, rows)
                    Dim CompNames As New OrderedSet(Of String)
                    For Each r As clsLanguageGridRow In rows
                        CompNames.Add(r.ComponentName)
                    Next
                    For Each FilePath As String In CompNames
                        Dim f As clsFormOrControl = prj.FormsAndControls.FindByInternalName(FilePath)
                        If f IsNot Nothing Then
                            ' Web projects are copied through the HTML routine; the others go
                            ' through the control routine.
                            If prj.WebProject Then
                                controlToolWindow.CopyToCurrentForHTML(f, False, item.Value)
                            Else
                                controlToolWindow.CopyToCurrentForControls(f, False, item.Value)
                            End If
                        End If
                    Next

                    rows = New List(Of clsLanguageGridRow)
                    GetEnabledNodesForProjectStringIDs(prj, tgvSourceGlobal.Nodes, item.Value, rows)
                    CompNames = New OrderedSet(Of String)
                    For Each r As clsLanguageGridRow In rows
                        CompNames.Add(r.ComponentName)
                    Next
                    For Each FilePath As String In CompNames
                        ' The source pass looks components up in the Files collection, while the
                        ' control and resources passes use FormsAndControls.
                        Dim f As clsFile = prj.FormsAndControls.Files.FindByInternalName(FilePath)
                        If f IsNot Nothing Then
                            controlToolWindow.CopyToCurrentForSource(f, item.Value)
                        End If
                    Next

                    rows = New List(Of clsLanguageGridRow)
                    GetEnabledNodesForProjectStringIDs(prj, tgvResourcesGlobal.Nodes, item.Value, rows)
                    CompNames = New OrderedSet(Of String)
                    For Each r As clsLanguageGridRow In rows
                        CompNames.Add(r.ComponentName)
                    Next
                    For Each FilePath As String In CompNames
                        Dim f As clsFormOrControl = prj.FormsAndControls.FindByInternalName(FilePath)
                        If f IsNot Nothing Then
                            controlToolWindow.CopyToCurrentForResources(f, item.Value)
                        End If
                    Next
                End If
            Next

        Catch ex As COMException
            If ex.ErrorCode = &H80010108 Then  ' RPC_E_DISCONNECTED
                clsMessage.ShowMessage(ml_string(3654, "RPC_E_DISCONNECTED from Excel. This may occur if you open the same file in Excel during the import operation"), _
                            MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            Else
                Using frmError As New frmError()
                    frmError.ShowError(ex, "Unhandled error opening Excel Spreadsheet")
                End Using
            End If
        Catch ex As Exception
            Using frmError As New frmError()
                frmError.ShowError(ex, "Unhandled error performing Excel Import")
            End Using
        Finally
            ' Runs after success or failure. Closing clears the Exl* handles, so another import
            ' runs the format import only after the file is opened again.
            CloseExcelFile()
            btOpenSpreadsheet.Enabled = True
            btCancel.Enabled = True
            btHelp.Enabled = True
            btImport.Enabled = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Opens the help file at the keyword the HelpProvider holds for this form.
    ''' </summary>
    Private Sub btHelp_Click(sender As Object, e As EventArgs) Handles btHelp.Click
        Try
            Help.ShowHelp(Me, AddInSettings.HelpFileName, HelpProvider1.GetHelpKeyword(Me))
        Catch ex As Exception
            Using frmError As New frmError()
                frmError.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    Private Sub frmExcelCommonImport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
    End Sub

    ''' <summary>
    ''' Applies localized texts through ml_string(id, default). It runs once from the constructor
    ''' and again on every LanguageChanged event.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        Text = ml_string(1514, "Excel Import (all formats)")
        btCancel.Text = ml_string(43, "Cancel")
        btHelp.Text = ml_string(44, "Help")
        btImport.Text = ml_string(109, "Import")
        btLangAll.Text = ml_string(123, "All")
        tt.SetToolTip(btLangAll, ml_string(1666, "Select all languages"))
        btLangInvert.Text = ml_string(125, "Invert")
        tt.SetToolTip(btLangInvert, ml_string(1664, "Toggle language selection"))
        btLangNone.Text = ml_string(124, "None")
        tt.SetToolTip(btLangNone, ml_string(1665, "Deselect all languages"))
        btOpenSpreadsheet.Text = ml_string(1143, "Open Excel file")
        cbEscapeSequences.Text = ml_string(1717, "Use escape sequences")
        tt.SetToolTip(cbEscapeSequences, ml_string(1719, "Convert C-Syntax escape sequences"))
        tt.SetToolTip(cbProjectDirectory, ml_string(3843, "Use project directory or recent directory."))

        cbUpdateStatusOfAll.Text = ml_string(1419, "Update status of all texts (even if not modified)")
        tt.SetToolTip(cbUpdateStatusOfAll, ml_string(1420, _
                          "Set the status of all imported texts to 'spreadsheet import', even if they are not actually modified."))

        colIetfTag.HeaderText = ml_string(1236, "IETF Tag")
        colInProject.HeaderText = ml_string(978, "In Project")
        colLanguage.HeaderText = ml_string(396, "Language")
        fnSpreadsheetFile.DialogTitle = ml_string(331, "Excel Import")
        fnSpreadsheetFile.Filter = ml_string(3889, "Excel Files (*.xlsx;*.xlsm)|*.xlsx;*.xlsm|All Files (*.*)|*.*")
        lbFormatCaption.Text = ml_string(1512, "Format")
        lblSpreadsheetFile.Text = ml_string(969, "Spreadsheet File")
        lblTables.Text = ml_string(1142, "Worksheets")
        lblTitle.Text = ml_string(331, "Excel Import")
    End Sub

    ''' <summary>
    ''' The shared LanguageChanged subscription made here is removed in the Disposed handler.
    ''' Otherwise the shared event would keep referencing this form after it is closed.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ml_UpdateControls()

        HelpProvider1.HelpNamespace = AddInSettings.HelpFileName

        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls

    End Sub

    ''' <summary>
    ''' Resets ExcelFormat and keeps the first candidate whose check accepts the workbook and
    ''' selected sheet. If a check throws, the error is shown and ExcelFormat stays Nothing. The
    ''' format label then shows Unknown.
    ''' </summary>
    Private Sub GetExcelFormat()
        ExcelFormat = Nothing
        Try
            ' Find format version
            For Each f As ifSpreadsheet In ExcelFormats
                Dim res As Boolean
                ' Both kinds of check receive the book part and the sheet part; the flag only
                ' decides which check method is called.
                If f.MultipleWorksheet Then
                    res = f.CheckWorkbookFormat(Me.ExlBookPart, Me.ExlSheetPart)
                Else
                    res = f.CheckWorksheetFormat(Me.ExlBookPart, Me.ExlSheetPart)
                End If
                If res Then
                    ExcelFormat = f
                    Exit For
                End If
            Next
        Catch ex As Exception
            Using frmError As New frmError()
                frmError.ShowError(ex, "Unhandled error detecting the format of the excel file")
            End Using
        End Try
        If ExcelFormat Is Nothing Then
            lbFormat.Text = ml_string(834, "Unknown")
        Else
            lbFormat.Text = ExcelFormat.Name
        End If
    End Sub

    ''' <summary>
    ''' The order of the two assignments keeps Value within Minimum..Maximum. Example: with Maximum
    ''' 100 and a new range of 500 at value 300, Maximum is raised first, because setting 300 first
    ''' would exceed 100. When the range shrinks, Value is set while the old, larger Maximum still
    ''' applies.
    ''' </summary>
    Private Sub ExcelFormat_ProgressInit(Value As Integer, Max As Integer) Handles ExcelFormat.ProgressInit
        With spProgress
            .Minimum = 0
            If Max > .Maximum Then
                .Maximum = Max
                .Value = Value
            Else
                .Value = Value
                .Maximum = Max
            End If
        End With
    End Sub

    Private Sub ExcelFormat_ProgressText(Text As String) Handles ExcelFormat.ProgressText
        spProgress.Text = Text
    End Sub

    Private Sub ExcelFormat_ProgressValue(Value As Integer) Handles ExcelFormat.ProgressValue
        spProgress.Value = Value
    End Sub

    ''' <summary>
    ''' Removes the shared-event handler added in the constructor.
    ''' </summary>
    Private Sub frmExcelCommonImport_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Private Sub btLangAll_Click(sender As Object, e As EventArgs) Handles btLangAll.Click
        SelectDeselectAllLanguages(True)
    End Sub

    Private Sub btLangNone_Click(sender As Object, e As EventArgs) Handles btLangNone.Click
        SelectDeselectAllLanguages(False)
    End Sub

    ''' <summary>
    ''' Flips each language's Selected flag. The grid is refreshed because the items change directly
    ''' rather than through the grid, and then the import button state is recomputed.
    ''' </summary>
    Private Sub btLangInvert_Click(sender As Object, e As EventArgs) Handles btLangInvert.Click
        Try
            If mLangs IsNot Nothing Then
                For Each l As clsImportLangListItem In mLangs
                    l.Selected = Not l.Selected
                Next
            End If
            Me.dgvLanguages.Refresh()
            CheckSelectedLanguages()
        Catch ex As Exception
            Using frmError As New frmError()
                frmError.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Sets every language to the given value, refreshes the grid and recomputes the import button.
    ''' A Nothing list only refreshes.
    ''' </summary>
    Private Sub SelectDeselectAllLanguages(ByVal Value As Boolean)
        Try
            If mLangs IsNot Nothing Then
                For Each l As clsImportLangListItem In mLangs
                    l.Selected = Value
                Next
            End If
            Me.dgvLanguages.Refresh()
            CheckSelectedLanguages()
        Catch ex As Exception
            Using frmError As New frmError()
                frmError.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the suggested path with the same rules as ShowExcelImport, but follows this
    ''' checkbox instead of the stored directory mode. It only changes the file name and does not
    ''' open anything.
    ''' </summary>
    Private Sub cbProjectDirectory_CheckedChanged(sender As Object, e As EventArgs) Handles cbProjectDirectory.CheckedChanged
        Try
            If InternalChange Then
                Exit Sub
            End If

            Dim FileName As String
            If ActiveProjects.Count = 1 Then
                If Me.cbProjectDirectory.Checked Then
                    FileName = mMLProject.DataDirectory + "\" + mMLProject.ProjectName + ".xlsx"
                Else
                    FileName = AddInSettings.ExcelRecentDirectory + "\" + mMLProject.ProjectName + ".xlsx"
                End If
            Else
                If Me.cbProjectDirectory.Checked Then
                    FileName = Path.GetDirectoryName(oDte.Solution.FileName) + "\" + _
                        Path.GetFileNameWithoutExtension(oDte.Solution.FileName) + ".xlsx"
                Else
                    FileName = AddInSettings.ExcelRecentDirectory + "\" + _
                        Path.GetFileNameWithoutExtension(oDte.Solution.FileName) + ".xlsx"
                End If
            End If

            Me.fnSpreadsheetFile.FileName = FileName
        Catch ex As Exception
            Using frmError As New frmError()
                frmError.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub
End Class
