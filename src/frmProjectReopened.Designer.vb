<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProjectReopened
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProjectReopened))
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.frameControls = New System.Windows.Forms.GroupBox()
        Me.rbNoControls = New System.Windows.Forms.RadioButton()
        Me.rbRestoreControls = New System.Windows.Forms.RadioButton()
        Me.rbRescanControls = New System.Windows.Forms.RadioButton()
        Me.frameSourceCode = New System.Windows.Forms.GroupBox()
        Me.rbNoSourceCode = New System.Windows.Forms.RadioButton()
        Me.rbRestoreSourceCode = New System.Windows.Forms.RadioButton()
        Me.rbRescanSourceCode = New System.Windows.Forms.RadioButton()
        Me.cbNextTime = New System.Windows.Forms.CheckBox()
        Me.btOK = New System.Windows.Forms.Button()
        Me.btHelp = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ClsProjectBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.frameControls.SuspendLayout()
        Me.frameSourceCode.SuspendLayout()
        CType(Me.ClsProjectBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("Verdana", 14.25!)
        Me.lblTitle.Location = New System.Drawing.Point(8, 8)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(408, 36)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "<project>"
        '
        'frameControls
        '
        Me.frameControls.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.frameControls.Controls.Add(Me.rbNoControls)
        Me.frameControls.Controls.Add(Me.rbRestoreControls)
        Me.frameControls.Controls.Add(Me.rbRescanControls)
        Me.frameControls.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Bold)
        Me.frameControls.ForeColor = System.Drawing.Color.Black
        Me.frameControls.Location = New System.Drawing.Point(8, 48)
        Me.frameControls.Name = "frameControls"
        Me.frameControls.Size = New System.Drawing.Size(398, 126)
        Me.frameControls.TabIndex = 1
        Me.frameControls.TabStop = False
        Me.frameControls.Text = "Controls"
        '
        'rbNoControls
        '
        Me.rbNoControls.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbNoControls.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ClsProjectBindingSource, "RescanControlsAction_NoAction", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rbNoControls.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.ClsProjectBindingSource, "SupportControls", True))
        Me.rbNoControls.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.rbNoControls.Location = New System.Drawing.Point(12, 88)
        Me.rbNoControls.Name = "rbNoControls"
        Me.rbNoControls.Size = New System.Drawing.Size(378, 24)
        Me.rbNoControls.TabIndex = 2
        Me.rbNoControls.TabStop = True
        Me.rbNoControls.Text = "Do not initialise"
        Me.rbNoControls.UseVisualStyleBackColor = True
        '
        'rbRestoreControls
        '
        Me.rbRestoreControls.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbRestoreControls.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ClsProjectBindingSource, "RescanControlsAction_Restore", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rbRestoreControls.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.ClsProjectBindingSource, "SupportControls", True))
        Me.rbRestoreControls.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.rbRestoreControls.Location = New System.Drawing.Point(12, 60)
        Me.rbRestoreControls.Name = "rbRestoreControls"
        Me.rbRestoreControls.Size = New System.Drawing.Size(378, 24)
        Me.rbRestoreControls.TabIndex = 1
        Me.rbRestoreControls.TabStop = True
        Me.rbRestoreControls.Text = "Restore from project database"
        Me.rbRestoreControls.UseVisualStyleBackColor = True
        '
        'rbRescanControls
        '
        Me.rbRescanControls.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbRescanControls.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ClsProjectBindingSource, "RescanControlsAction_Rescan", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rbRescanControls.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.ClsProjectBindingSource, "SupportControls", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rbRescanControls.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.rbRescanControls.Location = New System.Drawing.Point(12, 32)
        Me.rbRescanControls.Name = "rbRescanControls"
        Me.rbRescanControls.Size = New System.Drawing.Size(378, 24)
        Me.rbRescanControls.TabIndex = 0
        Me.rbRescanControls.TabStop = True
        Me.rbRescanControls.Text = "Rescan"
        Me.rbRescanControls.UseVisualStyleBackColor = True
        '
        'frameSourceCode
        '
        Me.frameSourceCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.frameSourceCode.BackColor = System.Drawing.SystemColors.Control
        Me.frameSourceCode.Controls.Add(Me.rbNoSourceCode)
        Me.frameSourceCode.Controls.Add(Me.rbRestoreSourceCode)
        Me.frameSourceCode.Controls.Add(Me.rbRescanSourceCode)
        Me.frameSourceCode.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Bold)
        Me.frameSourceCode.ForeColor = System.Drawing.Color.Black
        Me.frameSourceCode.Location = New System.Drawing.Point(8, 182)
        Me.frameSourceCode.Name = "frameSourceCode"
        Me.frameSourceCode.Size = New System.Drawing.Size(398, 126)
        Me.frameSourceCode.TabIndex = 2
        Me.frameSourceCode.TabStop = False
        Me.frameSourceCode.Text = "Source Code"
        '
        'rbNoSourceCode
        '
        Me.rbNoSourceCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbNoSourceCode.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ClsProjectBindingSource, "RescanSourceAction_NoAction", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rbNoSourceCode.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.ClsProjectBindingSource, "SupportSourceCode", True))
        Me.rbNoSourceCode.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.rbNoSourceCode.Location = New System.Drawing.Point(12, 88)
        Me.rbNoSourceCode.Name = "rbNoSourceCode"
        Me.rbNoSourceCode.Size = New System.Drawing.Size(378, 24)
        Me.rbNoSourceCode.TabIndex = 3
        Me.rbNoSourceCode.TabStop = True
        Me.rbNoSourceCode.Text = "Do not initialise"
        Me.rbNoSourceCode.UseVisualStyleBackColor = True
        '
        'rbRestoreSourceCode
        '
        Me.rbRestoreSourceCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbRestoreSourceCode.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ClsProjectBindingSource, "RescanSourceAction_Restore", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rbRestoreSourceCode.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.ClsProjectBindingSource, "SupportSourceCode", True))
        Me.rbRestoreSourceCode.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.rbRestoreSourceCode.Location = New System.Drawing.Point(12, 60)
        Me.rbRestoreSourceCode.Name = "rbRestoreSourceCode"
        Me.rbRestoreSourceCode.Size = New System.Drawing.Size(378, 24)
        Me.rbRestoreSourceCode.TabIndex = 2
        Me.rbRestoreSourceCode.TabStop = True
        Me.rbRestoreSourceCode.Text = "Restore from project database"
        Me.rbRestoreSourceCode.UseVisualStyleBackColor = True
        '
        'rbRescanSourceCode
        '
        Me.rbRescanSourceCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbRescanSourceCode.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ClsProjectBindingSource, "RescanSourceAction_Rescan", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rbRescanSourceCode.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.ClsProjectBindingSource, "SupportSourceCode", True))
        Me.rbRescanSourceCode.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.rbRescanSourceCode.Location = New System.Drawing.Point(12, 32)
        Me.rbRescanSourceCode.Name = "rbRescanSourceCode"
        Me.rbRescanSourceCode.Size = New System.Drawing.Size(378, 24)
        Me.rbRescanSourceCode.TabIndex = 1
        Me.rbRescanSourceCode.TabStop = True
        Me.rbRescanSourceCode.Text = "Rescan"
        Me.rbRescanSourceCode.UseVisualStyleBackColor = True
        '
        'cbNextTime
        '
        Me.cbNextTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbNextTime.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.cbNextTime.Location = New System.Drawing.Point(20, 314)
        Me.cbNextTime.Name = "cbNextTime"
        Me.cbNextTime.Size = New System.Drawing.Size(378, 24)
        Me.cbNextTime.TabIndex = 3
        Me.cbNextTime.Text = "Show this dialog next time"
        Me.cbNextTime.UseVisualStyleBackColor = True
        '
        'btOK
        '
        Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.btOK.Location = New System.Drawing.Point(294, 346)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(112, 28)
        Me.btOK.TabIndex = 4
        Me.btOK.Text = "OK"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'btHelp
        '
        Me.btHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btHelp.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.btHelp.Location = New System.Drawing.Point(12, 346)
        Me.btHelp.Name = "btHelp"
        Me.btHelp.Size = New System.Drawing.Size(112, 28)
        Me.btHelp.TabIndex = 5
        Me.btHelp.Text = "Help"
        Me.btHelp.UseVisualStyleBackColor = True
        '
        'ClsProjectBindingSource
        '
        Me.ClsProjectBindingSource.DataSource = GetType(MultiLang.clsProject)
        '
        'frmProjectReopened
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(414, 383)
        Me.Controls.Add(Me.btHelp)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.cbNextTime)
        Me.Controls.Add(Me.frameSourceCode)
        Me.Controls.Add(Me.frameControls)
        Me.Controls.Add(Me.lblTitle)
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider1.SetHelpKeyword(Me, "The_Project_Selected_Dialog.htm")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProjectReopened"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Project selected"
        Me.frameControls.ResumeLayout(False)
        Me.frameSourceCode.ResumeLayout(False)
        CType(Me.ClsProjectBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents frameControls As System.Windows.Forms.GroupBox
    Friend WithEvents rbNoControls As System.Windows.Forms.RadioButton
    Friend WithEvents rbRestoreControls As System.Windows.Forms.RadioButton
    Friend WithEvents rbRescanControls As System.Windows.Forms.RadioButton
    Friend WithEvents frameSourceCode As System.Windows.Forms.GroupBox
    Friend WithEvents rbNoSourceCode As System.Windows.Forms.RadioButton
    Friend WithEvents rbRestoreSourceCode As System.Windows.Forms.RadioButton
    Friend WithEvents rbRescanSourceCode As System.Windows.Forms.RadioButton
    Friend WithEvents cbNextTime As System.Windows.Forms.CheckBox
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents btHelp As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ClsProjectBindingSource As System.Windows.Forms.BindingSource
End Class
