<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGlobalFindMatch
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
    Friend WithEvents lvMatches As System.Windows.Forms.ListView
    Friend WithEvents colID As System.Windows.Forms.ColumnHeader
    Friend WithEvents colCount As System.Windows.Forms.ColumnHeader
    Friend WithEvents colTexts As System.Windows.Forms.ColumnHeader
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lvMatches = New System.Windows.Forms.ListView()
        Me.colID = New System.Windows.Forms.ColumnHeader()
        Me.colCount = New System.Windows.Forms.ColumnHeader()
        Me.colTexts = New System.Windows.Forms.ColumnHeader()
        Me.btOK = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.AutoEllipsis = True
        Me.lblTitle.Location = New System.Drawing.Point(12, 12)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(560, 36)
        Me.lblTitle.TabIndex = 0
        '
        'lvMatches
        '
        Me.lvMatches.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvMatches.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colID, Me.colCount, Me.colTexts})
        Me.lvMatches.FullRowSelect = True
        Me.lvMatches.HideSelection = False
        Me.lvMatches.Location = New System.Drawing.Point(12, 52)
        Me.lvMatches.MultiSelect = False
        Me.lvMatches.Name = "lvMatches"
        Me.lvMatches.Size = New System.Drawing.Size(560, 240)
        Me.lvMatches.TabIndex = 1
        Me.lvMatches.UseCompatibleStateImageBehavior = False
        Me.lvMatches.View = System.Windows.Forms.View.Details
        '
        'colID
        '
        Me.colID.Text = "String ID"
        Me.colID.Width = 70
        '
        'colCount
        '
        Me.colCount.Text = "Translations"
        Me.colCount.Width = 80
        '
        'colTexts
        '
        Me.colTexts.Text = "Texts"
        Me.colTexts.Width = 390
        '
        'btOK
        '
        Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Location = New System.Drawing.Point(342, 300)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(112, 28)
        Me.btOK.TabIndex = 2
        Me.btOK.Text = "OK"
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(460, 300)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(112, 28)
        Me.btCancel.TabIndex = 3
        Me.btCancel.Text = "New Entry"
        '
        'frmGlobalFindMatch
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(584, 338)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.lvMatches)
        Me.Controls.Add(Me.lblTitle)
        Me.MinimizeBox = False
        Me.Name = "frmGlobalFindMatch"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Matches in the Global Translations Database"
        Me.ResumeLayout(False)

    End Sub

End Class
