<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfirmAction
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

    Friend WithEvents lblQuestion As System.Windows.Forms.Label
    Friend WithEvents lblComponent As System.Windows.Forms.Label
    Friend WithEvents txtText As System.Windows.Forms.TextBox
    Friend WithEvents btYes As System.Windows.Forms.Button
    Friend WithEvents btNo As System.Windows.Forms.Button
    Friend WithEvents btYesToAll As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblQuestion = New System.Windows.Forms.Label()
        Me.lblComponent = New System.Windows.Forms.Label()
        Me.txtText = New System.Windows.Forms.TextBox()
        Me.btYes = New System.Windows.Forms.Button()
        Me.btNo = New System.Windows.Forms.Button()
        Me.btYesToAll = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblQuestion
        '
        Me.lblQuestion.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblQuestion.Location = New System.Drawing.Point(12, 12)
        Me.lblQuestion.Name = "lblQuestion"
        Me.lblQuestion.Size = New System.Drawing.Size(496, 20)
        Me.lblQuestion.TabIndex = 0
        '
        'lblComponent
        '
        Me.lblComponent.Location = New System.Drawing.Point(12, 36)
        Me.lblComponent.Name = "lblComponent"
        Me.lblComponent.Size = New System.Drawing.Size(496, 20)
        Me.lblComponent.TabIndex = 1
        '
        'txtText
        '
        Me.txtText.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtText.Location = New System.Drawing.Point(12, 60)
        Me.txtText.Multiline = True
        Me.txtText.Name = "txtText"
        Me.txtText.ReadOnly = True
        Me.txtText.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtText.Size = New System.Drawing.Size(496, 90)
        Me.txtText.TabIndex = 2
        Me.txtText.WordWrap = False
        '
        'btYes
        '
        Me.btYes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btYes.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.btYes.Location = New System.Drawing.Point(36, 160)
        Me.btYes.Name = "btYes"
        Me.btYes.Size = New System.Drawing.Size(112, 28)
        Me.btYes.TabIndex = 3
        Me.btYes.Text = "Yes"
        Me.btYes.UseVisualStyleBackColor = True
        '
        'btNo
        '
        Me.btNo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btNo.DialogResult = System.Windows.Forms.DialogResult.No
        Me.btNo.Location = New System.Drawing.Point(156, 160)
        Me.btNo.Name = "btNo"
        Me.btNo.Size = New System.Drawing.Size(112, 28)
        Me.btNo.TabIndex = 4
        Me.btNo.Text = "No"
        Me.btNo.UseVisualStyleBackColor = True
        '
        'btYesToAll
        '
        Me.btYesToAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btYesToAll.DialogResult = System.Windows.Forms.DialogResult.Ignore
        Me.btYesToAll.Location = New System.Drawing.Point(276, 160)
        Me.btYesToAll.Name = "btYesToAll"
        Me.btYesToAll.Size = New System.Drawing.Size(112, 28)
        Me.btYesToAll.TabIndex = 5
        Me.btYesToAll.Text = "Yes to All"
        Me.btYesToAll.UseVisualStyleBackColor = True
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(396, 160)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(112, 28)
        Me.btCancel.TabIndex = 6
        Me.btCancel.Text = "Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'frmConfirmAction
        '
        Me.AcceptButton = Me.btYes
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(520, 198)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btYesToAll)
        Me.Controls.Add(Me.btNo)
        Me.Controls.Add(Me.btYes)
        Me.Controls.Add(Me.txtText)
        Me.Controls.Add(Me.lblComponent)
        Me.Controls.Add(Me.lblQuestion)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfirmAction"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Confirm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
