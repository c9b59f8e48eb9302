''' <summary>
''' Shows a dialog that collects export options and writes the translations of one project, or of
''' all active projects, into an OpenDocument spreadsheet through the AODL library.
''' ShowOpenDocumentExport stores the caller's project in fields, presets the controls and the
''' default file name, then blocks in ShowDialog. Pressing the export button runs DoExport. DoExport
''' builds the styles and header rows, then calls ExportSingleProject once per project; every call
''' shares the running Line counter and the ExcelColumn value written onto each selected language.
''' Every cell goes through TextInCell into the shared mDoc and mTable fields, so those must exist
''' before any cell is written. Response starts as Cancel, becomes OK only after the file is saved,
''' and is what the caller gets back.
''' </summary>
Friend Class frmOpenDocumentExport
    #Region "Definitions"
    ''' <summary>
    ''' Result handed back by ShowOpenDocumentExport; it is reset to Cancel on each call and set to
    ''' OK only inside DoExport, after SaveTo returns.
    ''' </summary>
    Private Response As DialogResult
    ''' <summary>
    ''' Project used for a single-project export and for the default file names. It is replaced
    ''' whenever lbProjects reports a new selection.
    ''' </summary>
    Private mMLProject As clsProject
    Private mIsLicensed As Boolean
    Private mOutputPane As EnvDTE.OutputWindowPane
    Private mUsedIDs As List(Of Integer)
    ''' <summary>
    ''' Guard read by cbProjectDirectory_CheckedChanged: while True, ticking the checkbox leaves the
    ''' file name untouched.
    ''' </summary>
    Private InternalChange As Boolean = False
    ''' <summary>
    ''' Mirrors cbResourceFallback. It is loaded from the settings when the dialog opens and re-read
    ''' in DoExport, so a changed value can be written back to the settings.
    ''' </summary>
    Private ExportFallback As Boolean = True
    ''' <summary>
    ''' Document and its single table are created anew in each DoExport run and are the targets of
    ''' every TextInCell call.
    ''' </summary>
    Private mDoc As AODL.Document.SpreadsheetDocuments.SpreadsheetDocument
    Private mTable As AODL.Document.Content.Tables.Table
    ''' <summary>
    ''' Cell styles are created per export and must be added to mDoc.Styles before any cell refers
    ''' to them.
    ''' </summary>
    Private HeaderStyle As AODL.Document.Styles.CellStyle
    Private IdStyle As AODL.Document.Styles.CellStyle
    Private TransStyle As AODL.Document.Styles.CellStyle
    ''' <summary>
    ''' One cell style per translation status, returned by GetCellStyleForStatus when status colours
    ''' are switched on.
    ''' </summary>
    Private TransStyle_tsUnknown As AODL.Document.Styles.CellStyle
    Private TransStyle_tsOriginalText As AODL.Document.Styles.CellStyle
    Private TransStyle_tsEdited As AODL.Document.Styles.CellStyle
    Private TransStyle_tsGlobalDatabase As AODL.Document.Styles.CellStyle
    Private TransStyle_tsExcelImport As AODL.Document.Styles.CellStyle
    Private TransStyle_tsOnlineTranslation As AODL.Document.Styles.CellStyle
    Private TransStyle_tsImportedLocalization As AODL.Document.Styles.CellStyle
    Private TransStyle_tsOutOfDate As AODL.Document.Styles.CellStyle
    Private CmntStyle As AODL.Document.Styles.CellStyle
    ''' <summary>
    ''' Text styles set font size and italics; TextInCell pairs them with a cell style.
    ''' </summary>
    Private HeaderText As AODL.Document.Styles.TextStyle
    Private IdText As AODL.Document.Styles.TextStyle
    Private TransText As AODL.Document.Styles.TextStyle
    Private CmntText As AODL.Document.Styles.TextStyle
    #End Region

    ''' <summary>
    ''' The fields are filled before ShowDialog because the handlers that fire while the dialog is
    ''' open (project list, file name, export) read mMLProject. The call blocks until the dialog
    ''' closes.
    ''' </summary>
    Public Function ShowOpenDocumentExport(MLProject As clsProject, IsLicensed As Boolean, OutputPane As EnvDTE.OutputWindowPane, UsedIDs As List(Of Integer)) As DialogResult
        '**************************************************************
        ' Zweck    : OpenDocument-Exportdialog anzeigen
        '
        ' Eingabe  :   MLProject   -   MultiLang-Projekt
        '              IsLicensed  -   Flag ob Projekt lizenziert ist
        '              OutputPane  -   Pointer auf OutputWindowPane
        '              UsedIDs     -   Liste der verwendeten IDs
        ' Ausgabe  : DialogResult
        ' Datum    : 05.08.2005
        '**************************************************************
        Response = DialogResult.Cancel
        mMLProject = MLProject
        mIsLicensed = IsLicensed
        mOutputPane = OutputPane
        mUsedIDs = UsedIDs

        ' Load projects
        lbProjects.DataSource = ActiveProjects
        Dim DefaultFileName As String
        ' With one project, "all projects" is disabled and the file takes the project's name. For
        ' a project "App" under UseProjectDirectory, the path is DataDirectory\App.ods; otherwise
        ' it is the recent directory with App.ods.
        If ActiveProjects.Count = 1 Then
            rbSingleProject.Checked = True
            rbAllProjects.Enabled = False
            lbProjects.Enabled = True
            If GeneralSettings.ExcelDirectoryMode = clsAddInSettings.ExportPathMode.UseProjectDirectory Then
                DefaultFileName = mMLProject.DataDirectory & "\" & mMLProject.ProjectName & ".ods"
            Else
                DefaultFileName = AddInSettings.ExcelRecentDirectory & "\" & mMLProject.ProjectName & ".ods"
            End If
        Else
            ' With several projects, all projects is the default and the file takes the solution's
            ' name. A solution C:\Src\Big.sln under UseProjectDirectory gives C:\Src\Big.ods.
            rbSingleProject.Checked = False
            rbAllProjects.Checked = True
            lbProjects.Enabled = False
            If GeneralSettings.ExcelDirectoryMode = clsAddInSettings.ExportPathMode.UseProjectDirectory Then
                DefaultFileName = System.IO.Path.GetDirectoryName(oDte.Solution.FileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(oDte.Solution.FileName) & ".ods"
            Else
                DefaultFileName = AddInSettings.ExcelRecentDirectory & "\" & System.IO.Path.GetFileNameWithoutExtension(oDte.Solution.FileName) & ".ods"
            End If
        End If
        fnSpreadsheetFile.FileName = DefaultFileName

        ' Spracheninformationen einrichten
        ExportFallback = AddInSettings.ExportWithResourceFallback
        cbResourceFallback.Checked = ExportFallback
        cbOnlyForStatus.Checked = AddInSettings.ExcelExportByStatus
        Filter.Visible = cbOnlyForStatus.Checked
        StatusSelection.LoadSettings()
        StatusSelection.Enabled = cbOnlyForStatus.Checked

        ' Originalsprache ungefiltert exportieren
        MLProject.OriginalLanguage.Filtered = False

        ' The escape sequence option starts from the project's own display setting, not from the
        ' add-in settings.
        cbBackgroundColours.Checked = AddInSettings.TranslationStatusColours
        cbEscapeSequences.Checked = MLProject.ReallyShowEscapeSequences

        ' Every active language is preselected before the dialog appears, so each export starts
        ' with all languages ticked.
        InitLanguageListForExport()
        ' Modal: DoExport runs from the export button while this call is still waiting, and
        ' Response is read only after the dialog closes.
        Me.ShowDialog(controlToolWindow)

        Return Response
    End Function

    ''' <summary>
    ''' Ticks every active language, rebinds the grid to ActiveLanguages, then updates the export
    ''' button from the new selection.
    ''' </summary>
    Private Sub InitLanguageListForExport()
        For Each cult As MyCultureInfo In ActiveLanguages
            cult.Selected = True
        Next
        ' Detaching and clearing the binding source before re-attaching makes the grid rebuild its
        ' rows from ActiveLanguages, showing the Selected flags just set.
        bsMyCultureInfo.DataSource = Nothing
        bsMyCultureInfo.Clear()
        bsMyCultureInfo.DataSource = ActiveLanguages
        ' The grid's columns come from the designer; automatic generation would add a column for
        ' every public property of the language objects.
        dgvLanguages.AutoGenerateColumns = False
        dgvLanguages.DataSource = bsMyCultureInfo
        dgvLanguages.Refresh()

        CheckSelectedLanguages()
    End Sub

    ''' <summary>
    ''' Builds one cell holding one paragraph and inserts it at a zero-based row and column of
    ''' mTable. With TStyle Nothing, the text goes in as plain SimpleText; otherwise it goes in as
    ''' FormatedText carrying that style. mDoc and mTable must already exist. For example,
    ''' TextInCell("42", 2, 0, IdStyle, IdText) puts ID 42 in the first column of the first data
    ''' row.
    ''' </summary>
    Private Sub TextInCell(ByVal Text As String, ByVal Row As Integer, ByVal Col As Integer, ByVal CStyle As AODL.Document.Styles.CellStyle, ByVal TStyle As AODL.Document.Styles.TextStyle)
        Dim cell As AODL.Document.Content.Tables.Cell = mTable.CreateCell()
        cell.CellStyle = CStyle
        Dim para As AODL.Document.Content.Text.Paragraph = AODL.Document.Content.Text.ParagraphBuilder.CreateSpreadsheetParagraph(mDoc)
        If (TStyle Is Nothing) Then
            Dim txt As AODL.Document.Content.Text.SimpleText = New AODL.Document.Content.Text.SimpleText(mDoc, Text)
            para.TextContent.Add(txt)
        Else
            Dim formtext As AODL.Document.Content.Text.FormatedText = New AODL.Document.Content.Text.FormatedText(mDoc, TStyle, Text)
            para.TextContent.Add(formtext)
        End If
        cell.Content.Add(para)

        ' Row 0 holds the headers and row 1 the project language ids, so data rows begin at row 2.
        mTable.InsertCellAt(Row, Col, cell)
    End Sub

    ''' <summary>
    ''' Saves the chosen options, copies the language selection into every project, builds styles
    ''' and header rows, fills the table through ExportSingleProject and saves the file. Nothing is
    ''' written when no language is selected.
    ''' </summary>
    Private Sub DoExport()
        '**************************************************************
        ' Zweck    : Übersetzungen in eine OpenDocument-Tabelle exportieren
        '
        ' Eingabe  :
        ' Ausgabe  :
        ' Datum    : 15.11.2004
        '
        ' Änderungen:
        '**************************************************************
        Try
            ' Input controls stay disabled for the whole export so the options cannot change
            ' midway. The Finally block re-enables them even when the export throws.
            Cursor = Cursors.WaitCursor
            btCancel.Enabled = False
            btHelp.Enabled = False
            btExport.Enabled = False
            cbResourceFallback.Enabled = False
            cbOnlyForStatus.Enabled = False
            cbBackgroundColours.Enabled = False
            cbEscapeSequences.Enabled = False
            fnSpreadsheetFile.Enabled = False
            dgvLanguages.Enabled = False

            ' The status selection is stored only when it is in use for this export.
            If cbOnlyForStatus.Checked Then
                StatusSelection.StoreSettings()
            End If

            ' The settings are written to the registry at most once, and only if the fallback flag
            ' or the export directory changed.
            Dim SaveSettings As Boolean = False

            ExportFallback = cbResourceFallback.Checked
            If AddInSettings.ExportWithResourceFallback <> ExportFallback Then
                AddInSettings.ExportWithResourceFallback = ExportFallback
                SaveSettings = True
            End If

            ' The recent directory is taken from the chosen file path; C:\Out\texts.ods stores
            ' C:\Out.
            Dim ExportDirectory As String = System.IO.Path.GetDirectoryName(fnSpreadsheetFile.FileName)
            If AddInSettings.ExcelRecentDirectory <> ExportDirectory Then
                AddInSettings.ExcelRecentDirectory = ExportDirectory
                SaveSettings = True
            End If
            If SaveSettings Then
                AddInSettings.SaveToRegistry()
            End If

            ' ExportSingleProject checks each project's own language flags (AnySelected,
            ' Filtered). Those flags are therefore copied here from the global list, matching
            ' languages by IETF tag.
            For Each prj As clsProject In ActiveProjects
                For Each lng As MyCultureInfo In prj.Languages
                    Dim glng As MyCultureInfo = ActiveLanguages.GetByIetfTag(lng.IetfTag)
                    lng.Selected = glng.Selected
                    lng.Filtered = glng.Filtered
                Next
            Next

            Log("OpenDocument export started")

            ' When this count stays zero, no document is built, nothing is saved and Response
            ' remains Cancel.
            Dim LanguageCount As Integer = 0
            For Each lng As MyCultureInfo In ActiveLanguages
                If lng.Selected Then
                    LanguageCount += 1
                End If
            Next

            If LanguageCount > 0 Then
                Dim FileName As String = fnSpreadsheetFile.FileName
                mDoc = New AODL.Document.SpreadsheetDocuments.SpreadsheetDocument
                ' Initialises an empty spreadsheet document before styles and tables are attached
                ' to it.
                mDoc.[New]()

                ' Create styles to use
                HeaderStyle = New AODL.Document.Styles.CellStyle(mDoc, "HeaderCell")
                IdStyle = New AODL.Document.Styles.CellStyle(mDoc, "IdCell")
                TransStyle = New AODL.Document.Styles.CellStyle(mDoc, "TranslationCell")
                CmntStyle = New AODL.Document.Styles.CellStyle(mDoc, "Comment")

                HeaderText = New AODL.Document.Styles.TextStyle(mDoc, "HeaderText")
                IdText = New AODL.Document.Styles.TextStyle(mDoc, "IdText")
                TransText = New AODL.Document.Styles.TextStyle(mDoc, "TransText")
                CmntText = New AODL.Document.Styles.TextStyle(mDoc, "Comment")

                TransStyle_tsUnknown = New AODL.Document.Styles.CellStyle(mDoc, "TranslationCell_tsUnknown")
                TransStyle_tsOriginalText = New AODL.Document.Styles.CellStyle(mDoc, "TranslationCell_tsOriginalText")
                TransStyle_tsEdited = New AODL.Document.Styles.CellStyle(mDoc, "TranslationCell_tsEdited")
                TransStyle_tsGlobalDatabase = New AODL.Document.Styles.CellStyle(mDoc, "TranslationCell_tsGlobalDatabase")
                TransStyle_tsExcelImport = New AODL.Document.Styles.CellStyle(mDoc, "TranslationCell_tsExcelImport")
                TransStyle_tsOnlineTranslation = New AODL.Document.Styles.CellStyle(mDoc, "TranslationCell_tsOnlineTranslation")
                TransStyle_tsImportedLocalization = New AODL.Document.Styles.CellStyle(mDoc, "TranslationCell_tsImportedLocalization")
                TransStyle_tsOutOfDate = New AODL.Document.Styles.CellStyle(mDoc, "TranslationCell_tsOutOfDate")

                ' Add styles to the document
                mDoc.Styles.Add(HeaderStyle)
                mDoc.Styles.Add(IdStyle)
                mDoc.Styles.Add(TransStyle)
                mDoc.Styles.Add(CmntStyle)

                mDoc.Styles.Add(HeaderText)
                mDoc.Styles.Add(IdText)
                mDoc.Styles.Add(TransText)
                mDoc.Styles.Add(CmntText)

                mDoc.Styles.Add(TransStyle_tsUnknown)
                mDoc.Styles.Add(TransStyle_tsOriginalText)
                mDoc.Styles.Add(TransStyle_tsEdited)
                mDoc.Styles.Add(TransStyle_tsGlobalDatabase)
                mDoc.Styles.Add(TransStyle_tsExcelImport)
                mDoc.Styles.Add(TransStyle_tsOnlineTranslation)
                mDoc.Styles.Add(TransStyle_tsImportedLocalization)
                mDoc.Styles.Add(TransStyle_tsOutOfDate)

                ' Header cells get a background colour, left and right borders and padding.
                ' Translation and comment cells reuse the same border and padding values, so
                ' columns line up.
                With HeaderStyle.CellProperties
                    .BackgroundColor = "#c0c0c0"
                    .BorderLeft = "0.002cm solid #000000"
                    .BorderRight = "0.002cm solid #000000"
                    .Padding = "0.075cm"
                End With
                IdStyle.CellProperties.Padding = "0.075cm"
                With TransStyle.CellProperties
                    .BorderLeft = "0.002cm solid #000000"
                    .BorderRight = "0.002cm solid #000000"
                    .Padding = "0.075cm"
                End With
                With CmntStyle.CellProperties
                    .BackgroundColor = "#FFFFE1"
                    .BorderLeft = "0.002cm solid #000000"
                    .BorderRight = "0.002cm solid #000000"
                    .Padding = "0.075cm"
                End With

                ' Also some simple TextStyle
                HeaderText.TextProperties.FontSize = "18pt"

                With IdText.TextProperties
                    .FontSize = "10pt"
                    .Italic = "italic"
                End With
                TransText.TextProperties.FontSize = "10pt"
                With CmntText.TextProperties
                    .FontSize = "10pt"
                    .Italic = "italic"
                End With

                ' The status styles match TransStyle in borders and padding and differ only in
                ' background value. Several statuses share the same background value.
                With TransStyle_tsUnknown.CellProperties
                    .BackgroundColor = "#FFFFFF"
                    .BorderLeft = "0.002cm solid #000000"
                    .BorderRight = "0.002cm solid #000000"
                    .Padding = "0.075cm"
                End With
                With TransStyle_tsOriginalText.CellProperties
                    .BackgroundColor = "#AAD8E6"
                    .BorderLeft = "0.002cm solid #000000"
                    .BorderRight = "0.002cm solid #000000"
                    .Padding = "0.075cm"
                End With
                With TransStyle_tsEdited.CellProperties
                    .BackgroundColor = "#FFFFFF"
                    .BorderLeft = "0.002cm solid #000000"
                    .BorderRight = "0.002cm solid #000000"
                    .Padding = "0.075cm"
                End With
                With TransStyle_tsGlobalDatabase.CellProperties
                    .BackgroundColor = "#F0E68C"
                    .BorderLeft = "0.002cm solid #000000"
                    .BorderRight = "0.002cm solid #000000"
                    .Padding = "0.075cm"
                End With
                With TransStyle_tsExcelImport.CellProperties
                    .BackgroundColor = "#98FB98"
                    .BorderLeft = "0.002cm solid #000000"
                    .BorderRight = "0.002cm solid #000000"
                    .Padding = "0.075cm"
                End With
                With TransStyle_tsOnlineTranslation.CellProperties
                    .BackgroundColor = "#F08080"
                    .BorderLeft = "0.002cm solid #000000"
                    .BorderRight = "0.002cm solid #000000"
                    .Padding = "0.075cm"
                End With
                With TransStyle_tsImportedLocalization.CellProperties
                    .BackgroundColor = "#FFFFFF"
                    .BorderLeft = "0.002cm solid #000000"
                    .BorderRight = "0.002cm solid #000000"
                    .Padding = "0.075cm"
                End With
                With TransStyle_tsOutOfDate.CellProperties
                    .BackgroundColor = "#FFFFFF"
                    .BorderLeft = "0.002cm solid #000000"
                    .BorderRight = "0.002cm solid #000000"
                    .Padding = "0.075cm"
                End With

                ' The whole export goes into one table named "Texts", which is added to the
                ' document only after it is filled.
                mTable = New AODL.Document.Content.Tables.Table(mDoc, "Texts", "MultiLangTable")

                ' Column 0 is kept for the string IDs of the data rows, so headers start at column
                ' 1. In an all-projects export, column 1 holds the project name and languages
                ' start at column 2.
                Dim Col As Integer = 1

                If rbAllProjects.Checked Then
                    TextInCell("Project", 0, Col, HeaderStyle, HeaderText)
                    mTable.ColumnCollection(Col).ColumnStyle.ColumnProperties.Width = "6cm"
                    Col += 1
                End If

                Dim ProjectLanguageId As Integer
                Dim VisibleName As String
                ' Example: all projects with two selected languages gives Project = 1, first
                ' language = 2, second language = 3 and Comment = 4. Each column number is stored
                ' in ExcelColumn so that ExportSingleProject writes each language under its own
                ' header.
                For Each ml As MyCultureInfo In ActiveLanguages
                    If ml.Selected Then
                        ProjectLanguageId = ml.ProjLanguageId
                        VisibleName = ml.VisibleName
                        TextInCell(VisibleName, 0, Col, HeaderStyle, HeaderText)
                        ' Row 1 under each language header carries that language's project
                        ' language id.
                        TextInCell(CStr(ProjectLanguageId), 1, Col, TransStyle, TransText)
                        mTable.ColumnCollection(Col).ColumnStyle.ColumnProperties.Width = "6cm"
                        ml.ExcelColumn = Col
                        Col += 1
                    End If
                Next
                ' The comment column always follows the last selected language column.
                Dim CommentCol As Integer = Col
                TextInCell(ml_string(1103, "Comment"), 0, Col, HeaderStyle, HeaderText)
                TextInCell("", 1, Col, CmntStyle, CmntText)
                mTable.ColumnCollection(Col).ColumnStyle.ColumnProperties.Width = "12cm"
                ' Line is passed ByRef, so each project's rows continue directly below the
                ' previous project's rows.
                Dim Line As Integer = 2

                ' An all-projects export appends every active project in order. A single-project
                ' export uses mMLProject, the entry chosen in lbProjects.
                If rbAllProjects.Checked Then
                    For Each prj As clsProject In ActiveProjects
                        ExportSingleProject(prj, True, cbResourceFallback.Checked, cbOnlyForStatus.Checked, cbBackgroundColours.Checked, cbEscapeSequences.Checked, CommentCol, Line)
                    Next
                Else
                    ExportSingleProject(mMLProject, False, cbResourceFallback.Checked, cbOnlyForStatus.Checked, cbBackgroundColours.Checked, cbEscapeSequences.Checked, CommentCol, Line)
                End If
                ' The table is attached only after all rows exist, then the file is written.
                ' Response becomes OK only if SaveTo returned without throwing.
                mDoc.TableCollection.Add(mTable)
                mDoc.SaveTo(FileName)
                Response = DialogResult.OK
            End If
        Catch ex As Exception
            ' Any failure during the export is shown in the error dialog, and Response keeps its
            ' earlier value.
            Dim frm As New frmError
            frm.ShowError(ex, "Unhandled error performing Excel Export")
        Finally
            ' The table is disposed whether or not the export succeeded; a new one is created on
            ' the next export.
            If mTable IsNot Nothing Then
                mTable.Dispose()
            End If
            btCancel.Enabled = True
            btHelp.Enabled = True
            btExport.Enabled = True
            cbResourceFallback.Enabled = True
            cbOnlyForStatus.Enabled = True
            cbBackgroundColours.Enabled = True
            cbEscapeSequences.Enabled = True
            fnSpreadsheetFile.Enabled = True
            dgvLanguages.Enabled = True
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Writes one row per string ID of the project, starting at Line, and leaves Line on the first
    ''' free row for the next project. Cells exist only for languages where a text (or a fallback
    ''' text) is found.
    ''' </summary>
    Private Sub ExportSingleProject(ByVal MLProject As clsProject, ByVal IncludeProjectName As Boolean, ByVal UseResourceFallback As Boolean, ByVal OnlySelectedStatus As Boolean, ByVal UseBackgroundColour As Boolean, ByVal UseEscapeSequences As Boolean, ByVal CommentColumn As Integer, ByRef Line As Integer)
        Dim ProjectName As String
        Dim OriginalIetfTag As String
        Dim UsedIDs As List(Of Integer)
        Dim CurrentIDs As List(Of Integer)

        ' A project whose languages are all unselected adds no rows and leaves Line unchanged.
        If Not MLProject.Languages.AnySelected Then
            Exit Sub
        End If

        ProjectName = MLProject.ProjectName
        OriginalIetfTag = MLProject.OriginalIetfTag
        UsedIDs = ListOfUsedIDs(MLProject)

        ' With the status filter on, only the IDs that ListOfUntranslatedIds returns are exported,
        ' checked against languages that are both selected and filtered. Otherwise every used ID
        ' is exported.
        If OnlySelectedStatus Then
            Dim SelectedLanguages As New List(Of String)
            For Each lng As MyCultureInfo In MLProject.Languages
                If lng.Selected AndAlso lng.Filtered Then
                    SelectedLanguages.Add(lng.IetfTag)
                End If
            Next
            CurrentIDs = ListOfUntranslatedIds(MLProject.TranslationStore, UsedIDs, SelectedLanguages)
        Else
            CurrentIDs = UsedIDs
        End If

        ' The progress bar spans this project's ID count and is advanced once per exported row.
        With spProgress
            .Text = ProjectName
            .Value = 0
            .Maximum = CurrentIDs.Count
            .Minimum = 0
        End With

        For Each ID As Integer In CurrentIDs
            ' Column 0 carries the ID. In an all-projects export, column 1 carries the project
            ' name.
            TextInCell(CStr(ID), Line, 0, IdStyle, IdText)
            If IncludeProjectName Then
                TextInCell(ProjectName, Line, 1, TransStyle, TransText)
            End If
            ' Loops over the global language list rather than the project's own languages, so
            ' every text lands in the column fixed by the header row.
            For Each lng As MyCultureInfo In ActiveLanguages
                If lng.Selected Then
                    Dim Col As Integer = lng.ExcelColumn
                    Dim Trans As ITranslation
                    Trans = MLProject.TranslationStore.TranslationForIDAndLang(ID, lng.IetfTag)
                    ' Recorded before any fallback so that only a text stored for this very
                    ' language gets a status colour. Fallback texts keep the plain TransStyle.
                    Dim TranslationExisted As Boolean = (Trans IsNot Nothing)
                    ' With fallback on, the order is: this language's tag, then the tag from
                    ' FallbackIetfTagInProject when it is non-empty, then the project's original
                    ' language. The first text found is used.
                    If Trans Is Nothing AndAlso UseResourceFallback Then
                        Dim IetfTag As String = lng.FallbackIetfTagInProject(MLProject)
                        If IetfTag.Length > 0 Then
                            Trans = MLProject.TranslationStore.TranslationForIDAndLang(ID, IetfTag)
                        End If
                    End If
                    If Trans Is Nothing AndAlso UseResourceFallback Then
                        Trans = MLProject.TranslationStore.TranslationForIDAndLang(ID, OriginalIetfTag)
                    End If
                    If Trans IsNot Nothing Then
                        Dim TranslatedText As String = Trans.Text
                        ' Non-printable characters are converted in the mode used for spreadsheet
                        ' export before the text is written.
                        If UseEscapeSequences Then
                            TranslatedText = Escape(TranslatedText, enumProgrammingLanguage.clExcelExport, False)
                        End If

                        Dim CellStyle As AODL.Document.Styles.CellStyle = TransStyle
                        If UseBackgroundColour Then
                            If TranslationExisted Then
                                CellStyle = GetCellStyleForStatus(Trans.Status)
                            End If
                        End If
                        TextInCell(TranslatedText, Line, Col, CellStyle, TransText)
                    End If
                End If
            Next
            ' The comment cell is written only when the store returns a string ID record for this
            ' ID.
            Dim stid As IStringID
            stid = MLProject.TranslationStore.GetStringID(ID)
            If stid IsNot Nothing Then
                TextInCell(stid.Comment, Line, CommentColumn, CmntStyle, CmntText)
            End If
            ' Progress and Line advance for every ID, even when no language cell was written, so
            ' each ID keeps its own row.
            spProgress.Value += 1
            Line += 1
        Next
    End Sub

    Private Sub btExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btExport.Click
        DoExport()
    End Sub

    ''' <summary>
    ''' Opens the help file at the keyword the help provider holds for this form; failures go to the
    ''' error dialog.
    ''' </summary>
    Private Sub btHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btHelp.Click
        Try
            Help.ShowHelp(Me, AddInSettings.HelpFileName, HelpProvider1.GetHelpKeyword(Me))
        Catch ex As Exception
            Dim frm As New frmError
            frm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub frmOpenDocumentExport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The help namespace is also set in the constructor; here it is set again when the form
        ' loads.
        HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
    End Sub

    ''' <summary>
    ''' Fills every caption and tooltip through ml_string, which takes a text number and a default
    ''' text. The constructor calls it, and it runs again on each LanguageChanged event so an open
    ''' dialog follows a UI language switch.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        '**************************************************************
        ' Zweck    : Steuerelemente sprachabhängig ausfüllen
        '
        ' Eingabe  :
        ' Ausgabe  :
        ' Datum    : 25.09.2009
        '
        ' Änderungen:
        '**************************************************************
        Text = ml_string(966, "OpenDocument Export")
        btCancel.Text = ml_string(43, "Cancel")
        btExport.Text = ml_string(108, "Export")
        btHelp.Text = ml_string(44, "Help")
        btLangAll.Text = ml_string(123, "All")
        tt.SetToolTip(btLangAll, ml_string(1666, "Select all languages"))
        btLangInvert.Text = ml_string(125, "Invert")
        tt.SetToolTip(btLangInvert, ml_string(1664, "Toggle language selection"))
        btLangNone.Text = ml_string(124, "None")
        tt.SetToolTip(btLangNone, ml_string(1665, "Deselect all languages"))
        cbBackgroundColours.Text = ml_string(1256, "Indicate translation status with background colour")
        cbEscapeSequences.Text = ml_string(1717, "Use escape sequences")
        tt.SetToolTip(cbEscapeSequences, ml_string(1718, "Convert non printable characters to "))
        cbOnlyForStatus.Text = ml_string(1506, "Only translations with the status shown below:")
        tt.SetToolTip(cbOnlyForStatus, ml_string(1507, "The exported texts can be filtered on a"))
        tt.SetToolTip(cbProjectDirectory, ml_string(3843, "Use project directory or recent directory."))
        cbResourceFallback.Text = ml_string(1016, "Use resource fallback")
        colIetfTag.HeaderText = ml_string(1236, "IETF Tag")
        colVisibleName.HeaderText = ml_string(396, "Language")
        fnSpreadsheetFile.DialogTitle = ml_string(972, "OpenDocument Spreadsheet Export")
        fnSpreadsheetFile.Filter = ml_string(971, "OpenDocument spreadsheet files (*.ods)|*.ods|All files (*.*)|*.*")
        gbProjects.Text = ml_string(1606, "Projects")
        lblOpenSource.Text = ml_string(970, "This function uses the AODL Library from the ODF Toolkit under the GNU Lesser General Public License")
        lblSelectLanguages.Text = ml_string(115, "Select Languages")
        lblSpreadsheetFile.Text = ml_string(969, "Spreadsheet File")
        lblSubtitle.Text = ml_string(968, "in the OpenOffice Spreadsheet format (.ods)")
        lblTitle.Text = ml_string(966, "OpenDocument Export")
        rbAllProjects.Text = ml_string(1515, "All projects")
        rbSingleProject.Text = ml_string(1608, "Single project")
    End Sub

    ''' <summary>
    ''' The language change subscription made here is removed in the Disposed handler, so the event
    ''' does not keep calling into a disposed form.
    ''' </summary>
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ml_UpdateControls()
        HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf Me.ml_UpdateControls
    End Sub

    Private Sub frmOpenDocumentExport_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Without this removal, the runtime's event would still hold a reference to the form after
        ' it is disposed.
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf Me.ml_UpdateControls
    End Sub

    ''' <summary>
    ''' Re-evaluates the export button whenever a grid cell value (such as a language checkbox)
    ''' changes.
    ''' </summary>
    Private Sub dgvLanguages_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvLanguages.CellValueChanged
        Try
            CheckSelectedLanguages()
        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    Private Sub dgvLanguages_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvLanguages.DataError
        ' Handling DataError stops the grid from showing its default error dialog; the error is
        ' only logged.
        Log("dgvLanguages_DataError")
    End Sub

    Private Sub CheckSelectedLanguages()
        ' Export stays enabled only while at least one active language is selected.
        btExport.Enabled = ActiveLanguages.AnySelected
    End Sub

    Private Sub cbOnlyForStatus_CheckedChanged(sender As Object, e As EventArgs) Handles cbOnlyForStatus.CheckedChanged
        Try
            StatusSelection.Enabled = cbOnlyForStatus.Checked
            Filter.Visible = cbOnlyForStatus.Checked
        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Switching to single project re-enables the project list and points the file name at the
    ''' recent directory, named after the current project.
    ''' </summary>
    Private Sub rbSingleProject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbSingleProject.Click
        Try
            lbProjects.Enabled = True
            fnSpreadsheetFile.FileName = AddInSettings.ExcelRecentDirectory & "\" & mMLProject.ProjectName & ".ods"
        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Switching to all projects disables the project list and names the file after the solution,
    ''' in the recent directory.
    ''' </summary>
    Private Sub rbAllProjects_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbAllProjects.Click
        Try
            lbProjects.Enabled = False
            fnSpreadsheetFile.FileName = AddInSettings.ExcelRecentDirectory & "\" & System.IO.Path.GetFileNameWithoutExtension(oDte.Solution.FileName) & ".ods"
        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    Private Sub btLangAll_Click(sender As Object, e As EventArgs) Handles btLangAll.Click
        SelectDeselectAllLanguages(True)
    End Sub

    Private Sub btLangNone_Click(sender As Object, e As EventArgs) Handles btLangNone.Click
        SelectDeselectAllLanguages(False)
    End Sub

    ''' <summary>
    ''' Flips every language's selection, redraws the grid so the checkboxes show the new values,
    ''' then updates the export button.
    ''' </summary>
    Private Sub btLangInvert_Click(sender As Object, e As EventArgs) Handles btLangInvert.Click
        Try
            For Each lng As MyCultureInfo In ActiveLanguages
                lng.Selected = Not lng.Selected
            Next
            dgvLanguages.Refresh()
            CheckSelectedLanguages()
        Catch ex As Exception
            Dim frm As New frmError
            frm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Sets every language to Value, redraws the grid and updates the export button; shared by the
    ''' All and None buttons.
    ''' </summary>
    Private Sub SelectDeselectAllLanguages(Value As Boolean)
        Try
            For Each lng As MyCultureInfo In ActiveLanguages
                lng.Selected = Value
            Next
            dgvLanguages.Refresh()
            CheckSelectedLanguages()
        Catch ex As Exception
            Dim frm As New frmError
            frm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' The newly selected list entry becomes the project for a single-project export, and the file
    ''' name follows its name.
    ''' </summary>
    Private Sub lbProjects_SelectedValueChanged(sender As Object, e As EventArgs) Handles lbProjects.SelectedValueChanged
        Try
            mMLProject = DirectCast(lbProjects.SelectedItem, clsProject)
            fnSpreadsheetFile.FileName = AddInSettings.ExcelRecentDirectory & "\" & mMLProject.ProjectName & ".ods"
        Catch ex As Exception
            Dim frm As New frmError
            frm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Maps a translation status to its cell style; any status not listed keeps the plain
    ''' TransStyle. It uses the styles DoExport creates, so it is only meaningful during an export.
    ''' </summary>
    Private Function GetCellStyleForStatus(Status As ITranslation.enumTranslationStatus) As AODL.Document.Styles.CellStyle
        Dim TransStyle_ = TransStyle

        Select Case Status
            Case ITranslation.enumTranslationStatus.tsUnknown
                TransStyle_ = TransStyle_tsUnknown
            Case ITranslation.enumTranslationStatus.tsOriginalText
                TransStyle_ = TransStyle_tsOriginalText
            Case ITranslation.enumTranslationStatus.tsEdited
                TransStyle_ = TransStyle_tsEdited
            Case ITranslation.enumTranslationStatus.tsGlobalDatabase
                TransStyle_ = TransStyle_tsGlobalDatabase
            Case ITranslation.enumTranslationStatus.tsExcelImport
                TransStyle_ = TransStyle_tsExcelImport
            Case ITranslation.enumTranslationStatus.tsOnlineTranslation
                TransStyle_ = TransStyle_tsOnlineTranslation
            Case ITranslation.enumTranslationStatus.tsImportedLocalization
                TransStyle_ = TransStyle_tsImportedLocalization
            Case ITranslation.enumTranslationStatus.tsOutOfDate
                TransStyle_ = TransStyle_tsOutOfDate
        End Select

        Return TransStyle_
    End Function

    ''' <summary>
    ''' Recomputes the default file name from the checkbox, following the same four cases
    ''' ShowOpenDocumentExport derives from ExcelDirectoryMode. The project directory is used when
    ''' ticked and the recent directory otherwise, with the project name for a single-project export
    ''' and the solution name for all projects.
    ''' </summary>
    Private Sub cbProjectDirectory_CheckedChanged(sender As Object, e As EventArgs) Handles cbProjectDirectory.CheckedChanged
        Try
            If InternalChange = False Then
                Dim DefaultFileName As String
                If rbSingleProject.Checked Then
                    If cbProjectDirectory.Checked Then
                        DefaultFileName = mMLProject.DataDirectory & "\" & mMLProject.ProjectName & ".ods"
                    Else
                        DefaultFileName = AddInSettings.ExcelRecentDirectory & "\" & mMLProject.ProjectName & ".ods"
                    End If
                Else
                    If cbProjectDirectory.Checked Then
                        DefaultFileName = System.IO.Path.GetDirectoryName(oDte.Solution.FileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(oDte.Solution.FileName) & ".ods"
                    Else
                        DefaultFileName = AddInSettings.ExcelRecentDirectory & "\" & System.IO.Path.GetFileNameWithoutExtension(oDte.Solution.FileName) & ".ods"
                    End If
                End If
                fnSpreadsheetFile.FileName = DefaultFileName
            End If
        Catch ex As Exception
            Dim frm As New frmError
            frm.ShowError(ex, "Unhandled error")
        End Try
    End Sub
End Class
