<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLanguageSwitching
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

    Friend WithEvents lblComponents As System.Windows.Forms.Label
    Friend WithEvents btAll As System.Windows.Forms.Button
    Friend WithEvents btNone As System.Windows.Forms.Button
    Friend WithEvents btInvert As System.Windows.Forms.Button
    Friend WithEvents dgvComponents As System.Windows.Forms.DataGridView
    Friend WithEvents colComponentName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComponentSelected As MultiLang.clsDgvCheckboxColumn
    Friend WithEvents colMlUpdateControls As MultiLang.clsDgvBooleanTextColumn
    Friend WithEvents colAddHandler As MultiLang.clsDgvBooleanTextColumn
    Friend WithEvents colRemoveHandler As MultiLang.clsDgvBooleanTextColumn
    Friend WithEvents bsComponents As System.Windows.Forms.BindingSource
    Friend WithEvents btHelp As System.Windows.Forms.Button
    Friend WithEvents btRemove As System.Windows.Forms.Button
    Friend WithEvents btAdd As System.Windows.Forms.Button
    Friend WithEvents btClose As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblComponents = New System.Windows.Forms.Label()
        Me.btAll = New System.Windows.Forms.Button()
        Me.btNone = New System.Windows.Forms.Button()
        Me.btInvert = New System.Windows.Forms.Button()
        Me.dgvComponents = New System.Windows.Forms.DataGridView()
        Me.colComponentName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComponentSelected = New MultiLang.clsDgvCheckboxColumn()
        Me.colMlUpdateControls = New MultiLang.clsDgvBooleanTextColumn()
        Me.colAddHandler = New MultiLang.clsDgvBooleanTextColumn()
        Me.colRemoveHandler = New MultiLang.clsDgvBooleanTextColumn()
        Me.bsComponents = New System.Windows.Forms.BindingSource(Me.components)
        Me.btHelp = New System.Windows.Forms.Button()
        Me.btRemove = New System.Windows.Forms.Button()
        Me.btAdd = New System.Windows.Forms.Button()
        Me.btClose = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        CType(Me.dgvComponents, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsComponents, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblComponents
        '
        Me.lblComponents.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.lblComponents.Location = New System.Drawing.Point(4, 4)
        Me.lblComponents.Name = "lblComponents"
        Me.lblComponents.Size = New System.Drawing.Size(250, 25)
        Me.lblComponents.TabIndex = 0
        Me.lblComponents.Text = "Components"
        '
        'btAll
        '
        Me.btAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btAll.Location = New System.Drawing.Point(485, 4)
        Me.btAll.Name = "btAll"
        Me.btAll.Size = New System.Drawing.Size(90, 26)
        Me.btAll.TabIndex = 1
        Me.btAll.Text = "All"
        '
        'btNone
        '
        Me.btNone.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btNone.Location = New System.Drawing.Point(581, 4)
        Me.btNone.Name = "btNone"
        Me.btNone.Size = New System.Drawing.Size(90, 26)
        Me.btNone.TabIndex = 2
        Me.btNone.Text = "None"
        '
        'btInvert
        '
        Me.btInvert.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btInvert.Location = New System.Drawing.Point(677, 4)
        Me.btInvert.Name = "btInvert"
        Me.btInvert.Size = New System.Drawing.Size(90, 26)
        Me.btInvert.TabIndex = 3
        Me.btInvert.Text = "Invert"
        '
        'dgvComponents
        '
        Me.dgvComponents.AllowUserToAddRows = False
        Me.dgvComponents.AllowUserToDeleteRows = False
        Me.dgvComponents.AllowUserToResizeRows = False
        Me.dgvComponents.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvComponents.AutoGenerateColumns = False
        Me.dgvComponents.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvComponents.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvComponents.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colComponentName, Me.colComponentSelected, Me.colMlUpdateControls, Me.colAddHandler, Me.colRemoveHandler})
        Me.dgvComponents.Location = New System.Drawing.Point(4, 34)
        Me.dgvComponents.Name = "dgvComponents"
        Me.dgvComponents.RowHeadersVisible = False
        Me.dgvComponents.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvComponents.Size = New System.Drawing.Size(763, 374)
        Me.dgvComponents.TabIndex = 4
        '
        'colComponentName
        '
        Me.colComponentName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colComponentName.DataPropertyName = "ComponentName"
        Me.colComponentName.FillWeight = 50.0!
        Me.colComponentName.HeaderText = "Component Name"
        Me.colComponentName.Name = "colComponentName"
        Me.colComponentName.ReadOnly = True
        '
        'colComponentSelected
        '
        Me.colComponentSelected.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colComponentSelected.DataPropertyName = "Selected"
        Me.colComponentSelected.FillWeight = 20.0!
        Me.colComponentSelected.HeaderText = "Selected"
        Me.colComponentSelected.ImageChecked = ProjectResources.Checked
        Me.colComponentSelected.ImageUnchecked = ProjectResources.UnChecked
        Me.colComponentSelected.Name = "colComponentSelected"
        Me.colComponentSelected.ShowRightBorder = True
        '
        'colMlUpdateControls
        '
        Me.colMlUpdateControls.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colMlUpdateControls.DataPropertyName = "MlUpdateControlsBind"
        Me.colMlUpdateControls.FillWeight = 40.0!
        Me.colMlUpdateControls.HeaderText = "Add function ml_UpdateControls"
        Me.colMlUpdateControls.ImageFalse = ProjectResources.RedCrossSmall
        Me.colMlUpdateControls.ImageTrue = ProjectResources.CheckMarkSmallIcon
        Me.colMlUpdateControls.Name = "colMlUpdateControls"
        Me.colMlUpdateControls.ReadOnly = True
        Me.colMlUpdateControls.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colAddHandler
        '
        Me.colAddHandler.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colAddHandler.DataPropertyName = "AddHandlerBind"
        Me.colAddHandler.FillWeight = 40.0!
        Me.colAddHandler.HeaderText = "AddHandler LanguageChanged"
        Me.colAddHandler.ImageFalse = ProjectResources.RedCrossSmall
        Me.colAddHandler.ImageTrue = ProjectResources.CheckMarkSmallIcon
        Me.colAddHandler.Name = "colAddHandler"
        Me.colAddHandler.ReadOnly = True
        Me.colAddHandler.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colRemoveHandler
        '
        Me.colRemoveHandler.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colRemoveHandler.DataPropertyName = "RemoveHandlerBind"
        Me.colRemoveHandler.FillWeight = 40.0!
        Me.colRemoveHandler.HeaderText = "RemoveHandler LanguageChanged"
        Me.colRemoveHandler.ImageFalse = ProjectResources.RedCrossSmall
        Me.colRemoveHandler.ImageTrue = ProjectResources.CheckMarkSmallIcon
        Me.colRemoveHandler.Name = "colRemoveHandler"
        Me.colRemoveHandler.ReadOnly = True
        Me.colRemoveHandler.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'bsComponents
        '
        Me.bsComponents.DataSource = GetType(MultiLang.clsLanguageSwitchingCompListItem)
        '
        'btHelp
        '
        Me.btHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btHelp.Location = New System.Drawing.Point(7, 415)
        Me.btHelp.Name = "btHelp"
        Me.btHelp.Size = New System.Drawing.Size(80, 54)
        Me.btHelp.TabIndex = 5
        Me.btHelp.Text = "Help"
        '
        'btRemove
        '
        Me.btRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btRemove.Location = New System.Drawing.Point(405, 415)
        Me.btRemove.Name = "btRemove"
        Me.btRemove.Size = New System.Drawing.Size(136, 54)
        Me.btRemove.TabIndex = 6
        Me.btRemove.Text = "Remove Support"
        '
        'btAdd
        '
        Me.btAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btAdd.Location = New System.Drawing.Point(547, 415)
        Me.btAdd.Name = "btAdd"
        Me.btAdd.Size = New System.Drawing.Size(136, 54)
        Me.btAdd.TabIndex = 7
        Me.btAdd.Text = "Add Support"
        '
        'btClose
        '
        Me.btClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btClose.Location = New System.Drawing.Point(689, 415)
        Me.btClose.Name = "btClose"
        Me.btClose.Size = New System.Drawing.Size(80, 54)
        Me.btClose.TabIndex = 8
        Me.btClose.Text = "Close"
        Me.btClose.DialogResult = System.Windows.Forms.DialogResult.OK
        '
        'frmLanguageSwitching
        '
        Me.AcceptButton = Me.btClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btClose
        Me.ClientSize = New System.Drawing.Size(772, 474)
        Me.Controls.Add(Me.dgvComponents)
        Me.Controls.Add(Me.btInvert)
        Me.Controls.Add(Me.btNone)
        Me.Controls.Add(Me.btAll)
        Me.Controls.Add(Me.btRemove)
        Me.Controls.Add(Me.btHelp)
        Me.Controls.Add(Me.btClose)
        Me.Controls.Add(Me.btAdd)
        Me.Controls.Add(Me.lblComponents)
        Me.HelpProvider1.SetHelpKeyword(Me, "The_Language_Switching_Dialog.htm")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmLanguageSwitching"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Language Switching"
        CType(Me.dgvComponents, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsComponents, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
