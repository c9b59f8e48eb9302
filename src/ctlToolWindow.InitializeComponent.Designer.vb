Partial Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlToolWindow))
        Me.ilToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.WatchdogTimer = New System.Windows.Forms.Timer(Me.components)
        Me.tsMain = New System.Windows.Forms.ToolStrip()
        Me.tsbRefreshMenu = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsbAddLanguage = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbRuntimeSupportMenu = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsbExcelMenu = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsbProjectProperties = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbGotoLine = New System.Windows.Forms.ToolStripButton()
        Me.tsbHideHidden = New System.Windows.Forms.ToolStripButton()
        Me.tsbColumnSizeMode = New System.Windows.Forms.ToolStripButton()
        Me.tsbWrapMode = New System.Windows.Forms.ToolStripButton()
        Me.tsbPlusMinusMenu = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsbLanguageColummsMenu = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbSearch = New System.Windows.Forms.ToolStripButton()
        Me.tsbSearchNext = New System.Windows.Forms.ToolStripButton()
        Me.tsbSearchPrev = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbAdvancedCopy = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbToolsMenu = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsbProperties = New System.Windows.Forms.ToolStripButton()
        Me.tsbBackToNeutral = New System.Windows.Forms.ToolStripButton()
        Me.tsbHelpMenu = New System.Windows.Forms.ToolStripDropDownButton()
        Me.cmGrids = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmCheckBox = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmSunMoon = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiFullRescanAllProjects = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiFullRescanCurrentProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRescanControlsCurrentProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRescanSourceCodeCurrentProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRescanAdditionalResourcesCurrentProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRescanCurrentComponent = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRescanSelectedComponents = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiStoreResourcesAllProjects = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRegenUnmanagedResAllProjects = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiStoreResourcesCurrentProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRegenreateUnmanagedRes = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiSupportForRuntimeLanguageSwitching = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiAddLanguageSelectionFormOrControl = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiImportResources = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiExcelExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiExceIImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiOpenDocumentExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiOpenDocumentImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiExpandAllItems = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiCollapseAllItems = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiExpandOneLevel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiShowEscapeSequences = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSeperator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiFilterUsingRegularExpressions = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRemoveSupportCurrentProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRemoveUnusedStringIDsCurrentProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiCleanUpProjectDatabase = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiMergeDuplicateStringIDs = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSeperator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiViewGlobalDatabase = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiLookInGdbCurrentProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSaveAllToGdbCurrentProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmsiSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiMicrosoftTranslatorCurrentProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiGoogleTranslatorCurrentProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiImportExistingLocalization = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiUpdateSupportedCultures = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiUpgradeASP_1p1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbTestCommand = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRemoveSupportAllProjects = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRemoveUnusedStringIDsAllProjects = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiLookInGdbAllProjects = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSaveAllToGdbAllProjects = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiMicrosoftTranslatorAllProjects = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiGoogleTranslatorAllProjects = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiChangeLanguage = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiTutorialsDirectory = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiOpenLogDirectory = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiOpenLogFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiVisitSolritecCom = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSendFeedback = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSendFeedbackWithLogFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiRemoveLanguage = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiSetFontForLanguage = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiChangeLanguageIdentification = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiLanguageOriginal = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiLanguageAddToProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiLanguageGoToNextMissingTranslation = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiLanguageMicrosoftTranslator = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiLanguageGoogleTranslator = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiOriginalText = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiEdited = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiGlobalDatabase = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiSpreadsheetImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiOnlineTranslation = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiImportedLocalization = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiOutOfDate = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiFallback = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiLanguage = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiIsLangSep = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiCopyToCurrentText = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiCopyFromCurrentText = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiCopyFromResourceString = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiRemoveTranslation = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiTranslationMemory = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiTranslationSep = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiTranslationStatus = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiUseBackgroundColours = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiUseStatusTooltip = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiTranslationStatusSep = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiSelectDifferentStringID = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiSyncWithGlobalDatabase = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiAdvancedCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiSelectedSep = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiGotoNextMissingTranslation = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiGotoNextOutOfDate = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiGotoNextLineBreakConflict = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiContextGotoSep = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiSelectAllNonHidden = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiHideAllNonSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiFilterUsingRegex = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiContextSourceOnlySep = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiIgnoreThisComponent = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiRescanThisModule = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiDeleteResource = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiCBSelectText = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiCBDeselectText = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiCBPropertySep = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiCBSelectProperty = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiCBDeselectProperty = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiCBSourceOnlySep = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiCBFilterRegEx = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiSMHideText = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiSMShowText = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiSMTextSep = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiSMHideProperty = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiSMShowProperty = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiSMPropertySep = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiSMHideAllNonSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiSMSourceOnlySep = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiSMFilterRegEx = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiSMHideSpecificMethodSep = New System.Windows.Forms.ToolStripSeparator()
        Me.cmiSMHideIndividualString = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmiSMHideLine = New System.Windows.Forms.ToolStripMenuItem()
        Me.panelTop = New System.Windows.Forms.Panel()
        Me.panelIncrementalSearch = New System.Windows.Forms.Panel()
        Me.cboProjects = New System.Windows.Forms.ComboBox()
        Me.cboLangauges = New System.Windows.Forms.ComboBox()
        Me.lblTip = New System.Windows.Forms.Label()
        Me.spProgress = New MultiLang.SmoothProgress()
        Me.txtIncrementalSearch = New System.Windows.Forms.TextBox()
        Me.lblSearch = New System.Windows.Forms.Label()
        Me.Tabber = New MultiLang.FixedTabControl()
        Me.tpControlsGrid = New System.Windows.Forms.TabPage()
        Me.tgvControls = New TreeGridViewVirtual.TreeGridView()
        Me.colHide = New MultiLang.clsDgvSunMoonStarsColumn()
        Me.colName = New MultiLang.clsDgvMultiLangTreeColumn()
        Me.colStringId = New MultiLang.clsDgvStringIdColumn()
        Me.colFlagsControls = New MultiLang.clsDvgFlagIconsColumn()
        Me.tpSourceGrid = New System.Windows.Forms.TabPage()
        Me.tgvSource = New TreeGridViewVirtual.TreeGridView()
        Me.colHideSource = New MultiLang.clsDgvSunMoonStarsColumn()
        Me.colNameSource = New MultiLang.clsDgvMultiLangTreeColumn()
        Me.colStringIDSource = New MultiLang.clsDgvStringIdColumn()
        Me.colFlagsSource = New MultiLang.clsDvgFlagIconsColumn()
        Me.tpAdditionalResources = New System.Windows.Forms.TabPage()
        Me.tgvResources = New TreeGridViewVirtual.TreeGridView()
        Me.colHideResource = New MultiLang.clsDgvSunMoonStarsColumn()
        Me.colNameResource = New MultiLang.clsDgvMultiLangTreeColumn()
        Me.colStringIDResource = New MultiLang.clsDgvStringIdColumn()
        Me.colFlagsResource = New MultiLang.clsDvgFlagIconsColumn()
        Me.bwTestMicrosoftTranslator = New System.ComponentModel.BackgroundWorker()
        Me.bwTestGoogleTranslator = New System.ComponentModel.BackgroundWorker()
        Me.tsMain.SuspendLayout()
        Me.cmGrids.SuspendLayout()
        Me.cmCheckBox.SuspendLayout()
        Me.cmSunMoon.SuspendLayout()
        Me.panelTop.SuspendLayout()
        Me.panelIncrementalSearch.SuspendLayout()
        Me.Tabber.SuspendLayout()
        Me.tpControlsGrid.SuspendLayout()
        CType(Me.tgvControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpSourceGrid.SuspendLayout()
        CType(Me.tgvSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpAdditionalResources.SuspendLayout()
        CType(Me.tgvResources, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ilToolbar
        '
        Me.ilToolbar.ImageStream = CType(resources.GetObject("ilToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilToolbar.TransparentColor = System.Drawing.Color.Transparent
        '
        'WatchdogTimer
        '
        Me.WatchdogTimer.Interval = 20000
        '
        'tsMain
        '
        Me.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMain.ImageList = Me.ilToolbar
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbRefreshMenu, Me.tsbAddLanguage, Me.ToolStripSeparator1, Me.tsbRuntimeSupportMenu, Me.tsbExcelMenu, Me.tsbProjectProperties, Me.ToolStripSeparator3, Me.tsbGotoLine, Me.tsbHideHidden, Me.tsbColumnSizeMode, Me.tsbWrapMode, Me.tsbPlusMinusMenu, Me.tsbLanguageColummsMenu, Me.ToolStripSeparator4, Me.tsbSearch, Me.tsbSearchNext, Me.tsbSearchPrev, Me.ToolStripSeparator5, Me.tsbAdvancedCopy, Me.ToolStripSeparator6, Me.tsbToolsMenu, Me.tsbProperties, Me.tsbBackToNeutral, Me.tsbHelpMenu})
        Me.tsMain.Location = New System.Drawing.Point(0, 0)
        Me.tsMain.Name = "tsMain"
        Me.tsMain.Size = New System.Drawing.Size(640, 25)
        Me.tsMain.TabIndex = 0
        '
        'tsbRefreshMenu
        '
        Me.tsbRefreshMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRefreshMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiFullRescanAllProjects, Me.tsmiFullRescanCurrentProject, Me.tsmiRescanControlsCurrentProject, Me.tsmiRescanSourceCodeCurrentProject, Me.tsmiRescanAdditionalResourcesCurrentProject, Me.tsmiRescanCurrentComponent, Me.tsmiRescanSelectedComponents})
        Me.tsbRefreshMenu.ImageIndex = 0
        Me.tsbRefreshMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRefreshMenu.Name = "tsbRefreshMenu"
        Me.tsbRefreshMenu.Size = New System.Drawing.Size(29, 22)
        '
        'tsbAddLanguage
        '
        Me.tsbAddLanguage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbAddLanguage.ImageIndex = 1
        Me.tsbAddLanguage.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAddLanguage.Name = "tsbAddLanguage"
        Me.tsbAddLanguage.Size = New System.Drawing.Size(23, 22)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'tsbRuntimeSupportMenu
        '
        Me.tsbRuntimeSupportMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRuntimeSupportMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiStoreResourcesAllProjects, Me.tsmiRegenUnmanagedResAllProjects, Me.ToolStripSeparator7, Me.tsmiStoreResourcesCurrentProject, Me.tsmiRegenreateUnmanagedRes, Me.ToolStripSeparator8, Me.tsmiSupportForRuntimeLanguageSwitching, Me.tsmiAddLanguageSelectionFormOrControl, Me.ToolStripSeparator9, Me.tsmiImportResources})
        Me.tsbRuntimeSupportMenu.ImageIndex = 3
        Me.tsbRuntimeSupportMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRuntimeSupportMenu.Name = "tsbRuntimeSupportMenu"
        Me.tsbRuntimeSupportMenu.Size = New System.Drawing.Size(29, 22)
        '
        'tsbExcelMenu
        '
        Me.tsbExcelMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbExcelMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiExcelExport, Me.tsmiExceIImport, Me.tsmiOpenDocumentExport, Me.tsmiOpenDocumentImport})
        Me.tsbExcelMenu.ImageIndex = 4
        Me.tsbExcelMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExcelMenu.Name = "tsbExcelMenu"
        Me.tsbExcelMenu.Size = New System.Drawing.Size(29, 22)
        '
        'tsbProjectProperties
        '
        Me.tsbProjectProperties.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbProjectProperties.ImageIndex = 5
        Me.tsbProjectProperties.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbProjectProperties.Name = "tsbProjectProperties"
        Me.tsbProjectProperties.Size = New System.Drawing.Size(23, 22)
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'tsbGotoLine
        '
        Me.tsbGotoLine.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbGotoLine.ImageIndex = 7
        Me.tsbGotoLine.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbGotoLine.Name = "tsbGotoLine"
        Me.tsbGotoLine.Size = New System.Drawing.Size(23, 22)
        '
        'tsbHideHidden
        '
        Me.tsbHideHidden.CheckOnClick = True
        Me.tsbHideHidden.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbHideHidden.ImageIndex = 8
        Me.tsbHideHidden.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHideHidden.Name = "tsbHideHidden"
        Me.tsbHideHidden.Size = New System.Drawing.Size(23, 22)
        '
        'tsbColumnSizeMode
        '
        Me.tsbColumnSizeMode.CheckOnClick = True
        Me.tsbColumnSizeMode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbColumnSizeMode.ImageIndex = 9
        Me.tsbColumnSizeMode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbColumnSizeMode.Name = "tsbColumnSizeMode"
        Me.tsbColumnSizeMode.Size = New System.Drawing.Size(23, 22)
        '
        'tsbWrapMode
        '
        Me.tsbWrapMode.CheckOnClick = True
        Me.tsbWrapMode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbWrapMode.ImageIndex = 10
        Me.tsbWrapMode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbWrapMode.Name = "tsbWrapMode"
        Me.tsbWrapMode.Size = New System.Drawing.Size(23, 22)
        '
        'tsbPlusMinusMenu
        '
        Me.tsbPlusMinusMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPlusMinusMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiExpandAllItems, Me.tsmiCollapseAllItems, Me.ToolStripMenuItem1, Me.tsmiExpandOneLevel, Me.ToolStripMenuItem2, Me.tsmiShowEscapeSequences})
        Me.tsbPlusMinusMenu.ImageIndex = 11
        Me.tsbPlusMinusMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPlusMinusMenu.Name = "tsbPlusMinusMenu"
        Me.tsbPlusMinusMenu.Size = New System.Drawing.Size(29, 22)
        '
        'tsbLanguageColummsMenu
        '
        Me.tsbLanguageColummsMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbLanguageColummsMenu.ImageIndex = 12
        Me.tsbLanguageColummsMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbLanguageColummsMenu.Name = "tsbLanguageColummsMenu"
        Me.tsbLanguageColummsMenu.Size = New System.Drawing.Size(29, 22)
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'tsbSearch
        '
        Me.tsbSearch.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSearch.ImageIndex = 14
        Me.tsbSearch.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSearch.Name = "tsbSearch"
        Me.tsbSearch.Size = New System.Drawing.Size(23, 22)
        '
        'tsbSearchNext
        '
        Me.tsbSearchNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSearchNext.ImageIndex = 15
        Me.tsbSearchNext.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSearchNext.Name = "tsbSearchNext"
        Me.tsbSearchNext.Size = New System.Drawing.Size(23, 22)
        '
        'tsbSearchPrev
        '
        Me.tsbSearchPrev.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSearchPrev.ImageIndex = 16
        Me.tsbSearchPrev.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSearchPrev.Name = "tsbSearchPrev"
        Me.tsbSearchPrev.Size = New System.Drawing.Size(23, 22)
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'tsbAdvancedCopy
        '
        Me.tsbAdvancedCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbAdvancedCopy.ImageIndex = 18
        Me.tsbAdvancedCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAdvancedCopy.Name = "tsbAdvancedCopy"
        Me.tsbAdvancedCopy.Size = New System.Drawing.Size(23, 22)
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'tsbToolsMenu
        '
        Me.tsbToolsMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbToolsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem3, Me.tsmiSeperator1, Me.tsmiFilterUsingRegularExpressions, Me.tsmiRemoveSupportCurrentProject, Me.tsmiRemoveUnusedStringIDsCurrentProject, Me.tsmiCleanUpProjectDatabase, Me.tsmiMergeDuplicateStringIDs, Me.tsmiSeperator2, Me.tsmiViewGlobalDatabase, Me.tsmiLookInGdbCurrentProject, Me.tsmiSaveAllToGdbCurrentProject, Me.tmsiSeparator3, Me.tsmiMicrosoftTranslatorCurrentProject, Me.tsmiGoogleTranslatorCurrentProject, Me.tsmiSeparator4, Me.tsmiImportExistingLocalization, Me.tsmiUpdateSupportedCultures, Me.tsmiUpgradeASP_1p1, Me.tsbTestCommand})
        Me.tsbToolsMenu.ImageIndex = 20
        Me.tsbToolsMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbToolsMenu.Name = "tsbToolsMenu"
        Me.tsbToolsMenu.Size = New System.Drawing.Size(29, 22)
        '
        'tsbProperties
        '
        Me.tsbProperties.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbProperties.ImageIndex = 21
        Me.tsbProperties.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbProperties.Name = "tsbProperties"
        Me.tsbProperties.Size = New System.Drawing.Size(23, 22)
        '
        'tsbBackToNeutral
        '
        Me.tsbBackToNeutral.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbBackToNeutral.ImageIndex = 22
        Me.tsbBackToNeutral.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbBackToNeutral.Name = "tsbBackToNeutral"
        Me.tsbBackToNeutral.Size = New System.Drawing.Size(23, 22)
        '
        'tsbHelpMenu
        '
        Me.tsbHelpMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbHelpMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiHelp, Me.tsmiAbout, Me.tsmiChangeLanguage, Me.tsmiSeparator5, Me.tsmiTutorialsDirectory, Me.tsmiOpenLogDirectory, Me.tsmiOpenLogFile, Me.tsmiVisitSolritecCom, Me.tsmiSendFeedback, Me.tsmiSendFeedbackWithLogFile})
        Me.tsbHelpMenu.ImageIndex = 23
        Me.tsbHelpMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHelpMenu.Name = "tsbHelpMenu"
        Me.tsbHelpMenu.Size = New System.Drawing.Size(29, 22)
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiRemoveSupportAllProjects, Me.tsmiRemoveUnusedStringIDsAllProjects, Me.tsmiLookInGdbAllProjects, Me.tsmiSaveAllToGdbAllProjects, Me.tsmiMicrosoftTranslatorAllProjects, Me.tsmiGoogleTranslatorAllProjects})
        '
        'cmiLanguage
        '
        Me.cmiLanguage.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiRemoveLanguage, Me.cmiSetFontForLanguage, Me.cmiChangeLanguageIdentification, Me.cmiLanguageOriginal, Me.cmiLanguageAddToProject, Me.cmiLanguageGoToNextMissingTranslation, Me.cmiLanguageMicrosoftTranslator, Me.cmiLanguageGoogleTranslator})
        '
        'cmiTranslationStatus
        '
        Me.cmiTranslationStatus.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiOriginalText, Me.cmiEdited, Me.cmiGlobalDatabase, Me.cmiSpreadsheetImport, Me.cmiOnlineTranslation, Me.cmiImportedLocalization, Me.cmiOutOfDate, Me.cmiFallback})
        '
        'cmGrids
        '
        Me.cmGrids.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiLanguage, Me.cmiIsLangSep, Me.cmiCopyToCurrentText, Me.cmiCopyFromCurrentText, Me.cmiCopyFromResourceString, Me.cmiRemoveTranslation, Me.cmiTranslationMemory, Me.cmiTranslationSep, Me.cmiTranslationStatus, Me.cmiUseBackgroundColours, Me.cmiUseStatusTooltip, Me.cmiTranslationStatusSep, Me.cmiSelectDifferentStringID, Me.cmiSyncWithGlobalDatabase, Me.cmiAdvancedCopy, Me.cmiSelectedSep, Me.cmiGotoNextMissingTranslation, Me.cmiGotoNextOutOfDate, Me.cmiGotoNextLineBreakConflict, Me.cmiContextGotoSep, Me.cmiSelectAllNonHidden, Me.cmiHideAllNonSelected, Me.cmiFilterUsingRegex, Me.cmiContextSourceOnlySep, Me.cmiIgnoreThisComponent, Me.cmiRescanThisModule, Me.ToolStripSeparator2, Me.cmiDeleteResource})
        Me.cmGrids.Name = "cmGrids"
        Me.cmGrids.Size = New System.Drawing.Size(320, 26)
        '
        'cmCheckBox
        '
        Me.cmCheckBox.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiCBSelectText, Me.cmiCBDeselectText, Me.cmiCBPropertySep, Me.cmiCBSelectProperty, Me.cmiCBDeselectProperty, Me.cmiCBSourceOnlySep, Me.cmiCBFilterRegEx})
        Me.cmCheckBox.Name = "cmCheckBox"
        Me.cmCheckBox.Size = New System.Drawing.Size(320, 26)
        '
        'cmSunMoon
        '
        Me.cmSunMoon.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiSMHideText, Me.cmiSMShowText, Me.cmiSMTextSep, Me.cmiSMHideProperty, Me.cmiSMShowProperty, Me.cmiSMPropertySep, Me.cmiSMHideAllNonSelected, Me.cmiSMSourceOnlySep, Me.cmiSMFilterRegEx, Me.cmiSMHideSpecificMethodSep, Me.cmiSMHideIndividualString, Me.cmiSMHideLine})
        Me.cmSunMoon.Name = "cmSunMoon"
        Me.cmSunMoon.Size = New System.Drawing.Size(320, 26)
        '
        'tsmiFullRescanAllProjects
        '
        Me.tsmiFullRescanAllProjects.Name = "tsmiFullRescanAllProjects"
        Me.tsmiFullRescanAllProjects.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiFullRescanCurrentProject
        '
        Me.tsmiFullRescanCurrentProject.Name = "tsmiFullRescanCurrentProject"
        Me.tsmiFullRescanCurrentProject.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiRescanControlsCurrentProject
        '
        Me.tsmiRescanControlsCurrentProject.Name = "tsmiRescanControlsCurrentProject"
        Me.tsmiRescanControlsCurrentProject.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiRescanSourceCodeCurrentProject
        '
        Me.tsmiRescanSourceCodeCurrentProject.Name = "tsmiRescanSourceCodeCurrentProject"
        Me.tsmiRescanSourceCodeCurrentProject.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiRescanAdditionalResourcesCurrentProject
        '
        Me.tsmiRescanAdditionalResourcesCurrentProject.Name = "tsmiRescanAdditionalResourcesCurrentProject"
        Me.tsmiRescanAdditionalResourcesCurrentProject.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiRescanCurrentComponent
        '
        Me.tsmiRescanCurrentComponent.Name = "tsmiRescanCurrentComponent"
        Me.tsmiRescanCurrentComponent.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiRescanSelectedComponents
        '
        Me.tsmiRescanSelectedComponents.Name = "tsmiRescanSelectedComponents"
        Me.tsmiRescanSelectedComponents.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiStoreResourcesAllProjects
        '
        Me.tsmiStoreResourcesAllProjects.Name = "tsmiStoreResourcesAllProjects"
        Me.tsmiStoreResourcesAllProjects.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiRegenUnmanagedResAllProjects
        '
        Me.tsmiRegenUnmanagedResAllProjects.Name = "tsmiRegenUnmanagedResAllProjects"
        Me.tsmiRegenUnmanagedResAllProjects.Size = New System.Drawing.Size(320, 22)
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(317, 6)
        '
        'tsmiStoreResourcesCurrentProject
        '
        Me.tsmiStoreResourcesCurrentProject.Name = "tsmiStoreResourcesCurrentProject"
        Me.tsmiStoreResourcesCurrentProject.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiRegenreateUnmanagedRes
        '
        Me.tsmiRegenreateUnmanagedRes.Name = "tsmiRegenreateUnmanagedRes"
        Me.tsmiRegenreateUnmanagedRes.Size = New System.Drawing.Size(320, 22)
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(317, 6)
        '
        'tsmiSupportForRuntimeLanguageSwitching
        '
        Me.tsmiSupportForRuntimeLanguageSwitching.Name = "tsmiSupportForRuntimeLanguageSwitching"
        Me.tsmiSupportForRuntimeLanguageSwitching.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiAddLanguageSelectionFormOrControl
        '
        Me.tsmiAddLanguageSelectionFormOrControl.Name = "tsmiAddLanguageSelectionFormOrControl"
        Me.tsmiAddLanguageSelectionFormOrControl.Size = New System.Drawing.Size(320, 22)
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(317, 6)
        '
        'tsmiImportResources
        '
        Me.tsmiImportResources.Name = "tsmiImportResources"
        Me.tsmiImportResources.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiExcelExport
        '
        Me.tsmiExcelExport.Name = "tsmiExcelExport"
        Me.tsmiExcelExport.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiExceIImport
        '
        Me.tsmiExceIImport.Name = "tsmiExceIImport"
        Me.tsmiExceIImport.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiOpenDocumentExport
        '
        Me.tsmiOpenDocumentExport.Name = "tsmiOpenDocumentExport"
        Me.tsmiOpenDocumentExport.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiOpenDocumentImport
        '
        Me.tsmiOpenDocumentImport.Name = "tsmiOpenDocumentImport"
        Me.tsmiOpenDocumentImport.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiExpandAllItems
        '
        Me.tsmiExpandAllItems.Name = "tsmiExpandAllItems"
        Me.tsmiExpandAllItems.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiCollapseAllItems
        '
        Me.tsmiCollapseAllItems.Name = "tsmiCollapseAllItems"
        Me.tsmiCollapseAllItems.Size = New System.Drawing.Size(320, 22)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(317, 6)
        '
        'tsmiExpandOneLevel
        '
        Me.tsmiExpandOneLevel.Name = "tsmiExpandOneLevel"
        Me.tsmiExpandOneLevel.Size = New System.Drawing.Size(320, 22)
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(317, 6)
        '
        'tsmiShowEscapeSequences
        '
        Me.tsmiShowEscapeSequences.Name = "tsmiShowEscapeSequences"
        Me.tsmiShowEscapeSequences.Size = New System.Drawing.Size(320, 22)
        Me.tsmiShowEscapeSequences.CheckOnClick = True
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiSeperator1
        '
        Me.tsmiSeperator1.Name = "tsmiSeperator1"
        Me.tsmiSeperator1.Size = New System.Drawing.Size(317, 6)
        '
        'tsmiFilterUsingRegularExpressions
        '
        Me.tsmiFilterUsingRegularExpressions.Name = "tsmiFilterUsingRegularExpressions"
        Me.tsmiFilterUsingRegularExpressions.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiRemoveSupportCurrentProject
        '
        Me.tsmiRemoveSupportCurrentProject.Name = "tsmiRemoveSupportCurrentProject"
        Me.tsmiRemoveSupportCurrentProject.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiRemoveUnusedStringIDsCurrentProject
        '
        Me.tsmiRemoveUnusedStringIDsCurrentProject.Name = "tsmiRemoveUnusedStringIDsCurrentProject"
        Me.tsmiRemoveUnusedStringIDsCurrentProject.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiCleanUpProjectDatabase
        '
        Me.tsmiCleanUpProjectDatabase.Name = "tsmiCleanUpProjectDatabase"
        Me.tsmiCleanUpProjectDatabase.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiMergeDuplicateStringIDs
        '
        Me.tsmiMergeDuplicateStringIDs.Name = "tsmiMergeDuplicateStringIDs"
        Me.tsmiMergeDuplicateStringIDs.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiSeperator2
        '
        Me.tsmiSeperator2.Name = "tsmiSeperator2"
        Me.tsmiSeperator2.Size = New System.Drawing.Size(317, 6)
        '
        'tsmiViewGlobalDatabase
        '
        Me.tsmiViewGlobalDatabase.Name = "tsmiViewGlobalDatabase"
        Me.tsmiViewGlobalDatabase.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiLookInGdbCurrentProject
        '
        Me.tsmiLookInGdbCurrentProject.Name = "tsmiLookInGdbCurrentProject"
        Me.tsmiLookInGdbCurrentProject.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiSaveAllToGdbCurrentProject
        '
        Me.tsmiSaveAllToGdbCurrentProject.Name = "tsmiSaveAllToGdbCurrentProject"
        Me.tsmiSaveAllToGdbCurrentProject.Size = New System.Drawing.Size(320, 22)
        '
        'tmsiSeparator3
        '
        Me.tmsiSeparator3.Name = "tmsiSeparator3"
        Me.tmsiSeparator3.Size = New System.Drawing.Size(317, 6)
        '
        'tsmiMicrosoftTranslatorCurrentProject
        '
        Me.tsmiMicrosoftTranslatorCurrentProject.Name = "tsmiMicrosoftTranslatorCurrentProject"
        Me.tsmiMicrosoftTranslatorCurrentProject.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiGoogleTranslatorCurrentProject
        '
        Me.tsmiGoogleTranslatorCurrentProject.Name = "tsmiGoogleTranslatorCurrentProject"
        Me.tsmiGoogleTranslatorCurrentProject.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiSeparator4
        '
        Me.tsmiSeparator4.Name = "tsmiSeparator4"
        Me.tsmiSeparator4.Size = New System.Drawing.Size(317, 6)
        '
        'tsmiImportExistingLocalization
        '
        Me.tsmiImportExistingLocalization.Name = "tsmiImportExistingLocalization"
        Me.tsmiImportExistingLocalization.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiUpdateSupportedCultures
        '
        Me.tsmiUpdateSupportedCultures.Name = "tsmiUpdateSupportedCultures"
        Me.tsmiUpdateSupportedCultures.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiUpgradeASP_1p1
        '
        Me.tsmiUpgradeASP_1p1.Name = "tsmiUpgradeASP_1p1"
        Me.tsmiUpgradeASP_1p1.Size = New System.Drawing.Size(320, 22)
        '
        'tsbTestCommand
        '
        Me.tsbTestCommand.Name = "tsbTestCommand"
        Me.tsbTestCommand.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiRemoveSupportAllProjects
        '
        Me.tsmiRemoveSupportAllProjects.Name = "tsmiRemoveSupportAllProjects"
        Me.tsmiRemoveSupportAllProjects.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiRemoveUnusedStringIDsAllProjects
        '
        Me.tsmiRemoveUnusedStringIDsAllProjects.Name = "tsmiRemoveUnusedStringIDsAllProjects"
        Me.tsmiRemoveUnusedStringIDsAllProjects.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiLookInGdbAllProjects
        '
        Me.tsmiLookInGdbAllProjects.Name = "tsmiLookInGdbAllProjects"
        Me.tsmiLookInGdbAllProjects.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiSaveAllToGdbAllProjects
        '
        Me.tsmiSaveAllToGdbAllProjects.Name = "tsmiSaveAllToGdbAllProjects"
        Me.tsmiSaveAllToGdbAllProjects.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiMicrosoftTranslatorAllProjects
        '
        Me.tsmiMicrosoftTranslatorAllProjects.Name = "tsmiMicrosoftTranslatorAllProjects"
        Me.tsmiMicrosoftTranslatorAllProjects.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiGoogleTranslatorAllProjects
        '
        Me.tsmiGoogleTranslatorAllProjects.Name = "tsmiGoogleTranslatorAllProjects"
        Me.tsmiGoogleTranslatorAllProjects.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiHelp
        '
        Me.tsmiHelp.Name = "tsmiHelp"
        Me.tsmiHelp.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiAbout
        '
        Me.tsmiAbout.Name = "tsmiAbout"
        Me.tsmiAbout.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiChangeLanguage
        '
        Me.tsmiChangeLanguage.Name = "tsmiChangeLanguage"
        Me.tsmiChangeLanguage.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiSeparator5
        '
        Me.tsmiSeparator5.Name = "tsmiSeparator5"
        Me.tsmiSeparator5.Size = New System.Drawing.Size(317, 6)
        '
        'tsmiTutorialsDirectory
        '
        Me.tsmiTutorialsDirectory.Name = "tsmiTutorialsDirectory"
        Me.tsmiTutorialsDirectory.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiOpenLogDirectory
        '
        Me.tsmiOpenLogDirectory.Name = "tsmiOpenLogDirectory"
        Me.tsmiOpenLogDirectory.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiOpenLogFile
        '
        Me.tsmiOpenLogFile.Name = "tsmiOpenLogFile"
        Me.tsmiOpenLogFile.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiVisitSolritecCom
        '
        Me.tsmiVisitSolritecCom.Name = "tsmiVisitSolritecCom"
        Me.tsmiVisitSolritecCom.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiSendFeedback
        '
        Me.tsmiSendFeedback.Name = "tsmiSendFeedback"
        Me.tsmiSendFeedback.Size = New System.Drawing.Size(320, 22)
        '
        'tsmiSendFeedbackWithLogFile
        '
        Me.tsmiSendFeedbackWithLogFile.Name = "tsmiSendFeedbackWithLogFile"
        Me.tsmiSendFeedbackWithLogFile.Size = New System.Drawing.Size(320, 22)
        '
        'cmiRemoveLanguage
        '
        Me.cmiRemoveLanguage.Name = "cmiRemoveLanguage"
        Me.cmiRemoveLanguage.Size = New System.Drawing.Size(320, 22)
        '
        'cmiSetFontForLanguage
        '
        Me.cmiSetFontForLanguage.Name = "cmiSetFontForLanguage"
        Me.cmiSetFontForLanguage.Size = New System.Drawing.Size(320, 22)
        '
        'cmiChangeLanguageIdentification
        '
        Me.cmiChangeLanguageIdentification.Name = "cmiChangeLanguageIdentification"
        Me.cmiChangeLanguageIdentification.Size = New System.Drawing.Size(320, 22)
        '
        'cmiLanguageOriginal
        '
        Me.cmiLanguageOriginal.Name = "cmiLanguageOriginal"
        Me.cmiLanguageOriginal.Size = New System.Drawing.Size(320, 22)
        '
        'cmiLanguageAddToProject
        '
        Me.cmiLanguageAddToProject.Name = "cmiLanguageAddToProject"
        Me.cmiLanguageAddToProject.Size = New System.Drawing.Size(320, 22)
        '
        'cmiLanguageGoToNextMissingTranslation
        '
        Me.cmiLanguageGoToNextMissingTranslation.Name = "cmiLanguageGoToNextMissingTranslation"
        Me.cmiLanguageGoToNextMissingTranslation.Size = New System.Drawing.Size(320, 22)
        '
        'cmiLanguageMicrosoftTranslator
        '
        Me.cmiLanguageMicrosoftTranslator.Name = "cmiLanguageMicrosoftTranslator"
        Me.cmiLanguageMicrosoftTranslator.Size = New System.Drawing.Size(320, 22)
        '
        'cmiLanguageGoogleTranslator
        '
        Me.cmiLanguageGoogleTranslator.Name = "cmiLanguageGoogleTranslator"
        Me.cmiLanguageGoogleTranslator.Size = New System.Drawing.Size(320, 22)
        '
        'cmiOriginalText
        '
        Me.cmiOriginalText.Name = "cmiOriginalText"
        Me.cmiOriginalText.Size = New System.Drawing.Size(320, 22)
        '
        'cmiEdited
        '
        Me.cmiEdited.Name = "cmiEdited"
        Me.cmiEdited.Size = New System.Drawing.Size(320, 22)
        '
        'cmiGlobalDatabase
        '
        Me.cmiGlobalDatabase.Name = "cmiGlobalDatabase"
        Me.cmiGlobalDatabase.Size = New System.Drawing.Size(320, 22)
        '
        'cmiSpreadsheetImport
        '
        Me.cmiSpreadsheetImport.Name = "cmiSpreadsheetImport"
        Me.cmiSpreadsheetImport.Size = New System.Drawing.Size(320, 22)
        '
        'cmiOnlineTranslation
        '
        Me.cmiOnlineTranslation.Name = "cmiOnlineTranslation"
        Me.cmiOnlineTranslation.Size = New System.Drawing.Size(320, 22)
        '
        'cmiImportedLocalization
        '
        Me.cmiImportedLocalization.Name = "cmiImportedLocalization"
        Me.cmiImportedLocalization.Size = New System.Drawing.Size(320, 22)
        '
        'cmiOutOfDate
        '
        Me.cmiOutOfDate.Name = "cmiOutOfDate"
        Me.cmiOutOfDate.Size = New System.Drawing.Size(320, 22)
        '
        'cmiFallback
        '
        Me.cmiFallback.Name = "cmiFallback"
        Me.cmiFallback.Size = New System.Drawing.Size(320, 22)
        Me.cmiFallback.Enabled = False
        '
        'cmiLanguage
        '
        Me.cmiLanguage.Name = "cmiLanguage"
        Me.cmiLanguage.Size = New System.Drawing.Size(320, 22)
        '
        'cmiIsLangSep
        '
        Me.cmiIsLangSep.Name = "cmiIsLangSep"
        Me.cmiIsLangSep.Size = New System.Drawing.Size(317, 6)
        '
        'cmiCopyToCurrentText
        '
        Me.cmiCopyToCurrentText.Name = "cmiCopyToCurrentText"
        Me.cmiCopyToCurrentText.Size = New System.Drawing.Size(320, 22)
        '
        'cmiCopyFromCurrentText
        '
        Me.cmiCopyFromCurrentText.Name = "cmiCopyFromCurrentText"
        Me.cmiCopyFromCurrentText.Size = New System.Drawing.Size(320, 22)
        '
        'cmiCopyFromResourceString
        '
        Me.cmiCopyFromResourceString.Name = "cmiCopyFromResourceString"
        Me.cmiCopyFromResourceString.Size = New System.Drawing.Size(320, 22)
        '
        'cmiRemoveTranslation
        '
        Me.cmiRemoveTranslation.Name = "cmiRemoveTranslation"
        Me.cmiRemoveTranslation.Size = New System.Drawing.Size(320, 22)
        '
        'cmiTranslationMemory
        '
        Me.cmiTranslationMemory.Name = "cmiTranslationMemory"
        Me.cmiTranslationMemory.Size = New System.Drawing.Size(320, 22)
        '
        'cmiTranslationSep
        '
        Me.cmiTranslationSep.Name = "cmiTranslationSep"
        Me.cmiTranslationSep.Size = New System.Drawing.Size(317, 6)
        '
        'cmiTranslationStatus
        '
        Me.cmiTranslationStatus.Name = "cmiTranslationStatus"
        Me.cmiTranslationStatus.Size = New System.Drawing.Size(320, 22)
        '
        'cmiUseBackgroundColours
        '
        Me.cmiUseBackgroundColours.Name = "cmiUseBackgroundColours"
        Me.cmiUseBackgroundColours.Size = New System.Drawing.Size(320, 22)
        Me.cmiUseBackgroundColours.CheckOnClick = True
        '
        'cmiUseStatusTooltip
        '
        Me.cmiUseStatusTooltip.Name = "cmiUseStatusTooltip"
        Me.cmiUseStatusTooltip.Size = New System.Drawing.Size(320, 22)
        Me.cmiUseStatusTooltip.CheckOnClick = True
        '
        'cmiTranslationStatusSep
        '
        Me.cmiTranslationStatusSep.Name = "cmiTranslationStatusSep"
        Me.cmiTranslationStatusSep.Size = New System.Drawing.Size(317, 6)
        '
        'cmiSelectDifferentStringID
        '
        Me.cmiSelectDifferentStringID.Name = "cmiSelectDifferentStringID"
        Me.cmiSelectDifferentStringID.Size = New System.Drawing.Size(320, 22)
        '
        'cmiSyncWithGlobalDatabase
        '
        Me.cmiSyncWithGlobalDatabase.Name = "cmiSyncWithGlobalDatabase"
        Me.cmiSyncWithGlobalDatabase.Size = New System.Drawing.Size(320, 22)
        '
        'cmiAdvancedCopy
        '
        Me.cmiAdvancedCopy.Name = "cmiAdvancedCopy"
        Me.cmiAdvancedCopy.Size = New System.Drawing.Size(320, 22)
        '
        'cmiSelectedSep
        '
        Me.cmiSelectedSep.Name = "cmiSelectedSep"
        Me.cmiSelectedSep.Size = New System.Drawing.Size(317, 6)
        '
        'cmiGotoNextMissingTranslation
        '
        Me.cmiGotoNextMissingTranslation.Name = "cmiGotoNextMissingTranslation"
        Me.cmiGotoNextMissingTranslation.Size = New System.Drawing.Size(320, 22)
        '
        'cmiGotoNextOutOfDate
        '
        Me.cmiGotoNextOutOfDate.Name = "cmiGotoNextOutOfDate"
        Me.cmiGotoNextOutOfDate.Size = New System.Drawing.Size(320, 22)
        '
        'cmiGotoNextLineBreakConflict
        '
        Me.cmiGotoNextLineBreakConflict.Name = "cmiGotoNextLineBreakConflict"
        Me.cmiGotoNextLineBreakConflict.Size = New System.Drawing.Size(320, 22)
        '
        'cmiContextGotoSep
        '
        Me.cmiContextGotoSep.Name = "cmiContextGotoSep"
        Me.cmiContextGotoSep.Size = New System.Drawing.Size(317, 6)
        '
        'cmiSelectAllNonHidden
        '
        Me.cmiSelectAllNonHidden.Name = "cmiSelectAllNonHidden"
        Me.cmiSelectAllNonHidden.Size = New System.Drawing.Size(320, 22)
        '
        'cmiHideAllNonSelected
        '
        Me.cmiHideAllNonSelected.Name = "cmiHideAllNonSelected"
        Me.cmiHideAllNonSelected.Size = New System.Drawing.Size(320, 22)
        '
        'cmiFilterUsingRegex
        '
        Me.cmiFilterUsingRegex.Name = "cmiFilterUsingRegex"
        Me.cmiFilterUsingRegex.Size = New System.Drawing.Size(320, 22)
        '
        'cmiContextSourceOnlySep
        '
        Me.cmiContextSourceOnlySep.Name = "cmiContextSourceOnlySep"
        Me.cmiContextSourceOnlySep.Size = New System.Drawing.Size(317, 6)
        '
        'cmiIgnoreThisComponent
        '
        Me.cmiIgnoreThisComponent.Name = "cmiIgnoreThisComponent"
        Me.cmiIgnoreThisComponent.Size = New System.Drawing.Size(320, 22)
        '
        'cmiRescanThisModule
        '
        Me.cmiRescanThisModule.Name = "cmiRescanThisModule"
        Me.cmiRescanThisModule.Size = New System.Drawing.Size(320, 22)
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(317, 6)
        '
        'cmiDeleteResource
        '
        Me.cmiDeleteResource.Name = "cmiDeleteResource"
        Me.cmiDeleteResource.Size = New System.Drawing.Size(320, 22)
        '
        'cmiCBSelectText
        '
        Me.cmiCBSelectText.Name = "cmiCBSelectText"
        Me.cmiCBSelectText.Size = New System.Drawing.Size(320, 22)
        '
        'cmiCBDeselectText
        '
        Me.cmiCBDeselectText.Name = "cmiCBDeselectText"
        Me.cmiCBDeselectText.Size = New System.Drawing.Size(320, 22)
        '
        'cmiCBPropertySep
        '
        Me.cmiCBPropertySep.Name = "cmiCBPropertySep"
        Me.cmiCBPropertySep.Size = New System.Drawing.Size(317, 6)
        '
        'cmiCBSelectProperty
        '
        Me.cmiCBSelectProperty.Name = "cmiCBSelectProperty"
        Me.cmiCBSelectProperty.Size = New System.Drawing.Size(320, 22)
        '
        'cmiCBDeselectProperty
        '
        Me.cmiCBDeselectProperty.Name = "cmiCBDeselectProperty"
        Me.cmiCBDeselectProperty.Size = New System.Drawing.Size(320, 22)
        '
        'cmiCBSourceOnlySep
        '
        Me.cmiCBSourceOnlySep.Name = "cmiCBSourceOnlySep"
        Me.cmiCBSourceOnlySep.Size = New System.Drawing.Size(317, 6)
        '
        'cmiCBFilterRegEx
        '
        Me.cmiCBFilterRegEx.Name = "cmiCBFilterRegEx"
        Me.cmiCBFilterRegEx.Size = New System.Drawing.Size(320, 22)
        '
        'cmiSMHideText
        '
        Me.cmiSMHideText.Name = "cmiSMHideText"
        Me.cmiSMHideText.Size = New System.Drawing.Size(320, 22)
        '
        'cmiSMShowText
        '
        Me.cmiSMShowText.Name = "cmiSMShowText"
        Me.cmiSMShowText.Size = New System.Drawing.Size(320, 22)
        '
        'cmiSMTextSep
        '
        Me.cmiSMTextSep.Name = "cmiSMTextSep"
        Me.cmiSMTextSep.Size = New System.Drawing.Size(317, 6)
        '
        'cmiSMHideProperty
        '
        Me.cmiSMHideProperty.Name = "cmiSMHideProperty"
        Me.cmiSMHideProperty.Size = New System.Drawing.Size(320, 22)
        '
        'cmiSMShowProperty
        '
        Me.cmiSMShowProperty.Name = "cmiSMShowProperty"
        Me.cmiSMShowProperty.Size = New System.Drawing.Size(320, 22)
        '
        'cmiSMPropertySep
        '
        Me.cmiSMPropertySep.Name = "cmiSMPropertySep"
        Me.cmiSMPropertySep.Size = New System.Drawing.Size(317, 6)
        '
        'cmiSMHideAllNonSelected
        '
        Me.cmiSMHideAllNonSelected.Name = "cmiSMHideAllNonSelected"
        Me.cmiSMHideAllNonSelected.Size = New System.Drawing.Size(320, 22)
        '
        'cmiSMSourceOnlySep
        '
        Me.cmiSMSourceOnlySep.Name = "cmiSMSourceOnlySep"
        Me.cmiSMSourceOnlySep.Size = New System.Drawing.Size(317, 6)
        '
        'cmiSMFilterRegEx
        '
        Me.cmiSMFilterRegEx.Name = "cmiSMFilterRegEx"
        Me.cmiSMFilterRegEx.Size = New System.Drawing.Size(320, 22)
        '
        'cmiSMHideSpecificMethodSep
        '
        Me.cmiSMHideSpecificMethodSep.Name = "cmiSMHideSpecificMethodSep"
        Me.cmiSMHideSpecificMethodSep.Size = New System.Drawing.Size(317, 6)
        '
        'cmiSMHideIndividualString
        '
        Me.cmiSMHideIndividualString.Name = "cmiSMHideIndividualString"
        Me.cmiSMHideIndividualString.Size = New System.Drawing.Size(320, 22)
        '
        'cmiSMHideLine
        '
        Me.cmiSMHideLine.Name = "cmiSMHideLine"
        Me.cmiSMHideLine.Size = New System.Drawing.Size(320, 22)
        '
        'cboProjects
        '
        Me.cboProjects.Dock = System.Windows.Forms.DockStyle.Top
        Me.cboProjects.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProjects.FormattingEnabled = True
        Me.cboProjects.Location = New System.Drawing.Point(0, 25)
        Me.cboProjects.Name = "cboProjects"
        Me.cboProjects.Size = New System.Drawing.Size(640, 21)
        Me.cboProjects.TabIndex = 1
        '
        'panelTop
        '
        Me.panelTop.Controls.Add(Me.cboLangauges)
        Me.panelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.panelTop.Location = New System.Drawing.Point(0, 46)
        Me.panelTop.Name = "panelTop"
        Me.panelTop.Size = New System.Drawing.Size(640, 21)
        Me.panelTop.TabIndex = 2
        '
        'cboLangauges
        '
        Me.cboLangauges.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboLangauges.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLangauges.FormattingEnabled = True
        Me.cboLangauges.Location = New System.Drawing.Point(0, 0)
        Me.cboLangauges.Name = "cboLangauges"
        Me.cboLangauges.Size = New System.Drawing.Size(640, 21)
        Me.cboLangauges.TabIndex = 0
        '
        'lblTip
        '
        Me.lblTip.AutoEllipsis = True
        Me.lblTip.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTip.Location = New System.Drawing.Point(0, 67)
        Me.lblTip.Name = "lblTip"
        Me.lblTip.Size = New System.Drawing.Size(640, 18)
        Me.lblTip.TabIndex = 3
        Me.lblTip.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'spProgress
        '
        Me.spProgress.Dock = System.Windows.Forms.DockStyle.Top
        Me.spProgress.Location = New System.Drawing.Point(0, 67)
        Me.spProgress.Name = "spProgress"
        Me.spProgress.Size = New System.Drawing.Size(640, 18)
        Me.spProgress.TabIndex = 4
        Me.spProgress.Visible = False
        '
        'Tabber
        '
        Me.Tabber.Controls.Add(Me.tpControlsGrid)
        Me.Tabber.Controls.Add(Me.tpSourceGrid)
        Me.Tabber.Controls.Add(Me.tpAdditionalResources)
        Me.Tabber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tabber.Location = New System.Drawing.Point(0, 85)
        Me.Tabber.Name = "Tabber"
        Me.Tabber.SelectedIndex = 0
        Me.Tabber.Size = New System.Drawing.Size(640, 371)
        Me.Tabber.TabIndex = 5
        '
        'tpControlsGrid
        '
        Me.tpControlsGrid.Controls.Add(Me.tgvControls)
        Me.tpControlsGrid.Location = New System.Drawing.Point(4, 22)
        Me.tpControlsGrid.Name = "tpControlsGrid"
        Me.tpControlsGrid.Size = New System.Drawing.Size(632, 345)
        Me.tpControlsGrid.TabIndex = 0
        Me.tpControlsGrid.UseVisualStyleBackColor = True
        '
        'tgvControls
        '
        Me.tgvControls.AllowUserToAddRows = False
        Me.tgvControls.AllowUserToDeleteRows = False
        Me.tgvControls.AllowUserToResizeRows = False
        Me.tgvControls.BackgroundColor = System.Drawing.SystemColors.Window
        Me.tgvControls.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.tgvControls.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colHide, Me.colName, Me.colStringId, Me.colFlagsControls})
        Me.tgvControls.ContextMenuStrip = Nothing
        Me.tgvControls.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tgvControls.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2
        Me.tgvControls.ImageList = Me.ilToolbar
        Me.tgvControls.Location = New System.Drawing.Point(0, 0)
        Me.tgvControls.Name = "tgvControls"
        Me.tgvControls.RowHeadersVisible = False
        Me.tgvControls.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.tgvControls.Size = New System.Drawing.Size(632, 345)
        Me.tgvControls.TabIndex = 0
        Me.tgvControls.VirtualMode = True
        '
        'colHide
        '
        Me.colHide.HeaderText = ""
        Me.colHide.Name = "colHide"
        Me.colHide.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colHide.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colHide.Width = 24
        '
        'colName
        '
        Me.colName.Name = "colName"
        Me.colName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colName.Width = 260
        '
        'colStringId
        '
        Me.colStringId.Name = "colStringId"
        Me.colStringId.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colStringId.Width = 50
        Me.colStringId.ReadOnly = True
        '
        'colFlagsControls
        '
        Me.colFlagsControls.HeaderText = ""
        Me.colFlagsControls.Name = "colFlagsControls"
        Me.colFlagsControls.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colFlagsControls.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colFlagsControls.Width = 40
        '
        'tpSourceGrid
        '
        Me.tpSourceGrid.Controls.Add(Me.tgvSource)
        Me.tpSourceGrid.Location = New System.Drawing.Point(4, 22)
        Me.tpSourceGrid.Name = "tpSourceGrid"
        Me.tpSourceGrid.Size = New System.Drawing.Size(632, 345)
        Me.tpSourceGrid.TabIndex = 1
        Me.tpSourceGrid.UseVisualStyleBackColor = True
        '
        'tgvSource
        '
        Me.tgvSource.AllowUserToAddRows = False
        Me.tgvSource.AllowUserToDeleteRows = False
        Me.tgvSource.AllowUserToResizeRows = False
        Me.tgvSource.BackgroundColor = System.Drawing.SystemColors.Window
        Me.tgvSource.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.tgvSource.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colHideSource, Me.colNameSource, Me.colStringIDSource, Me.colFlagsSource})
        Me.tgvSource.ContextMenuStrip = Nothing
        Me.tgvSource.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tgvSource.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2
        Me.tgvSource.ImageList = Me.ilToolbar
        Me.tgvSource.Location = New System.Drawing.Point(0, 0)
        Me.tgvSource.Name = "tgvSource"
        Me.tgvSource.RowHeadersVisible = False
        Me.tgvSource.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.tgvSource.Size = New System.Drawing.Size(632, 345)
        Me.tgvSource.TabIndex = 0
        Me.tgvSource.VirtualMode = True
        '
        'colHideSource
        '
        Me.colHideSource.HeaderText = ""
        Me.colHideSource.Name = "colHideSource"
        Me.colHideSource.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colHideSource.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colHideSource.Width = 24
        '
        'colNameSource
        '
        Me.colNameSource.Name = "colNameSource"
        Me.colNameSource.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colNameSource.Width = 260
        '
        'colStringIDSource
        '
        Me.colStringIDSource.Name = "colStringIDSource"
        Me.colStringIDSource.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colStringIDSource.Width = 50
        Me.colStringIDSource.ReadOnly = True
        '
        'colFlagsSource
        '
        Me.colFlagsSource.HeaderText = ""
        Me.colFlagsSource.Name = "colFlagsSource"
        Me.colFlagsSource.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colFlagsSource.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colFlagsSource.Width = 40
        '
        'tpAdditionalResources
        '
        Me.tpAdditionalResources.Controls.Add(Me.tgvResources)
        Me.tpAdditionalResources.Location = New System.Drawing.Point(4, 22)
        Me.tpAdditionalResources.Name = "tpAdditionalResources"
        Me.tpAdditionalResources.Size = New System.Drawing.Size(632, 345)
        Me.tpAdditionalResources.TabIndex = 2
        Me.tpAdditionalResources.UseVisualStyleBackColor = True
        '
        'tgvResources
        '
        Me.tgvResources.AllowUserToAddRows = False
        Me.tgvResources.AllowUserToDeleteRows = False
        Me.tgvResources.AllowUserToResizeRows = False
        Me.tgvResources.BackgroundColor = System.Drawing.SystemColors.Window
        Me.tgvResources.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.tgvResources.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colHideResource, Me.colNameResource, Me.colStringIDResource, Me.colFlagsResource})
        Me.tgvResources.ContextMenuStrip = Nothing
        Me.tgvResources.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tgvResources.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2
        Me.tgvResources.ImageList = Me.ilToolbar
        Me.tgvResources.Location = New System.Drawing.Point(0, 0)
        Me.tgvResources.Name = "tgvResources"
        Me.tgvResources.RowHeadersVisible = False
        Me.tgvResources.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.tgvResources.Size = New System.Drawing.Size(632, 345)
        Me.tgvResources.TabIndex = 0
        Me.tgvResources.VirtualMode = True
        '
        'colHideResource
        '
        Me.colHideResource.HeaderText = ""
        Me.colHideResource.Name = "colHideResource"
        Me.colHideResource.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colHideResource.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colHideResource.Width = 24
        '
        'colNameResource
        '
        Me.colNameResource.Name = "colNameResource"
        Me.colNameResource.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colNameResource.Width = 260
        '
        'colStringIDResource
        '
        Me.colStringIDResource.Name = "colStringIDResource"
        Me.colStringIDResource.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colStringIDResource.Width = 50
        Me.colStringIDResource.ReadOnly = True
        '
        'colFlagsResource
        '
        Me.colFlagsResource.HeaderText = ""
        Me.colFlagsResource.Name = "colFlagsResource"
        Me.colFlagsResource.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colFlagsResource.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colFlagsResource.Width = 40
        '
        'panelIncrementalSearch
        '
        Me.panelIncrementalSearch.Controls.Add(Me.txtIncrementalSearch)
        Me.panelIncrementalSearch.Controls.Add(Me.lblSearch)
        Me.panelIncrementalSearch.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelIncrementalSearch.Location = New System.Drawing.Point(0, 456)
        Me.panelIncrementalSearch.Name = "panelIncrementalSearch"
        Me.panelIncrementalSearch.Size = New System.Drawing.Size(640, 24)
        Me.panelIncrementalSearch.TabIndex = 6
        Me.panelIncrementalSearch.Visible = False
        '
        'lblSearch
        '
        Me.lblSearch.AutoSize = True
        Me.lblSearch.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblSearch.Location = New System.Drawing.Point(0, 0)
        Me.lblSearch.Name = "lblSearch"
        Me.lblSearch.Padding = New System.Windows.Forms.Padding(3, 4, 3, 0)
        Me.lblSearch.Size = New System.Drawing.Size(47, 17)
        Me.lblSearch.TabIndex = 0
        '
        'txtIncrementalSearch
        '
        Me.txtIncrementalSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtIncrementalSearch.Location = New System.Drawing.Point(47, 0)
        Me.txtIncrementalSearch.Name = "txtIncrementalSearch"
        Me.txtIncrementalSearch.Size = New System.Drawing.Size(593, 20)
        Me.txtIncrementalSearch.TabIndex = 1
        '
        'bwTestMicrosoftTranslator
        '
        Me.bwTestMicrosoftTranslator.WorkerSupportsCancellation = True
        '
        'bwTestGoogleTranslator
        '
        Me.bwTestGoogleTranslator.WorkerSupportsCancellation = True
        '
        'ctlToolWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Tabber)
        Me.Controls.Add(Me.panelIncrementalSearch)
        Me.Controls.Add(Me.spProgress)
        Me.Controls.Add(Me.lblTip)
        Me.Controls.Add(Me.panelTop)
        Me.Controls.Add(Me.cboProjects)
        Me.Controls.Add(Me.tsMain)
        Me.Name = "ctlToolWindow"
        Me.Size = New System.Drawing.Size(640, 480)
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        Me.cmGrids.ResumeLayout(False)
        Me.cmCheckBox.ResumeLayout(False)
        Me.cmSunMoon.ResumeLayout(False)
        Me.panelTop.ResumeLayout(False)
        Me.panelIncrementalSearch.ResumeLayout(False)
        Me.panelIncrementalSearch.PerformLayout()
        Me.Tabber.ResumeLayout(False)
        Me.tpControlsGrid.ResumeLayout(False)
        CType(Me.tgvControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpSourceGrid.ResumeLayout(False)
        CType(Me.tgvSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpAdditionalResources.ResumeLayout(False)
        CType(Me.tgvResources, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
