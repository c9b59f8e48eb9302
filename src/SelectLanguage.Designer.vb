<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectLanguage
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

    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lbLanguages As System.Windows.Forms.ListBox
    Friend WithEvents gbStartup As System.Windows.Forms.GroupBox
    Friend WithEvents rbUseDefault As System.Windows.Forms.RadioButton
    Friend WithEvents rbUseSaved As System.Windows.Forms.RadioButton
    Friend WithEvents rbShowDialog As System.Windows.Forms.RadioButton
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lbLanguages = New System.Windows.Forms.ListBox()
        Me.gbStartup = New System.Windows.Forms.GroupBox()
        Me.rbUseDefault = New System.Windows.Forms.RadioButton()
        Me.rbUseSaved = New System.Windows.Forms.RadioButton()
        Me.rbShowDialog = New System.Windows.Forms.RadioButton()
        Me.btOK = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.gbStartup.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Location = New System.Drawing.Point(12, 12)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(340, 18)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Language of the user interface:"
        '
        'lbLanguages
        '
        Me.lbLanguages.IntegralHeight = False
        Me.lbLanguages.Location = New System.Drawing.Point(12, 34)
        Me.lbLanguages.Name = "lbLanguages"
        Me.lbLanguages.Size = New System.Drawing.Size(340, 150)
        Me.lbLanguages.TabIndex = 1
        '
        'gbStartup
        '
        Me.gbStartup.Controls.Add(Me.rbUseDefault)
        Me.gbStartup.Controls.Add(Me.rbUseSaved)
        Me.gbStartup.Controls.Add(Me.rbShowDialog)
        Me.gbStartup.Location = New System.Drawing.Point(12, 190)
        Me.gbStartup.Name = "gbStartup"
        Me.gbStartup.Size = New System.Drawing.Size(340, 96)
        Me.gbStartup.TabIndex = 2
        Me.gbStartup.TabStop = False
        Me.gbStartup.Text = "At start-up"
        '
        'rbUseDefault
        '
        Me.rbUseDefault.Location = New System.Drawing.Point(10, 20)
        Me.rbUseDefault.Name = "rbUseDefault"
        Me.rbUseDefault.Size = New System.Drawing.Size(322, 20)
        Me.rbUseDefault.TabIndex = 0
        Me.rbUseDefault.Text = "Use the language of Visual Studio"
        '
        'rbUseSaved
        '
        Me.rbUseSaved.Location = New System.Drawing.Point(10, 44)
        Me.rbUseSaved.Name = "rbUseSaved"
        Me.rbUseSaved.Size = New System.Drawing.Size(322, 20)
        Me.rbUseSaved.TabIndex = 1
        Me.rbUseSaved.Text = "Use the language chosen here"
        '
        'rbShowDialog
        '
        Me.rbShowDialog.Location = New System.Drawing.Point(10, 68)
        Me.rbShowDialog.Name = "rbShowDialog"
        Me.rbShowDialog.Size = New System.Drawing.Size(322, 20)
        Me.rbShowDialog.TabIndex = 2
        Me.rbShowDialog.Text = "Ask with this dialog"
        '
        'btOK
        '
        Me.btOK.Location = New System.Drawing.Point(122, 296)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(112, 28)
        Me.btOK.TabIndex = 3
        Me.btOK.Text = "OK"
        '
        'btCancel
        '
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(240, 296)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(112, 28)
        Me.btCancel.TabIndex = 4
        Me.btCancel.Text = "Cancel"
        '
        'SelectLanguage
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(364, 334)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.gbStartup)
        Me.Controls.Add(Me.lbLanguages)
        Me.Controls.Add(Me.lblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SelectLanguage"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "User Interface Language"
        Me.gbStartup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
