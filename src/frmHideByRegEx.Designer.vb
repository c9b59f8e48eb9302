<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHideByRegEx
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

    Friend WithEvents lblPattern As System.Windows.Forms.Label
    Friend WithEvents cboPattern As System.Windows.Forms.ComboBox
    Friend WithEvents gbAction As System.Windows.Forms.GroupBox
    Friend WithEvents rbHide As System.Windows.Forms.RadioButton
    Friend WithEvents rbShow As System.Windows.Forms.RadioButton
    Friend WithEvents rbSelect As System.Windows.Forms.RadioButton
    Friend WithEvents rbDeselect As System.Windows.Forms.RadioButton
    Friend WithEvents gbCompare As System.Windows.Forms.GroupBox
    Friend WithEvents rbStringOnly As System.Windows.Forms.RadioButton
    Friend WithEvents rbFullCodeLine As System.Windows.Forms.RadioButton
    Friend WithEvents cbCaseSensitive As System.Windows.Forms.CheckBox
    Friend WithEvents cbPrompt As System.Windows.Forms.CheckBox
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents btHelp As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblPattern = New System.Windows.Forms.Label()
        Me.cboPattern = New System.Windows.Forms.ComboBox()
        Me.gbAction = New System.Windows.Forms.GroupBox()
        Me.rbHide = New System.Windows.Forms.RadioButton()
        Me.rbShow = New System.Windows.Forms.RadioButton()
        Me.rbSelect = New System.Windows.Forms.RadioButton()
        Me.rbDeselect = New System.Windows.Forms.RadioButton()
        Me.gbCompare = New System.Windows.Forms.GroupBox()
        Me.rbStringOnly = New System.Windows.Forms.RadioButton()
        Me.rbFullCodeLine = New System.Windows.Forms.RadioButton()
        Me.cbCaseSensitive = New System.Windows.Forms.CheckBox()
        Me.cbPrompt = New System.Windows.Forms.CheckBox()
        Me.btOK = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.btHelp = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.gbAction.SuspendLayout()
        Me.gbCompare.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblPattern
        '
        Me.lblPattern.Location = New System.Drawing.Point(12, 12)
        Me.lblPattern.Name = "lblPattern"
        Me.lblPattern.Size = New System.Drawing.Size(436, 18)
        Me.lblPattern.TabIndex = 0
        Me.lblPattern.Text = "Regular expression:"
        '
        'cboPattern
        '
        Me.cboPattern.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboPattern.Location = New System.Drawing.Point(12, 32)
        Me.cboPattern.Name = "cboPattern"
        Me.cboPattern.Size = New System.Drawing.Size(436, 21)
        Me.cboPattern.TabIndex = 1
        '
        'gbAction
        '
        Me.gbAction.Controls.Add(Me.rbHide)
        Me.gbAction.Controls.Add(Me.rbShow)
        Me.gbAction.Controls.Add(Me.rbSelect)
        Me.gbAction.Controls.Add(Me.rbDeselect)
        Me.gbAction.Location = New System.Drawing.Point(12, 62)
        Me.gbAction.Name = "gbAction"
        Me.gbAction.Size = New System.Drawing.Size(214, 122)
        Me.gbAction.TabIndex = 2
        Me.gbAction.TabStop = False
        Me.gbAction.Text = "Action"
        '
        'rbHide
        '
        Me.rbHide.Checked = True
        Me.rbHide.Location = New System.Drawing.Point(10, 20)
        Me.rbHide.Name = "rbHide"
        Me.rbHide.Size = New System.Drawing.Size(196, 22)
        Me.rbHide.TabIndex = 0
        Me.rbHide.TabStop = True
        Me.rbHide.Text = "Hide"
        '
        'rbShow
        '
        Me.rbShow.Location = New System.Drawing.Point(10, 44)
        Me.rbShow.Name = "rbShow"
        Me.rbShow.Size = New System.Drawing.Size(196, 22)
        Me.rbShow.TabIndex = 1
        Me.rbShow.Text = "Show"
        '
        'rbSelect
        '
        Me.rbSelect.Location = New System.Drawing.Point(10, 68)
        Me.rbSelect.Name = "rbSelect"
        Me.rbSelect.Size = New System.Drawing.Size(196, 22)
        Me.rbSelect.TabIndex = 2
        Me.rbSelect.Text = "Select"
        '
        'rbDeselect
        '
        Me.rbDeselect.Location = New System.Drawing.Point(10, 92)
        Me.rbDeselect.Name = "rbDeselect"
        Me.rbDeselect.Size = New System.Drawing.Size(196, 22)
        Me.rbDeselect.TabIndex = 3
        Me.rbDeselect.Text = "Deselect"
        '
        'gbCompare
        '
        Me.gbCompare.Controls.Add(Me.rbStringOnly)
        Me.gbCompare.Controls.Add(Me.rbFullCodeLine)
        Me.gbCompare.Location = New System.Drawing.Point(234, 62)
        Me.gbCompare.Name = "gbCompare"
        Me.gbCompare.Size = New System.Drawing.Size(214, 74)
        Me.gbCompare.TabIndex = 3
        Me.gbCompare.TabStop = False
        Me.gbCompare.Text = "Compare with"
        '
        'rbStringOnly
        '
        Me.rbStringOnly.Checked = True
        Me.rbStringOnly.Location = New System.Drawing.Point(10, 20)
        Me.rbStringOnly.Name = "rbStringOnly"
        Me.rbStringOnly.Size = New System.Drawing.Size(196, 22)
        Me.rbStringOnly.TabIndex = 0
        Me.rbStringOnly.TabStop = True
        Me.rbStringOnly.Text = "The string only"
        '
        'rbFullCodeLine
        '
        Me.rbFullCodeLine.Location = New System.Drawing.Point(10, 44)
        Me.rbFullCodeLine.Name = "rbFullCodeLine"
        Me.rbFullCodeLine.Size = New System.Drawing.Size(196, 22)
        Me.rbFullCodeLine.TabIndex = 1
        Me.rbFullCodeLine.Text = "The full code line"
        '
        'cbCaseSensitive
        '
        Me.cbCaseSensitive.Location = New System.Drawing.Point(242, 140)
        Me.cbCaseSensitive.Name = "cbCaseSensitive"
        Me.cbCaseSensitive.Size = New System.Drawing.Size(206, 22)
        Me.cbCaseSensitive.TabIndex = 4
        Me.cbCaseSensitive.Text = "Case sensitive"
        '
        'cbPrompt
        '
        Me.cbPrompt.Checked = True
        Me.cbPrompt.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbPrompt.Location = New System.Drawing.Point(242, 162)
        Me.cbPrompt.Name = "cbPrompt"
        Me.cbPrompt.Size = New System.Drawing.Size(206, 22)
        Me.cbPrompt.TabIndex = 5
        Me.cbPrompt.Text = "Confirm each text"
        '
        'btOK
        '
        Me.btOK.Location = New System.Drawing.Point(220, 196)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(112, 28)
        Me.btOK.TabIndex = 6
        Me.btOK.Text = "OK"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'btCancel
        '
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(336, 196)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(112, 28)
        Me.btCancel.TabIndex = 7
        Me.btCancel.Text = "Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'btHelp
        '
        Me.btHelp.Location = New System.Drawing.Point(12, 196)
        Me.btHelp.Name = "btHelp"
        Me.btHelp.Size = New System.Drawing.Size(112, 28)
        Me.btHelp.TabIndex = 8
        Me.btHelp.Text = "Help"
        Me.btHelp.UseVisualStyleBackColor = True
        '
        'frmHideByRegEx
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(460, 234)
        Me.Controls.Add(Me.btHelp)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.cbPrompt)
        Me.Controls.Add(Me.cbCaseSensitive)
        Me.Controls.Add(Me.gbCompare)
        Me.Controls.Add(Me.gbAction)
        Me.Controls.Add(Me.cboPattern)
        Me.Controls.Add(Me.lblPattern)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider1.SetHelpKeyword(Me, "Filter_Using_Regular_Expressions.htm")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmHideByRegEx"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Filter Using Regular Expressions"
        Me.gbAction.ResumeLayout(False)
        Me.gbCompare.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
