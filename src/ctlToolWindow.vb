' Holds the state of a Windows Forms user control that runs as a Visual Studio tool window and
' edits translations in tree grids. The control's context menus, toolbar drop-downs and grid
' columns sit next to Visual Studio integration: the hosting pane, designer services, command bar
' controls and the automation model's solution, build, window, code model and debugger event
' sources. Most members are declared WithEvents, so methods can handle their events through
' Handles clauses. Mouse-click fields and the edit-cell fields hold state that changes as the user
' interacts, and click handlers read it after it has been set.
Imports EnvDTE
Imports EnvDTE80
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.CommandBars
Imports Newtonsoft.Json
Imports Google.Cloud.Translation.V2

''' <summary>
''' ctlToolWindow combines the User Control with additional support lists and functions.
''' </summary>
''' <remarks></remarks>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Context menu items and separators are declared WithEvents so that Click handlers bind
    ''' through Handles clauses; assigning a new instance to one of these fields moves every such
    ''' handler to the new item and leaves the old item without handlers.
    ''' </summary>
    Friend WithEvents cmiCBDeselectText As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiSMHideProperty As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiSMShowProperty As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiSMPropertySep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmiCBPropertySep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmiSMHideAllNonSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiSMTextSep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmiSMHideText As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiSMShowText As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiContextGotoSep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmiIgnoreThisComponent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiTranslationStatus As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiOriginalText As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiEdited As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiGlobalDatabase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiSpreadsheetImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiOnlineTranslation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiImportedLocalization As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiFallback As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiLanguage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiTranslationStatusSep As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' The separate Microsoft Translator language entry sits beside the plain language entry, and
    ''' the two can be shown or hidden independently.
    ''' </summary>
    Friend WithEvents cmiLanguageMicrosoftTranslator As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiIsLangSep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmiUseBackgroundColours As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents panelTop As System.Windows.Forms.Panel
    Friend WithEvents cboProjects As System.Windows.Forms.ComboBox
    Friend WithEvents spProgress As SmoothProgress
    Friend WithEvents lblTip As System.Windows.Forms.Label
    Friend WithEvents tpAdditionalResources As System.Windows.Forms.TabPage
    ''' <summary>
    ''' A virtual tree grid from the TreeGridViewVirtual namespace, declared WithEvents like the
    ''' other grids so that its cell and row events can be handled declaratively.
    ''' </summary>
    Friend WithEvents tgvResources As TreeGridViewVirtual.TreeGridView
    Friend WithEvents cmiRescanThisModule As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiContextSourceOnlySep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmiSelectAllNonHidden As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiHideAllNonSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiFilterUsingRegex As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiCBSourceOnlySep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmiCBFilterRegEx As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiSMSourceOnlySep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmiSMFilterRegEx As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiLanguageOriginal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsMain As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbAddLanguage As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbProjectProperties As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbGotoLine As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbHideHidden As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbColumnSizeMode As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbWrapMode As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbSearch As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSearchNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSearchPrev As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbAdvancedCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbProperties As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbBackToNeutral As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbRefreshMenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsmiFullRescanAllProjects As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbRuntimeSupportMenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsbExcelMenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsbPlusMinusMenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsbToolsMenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsbHelpMenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsmiFullRescanCurrentProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiRescanControlsCurrentProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiRescanSourceCodeCurrentProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiRescanAdditionalResourcesCurrentProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiRescanCurrentComponent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiRescanSelectedComponents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiStoreResourcesAllProjects As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiStoreResourcesCurrentProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSupportForRuntimeLanguageSwitching As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiAddLanguageSelectionFormOrControl As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiImportResources As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiExcelExport As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The name is used as declared; handlers and designer code must refer to it with this exact
    ''' spelling or they will not compile.
    ''' </summary>
    Friend WithEvents tsmiExceIImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiOpenDocumentExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiOpenDocumentImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiExpandAllItems As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiCollapseAllItems As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiExpandOneLevel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiSeperator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiRemoveSupportCurrentProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiRemoveUnusedStringIDsCurrentProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSeperator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiViewGlobalDatabase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiLookInGdbCurrentProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSaveAllToGdbCurrentProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiMicrosoftTranslatorCurrentProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiGoogleTranslatorCurrentProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiFilterUsingRegularExpressions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiImportExistingLocalization As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiUpdateSupportedCultures As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiChangeLanguage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiTutorialsDirectory As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiVisitSolritecCom As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSendFeedback As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmsiSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiOpenLogDirectory As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiOpenLogFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiSendFeedbackWithLogFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiRemoveSupportAllProjects As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiRemoveUnusedStringIDsAllProjects As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiLookInGdbAllProjects As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSaveAllToGdbAllProjects As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiMicrosoftTranslatorAllProjects As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiGoogleTranslatorAllProjects As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A BackgroundWorker runs DoWork on a thread-pool thread, so code in DoWork must not touch
    ''' controls directly; results belong in RunWorkerCompleted or ProgressChanged, which Windows
    ''' Forms raises on the UI thread when the worker was started from it.
    ''' </summary>
    Friend WithEvents bwTestGoogleTranslator As System.ComponentModel.BackgroundWorker
    Friend WithEvents tsbTestCommand As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiDeleteResource As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiUpgradeASP_1p1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiLanguageGoToNextMissingTranslation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiMergeDuplicateStringIDs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbLanguageColummsMenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsmiCleanUpProjectDatabase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiSMHideIndividualString As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiSMHideLine As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmiSMHideSpecificMethodSep As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' The same four column types (sun-moon-stars hide marker, multi-language tree name, string ID,
    ''' flag icons) repeat three times with Resource and Source suffixes, one set per grid, so a
    ''' change to a column type affects all three grids alike.
    ''' </summary>
    Friend WithEvents colHide As clsDgvSunMoonStarsColumn
    Friend WithEvents colName As clsDgvMultiLangTreeColumn
    Friend WithEvents colStringId As clsDgvStringIdColumn
    Friend WithEvents colFlagsControls As clsDvgFlagIconsColumn
    Friend WithEvents colHideResource As clsDgvSunMoonStarsColumn
    Friend WithEvents colNameResource As clsDgvMultiLangTreeColumn
    Friend WithEvents colStringIDResource As clsDgvStringIdColumn
    Friend WithEvents colFlagsResource As clsDvgFlagIconsColumn
    Friend WithEvents colHideSource As clsDgvSunMoonStarsColumn
    Friend WithEvents colNameSource As clsDgvMultiLangTreeColumn
    Friend WithEvents colStringIDSource As clsDgvStringIdColumn
    Friend WithEvents colFlagsSource As clsDvgFlagIconsColumn
    ''' <summary>
    ''' The incremental search panel holds a text box and its label, so the whole search strip can
    ''' be shown or hidden as one unit.
    ''' </summary>
    Friend WithEvents panelIncrementalSearch As System.Windows.Forms.Panel
    Friend WithEvents txtIncrementalSearch As System.Windows.Forms.TextBox
    Friend WithEvents lblSearch As System.Windows.Forms.Label
    Friend WithEvents tsmiRegenreateUnmanagedRes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiShowEscapeSequences As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiRegenUnmanagedResAllProjects As System.Windows.Forms.ToolStripMenuItem

#Region "Fields Constructors initialize"
    ''' <summary>
    ''' The Visual Studio Shell pane that hosts this control inside the IDE.
    ''' </summary>
    Private mAddInWindowPane As ToolWindowPane
    ''' <summary>
    ''' The grid cell currently being edited, kept so that work done after editing ends can still
    ''' reach the cell that started the edit.
    ''' </summary>
    Private mEditCell As DataGridViewCell
    ''' <summary>
    ''' The editing control that a DataGridView supplies when a text cell enters edit mode; holding
    ''' it WithEvents lets key and text events of the in-place editor be handled while the edit
    ''' lasts.
    ''' </summary>
    Private WithEvents LangEdit As DataGridViewTextBoxEditingControl

    ''' <summary>
    ''' The cultures picked for display; a custom collection type rather than a plain list.
    ''' </summary>
    Private mSelectedLanguages As MyCultureInfoCollection

    ''' <summary>
    ''' Layered variables to store information about the mouse click Cell info for different UI clicks (only valid duting mouse click)
    ''' </summary>
    ''' <remarks></remarks>
    Private MouseClickColumn As Integer
    ''' <summary>
    ''' These fields keep their values after the click is handled, so reading them at any other time
    ''' gives the row, language or grid of an earlier click rather than the current one.
    ''' </summary>
    Private MouseClickIndex As Integer
    Private MouseClickLang As MyCultureInfo
    Private MouseClickIetfTag As String
    ''' <summary>
    ''' The grid that received the click, stored so one set of handlers can serve several tree
    ''' grids.
    ''' </summary>
    Private MouseClickGrid As TreeGridViewVirtual.TreeGridView
    Private MouseClickRow As DataGridViewRow
    Private MouseClickNode As clsLanguageGridRow
    Private MouseClickCell As DataGridViewCell

    ''' <summary>
    ''' The project that a menu command acts on, kept in a field so the project chosen when the menu
    ''' opened is still available when an item is clicked.
    ''' </summary>
    Private MenuCommandProject As clsProject

    ''' <summary>
    ''' A single flag that switches the control between its normal behaviour and a mode that
    ''' compares against ResX data.
    ''' </summary>
    Private CompareToResXMode As Boolean

    ''' <summary>
    ''' Declared WithEvents so that events raised by the action list reach this control through
    ''' Handles clauses.
    ''' </summary>
    Private WithEvents ActionList As clsActionList

    ''' <summary>
    ''' Designer services from System.ComponentModel.Design; the change service raises
    ''' ComponentChanged, ComponentAdded, ComponentRemoved and ComponentRename, and because it is
    ''' not WithEvents any handler must be attached with AddHandler and detached with RemoveHandler
    ''' whenever the active designer changes.
    ''' </summary>
    Private iCCS As System.ComponentModel.Design.IComponentChangeService
    Private iActiveDesigner As System.ComponentModel.Design.IDesignerHost
    ''' <summary>
    ''' Name and form-or-control object of the component currently open in the designer; the two
    ''' should be updated together so they describe the same component.
    ''' </summary>
    Private ActiveComponentName As String
    Private ActiveFoc As clsFormOrControl

    ''' <summary>
    ''' Records whether the UI is enabled, so that enabling and disabling can be skipped when the
    ''' state is already correct.
    ''' </summary>
    Private mUIEnabled As Boolean
    ''' <summary>
    ''' Reflection handles: a runtime Type together with a FieldInfo, through which a field value
    ''' can be read or written on an instance without a compile-time reference to that field.
    ''' </summary>
    Private epdType As System.Type
    Private ProvInfo As System.Reflection.FieldInfo
    ''' <summary>
    ''' A secondary form held WithEvents so that events it raises are handled here.
    ''' </summary>
    Friend WithEvents UsageForm As frmMultipleUsage2

    'String used when form is called with null
    Private NoProject As String
    ''' <summary>
    ''' Caption text shown in the project selector when no single project applies, kept next to
    ''' NoProject.
    ''' </summary>
    Private SelectProjects As String
#End Region

    ''' <summary>
    ''' Each command bar control is paired with its CommandBarEvents object, and that object raises
    ''' Click for the control; the events object is kept in a field because automation event objects
    ''' stop raising events once nothing references them.
    ''' </summary>
    Private GotoLineControl As CommandBarControl

    Public WithEvents GotoLineEv As CommandBarEvents

    ''' <summary>
    ''' Separate control-and-events pairs for the HTML, HTML code, HTML VB code, XAML and Razor
    ''' editor context menus, so a Go to Line command appears in each editor's menu and each pair
    ''' raises its own Click.
    ''' </summary>
    Private HtmlLineControl As CommandBarControl
    Public WithEvents HtmlLineEv As CommandBarEvents

    Private HtmlCodeLineControl As CommandBarControl
    Public WithEvents HtmlCodeLineEv As CommandBarEvents

    Private HtmlVbCodeLineControl As CommandBarControl
    Public WithEvents HtmlVBCodeLineEv As CommandBarEvents

    Private XamlEditorLineControl As CommandBarControl
    Public WithEvents XamlEditorLineEv As CommandBarEvents

    Private RazorEditorLineControl As CommandBarControl
    Public WithEvents RazorEditorLineEv As CommandBarEvents

    ''' <summary>
    ''' Grid rows changed since the last save or refresh; a List allows the same row to be added
    ''' twice unless callers check first.
    ''' </summary>
    Private DirtyNodes As List(Of clsLanguageGridRow)
    ''' <summary>
    ''' The text of the most recent search, kept so that the next and previous search buttons can
    ''' repeat it without asking the user again.
    ''' </summary>
    Private SearchString As String

#Region "Visualstudio DTE Object Events NOTE: MdlConnect DOES NOT support EVENTS because Addins are only instantiated once"

    ''' <summary>
    ''' Each automation event source is kept in a public WithEvents field so that it stays
    ''' referenced while it is in use and Handles clauses can bind to it; solution, window, build
    ''' and project-item events report opening, activation, build begin and done, and item add,
    ''' remove and rename.
    ''' </summary>
    Public WithEvents SolutionEv As SolutionEvents
    Public WithEvents WindowEv As WindowEvents
    Public WithEvents BuildEv As BuildEvents
    Public WithEvents ProjectItemsEv As ProjectItemsEvents
    ''' <summary>
    ''' Code model events from EnvDTE80 raise ElementAdded, ElementChanged and ElementDeleted as
    ''' code elements change in the editor.
    ''' </summary>
    Public WithEvents CodeModelEv As CodeModelEvents
    ''' <summary>
    ''' Three separate CommandEvents fields allow each to be bound to a different command filter;
    ''' each raises BeforeExecute, where a handler can cancel the default action, and AfterExecute.
    ''' </summary>
    Public WithEvents F3Ev As CommandEvents
    Public WithEvents EscapeEv As CommandEvents
    Public WithEvents OptionsEv As CommandEvents

    ''' <summary>
    ''' Debugger events report changes of debug mode, such as entering break or run mode, through
    ''' OnEnterBreakMode, OnEnterRunMode and OnEnterDesignMode.
    ''' </summary>
    Public WithEvents DebuggerEv As DebuggerEvents
#End Region
End Class
