<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMultipleUsage2
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMultipleUsage2))
        Me.lblNewText = New System.Windows.Forms.Label()
        Me.lblNewTextCaption = New System.Windows.Forms.Label()
        Me.cbApplyToAll = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.btSingle = New System.Windows.Forms.Button()
        Me.btHelp = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.btAll = New System.Windows.Forms.Button()
        Me.lblInfoLine2 = New System.Windows.Forms.Label()
        Me.lblInfoLine1 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btSelected = New System.Windows.Forms.Button()
        Me.lblLanguageCaption = New System.Windows.Forms.Label()
        Me.lblLanguage = New System.Windows.Forms.Label()
        Me.dgvUsage = New System.Windows.Forms.DataGridView()
        Me.bsMultipleUsageItem = New System.Windows.Forms.BindingSource(Me.components)
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSelected = New MultiLang.clsDgvExtendedCheckboxColumn()
        Me.colProject = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComponent = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLocation = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgvUsage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsMultipleUsageItem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblNewText
        '
        Me.lblNewText.AccessibleDescription = ""
        Me.lblNewText.AccessibleName = ""
        Me.lblNewText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNewText.BackColor = System.Drawing.SystemColors.Info
        Me.lblNewText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HelpProvider1.SetHelpKeyword(Me.lblNewText, "")
        Me.HelpProvider1.SetHelpString(Me.lblNewText, "")
        Me.lblNewText.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblNewText.Location = New System.Drawing.Point(8, 134)
        Me.lblNewText.Name = "lblNewText"
        Me.HelpProvider1.SetShowHelp(Me.lblNewText, False)
        Me.lblNewText.Size = New System.Drawing.Size(572, 35)
        Me.lblNewText.TabIndex = 24
        '
        'lblNewTextCaption
        '
        Me.lblNewTextCaption.AccessibleDescription = ""
        Me.lblNewTextCaption.AccessibleName = ""
        Me.lblNewTextCaption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HelpProvider1.SetHelpKeyword(Me.lblNewTextCaption, "")
        Me.HelpProvider1.SetHelpString(Me.lblNewTextCaption, "")
        Me.lblNewTextCaption.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblNewTextCaption.Location = New System.Drawing.Point(8, 120)
        Me.lblNewTextCaption.Name = "lblNewTextCaption"
        Me.HelpProvider1.SetShowHelp(Me.lblNewTextCaption, False)
        Me.lblNewTextCaption.Size = New System.Drawing.Size(572, 14)
        Me.lblNewTextCaption.TabIndex = 25
        Me.lblNewTextCaption.Text = "New text:"
        '
        'cbApplyToAll
        '
        Me.cbApplyToAll.AccessibleDescription = ""
        Me.cbApplyToAll.AccessibleName = ""
        Me.cbApplyToAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbApplyToAll.Enabled = False
        Me.HelpProvider1.SetHelpKeyword(Me.cbApplyToAll, "")
        Me.HelpProvider1.SetHelpString(Me.cbApplyToAll, "")
        Me.cbApplyToAll.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cbApplyToAll.Location = New System.Drawing.Point(8, 490)
        Me.cbApplyToAll.Name = "cbApplyToAll"
        Me.HelpProvider1.SetShowHelp(Me.cbApplyToAll, False)
        Me.cbApplyToAll.Size = New System.Drawing.Size(383, 20)
        Me.cbApplyToAll.TabIndex = 23
        Me.cbApplyToAll.Text = "Apply to all strings affected by this operation"
        '
        'Label4
        '
        Me.Label4.AccessibleDescription = ""
        Me.Label4.AccessibleName = ""
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HelpProvider1.SetHelpKeyword(Me.Label4, "")
        Me.HelpProvider1.SetHelpString(Me.Label4, "")
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(8, 176)
        Me.Label4.Name = "Label4"
        Me.HelpProvider1.SetShowHelp(Me.Label4, False)
        Me.Label4.Size = New System.Drawing.Size(572, 14)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "Locations where the string is used. (Edited location with grey background)."
        '
        'btCancel
        '
        Me.btCancel.AccessibleDescription = ""
        Me.btCancel.AccessibleName = ""
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.HelpProvider1.SetHelpKeyword(Me.btCancel, "")
        Me.HelpProvider1.SetHelpString(Me.btCancel, "")
        Me.btCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btCancel.Location = New System.Drawing.Point(589, 200)
        Me.btCancel.Name = "btCancel"
        Me.HelpProvider1.SetShowHelp(Me.btCancel, False)
        Me.btCancel.Size = New System.Drawing.Size(174, 56)
        Me.btCancel.TabIndex = 20
        Me.btCancel.Text = "Cancel"
        '
        'btSingle
        '
        Me.btSingle.AccessibleDescription = ""
        Me.btSingle.AccessibleName = ""
        Me.btSingle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btSingle.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btSingle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.HelpProvider1.SetHelpKeyword(Me.btSingle, "")
        Me.HelpProvider1.SetHelpString(Me.btSingle, "")
        Me.btSingle.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btSingle.Location = New System.Drawing.Point(589, 72)
        Me.btSingle.Name = "btSingle"
        Me.HelpProvider1.SetShowHelp(Me.btSingle, False)
        Me.btSingle.Size = New System.Drawing.Size(174, 56)
        Me.btSingle.TabIndex = 19
        Me.btSingle.Text = "Apply to edited text only"
        '
        'btHelp
        '
        Me.btHelp.AccessibleDescription = ""
        Me.btHelp.AccessibleName = ""
        Me.btHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btHelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.HelpProvider1.SetHelpKeyword(Me.btHelp, "")
        Me.HelpProvider1.SetHelpString(Me.btHelp, "")
        Me.btHelp.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btHelp.Location = New System.Drawing.Point(589, 450)
        Me.btHelp.Name = "btHelp"
        Me.HelpProvider1.SetShowHelp(Me.btHelp, False)
        Me.btHelp.Size = New System.Drawing.Size(174, 56)
        Me.btHelp.TabIndex = 21
        Me.btHelp.Text = "Help"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'btAll
        '
        Me.btAll.AccessibleDescription = ""
        Me.btAll.AccessibleName = ""
        Me.btAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btAll.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.HelpProvider1.SetHelpKeyword(Me.btAll, "")
        Me.HelpProvider1.SetHelpString(Me.btAll, "")
        Me.btAll.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btAll.Location = New System.Drawing.Point(589, 8)
        Me.btAll.Name = "btAll"
        Me.HelpProvider1.SetShowHelp(Me.btAll, False)
        Me.btAll.Size = New System.Drawing.Size(174, 56)
        Me.btAll.TabIndex = 18
        Me.btAll.Text = "Apply to all"
        '
        'lblInfoLine2
        '
        Me.lblInfoLine2.AccessibleDescription = ""
        Me.lblInfoLine2.AccessibleName = ""
        Me.lblInfoLine2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfoLine2.Font = New System.Drawing.Font("Arial", 10.2!)
        Me.HelpProvider1.SetHelpKeyword(Me.lblInfoLine2, "")
        Me.HelpProvider1.SetHelpString(Me.lblInfoLine2, "")
        Me.lblInfoLine2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblInfoLine2.Location = New System.Drawing.Point(8, 63)
        Me.lblInfoLine2.Name = "lblInfoLine2"
        Me.HelpProvider1.SetShowHelp(Me.lblInfoLine2, False)
        Me.lblInfoLine2.Size = New System.Drawing.Size(520, 21)
        Me.lblInfoLine2.TabIndex = 17
        Me.lblInfoLine2.Text = "Should the new text be used at all of these locations?"
        '
        'lblInfoLine1
        '
        Me.lblInfoLine1.AccessibleDescription = ""
        Me.lblInfoLine1.AccessibleName = ""
        Me.lblInfoLine1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfoLine1.Font = New System.Drawing.Font("Arial", 10.2!)
        Me.HelpProvider1.SetHelpKeyword(Me.lblInfoLine1, "")
        Me.HelpProvider1.SetHelpString(Me.lblInfoLine1, "")
        Me.lblInfoLine1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblInfoLine1.Location = New System.Drawing.Point(8, 43)
        Me.lblInfoLine1.Name = "lblInfoLine1"
        Me.HelpProvider1.SetShowHelp(Me.lblInfoLine1, False)
        Me.lblInfoLine1.Size = New System.Drawing.Size(520, 20)
        Me.lblInfoLine1.TabIndex = 16
        Me.lblInfoLine1.Text = "The string that you have edited is used at multiple locations in the project."
        '
        'Label1
        '
        Me.Label1.AccessibleDescription = ""
        Me.Label1.AccessibleName = ""
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!)
        Me.HelpProvider1.SetHelpKeyword(Me.Label1, "")
        Me.HelpProvider1.SetHelpString(Me.Label1, "")
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.HelpProvider1.SetShowHelp(Me.Label1, False)
        Me.Label1.Size = New System.Drawing.Size(406, 35)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "String is used repeatedly"
        '
        'btSelected
        '
        Me.btSelected.AccessibleDescription = ""
        Me.btSelected.AccessibleName = ""
        Me.btSelected.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btSelected.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btSelected.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.HelpProvider1.SetHelpKeyword(Me.btSelected, "")
        Me.HelpProvider1.SetHelpString(Me.btSelected, "")
        Me.btSelected.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btSelected.Location = New System.Drawing.Point(589, 136)
        Me.btSelected.Name = "btSelected"
        Me.HelpProvider1.SetShowHelp(Me.btSelected, False)
        Me.btSelected.Size = New System.Drawing.Size(174, 56)
        Me.btSelected.TabIndex = 29
        Me.btSelected.Text = "Apply to selected texts"
        '
        'lblLanguageCaption
        '
        Me.lblLanguageCaption.AccessibleDescription = ""
        Me.lblLanguageCaption.AccessibleName = ""
        Me.HelpProvider1.SetHelpKeyword(Me.lblLanguageCaption, "")
        Me.HelpProvider1.SetHelpString(Me.lblLanguageCaption, "")
        Me.lblLanguageCaption.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblLanguageCaption.Location = New System.Drawing.Point(8, 100)
        Me.lblLanguageCaption.Name = "lblLanguageCaption"
        Me.HelpProvider1.SetShowHelp(Me.lblLanguageCaption, False)
        Me.lblLanguageCaption.Size = New System.Drawing.Size(68, 16)
        Me.lblLanguageCaption.TabIndex = 30
        Me.lblLanguageCaption.Text = "Edited:"
        '
        'lblLanguage
        '
        Me.lblLanguage.AccessibleDescription = ""
        Me.lblLanguage.AccessibleName = ""
        Me.lblLanguage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLanguage.BackColor = System.Drawing.SystemColors.Control
        Me.lblLanguage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider1.SetHelpKeyword(Me.lblLanguage, "")
        Me.HelpProvider1.SetHelpString(Me.lblLanguage, "")
        Me.lblLanguage.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblLanguage.Location = New System.Drawing.Point(76, 96)
        Me.lblLanguage.Name = "lblLanguage"
        Me.HelpProvider1.SetShowHelp(Me.lblLanguage, False)
        Me.lblLanguage.Size = New System.Drawing.Size(504, 20)
        Me.lblLanguage.TabIndex = 31
        '
        'dgvUsage
        '
        Me.dgvUsage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvUsage.AutoGenerateColumns = False
        Me.dgvUsage.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvUsage.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvUsage.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSelected, Me.colProject, Me.colType, Me.colComponent, Me.colLocation})
        Me.dgvUsage.DataSource = Me.bsMultipleUsageItem
        Me.dgvUsage.Location = New System.Drawing.Point(12, 192)
        Me.dgvUsage.Name = "dgvUsage"
        Me.dgvUsage.RowHeadersVisible = False
        Me.dgvUsage.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvUsage.Size = New System.Drawing.Size(568, 290)
        Me.dgvUsage.TabIndex = 28
        '
        'bsMultipleUsageItem
        '
        Me.bsMultipleUsageItem.AllowNew = False
        Me.bsMultipleUsageItem.DataSource = GetType(MultiLang.clsMultipleUsageItem)
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn1.HeaderText = "Type"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn2.HeaderText = "Component"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn3.HeaderText = "Location"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        '
        'colSelected
        '
        Me.colSelected.DataPropertyName = "ECBVal"
        Me.colSelected.HeaderText = ""
        Me.colSelected.ImageChecked = CType(resources.GetObject("colSelected.ImageChecked"), System.Drawing.Icon)
        Me.colSelected.ImageFalse = CType(resources.GetObject("colSelected.ImageFalse"), System.Drawing.Icon)
        Me.colSelected.ImageTrue = CType(resources.GetObject("colSelected.ImageTrue"), System.Drawing.Icon)
        Me.colSelected.ImageUnchecked = CType(resources.GetObject("colSelected.ImageUnchecked"), System.Drawing.Icon)
        Me.colSelected.MinimumWidth = 25
        Me.colSelected.Name = "colSelected"
        Me.colSelected.ReadOnly = True
        Me.colSelected.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colSelected.Width = 25
        '
        'colProject
        '
        Me.colProject.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colProject.DataPropertyName = "ProjectName"
        Me.colProject.HeaderText = "Project"
        Me.colProject.Name = "colProject"
        Me.colProject.ReadOnly = True
        '
        'colType
        '
        Me.colType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colType.DataPropertyName = "Type"
        Me.colType.HeaderText = "Type"
        Me.colType.Name = "colType"
        Me.colType.ReadOnly = True
        '
        'colComponent
        '
        Me.colComponent.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colComponent.DataPropertyName = "Component"
        Me.colComponent.HeaderText = "Component"
        Me.colComponent.Name = "colComponent"
        Me.colComponent.ReadOnly = True
        '
        'colLocation
        '
        Me.colLocation.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colLocation.DataPropertyName = "Location"
        Me.colLocation.HeaderText = "Location"
        Me.colLocation.Name = "colLocation"
        Me.colLocation.ReadOnly = True
        '
        'frmMultipleUsage2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(768, 512)
        Me.Controls.Add(Me.lblLanguage)
        Me.Controls.Add(Me.lblLanguageCaption)
        Me.Controls.Add(Me.btSelected)
        Me.Controls.Add(Me.dgvUsage)
        Me.Controls.Add(Me.lblNewText)
        Me.Controls.Add(Me.lblNewTextCaption)
        Me.Controls.Add(Me.cbApplyToAll)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btSingle)
        Me.Controls.Add(Me.btHelp)
        Me.Controls.Add(Me.btAll)
        Me.Controls.Add(Me.lblInfoLine2)
        Me.Controls.Add(Me.lblInfoLine1)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMultipleUsage2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Multi-Language"
        CType(Me.dgvUsage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsMultipleUsageItem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents lblNewText As System.Windows.Forms.Label
    Friend WithEvents lblNewTextCaption As System.Windows.Forms.Label
    Friend WithEvents cbApplyToAll As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents btSingle As System.Windows.Forms.Button
    Friend WithEvents btHelp As System.Windows.Forms.Button
    Friend WithEvents btAll As System.Windows.Forms.Button
    Friend WithEvents lblInfoLine2 As System.Windows.Forms.Label
    Friend WithEvents lblInfoLine1 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dgvUsage As System.Windows.Forms.DataGridView
    Friend WithEvents bsMultipleUsageItem As System.Windows.Forms.BindingSource
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btSelected As System.Windows.Forms.Button
    Friend WithEvents lblLanguageCaption As System.Windows.Forms.Label
    Friend WithEvents lblLanguage As System.Windows.Forms.Label
    Friend WithEvents colSelected As MultiLang.clsDgvExtendedCheckboxColumn
    Friend WithEvents colProject As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComponent As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLocation As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
