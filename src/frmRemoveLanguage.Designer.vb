<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRemoveLanguage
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
    Friend WithEvents rbCurrentProject As System.Windows.Forms.RadioButton
    Friend WithEvents rbAllProjects As System.Windows.Forms.RadioButton
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents btYes As System.Windows.Forms.Button
    Friend WithEvents btNo As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblQuestion = New System.Windows.Forms.Label()
        Me.rbCurrentProject = New System.Windows.Forms.RadioButton()
        Me.rbAllProjects = New System.Windows.Forms.RadioButton()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.btYes = New System.Windows.Forms.Button()
        Me.btNo = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblQuestion
        '
        Me.lblQuestion.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblQuestion.Location = New System.Drawing.Point(12, 12)
        Me.lblQuestion.Name = "lblQuestion"
        Me.lblQuestion.Size = New System.Drawing.Size(400, 36)
        Me.lblQuestion.TabIndex = 0
        '
        'rbCurrentProject
        '
        Me.rbCurrentProject.Location = New System.Drawing.Point(20, 54)
        Me.rbCurrentProject.Name = "rbCurrentProject"
        Me.rbCurrentProject.Size = New System.Drawing.Size(392, 22)
        Me.rbCurrentProject.TabIndex = 1
        '
        'rbAllProjects
        '
        Me.rbAllProjects.Checked = True
        Me.rbAllProjects.Location = New System.Drawing.Point(20, 78)
        Me.rbAllProjects.Name = "rbAllProjects"
        Me.rbAllProjects.Size = New System.Drawing.Size(392, 22)
        Me.rbAllProjects.TabIndex = 2
        Me.rbAllProjects.TabStop = True
        '
        'lblWarning
        '
        Me.lblWarning.Location = New System.Drawing.Point(12, 106)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(400, 36)
        Me.lblWarning.TabIndex = 3
        '
        'btYes
        '
        Me.btYes.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.btYes.Location = New System.Drawing.Point(182, 148)
        Me.btYes.Name = "btYes"
        Me.btYes.Size = New System.Drawing.Size(112, 28)
        Me.btYes.TabIndex = 4
        Me.btYes.Text = "Remove"
        '
        'btNo
        '
        Me.btNo.DialogResult = System.Windows.Forms.DialogResult.No
        Me.btNo.Location = New System.Drawing.Point(300, 148)
        Me.btNo.Name = "btNo"
        Me.btNo.Size = New System.Drawing.Size(112, 28)
        Me.btNo.TabIndex = 5
        Me.btNo.Text = "Cancel"
        '
        'frmRemoveLanguage
        '
        Me.AcceptButton = Me.btNo
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btNo
        Me.ClientSize = New System.Drawing.Size(424, 186)
        Me.Controls.Add(Me.btNo)
        Me.Controls.Add(Me.btYes)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.rbAllProjects)
        Me.Controls.Add(Me.rbCurrentProject)
        Me.Controls.Add(Me.lblQuestion)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRemoveLanguage"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Remove Language"
        Me.ResumeLayout(False)

    End Sub

End Class
