' Runs a five-step wizard that moves translations between the global translation database and an
' .xlsx workbook, in either direction. Callers use ShowExcelDialog, which resets the per-session
' state and shows the form modally. Next and Back move CurrentStep through enumSteps, and SetStep
' brings the matching panel forward. When the filename changes, SetStep opens the workbook with
' the Open XML SDK, and it builds the language list once per file and worksheet choice. The open
' SpreadsheetDocument, WorkbookPart and Workbook are shared by SetStep, InitLanguageListForImport
' and DoImport, so the worksheet step must run before the language and import steps.
' ShowExcelDialog closes the document after the dialog returns.
Option Strict On
Option Explicit On

Imports MlRuntime.MlRuntime

Imports EnvDTE
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Partial Friend Class frmGlobalExcel
    Inherits System.Windows.Forms.Form

    ''' ---------------------------------------------------------------------------------------
    ''' <summary>
    ''' The different resource images on the form.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------
    Private Enum enumImages
        ''' <summary>
        ''' Values are used as indexes into the ilForStWorksheet image list in ShowExcelDialog, so
        ''' they must follow the order of the images there.
        ''' </summary>
        imUnchecked = 0
        imChecked = 1
    End Enum


    ''' <summary>
    ''' Searched for in existing workbooks and proposed for exports. A SheetWrapper without a sheet
    ''' displays it, and btUseProjectName writes it into the worksheet combobox.
    ''' </summary>
    Private Const DefaultSheetName As String = "Global Translations"

    Private Const xlWorkbookNormal As Integer = -4143
    Private Const xlExcel8 As Integer = 56

    ''' <summary>
    ''' btBack is enabled only above stepFirst. stepFirst shares 0 with stepDirection and stepLast
    ''' aliases stepProgress, so the Select Case blocks list only the five real pages.
    ''' </summary>
    Private Enum enumSteps
        stepFirst = 0
        stepDirection = stepFirst
        stepFile = 1
        stepWorksheet = 2
        stepLanguages = 3
        stepProgress = 4
        stepLast = stepProgress
    End Enum
    ''' <summary>
    ''' Current wizard page. It is changed only through SetStep, so the visible panel and the button
    ''' states follow it.
    ''' </summary>
    Private CurrentStep As enumSteps

    ''' <summary>
    ''' Result returned by ShowExcelDialog. It starts as Cancel and is set to OK only after DoImport
    ''' returns without an exception.
    ''' </summary>
    Private mResponse As DialogResult
    ''' <summary>
    ''' OLE picture forms of the checked and unchecked images, built in ShowExcelDialog.
    ''' </summary>
    Private mChecked As stdole.StdPicture
    Private mUnchecked As stdole.StdPicture
    Private mOutputPane As OutputWindowPane

    ''' <summary>
    ''' Workbook open for the chosen filename, opened for editing in SetStep. The three fields are
    ''' set and cleared together, and the document is closed whenever the file changes and after the
    ''' dialog ends.
    ''' </summary>
    Private ExlDocument As SpreadsheetDocument = Nothing
    Private ExlBookPart As WorkbookPart = Nothing
    Private ExlBook As Workbook = Nothing

    Private mUtil As New clsOpenXmlUtil

    ''' ---------------------------------------------------------------------------------------
    ''' <summary>
    ''' Wraps a worksheet for display in the worksheet combobox. Without a sheet the
    ''' <see cref="DefaultSheetName"/> is shown.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------
    Private Class SheetWrapper
        ''' <summary>
        ''' Nothing when the wrapper stands for the default worksheet that an export is to create.
        ''' </summary>
        Public Property Sheet() As Sheet
        Public Sub New(ByVal ExlSheet As Sheet)
            _Sheet = ExlSheet
        End Sub
        Public ReadOnly Property Name() As String
            Get
                If _Sheet Is Nothing Then
                    Return frmGlobalExcel.DefaultSheetName
                Else
                    Return _Sheet.Name.Value
                End If
            End Get
        End Property
        ''' <summary>
        ''' The combobox displays items through ToString, so the list shows sheet names or the
        ''' default name.
        ''' </summary>
        Public Overrides Function toString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' True when the chosen file did not exist at the time the worksheet step ran.
    ''' </summary>
    Private NewFile As Boolean
    ''' <summary>
    ''' Filename whose worksheets currently fill cboWorksheet. SetStep compares it with txtFilename
    ''' so the same file is not reopened, and an empty value forces a reload.
    ''' </summary>
    Private WorksheetsReadFromFile As String
    ''' <summary>
    ''' Whether mLangs matches the current file and worksheet. It is cleared on a file change or a
    ''' worksheet selection, so the languages step rebuilds the list.
    ''' </summary>
    Private InitLanguageDone As Boolean

    ''' ---------------------------------------------------------------------------------------
    ''' <summary>
    ''' List with detailed info about languages for import
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------
    Private mLangs As List(Of clsImportLangListItem)

    ''' ---------------------------------------------------------------------------------------
    ''' <summary>Use escape sequences?</summary>
    ''' ---------------------------------------------------------------------------------------
    Private mUseEscapeSequences As Boolean = False

    ''' <summary>
    ''' Localizes the controls and equalizes the panel sizes. It then subscribes to LanguageChanged
    ''' so the captions follow later language switches; frmGlobalExcel_Disposed removes that handler
    ''' again.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Call ml_UpdateControls()
        Call AdjustFormSize()
        HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        AddHandler LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' ---------------------------------------------------------------------------------------
    ''' <summary>
    ''' Adjust the size of all panels to be the same. This may change if compiled with
    ''' a different font or system properties.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------
    Private Sub AdjustFormSize()
        ' Panel1's left offset serves as the uniform margin: every panel is placed at (Left,
        ' Left), and the client area keeps the same margin right of and below btFinish. For
        ' example, with Panel1.Left = 8 and btFinish spanning x 400..480 and y 350..375, the
        ' client size becomes 488 by 383.
        Dim Left As Integer = Panel1.Left

        ' Set all panels to be the same size and right position
        Panel2.SetBounds(Left, Left, Panel1.Width, Panel1.Height)
        Panel3.SetBounds(Left, Left, Panel1.Width, Panel1.Height)
        Panel4.SetBounds(Left, Left, Panel1.Width, Panel1.Height)
        Panel5.SetBounds(Left, Left, Panel1.Width, Panel1.Height)

        ' Set the form to be the same size as the panels
        Me.SetClientSizeCore(btFinish.Left + btFinish.Width + Left, btFinish.Top + btFinish.Height + Left)
    End Sub

    ''' <summary>
    ''' Resets the state left by an earlier run, proposes a default file in the shared documents
    ''' folder, shows the wizard modally and afterwards closes any open workbook. LanguageAdded is
    ''' True when the database language count grew while the dialog was open.
    ''' </summary>
    Public Function ShowExcelDialog(ByVal IsLicensed As Boolean, ByVal OutputPane As OutputWindowPane, ByRef LanguageAdded As Boolean) As DialogResult
        Me.mResponse = DialogResult.Cancel

        Me.mOutputPane = OutputPane

        ' The enum values pick which image-list entry is converted into an OLE picture.
        Me.mChecked = OLECvt.ToOLEPic(Me.ilForStWorksheet.Images.Item(enumImages.imChecked))
        Me.mUnchecked = OLECvt.ToOLEPic(Me.ilForStWorksheet.Images.Item(enumImages.imUnchecked))

        ' Counted before showing the dialog so the comparison afterwards captures languages added
        ' during an import.
        Dim prevNumLanguages As Integer = gdb.Languages.Count

        ' An empty WorksheetsReadFromFile makes the first visit to the worksheet step read the
        ' workbook.
        Me.NewFile = True
        Me.WorksheetsReadFromFile = ""
        Me.InitLanguageDone = False

        ' Initialize the filename
        Dim Dir As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) & "\MultiLang"
        ' CreateDirectory does nothing for an existing folder, so the proposed path always has an
        ' existing parent.
        IO.Directory.CreateDirectory(Dir)
        txtFilename.Text = Dir & "\GlobalTranslations.xlsx"

        ' Show steps 
        Me.SetStep(enumSteps.stepDirection)

        ' Blocks until the form closes through Cancel, Finish or the window's close box.
        Me.ShowDialog(controlToolWindow)

        ' Check if any additional languages are added and if so set the return value
        LanguageAdded = (gdb.Languages.Count > prevNumLanguages)

        ' The workbook was opened for editing in SetStep; closing it here releases the file
        ' whether or not an action ran.
        If Not ExlDocument Is Nothing Then
            ExlDocument.Close()
            ExlDocument = Nothing
            ExlBookPart = Nothing
            ExlBook = Nothing
        End If

        Return Me.mResponse
    End Function

    ''' <summary>
    ''' Cancel and Finish both only close the form; the returned value comes from mResponse, not
    ''' from the button used.
    ''' </summary>
    Private Sub btCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btCancel.Click
        Try
            Me.Close()
        Catch exc As Exception
            Dim frmExc As New frmError
            frmExc.ShowError(exc, "Unhandled error")
        End Try
    End Sub

    Private Sub btOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btFinish.Click
        Try
            Me.Close()
        Catch exc As Exception
            Dim frmExc As New frmError
            frmExc.ShowError(exc, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the same test that enables btNext before moving to the following page.
    ''' </summary>
    Private Sub btNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btNext.Click
        Try
            If OkToGotoNextStep() Then
                SetStep(GetNextStep())
            End If
        Catch exc As Exception
            Dim frmExc As New frmError
            frmExc.ShowError(exc, "Unhandled error")
        End Try
    End Sub

    Private Sub btBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btBack.Click
        Try
            SetStep(GetPrevStep())
        Catch exc As Exception
            Dim frmExc As New frmError
            frmExc.ShowError(exc, "Unhandled error")
        End Try
    End Sub

    Private Sub btHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btHelp.Click
		Try
			' The help keyword registered for this form in HelpProvider1 selects the topic.
			Call Help.ShowHelp(Me, AddInSettings.HelpFileName, HelpProvider1.GetHelpKeyword(Me))
		Catch exc As Exception
			Dim frmExc As New frmError
			frmExc.ShowError(exc, "Unhandled error")
		End Try
    End Sub

    ''' <summary>
    ''' Linear order is Direction, File, Worksheet, Languages, Progress. The last page returns
    ''' itself so Next cannot leave the range, and an unexpected value falls back to the first page.
    ''' </summary>
    Private Function GetNextStep() As enumSteps
        Select Case CurrentStep
            Case enumSteps.stepDirection
                Return enumSteps.stepFile
            Case enumSteps.stepFile
                Return enumSteps.stepWorksheet
            Case enumSteps.stepWorksheet
                Return enumSteps.stepLanguages
            Case enumSteps.stepLanguages
                Return enumSteps.stepProgress
            Case enumSteps.stepProgress
                Return enumSteps.stepProgress
            Case Else
                Return enumSteps.stepDirection
        End Select
    End Function

    ''' <summary>
    ''' Mirror of GetNextStep: the first page returns itself, so Back cannot go below it.
    ''' </summary>
    Private Function GetPrevStep() As enumSteps
        Select Case CurrentStep
            Case enumSteps.stepDirection
                Return enumSteps.stepDirection
            Case enumSteps.stepFile
                Return enumSteps.stepDirection
            Case enumSteps.stepWorksheet
                Return enumSteps.stepFile
            Case enumSteps.stepLanguages
                Return enumSteps.stepWorksheet
            Case enumSteps.stepProgress
                Return enumSteps.stepLanguages
            Case Else
                Return enumSteps.stepDirection
        End Select
    End Function

    ''' <summary>
    ''' Decides for each page whether the wizard may move on, or finish on the progress page.
    ''' Direction needs a radio choice, and File needs a non-empty name that must exist when
    ''' importing. Worksheet needs text in cboWorksheet, which on export may be a typed new name,
    ''' and Languages needs at least one selected entry. The progress page always yields False, so
    ''' Finish starts disabled there until btStart_Click enables it.
    ''' </summary>
    Private Function OkToGotoNextStep() As Boolean
        Dim rc As Boolean = False

        Select Case CurrentStep
            Case enumSteps.stepDirection
                If optExport.Checked Or optImport.Checked Then
                    rc = True
                End If
            Case enumSteps.stepFile
                Dim lFound As Boolean = (Me.txtFilename.Text <> "")
                If lFound Then
                    If optImport.Checked Then
                        ' When importing, file must exist.
                        If System.IO.File.Exists(Me.txtFilename.Text) Then
                            rc = True
                        End If
                    Else
                        rc = True
                    End If
                End If
            Case enumSteps.stepWorksheet
                rc = (Me.cboWorksheet.Text <> "")
            Case enumSteps.stepLanguages
                ' mLangs stays Nothing until the languages page has been built once.
                If mLangs IsNot Nothing Then
                    For Each Lang As clsImportLangListItem In mLangs
                        If Lang.Selected Then
                            rc = True
                            Exit For
                        End If
                    Next
                End If
            Case enumSteps.stepProgress
                ' Empty
        End Select
        Return rc
    End Function

    ''' ---------------------------------------------------------------------------------------
    ''' <summary>
    ''' Sets the new step currently in effect.
    ''' </summary>
    ''' <param name="NewStep"><see cref="enumSteps"/> that determines the new step.</param>
    ''' ---------------------------------------------------------------------------------------
    Private Sub SetStep(ByVal NewStep As enumSteps)
        ' Stored first, because the button updates at the end call OkToGotoNextStep, which reads
        ' CurrentStep.
        CurrentStep = NewStep

        Select Case CurrentStep
            Case enumSteps.stepDirection
                Panel1.BringToFront()
            Case enumSteps.stepFile
                Panel2.BringToFront()
            Case enumSteps.stepWorksheet
                Panel3.BringToFront()
            Case enumSteps.stepLanguages
                Panel4.BringToFront()
            Case enumSteps.stepProgress
                Panel5.BringToFront()
        End Select

        ' Back is disabled only on the first page.
        btBack.Enabled = (CurrentStep > enumSteps.stepFirst)

        Select Case CurrentStep
            Case enumSteps.stepWorksheet
                ' Make sure current dialog container is an Excel2007 file
                If System.IO.Path.GetExtension(txtFilename.Text).ToLower = ".xls" Then
                    ' For example, C:\x\a.xls becomes C:\x\a.xlsx. The check is case-insensitive
                    ' through ToLower, and other extensions are left unchanged.
                    txtFilename.Text = System.IO.Path.ChangeExtension(txtFilename.Text, ".xlsx")
                End If
                ' We need to find all worksheets if we switched to a different file.
                If WorksheetsReadFromFile <> txtFilename.Text Then
                    Dim lSheetIndex As Integer

                    ' Assign NewFile for informational purposes. When importing we
                    ' require that the file exist.
                    NewFile = Not IO.File.Exists(Me.txtFilename.Text)

                    Dim DefaultSheetIndex As Integer = -1

                    ' A workbook from the previously chosen file is closed before another is
                    ' opened, and the language list is marked for rebuilding.
                    If ExlDocument IsNot Nothing Then
                        ExlDocument.Close()
                        ExlDocument = Nothing
                        ExlBookPart = Nothing
                        ExlBook = Nothing
                    End If
                    InitLanguageDone = False

                    ' An import may only pick existing sheets, so the list is fixed; an export
                    ' also accepts a typed new sheet name.
                    If optImport.Checked Then
                        cboWorksheet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
                    Else
                        cboWorksheet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
                    End If
                    cboWorksheet.Items.Clear()

                    Dim FoundDefaultSheetName As Boolean
                    If Not NewFile Then

                        ' The file exists so open it and select all of the
                        ' worksheets et al.
                        ExlDocument = SpreadsheetDocument.Open(txtFilename.Text, True)
                        ExlBookPart = ExlDocument.WorkbookPart
                        ExlBook = ExlBookPart.Workbook

                        ' Init the worksheets in the combobox
                        FoundDefaultSheetName = False
                        ' Each sheet is added in workbook order. If more than one matched the
                        ' default name, the later index would be kept.
                        For Each ExlSheet As Sheet In ExlBook.Descendants(Of Sheet)()
                            lSheetIndex = Me.cboWorksheet.Items.Add(New SheetWrapper(ExlSheet))
                            If ExlSheet.Name.Value = DefaultSheetName Then
                                DefaultSheetIndex = lSheetIndex
                                FoundDefaultSheetName = True
                            End If
                        Next
                    End If

                    If optImport.Checked Then
                        ' When importing we require that the file exist.
                        If NewFile Then
                            ' The worksheet page is still shown. With DropDownList style and no
                            ' items, cboWorksheet.Text stays empty, so Next stays disabled.
                            clsMessage.ShowMessage(ml_string(326, "File does not exist."), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                        End If
                        ' On import the default-name button is useful only when a sheet with that
                        ' name exists to be selected.
                        Me.btUseProjectName.Enabled = FoundDefaultSheetName
                    Else
                        ' Setting up export, create a new default worksheet.
                        If Not FoundDefaultSheetName Then
                            ' A wrapper without a sheet stands for a worksheet the export will
                            ' create. It is added only when no sheet has the default name, which
                            ' includes every new file.
                            DefaultSheetIndex = Me.cboWorksheet.Items.Add(New SheetWrapper(Nothing))
                        End If
                        Me.btUseProjectName.Enabled = True
                    End If

                    ' Select the default worksheet, or else the first one.
                    If DefaultSheetIndex = -1 Then
                        If Me.cboWorksheet.Items.Count > 0 Then
                            Me.cboWorksheet.SelectedIndex = 0
                        End If
                    Else
                        Me.cboWorksheet.SelectedIndex = DefaultSheetIndex
                    End If

                    ' Assign WorksheetsReadFromFile since the worksheet data
                    ' is now up to date.
                    WorksheetsReadFromFile = Me.txtFilename.Text
                End If

            Case enumSteps.stepLanguages
                ' ReInit languages
                If Not InitLanguageDone Then
                    If optImport.Checked Then
                        Call InitLanguageListForImport()
                    Else
                        Call InitLanguageListForExport()
                    End If
                    InitLanguageDone = True
                End If

            Case enumSteps.stepDirection
            Case enumSteps.stepFile
            Case enumSteps.stepProgress
        End Select

        ' Update Previous/Next buttons
        If CurrentStep <> enumSteps.stepProgress Then
            btNext.Enabled = OkToGotoNextStep()
            btFinish.Enabled = False
        Else
            btNext.Enabled = False
            btFinish.Enabled = OkToGotoNextStep()
        End If
    End Sub

    ''' <summary>
    ''' Acts only when Export becomes checked. Clearing WorksheetsReadFromFile makes the next visit
    ''' to the worksheet page reopen the file and switch the combobox to the editable style.
    ''' </summary>
    Private Sub optExport_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optExport.CheckedChanged
        Try
            If optExport.Checked Then
                ' May return control to user
                Me.btNext.Enabled = OkToGotoNextStep()
                ' Update titles
                Me.lblTitle2.Text = ml_string(329, "Excel Export")
                Me.lblTitle3.Text = ml_string(329, "Excel Export")
                Me.lblTitle4.Text = ml_string(329, "Excel Export")
                Me.lblTitle5.Text = ml_string(329, "Excel Export")
                ' Force worksheet to be reloaded
                Me.WorksheetsReadFromFile = ""
                ' Update button Text
                Me.btStart.Text = ml_string(330, "Start Export")
            End If
        Catch exc As Exception
            Dim frmExc As New frmError
            frmExc.ShowError(exc, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when Import becomes checked. The reload on the worksheet page switches the
    ''' combobox to a fixed list and warns if the file does not exist.
    ''' </summary>
    Private Sub optImport_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optImport.CheckedChanged
        Try
            If Me.optImport.Checked Then
                ' May return control to user
                Me.btNext.Enabled = OkToGotoNextStep()
                ' Update titles
                Me.lblTitle2.Text = ml_string(331, "Excel Import")
                Me.lblTitle3.Text = ml_string(331, "Excel Import")
                Me.lblTitle4.Text = ml_string(331, "Excel Import")
                Me.lblTitle5.Text = ml_string(331, "Excel Import")
                ' Force worksheet to be reloaded/rechecked
                Me.WorksheetsReadFromFile = ""
                ' Update button Text
                Me.btStart.Text = ml_string(332, "Start Import")
            End If
        Catch exc As Exception
            Dim frmExc As New frmError
            frmExc.ShowError(exc, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' The file dialog starts at the current name and, on import, refuses files that do not exist,
    ''' matching OkToGotoNextStep. Assigning txtFilename also raises TextChanged, which recomputes
    ''' btNext again.
    ''' </summary>
    Private Sub btBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btBrowse.Click
        Try
            With Me.dlgExcelFile
                .FileName = Me.txtFilename.Text
                If Me.optImport.Checked Then
                    .CheckFileExists = True
                Else
                    .CheckFileExists = False
                End If
                If .ShowDialog(controlToolWindow) = DialogResult.OK Then
                    Me.txtFilename.Text = .FileName
                    Me.btNext.Enabled = OkToGotoNextStep()
                End If
            End With
        Catch exc As Exception
            Dim frmExc As New frmError
            frmExc.ShowError(exc, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Lists every language in the global database with nothing preselected, not marked as in the
    ''' project, and with column -1. A tag that CultureInfo rejects gives an item built from Nothing
    ''' instead of being skipped.
    ''' </summary>
    Private Sub InitLanguageListForExport()
        mLangs = New List(Of clsImportLangListItem)

        For Each langrow As IGdbLanguagesRow In gdb.Languages
            Dim lcid As Globalization.CultureInfo
            Try
                lcid = New System.Globalization.CultureInfo(langrow.IetfLanguageTag)
            Catch ex As Exception
                lcid = Nothing
            End Try
            mLangs.Add(New clsImportLangListItem(lcid, False, -1))
        Next

        ' Hidden because every entry in this list comes from the database.
        colInProject.Visible = False

        dgvLanguages.AutoGenerateColumns = False
        ' Columns are defined in the designer, so auto-generation is off and the grid binds
        ' straight to mLangs; changes to Selected flow back through the binding.
        dgvLanguages.DataSource = mLangs

    End Sub

    ''' <summary>
    ''' Reads row 1 of the selected worksheet as one IETF tag per column and lists a language for
    ''' each column whose tag CultureInfo accepts or that the database already holds. Columns
    ''' matching neither are left out, so their cells are never imported. Each item keeps its
    ''' 1-based column number for DoImport.
    ''' </summary>
    Private Sub InitLanguageListForImport()
        Dim numCols, numRows, lCol, lRow, ExcelColumn As Integer
        Dim lIetfTag As String

        mLangs = New List(Of clsImportLangListItem)

        ' On import the combobox is a fixed list of real sheets, so SelectedItem is a SheetWrapper
        ' whose Sheet is set.
        Dim sheet As Sheet = (TryCast(Me.cboWorksheet.SelectedItem, SheetWrapper)).Sheet
        ' A Sheet element references its data only by relationship id; GetPartById resolves that
        ' id to the worksheet part.
        Dim worksheetPart As WorksheetPart = CType(ExlBookPart.GetPartById(sheet.Id), WorksheetPart)
        Dim worksheet As Worksheet = worksheetPart.Worksheet

        ' Return the used range in the active worksheet.
        Call mUtil.CalculateDataTableSize(worksheet, numCols, numRows)

        For lCol = 1 To numCols
            lIetfTag = mUtil.GetStringFromCell(lCol, 1, ExlBookPart, worksheetPart)

            Dim langrow As IGdbLanguagesRow = gdb.Languages.FindByIetfTag(lIetfTag)
            Dim lcid As Globalization.CultureInfo = Nothing
            Dim inProject As Boolean = (langrow IsNot Nothing)
            Try
                lcid = New System.Globalization.CultureInfo(lIetfTag)
            Catch ex As Exception
                lcid = Nothing
            End Try
            ' For example, a header of de-DE yields a culture item, marked InProject when the
            ' database has it. A tag that CultureInfo rejects is kept only if the database knows
            ' it, and then uses the database's language name.
            If lcid IsNot Nothing Then
                mLangs.Add(New clsImportLangListItem(lcid, inProject, lCol))
            ElseIf inProject Then
                mLangs.Add(New clsImportLangListItem(langrow.LanguageName, lIetfTag, True, lCol))
            End If
        Next

        colInProject.Visible = True

        dgvLanguages.AutoGenerateColumns = False
        dgvLanguages.DataSource = mLangs

    End Sub

    ''' <summary>
    ''' Only a completed import sets the OK result, so after an export ShowExcelDialog returns
    ''' Cancel unless an import also ran. Finish is enabled afterwards even though the progress page
    ''' disabled it.
    ''' </summary>
    Private Sub btStart_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btStart.Click
        Try
            ' Read once here for the run that follows.
            mUseEscapeSequences = Me.cbUseEscapeSequences.Checked
            ' Do import/export action
            If Me.optImport.Checked Then
                Call DoImport()
                Me.mResponse = DialogResult.OK
            Else
                Call DoExport()
            End If
            ' Enable Finish
            Me.btFinish.Enabled = True
        Catch exc As Exception
            Dim frmExc As New frmError
            frmExc.ShowError(exc, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Imports each data row of the selected sheet into the global texts. Column 1 holds the
    ''' base-language text that identifies a string: a matching existing text supplies its StringID,
    ''' otherwise a new id is created. Each selected language's cell in that row is then stored
    ''' under the id, either as a new text row or by updating the accelerator position of an
    ''' identical text. The buttons are disabled during the run and restored in the Finally block
    ''' even when an exception escapes to btStart_Click.
    ''' </summary>
    Private Sub DoImport()
        Dim lLanguageID As Integer
        Dim lStringID As Integer
        Dim numCols, numRows, lCol, lRow As Integer
        Dim Sheet_i As Integer
        Dim lText As String
        Dim lhWnd As Integer
        Dim lCheckExist As Boolean
        Dim lCheckGeneral As Boolean
        Dim TextRow As IGdbGeneralTextsRow
        Dim GeneralIdRow As IGdbGeneralIdsRow
        Dim TextID As Integer
        Dim lAcceleratorPosition As Integer

        ' Cache the languages for each column.
        Dim colToLangCache As New Dictionary(Of Integer, IGdbLanguagesRow)
        Dim LanguageColumn As IGdbLanguagesRow

        Me.Cursor = Cursors.WaitCursor

        Me.btCancel.Enabled = False
        Me.btHelp.Enabled = False
        Me.btNext.Enabled = False
        Me.btBack.Enabled = False
        Me.btFinish.Enabled = False
        Me.btStart.Enabled = False
        Try
            ' Loaded first so FindByStringID can locate ids that already exist.
            gdb.GeneralIds_Fill()

            Dim sheet As Sheet = TryCast(Me.cboWorksheet.SelectedItem, SheetWrapper).Sheet
            Dim worksheetPart As WorksheetPart = CType(ExlBookPart.GetPartById(sheet.Id), WorksheetPart)
            Dim worksheet As Worksheet = worksheetPart.Worksheet

            ' Return the used range in the active worksheet.
            Call mUtil.CalculateDataTableSize(worksheet, numCols, numRows)

            ' Set up the language cache but only if we have selected languages.
            ' Column 1 holds the base language and is always added.
            Dim numLanguages As Integer = 0
            ' Counted first because, when nothing is selected, the whole import body, including
            ' the progress setup, is skipped.
            For Each Lang As clsImportLangListItem In mLangs
                If Lang.Selected Then
                    numLanguages += 1
                End If
            Next
            If numLanguages > 0 Then
                For Each Lang As clsImportLangListItem In mLangs
                    lCol = Lang.ExcelColumn
                    ' Column 1 is cached even when it is not selected, because every row reads
                    ' colToLangCache.Item(1) for the base text. The sheet's first column must
                    ' therefore resolve to a listed language.
                    If Lang.Selected OrElse lCol = 1 Then
                        ' A language missing from the database is added from its culture before
                        ' the lookup, so FindByIetfTag then returns a row. Items built without a
                        ' culture always have InProject True and never reach this branch.
                        If Not Lang.InProject Then
                            ' Add to the project
                            Dim lcid As Globalization.CultureInfo = New System.Globalization.CultureInfo(Lang.IetfTag)
                            gdb.AddCultureInfoToGlobalDb(lcid)
                        End If
                        ' Now find the language and add it to the cache.
                        LanguageColumn = gdb.Languages.FindByIetfTag(Lang.IetfTag)
                        ' InitLanguageListForImport produced at most one item per column, so the
                        ' keys here are unique.
                        colToLangCache.Add(lCol, LanguageColumn)
                    End If
                Next

                With Me.spProgress
                    .Text = ml_string(333, "Importing")
                    .Value = 0
                    ' Row 1 is the header, so numRows - 1 data rows are counted. For numRows = 11
                    ' the bar runs from 0 to 10 while rows 2 to 11 are processed.
                    .Maximum = numRows - 1
                    .Minimum = 0
                End With
                For lRow = 2 To numRows
                    lLanguageID = -1

                    ' Get the language of the text from the cache
                    lText = mUtil.GetStringFromCell(1, lRow, ExlBookPart, worksheetPart)
                    ' The base language always comes from column 1, whatever the user selected.
                    LanguageColumn = colToLangCache.Item(1)
                    ' A row with an empty base cell is skipped entirely but still advances the
                    ' progress bar.
                    If HasContent(lText) Then
                        lLanguageID = LanguageColumn.LanguageID
                        If mUseEscapeSequences Then
                            ' C# escape rules are applied before the lookup, so the base text is
                            ' compared in the same form in which translated cells are stored.
                            lText = UnEscape(lText, enumProgrammingLanguage.clCSharp, False)
                        End If

                        ' Search the text in the current language for an existing entry
                        gdb.GeneralTexts_FillByLanguageIDAndText(lLanguageID, lText)
                        If gdb.GeneralTexts.Count > 0 Then
                            ' The string contents was found, get the string id
                            lStringID = gdb.GeneralTexts(0).StringID
                        Else
                            ' The string contents was not found, create a new string id
                            lStringID = gdb.NewStringId(lLanguageID)
                            ' Refilled so the new id is present when FindByStringID runs next.
                            gdb.GeneralIds_Fill()
                        End If

                        GeneralIdRow = gdb.GeneralIds.FindByStringID(lStringID)

                        ' Only selected languages are written; column 1 itself is written here
                        ' only when its language is selected.
                        For Each Lang As clsImportLangListItem In mLangs
                            If Lang.Selected Then

                                ' Get the language of the text from the cache
                                lCol = Lang.ExcelColumn
                                lText = mUtil.GetStringFromCell(lCol, lRow, ExlBookPart, worksheetPart)
                                LanguageColumn = colToLangCache.Item(lCol)

                                If HasContent(lText) Then
                                    If mUseEscapeSequences Then
                                        lText = UnEscape(lText, enumProgrammingLanguage.clCSharp, False)
                                    End If
                                    ' The first ampersand marks an accelerator: it is removed from
                                    ' the stored text, and its index becomes the accelerator
                                    ' position. For example, &File is stored as File with position
                                    ' 0, and Save && Exit is stored as Save & Exit with position
                                    ' 5.
                                    lhWnd = lText.IndexOf("&"c)
                                    If lhWnd >= 0 Then
                                        lText = Replace(lText, "&", "", 1, 1)
                                    End If

                                    ' Looks for exactly this text under this string and language;
                                    ' a match means only the accelerator position may need
                                    ' updating.
                                    Call gdb.GeneralTexts_FillByStringIDAndLanguageIDAndText(lStringID, LanguageColumn.LanguageID, lText)
                                    If gdb.GeneralTexts.Count = 0 Then
                                        ' The check flag is True only for the first text of this
                                        ' string in this language. A language that already has a
                                        ' different text for the string gets an additional row
                                        ' with the flag False.
                                        Call gdb.GeneralTexts_FillByStringIDAndLanguageID(lStringID, LanguageColumn.LanguageID)
                                        If gdb.GeneralTexts.Count = 0 Then
                                            lCheckGeneral = True
                                        Else
                                            lCheckGeneral = False
                                        End If

                                        TextRow = gdb.GeneralTexts.AddGeneralTextsRow(GeneralIdRow, LanguageColumn, lText, lhWnd, lCheckGeneral)
                                        ' AddGeneralTextsRow received -1 when there was no
                                        ' ampersand, so the column is set to null instead.
                                        If lhWnd < 0 Then
                                            TextRow.SetAcceleratorPositionNull()
                                        End If

                                        ' Written before the maximum TextID is read, and that
                                        ' maximum is then used as the text id for the word index.
                                        Call gdb.GeneralTexts_Update(TextRow)

                                        TextID = gdb.GeneralTexts_GetMaxTextID()

                                        ' Add word to index
                                        Call gdb.AddWordIndex(lText, LanguageColumn.LanguageID, Lang.CultureInfo, TextID)
                                    Else
                                        ' An identical text already exists, so only its
                                        ' accelerator position is refreshed from the current cell.
                                        TextRow = gdb.GeneralTexts(0)
                                        If lhWnd < 0 Then
                                            TextRow.SetAcceleratorPositionNull()
                                        Else
                                            TextRow.AcceleratorPosition = lhWnd
                                        End If
                                        Call gdb.GeneralTexts_Update(TextRow)
                                    End If
                                End If
                            End If
                        Next
                    End If
                    With Me.spProgress
                        .Value += 1
                    End With
                Next
            End If
            Me.spProgress.Text = ml_string(337, "Import complete")
        Finally
            ' Restored after success or failure. Next stays off because the progress page is last,
            ' and Finish is enabled so the user can close after the run.
            Me.btCancel.Enabled = True
            Me.btHelp.Enabled = True
            Me.btNext.Enabled = False
            Me.btBack.Enabled = True
            Me.btFinish.Enabled = True
            Me.btStart.Enabled = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Only sets the text. On import, with the fixed list, this selects the existing sheet of that
    ''' name; on export it names the default sheet.
    ''' </summary>
    Private Sub btUseProjectName_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btUseProjectName.Click
        Try
            Me.cboWorksheet.Text = DefaultSheetName
        Catch exc As Exception
            Dim frmExc As New frmError
            frmExc.ShowError(exc, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Recomputed on every edit, so Next follows the existence rule for imports as the user types.
    ''' </summary>
    Private Sub txtFilename_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFilename.TextChanged
        Try
            Me.btNext.Enabled = OkToGotoNextStep()
        Catch exc As Exception
            Dim frmExc As New frmError
            frmExc.ShowError(exc, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Sets every caption from ml_string, each call passing a number and an English text; runs from
    ''' the constructor and on each LanguageChanged event. It also resets the five titles and
    ''' btStart to their neutral texts, replacing the direction-specific captions set by the radio
    ''' handlers.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        ' Localize form controls according to current language setting
        Me.Text = ml_string(536, "Global Translations - Excel Import/Export")
        Me.btAll.Text = ml_string(123, "All")
        Me.btBack.Text = ml_string(107, "<< Back")
        Me.btBrowse.Text = ml_string(113, "Browse")
        Me.btCancel.Text = ml_string(43, "Cancel")
        Me.btFinish.Text = ml_string(112, "Finish")
        Me.btHelp.Text = ml_string(44, "Help")
        Me.btInvert.Text = ml_string(125, "Invert")
        Me.btNext.Text = ml_string(106, "Next >>")
        Me.btNone.Text = ml_string(124, "None")
        Me.btStart.Text = ml_string(119, "Start ??port")
        Me.btUseProjectName.Text = ml_string(537, "Use Default Name")
        Me.cbUseEscapeSequences.Text = ml_string(1717, "Use escape sequences")
        Me.colIetfTag.HeaderText = ml_string(1236, "IETF Tag")
        Me.colInProject.HeaderText = ml_string(978, "In Project")
        Me.colVisibleName.HeaderText = ml_string(396, "Language")
        Me.dlgExcelFile.Filter = ml_string(538, "Excel Files (*.xlsx)|*.xlsx|All Files (*.*)|*.*")
        Me.lblSubTitle1.Text = ml_string(111, "Select Import or Export")
        Me.lblSubTitle2.Text = ml_string(114, "Enter Filename")
        Me.lblSubTitle3.Text = ml_string(117, "Select Worksheet")
        Me.lblSubTitle4.Text = ml_string(115, "Select Languages")
        Me.lblTitle1.Text = ml_string(110, "Excel Import/Export")
        Me.lblTitle2.Text = ml_string(110, "Excel Import/Export")
        Me.lblTitle3.Text = ml_string(110, "Excel Import/Export")
        Me.lblTitle4.Text = ml_string(110, "Excel Import/Export")
        Me.lblTitle5.Text = ml_string(110, "Excel Import/Export")
        Me.optExport.Text = ml_string(108, "Export")
        Me.optImport.Text = ml_string(109, "Import")
    End Sub

    ''' <summary>
    ''' Ticking or clearing a Selected checkbox changes whether Next is allowed on the languages
    ''' page.
    ''' </summary>
    Private Sub dgvLanguages_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvLanguages.CellValueChanged
        Me.btNext.Enabled = OkToGotoNextStep()
    End Sub

    ''' <summary>
    ''' Changes mLangs directly, so Refresh is needed for the grid to show the new values.
    ''' </summary>
    Private Sub btAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAll.Click
        Try
            For Each Lang As clsImportLangListItem In mLangs
                Lang.Selected = True
            Next
            dgvLanguages.Refresh()
        Catch exc As Exception
            Dim frmExc As New frmError
            frmExc.ShowError(exc, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Clears every selection in mLangs and redraws the grid.
    ''' </summary>
    Private Sub btNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btNone.Click
        Try
            For Each Lang As clsImportLangListItem In mLangs
                Lang.Selected = False
            Next
            dgvLanguages.Refresh()
        Catch exc As Exception
            Dim frmExc As New frmError
            frmExc.ShowError(exc, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Flips each item's selection and redraws the grid to show the result.
    ''' </summary>
    Private Sub btInvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btInvert.Click
        Try
            For Each Lang As clsImportLangListItem In mLangs
                Lang.Selected = Not Lang.Selected
            Next
            dgvLanguages.Refresh()
        Catch exc As Exception
            Dim frmExc As New frmError
            frmExc.ShowError(exc, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Pairs with the AddHandler in the constructor, so the disposed form no longer receives
    ''' LanguageChanged.
    ''' </summary>
    Private Sub frmGlobalExcel_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' Any change of the selected worksheet invalidates the language list, which the languages page
    ''' then rebuilds.
    ''' </summary>
    Private Sub cboWorksheet_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboWorksheet.SelectedIndexChanged
        ' Now that an import/export worksheet has been selected, we need
        ' to find all of the languages there.
        InitLanguageDone = False
    End Sub


End Class
