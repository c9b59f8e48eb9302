<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGoogleTranslateApiKey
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGoogleTranslateApiKey))
        Me.lblTitle = New System.Windows.Forms.Label
        Me.lblInfo1 = New System.Windows.Forms.Label
        Me.lblInfo4 = New System.Windows.Forms.Label
        Me.linkGoogleApi = New System.Windows.Forms.LinkLabel
        Me.lblInfo5 = New System.Windows.Forms.Label
        Me.lblInfo6 = New System.Windows.Forms.Label
        Me.txtGoogleApiKey = New System.Windows.Forms.TextBox
        Me.lblInfo2 = New System.Windows.Forms.Label
        Me.lblInfo3 = New System.Windows.Forms.Label
        Me.btOK = New System.Windows.Forms.Button
        Me.btCancel = New System.Windows.Forms.Button
        Me.lblMicrosoftTranslator = New System.Windows.Forms.Label
        Me.cbDontShowAgain = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(12, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(629, 40)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Google Translate API v2"
        '
        'lblInfo1
        '
        Me.lblInfo1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblInfo1.Location = New System.Drawing.Point(12, 55)
        Me.lblInfo1.Name = "lblInfo1"
        Me.lblInfo1.Size = New System.Drawing.Size(629, 27)
        Me.lblInfo1.TabIndex = 1
        Me.lblInfo1.Text = "Google Online Translation is now available as a paid service."
        '
        'lblInfo4
        '
        Me.lblInfo4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo4.Location = New System.Drawing.Point(12, 169)
        Me.lblInfo4.Name = "lblInfo4"
        Me.lblInfo4.Size = New System.Drawing.Size(629, 34)
        Me.lblInfo4.TabIndex = 2
        Me.lblInfo4.Text = resources.GetString("lblInfo4.Text")
        '
        'linkGoogleApi
        '
        Me.linkGoogleApi.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.linkGoogleApi.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.linkGoogleApi.Location = New System.Drawing.Point(12, 215)
        Me.linkGoogleApi.Name = "linkGoogleApi"
        Me.linkGoogleApi.Size = New System.Drawing.Size(629, 23)
        Me.linkGoogleApi.TabIndex = 3
        Me.linkGoogleApi.TabStop = True
        Me.linkGoogleApi.Text = "http://code.google.com/apis/language/translate/v2/pricing.html"
        '
        'lblInfo5
        '
        Me.lblInfo5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo5.Location = New System.Drawing.Point(12, 238)
        Me.lblInfo5.Name = "lblInfo5"
        Me.lblInfo5.Size = New System.Drawing.Size(629, 53)
        Me.lblInfo5.TabIndex = 4
        Me.lblInfo5.Text = "To obtain an API key you will have to:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "- create a" & _
            " Google account" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "- register a credit card with the google che" & _
            "ckout service"
        '
        'lblInfo6
        '
        Me.lblInfo6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo6.Location = New System.Drawing.Point(12, 303)
        Me.lblInfo6.Name = "lblInfo6"
        Me.lblInfo6.Size = New System.Drawing.Size(629, 18)
        Me.lblInfo6.TabIndex = 5
        Me.lblInfo6.Text = "Enter your API key here:"
        '
        'txtGoogleApiKey
        '
        Me.txtGoogleApiKey.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtGoogleApiKey.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGoogleApiKey.Location = New System.Drawing.Point(12, 324)
        Me.txtGoogleApiKey.Name = "txtGoogleApiKey"
        Me.txtGoogleApiKey.Size = New System.Drawing.Size(629, 22)
        Me.txtGoogleApiKey.TabIndex = 6
        '
        'lblInfo2
        '
        Me.lblInfo2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblInfo2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblInfo2.Location = New System.Drawing.Point(12, 82)
        Me.lblInfo2.Name = "lblInfo2"
        Me.lblInfo2.Size = New System.Drawing.Size(629, 45)
        Me.lblInfo2.TabIndex = 7
        Me.lblInfo2.Text = "Multi-Language for Visual Studio contains its own key for the Google Translator, " & _
            "but this key is restricted with a daily quota. The quota applies to all users."
        '
        'lblInfo3
        '
        Me.lblInfo3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblInfo3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblInfo3.Location = New System.Drawing.Point(12, 127)
        Me.lblInfo3.Name = "lblInfo3"
        Me.lblInfo3.Size = New System.Drawing.Size(629, 34)
        Me.lblInfo3.TabIndex = 8
        Me.lblInfo3.Text = "The daily quota may be changed or set to zero at any time, without notice."
        '
        'btOK
        '
        Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Location = New System.Drawing.Point(532, 385)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(105, 34)
        Me.btOK.TabIndex = 9
        Me.btOK.Text = "OK"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(421, 385)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(105, 34)
        Me.btCancel.TabIndex = 10
        Me.btCancel.Text = "Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'lblMicrosoftTranslator
        '
        Me.lblMicrosoftTranslator.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMicrosoftTranslator.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMicrosoftTranslator.Location = New System.Drawing.Point(16, 365)
        Me.lblMicrosoftTranslator.Name = "lblMicrosoftTranslator"
        Me.lblMicrosoftTranslator.Size = New System.Drawing.Size(390, 54)
        Me.lblMicrosoftTranslator.TabIndex = 11
        Me.lblMicrosoftTranslator.Text = "Note" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "The Microsoft Translator is available as a free service" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(s" & _
            "ubject to a throughput limit)."
        '
        'cbDontShowAgain
        '
        Me.cbDontShowAgain.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbDontShowAgain.Location = New System.Drawing.Point(421, 362)
        Me.cbDontShowAgain.Name = "cbDontShowAgain"
        Me.cbDontShowAgain.Size = New System.Drawing.Size(215, 21)
        Me.cbDontShowAgain.TabIndex = 12
        Me.cbDontShowAgain.Text = "Don't show again"
        Me.cbDontShowAgain.UseVisualStyleBackColor = True
        '
        'frmGoogleTranslateApiKey
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(652, 431)
        Me.Controls.Add(Me.cbDontShowAgain)
        Me.Controls.Add(Me.lblMicrosoftTranslator)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.lblInfo3)
        Me.Controls.Add(Me.lblInfo2)
        Me.Controls.Add(Me.txtGoogleApiKey)
        Me.Controls.Add(Me.lblInfo6)
        Me.Controls.Add(Me.lblInfo5)
        Me.Controls.Add(Me.linkGoogleApi)
        Me.Controls.Add(Me.lblInfo4)
        Me.Controls.Add(Me.lblInfo1)
        Me.Controls.Add(Me.lblTitle)
        Me.Name = "frmGoogleTranslateApiKey"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Google Translate Api"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblInfo1 As System.Windows.Forms.Label
    Friend WithEvents lblInfo4 As System.Windows.Forms.Label
    Friend WithEvents linkGoogleApi As System.Windows.Forms.LinkLabel
    Friend WithEvents lblInfo5 As System.Windows.Forms.Label
    Friend WithEvents lblInfo6 As System.Windows.Forms.Label
    Friend WithEvents txtGoogleApiKey As System.Windows.Forms.TextBox
    Friend WithEvents lblInfo2 As System.Windows.Forms.Label
    Friend WithEvents lblInfo3 As System.Windows.Forms.Label
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents lblMicrosoftTranslator As System.Windows.Forms.Label
    Friend WithEvents cbDontShowAgain As System.Windows.Forms.CheckBox
End Class
