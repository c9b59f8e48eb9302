Imports System.IO

''' <summary>
''' The export twin of frmExcelCommonImport: writes the texts of the project (or, with the
''' multiple-project format, of all active projects) into an Excel workbook in one of the
''' formats the import reads back. Each format writes its sheet into a new or an existing
''' workbook; the structured format starts from the Excel template.
''' </summary>
Friend Class frmExcelCommonExport

    ''' <summary>
    ''' The project passed to ShowExcelExport. Its languages, name and data directory feed the
    ''' single-project formats, and its original language is set unfiltered before each export.
    ''' </summary>
    Private mMLProject As clsProject
    ' flag if the current project has a valid license
    Private mIsLicensed As Boolean
    ''' <summary>
    ''' These are the languages shown in clbLanguages, in the same order, so item i of the checked
    ''' list box is mLanguages(i). The list is rebuilt on every format change.
    ''' </summary>
    Private mLanguages As List(Of MyCultureInfo)
    ''' <summary>
    ''' The order of this list matches the order of cboFormat's items, so SelectedIndex picks the
    ''' format directly. Index 1 is the multiple-project format, which is added second.
    ''' </summary>
    Private ExcelFormats As List(Of ifSpreadsheet)
    ''' <summary>
    ''' This field is set only while ExportToWorksheet runs, so the running format's ProgressText,
    ''' ProgressInit and ProgressValue events reach the handlers below. Setting it back to Nothing
    ''' detaches them.
    ''' </summary>
    Private WithEvents ExcelFormat As ifSpreadsheet

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ' This sets the texts in the current UI language. The handler added next repeats this on
        ' every language change, and the Disposed handler removes it.
        ml_UpdateControls()
        Me.HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Public Function ShowExcelExport(ByVal MLProject As clsProject, ByVal IsLicensed As Boolean) As DialogResult
        Try
            mMLProject = MLProject
            mIsLicensed = IsLicensed

            ' The formats must exist, and mMLProject must be set, before SelectedIndex is assigned
            ' below. That assignment raises cboFormat_SelectedIndexChanged, which reads both to
            ' fill the languages and the file name.
            ExcelFormats = New List(Of ifSpreadsheet)
            ExcelFormats.Add(New clsOpenXmlSimpleFormat())
            ExcelFormats.Add(New clsOpenXmlMultipleProjectSimple())
            ExcelFormats.Add(New clsOpenXmlStandardFormat())
            ExcelFormats.Add(New clsOpenXmlStructuredFormat())
            cboFormat.Items.Clear()
            For Each Format As ifSpreadsheet In ExcelFormats
                cboFormat.Items.Add(Format.Name)
            Next
            ' With several active projects the multiple-project format is the default.
            If ActiveProjects.Count > 1 Then
                cboFormat.SelectedIndex = 1
            Else
                cboFormat.SelectedIndex = 0
            End If

            cbResourceFallback.Checked = AddInSettings.ExportWithResourceFallback
            cbBackgroundColours.Checked = AddInSettings.TranslationStatusColours
            cbEscapeSequences.Checked = MLProject.ReallyShowEscapeSequences
            cbOnlyForStatus.Checked = AddInSettings.ExcelExportByStatus
            StatusSelection.LoadSettings()
            StatusSelection.Enabled = cbOnlyForStatus.Checked

            ' The result is preset to Cancel, so closing the dialog in any other way returns
            ' Cancel. Only a finished export sets OK. If ShowDialog throws, the error is shown and
            ' this preset value is still returned below.
            Me.DialogResult = DialogResult.Cancel
            Me.ShowDialog(controlToolWindow)
        Catch ex As Exception
            Using frmError As New frmError()
                frmError.ShowError(ex, "Unhandled error in Excel Export dialog")
            End Using
        End Try
        Return Me.DialogResult
    End Function

    Private ReadOnly Property SelectedFormat() As ifSpreadsheet
        Get
            ' SelectedIndex is -1 while nothing is chosen, so callers must handle Nothing.
            If cboFormat.SelectedIndex < 0 Then Return Nothing
            Return ExcelFormats(cboFormat.SelectedIndex)
        End Get
    End Property

    ''' <summary>
    ''' The languages offered follow the format: all active languages for the multiple-project
    ''' format, the project's languages otherwise. The file name follows the solution or the
    ''' project, and the extension the format (the template format is saved with macros).
    ''' </summary>
    Private Sub cboFormat_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFormat.SelectedIndexChanged
        Dim Format As ifSpreadsheet = SelectedFormat
        If Format Is Nothing Then Exit Sub

        Dim Languages As IEnumerable(Of MyCultureInfo)
        Dim BaseName As String
        If Format.MultipleProject Then
            Languages = ActiveLanguages
            BaseName = Path.GetFileNameWithoutExtension(oDte.Solution.FileName)
        Else
            Languages = mMLProject.Languages
            BaseName = mMLProject.ProjectName
        End If
        ' The languages are copied into a list so that the check-box index can be mapped back to a
        ' language at export time. Every language starts checked.
        mLanguages = New List(Of MyCultureInfo)(Languages)
        clbLanguages.Items.Clear()
        For Each mci As MyCultureInfo In mLanguages
            clbLanguages.Items.Add(mci.ToString(), True)
        Next

        Dim Extension As String = If(TypeOf Format Is clsOpenXmlStructuredFormat, ".xlsm", ".xlsx")
        Dim Directory As String
        ' The file name is rebuilt from the directory mode on every format change, so a name typed
        ' earlier is replaced.
        If GeneralSettings.ExcelDirectoryMode = clsAddInSettings.ExportPathMode.UseProjectDirectory Then
            Directory = If(Format.MultipleProject, Path.GetDirectoryName(oDte.Solution.FileName), mMLProject.DataDirectory)
        Else
            Directory = AddInSettings.ExcelRecentDirectory
        End If
        ' For example, directory C:\Data, project MyApp and the structured format give
        ' C:\Data\MyApp.xlsm. An empty directory yields \MyApp.xlsm.
        fnSpreadsheetFile.FileName = Directory & "\" & BaseName & Extension
        ' Only the structured format tells selected from other texts.
        cbExportNonSelected.Enabled = TypeOf Format Is clsOpenXmlStructuredFormat
    End Sub

    Private Sub cbOnlyForStatus_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbOnlyForStatus.CheckedChanged
        StatusSelection.Enabled = cbOnlyForStatus.Checked
    End Sub

    Private Sub SetAllLanguages(ByVal Value As Boolean)
        For i As Integer = 0 To clbLanguages.Items.Count - 1
            clbLanguages.SetItemChecked(i, Value)
        Next
    End Sub

    Private Sub btLangAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btLangAll.Click
        SetAllLanguages(True)
    End Sub

    Private Sub btLangNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btLangNone.Click
        SetAllLanguages(False)
    End Sub

    Private Sub btExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btExport.Click
        Dim Format As ifSpreadsheet = SelectedFormat
        Dim FileName As String = fnSpreadsheetFile.FileName
        If Format Is Nothing Then Exit Sub
        ' The checks run in this order: format, file name, at least one language, then
        ' confirmation to write into an existing file. Any failure leaves the dialog open.
        If String.IsNullOrEmpty(FileName) Then
            clsMessage.ShowMessage(ml_string(9261, "Please enter the name of the Excel file."), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If
        If clbLanguages.CheckedIndices.Count = 0 Then
            clsMessage.ShowMessage(ml_string(570, "No language selected"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If
        If File.Exists(FileName) Then
            ' Button2 makes No the default, so pressing Enter does not write into an existing
            ' workbook.
            If clsMessage.ShowMessage(String.Format(ml_string(9262, "{0} exists already. Do you want to write into it?"), FileName), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
                Exit Sub
            End If
        End If

        Try
            Me.Cursor = Cursors.WaitCursor
            ' The export runs synchronously on the UI thread. Disabling the button prevents a
            ' second start, and Finally re-enables it.
            btExport.Enabled = False

            ' The exports write the languages marked Selected; as in the OpenDocument export, the
            ' original language is exported unfiltered.
            For i As Integer = 0 To mLanguages.Count - 1
                ' This relies on mLanguages and the list box items sharing one order. A language's
                ' Selected flag is what tells the format to export it.
                mLanguages(i).Selected = clbLanguages.GetItemChecked(i)
            Next
            mMLProject.OriginalLanguage.Filtered = False

            ' The settings are saved before the export starts, so the user's choices persist even
            ' if the export fails.
            AddInSettings.ExportWithResourceFallback = cbResourceFallback.Checked
            AddInSettings.ExcelExportByStatus = cbOnlyForStatus.Checked
            If cbOnlyForStatus.Checked Then
                StatusSelection.StoreSettings()
            End If
            ' A bare file name has no directory part. In that case nothing is created and the
            ' recent directory is left unchanged.
            Dim Directory As String = Path.GetDirectoryName(FileName)
            If Not String.IsNullOrEmpty(Directory) Then
                IO.Directory.CreateDirectory(Directory)
                AddInSettings.ExcelRecentDirectory = Directory
            End If
            AddInSettings.SaveToRegistry()

            ExcelFormat = Format
            ' Every option is read from the check boxes at this moment. cbExportNonSelected is
            ' passed even when it is disabled, in which case it is unchecked in effect for the
            ' non-structured formats.
            Format.ExportToWorksheet(mMLProject, FileName, SheetName(Format), cbResourceFallback.Checked, cbOnlyForStatus.Checked, _
                                     cbBackgroundColours.Checked, cbEscapeSequences.Checked, cbExportNonSelected.Checked)
            ExcelFormat = Nothing

            Log("Excel export to {0} finished", FileName)
            lblProgress.Text = ml_string(9263, "Export complete")
            Me.DialogResult = DialogResult.OK
            ' Close follows DialogResult = OK, so ShowExcelExport returns OK only after a
            ' completed export.
            Me.Close()
        Catch ex As IOException
            ' I/O failures, such as a workbook locked by another program, appear as a plain
            ' message so the user can retry. Any other exception goes to the error form.
            clsMessage.ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        Catch ex As Exception
            Dim ErrFrm As New frmError
            ErrFrm.ShowError(ex, "Unhandled error in Excel Export dialog")
        Finally
            ' The field is cleared again here so the progress handlers are detached even when the
            ' export throws.
            ExcelFormat = Nothing
            btExport.Enabled = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' The sheet is named after the project, or after the solution for the multiple-project format.
    ''' </summary>
    Private Function SheetName(ByVal Format As ifSpreadsheet) As String
        If Format.MultipleProject Then
            Return Path.GetFileNameWithoutExtension(oDte.Solution.FileName)
        End If
        Return mMLProject.ProjectName
    End Function

    Private Sub ExcelFormat_ProgressText(ByVal Text As String) Handles ExcelFormat.ProgressText
        lblProgress.Text = Text
        ' Refresh forces the label to repaint. Because the export blocks the message loop, the
        ' label would not redraw otherwise.
        lblProgress.Refresh()
    End Sub

    Private Sub ExcelFormat_ProgressInit(ByVal Value As Integer, ByVal Max As Integer) Handles ExcelFormat.ProgressInit
        pbProgress.Minimum = 0
        ' The Maximum is at least 1, and the value is clamped into the range 0 to Maximum, because
        ' ProgressBar rejects values outside its range. For example, Max 0 gives Maximum 1, and
        ' Value 7 with Max 5 gives 5.
        pbProgress.Maximum = Math.Max(Max, 1)
        pbProgress.Value = Math.Max(0, Math.Min(Value, pbProgress.Maximum))
    End Sub

    Private Sub ExcelFormat_ProgressValue(ByVal Value As Integer) Handles ExcelFormat.ProgressValue
        ' This uses the same clamp against the current Maximum, so a value past the announced
        ' maximum stops at full rather than throwing.
        pbProgress.Value = Math.Max(0, Math.Min(Value, pbProgress.Maximum))
    End Sub

    Private Sub btHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btHelp.Click
        Try
            Help.ShowHelp(Me, AddInSettings.HelpFileName, Me.HelpProvider1.GetHelpKeyword(Me))
        Catch ex As Exception
            Dim ErrFrm As New frmError
            ErrFrm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        ' Each text is looked up by its ID. The second argument is the text used when no
        ' translation for that ID exists.
        Me.Text = ml_string(329, "Excel Export")
        lblTitle.Text = ml_string(329, "Excel Export")
        lblFormat.Text = ml_string(9264, "Format:")
        lblSpreadsheetFile.Text = ml_string(9265, "File:")
        lblLanguages.Text = ml_string(9101, "Languages")
        btLangAll.Text = ml_string(123, "All")
        btLangNone.Text = ml_string(124, "None")
        cbResourceFallback.Text = ml_string(9266, "Use the resource fallback for missing texts")
        cbBackgroundColours.Text = ml_string(9267, "Colour the texts by status")
        cbEscapeSequences.Text = ml_string(9268, "Show escape sequences")
        cbExportNonSelected.Text = ml_string(9269, "Also texts that are not selected")
        cbOnlyForStatus.Text = ml_string(1506, "Only translations with the status shown below:")
        fnSpreadsheetFile.DialogTitle = ml_string(329, "Excel Export")
        fnSpreadsheetFile.Filter = ml_string(3889, "Excel Files (*.xlsx;*.xlsm)|*.xlsx;*.xlsm|All Files (*.*)|*.*")
        btExport.Text = ml_string(330, "Start Export")
        btCancel.Text = ml_string(63, "Close")
        btHelp.Text = ml_string(44, "Help")
    End Sub

    Private Sub frmExcelCommonExport_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' This removes the handler added in New so the shared LanguageChanged event no longer
        ' calls into a disposed form.
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
