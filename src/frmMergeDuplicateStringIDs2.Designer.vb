<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMergeDuplicateStringIDs2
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMergeDuplicateStringIDs2))
        Me.panelBottom = New System.Windows.Forms.Panel()
        Me.btHelp = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.btMerge = New System.Windows.Forms.Button()
        Me.tgvMerge = New TreeGridViewVirtual.TreeGridView()
        Me.colScope = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTarget = New MultiLang.clsDgvExtendedCheckboxColumn()
        Me.colArrow = New MultiLang.clsDgvExtendedCheckboxColumn()
        Me.colOriginalText = New TreeGridViewVirtual.TreeGridColumn()
        Me.colComment = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tsToolbar = New System.Windows.Forms.ToolStrip()
        Me.tslTitle = New System.Windows.Forms.ToolStripLabel()
        Me.tsbScope = New System.Windows.Forms.ToolStripButton()
        Me.tsbComment = New System.Windows.Forms.ToolStripButton()
        Me.tsbAll = New System.Windows.Forms.ToolStripButton()
        Me.tsbNone = New System.Windows.Forms.ToolStripButton()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tslOptions = New System.Windows.Forms.ToolStripLabel()
        Me.tsbColumnSizeMode = New System.Windows.Forms.ToolStripButton()
        Me.tsbCaseInsensitive = New System.Windows.Forms.ToolStripButton()
        Me.panelBottom.SuspendLayout()
        CType(Me.tgvMerge, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsToolbar.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelBottom
        '
        Me.panelBottom.Controls.Add(Me.btHelp)
        Me.panelBottom.Controls.Add(Me.btCancel)
        Me.panelBottom.Controls.Add(Me.btMerge)
        Me.panelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelBottom.Location = New System.Drawing.Point(0, 403)
        Me.panelBottom.Name = "panelBottom"
        Me.panelBottom.Size = New System.Drawing.Size(715, 48)
        Me.panelBottom.TabIndex = 35
        '
        'btHelp
        '
        Me.btHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btHelp.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btHelp.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btHelp.Location = New System.Drawing.Point(9, 8)
        Me.btHelp.Name = "btHelp"
        Me.btHelp.Size = New System.Drawing.Size(96, 32)
        Me.btHelp.TabIndex = 10
        Me.btHelp.Text = "Help"
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btCancel.Location = New System.Drawing.Point(349, 8)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(175, 32)
        Me.btCancel.TabIndex = 9
        Me.btCancel.Text = "Cancel"
        '
        'btMerge
        '
        Me.btMerge.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btMerge.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btMerge.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btMerge.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btMerge.Location = New System.Drawing.Point(532, 8)
        Me.btMerge.Name = "btMerge"
        Me.btMerge.Size = New System.Drawing.Size(175, 32)
        Me.btMerge.TabIndex = 8
        Me.btMerge.Text = "Merge"
        '
        'tgvMerge
        '
        Me.tgvMerge.AllowUserToAddRows = False
        Me.tgvMerge.AllowUserToDeleteRows = False
        Me.tgvMerge.AllowUserToResizeRows = False
        Me.tgvMerge.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.tgvMerge.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.tgvMerge.BackgroundColor = System.Drawing.SystemColors.Window
        Me.tgvMerge.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tgvMerge.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.tgvMerge.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.tgvMerge.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colScope, Me.colTarget, Me.colArrow, Me.colOriginalText, Me.colComment})
        Me.tgvMerge.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tgvMerge.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.tgvMerge.ImageList = Nothing
        Me.tgvMerge.Location = New System.Drawing.Point(0, 50)
        Me.tgvMerge.Name = "tgvMerge"
        Me.tgvMerge.ReadOnly = True
        Me.tgvMerge.RowHeadersVisible = False
        Me.tgvMerge.ShowHiddenNodes = False
        Me.tgvMerge.Size = New System.Drawing.Size(715, 353)
        Me.tgvMerge.TabIndex = 34
        '
        'colScope
        '
        Me.colScope.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colScope.HeaderText = "Scope"
        Me.colScope.MinimumWidth = 50
        Me.colScope.Name = "colScope"
        Me.colScope.ReadOnly = True
        Me.colScope.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colScope.ToolTipText = "Indicates the project name. ""Solution"" indicates that translations are stored as" & _
    " solution scope."
        '
        'colTarget
        '
        Me.colTarget.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colTarget.HeaderText = ""
        Me.colTarget.ImageChecked = CType(resources.GetObject("colTarget.ImageChecked"), System.Drawing.Icon)
        Me.colTarget.ImageFalse = CType(resources.GetObject("colTarget.ImageFalse"), System.Drawing.Icon)
        Me.colTarget.ImageTrue = CType(resources.GetObject("colTarget.ImageTrue"), System.Drawing.Icon)
        Me.colTarget.ImageUnchecked = CType(resources.GetObject("colTarget.ImageUnchecked"), System.Drawing.Icon)
        Me.colTarget.MinimumWidth = 35
        Me.colTarget.Name = "colTarget"
        Me.colTarget.RaiseClickEvent = False
        Me.colTarget.ReadOnly = True
        Me.colTarget.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colTarget.ToolTipText = "Select the 'target' string ID to be used after merging."
        Me.colTarget.Width = 35
        '
        'colArrow
        '
        Me.colArrow.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colArrow.HeaderText = ""
        Me.colArrow.ImageChecked = CType(resources.GetObject("colArrow.ImageChecked"), System.Drawing.Icon)
        Me.colArrow.ImageFalse = CType(resources.GetObject("colArrow.ImageFalse"), System.Drawing.Icon)
        Me.colArrow.ImageTrue = CType(resources.GetObject("colArrow.ImageTrue"), System.Drawing.Icon)
        Me.colArrow.ImageUnchecked = CType(resources.GetObject("colArrow.ImageUnchecked"), System.Drawing.Icon)
        Me.colArrow.MinimumWidth = 35
        Me.colArrow.Name = "colArrow"
        Me.colArrow.RaiseClickEvent = False
        Me.colArrow.ReadOnly = True
        Me.colArrow.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colArrow.ToolTipText = "Select string IDs which will be replaced by the 'target' string ID."
        Me.colArrow.Width = 35
        '
        'colOriginalText
        '
        Me.colOriginalText.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colOriginalText.DefaultNodeImage = Nothing
        Me.colOriginalText.HeaderText = "Original Text"
        Me.colOriginalText.MinimumWidth = 100
        Me.colOriginalText.Name = "colOriginalText"
        Me.colOriginalText.ReadOnly = True
        Me.colOriginalText.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colOriginalText.Width = 200
        '
        'colComment
        '
        Me.colComment.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colComment.HeaderText = "Comment"
        Me.colComment.MinimumWidth = 100
        Me.colComment.Name = "colComment"
        Me.colComment.ReadOnly = True
        Me.colComment.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colComment.Width = 200
        '
        'tsToolbar
        '
        Me.tsToolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslTitle, Me.tsbScope, Me.tsbComment, Me.tsbAll, Me.tsbNone})
        Me.tsToolbar.Location = New System.Drawing.Point(0, 0)
        Me.tsToolbar.Name = "tsToolbar"
        Me.tsToolbar.Size = New System.Drawing.Size(715, 25)
        Me.tsToolbar.TabIndex = 36
        Me.tsToolbar.Text = "ToolStrip1"
        '
        'tslTitle
        '
        Me.tslTitle.BackColor = System.Drawing.SystemColors.Control
        Me.tslTitle.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tslTitle.Name = "tslTitle"
        Me.tslTitle.Size = New System.Drawing.Size(68, 22)
        Me.tslTitle.Text = "COLUMNS:"
        Me.tslTitle.ToolTipText = "Use buttons on the toolbar to show and hide columns"
        '
        'tsbScope
        '
        Me.tsbScope.CheckOnClick = True
        Me.tsbScope.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbScope.Image = CType(resources.GetObject("tsbScope.Image"), System.Drawing.Image)
        Me.tsbScope.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbScope.Name = "tsbScope"
        Me.tsbScope.Size = New System.Drawing.Size(43, 22)
        Me.tsbScope.Text = "Scope"
        Me.tsbScope.ToolTipText = "Show the scope column"
        '
        'tsbComment
        '
        Me.tsbComment.Checked = True
        Me.tsbComment.CheckOnClick = True
        Me.tsbComment.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbComment.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbComment.Image = CType(resources.GetObject("tsbComment.Image"), System.Drawing.Image)
        Me.tsbComment.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbComment.Name = "tsbComment"
        Me.tsbComment.Size = New System.Drawing.Size(65, 22)
        Me.tsbComment.Text = "Comment"
        Me.tsbComment.ToolTipText = "Show the comment column"
        '
        'tsbAll
        '
        Me.tsbAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbAll.Image = CType(resources.GetObject("tsbAll.Image"), System.Drawing.Image)
        Me.tsbAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAll.Name = "tsbAll"
        Me.tsbAll.Size = New System.Drawing.Size(25, 22)
        Me.tsbAll.Text = "All"
        Me.tsbAll.ToolTipText = "Show all language columns"
        '
        'tsbNone
        '
        Me.tsbNone.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbNone.Image = CType(resources.GetObject("tsbNone.Image"), System.Drawing.Image)
        Me.tsbNone.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbNone.Name = "tsbNone"
        Me.tsbNone.Size = New System.Drawing.Size(40, 22)
        Me.tsbNone.Text = "None"
        Me.tsbNone.ToolTipText = "Hide all language columns"
        '
        'HelpProvider1
        '
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslOptions, Me.tsbColumnSizeMode, Me.tsbCaseInsensitive})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 25)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(715, 25)
        Me.ToolStrip1.TabIndex = 37
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tslOptions
        '
        Me.tslOptions.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tslOptions.Name = "tslOptions"
        Me.tslOptions.Size = New System.Drawing.Size(62, 22)
        Me.tslOptions.Text = "OPTIONS:"
        '
        'tsbColumnSizeMode
        '
        Me.tsbColumnSizeMode.CheckOnClick = True
        Me.tsbColumnSizeMode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbColumnSizeMode.Image = ProjectResources.ColumnSizeMode
        Me.tsbColumnSizeMode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbColumnSizeMode.Name = "tsbColumnSizeMode"
        Me.tsbColumnSizeMode.Size = New System.Drawing.Size(23, 22)
        Me.tsbColumnSizeMode.ToolTipText = "Resize columns freely"
        '
        'tsbCaseInsensitive
        '
        Me.tsbCaseInsensitive.CheckOnClick = True
        Me.tsbCaseInsensitive.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCaseInsensitive.Image = ProjectResources.Case2
        Me.tsbCaseInsensitive.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCaseInsensitive.Name = "tsbCaseInsensitive"
        Me.tsbCaseInsensitive.Size = New System.Drawing.Size(23, 22)
        Me.tsbCaseInsensitive.ToolTipText = "Case Senesitive"
        '
        'frmMergeDuplicateStringIDs2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(715, 451)
        Me.Controls.Add(Me.tgvMerge)
        Me.Controls.Add(Me.panelBottom)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.tsToolbar)
        Me.HelpProvider1.SetHelpKeyword(Me, "The_Merge_Duplicate_Translations_dialog.htm")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMergeDuplicateStringIDs2"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Merge duplicate translations"
        Me.panelBottom.ResumeLayout(False)
        CType(Me.tgvMerge, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsToolbar.ResumeLayout(False)
        Me.tsToolbar.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tgvMerge As TreeGridViewVirtual.TreeGridView
    Friend WithEvents panelBottom As System.Windows.Forms.Panel
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents btMerge As System.Windows.Forms.Button
    Friend WithEvents tsToolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbScope As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbComment As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbNone As System.Windows.Forms.ToolStripButton
    Friend WithEvents tslTitle As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btHelp As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tslOptions As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsbColumnSizeMode As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbCaseInsensitive As System.Windows.Forms.ToolStripButton
    Friend WithEvents colScope As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTarget As MultiLang.clsDgvExtendedCheckboxColumn
    Friend WithEvents colArrow As MultiLang.clsDgvExtendedCheckboxColumn
    Friend WithEvents colOriginalText As TreeGridViewVirtual.TreeGridColumn
    Friend WithEvents colComment As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
