' Sets the tool window's captions and tooltips, and drives scans of designer-based components and
' ASP.NET pages into the controls grid. ScanControls sends every component with a designer down
' one of three paths: ignored, WPF/XAML, or an opened designer host. ActivateControlInDesigner
' uses the same designer lookup to select one component. ScanHtml and RescanSingleHtmlFile both
' run in bulk-update mode with grid renumbering suspended, restore both in Finally blocks, and
' scan Web.config before any page. Each page goes through ScanSingleHtmlFile, and
' AddAspScriptNodes turns a page's script strings into child rows.
Imports System.Collections.Generic
Imports System.ComponentModel.Design
Imports System.Data.SqlServerCe
Imports System.Diagnostics.CodeAnalysis
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports EnvDTE
Imports Microsoft.VisualStudio.Shell.Interop
Imports MultiLangUtil
Imports Newtonsoft.Json
Imports TreeGridViewVirtual

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl


#Region "Main Form Updates"

    ''' <summary>
    ''' Reassigns the captions, tooltips and column headers of the tool window from ml_string, which
    ''' is given a number and a default text. Items that show the same wording reuse the same
    ''' number: 767 for the four regex-filter items, 1187 for the three flags columns, and 1657 and
    ''' 1658 for the all-projects and current-project suffixes.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()

        ' Combo boxes and tab pages get their tooltips through TT.SetToolTip, whereas the menu
        ' items, toolbar buttons and grid columns below set their own ToolTipText property.
        TT.SetToolTip(cboLangauges, ml_string(29, "Language of the current Form or UserControl"))

        TT.SetToolTip(cboProjects, ml_string(24, "Curent Project"))
        cmiAdvancedCopy.Text = ml_string(255, "Advanced Copy")
        cmiCBDeselectProperty.Text = ml_string(1354, "Deselect this property everywhere")
        cmiCBDeselectText.Text = ml_string(1356, "Deselect this text everywhere")
        cmiCBFilterRegEx.Text = ml_string(767, "Filter using regular expressions")
        cmiCBSelectProperty.Text = ml_string(1353, "Select this property everywhere")
        cmiCBSelectText.Text = ml_string(1355, "Select this text everywhere")
        cmiChangeLanguageIdentification.Text = ml_string(1193, "Change Language Identification")
        cmiCopyFromCurrentText.Text = ml_string(1195, "Copy FROM current text")
        cmiCopyFromResourceString.Text = ml_string(253, "Copy FROM Resource String")
        cmiCopyToCurrentText.Text = ml_string(1194, "Copy TO current text")
        cmiDeleteResource.Text = ml_string(1883, "Delete resource")
        cmiEdited.Text = ml_string(1263, "Edited")
        cmiFallback.Text = ml_string(2211, "Fallback")
        cmiFilterUsingRegex.Text = ml_string(767, "Filter using regular expressions")
        cmiGlobalDatabase.Text = ml_string(1508, "Global database")
        cmiGotoNextLineBreakConflict.Text = ml_string(1199, "Go to next line-break conflict")
        cmiGotoNextMissingTranslation.Text = ml_string(1197, "Go to next missing translation")
        cmiGotoNextOutOfDate.Text = ml_string(1431, "Go to next 'out of date' translation")
        cmiHideAllNonSelected.Text = ml_string(456, "Hide all non-selected strings")
        cmiIgnoreThisComponent.Text = ml_string(1235, "Ignore this component (Control+Shift+Space)")
        cmiImportedLocalization.Text = ml_string(1267, "Imported localization")
        cmiLanguage.Text = ml_string(396, "Language")
        cmiLanguageAddToProject.Text = ml_string(1570, "Add language to project")
        cmiLanguageGoogleTranslator.Text = ml_string(1333, "Google Translator (online)")
        cmiLanguageGoToNextMissingTranslation.Text = ml_string(1197, "Go to next missing translation")
        cmiLanguageMicrosoftTranslator.Text = ml_string(1234, "Microsoft Translator (online)")
        cmiLanguageOriginal.Text = ml_string(1352, "Original language of project")
        cmiOriginalText.Text = ml_string(876, "Original Text")
        cmiOnlineTranslation.Text = ml_string(1509, "Online translation")
        cmiOutOfDate.Text = ml_string(1428, "Out of date")
        cmiRemoveLanguage.Text = ml_string(154, "Remove Language")
        cmiRemoveTranslation.Text = ml_string(1196, "Remove translation")
        cmiRescanThisModule.Text = ml_string(408, "Rescan this module")
        cmiSelectAllNonHidden.Text = ml_string(269, "Select all non-hidden strings")
        cmiSelectDifferentStringID.Text = ml_string(189, "Select a different String ID")
        cmiSetFontForLanguage.Text = ml_string(1351, "Set Font for Language")
        cmiSMFilterRegEx.Text = ml_string(767, "Filter using regular expressions")
        cmiSMHideAllNonSelected.Text = ml_string(455, "Hide all non selected properties")
        cmiSMHideIndividualString.Text = ml_string(2206, "Hide with double brackets ((""Text""))")
        cmiSMHideLine.Text = ml_string(2207, "Hide with comment MLHIDE")
        cmiSMHideProperty.Text = ml_string(1358, "Hide this property everywhere")
        cmiSMHideText.Text = ml_string(1360, "Hide this text everywhere")
        cmiSMShowProperty.Text = ml_string(1359, "Show this property everywhere")
        cmiSMShowText.Text = ml_string(1361, "Show this text everywhere")
        cmiSpreadsheetImport.Text = ml_string(1265, "Spreadsheet import")
        cmiSyncWithGlobalDatabase.Text = ml_string(775, "Synchronise with Global DB")
        cmiTranslationMemory.Text = ml_string(891, "Translation Memory (F3 or F12 during edit)")
        cmiTranslationStatus.Text = ml_string(1261, "Translation status")
        cmiUseBackgroundColours.Text = ml_string(1269, "Use background colours")
        cmiUseBackgroundColours.ToolTipText = ml_string(1429, "Indicate the translation status with the background colour.")
        cmiUseStatusTooltip.Text = ml_string(1430, "Show status as tooltip")
        cmiUseStatusTooltip.ToolTipText = ml_string(3905, "If selected:")

        ' The controls, resources and source grids each have their own Flags, Hide, Name and
        ' String ID columns, so each header and tooltip is set once per grid, with the same number
        ' where the wording is shared.
        colFlagsControls.ToolTipText = ml_string(1187, "Additional attributes of the text")
        colFlagsResource.ToolTipText = ml_string(1187, "Additional attributes of the text")
        colFlagsSource.ToolTipText = ml_string(1187, "Additional attributes of the text")
        colHide.ToolTipText = ml_string(1184, "Use this column to hide individual texts")
        colHideResource.ToolTipText = ml_string(1184, "Use this column to hide individual texts")
        colHideSource.ToolTipText = ml_string(1184, "Use this column to hide individual texts")
        colName.HeaderText = ml_string(132, "Name")
        colName.ToolTipText = ml_string(1185, "Name of the component, control or property")
        colNameResource.HeaderText = ml_string(132, "Name")
        colNameResource.ToolTipText = ml_string(1349, "Name of the resource")
        colNameSource.HeaderText = ml_string(366, "Module / Line / Column")
        colNameSource.ToolTipText = ml_string(1190, "Name of the component or the location of a text within the component.")
        colStringId.HeaderText = ml_string(364, "ID")
        colStringId.ToolTipText = ml_string(1186, "String ID number used to identify this text")
        colStringIDResource.HeaderText = ml_string(364, "ID")
        colStringIDResource.ToolTipText = ml_string(1186, "String ID number used to identify this text")
        colStringIDSource.HeaderText = ml_string(364, "ID")
        colStringIDSource.ToolTipText = ml_string(1186, "String ID number used to identify this text")

        lblSearch.Text = ml_string(169, "Search")
        lblTip.Text = ml_string(870, "Use F3 (or F12) for Translation Memory")

        ToolStripMenuItem3.Text = ml_string(1515, "All projects")

        tpAdditionalResources.Text = ml_string(80, "Resources")
        TT.SetToolTip(tpAdditionalResources, ml_string(1347, "This tab shows additional resources (not created by Multi-Language)"))
        tpControlsGrid.Text = ml_string(25, "Controls")
        TT.SetToolTip(tpControlsGrid, ml_string(1345, "This tab shows properties of controls on a Form, UserControl, Web page or WPF window"))
        tpSourceGrid.Text = ml_string(27, "Source Code")
        TT.SetToolTip(tpSourceGrid, ml_string(1346, "This tab shows text strings in the source code"))

        tsbAddLanguage.ToolTipText = ml_string(9, "Add a new language to the project")
        tsbAdvancedCopy.ToolTipText = ml_string(18, "Advanced string copy dialog")
        tsbBackToNeutral.ToolTipText = ml_string(22, "Return all Forms and UserControls to the Neutral Language")
        tsbColumnSizeMode.ToolTipText = ml_string(1585, "Resize columns freely")
        tsbExcelMenu.ToolTipText = ml_string(12, "Import from or Export to an Excel file")
        tsbGotoLine.ToolTipText = ml_string(13, "Goto string selected in edit window")
        tsbHelpMenu.ToolTipText = ml_string(395, "Information, Help and Feedback")
        tsbHideHidden.ToolTipText = ml_string(14, "Show or hide hidden texts")
        ' This menu button takes both its Text and its ToolTipText from number 1884, unlike the
        ' other toolbar buttons, which only get a tooltip.
        tsbLanguageColummsMenu.Text = ml_string(1884, "Show or hide language columns")
        tsbLanguageColummsMenu.ToolTipText = ml_string(1884, "Show or hide language columns")
        tsbPlusMinusMenu.ToolTipText = ml_string(380, "Expand or Collapse Items")
        tsbProjectProperties.ToolTipText = ml_string(385, "Edit Project Properties")
        tsbProperties.ToolTipText = ml_string(1100, "Multi-Language settings")
        tsbRefreshMenu.ToolTipText = ml_string(8, "Refresh the project trees")
        tsbRuntimeSupportMenu.ToolTipText = ml_string(1579, "Add Runtime Support")
        tsbSearch.ToolTipText = ml_string(15, "Search for a string")
        tsbSearchNext.ToolTipText = ml_string(16, "Search for the next string")
        tsbSearchPrev.ToolTipText = ml_string(17, "Search for the previous string")
        tsbTestCommand.Text = ml_string(1887, "Test")
        tsbToolsMenu.ToolTipText = ml_string(394, "Tools")
        tsbWrapMode.ToolTipText = ml_string(1096, "Enable word wrap in grid")

        tsmiAbout.Text = ml_string(31, "About Multi-Language for Visual Studio")
        tsmiChangeLanguage.Text = ml_string(73, "Change Language")
        tsmiCleanUpProjectDatabase.Text = ml_string(1885, "Clean up project database")
        tsmiCollapseAllItems.Text = ml_string(383, "Collapse all items")
        tsmiExceIImport.Text = ml_string(331, "Excel Import")
        tsmiExcelExport.Text = ml_string(329, "Excel Export")
        tsmiExpandAllItems.Text = ml_string(382, "Expand all items")
        tsmiExpandOneLevel.Text = ml_string(1584, "Expand one level")
        tsmiFilterUsingRegularExpressions.Text = ml_string(767, "Filter using regular expressions")
        ' The all-projects and current-project variants of a command share one caption. They are
        ' told apart only by ShortcutKeyDisplayString, which shows the scope suffix (1657 or 1658)
        ' where a shortcut key would normally appear.
        tsmiFullRescanAllProjects.ShortcutKeyDisplayString = ml_string(1657, "(all projects)")
        tsmiFullRescanAllProjects.Text = ml_string(1571, "Full rescan")
        tsmiFullRescanCurrentProject.ShortcutKeyDisplayString = ml_string(1658, "(Current project)")
        tsmiFullRescanCurrentProject.Text = ml_string(1571, "Full rescan")
        tsmiGoogleTranslatorAllProjects.ShortcutKeyDisplayString = ml_string(1657, "(all projects)")
        tsmiGoogleTranslatorAllProjects.Text = ml_string(3786, "Google Translator")
        tsmiGoogleTranslatorCurrentProject.ShortcutKeyDisplayString = ml_string(1658, "(Current project)")
        tsmiGoogleTranslatorCurrentProject.Text = ml_string(3786, "Google Translator")
        tsmiHelp.Text = ml_string(44, "Help")
        tsmiImportExistingLocalization.ShortcutKeyDisplayString = ml_string(1658, "(Current project)")
        tsmiImportExistingLocalization.Text = ml_string(980, "Import Existing Localization")
        tsmiImportResources.Text = ml_string(276, "Import resources")
        tsmiLookInGdbAllProjects.ShortcutKeyDisplayString = ml_string(1657, "(all projects)")
        tsmiLookInGdbAllProjects.Text = ml_string(1588, "Look for Translations in Global Database")
        tsmiLookInGdbCurrentProject.ShortcutKeyDisplayString = ml_string(1658, "(Current project)")
        tsmiLookInGdbCurrentProject.Text = ml_string(1588, "Look for Translations in Global Database")
        tsmiMergeDuplicateStringIDs.Text = ml_string(1894, "Merge duplicate translations")
        tsmiMicrosoftTranslatorAllProjects.ShortcutKeyDisplayString = ml_string(1657, "(all projects)")
        tsmiMicrosoftTranslatorAllProjects.Text = ml_string(3787, "Microsoft Translator")
        tsmiMicrosoftTranslatorCurrentProject.ShortcutKeyDisplayString = ml_string(1658, "(Current project)")
        tsmiMicrosoftTranslatorCurrentProject.Text = ml_string(3787, "Microsoft Translator")
        tsmiOpenDocumentExport.Text = ml_string(966, "OpenDocument Export")
        tsmiOpenDocumentImport.Text = ml_string(973, "OpenDocument Import")
        tsmiOpenLogDirectory.Text = ml_string(1645, "Open the log directory")
        tsmiOpenLogFile.Text = ml_string(1646, "Open the log file")
        tsmiRegenreateUnmanagedRes.Text = ml_string(3851, "Regenerate unmanaged resources in all languages")
        tsmiRegenUnmanagedResAllProjects.ShortcutKeyDisplayString = ml_string(1657, "(all projects)")
        tsmiRegenUnmanagedResAllProjects.Text = ml_string(3851, "Regenerate unmanaged resources in all languages")
        tsmiRemoveSupportAllProjects.ShortcutKeyDisplayString = ml_string(1657, "(all projects)")
        tsmiRemoveSupportAllProjects.Text = ml_string(1314, "Remove Multi-Language Support")
        tsmiRemoveSupportCurrentProject.ShortcutKeyDisplayString = ml_string(1658, "(Current project)")
        tsmiRemoveSupportCurrentProject.Text = ml_string(1314, "Remove Multi-Language Support")
        tsmiRemoveUnusedStringIDsAllProjects.ShortcutKeyDisplayString = ml_string(1657, "(all projects)")
        tsmiRemoveUnusedStringIDsAllProjects.Text = ml_string(1587, "Remove unused String IDs")
        tsmiRemoveUnusedStringIDsCurrentProject.ShortcutKeyDisplayString = ml_string(1658, "(Current project)")
        tsmiRemoveUnusedStringIDsCurrentProject.Text = ml_string(1587, "Remove unused String IDs")
        tsmiRescanAdditionalResourcesCurrentProject.ShortcutKeyDisplayString = ml_string(1658, "(Current project)")
        tsmiRescanAdditionalResourcesCurrentProject.Text = ml_string(1575, "Rescan additional resources")
        tsmiRescanControlsCurrentProject.ShortcutKeyDisplayString = ml_string(1658, "(Current project)")
        tsmiRescanControlsCurrentProject.Text = ml_string(417, "Rescan Controls")
        tsmiRescanCurrentComponent.Text = ml_string(1576, "Rescan current component")
        tsmiRescanSelectedComponents.Text = ml_string(509, "Rescan selected components")
        tsmiRescanSourceCodeCurrentProject.ShortcutKeyDisplayString = ml_string(1658, "(Current project)")
        tsmiRescanSourceCodeCurrentProject.Text = ml_string(1574, "Rescan source code")
        tsmiSaveAllToGdbAllProjects.ShortcutKeyDisplayString = ml_string(1657, "(all projects)")
        tsmiSaveAllToGdbAllProjects.Text = ml_string(1589, "Save ALL Translations to Global Database")
        tsmiSaveAllToGdbCurrentProject.ShortcutKeyDisplayString = ml_string(1658, "(Current project)")
        tsmiSaveAllToGdbCurrentProject.Text = ml_string(1589, "Save ALL Translations to Global Database")
        tsmiSendFeedback.Text = ml_string(429, "Send feedback")
        tsmiSendFeedbackWithLogFile.Text = ml_string(1647, "Send feedback with log file")
        tsmiShowEscapeSequences.Text = ml_string(3869, "Escape Sequences")
        tsmiStoreResourcesAllProjects.ShortcutKeyDisplayString = ml_string(1657, "(all projects)")
        tsmiStoreResourcesAllProjects.Text = ml_string(1531, "Store resources")
        tsmiStoreResourcesCurrentProject.ShortcutKeyDisplayString = ml_string(1658, "(Current project)")
        tsmiStoreResourcesCurrentProject.Text = ml_string(1531, "Store resources")
        tsmiSupportForRuntimeLanguageSwitching.Text = ml_string(453, "Support for Runtime Language Switching")
        tsmiTutorialsDirectory.Text = ml_string(1251, "Open the tutorials directory")
        tsmiUpdateSupportedCultures.Text = ml_string(994, "Update SupportedCultures and RootNamespace")
        tsmiUpgradeASP_1p1.Text = ml_string(1888, "Upgrade ASP.NET 1.1 project")
        tsmiViewGlobalDatabase.Text = ml_string(592, "View Global Database")
        tsmiVisitSolritecCom.Text = ml_string(428, "Visit Solritec.Com")

    End Sub

#End Region

#Region "Scan Controls"

    ' rescan all controls
    Private Sub ScanControls(ByVal MLProject As clsProject)
        'rescan the controls of the project
        Log("ScanControls()")

        ' Preparation runs in a fixed order before any component is scanned: progress bar,
        ' property pre-scan, then the grid step.
        ActionPreScanControlsProgressBar(MLProject, String.Format(ml_string(245, "Scanning Controls: {0}"), MLProject.ProjectName), False)

        ActionPreScanProperties(MLProject)
        ActionPreScanControlsClearGrid(MLProject)

        ' Both flags are reset to False before the loop, so values from an earlier scan of the
        ' same project do not carry over into this one.
        MLProject.UsesInfragistics = False
        MLProject.UsesTelerik = False

        ' Called once per scan, ahead of every ScanSingleXamlFile call in the loop.
        GetMaxMLIdForXaml(MLProject)

        ' Only components in WithDesigner are visited, and each takes exactly one of three paths.
        ' Only the ignored and WPF paths advance the progress bar (by 10 each); the designer-host
        ' path leaves it unchanged.
        For Each FormOrControl As clsFormOrControl In MLProject.FormsAndControls.WithDesigner

            If MLProject.ProjectInfo.IsIgnoredModule(FormOrControl.InternalName) Then
                ' ignore this Form completely
                ' this will make it disappear immediately if it has been rescanned
                IgnoreControlsSingleComponent(FormOrControl)
                SetProgressBar(ProgressInternal + 10)
            Else
                If IsWPF(FormOrControl.UiType) Then
                    ScanSingleXamlFile(FormOrControl)
                    SetProgressBar(ProgressInternal + 10)
                Else

                    'apply the FullCLNs from the main code file to the forms
                    'and scan the controls for strings (and other localiseable properties)
                    Log("Open the designer window for " & FormOrControl.InternalName)
                    ' The window info is disposed at End Using for each component before the next
                    ' one is opened, so only one designer is handled at a time.
                    Using DesignerWindowInfo As clsDesignerWindowInfo = GetDesignerWindowInfo(FormOrControl.MainPit, False)

                        If DesignerWindowInfo.HasDesigner Then

                            ' A designer whose root fails RootIsFormControlWebPage is opened but
                            ' not scanned.
                            If RootIsFormControlWebPage(DesignerWindowInfo.IDH) Then
                                ScanControlsSingleComponent(FormOrControl, DesignerWindowInfo.IDH, DesignerWindowInfo.Doc, False)
                            End If
                            ' SaveOnClose is cleared only when a designer was found, before
                            ' disposal at End Using. Without a designer the flag keeps whatever
                            ' GetDesignerWindowInfo set.
                            DesignerWindowInfo.SaveOnClose = False
                        End If

                    End Using
                End If
            End If

        Next
        'done
        ActionPostScanControls(MLProject)
    End Sub


    ' Jump to the source of a property in the Designer
    <SuppressMessage("Microsoft.Mobility", "CA1601:DoNotUseTimersThatPreventPowerStateChanges")> _
    <SuppressMessage("Microsoft.Usage", "CA1801")> _
    Private Sub ActivateControlInDesigner(ByVal MLProject As clsProject, ByVal Pit As ProjectItem, ByVal FullPropName As String)

        ' Host, Doc, Win and the three Boolean flags start empty and are filled by
        ' GetDesignerWindow. Afterward only Host and Win are read, and only when HasDesigner is
        ' True.
        Dim Host As IDesignerHost = Nothing
        Dim Doc As Document = Nothing
        Dim Win As Window = Nothing

        Dim HasDesigner As Boolean
        Dim WasOpen As Boolean
        Dim ResxWasOpen As Boolean

        GetDesignerWindow(Pit, False, Host, Doc, Win, HasDesigner, WasOpen, ResxWasOpen)

        ' The component is selected whenever a designer host was found, whether the designer was
        ' already open or was opened by this call.
        If HasDesigner Then
            'look whether the designer contains our component
            Try
                ' A failure to show the window is logged and swallowed, so the selection below
                ' still proceeds.
                Win.Visible = True
            Catch Ex As Exception
                Log(Ex.ToString & " making window visible in ActivateControlInDesigner()")
            End Try

            Dim SS As ISelectionService = CType(Host.GetService(GetType(ISelectionService)), ISelectionService)

            ' Splitting at DelimiterDot with a limit of 2 leaves only the text before the first
            ' delimiter in ControlName(0). With a dot delimiter, "Panel1.Button1.Text" looks up
            ' the component "Panel1".
            Dim ControlName() As String = FullPropName.Split(DelimiterDot, 2)

            ' Lookup is by component name in the designer container. An unknown name yields
            ' Nothing, and the current selection is then left unchanged.
            Dim ComponentToSelect As Object = Host.Container.Components(ControlName(0))

            Log("Select control: " & ControlName(0))
            ' Do not (re)select the componet if it is already / still selected
            If ComponentToSelect IsNot Nothing AndAlso Not SS.GetComponentSelected(ComponentToSelect) Then
                ' SetSelectedComponents with this one-element array replaces the current designer
                ' selection with the single component.
                Dim x() As Object = {ComponentToSelect}
                SS.SetSelectedComponents(x)
            End If

        End If

    End Sub

#End Region

#Region "Scan HTML"

    ''' <summary>
    ''' Rebuilds a project's whole controls tree from its ASP.NET pages. Existing rows are dropped
    ''' and Web.config is scanned. Each page in FormsAndControls.Asp is then either ignored or
    ''' scanned, and finally the top-level rows are sorted and their saved expand state is
    ''' reapplied.
    ''' </summary>
    Private Sub ScanHtml(ByVal MLProject As clsProject)
        Log("ScanHtml()")

        Dim FormOrControl As clsFormOrControl
        Dim AspList As List(Of clsFormOrControl)
        Try
            ' Bulk-update mode and suspended renumbering are switched on inside Try. The Finally
            ' block therefore switches them back and saves the project properties even when a scan
            ' throws.
            MLProject.TranslationStore.BulkUpdate = True
            tgvControls.SuspendRenumbering()

            AspList = MLProject.FormsAndControls.Asp
            SetTabIndex(enumTabNumbers.tnControls)
            ' this may have been called after deleting a module
            InitProgressBar(AspList.Count, String.Format(ml_string(1637, "Scanning HTML: {0}"), MLProject.ProjectName))

            ' Rows are removed from the string ID index before Clear, because the removal is given
            ' RootNodeControls.Nodes, which is empty once cleared.
            MLProject.RemoveNodesFromStringIDIndex(MLProject.RootNodeControls.Nodes)
            MLProject.RootNodeControls.Nodes.Clear()
            ' first process the Web.config files
            HtmlParser.ScanWebConfig(MLProject)

            ' then process the aspx and ascx files
            For Each FormOrControl In AspList
                ' Ignored pages still count as one progress step, so the bar is stepped exactly
                ' AspList.Count times, matching the count given to InitProgressBar.
                If MLProject.ProjectInfo.IsIgnoredModule(FormOrControl.InternalName) Then
                    IgnoreControlsSingleComponent(FormOrControl)
                Else

                    ' The row returned by ScanSingleHtmlFile is not needed here, since the whole
                    ' tree is sorted and restored after the loop.
                    ScanSingleHtmlFile(FormOrControl)

                End If
                IncrementProgressBar()
            Next

            ' Sorting happens between Collapse and Expand. RestoreHtmlExpandStatus runs last,
            ' after the blanket Expand, so the expand state it sets is what remains.
            MLProject.RootNodeControls.Collapse()

            ' Only the top-level rows are sorted, using clsLanguageGridRow.CompareNames. The casts
            ' expect every top-level node to be a clsLanguageGridRow.
            MLProject.RootNodeControls.Nodes.Sort(Function(a, b) clsLanguageGridRow.CompareNames(CType(a, clsLanguageGridRow), CType(b, clsLanguageGridRow)))
            MLProject.RootNodeControls.Expand()
            RestoreHtmlExpandStatus(MLProject)
        Finally
            MLProject.TranslationStore.BulkUpdate = False
            tgvControls.ResumeRenumbering()
            MLProject.ProjectInfo.SaveProperties()
        End Try
    End Sub


    ''' <summary>
    ''' Rescans one page without rebuilding the whole tree. WithProgress decides who owns the
    ''' progress bar: with WithoutProgress this method sets the tab, creates a 10-step bar named
    ''' after the page and calls ShowProjectsList at the end, while any other value leaves the
    ''' caller's bar alone. Exceptions are not caught, so they reach the caller after the Finally
    ''' cleanup.
    ''' </summary>
    Private Function RescanSingleHtmlFile(ByVal foc As clsFormOrControl,
                                          ByVal WithProgress As enumProgress) As clsLanguageGridRow

        Dim MLProject As clsProject = foc.MLProject
        Dim NewRow As clsLanguageGridRow
        Try

            NewRow = Nothing
            ' Disabling the user interface is the first step in Try; it is matched by
            ' EnableUserInterface(True, True) as the last step of Finally.
            EnableUserInterface(False, True)

            If WithProgress = enumProgress.WithoutProgress Then
                SetTabIndex(enumTabNumbers.tnControls)
                InitProgressBar(10, ml_string(242, "Rescanning source of ") & foc.InternalName)
                ShowProgressBar()
            End If

            ' Expand status and original texts are stored before the rescan only when
            ' CacheAdditionalInformation is set. RestoreHtmlExpandStatus below runs in either
            ' case.
            If AddInSettings.CacheAdditionalInformation Then
                StoreHtmlExpandStatusAndOriginalText(MLProject)
            End If

            MLProject.TranslationStore.BulkUpdate = True
            tgvControls.SuspendRenumbering()

            ' inside the _LocalResources directory
            ' and in the Web.config file
            HtmlParser.ScanWebConfig(MLProject)

            NewRow = ScanSingleHtmlFile(foc)

            ' this should add texts to the Global DB
            If foc.CurrentLanguage Is Nothing Then
                ' Runs only for a page with no CurrentLanguage set; pages with a current language
                ' skip this check.
                CheckForModifiedTexts(MLProject)
            End If
            RestoreHtmlExpandStatus(MLProject)
        Finally
            MLProject.TranslationStore.BulkUpdate = False
            tgvControls.ResumeRenumbering()
            MLProject.ProjectInfo.SaveProperties()
            If WithProgress = enumProgress.WithoutProgress Then
                ShowProjectsList()
            End If

            EnableUserInterface(True, True)
        End Try

        ' Nothing is returned when the page file is missing or when ScanSingleHtmlFile produced no
        ' row.
        Return NewRow
    End Function

    ''' <summary>
    ''' Parses one page, adds attributes from its local resource file to the parsed tree, and builds
    ''' grid rows from it. When the page's main file does not exist, nothing is parsed, no resource
    ''' set is opened and Nothing is returned.
    ''' </summary>
    Private Function ScanSingleHtmlFile(ByVal foc As clsFormOrControl) As clsLanguageGridRow
        Dim NewRow As clsLanguageGridRow = Nothing

        If foc.MainFile.FileExists() Then
            Dim MLProject As clsProject = foc.MLProject
            HtmlParser.ScanSingleHtmlFile(foc)

            ' Get the attributes of the Windows Resource source strings, in the order in which
            ' the resources appear in their file
            Dim path As String = System.IO.Path.GetDirectoryName(foc.MainPit.FileNames(0)) & "\App_LocalResources" & "\" & System.IO.Path.GetFileName(foc.InternalName)

            ' The path combines the folder of the page's first file with the file-name part of
            ' InternalName. For a first file C:\Site\Pages\Default.aspx and InternalName
            ' Pages/Default.aspx it becomes C:\Site\Pages\App_LocalResources\Default.aspx. The
            ' resource set read back may be Nothing, and inferred attributes are then skipped.
            MLProject.Languages.OpenResourceSet(path, MLProject.TypeResolver)
            Dim rs As Resources.ResourceSet = MLProject.Languages.ResourceSet
            If rs IsNot Nothing Then
                ' Works on HtmlParser.AspTree, the tree from the parse above, before
                ' AddNodesAfterHtmlScan turns it into rows.
                GetInferredAttributesForAspNodes(HtmlParser.AspTree, rs)
            End If

            NewRow = AddNodesAfterHtmlScan(foc)

            If NewRow IsNot Nothing Then
                ' The grid's hidden-node setting is reapplied only when a row was added.
                tgvControls.ShowHiddenNodes = AddInSettings.ShowHiddenProperties
            End If

            ' The resource set stays open across AddNodesAfterHtmlScan and is closed only after
            ' the rows are built.
            MLProject.Languages.CloseResourceSet()
            MarkRequiredResourcesLocal(MLProject, foc, True)
        End If

        Return NewRow
    End Function

    ''' <summary>
    ''' Adds one child row under ScriptNode for each script string in hni.ScriptNodes, in list
    ''' order. It creates string IDs the translation store does not yet have and groups consecutive
    ''' strings that share an EndOfStatement.
    ''' </summary>
    Private Sub AddAspScriptNodes(ByVal ScriptNode As clsLanguageGridRow, ByVal hni As HtmlStringInfo, ByVal foc As clsFormOrControl, ByVal DisabledNodeType As enumNodeType)


        Dim InternalName As String = foc.InternalName
        Dim MLProject As clsProject = foc.MLProject
        Dim PreviousRow As clsLanguageGridRow = Nothing
        ' PreviousRow and PreviousEoS remember the last row built, starting from Nothing and the
        ' -1 marker. A group forms only when a later string repeats the previous row's
        ' EndOfStatement.
        Dim PreviousEoS As Integer = -1
        Dim ShareList As List(Of clsLanguageGridRow) = Nothing


        For Each si As SubStringInfo In hni.ScriptNodes
            With si
                ' NodeType starts as the disabled type passed in and is handed to SetNamedResource
                ' and SetEnabled before the row is built from it.
                Dim NodeType As enumNodeType = DisabledNodeType
                Dim AspScriptName As String = String.Format(ml_string(1547, "Script at Line {0}"), .InnerLine)

                Dim SID As Integer = .StringID
                Dim Value As String = .Text
                Dim EndOfStatement As Integer = .EndOfStatement

                Dim ResourceName As String = Nothing

                ' For a named resource, the string ID comes from GetOrCreateStringIdForProperty,
                ' keyed by resource file name and resource name. It replaces the ID carried on the
                ' SubStringInfo.
                If .IsNamedResource Then
                    SetNamedResource(NodeType)
                    ResourceName = .NamedResource.ResourceName
                    ' if this is the first time we come across this resource, then add it
                    ' to the list of default resources.
                    SID = GetOrCreateStringIdForProperty(MLProject, .NamedResource.ResourceFile.FileName, ResourceName, ResourceName, .Text)
                End If

                ' Add the resource to the applicable dictionaries
                If SID <> -1 Then
                    ' An SID of -1 means no string ID, so nothing is stored. For an ID the store
                    ' already knows, the store is left as is and an existing original text is not
                    ' overwritten here. Only a missing ID is created, with Value as its
                    ' original-language text.
                    Dim ExistingStringID As IStringID = MLProject.TranslationStore.GetStringID(SID)
                    SetEnabled(NodeType)
                    If ExistingStringID Is Nothing Then
                        MLProject.TranslationStore.NewStringID(SID)
                        MLProject.StoreText(SID, MLProject.OriginalLanguage, Value, ITranslation.enumTranslationStatus.tsOriginalText)
                    End If
                End If

                Dim Row As New clsLanguageGridRow(NodeType, MLProject, AspScriptName, InternalName, foc.MainFile, si)

                ' The row is attached to ScriptNode before its properties are filled in.
                ScriptNode.Nodes.Add(Row)
                Row.OriginalText = Value
                Row.StringId = SID
                ' Hide flags and the verbatim state are copied directly from the SubStringInfo.
                Row.IsHidden = .IsHiddenLine   ' scriptlet lines can be excluded
                Row.IsHiddenBlock = .IsHiddenBlock
                Row.IsHiddenString = .IsHiddenString
                Row.IsVerbatim = .IsVerbatim
                Row.FullName = ResourceName
                Row.SortKey = String.Format("{0:D5}_{1:D5}", .InnerLine, .InnerChar) ' Use the start of the element for determining the order of the scripts

                ' Consecutive rows with the same EndOfStatement share one list object, stored in
                ' each row's OnSameLine. With EndOfStatement 10, 10, 10, 20: row 1 starts alone,
                ' row 2 creates the list [row1, row2], and row 3 is appended. Row 4 differs, so
                ' ShareList is reset and row 4's OnSameLine is not set. Equal values that are not
                ' adjacent get separate lists.
                If EndOfStatement = PreviousEoS Then
                    If ShareList Is Nothing Then
                        ShareList = New List(Of clsLanguageGridRow)
                        ShareList.Add(PreviousRow)
                        PreviousRow.OnSameLine = ShareList
                    End If
                    ShareList.Add(Row)
                    Row.OnSameLine = ShareList
                Else
                    ShareList = Nothing
                End If
                PreviousRow = Row
                PreviousEoS = EndOfStatement

            End With
        Next
    End Sub

#End Region

End Class
