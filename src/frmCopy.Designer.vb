<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCopy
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

    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents gbFrom As System.Windows.Forms.GroupBox
    Friend WithEvents rbFromOriginal As System.Windows.Forms.RadioButton
    Friend WithEvents rbFromLanguage As System.Windows.Forms.RadioButton
    Friend WithEvents cboFromLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents gbTo As System.Windows.Forms.GroupBox
    Friend WithEvents rbToLanguage As System.Windows.Forms.RadioButton
    Friend WithEvents cboToLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents rbToAllLanguages As System.Windows.Forms.RadioButton
    Friend WithEvents rbToCurrent As System.Windows.Forms.RadioButton
    Friend WithEvents rbToPreview As System.Windows.Forms.RadioButton
    Friend WithEvents gbScope As System.Windows.Forms.GroupBox
    Friend WithEvents rbThisText As System.Windows.Forms.RadioButton
    Friend WithEvents rbComponent As System.Windows.Forms.RadioButton
    Friend WithEvents rbProject As System.Windows.Forms.RadioButton
    Friend WithEvents rbSolution As System.Windows.Forms.RadioButton
    Friend WithEvents gbKind As System.Windows.Forms.GroupBox
    Friend WithEvents rbControls As System.Windows.Forms.RadioButton
    Friend WithEvents rbSourceCode As System.Windows.Forms.RadioButton
    Friend WithEvents rbResources As System.Windows.Forms.RadioButton
    Friend WithEvents rbAllKinds As System.Windows.Forms.RadioButton
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblText = New System.Windows.Forms.Label()
        Me.gbFrom = New System.Windows.Forms.GroupBox()
        Me.rbFromOriginal = New System.Windows.Forms.RadioButton()
        Me.rbFromLanguage = New System.Windows.Forms.RadioButton()
        Me.cboFromLanguage = New System.Windows.Forms.ComboBox()
        Me.gbTo = New System.Windows.Forms.GroupBox()
        Me.rbToLanguage = New System.Windows.Forms.RadioButton()
        Me.cboToLanguage = New System.Windows.Forms.ComboBox()
        Me.rbToAllLanguages = New System.Windows.Forms.RadioButton()
        Me.rbToCurrent = New System.Windows.Forms.RadioButton()
        Me.rbToPreview = New System.Windows.Forms.RadioButton()
        Me.gbScope = New System.Windows.Forms.GroupBox()
        Me.rbThisText = New System.Windows.Forms.RadioButton()
        Me.rbComponent = New System.Windows.Forms.RadioButton()
        Me.rbProject = New System.Windows.Forms.RadioButton()
        Me.rbSolution = New System.Windows.Forms.RadioButton()
        Me.gbKind = New System.Windows.Forms.GroupBox()
        Me.rbControls = New System.Windows.Forms.RadioButton()
        Me.rbSourceCode = New System.Windows.Forms.RadioButton()
        Me.rbResources = New System.Windows.Forms.RadioButton()
        Me.rbAllKinds = New System.Windows.Forms.RadioButton()
        Me.btOK = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.gbFrom.SuspendLayout()
        Me.gbTo.SuspendLayout()
        Me.gbScope.SuspendLayout()
        Me.gbKind.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblText
        '
        Me.lblText.AutoEllipsis = True
        Me.lblText.Location = New System.Drawing.Point(12, 12)
        Me.lblText.Name = "lblText"
        Me.lblText.Size = New System.Drawing.Size(484, 36)
        Me.lblText.TabIndex = 0
        '
        'gbFrom
        '
        Me.gbFrom.Controls.Add(Me.rbFromOriginal)
        Me.gbFrom.Controls.Add(Me.rbFromLanguage)
        Me.gbFrom.Controls.Add(Me.cboFromLanguage)
        Me.gbFrom.Location = New System.Drawing.Point(12, 52)
        Me.gbFrom.Name = "gbFrom"
        Me.gbFrom.Size = New System.Drawing.Size(238, 120)
        Me.gbFrom.TabIndex = 1
        Me.gbFrom.TabStop = False
        Me.gbFrom.Text = "Copy from"
        '
        'rbFromOriginal
        '
        Me.rbFromOriginal.Checked = True
        Me.rbFromOriginal.Location = New System.Drawing.Point(10, 20)
        Me.rbFromOriginal.Name = "rbFromOriginal"
        Me.rbFromOriginal.Size = New System.Drawing.Size(220, 20)
        Me.rbFromOriginal.TabIndex = 0
        Me.rbFromOriginal.TabStop = True
        Me.rbFromOriginal.Text = "Original text"
        '
        'rbFromLanguage
        '
        Me.rbFromLanguage.Location = New System.Drawing.Point(10, 44)
        Me.rbFromLanguage.Name = "rbFromLanguage"
        Me.rbFromLanguage.Size = New System.Drawing.Size(220, 20)
        Me.rbFromLanguage.TabIndex = 1
        Me.rbFromLanguage.Text = "Language:"
        '
        'cboFromLanguage
        '
        Me.cboFromLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFromLanguage.Location = New System.Drawing.Point(28, 66)
        Me.cboFromLanguage.Name = "cboFromLanguage"
        Me.cboFromLanguage.Size = New System.Drawing.Size(200, 21)
        Me.cboFromLanguage.TabIndex = 2
        '
        'gbTo
        '
        Me.gbTo.Controls.Add(Me.rbToLanguage)
        Me.gbTo.Controls.Add(Me.cboToLanguage)
        Me.gbTo.Controls.Add(Me.rbToAllLanguages)
        Me.gbTo.Controls.Add(Me.rbToCurrent)
        Me.gbTo.Controls.Add(Me.rbToPreview)
        Me.gbTo.Location = New System.Drawing.Point(258, 52)
        Me.gbTo.Name = "gbTo"
        Me.gbTo.Size = New System.Drawing.Size(238, 150)
        Me.gbTo.TabIndex = 2
        Me.gbTo.TabStop = False
        Me.gbTo.Text = "Copy to"
        '
        'rbToLanguage
        '
        Me.rbToLanguage.Checked = True
        Me.rbToLanguage.Location = New System.Drawing.Point(10, 20)
        Me.rbToLanguage.Name = "rbToLanguage"
        Me.rbToLanguage.Size = New System.Drawing.Size(220, 20)
        Me.rbToLanguage.TabIndex = 0
        Me.rbToLanguage.TabStop = True
        Me.rbToLanguage.Text = "Language:"
        '
        'cboToLanguage
        '
        Me.cboToLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboToLanguage.Location = New System.Drawing.Point(28, 42)
        Me.cboToLanguage.Name = "cboToLanguage"
        Me.cboToLanguage.Size = New System.Drawing.Size(200, 21)
        Me.cboToLanguage.TabIndex = 1
        '
        'rbToAllLanguages
        '
        Me.rbToAllLanguages.Location = New System.Drawing.Point(10, 70)
        Me.rbToAllLanguages.Name = "rbToAllLanguages"
        Me.rbToAllLanguages.Size = New System.Drawing.Size(220, 20)
        Me.rbToAllLanguages.TabIndex = 2
        Me.rbToAllLanguages.Text = "All languages"
        '
        'rbToCurrent
        '
        Me.rbToCurrent.Location = New System.Drawing.Point(10, 94)
        Me.rbToCurrent.Name = "rbToCurrent"
        Me.rbToCurrent.Size = New System.Drawing.Size(220, 20)
        Me.rbToCurrent.TabIndex = 3
        Me.rbToCurrent.Text = "Current text in the project"
        '
        'rbToPreview
        '
        Me.rbToPreview.Location = New System.Drawing.Point(10, 118)
        Me.rbToPreview.Name = "rbToPreview"
        Me.rbToPreview.Size = New System.Drawing.Size(220, 20)
        Me.rbToPreview.TabIndex = 4
        Me.rbToPreview.Text = "Preview in the designer"
        '
        'gbScope
        '
        Me.gbScope.Controls.Add(Me.rbThisText)
        Me.gbScope.Controls.Add(Me.rbComponent)
        Me.gbScope.Controls.Add(Me.rbProject)
        Me.gbScope.Controls.Add(Me.rbSolution)
        Me.gbScope.Location = New System.Drawing.Point(12, 208)
        Me.gbScope.Name = "gbScope"
        Me.gbScope.Size = New System.Drawing.Size(238, 118)
        Me.gbScope.TabIndex = 3
        Me.gbScope.TabStop = False
        Me.gbScope.Text = "Scope"
        '
        'rbThisText
        '
        Me.rbThisText.Checked = True
        Me.rbThisText.Location = New System.Drawing.Point(10, 20)
        Me.rbThisText.Name = "rbThisText"
        Me.rbThisText.Size = New System.Drawing.Size(220, 20)
        Me.rbThisText.TabIndex = 0
        Me.rbThisText.TabStop = True
        Me.rbThisText.Text = "This text only"
        '
        'rbComponent
        '
        Me.rbComponent.Location = New System.Drawing.Point(10, 44)
        Me.rbComponent.Name = "rbComponent"
        Me.rbComponent.Size = New System.Drawing.Size(220, 20)
        Me.rbComponent.TabIndex = 1
        Me.rbComponent.Text = "Component"
        '
        'rbProject
        '
        Me.rbProject.Location = New System.Drawing.Point(10, 68)
        Me.rbProject.Name = "rbProject"
        Me.rbProject.Size = New System.Drawing.Size(220, 20)
        Me.rbProject.TabIndex = 2
        Me.rbProject.Text = "Project"
        '
        'rbSolution
        '
        Me.rbSolution.Location = New System.Drawing.Point(10, 92)
        Me.rbSolution.Name = "rbSolution"
        Me.rbSolution.Size = New System.Drawing.Size(220, 20)
        Me.rbSolution.TabIndex = 3
        Me.rbSolution.Text = "All active projects"
        '
        'gbKind
        '
        Me.gbKind.Controls.Add(Me.rbControls)
        Me.gbKind.Controls.Add(Me.rbSourceCode)
        Me.gbKind.Controls.Add(Me.rbResources)
        Me.gbKind.Controls.Add(Me.rbAllKinds)
        Me.gbKind.Location = New System.Drawing.Point(258, 208)
        Me.gbKind.Name = "gbKind"
        Me.gbKind.Size = New System.Drawing.Size(238, 118)
        Me.gbKind.TabIndex = 4
        Me.gbKind.TabStop = False
        Me.gbKind.Text = "Texts"
        '
        'rbControls
        '
        Me.rbControls.Location = New System.Drawing.Point(10, 20)
        Me.rbControls.Name = "rbControls"
        Me.rbControls.Size = New System.Drawing.Size(220, 20)
        Me.rbControls.TabIndex = 0
        Me.rbControls.Text = "Controls"
        '
        'rbSourceCode
        '
        Me.rbSourceCode.Location = New System.Drawing.Point(10, 44)
        Me.rbSourceCode.Name = "rbSourceCode"
        Me.rbSourceCode.Size = New System.Drawing.Size(220, 20)
        Me.rbSourceCode.TabIndex = 1
        Me.rbSourceCode.Text = "Source Code"
        '
        'rbResources
        '
        Me.rbResources.Location = New System.Drawing.Point(10, 68)
        Me.rbResources.Name = "rbResources"
        Me.rbResources.Size = New System.Drawing.Size(220, 20)
        Me.rbResources.TabIndex = 2
        Me.rbResources.Text = "Resources"
        '
        'rbAllKinds
        '
        Me.rbAllKinds.Checked = True
        Me.rbAllKinds.Location = New System.Drawing.Point(10, 92)
        Me.rbAllKinds.Name = "rbAllKinds"
        Me.rbAllKinds.Size = New System.Drawing.Size(220, 20)
        Me.rbAllKinds.TabIndex = 3
        Me.rbAllKinds.TabStop = True
        Me.rbAllKinds.Text = "All"
        '
        'btOK
        '
        Me.btOK.Location = New System.Drawing.Point(266, 336)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(112, 28)
        Me.btOK.TabIndex = 5
        Me.btOK.Text = "Copy"
        '
        'btCancel
        '
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(384, 336)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(112, 28)
        Me.btCancel.TabIndex = 6
        Me.btCancel.Text = "Cancel"
        '
        'frmCopy
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(508, 374)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.gbKind)
        Me.Controls.Add(Me.gbScope)
        Me.Controls.Add(Me.gbTo)
        Me.Controls.Add(Me.gbFrom)
        Me.Controls.Add(Me.lblText)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCopy"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Copy Texts"
        Me.gbFrom.ResumeLayout(False)
        Me.gbTo.ResumeLayout(False)
        Me.gbScope.ResumeLayout(False)
        Me.gbKind.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
