<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectProjects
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
    Friend WithEvents clbProjects As System.Windows.Forms.CheckedListBox
    Friend WithEvents btAll As System.Windows.Forms.Button
    Friend WithEvents btNone As System.Windows.Forms.Button
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.clbProjects = New System.Windows.Forms.CheckedListBox()
        Me.btAll = New System.Windows.Forms.Button()
        Me.btNone = New System.Windows.Forms.Button()
        Me.btOK = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Location = New System.Drawing.Point(12, 12)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(300, 18)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Select the projects to work on"
        '
        'clbProjects
        '
        Me.clbProjects.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.clbProjects.CheckOnClick = True
        Me.clbProjects.IntegralHeight = False
        Me.clbProjects.Location = New System.Drawing.Point(12, 34)
        Me.clbProjects.Name = "clbProjects"
        Me.clbProjects.Size = New System.Drawing.Size(300, 240)
        Me.clbProjects.TabIndex = 1
        '
        'btAll
        '
        Me.btAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btAll.Location = New System.Drawing.Point(320, 34)
        Me.btAll.Name = "btAll"
        Me.btAll.Size = New System.Drawing.Size(100, 28)
        Me.btAll.TabIndex = 2
        Me.btAll.Text = "All"
        '
        'btNone
        '
        Me.btNone.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btNone.Location = New System.Drawing.Point(320, 68)
        Me.btNone.Name = "btNone"
        Me.btNone.Size = New System.Drawing.Size(100, 28)
        Me.btNone.TabIndex = 3
        Me.btNone.Text = "None"
        '
        'btOK
        '
        Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Location = New System.Drawing.Point(320, 212)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(100, 28)
        Me.btOK.TabIndex = 4
        Me.btOK.Text = "OK"
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(320, 246)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(100, 28)
        Me.btCancel.TabIndex = 5
        Me.btCancel.Text = "Cancel"
        '
        'frmSelectProjects
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(432, 286)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.btNone)
        Me.Controls.Add(Me.btAll)
        Me.Controls.Add(Me.clbProjects)
        Me.Controls.Add(Me.lblTitle)
        Me.MinimizeBox = False
        Me.Name = "frmSelectProjects"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select Projects"
        Me.ResumeLayout(False)

    End Sub

End Class
