<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectLanguageFromRcFile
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelectLanguageFromRcFile))
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.dgvLanguages = New System.Windows.Forms.DataGridView()
        Me.btOK = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.cbSupportSourceCode = New System.Windows.Forms.CheckBox()
        Me.cbSupportControls = New System.Windows.Forms.CheckBox()
        Me.gbBasicSupportOptions = New System.Windows.Forms.GroupBox()
        Me.lblBasicOptionInfo = New System.Windows.Forms.Label()
        Me.gbOriginalLanguage = New System.Windows.Forms.GroupBox()
        Me.VisibleNameDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IetfTagDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.bsMyCultureInfo = New System.Windows.Forms.BindingSource(Me.components)
        Me.gbSupportOptions = New System.Windows.Forms.GroupBox()
        Me.cbGenerateSatelliteDlls = New System.Windows.Forms.CheckBox()
        Me.cbMfcSatForOriginalLanguage = New System.Windows.Forms.CheckBox()
        Me.cbMfcPerLanguageRcFile = New System.Windows.Forms.CheckBox()
        Me.cbMfcSatelliteDlls = New System.Windows.Forms.CheckBox()
        Me.bsClsProject = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.dgvLanguages, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbBasicSupportOptions.SuspendLayout()
        Me.gbOriginalLanguage.SuspendLayout()
        CType(Me.bsMyCultureInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbSupportOptions.SuspendLayout()
        CType(Me.bsClsProject, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(12, 26)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(450, 46)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "The following languages were detected in the .rc file." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Which is the original lang" &
    "uage of the project?"
        '
        'dgvLanguages
        '
        Me.dgvLanguages.AllowUserToAddRows = False
        Me.dgvLanguages.AllowUserToDeleteRows = False
        Me.dgvLanguages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvLanguages.AutoGenerateColumns = False
        Me.dgvLanguages.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvLanguages.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLanguages.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.VisibleNameDataGridViewTextBoxColumn, Me.IetfTagDataGridViewTextBoxColumn})
        Me.dgvLanguages.DataSource = Me.bsMyCultureInfo
        Me.dgvLanguages.Location = New System.Drawing.Point(15, 75)
        Me.dgvLanguages.Name = "dgvLanguages"
        Me.dgvLanguages.ReadOnly = True
        Me.dgvLanguages.RowHeadersVisible = False
        Me.dgvLanguages.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvLanguages.Size = New System.Drawing.Size(438, 212)
        Me.dgvLanguages.TabIndex = 1
        '
        'btOK
        '
        Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btOK.Image = Global.MultiLang.My.Resources.CheckMarkSmall
        Me.btOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btOK.Location = New System.Drawing.Point(123, 610)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(176, 32)
        Me.btOK.TabIndex = 2
        Me.btOK.Text = "OK"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btCancel.Image = Global.MultiLang.My.Resources.redcross
        Me.btCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btCancel.Location = New System.Drawing.Point(305, 610)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(176, 32)
        Me.btCancel.TabIndex = 3
        Me.btCancel.Text = "Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'cbSupportSourceCode
        '
        Me.cbSupportSourceCode.AutoSize = True
        Me.cbSupportSourceCode.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.bsClsProject, "SupportSourceCode", True))
        Me.cbSupportSourceCode.Location = New System.Drawing.Point(249, 56)
        Me.cbSupportSourceCode.Name = "cbSupportSourceCode"
        Me.cbSupportSourceCode.Size = New System.Drawing.Size(128, 17)
        Me.cbSupportSourceCode.TabIndex = 5
        Me.cbSupportSourceCode.Text = "Support Source Code"
        Me.cbSupportSourceCode.UseVisualStyleBackColor = True
        '
        'cbSupportControls
        '
        Me.cbSupportControls.AutoSize = True
        Me.cbSupportControls.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.bsClsProject, "SupportControls", True))
        Me.cbSupportControls.Location = New System.Drawing.Point(249, 24)
        Me.cbSupportControls.Name = "cbSupportControls"
        Me.cbSupportControls.Size = New System.Drawing.Size(77, 17)
        Me.cbSupportControls.TabIndex = 4
        Me.cbSupportControls.Text = "Support UI"
        Me.cbSupportControls.UseVisualStyleBackColor = True
        '
        'gbBasicSupportOptions
        '
        Me.gbBasicSupportOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbBasicSupportOptions.Controls.Add(Me.lblBasicOptionInfo)
        Me.gbBasicSupportOptions.Controls.Add(Me.cbSupportControls)
        Me.gbBasicSupportOptions.Controls.Add(Me.cbSupportSourceCode)
        Me.gbBasicSupportOptions.Location = New System.Drawing.Point(12, 465)
        Me.gbBasicSupportOptions.Name = "gbBasicSupportOptions"
        Me.gbBasicSupportOptions.Size = New System.Drawing.Size(468, 130)
        Me.gbBasicSupportOptions.TabIndex = 6
        Me.gbBasicSupportOptions.TabStop = False
        Me.gbBasicSupportOptions.Text = "Custom Support Options"
        '
        'lblBasicOptionInfo
        '
        Me.lblBasicOptionInfo.BackColor = System.Drawing.SystemColors.Info
        Me.lblBasicOptionInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblBasicOptionInfo.Location = New System.Drawing.Point(16, 24)
        Me.lblBasicOptionInfo.Name = "lblBasicOptionInfo"
        Me.lblBasicOptionInfo.Size = New System.Drawing.Size(219, 88)
        Me.lblBasicOptionInfo.TabIndex = 6
        Me.lblBasicOptionInfo.Text = "UI and Source Code support is core functionality of Multi-Language." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "In almost all " &
    "projects, both options should be selected."
        '
        'gbOriginalLanguage
        '
        Me.gbOriginalLanguage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbOriginalLanguage.Controls.Add(Me.lblTitle)
        Me.gbOriginalLanguage.Controls.Add(Me.dgvLanguages)
        Me.gbOriginalLanguage.Location = New System.Drawing.Point(12, 12)
        Me.gbOriginalLanguage.Name = "gbOriginalLanguage"
        Me.gbOriginalLanguage.Size = New System.Drawing.Size(468, 305)
        Me.gbOriginalLanguage.TabIndex = 7
        Me.gbOriginalLanguage.TabStop = False
        Me.gbOriginalLanguage.Text = "Original Language"
        '
        'VisibleNameDataGridViewTextBoxColumn
        '
        Me.VisibleNameDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.VisibleNameDataGridViewTextBoxColumn.DataPropertyName = "VisibleName"
        Me.VisibleNameDataGridViewTextBoxColumn.HeaderText = "Language"
        Me.VisibleNameDataGridViewTextBoxColumn.Name = "VisibleNameDataGridViewTextBoxColumn"
        Me.VisibleNameDataGridViewTextBoxColumn.ReadOnly = True
        '
        'IetfTagDataGridViewTextBoxColumn
        '
        Me.IetfTagDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.IetfTagDataGridViewTextBoxColumn.DataPropertyName = "IetfTag"
        Me.IetfTagDataGridViewTextBoxColumn.FillWeight = 30.0!
        Me.IetfTagDataGridViewTextBoxColumn.HeaderText = "Tag"
        Me.IetfTagDataGridViewTextBoxColumn.Name = "IetfTagDataGridViewTextBoxColumn"
        Me.IetfTagDataGridViewTextBoxColumn.ReadOnly = True
        '
        'bsMyCultureInfo
        '
        Me.bsMyCultureInfo.DataSource = GetType(MultiLang.MyCultureInfo)
        '
        'gbSupportOptions
        '
        Me.gbSupportOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbSupportOptions.Controls.Add(Me.cbGenerateSatelliteDlls)
        Me.gbSupportOptions.Controls.Add(Me.cbMfcSatForOriginalLanguage)
        Me.gbSupportOptions.Controls.Add(Me.cbMfcPerLanguageRcFile)
        Me.gbSupportOptions.Controls.Add(Me.cbMfcSatelliteDlls)
        Me.gbSupportOptions.Location = New System.Drawing.Point(12, 323)
        Me.gbSupportOptions.Name = "gbSupportOptions"
        Me.gbSupportOptions.Size = New System.Drawing.Size(467, 121)
        Me.gbSupportOptions.TabIndex = 8
        Me.gbSupportOptions.TabStop = False
        Me.gbSupportOptions.Text = "Support Options"
        '
        'cbGenerateSatelliteDlls
        '
        Me.cbGenerateSatelliteDlls.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbGenerateSatelliteDlls.Checked = True
        Me.cbGenerateSatelliteDlls.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbGenerateSatelliteDlls.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.bsClsProject, "GenerateMfcSatelliteDlls", True))
        Me.cbGenerateSatelliteDlls.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cbGenerateSatelliteDlls.Location = New System.Drawing.Point(14, 44)
        Me.cbGenerateSatelliteDlls.Name = "cbGenerateSatelliteDlls"
        Me.cbGenerateSatelliteDlls.Size = New System.Drawing.Size(440, 24)
        Me.cbGenerateSatelliteDlls.TabIndex = 34
        Me.cbGenerateSatelliteDlls.Text = "Generate Satellite Dll projects automatically"
        '
        'cbMfcSatForOriginalLanguage
        '
        Me.cbMfcSatForOriginalLanguage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbMfcSatForOriginalLanguage.Checked = True
        Me.cbMfcSatForOriginalLanguage.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbMfcSatForOriginalLanguage.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.bsClsProject, "MfcSatForOriginalLang", True))
        Me.cbMfcSatForOriginalLanguage.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cbMfcSatForOriginalLanguage.Location = New System.Drawing.Point(14, 88)
        Me.cbMfcSatForOriginalLanguage.Name = "cbMfcSatForOriginalLanguage"
        Me.cbMfcSatForOriginalLanguage.Size = New System.Drawing.Size(440, 24)
        Me.cbMfcSatForOriginalLanguage.TabIndex = 33
        Me.cbMfcSatForOriginalLanguage.Text = "Generate satellite Dll for original language"
        '
        'cbMfcPerLanguageRcFile
        '
        Me.cbMfcPerLanguageRcFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbMfcPerLanguageRcFile.Checked = True
        Me.cbMfcPerLanguageRcFile.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbMfcPerLanguageRcFile.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.bsClsProject, "MfcPerLanguageRcFile", True))
        Me.cbMfcPerLanguageRcFile.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cbMfcPerLanguageRcFile.Location = New System.Drawing.Point(14, 66)
        Me.cbMfcPerLanguageRcFile.Name = "cbMfcPerLanguageRcFile"
        Me.cbMfcPerLanguageRcFile.Size = New System.Drawing.Size(440, 24)
        Me.cbMfcPerLanguageRcFile.TabIndex = 32
        Me.cbMfcPerLanguageRcFile.Text = "Use separate .rc file for each language"
        '
        'cbMfcSatelliteDlls
        '
        Me.cbMfcSatelliteDlls.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbMfcSatelliteDlls.Checked = True
        Me.cbMfcSatelliteDlls.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbMfcSatelliteDlls.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.bsClsProject, "MfcSatelliteDlls", True))
        Me.cbMfcSatelliteDlls.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cbMfcSatelliteDlls.Location = New System.Drawing.Point(14, 22)
        Me.cbMfcSatelliteDlls.Name = "cbMfcSatelliteDlls"
        Me.cbMfcSatelliteDlls.Size = New System.Drawing.Size(440, 24)
        Me.cbMfcSatelliteDlls.TabIndex = 31
        Me.cbMfcSatelliteDlls.Text = "Use Satellite Dlls"
        '
        'bsClsProject
        '
        Me.bsClsProject.DataSource = GetType(MultiLang.clsProject)
        '
        'frmSelectLanguageFromRcFile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(493, 654)
        Me.Controls.Add(Me.gbSupportOptions)
        Me.Controls.Add(Me.gbOriginalLanguage)
        Me.Controls.Add(Me.gbBasicSupportOptions)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSelectLanguageFromRcFile"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select original language from .rc file."
        CType(Me.dgvLanguages, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbBasicSupportOptions.ResumeLayout(False)
        Me.gbBasicSupportOptions.PerformLayout()
        Me.gbOriginalLanguage.ResumeLayout(False)
        CType(Me.bsMyCultureInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbSupportOptions.ResumeLayout(False)
        CType(Me.bsClsProject, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents dgvLanguages As System.Windows.Forms.DataGridView
    Friend WithEvents bsMyCultureInfo As System.Windows.Forms.BindingSource
    Friend WithEvents VisibleNameDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IetfTagDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents cbSupportSourceCode As CheckBox
    Friend WithEvents cbSupportControls As CheckBox
    Friend WithEvents gbBasicSupportOptions As GroupBox
    Friend WithEvents gbOriginalLanguage As GroupBox
    Friend WithEvents lblBasicOptionInfo As Label
    Friend WithEvents gbSupportOptions As GroupBox
    Friend WithEvents cbGenerateSatelliteDlls As CheckBox
    Friend WithEvents cbMfcSatForOriginalLanguage As CheckBox
    Friend WithEvents cbMfcPerLanguageRcFile As CheckBox
    Friend WithEvents cbMfcSatelliteDlls As CheckBox
    Friend WithEvents bsClsProject As System.Windows.Forms.BindingSource
End Class
