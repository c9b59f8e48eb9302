Partial Class frmGlobalAlternatives
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cmdAdd As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdPrefer As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents tgvAlternatives As TreeGridViewVirtual.TreeGridView
    Friend WithEvents colLanguage As TreeGridViewVirtual.TreeGridColumn
    Friend WithEvents colText As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGlobalAlternatives))
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdPrefer = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdHelp = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.tgvAlternatives = New TreeGridViewVirtual.TreeGridView()
        Me.colLanguage = New TreeGridViewVirtual.TreeGridColumn()
        Me.colText = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.tgvAlternatives, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAdd.Location = New System.Drawing.Point(432, 12)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(116, 28)
        Me.cmdAdd.TabIndex = 1
        Me.cmdAdd.Text = "Add"
        '
        'cmdDelete
        '
        Me.cmdDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDelete.Location = New System.Drawing.Point(432, 48)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(116, 28)
        Me.cmdDelete.TabIndex = 2
        Me.cmdDelete.Text = "Delete"
        '
        'cmdPrefer
        '
        Me.cmdPrefer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPrefer.Location = New System.Drawing.Point(432, 84)
        Me.cmdPrefer.Name = "cmdPrefer"
        Me.cmdPrefer.Size = New System.Drawing.Size(116, 28)
        Me.cmdPrefer.TabIndex = 3
        Me.cmdPrefer.Text = "Prefer"
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(432, 252)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(116, 28)
        Me.cmdClose.TabIndex = 4
        Me.cmdClose.Text = "Close"
        '
        'cmdHelp
        '
        Me.cmdHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdHelp.Location = New System.Drawing.Point(432, 216)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(116, 28)
        Me.cmdHelp.TabIndex = 5
        Me.cmdHelp.Text = "Help"
        '
        'tgvAlternatives
        '
        Me.tgvAlternatives.AllowUserToAddRows = False
        Me.tgvAlternatives.AllowUserToDeleteRows = False
        Me.tgvAlternatives.AllowUserToResizeRows = False
        Me.tgvAlternatives.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tgvAlternatives.BackgroundColor = System.Drawing.SystemColors.Window
        Me.tgvAlternatives.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tgvAlternatives.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.tgvAlternatives.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colLanguage, Me.colText})
        Me.tgvAlternatives.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.tgvAlternatives.ImageList = Nothing
        Me.tgvAlternatives.Location = New System.Drawing.Point(8, 12)
        Me.tgvAlternatives.Name = "tgvAlternatives"
        Me.tgvAlternatives.RowHeadersVisible = False
        Me.tgvAlternatives.ShowHiddenNodes = False
        Me.tgvAlternatives.Size = New System.Drawing.Size(415, 267)
        Me.tgvAlternatives.TabIndex = 6
        '
        'colLanguage
        '
        Me.colLanguage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colLanguage.DefaultNodeImage = Nothing
        Me.colLanguage.HeaderText = "Language"
        Me.colLanguage.Name = "colLanguage"
        Me.colLanguage.ReadOnly = True
        Me.colLanguage.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colLanguage.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colText
        '
        Me.colText.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colText.HeaderText = "Text"
        Me.colText.Name = "colText"
        Me.colText.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'frmGlobalAlternatives
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(556, 288)
        Me.Controls.Add(Me.tgvAlternatives)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdPrefer)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdAdd)
        Me.HelpProvider1.SetHelpKeyword(Me, "Edit_Alternative_Translations_in_the_Global_Database.htm")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmGlobalAlternatives"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Alternative Translations"
        CType(Me.tgvAlternatives, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
