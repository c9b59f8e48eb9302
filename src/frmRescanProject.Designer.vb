<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRescanProject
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
    Friend WithEvents lblProjects As System.Windows.Forms.Label
    Friend WithEvents cbNextTime As System.Windows.Forms.CheckBox
    Friend WithEvents btRescan As System.Windows.Forms.Button
    Friend WithEvents btSelectProject As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblQuestion = New System.Windows.Forms.Label()
        Me.lblProjects = New System.Windows.Forms.Label()
        Me.cbNextTime = New System.Windows.Forms.CheckBox()
        Me.btRescan = New System.Windows.Forms.Button()
        Me.btSelectProject = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblQuestion
        '
        Me.lblQuestion.Location = New System.Drawing.Point(12, 12)
        Me.lblQuestion.Name = "lblQuestion"
        Me.lblQuestion.Size = New System.Drawing.Size(384, 20)
        Me.lblQuestion.TabIndex = 0
        '
        'lblProjects
        '
        Me.lblProjects.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblProjects.Location = New System.Drawing.Point(12, 36)
        Me.lblProjects.Name = "lblProjects"
        Me.lblProjects.Size = New System.Drawing.Size(384, 44)
        Me.lblProjects.TabIndex = 1
        '
        'cbNextTime
        '
        Me.cbNextTime.Location = New System.Drawing.Point(12, 86)
        Me.cbNextTime.Name = "cbNextTime"
        Me.cbNextTime.Size = New System.Drawing.Size(384, 24)
        Me.cbNextTime.TabIndex = 2
        Me.cbNextTime.Text = "Show this dialog next time"
        Me.cbNextTime.UseVisualStyleBackColor = True
        '
        'btRescan
        '
        Me.btRescan.Location = New System.Drawing.Point(12, 118)
        Me.btRescan.Name = "btRescan"
        Me.btRescan.Size = New System.Drawing.Size(124, 28)
        Me.btRescan.TabIndex = 3
        Me.btRescan.Text = "Rescan"
        Me.btRescan.UseVisualStyleBackColor = True
        '
        'btSelectProject
        '
        Me.btSelectProject.Location = New System.Drawing.Point(142, 118)
        Me.btSelectProject.Name = "btSelectProject"
        Me.btSelectProject.Size = New System.Drawing.Size(124, 28)
        Me.btSelectProject.TabIndex = 4
        Me.btSelectProject.Text = "Select Project"
        Me.btSelectProject.UseVisualStyleBackColor = True
        '
        'btCancel
        '
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(272, 118)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(124, 28)
        Me.btCancel.TabIndex = 5
        Me.btCancel.Text = "Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'frmRescanProject
        '
        Me.AcceptButton = Me.btRescan
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(408, 156)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btSelectProject)
        Me.Controls.Add(Me.btRescan)
        Me.Controls.Add(Me.cbNextTime)
        Me.Controls.Add(Me.lblProjects)
        Me.Controls.Add(Me.lblQuestion)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRescanProject"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Rescan"
        Me.ResumeLayout(False)

    End Sub

End Class
