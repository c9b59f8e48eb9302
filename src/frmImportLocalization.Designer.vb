<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImportLocalization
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmImportLocalization))
        Me.lblPattern = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.btSearch = New System.Windows.Forms.Button()
        Me.dgResults = New System.Windows.Forms.DataGridView()
        Me.FileDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TextDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ParamDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ResourceExists = New MultiLang.clsDgvBooleanColumn()
        Me.ResourceText = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.bsResults = New System.Windows.Forms.BindingSource(Me.components)
        Me.cboRegEx = New System.Windows.Forms.ComboBox()
        Me.chkCaseSensitive = New System.Windows.Forms.CheckBox()
        Me.cboResourceFile = New System.Windows.Forms.ComboBox()
        Me.lbResourceFile = New System.Windows.Forms.Label()
        Me.btImport = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.btHelp = New System.Windows.Forms.Button()
        Me.spProgress = New MultiLang.SmoothProgress()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        CType(Me.dgResults, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblPattern
        '
        Me.lblPattern.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPattern.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblPattern.Location = New System.Drawing.Point(8, 48)
        Me.lblPattern.Name = "lblPattern"
        Me.lblPattern.Size = New System.Drawing.Size(383, 20)
        Me.lblPattern.TabIndex = 5
        Me.lblPattern.Text = "Regular expression for localization function calls"
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!)
        Me.lblTitle.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblTitle.Location = New System.Drawing.Point(8, 8)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(636, 36)
        Me.lblTitle.TabIndex = 6
        Me.lblTitle.Text = "Import Existing Localization"
        '
        'btSearch
        '
        Me.btSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btSearch.Location = New System.Drawing.Point(523, 88)
        Me.btSearch.Name = "btSearch"
        Me.btSearch.Size = New System.Drawing.Size(120, 28)
        Me.btSearch.TabIndex = 7
        Me.btSearch.Text = "Search"
        Me.btSearch.UseVisualStyleBackColor = True
        '
        'dgResults
        '
        Me.dgResults.AllowUserToAddRows = False
        Me.dgResults.AllowUserToDeleteRows = False
        Me.dgResults.AllowUserToResizeRows = False
        Me.dgResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgResults.AutoGenerateColumns = False
        Me.dgResults.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgResults.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgResults.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgResults.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgResults.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FileDataGridViewTextBoxColumn, Me.TextDataGridViewTextBoxColumn, Me.ParamDataGridViewTextBoxColumn, Me.ResourceExists, Me.ResourceText})
        Me.dgResults.DataSource = Me.bsResults
        Me.dgResults.Location = New System.Drawing.Point(8, 120)
        Me.dgResults.Name = "dgResults"
        Me.dgResults.RowHeadersVisible = False
        Me.dgResults.Size = New System.Drawing.Size(636, 294)
        Me.dgResults.TabIndex = 8
        '
        'FileDataGridViewTextBoxColumn
        '
        Me.FileDataGridViewTextBoxColumn.DataPropertyName = "File"
        Me.FileDataGridViewTextBoxColumn.HeaderText = "File"
        Me.FileDataGridViewTextBoxColumn.Name = "FileDataGridViewTextBoxColumn"
        Me.FileDataGridViewTextBoxColumn.ReadOnly = True
        '
        'TextDataGridViewTextBoxColumn
        '
        Me.TextDataGridViewTextBoxColumn.DataPropertyName = "Text"
        Me.TextDataGridViewTextBoxColumn.HeaderText = "Text"
        Me.TextDataGridViewTextBoxColumn.Name = "TextDataGridViewTextBoxColumn"
        Me.TextDataGridViewTextBoxColumn.ReadOnly = True
        '
        'ParamDataGridViewTextBoxColumn
        '
        Me.ParamDataGridViewTextBoxColumn.DataPropertyName = "Param"
        Me.ParamDataGridViewTextBoxColumn.HeaderText = "Param"
        Me.ParamDataGridViewTextBoxColumn.Name = "ParamDataGridViewTextBoxColumn"
        Me.ParamDataGridViewTextBoxColumn.ReadOnly = True
        '
        'ResourceExists
        '
        Me.ResourceExists.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ResourceExists.DataPropertyName = "ResourceExists"
        Me.ResourceExists.HeaderText = "Exists?"
        Me.ResourceExists.Name = "ResourceExists"
        Me.ResourceExists.ReadOnly = True
        Me.ResourceExists.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ResourceExists.Width = 50
        '
        'ResourceText
        '
        Me.ResourceText.DataPropertyName = "ResourceText"
        Me.ResourceText.HeaderText = "Resource String"
        Me.ResourceText.Name = "ResourceText"
        Me.ResourceText.ReadOnly = True
        '
        'bsResults
        '
        Me.bsResults.DataSource = GetType(MultiLang.clsExistingLocalization)
        '
        'cboRegEx
        '
        Me.cboRegEx.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboRegEx.Location = New System.Drawing.Point(8, 64)
        Me.cboRegEx.Name = "cboRegEx"
        Me.cboRegEx.Size = New System.Drawing.Size(383, 21)
        Me.cboRegEx.TabIndex = 9
        '
        'chkCaseSensitive
        '
        Me.chkCaseSensitive.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkCaseSensitive.Location = New System.Drawing.Point(8, 88)
        Me.chkCaseSensitive.Name = "chkCaseSensitive"
        Me.chkCaseSensitive.Size = New System.Drawing.Size(224, 20)
        Me.chkCaseSensitive.TabIndex = 10
        Me.chkCaseSensitive.Text = "Case Sensitive"
        '
        'cboResourceFile
        '
        Me.cboResourceFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboResourceFile.DisplayMember = "Name"
        Me.cboResourceFile.FormattingEnabled = True
        Me.cboResourceFile.Location = New System.Drawing.Point(395, 64)
        Me.cboResourceFile.Name = "cboResourceFile"
        Me.cboResourceFile.Size = New System.Drawing.Size(249, 21)
        Me.cboResourceFile.TabIndex = 17
        '
        'lbResourceFile
        '
        Me.lbResourceFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbResourceFile.Location = New System.Drawing.Point(393, 48)
        Me.lbResourceFile.Name = "lbResourceFile"
        Me.lbResourceFile.Size = New System.Drawing.Size(251, 13)
        Me.lbResourceFile.TabIndex = 18
        Me.lbResourceFile.Text = "Resource File"
        '
        'btImport
        '
        Me.btImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btImport.Location = New System.Drawing.Point(524, 446)
        Me.btImport.Name = "btImport"
        Me.btImport.Size = New System.Drawing.Size(120, 28)
        Me.btImport.TabIndex = 19
        Me.btImport.Text = "Import"
        Me.btImport.UseVisualStyleBackColor = True
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(396, 446)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(120, 28)
        Me.btCancel.TabIndex = 20
        Me.btCancel.Text = "Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'btHelp
        '
        Me.btHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btHelp.Location = New System.Drawing.Point(8, 446)
        Me.btHelp.Name = "btHelp"
        Me.btHelp.Size = New System.Drawing.Size(120, 28)
        Me.btHelp.TabIndex = 21
        Me.btHelp.Text = "Help"
        Me.btHelp.UseVisualStyleBackColor = True
        '
        'spProgress
        '
        Me.spProgress.AccessibleDescription = ""
        Me.spProgress.AccessibleName = ""
        Me.spProgress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spProgress.Location = New System.Drawing.Point(8, 418)
        Me.spProgress.Maximum = 100
        Me.spProgress.Minimum = 0
        Me.spProgress.Name = "spProgress"
        Me.spProgress.ProgressBarColor = System.Drawing.SystemColors.Highlight
        Me.spProgress.Size = New System.Drawing.Size(636, 21)
        Me.spProgress.TabIndex = 16
        Me.spProgress.Value = 0
        '
        'frmImportLocalization
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(650, 479)
        Me.Controls.Add(Me.btHelp)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btImport)
        Me.Controls.Add(Me.lbResourceFile)
        Me.Controls.Add(Me.cboResourceFile)
        Me.Controls.Add(Me.spProgress)
        Me.Controls.Add(Me.chkCaseSensitive)
        Me.Controls.Add(Me.cboRegEx)
        Me.Controls.Add(Me.dgResults)
        Me.Controls.Add(Me.btSearch)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lblPattern)
        Me.HelpProvider1.SetHelpKeyword(Me, "Import_Existing_Localization.htm")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmImportLocalization"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Import Existing Localization"
        CType(Me.dgResults, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblPattern As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents btSearch As System.Windows.Forms.Button
    Friend WithEvents dgResults As System.Windows.Forms.DataGridView
    Friend WithEvents cboRegEx As System.Windows.Forms.ComboBox
    Friend WithEvents chkCaseSensitive As System.Windows.Forms.CheckBox
    Friend WithEvents spProgress As SmoothProgress
    Friend WithEvents bsResults As System.Windows.Forms.BindingSource
    Friend WithEvents cboResourceFile As System.Windows.Forms.ComboBox
    Friend WithEvents lbResourceFile As System.Windows.Forms.Label
    Friend WithEvents btImport As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents btHelp As System.Windows.Forms.Button
    Friend WithEvents FileDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents TextDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents ParamDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents ResourceExists As clsDgvBooleanColumn
    Friend WithEvents ResourceText As DataGridViewTextBoxColumn
    Friend WithEvents HelpProvider1 As HelpProvider
End Class
