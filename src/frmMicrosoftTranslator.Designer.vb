<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMicrosoftTranslator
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMicrosoftTranslator))
		Me.lblTitle = New System.Windows.Forms.Label()
		Me.dgvLanguages = New System.Windows.Forms.DataGridView()
		Me.Selected = New MultiLang.clsDgvCheckboxColumn()
		Me.colVisibleName = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colIetfTag = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colSupported = New MultiLang.clsDgvBooleanColumn()
		Me.btHelp = New System.Windows.Forms.Button()
		Me.btCancel = New System.Windows.Forms.Button()
		Me.btOK = New System.Windows.Forms.Button()
		Me.btLangInvert = New System.Windows.Forms.Button()
		Me.btLangNone = New System.Windows.Forms.Button()
		Me.btLangAll = New System.Windows.Forms.Button()
		Me.ClsDgvCheckboxColumn1 = New MultiLang.clsDgvCheckboxColumn()
		Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.ClsDgvBooleanColumn1 = New MultiLang.clsDgvBooleanColumn()
		Me.lblStatus = New System.Windows.Forms.Label()
		CType(Me.dgvLanguages, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'lblTitle
		'
		Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblTitle.BackColor = System.Drawing.SystemColors.Info
		Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lblTitle.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblTitle.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.lblTitle.Location = New System.Drawing.Point(4, 4)
		Me.lblTitle.Name = "lblTitle"
		Me.lblTitle.Size = New System.Drawing.Size(508, 33)
		Me.lblTitle.TabIndex = 2
		Me.lblTitle.Text = "Online Translation"
		Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'dgvLanguages
		'
		Me.dgvLanguages.AllowUserToAddRows = False
		Me.dgvLanguages.AllowUserToDeleteRows = False
		Me.dgvLanguages.AllowUserToResizeRows = False
		Me.dgvLanguages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dgvLanguages.BackgroundColor = System.Drawing.SystemColors.Window
		Me.dgvLanguages.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.dgvLanguages.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgvLanguages.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Selected, Me.colVisibleName, Me.colIetfTag, Me.colSupported})
		Me.dgvLanguages.Location = New System.Drawing.Point(12, 74)
		Me.dgvLanguages.Name = "dgvLanguages"
		Me.dgvLanguages.RowHeadersVisible = False
		Me.dgvLanguages.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
		Me.dgvLanguages.Size = New System.Drawing.Size(492, 300)
		Me.dgvLanguages.TabIndex = 43
		'
		'Selected
		'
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
		'colVisibleName
		'
		Me.colVisibleName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colVisibleName.DataPropertyName = "VisibleName"
		Me.colVisibleName.HeaderText = "Language"
		Me.colVisibleName.Name = "colVisibleName"
		Me.colVisibleName.ReadOnly = True
		'
		'colIetfTag
		'
		Me.colIetfTag.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colIetfTag.DataPropertyName = "IetfTag"
		Me.colIetfTag.HeaderText = "IETF Tag"
		Me.colIetfTag.Name = "colIetfTag"
		Me.colIetfTag.ReadOnly = True
		'
		'colSupported
		'
		Me.colSupported.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colSupported.DataPropertyName = "MicrosoftTranslatorSupport"
		Me.colSupported.FillWeight = 50.0!
		Me.colSupported.HeaderText = "Supported"
		Me.colSupported.ImageFalse = CType(resources.GetObject("colSupported.ImageFalse"), System.Drawing.Icon)
		Me.colSupported.ImageTrue = CType(resources.GetObject("colSupported.ImageTrue"), System.Drawing.Icon)
		Me.colSupported.MinimumWidth = 21
		Me.colSupported.Name = "colSupported"
		Me.colSupported.ReadOnly = True
		Me.colSupported.ShowRightBorder = True
		'
		'btHelp
		'
		Me.btHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.btHelp.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btHelp.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.btHelp.Location = New System.Drawing.Point(12, 399)
		Me.btHelp.Name = "btHelp"
		Me.btHelp.Size = New System.Drawing.Size(96, 32)
		Me.btHelp.TabIndex = 46
		Me.btHelp.Text = "Help"
		'
		'btCancel
		'
		Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btCancel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.btCancel.Location = New System.Drawing.Point(304, 399)
		Me.btCancel.Name = "btCancel"
		Me.btCancel.Size = New System.Drawing.Size(96, 32)
		Me.btCancel.TabIndex = 45
		Me.btCancel.Text = "Cancel"
		'
		'btOK
		'
		Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.btOK.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.btOK.Location = New System.Drawing.Point(408, 399)
		Me.btOK.Name = "btOK"
		Me.btOK.Size = New System.Drawing.Size(96, 32)
		Me.btOK.TabIndex = 44
		Me.btOK.Text = "OK"
		'
		'btLangInvert
		'
		Me.btLangInvert.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btLangInvert.Image = Global.MultiLang.ProjectResources.ToggleSelection
		Me.btLangInvert.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.btLangInvert.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.btLangInvert.Location = New System.Drawing.Point(206, 44)
		Me.btLangInvert.Name = "btLangInvert"
		Me.btLangInvert.Size = New System.Drawing.Size(90, 24)
		Me.btLangInvert.TabIndex = 49
		Me.btLangInvert.Text = "Invert"
		'
		'btLangNone
		'
		Me.btLangNone.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btLangNone.Image = Global.MultiLang.ProjectResources.SelectNone
		Me.btLangNone.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.btLangNone.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.btLangNone.Location = New System.Drawing.Point(110, 44)
		Me.btLangNone.Name = "btLangNone"
		Me.btLangNone.Size = New System.Drawing.Size(90, 24)
		Me.btLangNone.TabIndex = 48
		Me.btLangNone.Text = "None"
		'
		'btLangAll
		'
		Me.btLangAll.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btLangAll.Image = Global.MultiLang.ProjectResources.selectall
		Me.btLangAll.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.btLangAll.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.btLangAll.Location = New System.Drawing.Point(14, 44)
		Me.btLangAll.Name = "btLangAll"
		Me.btLangAll.Size = New System.Drawing.Size(90, 24)
		Me.btLangAll.TabIndex = 47
		Me.btLangAll.Text = "All"
		'
		'ClsDgvCheckboxColumn1
		'
		Me.ClsDgvCheckboxColumn1.DataPropertyName = "Selected"
		Me.ClsDgvCheckboxColumn1.HeaderText = ""
		Me.ClsDgvCheckboxColumn1.ImageChecked = CType(resources.GetObject("ClsDgvCheckboxColumn1.ImageChecked"), System.Drawing.Icon)
		Me.ClsDgvCheckboxColumn1.ImageUnchecked = CType(resources.GetObject("ClsDgvCheckboxColumn1.ImageUnchecked"), System.Drawing.Icon)
		Me.ClsDgvCheckboxColumn1.MinimumWidth = 21
		Me.ClsDgvCheckboxColumn1.Name = "ClsDgvCheckboxColumn1"
		Me.ClsDgvCheckboxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
		Me.ClsDgvCheckboxColumn1.ShowRightBorder = False
		Me.ClsDgvCheckboxColumn1.Width = 21
		'
		'DataGridViewTextBoxColumn1
		'
		Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.DataGridViewTextBoxColumn1.DataPropertyName = "VisibleName"
		Me.DataGridViewTextBoxColumn1.HeaderText = "Language"
		Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
		Me.DataGridViewTextBoxColumn1.ReadOnly = True
		'
		'DataGridViewTextBoxColumn2
		'
		Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.DataGridViewTextBoxColumn2.DataPropertyName = "IetfTag"
		Me.DataGridViewTextBoxColumn2.HeaderText = "IETF Tag"
		Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
		Me.DataGridViewTextBoxColumn2.ReadOnly = True
		'
		'ClsDgvBooleanColumn1
		'
		Me.ClsDgvBooleanColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.ClsDgvBooleanColumn1.DataPropertyName = "MicrosoftTranslatorSupport"
		Me.ClsDgvBooleanColumn1.FillWeight = 50.0!
		Me.ClsDgvBooleanColumn1.HeaderText = "Supported"
		Me.ClsDgvBooleanColumn1.ImageFalse = CType(resources.GetObject("ClsDgvBooleanColumn1.ImageFalse"), System.Drawing.Icon)
		Me.ClsDgvBooleanColumn1.ImageTrue = CType(resources.GetObject("ClsDgvBooleanColumn1.ImageTrue"), System.Drawing.Icon)
		Me.ClsDgvBooleanColumn1.MinimumWidth = 21
		Me.ClsDgvBooleanColumn1.Name = "ClsDgvBooleanColumn1"
		Me.ClsDgvBooleanColumn1.ReadOnly = True
		Me.ClsDgvBooleanColumn1.ShowRightBorder = True
		'
		'lblStatus
		'
		Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lblStatus.Location = New System.Drawing.Point(12, 377)
		Me.lblStatus.Name = "lblStatus"
		Me.lblStatus.Size = New System.Drawing.Size(492, 19)
		Me.lblStatus.TabIndex = 50
		'
		'frmMicrosoftTranslator
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(516, 443)
		Me.Controls.Add(Me.lblStatus)
		Me.Controls.Add(Me.btLangInvert)
		Me.Controls.Add(Me.btLangNone)
		Me.Controls.Add(Me.btLangAll)
		Me.Controls.Add(Me.btHelp)
		Me.Controls.Add(Me.btCancel)
		Me.Controls.Add(Me.btOK)
		Me.Controls.Add(Me.dgvLanguages)
		Me.Controls.Add(Me.lblTitle)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "frmMicrosoftTranslator"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Online Translation"
		CType(Me.dgvLanguages, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents lblTitle As System.Windows.Forms.Label
	Friend WithEvents dgvLanguages As System.Windows.Forms.DataGridView
	Friend WithEvents btHelp As System.Windows.Forms.Button
	Friend WithEvents btCancel As System.Windows.Forms.Button
	Friend WithEvents btOK As System.Windows.Forms.Button
	Friend WithEvents btLangInvert As System.Windows.Forms.Button
	Friend WithEvents btLangNone As System.Windows.Forms.Button
	Friend WithEvents btLangAll As System.Windows.Forms.Button
	Friend WithEvents Selected As MultiLang.clsDgvCheckboxColumn
	Friend WithEvents colVisibleName As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents colIetfTag As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents colSupported As MultiLang.clsDgvBooleanColumn
  Friend WithEvents ClsDgvCheckboxColumn1 As MultiLang.clsDgvCheckboxColumn
  Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents ClsDgvBooleanColumn1 As MultiLang.clsDgvBooleanColumn
	Friend WithEvents lblStatus As System.Windows.Forms.Label

End Class
