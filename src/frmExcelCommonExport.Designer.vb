<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExcelCommonExport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblFormat As System.Windows.Forms.Label
    Friend WithEvents cboFormat As System.Windows.Forms.ComboBox
    Friend WithEvents lblSpreadsheetFile As System.Windows.Forms.Label
    Friend WithEvents fnSpreadsheetFile As MultiLang.ctlFileName
    Friend WithEvents lblLanguages As System.Windows.Forms.Label
    Friend WithEvents clbLanguages As System.Windows.Forms.CheckedListBox
    Friend WithEvents btLangAll As System.Windows.Forms.Button
    Friend WithEvents btLangNone As System.Windows.Forms.Button
    Friend WithEvents cbResourceFallback As System.Windows.Forms.CheckBox
    Friend WithEvents cbBackgroundColours As System.Windows.Forms.CheckBox
    Friend WithEvents cbEscapeSequences As System.Windows.Forms.CheckBox
    Friend WithEvents cbExportNonSelected As System.Windows.Forms.CheckBox
    Friend WithEvents cbOnlyForStatus As System.Windows.Forms.CheckBox
    Friend WithEvents StatusSelection As MultiLang.ctlStatusSelection
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents pbProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents btHelp As System.Windows.Forms.Button
    Friend WithEvents btExport As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblFormat = New System.Windows.Forms.Label()
        Me.cboFormat = New System.Windows.Forms.ComboBox()
        Me.lblSpreadsheetFile = New System.Windows.Forms.Label()
        Me.fnSpreadsheetFile = New MultiLang.ctlFileName()
        Me.lblLanguages = New System.Windows.Forms.Label()
        Me.clbLanguages = New System.Windows.Forms.CheckedListBox()
        Me.btLangAll = New System.Windows.Forms.Button()
        Me.btLangNone = New System.Windows.Forms.Button()
        Me.cbResourceFallback = New System.Windows.Forms.CheckBox()
        Me.cbBackgroundColours = New System.Windows.Forms.CheckBox()
        Me.cbEscapeSequences = New System.Windows.Forms.CheckBox()
        Me.cbExportNonSelected = New System.Windows.Forms.CheckBox()
        Me.cbOnlyForStatus = New System.Windows.Forms.CheckBox()
        Me.StatusSelection = New MultiLang.ctlStatusSelection()
        Me.lblProgress = New System.Windows.Forms.Label()
        Me.pbProgress = New System.Windows.Forms.ProgressBar()
        Me.btHelp = New System.Windows.Forms.Button()
        Me.btExport = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.Location = New System.Drawing.Point(12, 12)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(560, 24)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Excel Export"
        '
        'lblFormat
        '
        Me.lblFormat.Location = New System.Drawing.Point(12, 46)
        Me.lblFormat.Name = "lblFormat"
        Me.lblFormat.Size = New System.Drawing.Size(120, 18)
        Me.lblFormat.TabIndex = 1
        Me.lblFormat.Text = "Format:"
        '
        'cboFormat
        '
        Me.cboFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFormat.Location = New System.Drawing.Point(136, 43)
        Me.cboFormat.Name = "cboFormat"
        Me.cboFormat.Size = New System.Drawing.Size(436, 21)
        Me.cboFormat.TabIndex = 2
        '
        'lblSpreadsheetFile
        '
        Me.lblSpreadsheetFile.Location = New System.Drawing.Point(12, 74)
        Me.lblSpreadsheetFile.Name = "lblSpreadsheetFile"
        Me.lblSpreadsheetFile.Size = New System.Drawing.Size(120, 18)
        Me.lblSpreadsheetFile.TabIndex = 3
        Me.lblSpreadsheetFile.Text = "File:"
        '
        'fnSpreadsheetFile
        '
        Me.fnSpreadsheetFile.DialogTitle = "Excel Export"
        Me.fnSpreadsheetFile.Filter = "Excel Files (*.xlsx;*.xlsm)|*.xlsx;*.xlsm|All Files (*.*)|*.*"
        Me.fnSpreadsheetFile.SaveFileMode = True
        Me.fnSpreadsheetFile.Location = New System.Drawing.Point(136, 72)
        Me.fnSpreadsheetFile.Name = "fnSpreadsheetFile"
        Me.fnSpreadsheetFile.Size = New System.Drawing.Size(436, 20)
        Me.fnSpreadsheetFile.TabIndex = 4
        '
        'lblLanguages
        '
        Me.lblLanguages.Location = New System.Drawing.Point(12, 102)
        Me.lblLanguages.Name = "lblLanguages"
        Me.lblLanguages.Size = New System.Drawing.Size(280, 18)
        Me.lblLanguages.TabIndex = 5
        Me.lblLanguages.Text = "Languages:"
        '
        'clbLanguages
        '
        Me.clbLanguages.CheckOnClick = True
        Me.clbLanguages.IntegralHeight = False
        Me.clbLanguages.Location = New System.Drawing.Point(12, 122)
        Me.clbLanguages.Name = "clbLanguages"
        Me.clbLanguages.Size = New System.Drawing.Size(280, 180)
        Me.clbLanguages.TabIndex = 6
        '
        'btLangAll
        '
        Me.btLangAll.Location = New System.Drawing.Point(12, 306)
        Me.btLangAll.Name = "btLangAll"
        Me.btLangAll.Size = New System.Drawing.Size(90, 26)
        Me.btLangAll.TabIndex = 7
        Me.btLangAll.Text = "All"
        '
        'btLangNone
        '
        Me.btLangNone.Location = New System.Drawing.Point(108, 306)
        Me.btLangNone.Name = "btLangNone"
        Me.btLangNone.Size = New System.Drawing.Size(90, 26)
        Me.btLangNone.TabIndex = 8
        Me.btLangNone.Text = "None"
        '
        'cbResourceFallback
        '
        Me.cbResourceFallback.Location = New System.Drawing.Point(304, 122)
        Me.cbResourceFallback.Name = "cbResourceFallback"
        Me.cbResourceFallback.Size = New System.Drawing.Size(268, 20)
        Me.cbResourceFallback.TabIndex = 9
        Me.cbResourceFallback.Text = "Use the resource fallback for missing texts"
        '
        'cbBackgroundColours
        '
        Me.cbBackgroundColours.Location = New System.Drawing.Point(304, 146)
        Me.cbBackgroundColours.Name = "cbBackgroundColours"
        Me.cbBackgroundColours.Size = New System.Drawing.Size(268, 20)
        Me.cbBackgroundColours.TabIndex = 10
        Me.cbBackgroundColours.Text = "Colour the texts by status"
        '
        'cbEscapeSequences
        '
        Me.cbEscapeSequences.Location = New System.Drawing.Point(304, 170)
        Me.cbEscapeSequences.Name = "cbEscapeSequences"
        Me.cbEscapeSequences.Size = New System.Drawing.Size(268, 20)
        Me.cbEscapeSequences.TabIndex = 11
        Me.cbEscapeSequences.Text = "Show escape sequences"
        '
        'cbExportNonSelected
        '
        Me.cbExportNonSelected.Location = New System.Drawing.Point(304, 194)
        Me.cbExportNonSelected.Name = "cbExportNonSelected"
        Me.cbExportNonSelected.Size = New System.Drawing.Size(268, 20)
        Me.cbExportNonSelected.TabIndex = 12
        Me.cbExportNonSelected.Text = "Also texts that are not selected"
        '
        'cbOnlyForStatus
        '
        Me.cbOnlyForStatus.Location = New System.Drawing.Point(304, 218)
        Me.cbOnlyForStatus.Name = "cbOnlyForStatus"
        Me.cbOnlyForStatus.Size = New System.Drawing.Size(268, 20)
        Me.cbOnlyForStatus.TabIndex = 13
        Me.cbOnlyForStatus.Text = "Only translations with the status shown below:"
        '
        'StatusSelection
        '
        Me.StatusSelection.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StatusSelection.Enabled = False
        Me.StatusSelection.Location = New System.Drawing.Point(304, 242)
        Me.StatusSelection.Name = "StatusSelection"
        Me.StatusSelection.Size = New System.Drawing.Size(264, 84)
        Me.StatusSelection.TabIndex = 14
        '
        'lblProgress
        '
        Me.lblProgress.Location = New System.Drawing.Point(12, 340)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(560, 18)
        Me.lblProgress.TabIndex = 15
        '
        'pbProgress
        '
        Me.pbProgress.Location = New System.Drawing.Point(12, 360)
        Me.pbProgress.Name = "pbProgress"
        Me.pbProgress.Size = New System.Drawing.Size(560, 18)
        Me.pbProgress.TabIndex = 16
        '
        'btHelp
        '
        Me.btHelp.Location = New System.Drawing.Point(12, 388)
        Me.btHelp.Name = "btHelp"
        Me.btHelp.Size = New System.Drawing.Size(112, 28)
        Me.btHelp.TabIndex = 17
        Me.btHelp.Text = "Help"
        '
        'btExport
        '
        Me.btExport.Location = New System.Drawing.Point(342, 388)
        Me.btExport.Name = "btExport"
        Me.btExport.Size = New System.Drawing.Size(112, 28)
        Me.btExport.TabIndex = 18
        Me.btExport.Text = "Start Export"
        '
        'btCancel
        '
        Me.btCancel.Location = New System.Drawing.Point(460, 388)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(112, 28)
        Me.btCancel.TabIndex = 19
        Me.btCancel.Text = "Close"
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'frmExcelCommonExport
        '
        Me.AcceptButton = Me.btExport
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(584, 426)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btExport)
        Me.Controls.Add(Me.btHelp)
        Me.Controls.Add(Me.pbProgress)
        Me.Controls.Add(Me.lblProgress)
        Me.Controls.Add(Me.StatusSelection)
        Me.Controls.Add(Me.cbOnlyForStatus)
        Me.Controls.Add(Me.cbExportNonSelected)
        Me.Controls.Add(Me.cbEscapeSequences)
        Me.Controls.Add(Me.cbBackgroundColours)
        Me.Controls.Add(Me.cbResourceFallback)
        Me.Controls.Add(Me.btLangNone)
        Me.Controls.Add(Me.btLangAll)
        Me.Controls.Add(Me.clbLanguages)
        Me.Controls.Add(Me.lblLanguages)
        Me.Controls.Add(Me.fnSpreadsheetFile)
        Me.Controls.Add(Me.lblSpreadsheetFile)
        Me.Controls.Add(Me.cboFormat)
        Me.Controls.Add(Me.lblFormat)
        Me.Controls.Add(Me.lblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider1.SetHelpKeyword(Me, "The_Excel_Export_Dialog.htm")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmExcelCommonExport"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Excel Export"
        Me.ResumeLayout(False)

    End Sub

End Class
