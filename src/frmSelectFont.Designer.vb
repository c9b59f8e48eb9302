<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectFont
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

    Friend WithEvents lblLanguage As System.Windows.Forms.Label
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents lblFont As System.Windows.Forms.Label
    Friend WithEvents cboFont As System.Windows.Forms.ComboBox
    Friend WithEvents lblSize As System.Windows.Forms.Label
    Friend WithEvents nudSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtSample As System.Windows.Forms.TextBox
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblLanguage = New System.Windows.Forms.Label()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.lblFont = New System.Windows.Forms.Label()
        Me.cboFont = New System.Windows.Forms.ComboBox()
        Me.lblSize = New System.Windows.Forms.Label()
        Me.nudSize = New System.Windows.Forms.NumericUpDown()
        Me.txtSample = New System.Windows.Forms.TextBox()
        Me.btOK = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        CType(Me.nudSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblLanguage
        '
        Me.lblLanguage.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold)
        Me.lblLanguage.Location = New System.Drawing.Point(12, 12)
        Me.lblLanguage.Name = "lblLanguage"
        Me.lblLanguage.Size = New System.Drawing.Size(420, 22)
        Me.lblLanguage.TabIndex = 0
        '
        'lblCaption
        '
        Me.lblCaption.Location = New System.Drawing.Point(12, 38)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(420, 18)
        Me.lblCaption.TabIndex = 1
        '
        'lblFont
        '
        Me.lblFont.Location = New System.Drawing.Point(12, 66)
        Me.lblFont.Name = "lblFont"
        Me.lblFont.Size = New System.Drawing.Size(80, 18)
        Me.lblFont.TabIndex = 2
        Me.lblFont.Text = "Font:"
        '
        'cboFont
        '
        Me.cboFont.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFont.Location = New System.Drawing.Point(96, 63)
        Me.cboFont.Name = "cboFont"
        Me.cboFont.Size = New System.Drawing.Size(220, 21)
        Me.cboFont.Sorted = True
        Me.cboFont.TabIndex = 3
        '
        'lblSize
        '
        Me.lblSize.Location = New System.Drawing.Point(324, 66)
        Me.lblSize.Name = "lblSize"
        Me.lblSize.Size = New System.Drawing.Size(50, 18)
        Me.lblSize.TabIndex = 4
        Me.lblSize.Text = "Size:"
        '
        'nudSize
        '
        Me.nudSize.Location = New System.Drawing.Point(376, 63)
        Me.nudSize.Maximum = New Decimal(New Integer() {72, 0, 0, 0})
        Me.nudSize.Minimum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.nudSize.Name = "nudSize"
        Me.nudSize.Size = New System.Drawing.Size(56, 20)
        Me.nudSize.TabIndex = 5
        Me.nudSize.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'txtSample
        '
        Me.txtSample.Location = New System.Drawing.Point(12, 94)
        Me.txtSample.Multiline = True
        Me.txtSample.Name = "txtSample"
        Me.txtSample.ReadOnly = True
        Me.txtSample.Size = New System.Drawing.Size(420, 90)
        Me.txtSample.TabIndex = 6
        '
        'btOK
        '
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Location = New System.Drawing.Point(202, 194)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(112, 28)
        Me.btOK.TabIndex = 7
        Me.btOK.Text = "OK"
        '
        'btCancel
        '
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(320, 194)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(112, 28)
        Me.btCancel.TabIndex = 8
        Me.btCancel.Text = "Cancel"
        '
        'frmSelectFont
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(444, 232)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.txtSample)
        Me.Controls.Add(Me.nudSize)
        Me.Controls.Add(Me.lblSize)
        Me.Controls.Add(Me.cboFont)
        Me.Controls.Add(Me.lblFont)
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.lblLanguage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSelectFont"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select Font"
        CType(Me.nudSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
