<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImportFromResX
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
    Friend WithEvents clbLanguages As System.Windows.Forms.CheckedListBox
    Friend WithEvents btAll As System.Windows.Forms.Button
    Friend WithEvents btNone As System.Windows.Forms.Button
    Friend WithEvents btHelp As System.Windows.Forms.Button
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.clbLanguages = New System.Windows.Forms.CheckedListBox()
        Me.btAll = New System.Windows.Forms.Button()
        Me.btNone = New System.Windows.Forms.Button()
        Me.btHelp = New System.Windows.Forms.Button()
        Me.btOK = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Location = New System.Drawing.Point(12, 12)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(360, 36)
        Me.lblTitle.TabIndex = 0
        '
        'clbLanguages
        '
        Me.clbLanguages.CheckOnClick = True
        Me.clbLanguages.IntegralHeight = False
        Me.clbLanguages.Location = New System.Drawing.Point(12, 52)
        Me.clbLanguages.Name = "clbLanguages"
        Me.clbLanguages.Size = New System.Drawing.Size(360, 200)
        Me.clbLanguages.TabIndex = 1
        '
        'btAll
        '
        Me.btAll.Location = New System.Drawing.Point(380, 52)
        Me.btAll.Name = "btAll"
        Me.btAll.Size = New System.Drawing.Size(100, 28)
        Me.btAll.TabIndex = 2
        Me.btAll.Text = "All"
        '
        'btNone
        '
        Me.btNone.Location = New System.Drawing.Point(380, 86)
        Me.btNone.Name = "btNone"
        Me.btNone.Size = New System.Drawing.Size(100, 28)
        Me.btNone.TabIndex = 3
        Me.btNone.Text = "None"
        '
        'btHelp
        '
        Me.btHelp.Location = New System.Drawing.Point(12, 264)
        Me.btHelp.Name = "btHelp"
        Me.btHelp.Size = New System.Drawing.Size(112, 28)
        Me.btHelp.TabIndex = 4
        Me.btHelp.Text = "Help"
        '
        'btOK
        '
        Me.btOK.Location = New System.Drawing.Point(250, 264)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(112, 28)
        Me.btOK.TabIndex = 5
        Me.btOK.Text = "OK"
        '
        'btCancel
        '
        Me.btCancel.Location = New System.Drawing.Point(368, 264)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(112, 28)
        Me.btCancel.TabIndex = 6
        Me.btCancel.Text = "Cancel"
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'frmImportFromResX
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(492, 302)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.btHelp)
        Me.Controls.Add(Me.btNone)
        Me.Controls.Add(Me.btAll)
        Me.Controls.Add(Me.clbLanguages)
        Me.Controls.Add(Me.lblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider1.SetHelpKeyword(Me, "Import_from_ResX.htm")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmImportFromResX"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Import from Resource Files"
        Me.ResumeLayout(False)

    End Sub

End Class
