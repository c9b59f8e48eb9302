<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearch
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

    Friend WithEvents lblSearchFor As System.Windows.Forms.Label
    Friend WithEvents cboSearchText As System.Windows.Forms.ComboBox
    Friend WithEvents rbText As System.Windows.Forms.RadioButton
    Friend WithEvents rbStringID As System.Windows.Forms.RadioButton
    Friend WithEvents gbMatch As System.Windows.Forms.GroupBox
    Friend WithEvents rbPartial As System.Windows.Forms.RadioButton
    Friend WithEvents rbFull As System.Windows.Forms.RadioButton
    Friend WithEvents rbStartsWith As System.Windows.Forms.RadioButton
    Friend WithEvents cbCaseSensitive As System.Windows.Forms.CheckBox
    Friend WithEvents cbIgnoreAnd As System.Windows.Forms.CheckBox
    Friend WithEvents cbSearchHidden As System.Windows.Forms.CheckBox
    Friend WithEvents gbLanguages As System.Windows.Forms.GroupBox
    Friend WithEvents rbCurrentText As System.Windows.Forms.RadioButton
    Friend WithEvents rbSelectedLanguage As System.Windows.Forms.RadioButton
    Friend WithEvents cboLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents rbAllLanguages As System.Windows.Forms.RadioButton
    Friend WithEvents rbAllAndCurrent As System.Windows.Forms.RadioButton
    Friend WithEvents gbWhere As System.Windows.Forms.GroupBox
    Friend WithEvents rbControls As System.Windows.Forms.RadioButton
    Friend WithEvents rbSourceCode As System.Windows.Forms.RadioButton
    Friend WithEvents rbResources As System.Windows.Forms.RadioButton
    Friend WithEvents rbAll As System.Windows.Forms.RadioButton
    Friend WithEvents cbBackwards As System.Windows.Forms.CheckBox
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblSearchFor = New System.Windows.Forms.Label()
        Me.cboSearchText = New System.Windows.Forms.ComboBox()
        Me.rbText = New System.Windows.Forms.RadioButton()
        Me.rbStringID = New System.Windows.Forms.RadioButton()
        Me.gbMatch = New System.Windows.Forms.GroupBox()
        Me.rbPartial = New System.Windows.Forms.RadioButton()
        Me.rbFull = New System.Windows.Forms.RadioButton()
        Me.rbStartsWith = New System.Windows.Forms.RadioButton()
        Me.cbCaseSensitive = New System.Windows.Forms.CheckBox()
        Me.cbIgnoreAnd = New System.Windows.Forms.CheckBox()
        Me.cbSearchHidden = New System.Windows.Forms.CheckBox()
        Me.gbLanguages = New System.Windows.Forms.GroupBox()
        Me.rbCurrentText = New System.Windows.Forms.RadioButton()
        Me.rbSelectedLanguage = New System.Windows.Forms.RadioButton()
        Me.cboLanguage = New System.Windows.Forms.ComboBox()
        Me.rbAllLanguages = New System.Windows.Forms.RadioButton()
        Me.rbAllAndCurrent = New System.Windows.Forms.RadioButton()
        Me.gbWhere = New System.Windows.Forms.GroupBox()
        Me.rbControls = New System.Windows.Forms.RadioButton()
        Me.rbSourceCode = New System.Windows.Forms.RadioButton()
        Me.rbResources = New System.Windows.Forms.RadioButton()
        Me.rbAll = New System.Windows.Forms.RadioButton()
        Me.cbBackwards = New System.Windows.Forms.CheckBox()
        Me.btOK = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.gbMatch.SuspendLayout()
        Me.gbLanguages.SuspendLayout()
        Me.gbWhere.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblSearchFor
        '
        Me.lblSearchFor.Location = New System.Drawing.Point(12, 12)
        Me.lblSearchFor.Name = "lblSearchFor"
        Me.lblSearchFor.Size = New System.Drawing.Size(100, 18)
        Me.lblSearchFor.TabIndex = 0
        Me.lblSearchFor.Text = "Search for:"
        '
        'cboSearchText
        '
        Me.cboSearchText.Location = New System.Drawing.Point(12, 32)
        Me.cboSearchText.Name = "cboSearchText"
        Me.cboSearchText.Size = New System.Drawing.Size(460, 21)
        Me.cboSearchText.TabIndex = 1
        '
        'rbText
        '
        Me.rbText.Checked = True
        Me.rbText.Location = New System.Drawing.Point(120, 10)
        Me.rbText.Name = "rbText"
        Me.rbText.Size = New System.Drawing.Size(110, 20)
        Me.rbText.TabIndex = 2
        Me.rbText.TabStop = True
        Me.rbText.Text = "Text"
        '
        'rbStringID
        '
        Me.rbStringID.Location = New System.Drawing.Point(236, 10)
        Me.rbStringID.Name = "rbStringID"
        Me.rbStringID.Size = New System.Drawing.Size(110, 20)
        Me.rbStringID.TabIndex = 3
        Me.rbStringID.Text = "String ID"
        '
        'gbMatch
        '
        Me.gbMatch.Controls.Add(Me.rbPartial)
        Me.gbMatch.Controls.Add(Me.rbFull)
        Me.gbMatch.Controls.Add(Me.rbStartsWith)
        Me.gbMatch.Controls.Add(Me.cbCaseSensitive)
        Me.gbMatch.Controls.Add(Me.cbIgnoreAnd)
        Me.gbMatch.Controls.Add(Me.cbSearchHidden)
        Me.gbMatch.Location = New System.Drawing.Point(12, 62)
        Me.gbMatch.Name = "gbMatch"
        Me.gbMatch.Size = New System.Drawing.Size(226, 170)
        Me.gbMatch.TabIndex = 4
        Me.gbMatch.TabStop = False
        Me.gbMatch.Text = "Match"
        '
        'rbPartial
        '
        Me.rbPartial.Checked = True
        Me.rbPartial.Location = New System.Drawing.Point(10, 20)
        Me.rbPartial.Name = "rbPartial"
        Me.rbPartial.Size = New System.Drawing.Size(208, 20)
        Me.rbPartial.TabIndex = 0
        Me.rbPartial.TabStop = True
        Me.rbPartial.Text = "Part of the text"
        '
        'rbFull
        '
        Me.rbFull.Location = New System.Drawing.Point(10, 42)
        Me.rbFull.Name = "rbFull"
        Me.rbFull.Size = New System.Drawing.Size(208, 20)
        Me.rbFull.TabIndex = 1
        Me.rbFull.Text = "The whole text"
        '
        'rbStartsWith
        '
        Me.rbStartsWith.Location = New System.Drawing.Point(10, 64)
        Me.rbStartsWith.Name = "rbStartsWith"
        Me.rbStartsWith.Size = New System.Drawing.Size(208, 20)
        Me.rbStartsWith.TabIndex = 2
        Me.rbStartsWith.Text = "Start of the text"
        '
        'cbCaseSensitive
        '
        Me.cbCaseSensitive.Location = New System.Drawing.Point(10, 94)
        Me.cbCaseSensitive.Name = "cbCaseSensitive"
        Me.cbCaseSensitive.Size = New System.Drawing.Size(208, 20)
        Me.cbCaseSensitive.TabIndex = 3
        Me.cbCaseSensitive.Text = "Case sensitive"
        '
        'cbIgnoreAnd
        '
        Me.cbIgnoreAnd.Location = New System.Drawing.Point(10, 116)
        Me.cbIgnoreAnd.Name = "cbIgnoreAnd"
        Me.cbIgnoreAnd.Size = New System.Drawing.Size(208, 20)
        Me.cbIgnoreAnd.TabIndex = 4
        Me.cbIgnoreAnd.Text = "Ignore && signs"
        '
        'cbSearchHidden
        '
        Me.cbSearchHidden.Location = New System.Drawing.Point(10, 138)
        Me.cbSearchHidden.Name = "cbSearchHidden"
        Me.cbSearchHidden.Size = New System.Drawing.Size(208, 20)
        Me.cbSearchHidden.TabIndex = 5
        Me.cbSearchHidden.Text = "Search hidden texts"
        '
        'gbLanguages
        '
        Me.gbLanguages.Controls.Add(Me.rbCurrentText)
        Me.gbLanguages.Controls.Add(Me.rbSelectedLanguage)
        Me.gbLanguages.Controls.Add(Me.cboLanguage)
        Me.gbLanguages.Controls.Add(Me.rbAllLanguages)
        Me.gbLanguages.Controls.Add(Me.rbAllAndCurrent)
        Me.gbLanguages.Location = New System.Drawing.Point(246, 62)
        Me.gbLanguages.Name = "gbLanguages"
        Me.gbLanguages.Size = New System.Drawing.Size(226, 140)
        Me.gbLanguages.TabIndex = 5
        Me.gbLanguages.TabStop = False
        Me.gbLanguages.Text = "Languages"
        '
        'rbCurrentText
        '
        Me.rbCurrentText.Location = New System.Drawing.Point(10, 20)
        Me.rbCurrentText.Name = "rbCurrentText"
        Me.rbCurrentText.Size = New System.Drawing.Size(208, 20)
        Me.rbCurrentText.TabIndex = 0
        Me.rbCurrentText.Text = "Original text"
        '
        'rbSelectedLanguage
        '
        Me.rbSelectedLanguage.Location = New System.Drawing.Point(10, 42)
        Me.rbSelectedLanguage.Name = "rbSelectedLanguage"
        Me.rbSelectedLanguage.Size = New System.Drawing.Size(208, 20)
        Me.rbSelectedLanguage.TabIndex = 1
        Me.rbSelectedLanguage.Text = "This language:"
        '
        'cboLanguage
        '
        Me.cboLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLanguage.Location = New System.Drawing.Point(28, 64)
        Me.cboLanguage.Name = "cboLanguage"
        Me.cboLanguage.Size = New System.Drawing.Size(190, 21)
        Me.cboLanguage.TabIndex = 2
        '
        'rbAllLanguages
        '
        Me.rbAllLanguages.Location = New System.Drawing.Point(10, 90)
        Me.rbAllLanguages.Name = "rbAllLanguages"
        Me.rbAllLanguages.Size = New System.Drawing.Size(208, 20)
        Me.rbAllLanguages.TabIndex = 3
        Me.rbAllLanguages.Text = "All translations"
        '
        'rbAllAndCurrent
        '
        Me.rbAllAndCurrent.Checked = True
        Me.rbAllAndCurrent.Location = New System.Drawing.Point(10, 112)
        Me.rbAllAndCurrent.Name = "rbAllAndCurrent"
        Me.rbAllAndCurrent.Size = New System.Drawing.Size(208, 20)
        Me.rbAllAndCurrent.TabIndex = 4
        Me.rbAllAndCurrent.TabStop = True
        Me.rbAllAndCurrent.Text = "Original text and all translations"
        '
        'gbWhere
        '
        Me.gbWhere.Controls.Add(Me.rbControls)
        Me.gbWhere.Controls.Add(Me.rbSourceCode)
        Me.gbWhere.Controls.Add(Me.rbResources)
        Me.gbWhere.Controls.Add(Me.rbAll)
        Me.gbWhere.Location = New System.Drawing.Point(12, 238)
        Me.gbWhere.Name = "gbWhere"
        Me.gbWhere.Size = New System.Drawing.Size(460, 48)
        Me.gbWhere.TabIndex = 6
        Me.gbWhere.TabStop = False
        Me.gbWhere.Text = "Search in"
        '
        'rbControls
        '
        Me.rbControls.Location = New System.Drawing.Point(10, 20)
        Me.rbControls.Name = "rbControls"
        Me.rbControls.Size = New System.Drawing.Size(104, 20)
        Me.rbControls.TabIndex = 0
        Me.rbControls.Text = "Controls"
        '
        'rbSourceCode
        '
        Me.rbSourceCode.Location = New System.Drawing.Point(116, 20)
        Me.rbSourceCode.Name = "rbSourceCode"
        Me.rbSourceCode.Size = New System.Drawing.Size(104, 20)
        Me.rbSourceCode.TabIndex = 1
        Me.rbSourceCode.Text = "Source Code"
        '
        'rbResources
        '
        Me.rbResources.Location = New System.Drawing.Point(222, 20)
        Me.rbResources.Name = "rbResources"
        Me.rbResources.Size = New System.Drawing.Size(120, 20)
        Me.rbResources.TabIndex = 2
        Me.rbResources.Text = "Resources"
        '
        'rbAll
        '
        Me.rbAll.Checked = True
        Me.rbAll.Location = New System.Drawing.Point(346, 20)
        Me.rbAll.Name = "rbAll"
        Me.rbAll.Size = New System.Drawing.Size(104, 20)
        Me.rbAll.TabIndex = 3
        Me.rbAll.TabStop = True
        Me.rbAll.Text = "All"
        '
        'cbBackwards
        '
        Me.cbBackwards.Location = New System.Drawing.Point(254, 210)
        Me.cbBackwards.Name = "cbBackwards"
        Me.cbBackwards.Size = New System.Drawing.Size(210, 20)
        Me.cbBackwards.TabIndex = 7
        Me.cbBackwards.Text = "Search backwards"
        '
        'btOK
        '
        Me.btOK.Location = New System.Drawing.Point(242, 296)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(112, 28)
        Me.btOK.TabIndex = 8
        Me.btOK.Text = "Search"
        '
        'btCancel
        '
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(360, 296)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(112, 28)
        Me.btCancel.TabIndex = 9
        Me.btCancel.Text = "Cancel"
        '
        'frmSearch
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(484, 334)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.cbBackwards)
        Me.Controls.Add(Me.gbWhere)
        Me.Controls.Add(Me.gbLanguages)
        Me.Controls.Add(Me.gbMatch)
        Me.Controls.Add(Me.rbStringID)
        Me.Controls.Add(Me.rbText)
        Me.Controls.Add(Me.cboSearchText)
        Me.Controls.Add(Me.lblSearchFor)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSearch"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Search"
        Me.gbMatch.ResumeLayout(False)
        Me.gbLanguages.ResumeLayout(False)
        Me.gbWhere.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
