<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProjectProperties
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

    Friend WithEvents gbLocalize As System.Windows.Forms.GroupBox
    Friend WithEvents cbSupportControls As System.Windows.Forms.CheckBox
    Friend WithEvents cbSupportSourceCode As System.Windows.Forms.CheckBox
    Friend WithEvents gbSourceCode As System.Windows.Forms.GroupBox
    Friend WithEvents rbMlString As System.Windows.Forms.RadioButton
    Friend WithEvents rbNamedResources As System.Windows.Forms.RadioButton
    Friend WithEvents rbLocalizer As System.Windows.Forms.RadioButton
    Friend WithEvents gbResources As System.Windows.Forms.GroupBox
    Friend WithEvents rbNativeSupport As System.Windows.Forms.RadioButton
    Friend WithEvents rbAlternativeSupport As System.Windows.Forms.RadioButton
    Friend WithEvents cbGenerateMultilangResx As System.Windows.Forms.CheckBox
    Friend WithEvents cbResxForOriginalLang As System.Windows.Forms.CheckBox
    Friend WithEvents gbUnmanaged As System.Windows.Forms.GroupBox
    Friend WithEvents cbMfcPerLanguageRcFile As System.Windows.Forms.CheckBox
    Friend WithEvents cbMfcSatForOriginalLang As System.Windows.Forms.CheckBox
    Friend WithEvents lblMlHide As System.Windows.Forms.Label
    Friend WithEvents txtMlHide As System.Windows.Forms.TextBox
    Friend WithEvents btHelp As System.Windows.Forms.Button
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ClsProjectBindingSource As System.Windows.Forms.BindingSource

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.gbLocalize = New System.Windows.Forms.GroupBox()
        Me.cbSupportControls = New System.Windows.Forms.CheckBox()
        Me.cbSupportSourceCode = New System.Windows.Forms.CheckBox()
        Me.gbSourceCode = New System.Windows.Forms.GroupBox()
        Me.rbMlString = New System.Windows.Forms.RadioButton()
        Me.rbNamedResources = New System.Windows.Forms.RadioButton()
        Me.rbLocalizer = New System.Windows.Forms.RadioButton()
        Me.gbResources = New System.Windows.Forms.GroupBox()
        Me.rbNativeSupport = New System.Windows.Forms.RadioButton()
        Me.rbAlternativeSupport = New System.Windows.Forms.RadioButton()
        Me.cbGenerateMultilangResx = New System.Windows.Forms.CheckBox()
        Me.cbResxForOriginalLang = New System.Windows.Forms.CheckBox()
        Me.gbUnmanaged = New System.Windows.Forms.GroupBox()
        Me.cbMfcPerLanguageRcFile = New System.Windows.Forms.CheckBox()
        Me.cbMfcSatForOriginalLang = New System.Windows.Forms.CheckBox()
        Me.lblMlHide = New System.Windows.Forms.Label()
        Me.txtMlHide = New System.Windows.Forms.TextBox()
        Me.btHelp = New System.Windows.Forms.Button()
        Me.btOK = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ClsProjectBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gbLocalize.SuspendLayout()
        Me.gbSourceCode.SuspendLayout()
        Me.gbResources.SuspendLayout()
        Me.gbUnmanaged.SuspendLayout()
        CType(Me.ClsProjectBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbLocalize
        '
        Me.gbLocalize.Controls.Add(Me.cbSupportControls)
        Me.gbLocalize.Controls.Add(Me.cbSupportSourceCode)
        Me.gbLocalize.Location = New System.Drawing.Point(12, 12)
        Me.gbLocalize.Name = "gbLocalize"
        Me.gbLocalize.Size = New System.Drawing.Size(400, 72)
        Me.gbLocalize.TabIndex = 0
        Me.gbLocalize.TabStop = False
        Me.gbLocalize.Text = "Localize"
        '
        'cbSupportControls
        '
        Me.cbSupportControls.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ClsProjectBindingSource, "SupportControls", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbSupportControls.Location = New System.Drawing.Point(10, 20)
        Me.cbSupportControls.Name = "cbSupportControls"
        Me.cbSupportControls.Size = New System.Drawing.Size(380, 20)
        Me.cbSupportControls.TabIndex = 1
        Me.cbSupportControls.Text = "Controls"
        '
        'cbSupportSourceCode
        '
        Me.cbSupportSourceCode.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ClsProjectBindingSource, "SupportSourceCode", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbSupportSourceCode.Location = New System.Drawing.Point(10, 44)
        Me.cbSupportSourceCode.Name = "cbSupportSourceCode"
        Me.cbSupportSourceCode.Size = New System.Drawing.Size(380, 20)
        Me.cbSupportSourceCode.TabIndex = 2
        Me.cbSupportSourceCode.Text = "Source code"
        '
        'gbSourceCode
        '
        Me.gbSourceCode.Controls.Add(Me.rbMlString)
        Me.gbSourceCode.Controls.Add(Me.rbNamedResources)
        Me.gbSourceCode.Controls.Add(Me.rbLocalizer)
        Me.gbSourceCode.Location = New System.Drawing.Point(12, 90)
        Me.gbSourceCode.Name = "gbSourceCode"
        Me.gbSourceCode.Size = New System.Drawing.Size(400, 96)
        Me.gbSourceCode.TabIndex = 3
        Me.gbSourceCode.TabStop = False
        Me.gbSourceCode.Text = "Texts in the source code"
        '
        'rbMlString
        '
        Me.rbMlString.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ClsProjectBindingSource, "UseMlString", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rbMlString.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.ClsProjectBindingSource, "UseMLStringEnabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rbMlString.Location = New System.Drawing.Point(10, 20)
        Me.rbMlString.Name = "rbMlString"
        Me.rbMlString.Size = New System.Drawing.Size(380, 20)
        Me.rbMlString.TabIndex = 4
        Me.rbMlString.Text = "Call ml_string()"
        '
        'rbNamedResources
        '
        Me.rbNamedResources.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ClsProjectBindingSource, "UseNamedResources", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rbNamedResources.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.ClsProjectBindingSource, "UseNamedResourcesEnabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rbNamedResources.Location = New System.Drawing.Point(10, 44)
        Me.rbNamedResources.Name = "rbNamedResources"
        Me.rbNamedResources.Size = New System.Drawing.Size(380, 20)
        Me.rbNamedResources.TabIndex = 5
        Me.rbNamedResources.Text = "Named resources"
        '
        'rbLocalizer
        '
        Me.rbLocalizer.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ClsProjectBindingSource, "UseLocalizer", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rbLocalizer.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.ClsProjectBindingSource, "UseLocalizerEnabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rbLocalizer.Location = New System.Drawing.Point(10, 68)
        Me.rbLocalizer.Name = "rbLocalizer"
        Me.rbLocalizer.Size = New System.Drawing.Size(380, 20)
        Me.rbLocalizer.TabIndex = 6
        Me.rbLocalizer.Text = "String localizer"
        '
        'gbResources
        '
        Me.gbResources.Controls.Add(Me.rbNativeSupport)
        Me.gbResources.Controls.Add(Me.rbAlternativeSupport)
        Me.gbResources.Controls.Add(Me.cbGenerateMultilangResx)
        Me.gbResources.Controls.Add(Me.cbResxForOriginalLang)
        Me.gbResources.Location = New System.Drawing.Point(12, 192)
        Me.gbResources.Name = "gbResources"
        Me.gbResources.Size = New System.Drawing.Size(400, 120)
        Me.gbResources.TabIndex = 7
        Me.gbResources.TabStop = False
        Me.gbResources.Text = "Resources"
        '
        'rbNativeSupport
        '
        Me.rbNativeSupport.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ClsProjectBindingSource, "NativeSupport", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rbNativeSupport.Location = New System.Drawing.Point(10, 20)
        Me.rbNativeSupport.Name = "rbNativeSupport"
        Me.rbNativeSupport.Size = New System.Drawing.Size(380, 20)
        Me.rbNativeSupport.TabIndex = 8
        Me.rbNativeSupport.Text = "Standard .NET localization"
        '
        'rbAlternativeSupport
        '
        Me.rbAlternativeSupport.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ClsProjectBindingSource, "AlternativeSupport", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rbAlternativeSupport.Location = New System.Drawing.Point(10, 44)
        Me.rbAlternativeSupport.Name = "rbAlternativeSupport"
        Me.rbAlternativeSupport.Size = New System.Drawing.Size(380, 20)
        Me.rbAlternativeSupport.TabIndex = 9
        Me.rbAlternativeSupport.Text = "Alternative runtime support"
        '
        'cbGenerateMultilangResx
        '
        Me.cbGenerateMultilangResx.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ClsProjectBindingSource, "GenerateMultilangResx", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbGenerateMultilangResx.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.ClsProjectBindingSource, "GenerateMultilangResxEnabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbGenerateMultilangResx.Location = New System.Drawing.Point(10, 68)
        Me.cbGenerateMultilangResx.Name = "cbGenerateMultilangResx"
        Me.cbGenerateMultilangResx.Size = New System.Drawing.Size(380, 20)
        Me.cbGenerateMultilangResx.TabIndex = 10
        Me.cbGenerateMultilangResx.Text = "Generate MultiLang.resx files"
        '
        'cbResxForOriginalLang
        '
        Me.cbResxForOriginalLang.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ClsProjectBindingSource, "ResxForOriginalLang", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbResxForOriginalLang.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.ClsProjectBindingSource, "ResxForOriginalLangEnabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbResxForOriginalLang.Location = New System.Drawing.Point(10, 92)
        Me.cbResxForOriginalLang.Name = "cbResxForOriginalLang"
        Me.cbResxForOriginalLang.Size = New System.Drawing.Size(380, 20)
        Me.cbResxForOriginalLang.TabIndex = 11
        Me.cbResxForOriginalLang.Text = "Resource files for the original language"
        '
        'gbUnmanaged
        '
        Me.gbUnmanaged.Controls.Add(Me.cbMfcPerLanguageRcFile)
        Me.gbUnmanaged.Controls.Add(Me.cbMfcSatForOriginalLang)
        Me.gbUnmanaged.Location = New System.Drawing.Point(12, 318)
        Me.gbUnmanaged.Name = "gbUnmanaged"
        Me.gbUnmanaged.Size = New System.Drawing.Size(400, 72)
        Me.gbUnmanaged.TabIndex = 12
        Me.gbUnmanaged.TabStop = False
        Me.gbUnmanaged.Text = "Unmanaged projects"
        '
        'cbMfcPerLanguageRcFile
        '
        Me.cbMfcPerLanguageRcFile.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ClsProjectBindingSource, "MfcPerLanguageRcFile", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbMfcPerLanguageRcFile.Location = New System.Drawing.Point(10, 20)
        Me.cbMfcPerLanguageRcFile.Name = "cbMfcPerLanguageRcFile"
        Me.cbMfcPerLanguageRcFile.Size = New System.Drawing.Size(380, 20)
        Me.cbMfcPerLanguageRcFile.TabIndex = 13
        Me.cbMfcPerLanguageRcFile.Text = "One .rc file per language"
        '
        'cbMfcSatForOriginalLang
        '
        Me.cbMfcSatForOriginalLang.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ClsProjectBindingSource, "MfcSatForOriginalLang", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbMfcSatForOriginalLang.Location = New System.Drawing.Point(10, 44)
        Me.cbMfcSatForOriginalLang.Name = "cbMfcSatForOriginalLang"
        Me.cbMfcSatForOriginalLang.Size = New System.Drawing.Size(380, 20)
        Me.cbMfcSatForOriginalLang.TabIndex = 14
        Me.cbMfcSatForOriginalLang.Text = "Satellite DLL for the original language"
        '
        'lblMlHide
        '
        Me.lblMlHide.Location = New System.Drawing.Point(12, 400)
        Me.lblMlHide.Name = "lblMlHide"
        Me.lblMlHide.Size = New System.Drawing.Size(200, 18)
        Me.lblMlHide.TabIndex = 15
        Me.lblMlHide.Text = "Comment that hides a line:"
        '
        'txtMlHide
        '
        Me.txtMlHide.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ClsProjectBindingSource, "MlHideCommentString", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtMlHide.Location = New System.Drawing.Point(216, 397)
        Me.txtMlHide.Name = "txtMlHide"
        Me.txtMlHide.Size = New System.Drawing.Size(196, 20)
        Me.txtMlHide.TabIndex = 16
        '
        'btHelp
        '
        Me.btHelp.Location = New System.Drawing.Point(12, 430)
        Me.btHelp.Name = "btHelp"
        Me.btHelp.Size = New System.Drawing.Size(112, 28)
        Me.btHelp.TabIndex = 17
        Me.btHelp.Text = "Help"
        '
        'btOK
        '
        Me.btOK.Location = New System.Drawing.Point(182, 430)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(112, 28)
        Me.btOK.TabIndex = 18
        Me.btOK.Text = "OK"
        '
        'btCancel
        '
        Me.btCancel.Location = New System.Drawing.Point(300, 430)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(112, 28)
        Me.btCancel.TabIndex = 19
        Me.btCancel.Text = "Cancel"
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'ClsProjectBindingSource
        '
        Me.ClsProjectBindingSource.DataSource = GetType(MultiLang.clsProject)
        '
        'frmProjectProperties
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(424, 468)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.btHelp)
        Me.Controls.Add(Me.txtMlHide)
        Me.Controls.Add(Me.lblMlHide)
        Me.Controls.Add(Me.gbUnmanaged)
        Me.Controls.Add(Me.gbResources)
        Me.Controls.Add(Me.gbSourceCode)
        Me.Controls.Add(Me.gbLocalize)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider1.SetHelpKeyword(Me, "Project_Properties.htm")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProjectProperties"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Project Properties"
        Me.gbLocalize.ResumeLayout(False)
        Me.gbSourceCode.ResumeLayout(False)
        Me.gbResources.ResumeLayout(False)
        Me.gbUnmanaged.ResumeLayout(False)
        CType(Me.ClsProjectBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
