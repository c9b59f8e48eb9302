<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlLanguageList2
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblFilter As System.Windows.Forms.Label
    Friend WithEvents txtFilter As System.Windows.Forms.TextBox
    Friend WithEvents lvLanguages As System.Windows.Forms.ListView
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colTag As System.Windows.Forms.ColumnHeader

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblFilter = New System.Windows.Forms.Label()
        Me.txtFilter = New System.Windows.Forms.TextBox()
        Me.lvLanguages = New System.Windows.Forms.ListView()
        Me.colName = New System.Windows.Forms.ColumnHeader()
        Me.colTag = New System.Windows.Forms.ColumnHeader()
        Me.SuspendLayout()
        '
        'lblFilter
        '
        Me.lblFilter.Location = New System.Drawing.Point(0, 3)
        Me.lblFilter.Name = "lblFilter"
        Me.lblFilter.Size = New System.Drawing.Size(60, 18)
        Me.lblFilter.TabIndex = 0
        Me.lblFilter.Text = "Filter:"
        '
        'txtFilter
        '
        Me.txtFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFilter.Location = New System.Drawing.Point(64, 0)
        Me.txtFilter.Name = "txtFilter"
        Me.txtFilter.Size = New System.Drawing.Size(336, 20)
        Me.txtFilter.TabIndex = 1
        '
        'lvLanguages
        '
        Me.lvLanguages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvLanguages.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colTag})
        Me.lvLanguages.FullRowSelect = True
        Me.lvLanguages.HideSelection = False
        Me.lvLanguages.Location = New System.Drawing.Point(0, 26)
        Me.lvLanguages.MultiSelect = False
        Me.lvLanguages.Name = "lvLanguages"
        Me.lvLanguages.Size = New System.Drawing.Size(400, 274)
        Me.lvLanguages.TabIndex = 2
        Me.lvLanguages.UseCompatibleStateImageBehavior = False
        Me.lvLanguages.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.Text = "Language"
        Me.colName.Width = 260
        '
        'colTag
        '
        Me.colTag.Text = "Tag"
        Me.colTag.Width = 110
        '
        'ctlLanguageList2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lvLanguages)
        Me.Controls.Add(Me.txtFilter)
        Me.Controls.Add(Me.lblFilter)
        Me.Name = "ctlLanguageList2"
        Me.Size = New System.Drawing.Size(400, 300)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
