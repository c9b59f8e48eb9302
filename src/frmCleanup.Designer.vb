<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCleanup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCleanup))
        Me.Wiz = New WizardBase.WizardControl()
        Me.stepInfo = New WizardBase.WizardStep()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.stepComponents = New WizardBase.WizardStep()
        Me.listExistingComponents = New System.Windows.Forms.ListBox()
        Me.bsExistingComponents = New System.Windows.Forms.BindingSource(Me.components)
        Me.btRemoveComponent = New System.Windows.Forms.Button()
        Me.btComponentRenamed = New System.Windows.Forms.Button()
        Me.dgvMissingComponents = New System.Windows.Forms.DataGridView()
        Me.colProject = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComponent = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.bsMissingComponents = New System.Windows.Forms.BindingSource(Me.components)
        Me.stepControls = New WizardBase.WizardStep()
        Me.listExistingControls = New System.Windows.Forms.ListBox()
        Me.bsExistingControls = New System.Windows.Forms.BindingSource(Me.components)
        Me.brRemoveControl = New System.Windows.Forms.Button()
        Me.btControlRenamed = New System.Windows.Forms.Button()
        Me.dgvMissingControls = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colControl = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.bsMissingControls = New System.Windows.Forms.BindingSource(Me.components)
        Me.stepStringIDs = New WizardBase.WizardStep()
        Me.dgvStrings = New System.Windows.Forms.DataGridView()
        Me.colSelected = New MultiLang.clsDgvCheckboxColumn()
        Me.colStringID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colText = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Projects = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btInvert = New System.Windows.Forms.Button()
        Me.btNone = New System.Windows.Forms.Button()
        Me.btAll = New System.Windows.Forms.Button()
        Me.btDelete = New System.Windows.Forms.Button()
        Me.ilUpDown = New System.Windows.Forms.ImageList(Me.components)
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.stepInfo.ContentPanel.SuspendLayout()
        Me.stepInfo.SuspendLayout()
        Me.stepComponents.ContentPanel.SuspendLayout()
        Me.stepComponents.SuspendLayout()
        CType(Me.bsExistingComponents, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvMissingComponents, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsMissingComponents, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.stepControls.ContentPanel.SuspendLayout()
        Me.stepControls.SuspendLayout()
        CType(Me.bsExistingControls, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvMissingControls, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsMissingControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.stepStringIDs.ContentPanel.SuspendLayout()
        Me.stepStringIDs.SuspendLayout()
        CType(Me.dgvStrings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Wiz
        '
        Me.Wiz.BackEnabled = False
        Me.Wiz.ButtonHeight = 24
        Me.Wiz.ButtonSpacing = 8
        Me.Wiz.ButtonWidth = 75
        Me.Wiz.CancelEnabled = True
        Me.Wiz.CancelVisible = True
        Me.Wiz.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Wiz.HelpEnabled = True
        Me.Wiz.HelpVisible = True
        Me.Wiz.Location = New System.Drawing.Point(0, 0)
        Me.Wiz.Name = "Wiz"
        Me.Wiz.NextFinishEnabled = True
        Me.Wiz.Size = New System.Drawing.Size(647, 435)
        Me.Wiz.WizardSteps.AddRange(New WizardBase.WizardStep() {Me.stepInfo, Me.stepComponents, Me.stepControls, Me.stepStringIDs})
        '
        'stepInfo
        '
        Me.stepInfo.BackColor = System.Drawing.Color.White
        Me.stepInfo.BindingImage = Nothing
        '
        'stepInfo.ContentPanel
        '
        Me.stepInfo.ContentPanel.Controls.Add(Me.WebBrowser1)
        Me.stepInfo.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.stepInfo.ContentPanel.Location = New System.Drawing.Point(164, 80)
        Me.stepInfo.ContentPanel.Name = "ContentPanel"
        Me.stepInfo.ContentPanel.Size = New System.Drawing.Size(483, 315)
        Me.stepInfo.ContentPanel.TabIndex = 3
        Me.stepInfo.Icon = Global.MultiLang.My.Resources.ProjectResources.MultiLang1
        Me.stepInfo.LeftPair.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(23, Byte), Integer), CType(CType(53, Byte), Integer), CType(CType(98, Byte), Integer))
        Me.stepInfo.LeftPair.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(187, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.stepInfo.LeftPair.Gradient = 90
        Me.stepInfo.LeftPanelVisible = True
        Me.stepInfo.Name = "stepInfo"
        Me.stepInfo.Size = New System.Drawing.Size(647, 395)
        Me.stepInfo.Subtitle = ""
        Me.stepInfo.Title = "Clean up the project database"
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser1.IsWebBrowserContextMenuEnabled = False
        Me.WebBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.ScrollBarsEnabled = False
        Me.WebBrowser1.Size = New System.Drawing.Size(483, 315)
        Me.WebBrowser1.TabIndex = 0
        '
        'stepComponents
        '
        Me.stepComponents.BackColor = System.Drawing.Color.White
        Me.stepComponents.BindingImage = Nothing
        '
        'stepComponents.ContentPanel
        '
        Me.stepComponents.ContentPanel.Controls.Add(Me.listExistingComponents)
        Me.stepComponents.ContentPanel.Controls.Add(Me.btRemoveComponent)
        Me.stepComponents.ContentPanel.Controls.Add(Me.btComponentRenamed)
        Me.stepComponents.ContentPanel.Controls.Add(Me.dgvMissingComponents)
        Me.stepComponents.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.stepComponents.ContentPanel.Location = New System.Drawing.Point(0, 80)
        Me.stepComponents.ContentPanel.Name = "ContentPanel"
        Me.stepComponents.ContentPanel.Size = New System.Drawing.Size(647, 315)
        Me.stepComponents.ContentPanel.TabIndex = 3
        Me.stepComponents.Icon = Global.MultiLang.My.Resources.ProjectResources.MultiLang1
        Me.stepComponents.LeftPair.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(23, Byte), Integer), CType(CType(53, Byte), Integer), CType(CType(98, Byte), Integer))
        Me.stepComponents.LeftPair.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(187, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.stepComponents.LeftPair.Gradient = 90
        Me.stepComponents.LeftPanelVisible = False
        Me.stepComponents.Name = "stepComponents"
        Me.stepComponents.Size = New System.Drawing.Size(647, 395)
        Me.stepComponents.Subtitle = "The following list shows components which are no longer present"
        Me.stepComponents.Title = "Missing components"
        '
        'listExistingComponents
        '
        Me.listExistingComponents.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listExistingComponents.DataSource = Me.bsExistingComponents
        Me.listExistingComponents.FormattingEnabled = True
        Me.listExistingComponents.Location = New System.Drawing.Point(376, 72)
        Me.listExistingComponents.Name = "listExistingComponents"
        Me.listExistingComponents.Size = New System.Drawing.Size(255, 121)
        Me.listExistingComponents.TabIndex = 4
        '
        'bsExistingComponents
        '
        Me.bsExistingComponents.AllowNew = False
        '
        'btRemoveComponent
        '
        Me.btRemoveComponent.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btRemoveComponent.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btRemoveComponent.Location = New System.Drawing.Point(376, 255)
        Me.btRemoveComponent.Name = "btRemoveComponent"
        Me.btRemoveComponent.Size = New System.Drawing.Size(256, 40)
        Me.btRemoveComponent.TabIndex = 3
        Me.btRemoveComponent.Text = "Remove references to this component"
        Me.btRemoveComponent.UseVisualStyleBackColor = True
        '
        'btComponentRenamed
        '
        Me.btComponentRenamed.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btComponentRenamed.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btComponentRenamed.Location = New System.Drawing.Point(375, 20)
        Me.btComponentRenamed.Name = "btComponentRenamed"
        Me.btComponentRenamed.Size = New System.Drawing.Size(256, 40)
        Me.btComponentRenamed.TabIndex = 1
        Me.btComponentRenamed.Text = "Component has been renamed to..."
        Me.btComponentRenamed.UseVisualStyleBackColor = True
        '
        'dgvMissingComponents
        '
        Me.dgvMissingComponents.AllowUserToAddRows = False
        Me.dgvMissingComponents.AllowUserToDeleteRows = False
        Me.dgvMissingComponents.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvMissingComponents.AutoGenerateColumns = False
        Me.dgvMissingComponents.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvMissingComponents.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMissingComponents.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colProject, Me.colComponent})
        Me.dgvMissingComponents.DataSource = Me.bsMissingComponents
        Me.dgvMissingComponents.Location = New System.Drawing.Point(20, 20)
        Me.dgvMissingComponents.Name = "dgvMissingComponents"
        Me.dgvMissingComponents.ReadOnly = True
        Me.dgvMissingComponents.RowHeadersVisible = False
        Me.dgvMissingComponents.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvMissingComponents.Size = New System.Drawing.Size(337, 275)
        Me.dgvMissingComponents.TabIndex = 0
        '
        'colProject
        '
        Me.colProject.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colProject.DataPropertyName = "ProjectName"
        Me.colProject.FillWeight = 70.0!
        Me.colProject.HeaderText = "Project"
        Me.colProject.Name = "colProject"
        Me.colProject.ReadOnly = True
        '
        'colComponent
        '
        Me.colComponent.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colComponent.DataPropertyName = "ComponentName"
        Me.colComponent.HeaderText = "Component"
        Me.colComponent.Name = "colComponent"
        Me.colComponent.ReadOnly = True
        '
        'bsMissingComponents
        '
        Me.bsMissingComponents.DataSource = GetType(MultiLang.clsProjectAndComponent)
        '
        'stepControls
        '
        Me.stepControls.BackColor = System.Drawing.Color.White
        Me.stepControls.BindingImage = Nothing
        '
        'stepControls.ContentPanel
        '
        Me.stepControls.ContentPanel.Controls.Add(Me.listExistingControls)
        Me.stepControls.ContentPanel.Controls.Add(Me.brRemoveControl)
        Me.stepControls.ContentPanel.Controls.Add(Me.btControlRenamed)
        Me.stepControls.ContentPanel.Controls.Add(Me.dgvMissingControls)
        Me.stepControls.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.stepControls.ContentPanel.Location = New System.Drawing.Point(0, 80)
        Me.stepControls.ContentPanel.Name = "ContentPanel"
        Me.stepControls.ContentPanel.Size = New System.Drawing.Size(647, 315)
        Me.stepControls.ContentPanel.TabIndex = 3
        Me.stepControls.Icon = Global.MultiLang.My.Resources.ProjectResources.MultiLang1
        Me.stepControls.LeftPair.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(23, Byte), Integer), CType(CType(53, Byte), Integer), CType(CType(98, Byte), Integer))
        Me.stepControls.LeftPair.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(187, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.stepControls.LeftPair.Gradient = 90
        Me.stepControls.LeftPanelVisible = False
        Me.stepControls.Name = "stepControls"
        Me.stepControls.Size = New System.Drawing.Size(647, 395)
        Me.stepControls.Subtitle = "The following list shows controls which are no longer present"
        Me.stepControls.Title = "Missing controls"
        '
        'listExistingControls
        '
        Me.listExistingControls.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listExistingControls.DataSource = Me.bsExistingControls
        Me.listExistingControls.FormattingEnabled = True
        Me.listExistingControls.Location = New System.Drawing.Point(376, 72)
        Me.listExistingControls.Name = "listExistingControls"
        Me.listExistingControls.Size = New System.Drawing.Size(255, 121)
        Me.listExistingControls.TabIndex = 8
        '
        'bsExistingControls
        '
        Me.bsExistingControls.AllowNew = False
        '
        'brRemoveControl
        '
        Me.brRemoveControl.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.brRemoveControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.brRemoveControl.Location = New System.Drawing.Point(375, 255)
        Me.brRemoveControl.Name = "brRemoveControl"
        Me.brRemoveControl.Size = New System.Drawing.Size(256, 40)
        Me.brRemoveControl.TabIndex = 7
        Me.brRemoveControl.Text = "Remove references to this control"
        Me.brRemoveControl.UseVisualStyleBackColor = True
        '
        'btControlRenamed
        '
        Me.btControlRenamed.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btControlRenamed.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btControlRenamed.Location = New System.Drawing.Point(375, 20)
        Me.btControlRenamed.Name = "btControlRenamed"
        Me.btControlRenamed.Size = New System.Drawing.Size(256, 40)
        Me.btControlRenamed.TabIndex = 6
        Me.btControlRenamed.Text = "Control has been renamed to..."
        Me.btControlRenamed.UseVisualStyleBackColor = True
        '
        'dgvMissingControls
        '
        Me.dgvMissingControls.AllowUserToAddRows = False
        Me.dgvMissingControls.AllowUserToDeleteRows = False
        Me.dgvMissingControls.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvMissingControls.AutoGenerateColumns = False
        Me.dgvMissingControls.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvMissingControls.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMissingControls.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2, Me.colControl})
        Me.dgvMissingControls.DataSource = Me.bsMissingControls
        Me.dgvMissingControls.Location = New System.Drawing.Point(20, 20)
        Me.dgvMissingControls.Name = "dgvMissingControls"
        Me.dgvMissingControls.ReadOnly = True
        Me.dgvMissingControls.RowHeadersVisible = False
        Me.dgvMissingControls.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvMissingControls.Size = New System.Drawing.Size(337, 275)
        Me.dgvMissingControls.TabIndex = 5
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "ProjectName"
        Me.DataGridViewTextBoxColumn1.FillWeight = 70.0!
        Me.DataGridViewTextBoxColumn1.HeaderText = "Project"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "ComponentName"
        Me.DataGridViewTextBoxColumn2.HeaderText = "Component"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'colControl
        '
        Me.colControl.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colControl.DataPropertyName = "ControlName"
        Me.colControl.HeaderText = "Control"
        Me.colControl.Name = "colControl"
        Me.colControl.ReadOnly = True
        '
        'bsMissingControls
        '
        Me.bsMissingControls.DataSource = GetType(MultiLang.clsProjectAndComponent)
        '
        'stepStringIDs
        '
        Me.stepStringIDs.BackColor = System.Drawing.Color.White
        Me.stepStringIDs.BindingImage = Nothing
        '
        'stepStringIDs.ContentPanel
        '
        Me.stepStringIDs.ContentPanel.Controls.Add(Me.dgvStrings)
        Me.stepStringIDs.ContentPanel.Controls.Add(Me.btInvert)
        Me.stepStringIDs.ContentPanel.Controls.Add(Me.btNone)
        Me.stepStringIDs.ContentPanel.Controls.Add(Me.btAll)
        Me.stepStringIDs.ContentPanel.Controls.Add(Me.btDelete)
        Me.stepStringIDs.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.stepStringIDs.ContentPanel.Location = New System.Drawing.Point(0, 80)
        Me.stepStringIDs.ContentPanel.Name = "ContentPanel"
        Me.stepStringIDs.ContentPanel.Size = New System.Drawing.Size(647, 315)
        Me.stepStringIDs.ContentPanel.TabIndex = 3
        Me.stepStringIDs.Icon = Nothing
        Me.stepStringIDs.LeftPair.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(23, Byte), Integer), CType(CType(53, Byte), Integer), CType(CType(98, Byte), Integer))
        Me.stepStringIDs.LeftPair.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(187, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.stepStringIDs.LeftPair.Gradient = 90
        Me.stepStringIDs.LeftPanelVisible = False
        Me.stepStringIDs.Name = "stepStringIDs"
        Me.stepStringIDs.Size = New System.Drawing.Size(647, 395)
        Me.stepStringIDs.Subtitle = "The following list shows String IDs which are no longer used"
        Me.stepStringIDs.Title = "Unused String IDs"
        '
        'dgvStrings
        '
        Me.dgvStrings.AllowUserToAddRows = False
        Me.dgvStrings.AllowUserToDeleteRows = False
        Me.dgvStrings.AllowUserToResizeRows = False
        Me.dgvStrings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvStrings.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvStrings.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvStrings.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvStrings.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSelected, Me.colStringID, Me.colText, Me.Projects})
        Me.dgvStrings.Location = New System.Drawing.Point(20, 72)
        Me.dgvStrings.Name = "dgvStrings"
        Me.dgvStrings.RowHeadersVisible = False
        Me.dgvStrings.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvStrings.Size = New System.Drawing.Size(607, 223)
        Me.dgvStrings.TabIndex = 23
        '
        'colSelected
        '
        Me.colSelected.DataPropertyName = "Selected"
        Me.colSelected.HeaderText = ""
        Me.colSelected.ImageChecked = CType(resources.GetObject("colSelected.ImageChecked"), System.Drawing.Icon)
        Me.colSelected.ImageUnchecked = CType(resources.GetObject("colSelected.ImageUnchecked"), System.Drawing.Icon)
        Me.colSelected.MinimumWidth = 21
        Me.colSelected.Name = "colSelected"
        Me.colSelected.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colSelected.ShowRightBorder = False
        Me.colSelected.Width = 21
        '
        'colStringID
        '
        Me.colStringID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colStringID.DataPropertyName = "ID"
        Me.colStringID.FillWeight = 50.0!
        Me.colStringID.HeaderText = "String ID"
        Me.colStringID.Name = "colStringID"
        Me.colStringID.ReadOnly = True
        '
        'colText
        '
        Me.colText.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colText.DataPropertyName = "Text"
        Me.colText.HeaderText = "Text"
        Me.colText.Name = "colText"
        Me.colText.ReadOnly = True
        '
        'Projects
        '
        Me.Projects.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Projects.DataPropertyName = "Projects"
        Me.Projects.HeaderText = "Projects"
        Me.Projects.Name = "Projects"
        Me.Projects.ReadOnly = True
        '
        'btInvert
        '
        Me.btInvert.AccessibleDescription = ""
        Me.btInvert.AccessibleName = ""
        Me.btInvert.Image = Global.MultiLang.My.Resources.ProjectResources.ToggleSelection
        Me.btInvert.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btInvert.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btInvert.Location = New System.Drawing.Point(212, 34)
        Me.btInvert.Name = "btInvert"
        Me.btInvert.Size = New System.Drawing.Size(90, 26)
        Me.btInvert.TabIndex = 22
        Me.btInvert.Text = "Invert"
        Me.btInvert.UseVisualStyleBackColor = True
        '
        'btNone
        '
        Me.btNone.AccessibleDescription = ""
        Me.btNone.AccessibleName = ""
        Me.btNone.Image = Global.MultiLang.My.Resources.ProjectResources.SelectNone
        Me.btNone.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btNone.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btNone.Location = New System.Drawing.Point(116, 34)
        Me.btNone.Name = "btNone"
        Me.btNone.Size = New System.Drawing.Size(90, 26)
        Me.btNone.TabIndex = 21
        Me.btNone.Text = "None"
        Me.btNone.UseVisualStyleBackColor = True
        '
        'btAll
        '
        Me.btAll.AccessibleDescription = ""
        Me.btAll.AccessibleName = ""
        Me.btAll.Image = Global.MultiLang.My.Resources.ProjectResources.selectall
        Me.btAll.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btAll.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btAll.Location = New System.Drawing.Point(20, 34)
        Me.btAll.Name = "btAll"
        Me.btAll.Size = New System.Drawing.Size(90, 26)
        Me.btAll.TabIndex = 20
        Me.btAll.Text = "All"
        Me.btAll.UseVisualStyleBackColor = True
        '
        'btDelete
        '
        Me.btDelete.AccessibleDescription = ""
        Me.btDelete.AccessibleName = ""
        Me.btDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btDelete.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btDelete.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btDelete.Location = New System.Drawing.Point(371, 20)
        Me.btDelete.Name = "btDelete"
        Me.btDelete.Size = New System.Drawing.Size(256, 40)
        Me.btDelete.TabIndex = 19
        Me.btDelete.Text = "Delete selected String IDs"
        Me.btDelete.UseVisualStyleBackColor = True
        '
        'ilUpDown
        '
        Me.ilUpDown.ImageStream = CType(resources.GetObject("ilUpDown.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilUpDown.TransparentColor = System.Drawing.Color.Red
        Me.ilUpDown.Images.SetKeyName(0, "Up.bmp")
        Me.ilUpDown.Images.SetKeyName(1, "Down.bmp")
        '
        'frmCleanup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(647, 435)
        Me.Controls.Add(Me.Wiz)
        Me.HelpProvider1.SetHelpKeyword(Me, "The_Clean_Up_Project_Database_Dialog.htm")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCleanup"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Clean up project database"
        Me.stepInfo.ContentPanel.ResumeLayout(False)
        Me.stepInfo.ResumeLayout(False)
        Me.stepComponents.ContentPanel.ResumeLayout(False)
        Me.stepComponents.ResumeLayout(False)
        CType(Me.bsExistingComponents, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvMissingComponents, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsMissingComponents, System.ComponentModel.ISupportInitialize).EndInit()
        Me.stepControls.ContentPanel.ResumeLayout(False)
        Me.stepControls.ResumeLayout(False)
        CType(Me.bsExistingControls, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvMissingControls, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsMissingControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.stepStringIDs.ContentPanel.ResumeLayout(False)
        Me.stepStringIDs.ResumeLayout(False)
        CType(Me.dgvStrings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Wiz As WizardBase.WizardControl
    Friend WithEvents stepComponents As WizardBase.WizardStep
    Friend WithEvents dgvMissingComponents As System.Windows.Forms.DataGridView
    Friend WithEvents listExistingComponents As System.Windows.Forms.ListBox
    Friend WithEvents btRemoveComponent As System.Windows.Forms.Button
    Friend WithEvents btComponentRenamed As System.Windows.Forms.Button
    Friend WithEvents ComponentDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents bsMissingComponents As System.Windows.Forms.BindingSource
    Friend WithEvents bsExistingComponents As System.Windows.Forms.BindingSource
    Friend WithEvents stepControls As WizardBase.WizardStep
    Friend WithEvents listExistingControls As System.Windows.Forms.ListBox
    Friend WithEvents brRemoveControl As System.Windows.Forms.Button
    Friend WithEvents btControlRenamed As System.Windows.Forms.Button
    Friend WithEvents dgvMissingControls As System.Windows.Forms.DataGridView
    Friend WithEvents bsExistingControls As System.Windows.Forms.BindingSource
    Friend WithEvents bsMissingControls As System.Windows.Forms.BindingSource
    Friend WithEvents colProject As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComponent As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colControl As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents stepInfo As WizardBase.WizardStep
    Friend WithEvents stepStringIDs As WizardBase.WizardStep
    Friend WithEvents ilUpDown As System.Windows.Forms.ImageList
    Friend WithEvents dgvStrings As System.Windows.Forms.DataGridView
    Friend WithEvents colSelected As MultiLang.clsDgvCheckboxColumn
    Friend WithEvents colStringID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colText As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Projects As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btInvert As System.Windows.Forms.Button
    Friend WithEvents btNone As System.Windows.Forms.Button
    Friend WithEvents btAll As System.Windows.Forms.Button
    Friend WithEvents btDelete As System.Windows.Forms.Button
    Friend WithEvents WebBrowser1 As WebBrowser
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
End Class
