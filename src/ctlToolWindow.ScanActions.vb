' Opens and closes projects in the tool window and runs the scans that fill the Controls, Source
' and Resources grids. ProjectInit moves through a chain of steps that each return a DialogResult:
' open the data store, set up the attributes, register the project in ActiveProjects, create its
' three root nodes, then call DoubleScan. ProjectClose undoes this, and when the last project goes
' it clears the grids and disables the toolbar. The scan methods share one pattern: they turn
' CompareToResXMode off, disable the UI, show a progress bar, scan, then run
' CheckForModifiedTexts, StoreDirtyResources and CheckForInconsistentCase, refresh the project
' list and enable the UI again. DoubleScan picks a rescan or a cache restore per part from the
' enumScanRestore values its callers pass in.
Imports System.ComponentModel
Imports EnvDTE80
Imports EnvDTE
Imports System.Collections.ObjectModel
Imports System.Windows.Forms
Imports System.Diagnostics.CodeAnalysis
Imports System.Reflection
Imports System.Collections.Generic
Imports TreeGridViewVirtual
Imports System.IO

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

#Region "Properties"

#End Region

#Region "Controls"

#End Region

#Region "Opening and closing projects"

    ''' <summary>
    ''' Each step runs only while Proceed is still OK, so the first step that returns anything else
    ''' skips the rest. That step's result then leads to the close at the bottom, which also resets
    ''' the project combo to NoProject. An exception takes the same close path and also shows the
    ''' error.
    ''' </summary>
    Private Sub ProjectInit(MLProject As clsProject, MultipleProjectDialogShown As Boolean)
        Dim Proceed As DialogResult = DialogResult.OK
        Dim LanguageAdded As Boolean = False
        Dim WizardWasShown As Boolean = False

        Try
            Log("ProjectInit for " + MLProject.Project.Name)

            ' If the data store does not open with OK, nothing else below runs except the
            ' close-and-reset block and the final window refresh.
            Proceed = MLProject.OpenDataStore()

            ' Only Access-database projects get UpdateMlStringToUseUnderscore, and only once their
            ' store has opened successfully.
            If Proceed = DialogResult.OK AndAlso MLProject.ProjectStorage = enumProjectStorage.AccessDatabase Then
                UpdateMlStringToUseUnderscore(MLProject)
            End If

            If Proceed = DialogResult.OK Then
                ' LanguageAdded and WizardWasShown are read after this call: LanguageAdded becomes
                ' DoubleScan's ImportResX argument, and WizardWasShown suppresses the reopen
                ' dialog.
                Proceed = MLProject.InitAttributes(LanguageAdded, MultipleProjectDialogShown, WizardWasShown)
            End If

            If Proceed = DialogResult.OK Then
                ' The project joins ActiveProjects before its grids are built, so the ProjectClose
                ' on the failure or exception path also removes it from the list.
                ActiveProjects.Add(MLProject)

                ShowOrHideResourceTab()

                If MLProject.WebProject Then
                    Me.tpControlsGrid.Text = ml_string(805, "ASP / HTML")
                Else
                    Me.tpControlsGrid.Text = ml_string(25, "Controls")
                End If

                Me.tsbHideHidden.Checked = Not AddInSettings.ShowHiddenProperties
                ' The checked state is the inverse of ShowHiddenProperties; the moon image goes
                ' with showing hidden properties and the sun with hiding them.
                Me.tsbHideHidden.Image = If(AddInSettings.ShowHiddenProperties, ProjectResources.moon_16_16, ProjectResources.sun_16_16)
                Me.SetHiddenStateOfNodes()

                Me.InitLanguageColumns(Nothing)

                ' ProjectClose removes these three root nodes from tgvControls, tgvSource and
                ' tgvResources and clears the references.
                CreateProjectRootNodeControls(MLProject)
                CreateProjectRootNodeSource(MLProject)
                CreateProjectRootNodeResources(MLProject)

                '' Do the automatic double scan

                Dim RescanSource As enumScanRestore = If(MLProject.AlwaysRescanSource, enumScanRestore.Rescan, enumScanRestore.Restore)
                ' Each part is rescanned when the project's Always flag is set and restored
                ' otherwise. For example, AlwaysRescanControls = False gives Restore here, and
                ' DoubleScan later turns that into Rescan if ControlsScanResultsAvailable is
                ' False.
                Dim RescanControls As enumScanRestore = If(MLProject.AlwaysRescanControls, enumScanRestore.Rescan, enumScanRestore.Restore)
                Dim ImportNamedResources As Boolean = False

                ' After the multiple-project dialog, a Restore with no cached results becomes
                ' NoAction. DoubleScan only upgrades Restore to Rescan, so such a part is left
                ' unscanned instead of being fully rescanned for every project.
                If MultipleProjectDialogShown Then
                    If RescanSource = enumScanRestore.Restore AndAlso Not MLProject.SourceScanResultsAvailable Then
                        RescanSource = enumScanRestore.NoAction
                    End If
                    If RescanControls = enumScanRestore.Restore AndAlso Not MLProject.ControlsScanResultsAvailable Then
                        RescanControls = enumScanRestore.NoAction
                    End If
                End If

                ' The reopen dialog appears only when the setting is on and neither the
                ' multiple-project dialog nor the wizard has already been shown; it is given the
                ' current scan choices.
                If AddInSettings.ShowReselectedDialog AndAlso Not MultipleProjectDialogShown AndAlso Not WizardWasShown Then
                    Using frmProjectReopened As New frmProjectReopened
                        frmProjectReopened.ShowInitOptions(MLProject, RescanControls, RescanSource, ImportNamedResources)
                    End Using
                End If

                ' These checks follow the dialog, so no choice made there can start a scan of a
                ' part the project does not support.
                If Not MLProject.SupportControls Then
                    RescanControls = enumScanRestore.NoAction
                End If
                If Not MLProject.SupportSourceCode Then
                    RescanSource = enumScanRestore.NoAction
                End If

                ' StringLocalizer projects open on the Source tab.
                If MLProject.SourceCodeSupport = enumSourceCodeSupport.StringLocalizer Then
                    Me.SetTabIndex(enumTabNumbers.tnSource)
                End If

                ' UsesJavaScript is captured before the scan so the check after DoubleScan can
                ' tell whether the scan switched it from False to True.
                Dim AddMlStringBasModule As Boolean = MLProject.UsesJavaScript
                ' LanguageAdded goes in as the ImportResX argument, so a project that InitAttributes
                ' just gave new languages also gets its local ResX files imported during this first
                ' scan.
                DoubleScan(MLProject, RescanSource, RescanControls, False, LanguageAdded)

                ' The ML string module is added only when JavaScript use appeared during this
                ' scan. It is skipped when the project already has MLString source-code support.
                ' The supported cultures list is regenerated only if AddMlStringModule reports a
                ' change.
                If Not AddMlStringBasModule AndAlso MLProject.UsesJavaScript Then
                    If Not MLProject.SupportSourceCode OrElse MLProject.SourceCodeSupport <> enumSourceCodeSupport.MLString Then ' This is what the running project would need
                        Dim Changed As Boolean = False
                        MLProject.AddMlStringModule(Changed)
                        If Changed Then
                            MLProject.GenerateSupportedCulturesList()
                        End If
                    End If
                End If

                ' The copy-to-global question is asked at most once per Access project.
                ' QuerySaveToGlobal is set True after the question whether the answer was Yes or
                ' No.
                If MLProject.ProjectStorage = enumProjectStorage.AccessDatabase AndAlso Not MLProject.ProjectInfo.GetBooleanAttribute("QuerySaveToGlobal", False) Then
                    If clsMessage.ShowMessage(ml_string(885, "The normal behaviour of Multi-Language for Visual Studio has") + vbNewLine +
                            ml_string(886, "been changed, so that all translations are automatically") + vbNewLine +
                            ml_string(887, "stored in the Global Database (also known as the") + vbNewLine +
                            ml_string(888, "translation memory).") + vbNewLine + vbNewLine +
                            ml_string(889, "Do you want to copy all existing translations in this") + vbNewLine +
                            ml_string(890, "project into the global database now?"),
                            MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                        SaveAllToGlobalDB(MLProject)
                    End If
                    MLProject.ProjectInfo.SetBooleanAttribute("QuerySaveToGlobal", True)
                End If

                '' Enable all other menu items

                Me.tsbRefreshMenu.Enabled = True
                ' These enables mirror the block in ProjectClose that disables the toolbar after
                ' the last project closes.
                Me.tsbAddLanguage.Enabled = True
                Me.tsbRuntimeSupportMenu.Enabled = True
                Me.tsbExcelMenu.Enabled = True
                Me.tsbProjectProperties.Enabled = True
                Me.tsbHideHidden.Enabled = True
                Me.tsbWrapMode.Enabled = True
                Me.tsbSearch.Enabled = True
                ' Search next and previous stay disabled even though the search button itself is
                ' enabled.
                Me.tsbSearchNext.Enabled = False
                Me.tsbSearchPrev.Enabled = False
                Me.tsbPlusMinusMenu.Enabled = True
                Me.tsbAdvancedCopy.Enabled = True
                Me.tsbBackToNeutral.Enabled = True

                ' Both stores end with BulkUpdate off, the same state that DoubleScanAllProjects
                ' restores in its Finally.
                MLProject.ProjectInfo.BulkUpdate = False
                MLProject.TranslationStore.BulkUpdate = False

            End If

            ' Any step that did not return OK, from the data store, InitAttributes or earlier,
            ' leaves the project closed and the combo on NoProject.
            If Proceed <> DialogResult.OK Then
                Me.ProjectClose(MLProject)
                Me.cboProjects.SelectedItem = NoProject
            End If

        Catch ex As Exception
            ' The project is closed before the error is shown, so a half-initialised project does
            ' not stay in ActiveProjects.
            Log("Error in ProjectInit. Closing project immediately.")
            Me.ProjectClose(MLProject)
            Me.cboProjects.SelectedItem = NoProject
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try

        ' This runs after success, failure and exceptions alike, so the window state matches the
        ' active document in every case.
        WindowEv_WindowActivated(oDte.ActiveWindow, Nothing)
    End Sub

    Private Sub CloseAllProjects()
        ' The loop runs backwards because ProjectClose removes each project from ActiveProjects.
        ' With three projects it closes index 2, then 1, then 0; a forward loop would skip entries
        ' as the list shrinks.
        For Index As Integer = ActiveProjects.Count - 1 To 0 Step -1
            ProjectClose(ActiveProjects(Index))
        Next

    End Sub

    ''' <summary>
    ''' A Nothing project skips straight to the empty-list check, so calling it with Nothing still
    ''' clears the grids when no projects remain.
    ''' </summary>
    Private Sub ProjectClose(MLProject As clsProject)
        If Not MLProject Is Nothing Then
            ' The expand status is stored while the project's nodes are still in the grids, before
            ' they are removed below.
            If AddInSettings.CacheAdditionalInformation Then
                If MLProject.WebProject Then
                    StoreHtmlExpandStatusAndOriginalText(MLProject)
                Else
                    StoreControlsExpandStatus(MLProject)
                End If
            End If


            '' Close the database 

            MLProject.CloseDatabase()

            '' Remove from treeview

            If Not MLProject.RootNodeControls Is Nothing Then
                ' Each root node is removed from its own grid and its reference cleared, so a
                ' later close finds Nothing and skips the removal.
                Me.tgvControls.Nodes.Remove(MLProject.RootNodeControls)
                MLProject.RootNodeControls = Nothing
            End If

            If Not MLProject.RootNodeSource Is Nothing Then
                Me.tgvSource.Nodes.Remove(MLProject.RootNodeSource)
                MLProject.RootNodeSource = Nothing
            End If

            If Not MLProject.RootNodeResources Is Nothing Then
                Me.tgvResources.Nodes.Remove(MLProject.RootNodeResources)
                MLProject.RootNodeResources = Nothing
            End If

            '' Remove from list

            ActiveProjects.Remove(MLProject)
        End If

        ' Once the last project is gone, the designer tracking, all three grids, SolutionLevelTS,
        ' the toolbar buttons (including Goto Line) and the language combo are all reset.
        If ActiveProjects.Count = 0 Then
            Me.iActiveDesigner = Nothing
            Me.ActiveFoc = Nothing
            Me.ActiveComponentName = String.Empty

            '' If all projects are gone, clear the grid

            Me.tgvControls.Nodes.Clear()
            Me.tgvSource.Nodes.Clear()
            Me.tgvResources.Nodes.Clear()

            SolutionLevelTS = Nothing

            Me.tsbRefreshMenu.Enabled = False
            Me.tsbAddLanguage.Enabled = False
            Me.tsbRuntimeSupportMenu.Enabled = False
            Me.tsbExcelMenu.Enabled = False
            Me.tsbProjectProperties.Enabled = False
            Me.tsbHideHidden.Enabled = False
            Me.tsbWrapMode.Enabled = False
            Me.tsbGotoLine.Enabled = False
            Me.tsbSearch.Enabled = False
            Me.tsbSearchNext.Enabled = False
            Me.tsbSearchPrev.Enabled = False
            Me.tsbPlusMinusMenu.Enabled = False
            Me.tsbAdvancedCopy.Enabled = False
            Me.tsbBackToNeutral.Enabled = False

            Me.cboLangauges.Enabled = False
        End If
    End Sub

#End Region

#Region "Scan Actions"

    ''' <summary>
    ''' Rescans source code only; the controls grid is left as it is.
    ''' </summary>
    Private Sub SourceScanOnly(MLProject As clsProject)
        CompareToResXMode = False
        EnableUserInterface(False, True)
        ShowProgressBar()

        ' The forms-and-controls list and the namespace resource map are rebuilt first, because
        ' ScanSourceCode runs against them.
        MLProject.InitialiseFormsAndControls()
        MLProject.CreateNamespaceResourceMap()

        ScanSourceCode(MLProject)

        CloseNonVisibleWindows()

        CheckForModifiedTexts(MLProject)

        GetSuppportModeInClass(MLProject)

        StoreDirtyResources(MLProject, True)

        MLProject.CheckForInconsistentCase()

        ShowProjectsList()
        EnableUserInterface(True, True)
    End Sub

    ''' <summary>
    ''' Rescans only the HTML of a web project. Unlike SourceScanOnly it does not rebuild the
    ''' forms-and-controls list, and it checks for inconsistent case before storing dirty resources.
    ''' </summary>
    Private Sub HtmlScanOnly(MLProject As clsProject)
        CompareToResXMode = False
        EnableUserInterface(False, True)
        ShowProgressBar()

        If AddInSettings.CacheAdditionalInformation Then
            ' The expand status and original text are stored before ScanHtml runs, but only when
            ' caching of additional information is on.
            StoreHtmlExpandStatusAndOriginalText(MLProject)
        End If

        ScanHtml(MLProject)

        CloseNonVisibleWindows()

        CheckForModifiedTexts(MLProject)

        MLProject.CheckForInconsistentCase()

        StoreDirtyResources(MLProject, True)

        ShowProjectsList()
        EnableUserInterface(True, True)
    End Sub

    Private Sub DoubleScanAllProjects(RescanSource As enumScanRestore, RescanControls As enumScanRestore, IsRescan As Boolean,
            Optional ImportResX As Boolean = False)
        ' BulkUpdate is switched on for both stores around each project's DoubleScan. The Finally
        ' turns it off even if DoubleScan throws; the exception then propagates and the remaining
        ' projects are not scanned.
        For Each MLProject As clsProject In ActiveProjects
            Try
                MLProject.TranslationStore.BulkUpdate = True
                MLProject.ProjectInfo.BulkUpdate = True
                DoubleScan(MLProject, RescanSource, RescanControls, IsRescan, ImportResX)
            Finally
                MLProject.TranslationStore.BulkUpdate = False
                MLProject.ProjectInfo.BulkUpdate = False
            End Try
        Next
    End Sub


	''' <summary>
	''' Performs the full scan of one project: the UI part by project type, then source code, then
	''' named resources and optional ResX import, then post-processing and storing. The tab that was
	''' selected on entry is selected again at the end.
	''' </summary>
	Private Sub DoubleScan(MLProject As clsProject, RescanSource As enumScanRestore, RescanControls As enumScanRestore, IsRescan As Boolean,
			Optional ImportResX As Boolean = False)
		Log("DoubleScan()")

		' Unsupported parts are forced to NoAction here as well, because DoubleScanAllProjects
		' calls this without the checks ProjectInit makes.
		If Not MLProject.SupportControls Then
			Log("No UI support")
			RescanControls = enumScanRestore.NoAction
		End If
		If Not MLProject.SupportSourceCode Then
			Log("No source code support")
			RescanSource = enumScanRestore.NoAction
		End If

		CompareToResXMode = False
		EnableUserInterface(False, True)
		ShowProgressBar()

		CloseNonVisibleWindows()

		' The tab is saved because the steps below can switch tabs (FromDbSourceCode selects the
		' Source tab); it is restored after the UI is enabled again.
		Dim SavedTabIndex As Integer = Me.Tabber.SelectedIndex

		' A Restore request with nothing cached becomes a full Rescan. NoAction is not affected,
		' so a part ProjectInit set to NoAction stays unscanned.
		If RescanControls = enumScanRestore.Restore AndAlso Not MLProject.ControlsScanResultsAvailable Then
			RescanControls = enumScanRestore.Rescan
		End If
		If RescanSource = enumScanRestore.Restore AndAlso Not MLProject.SourceScanResultsAvailable Then
			RescanSource = enumScanRestore.Rescan
		End If

		' Only a rescan saves the current expand status, since on a first open there is nothing in
		' the grid yet to save.
		If IsRescan AndAlso AddInSettings.CacheAdditionalInformation Then
			If MLProject.WebProject Then
				StoreHtmlExpandStatusAndOriginalText(MLProject)
			Else
				StoreControlsExpandStatus(MLProject)
			End If
		End If

		MLProject.InitialiseFormsAndControls()
		MLProject.CreateNamespaceResourceMap()

		ScanAdditionalResourceFiles(MLProject)

		' Web and WPF projects scan for both Rescan and Restore, so they have no
		' restore-from-cache path. Unmanaged projects run RcFileScan whatever RescanControls is,
		' even NoAction. Only the remaining managed projects distinguish Rescan from Restore.
		If MLProject.WebProject Then
			Select Case RescanControls
				Case enumScanRestore.Rescan, enumScanRestore.Restore
					ScanHtml(MLProject)
			End Select
		ElseIf Not MLProject.ManagedCode Then
			RcFileScan(MLProject)
		ElseIf MLProject.WPFProject Then
			Select Case RescanControls
				Case enumScanRestore.Rescan, enumScanRestore.Restore
					ScanControls(MLProject)
			End Select
		Else
			Select Case RescanControls
				Case enumScanRestore.Rescan
					' On Rescan the project setting chooses between parsing InitializeComponent
					' and the ScanControls path.
					If MLProject.ScanInitializeComponents Then
						ScanInitializeComponents(MLProject)
					Else
						ScanControls(MLProject)
					End If
				Case enumScanRestore.Restore
					' Restore reads cached controls only when caching of additional information is
					' on; otherwise the problem is only logged and no controls are loaded.
					If AddInSettings.CacheAdditionalInformation Then
						FromDbControls(MLProject)
					Else
						Log("Internal error: RescanControls = enumScanRestore.Restore and AddInSettings.CacheAdditionalInformation = False")
					End If
			End Select
		End If

		' Source follows the same pattern: Rescan parses the code, Restore loads cached rows, and
		' NoAction leaves the source grid untouched.
		Select Case RescanSource
			Case enumScanRestore.Rescan
				ScanSourceCode(MLProject)
			Case enumScanRestore.Restore
				If AddInSettings.CacheAdditionalInformation Then
					FromDbSourceCode(MLProject)
				Else
					Log("Internal error: RescanSource = enumScanRestore.Restore and AddInSettings.CacheAdditionalInformation = False")
				End If
		End Select

		' Named resources are imported on every DoubleScan, whatever the scan choices were.
		ImportNamedResources(MLProject)

		If ImportResX Then
			' Every form and control is selected first, so the ResX import below covers the whole
			' project for all of its languages.
			MLProject.FormsAndControls.SelectAll(True)
			ImportLocalResxForWindowsForms(MLProject, MLProject.Languages)
		End If

		CheckForModifiedTexts(MLProject)
		GetSuppportModeInClass(MLProject)
		' Old-style XAML localization is removed only when the project flags it, after both scans
		' and the support-mode check.
		If MLProject.OldStyleXamlLocalization Then
			RemoveOldStyleXamlLocalization(MLProject)
		End If

		MarkRequiredResources(MLProject)

		' Global translations are looked up on every scan only when GlobalDBAlwaysScan is set.
		If AddInSettings.GlobalDBAlwaysScan Then
			FindGlobalTranslations(MLProject)
		End If

		' The refresh-localizable window is offered only for Windows Forms projects with native
		' support and RefreshLocalization on, and only if the user agrees to the query.
		If MLProject.WindowsForms AndAlso MLProject.NativeSupport AndAlso AddInSettings.RefreshLocalization Then
			If modWpfWindows.QueryRefreshLocalizable() Then
				modWpfWindows.ShowRefreshLocalizable(MLProject)
			End If
		End If

		StoreDirtyResources(MLProject, True)

		MLProject.CheckForInconsistentCase()

		CloseNonVisibleWindows()

		ShowProjectsList()
		' Unlike the other scan methods, this one passes False as the second argument when it
		' enables the UI again.
		EnableUserInterface(True, False)
		SetTabIndex(SavedTabIndex)
	End Sub

    ''' <summary>
    ''' Rescan only the user controls of the current project
    ''' </summary>
    Private Sub ControlsScanOnly(MLProject As clsProject)
        ' The ScanInitializeComponents path does not call CreateNamespaceResourceMap; only the
        ' ScanControls path rebuilds it here. Unmanaged projects use RcFileScan.
        Log("ControlsScanOnly()")
        CompareToResXMode = False
        EnableUserInterface(False, True)
        ShowProgressBar()

        If AddInSettings.CacheAdditionalInformation Then
            If MLProject.WebProject Then
                StoreHtmlExpandStatusAndOriginalText(MLProject)
            Else
                StoreControlsExpandStatus(MLProject)
            End If
        End If

        MLProject.InitialiseFormsAndControls()

        If Not MLProject.ManagedCode Then
            RcFileScan(MLProject)
        ElseIf MLProject.ScanInitializeComponents Then
            ScanInitializeComponents(MLProject)
        Else
            MLProject.CreateNamespaceResourceMap()
            ScanControls(MLProject)
        End If

        CheckForModifiedTexts(MLProject)

        If MLProject.WindowsForms AndAlso MLProject.NativeSupport AndAlso AddInSettings.RefreshLocalization Then
            If modWpfWindows.QueryRefreshLocalizable() Then
                modWpfWindows.ShowRefreshLocalizable(MLProject)
            End If
        End If

        StoreDirtyResources(MLProject, True)

        MLProject.CheckForInconsistentCase()

        ShowProjectsList()
        EnableUserInterface(True, True)
    End Sub

    ''' <summary>
    ''' Rescan grid with controls and grid with source code for the foc currently being edited
    ''' </summary>
    Private Sub RescanSingleComponent(ByVal foc As clsFormOrControl)
        ' Ignored modules only get their controls rows marked as ignored; all other modules have
        ' their local resource file reloaded and are then rescanned by project type. The user code
        ' file and a global resource file are rescanned afterwards in both cases.
        Dim MLProject As clsProject = foc.MLProject
        CompareToResXMode = False
        EnableUserInterface(False, True)

        Dim SavedTabIndex As Integer = Me.Tabber.SelectedIndex
        ShowProgressBar()

        If MLProject.ProjectInfo.IsIgnoredModule(foc.InternalName) Then
            IgnoreControlsSingleComponent(foc)
        Else
            '' Load the missing primary language resources
            ScanSingleAdditionalResourceFileLocal(MLProject, foc)

            If MLProject.WebProject Then
                ' The first HTML row of the rescanned page is scrolled into view in the controls
                ' grid, unless that row is hidden.
                Dim FirstHtmlRow As clsLanguageGridRow = RescanSingleHtmlFile(foc, enumProgress.WithoutProgress)
                If Not FirstHtmlRow.IsHidden Then
                    EnsureRowVisible(Me.tgvControls, FirstHtmlRow.VirtualIndex)
                End If
            Else
                ' Unmanaged projects rescan nothing here apart from the local resource file loaded
                ' above.
                If MLProject.ManagedCode Then
                    ActionPreScanProperties(MLProject)

                    '' Rescan foc and resource string
                    If IsWPF(foc.UiType) Then
                        ScanSingleXamlFile(foc)
                    Else
                        '' WindowsForms
                        '' =============

                        If MLProject.ScanInitializeComponents Then
                            ' With ScanInitializeComponents, only components that have a designer
                            ' are scanned, with a progress bar of a single step.
                            If foc.HasDesigner Then
                                InitProgressBar(1, ml_string(503, "Scanning InitializeComponent()"))
                                ScanInitializeComponentsSingleComponent(foc)
                            End If
                        Else
                            '' If we use ScanInitializeComponents, the code model remains outdated.
                            '' So, we use open the designer and scan the code from the dissolve collection.

                            InitProgressBar(10, String.Format(ml_string(245, "Scanning Controls: {0}"), MLProject.ProjectName))
                            Log("Open the designer window for " + foc.InternalName)
                            ' The designer window info is disposed by Using. SaveOnClose is set
                            ' False only when a designer was found.
                            Using dwi As clsDesignerWindowInfo = GetDesignerWindowInfo(foc.MainPit, False)
                                If dwi.HasDesigner Then
                                    ' The component is scanned only when RootIsFormControlWebPage
                                    ' accepts the designer host's root.
                                    If RootIsFormControlWebPage(dwi.IDH) Then
                                        ScanControlsSingleComponent(foc, dwi.IDH, dwi.Doc, False)
                                    End If
                                    dwi.SaveOnClose = False
                                End If
                            End Using
                        End If
                    End If

                    ' This pairs with ActionPreScanProperties above; both run only for managed
                    ' projects.
                    ActionPostScanControls(MLProject)
                End If
            End If
        End If

        ' After the controls rescan, the source rows of the component's user code file are
        ' rebuilt. The first visible row is expanded into view in the source grid.
        If Not foc.UserCodeFile Is Nothing Then
            Dim FirstSourceRow As clsLanguageGridRow = Me.RescanSourceSingleComponent(foc.UserCodeFile)
            If Not FirstSourceRow Is Nothing AndAlso Not FirstSourceRow.IsHidden Then
                FirstSourceRow.ExpandParent()
                EnsureRowVisible(Me.tgvSource, FirstSourceRow.VirtualIndex)
            End If
        End If

        ' A global resource file is rescanned as a global additional resource after its local and
        ' source rescans.
        If foc.UiType = enumFormOrControl.GlobalResourceFile Then
            ScanSingleAdditionalResourceFileGlobal(MLProject, foc)
        End If

        CheckForModifiedTexts(MLProject)
        GetSuppportModeInClass(MLProject)
        StoreDirtyResources(MLProject, True)

        MLProject.CheckForInconsistentCase()

        ShowProjectsList()
        SetTabIndex(SavedTabIndex)
        EnableUserInterface(True, True)
    End Sub

    Private Sub RescanCurrentComponent()
        ' The project is found by matching the active document's containing project against
        ' ActiveProjects. If no project or no form or control matches, nothing is rescanned.
        Dim pi As ProjectItem = oDte.ActiveDocument.ProjectItem
        Dim MLProject As clsProject = Nothing
        For Each p As clsProject In ActiveProjects
            If p.Project Is ContainingProjectOrNothing(pi) Then
                MLProject = p
                Exit For
            End If
        Next

        If Not MLProject Is Nothing Then
            Dim foc As clsFormOrControl = MLProject.FormsAndControls.FindByProjectItem(pi, True)
            If Not foc Is Nothing Then
                Me.RescanSingleComponent(foc)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The component selection dialog decides what runs; anything but OK leaves the grids and UI
    ''' untouched. Controls are rescanned for the selected components that have a designer, and
    ''' source code for all selected components.
    ''' </summary>
    Private Sub RescanSelectedComponents(MLProject As clsProject)
        Dim Proceed As DialogResult = DialogResult.Cancel

        Using frmSelectComponents As New frmSelectComponents
            Proceed = frmSelectComponents.SelectComponents(MLProject)
        End Using

        If Proceed = DialogResult.OK Then
            CompareToResXMode = False
            EnableUserInterface(False, True)

            Dim SavedTabIndex As Integer = Me.Tabber.SelectedIndex
            ShowProgressBar()

            MLProject.CreateNamespaceResourceMap()

            If MLProject.WebProject Then
                SetTabIndex(enumTabNumbers.tnControls)

                ' The maximum is the number of selected components with a designer, and the loop
                ' below adds one step per component, ignored ones included.
                InitProgressBar(MLProject.FormsAndControls.WithDesignerSelectedCount,
                                String.Format(ml_string(1637, "Scanning HTML: {0}"), MLProject.ProjectName))

                If AddInSettings.CacheAdditionalInformation Then
                    StoreHtmlExpandStatusAndOriginalText(MLProject)
                End If

                ' The Finally restores BulkUpdate and renumbering and saves the project properties
                ' even if a page scan throws.
                Try
                    MLProject.TranslationStore.BulkUpdate = True
                    Me.tgvControls.SuspendRenumbering()

                    ' web.config is scanned once, before the individual pages.
                    HtmlParser.ScanWebConfig(MLProject)

                    Dim foc As clsFormOrControl
                    For Each foc In MLProject.FormsAndControls.WithDesignerSelected
                        If MLProject.ProjectInfo.IsIgnoredModule(foc.InternalName) Then
                            IgnoreControlsSingleComponent(foc)
                        Else
                            ScanSingleHtmlFile(foc)
                        End If

                        IncrementProgressBar()
                    Next

                    ' After all pages are scanned, the root is collapsed and sorted by name, then
                    ' the saved expand status is reapplied.
                    MLProject.RootNodeControls.Collapse()
                    MLProject.RootNodeControls.Nodes.Sort(AddressOf clsLanguageGridRow.CompareNames)

                    RestoreHtmlExpandStatus(MLProject)

                Finally
                    MLProject.TranslationStore.BulkUpdate = False
                    Me.tgvControls.ResumeRenumbering()
                    MLProject.ProjectInfo.SaveProperties()
                End Try

            Else
                ActionPreScanProperties(MLProject)

                ' In both branches, ignored modules are marked ignored and WPF components take the
                ' XAML scan; only the remaining components differ between InitializeComponent
                ' parsing and opening the designer.
                If MLProject.ScanInitializeComponents Then
                    InitProgressBar(MLProject.FormsAndControls.WithDesignerSelectedCount, ml_string(503, "Scanning InitializeComponent()"))
                    Dim foc As clsFormOrControl
                    For Each foc In MLProject.FormsAndControls.WithDesignerSelected
                        If MLProject.ProjectInfo.IsIgnoredModule(foc.InternalName) Then
                            IgnoreControlsSingleComponent(foc)
                        ElseIf IsWPF(foc.UiType) Then
                            ScanSingleXamlFile(foc)
                        Else
                            ScanInitializeComponentsSingleComponent(foc)
                        End If
                    Next
                Else
                    ' This branch sets up its progress bar through
                    ' ActionPreScanControlsProgressBar, while the InitializeComponent branch calls
                    ' InitProgressBar directly.
                    ActionPreScanControlsProgressBar(MLProject, String.Format(ml_string(245, "Scanning Controls: {0}"), MLProject.ProjectName), False)
                    Dim foc As clsFormOrControl
                    For Each foc In MLProject.FormsAndControls.WithDesignerSelected
                        If MLProject.ProjectInfo.IsIgnoredModule(foc.InternalName) Then
                            IgnoreControlsSingleComponent(foc)
                        ElseIf IsWPF(foc.UiType) Then
                            ScanSingleXamlFile(foc)
                        Else
                            Log("Open the designer window for " + foc.InternalName)
                            Using dwi As clsDesignerWindowInfo = GetDesignerWindowInfo(foc.MainPit, False)
                                If dwi.HasDesigner Then
                                    If RootIsFormControlWebPage(dwi.IDH) Then
                                        ScanControlsSingleComponent(foc, dwi.IDH, dwi.Doc, False)
                                    End If
                                    dwi.SaveOnClose = False
                                End If
                            End Using
                        End If
                    Next
                End If

                ActionPostScanControls(MLProject)
            End If

            ' The source scan of the selected components follows the controls scan in both
            ' branches, web or not.
            ScanSourceCodeSelectedComponents(MLProject)
            CheckForModifiedTexts(MLProject)
            GetSuppportModeInClass(MLProject)
            StoreDirtyResources(MLProject, True)

            MLProject.CheckForInconsistentCase()

            ShowProjectsList()
            SetTabIndex(SavedTabIndex)
            EnableUserInterface(True, True)
        End If
    End Sub

#End Region

#Region "Get information from the database"

    ''' <summary>
    ''' Rebuilds the source grid from the cached source scan results instead of parsing code. The
    ''' progress bar is sized by the number of cached rows, not by the number of files.
    ''' </summary>
    Private Sub FromDbSourceCode(MLProject As clsProject)
        Log("FromDbSourceCode")
        Me.SetTabIndex(enumTabNumbers.tnSource)

        Dim sf As clsFile
        Dim Cache As SourceScanResultsCache.SourceScanResultsDataTable = MLProject.GetSourceScanResults()
        InitProgressBar(Cache.Count, ml_string(399, "Loading results of previous source code scan"))

        Try
            Me.tgvSource.SuspendRenumbering()
            ' The rows are removed from the StringID index before Clear, since after Clear they
            ' can no longer be reached through the root.
            MLProject.RemoveNodesFromStringIDIndex(MLProject.RootNodeSource.Nodes)
            MLProject.RootNodeSource.Nodes.Clear()

            ' Only files flagged as code files get rows; each reads its entries from the same
            ' cache table.
            For Each sf In MLProject.FormsAndControls.Files
                If sf.CodeFile Then
                    FromDbSourceCodeSingleComponent(sf, Cache)
                End If
            Next

            ' The source tree is collapsed, sorted by name and fully expanded, the same finish as
            ' in ScanSourceCodeSelectedComponents.
            MLProject.RootNodeSource.Collapse()
            MLProject.RootNodeSource.Nodes.Sort(AddressOf clsLanguageGridRow.CompareNames)

            Me.tgvSource.ExpandAll(MLProject.RootNodeSource)

        Finally
            Me.tgvSource.ResumeRenumbering()
        End Try

    End Sub

#End Region

#Region "ScanSource code"

    ''' <summary>
    ''' Builds the list of files behind the selected components and rescans the code files among
    ''' them.
    ''' </summary>
    Private Sub ScanSourceCodeSelectedComponents(MLProject As clsProject)
        Me.SetTabIndex(enumTabNumbers.tnSource)

        Dim sfNeeded As New List(Of clsFile)

        For Each foc As clsFormOrControl In MLProject.FormsAndControls.Selected
            ' Web forms contribute only their secondary file; a web form without one adds nothing.
            If foc.IsAsp Then
                'For web forms, use only the asp file with the HTML code.
                'The code behind file (main file) is scanned, too, but
                'only if it does not contain its own property values.
                If Not foc.SecondaryFile Is Nothing Then
                    sfNeeded.Add(foc.SecondaryFile)
                End If
            Else
                sfNeeded.Add(foc.MainFile)
                ' The IsNot check keeps a component whose main and secondary file are the same
                ' object from being scanned twice.
                If Not foc.SecondaryFile Is Nothing AndAlso foc.MainFile IsNot foc.SecondaryFile Then
                    sfNeeded.Add(foc.SecondaryFile)
                End If
            End If
        Next

        ' The function list of the source files is refreshed before any file is scanned.
        MLProject.GetFunctionsInSourceFiles()

        ' Each file gets 10 progress units: 10 is passed to the single-file scan, and after each
        ' file the bar is set to 10 times the files done. With 3 files the maximum is 30 and the
        ' bar reads 20 after the second file. Non-code files advance the bar as well.
        InitProgressBar(10 * sfNeeded.Count, String.Format(ml_string(238, "Scanning Source Code: {0}"), MLProject.ProjectName))

        Dim NumberOfFilesDone As Integer

        Try
            MLProject.TranslationStore.BulkUpdate = True

            Me.tgvSource.SuspendRenumbering()
            NumberOfFilesDone = 0

            For Each sf As clsFile In sfNeeded
                If sf.CodeFile Then
                    ScanSourceCodeSingleComponent(sf, 10)
                End If

                NumberOfFilesDone += 1
                SetProgressBar(10 * NumberOfFilesDone)
            Next

            ' The scan results are saved after every file is done and before the tree is
            ' re-sorted.
            MLProject.SaveSourceScanResults()

            MLProject.RootNodeSource.Collapse()
            MLProject.RootNodeSource.Nodes.Sort(AddressOf clsLanguageGridRow.CompareNames)
            Me.tgvSource.ExpandAll(MLProject.RootNodeSource)

        Finally
            MLProject.TranslationStore.BulkUpdate = False
            Me.tgvSource.ResumeRenumbering()
        End Try
    End Sub

#End Region

End Class
