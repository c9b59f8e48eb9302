<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddLanguage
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

    Friend WithEvents LocaleList As MultiLang.ctlLanguageList2
    Friend WithEvents cbTranslateAll As System.Windows.Forms.CheckBox
    Friend WithEvents cbMicrosoftTranslator As System.Windows.Forms.CheckBox
    Friend WithEvents cbGoogleTranslator As System.Windows.Forms.CheckBox
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LocaleList = New MultiLang.ctlLanguageList2()
        Me.cbTranslateAll = New System.Windows.Forms.CheckBox()
        Me.cbMicrosoftTranslator = New System.Windows.Forms.CheckBox()
        Me.cbGoogleTranslator = New System.Windows.Forms.CheckBox()
        Me.cmdHelp = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'LocaleList
        '
        Me.LocaleList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LocaleList.Location = New System.Drawing.Point(8, 8)
        Me.LocaleList.Name = "LocaleList"
        Me.LocaleList.Size = New System.Drawing.Size(464, 290)
        Me.LocaleList.TabIndex = 0
        '
        'cbTranslateAll
        '
        Me.cbTranslateAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbTranslateAll.Location = New System.Drawing.Point(8, 304)
        Me.cbTranslateAll.Name = "cbTranslateAll"
        Me.cbTranslateAll.Size = New System.Drawing.Size(464, 20)
        Me.cbTranslateAll.TabIndex = 1
        Me.cbTranslateAll.Text = "Translate all texts from the global translations database"
        '
        'cbMicrosoftTranslator
        '
        Me.cbMicrosoftTranslator.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbMicrosoftTranslator.Location = New System.Drawing.Point(8, 326)
        Me.cbMicrosoftTranslator.Name = "cbMicrosoftTranslator"
        Me.cbMicrosoftTranslator.Size = New System.Drawing.Size(464, 20)
        Me.cbMicrosoftTranslator.TabIndex = 2
        Me.cbMicrosoftTranslator.Text = "Translate all texts with Microsoft Translator"
        '
        'cbGoogleTranslator
        '
        Me.cbGoogleTranslator.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbGoogleTranslator.Location = New System.Drawing.Point(8, 348)
        Me.cbGoogleTranslator.Name = "cbGoogleTranslator"
        Me.cbGoogleTranslator.Size = New System.Drawing.Size(464, 20)
        Me.cbGoogleTranslator.TabIndex = 3
        Me.cbGoogleTranslator.Text = "Translate all texts with Google Translate"
        '
        'cmdHelp
        '
        Me.cmdHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdHelp.Location = New System.Drawing.Point(480, 260)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(108, 32)
        Me.cmdHelp.TabIndex = 4
        Me.cmdHelp.Text = "Help"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(480, 298)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(108, 32)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(480, 336)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(108, 32)
        Me.cmdOK.TabIndex = 6
        Me.cmdOK.Text = "OK"
        '
        'frmAddLanguage
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(596, 376)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.cbGoogleTranslator)
        Me.Controls.Add(Me.cbMicrosoftTranslator)
        Me.Controls.Add(Me.cbTranslateAll)
        Me.Controls.Add(Me.LocaleList)
        Me.HelpProvider1.SetHelpKeyword(Me, "Add_a_Language.htm")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmAddLanguage"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Add Language"
        Me.ResumeLayout(False)

    End Sub

End Class
