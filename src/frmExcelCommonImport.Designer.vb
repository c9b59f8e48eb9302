<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExcelCommonImport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExcelCommonImport))
        Me.lblSpreadsheetFile = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblTables = New System.Windows.Forms.Label()
        Me.cboTables = New System.Windows.Forms.ComboBox()
        Me.btOpenSpreadsheet = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.btHelp = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.btImport = New System.Windows.Forms.Button()
        Me.dgvLanguages = New System.Windows.Forms.DataGridView()
        Me.Selected = New MultiLang.clsDgvCheckboxColumn()
        Me.colLanguage = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIetfTag = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInProject = New MultiLang.clsDgvBooleanColumn()
        Me.bsImportLang = New System.Windows.Forms.BindingSource(Me.components)
        Me.spProgress = New MultiLang.SmoothProgress()
        Me.fnSpreadsheetFile = New MultiLang.ctlFileName()
        Me.btLangInvert = New System.Windows.Forms.Button()
        Me.btLangNone = New System.Windows.Forms.Button()
        Me.btLangAll = New System.Windows.Forms.Button()
        Me.cbEscapeSequences = New System.Windows.Forms.CheckBox()
        Me.tt = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbUpdateStatusOfAll = New System.Windows.Forms.CheckBox()
        Me.cbProjectDirectory = New System.Windows.Forms.CheckBox()
        Me.lbFormatCaption = New System.Windows.Forms.Label()
        Me.lbFormat = New System.Windows.Forms.Label()
        CType(Me.dgvLanguages, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsImportLang, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblSpreadsheetFile
        '
        Me.lblSpreadsheetFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSpreadsheetFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.lblSpreadsheetFile.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblSpreadsheetFile.Location = New System.Drawing.Point(8, 50)
        Me.lblSpreadsheetFile.Margin = New System.Windows.Forms.Padding(3)
        Me.lblSpreadsheetFile.Name = "lblSpreadsheetFile"
        Me.lblSpreadsheetFile.Size = New System.Drawing.Size(755, 14)
        Me.lblSpreadsheetFile.TabIndex = 33
        Me.lblSpreadsheetFile.Text = "Spreadsheet File"
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!)
        Me.lblTitle.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblTitle.Location = New System.Drawing.Point(8, 8)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(3)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(755, 36)
        Me.lblTitle.TabIndex = 31
        Me.lblTitle.Text = "Excel Import"
        '
        'lblTables
        '
        Me.lblTables.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.lblTables.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblTables.Location = New System.Drawing.Point(8, 140)
        Me.lblTables.Margin = New System.Windows.Forms.Padding(3)
        Me.lblTables.Name = "lblTables"
        Me.lblTables.Size = New System.Drawing.Size(222, 14)
        Me.lblTables.TabIndex = 37
        Me.lblTables.Text = "Worksheets"
        '
        'cboTables
        '
        Me.cboTables.DisplayMember = "Name"
        Me.cboTables.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTables.FormattingEnabled = True
        Me.HelpProvider1.SetHelpKeyword(Me.cboTables, "Excel_Import_Common.htm")
        Me.HelpProvider1.SetHelpNavigator(Me.cboTables, System.Windows.Forms.HelpNavigator.Topic)
        Me.cboTables.Location = New System.Drawing.Point(8, 160)
        Me.cboTables.Name = "cboTables"
        Me.HelpProvider1.SetShowHelp(Me.cboTables, True)
        Me.cboTables.Size = New System.Drawing.Size(222, 21)
        Me.cboTables.TabIndex = 36
        Me.cboTables.ValueMember = "TableName"
        '
        'btOpenSpreadsheet
        '
        Me.btOpenSpreadsheet.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.btOpenSpreadsheet, "The_Excel_Import_Dialog.htm")
        Me.HelpProvider1.SetHelpNavigator(Me.btOpenSpreadsheet, System.Windows.Forms.HelpNavigator.Topic)
        Me.btOpenSpreadsheet.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btOpenSpreadsheet.Location = New System.Drawing.Point(8, 96)
        Me.btOpenSpreadsheet.Name = "btOpenSpreadsheet"
        Me.HelpProvider1.SetShowHelp(Me.btOpenSpreadsheet, True)
        Me.btOpenSpreadsheet.Size = New System.Drawing.Size(222, 38)
        Me.btOpenSpreadsheet.TabIndex = 35
        Me.btOpenSpreadsheet.Text = "Open Excel file"
        '
        'btHelp
        '
        Me.btHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btHelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.btHelp, "The_Excel_Import_Dialog.htm")
        Me.HelpProvider1.SetHelpNavigator(Me.btHelp, System.Windows.Forms.HelpNavigator.Topic)
        Me.btHelp.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btHelp.Location = New System.Drawing.Point(8, 434)
        Me.btHelp.Name = "btHelp"
        Me.HelpProvider1.SetShowHelp(Me.btHelp, True)
        Me.btHelp.Size = New System.Drawing.Size(143, 38)
        Me.btHelp.TabIndex = 43
        Me.btHelp.Text = "Help"
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.btCancel, "The_Excel_Import_Dialog.htm")
        Me.HelpProvider1.SetHelpNavigator(Me.btCancel, System.Windows.Forms.HelpNavigator.Topic)
        Me.btCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btCancel.Location = New System.Drawing.Point(471, 434)
        Me.btCancel.Name = "btCancel"
        Me.HelpProvider1.SetShowHelp(Me.btCancel, True)
        Me.btCancel.Size = New System.Drawing.Size(143, 38)
        Me.btCancel.TabIndex = 42
        Me.btCancel.Text = "Cancel"
        '
        'btImport
        '
        Me.btImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btImport.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btImport.Enabled = False
        Me.btImport.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.btImport, "The_Excel_Import_Dialog.htm")
        Me.HelpProvider1.SetHelpNavigator(Me.btImport, System.Windows.Forms.HelpNavigator.Topic)
        Me.btImport.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btImport.Location = New System.Drawing.Point(620, 434)
        Me.btImport.Name = "btImport"
        Me.HelpProvider1.SetShowHelp(Me.btImport, True)
        Me.btImport.Size = New System.Drawing.Size(143, 38)
        Me.btImport.TabIndex = 41
        Me.btImport.Text = "Import"
        '
        'dgvLanguages
        '
        Me.dgvLanguages.AllowUserToAddRows = False
        Me.dgvLanguages.AllowUserToDeleteRows = False
        Me.dgvLanguages.AllowUserToResizeRows = False
        Me.dgvLanguages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvLanguages.AutoGenerateColumns = False
        Me.dgvLanguages.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvLanguages.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvLanguages.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLanguages.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Selected, Me.colLanguage, Me.colIetfTag, Me.colInProject})
        Me.dgvLanguages.DataSource = Me.bsImportLang
        Me.HelpProvider1.SetHelpKeyword(Me.dgvLanguages, "The_Excel_Import_Dialog.htm")
        Me.HelpProvider1.SetHelpNavigator(Me.dgvLanguages, System.Windows.Forms.HelpNavigator.Topic)
        Me.dgvLanguages.Location = New System.Drawing.Point(236, 126)
        Me.dgvLanguages.Name = "dgvLanguages"
        Me.dgvLanguages.RowHeadersVisible = False
        Me.dgvLanguages.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.HelpProvider1.SetShowHelp(Me.dgvLanguages, True)
        Me.dgvLanguages.Size = New System.Drawing.Size(527, 275)
        Me.dgvLanguages.TabIndex = 40
        '
        'Selected
        '
        Me.Selected.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Selected.DataPropertyName = "Selected"
        Me.Selected.HeaderText = ""
        Me.Selected.ImageChecked = CType(resources.GetObject("Selected.ImageChecked"), System.Drawing.Icon)
        Me.Selected.ImageUnchecked = CType(resources.GetObject("Selected.ImageUnchecked"), System.Drawing.Icon)
        Me.Selected.MinimumWidth = 21
        Me.Selected.Name = "Selected"
        Me.Selected.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Selected.ShowRightBorder = False
        Me.Selected.Width = 21
        '
        'colLanguage
        '
        Me.colLanguage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colLanguage.DataPropertyName = "Language"
        Me.colLanguage.HeaderText = "Language"
        Me.colLanguage.Name = "colLanguage"
        Me.colLanguage.ReadOnly = True
        '
        'colIetfTag
        '
        Me.colIetfTag.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colIetfTag.DataPropertyName = "IetfTag"
        Me.colIetfTag.HeaderText = "IETF Tag"
        Me.colIetfTag.Name = "colIetfTag"
        Me.colIetfTag.ReadOnly = True
        '
        'colInProject
        '
        Me.colInProject.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colInProject.DataPropertyName = "InProject"
        Me.colInProject.HeaderText = "In Project"
        Me.colInProject.ImageFalse = CType(resources.GetObject("colInProject.ImageFalse"), System.Drawing.Icon)
        Me.colInProject.ImageTrue = CType(resources.GetObject("colInProject.ImageTrue"), System.Drawing.Icon)
        Me.colInProject.MinimumWidth = 80
        Me.colInProject.Name = "colInProject"
        Me.colInProject.ReadOnly = True
        Me.colInProject.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colInProject.ShowRightBorder = True
        Me.colInProject.Width = 80
        '
        'bsImportLang
        '
        Me.bsImportLang.DataSource = GetType(MultiLang.clsImportLangListItem)
        '
        'spProgress
        '
        Me.spProgress.AccessibleDescription = ""
        Me.spProgress.AccessibleName = ""
        Me.spProgress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spProgress.Location = New System.Drawing.Point(8, 407)
        Me.spProgress.Maximum = 100
        Me.spProgress.Minimum = 0
        Me.spProgress.Name = "spProgress"
        Me.spProgress.ProgressBarColor = System.Drawing.SystemColors.Highlight
        Me.HelpProvider1.SetShowHelp(Me.spProgress, False)
        Me.spProgress.Size = New System.Drawing.Size(755, 21)
        Me.spProgress.TabIndex = 44
        Me.spProgress.Value = 0
        '
        'fnSpreadsheetFile
        '
        Me.fnSpreadsheetFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fnSpreadsheetFile.DialogTitle = "Excel Import"
        Me.fnSpreadsheetFile.FileName = ""
        Me.fnSpreadsheetFile.Filter = "Excel Files (*.xlsx;*.xlsm)|*.xlsx;*.xlsm|All Files (*.*)|*.*"
        Me.HelpProvider1.SetHelpKeyword(Me.fnSpreadsheetFile, "The_Excel_Import_Dialog.htm")
        Me.HelpProvider1.SetHelpNavigator(Me.fnSpreadsheetFile, System.Windows.Forms.HelpNavigator.Topic)
        Me.fnSpreadsheetFile.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.fnSpreadsheetFile.Location = New System.Drawing.Point(8, 70)
        Me.fnSpreadsheetFile.Name = "fnSpreadsheetFile"
        Me.fnSpreadsheetFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fnSpreadsheetFile.SaveFileMode = False
        Me.HelpProvider1.SetShowHelp(Me.fnSpreadsheetFile, True)
        Me.fnSpreadsheetFile.Size = New System.Drawing.Size(732, 20)
        Me.fnSpreadsheetFile.TabIndex = 34
        '
        'btLangInvert
        '
        Me.btLangInvert.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btLangInvert.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.btLangInvert, "")
        Me.HelpProvider1.SetHelpString(Me.btLangInvert, "")
        Me.btLangInvert.Image = ProjectResources.ToggleSelection
        Me.btLangInvert.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btLangInvert.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btLangInvert.Location = New System.Drawing.Point(673, 96)
        Me.btLangInvert.Name = "btLangInvert"
        Me.HelpProvider1.SetShowHelp(Me.btLangInvert, False)
        Me.btLangInvert.Size = New System.Drawing.Size(90, 24)
        Me.btLangInvert.TabIndex = 52
        Me.btLangInvert.Text = "Invert"
        Me.tt.SetToolTip(Me.btLangInvert, "Toggle language selection")
        '
        'btLangNone
        '
        Me.btLangNone.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btLangNone.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.btLangNone, "")
        Me.HelpProvider1.SetHelpString(Me.btLangNone, "")
        Me.btLangNone.Image = ProjectResources.SelectNone
        Me.btLangNone.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btLangNone.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btLangNone.Location = New System.Drawing.Point(577, 96)
        Me.btLangNone.Name = "btLangNone"
        Me.HelpProvider1.SetShowHelp(Me.btLangNone, False)
        Me.btLangNone.Size = New System.Drawing.Size(90, 24)
        Me.btLangNone.TabIndex = 51
        Me.btLangNone.Text = "None"
        Me.tt.SetToolTip(Me.btLangNone, "Deselect all languages")
        '
        'btLangAll
        '
        Me.btLangAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btLangAll.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.btLangAll, "")
        Me.HelpProvider1.SetHelpString(Me.btLangAll, "")
        Me.btLangAll.Image = ProjectResources.selectall
        Me.btLangAll.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btLangAll.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btLangAll.Location = New System.Drawing.Point(481, 96)
        Me.btLangAll.Name = "btLangAll"
        Me.HelpProvider1.SetShowHelp(Me.btLangAll, False)
        Me.btLangAll.Size = New System.Drawing.Size(90, 24)
        Me.btLangAll.TabIndex = 50
        Me.btLangAll.Text = "All"
        Me.tt.SetToolTip(Me.btLangAll, "Select all languages")
        '
        'cbEscapeSequences
        '
        Me.cbEscapeSequences.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.cbEscapeSequences, "The_Excel_Export_Dialog.htm")
        Me.HelpProvider1.SetHelpNavigator(Me.cbEscapeSequences, System.Windows.Forms.HelpNavigator.Topic)
        Me.cbEscapeSequences.Location = New System.Drawing.Point(8, 296)
        Me.cbEscapeSequences.Name = "cbEscapeSequences"
        Me.HelpProvider1.SetShowHelp(Me.cbEscapeSequences, True)
        Me.cbEscapeSequences.Size = New System.Drawing.Size(220, 20)
        Me.cbEscapeSequences.TabIndex = 53
        Me.cbEscapeSequences.Text = "Use escape sequences"
        Me.tt.SetToolTip(Me.cbEscapeSequences, "Convert C-Syntax escape sequences" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "in to the equivalent characters," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "for example \n for new line.")
        Me.cbEscapeSequences.UseVisualStyleBackColor = True
        '
        'cbUpdateStatusOfAll
        '
        Me.cbUpdateStatusOfAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbUpdateStatusOfAll.Location = New System.Drawing.Point(8, 236)
        Me.cbUpdateStatusOfAll.Name = "cbUpdateStatusOfAll"
        Me.cbUpdateStatusOfAll.Size = New System.Drawing.Size(222, 54)
        Me.cbUpdateStatusOfAll.TabIndex = 45
        Me.cbUpdateStatusOfAll.Text = "Update status of all texts (even if not modified)"
        Me.tt.SetToolTip(Me.cbUpdateStatusOfAll, "Set the status of all imported texts to 'spreadsheet import', even if they are no" & _
                "t actually modified.")
        Me.cbUpdateStatusOfAll.UseVisualStyleBackColor = True
        '
        'cbProjectDirectory
        '
        Me.cbProjectDirectory.Appearance = System.Windows.Forms.Appearance.Button
        Me.cbProjectDirectory.Image = ProjectResources.ProjectDirectory
        Me.cbProjectDirectory.Location = New System.Drawing.Point(739, 69)
        Me.cbProjectDirectory.Name = "cbProjectDirectory"
        Me.cbProjectDirectory.Size = New System.Drawing.Size(24, 22)
        Me.cbProjectDirectory.TabIndex = 54
        Me.tt.SetToolTip(Me.cbProjectDirectory, "Use project directory or recent directory.")
        Me.cbProjectDirectory.UseVisualStyleBackColor = True
        '
        'lbFormatCaption
        '
        Me.lbFormatCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.lbFormatCaption.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbFormatCaption.Location = New System.Drawing.Point(8, 190)
        Me.lbFormatCaption.Margin = New System.Windows.Forms.Padding(3)
        Me.lbFormatCaption.Name = "lbFormatCaption"
        Me.lbFormatCaption.Size = New System.Drawing.Size(222, 14)
        Me.lbFormatCaption.TabIndex = 46
        Me.lbFormatCaption.Text = "Format"
        '
        'lbFormat
        '
        Me.lbFormat.BackColor = System.Drawing.SystemColors.Window
        Me.lbFormat.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbFormat.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.lbFormat.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbFormat.Location = New System.Drawing.Point(8, 210)
        Me.lbFormat.Margin = New System.Windows.Forms.Padding(3)
        Me.lbFormat.Name = "lbFormat"
        Me.lbFormat.Size = New System.Drawing.Size(220, 20)
        Me.lbFormat.TabIndex = 47
        '
        'frmExcelCommonImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(771, 482)
        Me.Controls.Add(Me.cbProjectDirectory)
        Me.Controls.Add(Me.cbEscapeSequences)
        Me.Controls.Add(Me.btLangInvert)
        Me.Controls.Add(Me.btLangNone)
        Me.Controls.Add(Me.btLangAll)
        Me.Controls.Add(Me.lbFormat)
        Me.Controls.Add(Me.lbFormatCaption)
        Me.Controls.Add(Me.cbUpdateStatusOfAll)
        Me.Controls.Add(Me.btHelp)
        Me.Controls.Add(Me.spProgress)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btImport)
        Me.Controls.Add(Me.dgvLanguages)
        Me.Controls.Add(Me.lblTables)
        Me.Controls.Add(Me.cboTables)
        Me.Controls.Add(Me.btOpenSpreadsheet)
        Me.Controls.Add(Me.lblSpreadsheetFile)
        Me.Controls.Add(Me.fnSpreadsheetFile)
        Me.Controls.Add(Me.lblTitle)
        Me.HelpProvider1.SetHelpKeyword(Me, "The_Excel_Import_Dialog.htm")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmExcelCommonImport"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Excel Import (all formats)"
        CType(Me.dgvLanguages, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsImportLang, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblSpreadsheetFile As System.Windows.Forms.Label
    Friend WithEvents fnSpreadsheetFile As MultiLang.ctlFileName
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblTables As System.Windows.Forms.Label
    Friend WithEvents cboTables As System.Windows.Forms.ComboBox
    Friend WithEvents btOpenSpreadsheet As System.Windows.Forms.Button
    Friend WithEvents bsImportLang As System.Windows.Forms.BindingSource
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents tt As System.Windows.Forms.ToolTip
    Friend WithEvents dgvLanguages As System.Windows.Forms.DataGridView
    Friend WithEvents btHelp As System.Windows.Forms.Button
    Friend WithEvents spProgress As MultiLang.SmoothProgress
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents btImport As System.Windows.Forms.Button
    Friend WithEvents Selected As MultiLang.clsDgvCheckboxColumn
    Friend WithEvents colLanguage As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIetfTag As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colInProject As MultiLang.clsDgvBooleanColumn
    Friend WithEvents cbUpdateStatusOfAll As System.Windows.Forms.CheckBox
    Friend WithEvents lbFormatCaption As System.Windows.Forms.Label
    Friend WithEvents lbFormat As System.Windows.Forms.Label
    Friend WithEvents btLangInvert As System.Windows.Forms.Button
    Friend WithEvents btLangNone As System.Windows.Forms.Button
    Friend WithEvents btLangAll As System.Windows.Forms.Button
    Friend WithEvents cbEscapeSequences As System.Windows.Forms.CheckBox
    Friend WithEvents cbProjectDirectory As System.Windows.Forms.CheckBox
End Class
