' Handles the tool window's toolbar: adding a language to all active projects, the runtime-support
' drop-down, resource export and import, spreadsheet and OpenDocument exchange, project
' properties, and the tree display commands. The drop-down opening handlers set the shared
' MenuCommandProject field. The item click handlers then use that field without checking it for
' Nothing, so they depend on their drop-down having opened first. Every handler wraps its work in
' Try/Catch and passes failures to ShowErrorAndCleanUp. Commands that change project data mostly
' finish with StoreDirtyResources(project, True), which persists what they marked dirty.
Option Infer Off

Imports System.IO
Imports System.Linq
Imports System.Globalization
Imports System.Windows.Forms
Imports TreeGridViewVirtual
Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

#Region "Toolstrip Methods"
    ''' <summary>
    ''' Adds the language picked in frmAddLanguage to each active project that lacks it. The dialog
    ''' returns the language and three option flags through its arguments. The scan flag starts from
    ''' AddInSettings.GlobalDBAlwaysScan, so that setting is the dialog's default. If the dialog
    ''' returns anything other than OK, nothing changes.
    ''' </summary>
    Private Sub tsbAddLanguage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbAddLanguage.Click
        Try
            Dim lReturn As DialogResult = DialogResult.Cancel
            Dim lAddLanguageAndTranslateAllExistingTexts As Boolean = AddInSettings.GlobalDBAlwaysScan
            Dim lMicrosoftTranslateAll As Boolean = False
            Dim lGoogleTranslateAll As Boolean = False
            Dim lNewLanguage As MyCultureInfo = Nothing
            Using lAddLanguage As New frmAddLanguage
                lReturn = lAddLanguage.AddLanguage(lNewLanguage, lAddLanguageAndTranslateAllExistingTexts, lMicrosoftTranslateAll, lGoogleTranslateAll)
            End Using
            If lReturn = DialogResult.OK Then
                ' Grid columns for the new language are set up once, before the per-project loop,
                ' because they belong to the window and not to a project.
                InitLanguageColumns(lNewLanguage)
                For Each pProject As clsProject In ActiveProjects
                    ' Matching on the culture's IETF name (e.g. "de-DE") skips projects that
                    ' already have the language, so repeating the command adds no duplicates.
                    If Not pProject.Languages.ExistsByIetfTag(lNewLanguage.CultureInfo.Name) Then
                        Try
                            ' Both stores stay in bulk-update mode for the whole add-and-translate
                            ' sequence. The Finally block clears both flags even when a
                            ' translation pass throws.
                            pProject.TranslationStore.BulkUpdate = True
                            pProject.ProjectInfo.BulkUpdate = True
                            pProject.Languages.AddToPdb(lNewLanguage, pProject.TranslationStore)
                            ' Runs after the language is written with AddToPdb and before any
                            ' translation pass, so the passes work on a project that already
                            ' contains it.
                            ReinitAfterAddingLanguage(pProject, False)
                            If lAddLanguageAndTranslateAllExistingTexts Then
                                FindGlobalTranslations(pProject)
                            End If
                            If lMicrosoftTranslateAll Then
                                ' Clears every language's selection and then selects only the new
                                ' one, so the translator call that follows has just that language
                                ' selected. The second pass does the same reset on its own, so it
                                ' does not depend on what the first pass left selected.
                                For Each pLanguage As MyCultureInfo In pProject.Languages
                                    pLanguage.Selected = False
                                Next
                                lNewLanguage.Selected = True
                                MicrosoftTranslator(pProject)
                            End If
                            If lGoogleTranslateAll Then
                                For Each pLanguage As MyCultureInfo In pProject.Languages
                                    pLanguage.Selected = False
                                Next
                                lNewLanguage.Selected = True
                                GoogleTranslator(pProject)
                            End If
                        Finally
                            pProject.TranslationStore.BulkUpdate = False
                            pProject.ProjectInfo.BulkUpdate = False
                        End Try
                        ' Runs after the Finally block, so bulk mode is already off when the dirty
                        ' resources are stored. Projects skipped by the existence check are not
                        ' stored.
                        StoreDirtyResources(pProject, True)
                    End If
                Next
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

#Region "Runtime Language Support Menu"

    ''' <summary>
    ''' Runs each time the drop-down opens and rebuilds the items' enabled state, text and images
    ''' from the current state. It also sets MenuCommandProject, which every current-project item's
    ''' click handler below reads.
    ''' </summary>
    Private Sub tsbRuntimeSupportMenu_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbRuntimeSupportMenu.DropDownOpening
        Try
            ' The all-projects items are enabled only with two or more active projects; with a
            ' single project, the current-project item does the same work.
            tsmiStoreResourcesAllProjects.Enabled = ActiveProjects.Count > 1

            ' The scan runs only with several projects and stops at the first unmanaged one. With
            ' a single unmanaged project, the all-projects regenerate item therefore stays
            ' disabled.
            Dim lSomeUnmanaged As Boolean = False
            If ActiveProjects.Count > 1 Then
                For Each lProject As clsProject In ActiveProjects
                    If Not lProject.ManagedCode Then
                        lSomeUnmanaged = True
                        Exit For
                    End If
                Next
            End If
            tsmiRegenUnmanagedResAllProjects.Enabled = lSomeUnmanaged

            ' When no current project resolves, the current-project items are disabled or hidden
            ' and the method returns early. Those items keep whatever text and images the previous
            ' opening gave them.
            MenuCommandProject = PseudoCurrentProject()
            tsmiStoreResourcesCurrentProject.Enabled = MenuCommandProject IsNot Nothing
            tsmiAddLanguageSelectionFormOrControl.Enabled = MenuCommandProject IsNot Nothing
            If MenuCommandProject Is Nothing Then
                tsmiStoreResourcesCurrentProject.ShortcutKeyDisplayString = String.Empty
                tsmiRegenreateUnmanagedRes.Visible = False
                tsmiSupportForRuntimeLanguageSwitching.Enabled = False
                tsmiImportResources.Enabled = False
                Exit Sub
            End If
            ' The project name goes in the shortcut-key column as a label, e.g. "(MyApp)", not as
            ' a real shortcut.
            Dim lStoreResources_StorePdb As String = String.Format("({0})", MenuCommandProject.ProjectName)
            tsmiStoreResourcesCurrentProject.ShortcutKeyDisplayString = lStoreResources_StorePdb
            tsmiRegenreateUnmanagedRes.Visible = Not MenuCommandProject.ManagedCode

            ' The first matching case wins: web, then unmanaged, then alternative support, then
            ' the default regenerate label. A web project therefore always gets the web label,
            ' whatever its ManagedCode value.
            If MenuCommandProject.WebProject Then
                tsmiStoreResourcesCurrentProject.Text = MLString.ml_string(1532, "Store resources for Web projects")
                tsmiStoreResourcesCurrentProject.Image = ProjectResources.webconfig
            ElseIf Not MenuCommandProject.ManagedCode Then
                tsmiStoreResourcesCurrentProject.Text = MLString.ml_string(1533, "Store resources for unmanaged projects")
                tsmiStoreResourcesCurrentProject.Image = ProjectResources.RcFileExport
            ElseIf MenuCommandProject.AlternativeSupport Then
                tsmiStoreResourcesCurrentProject.Text = MLString.ml_string(1534, "Alternative Runtime Support (using ml_UpdateControls())")
                tsmiStoreResourcesCurrentProject.Image = ProjectResources.ResourceResx
            Else
                tsmiStoreResourcesCurrentProject.Text = MLString.ml_string(1535, "Regenerate resources")
                tsmiStoreResourcesCurrentProject.Image = ProjectResources.ResourceResx
            End If

            ' Runtime switching is enabled for web projects and ordinary managed projects.
            ' Unmanaged projects and Windows Store apps see it disabled under the same text.
            If MenuCommandProject.WebProject Then
                tsmiSupportForRuntimeLanguageSwitching.Text = MLString.ml_string(814, "Language Switching Support for Web projects")
                tsmiSupportForRuntimeLanguageSwitching.Enabled = True
            ElseIf Not MenuCommandProject.ManagedCode Then
                tsmiSupportForRuntimeLanguageSwitching.Text = MLString.ml_string(453, "Support for Runtime Language Switching")
                tsmiSupportForRuntimeLanguageSwitching.Enabled = False
            ElseIf MenuCommandProject.WindowsStoreApp Then
                tsmiSupportForRuntimeLanguageSwitching.Text = MLString.ml_string(453, "Support for Runtime Language Switching")
                tsmiSupportForRuntimeLanguageSwitching.Enabled = False
            Else
                tsmiSupportForRuntimeLanguageSwitching.Text = MLString.ml_string(453, "Support for Runtime Language Switching")
                tsmiSupportForRuntimeLanguageSwitching.Enabled = True
            End If

            ' Web projects are offered a selection control and all other projects a selection
            ' form. The unmanaged and managed branches set the same text and image.
            If MenuCommandProject.WebProject Then
                tsmiAddLanguageSelectionFormOrControl.Text = MLString.ml_string(815, "Add language selection control to your project")
                tsmiAddLanguageSelectionFormOrControl.Image = ProjectResources.AddCombo
            ElseIf Not MenuCommandProject.ManagedCode Then
                tsmiAddLanguageSelectionFormOrControl.Text = MLString.ml_string(816, "Add language selection form to your project")
                tsmiAddLanguageSelectionFormOrControl.Image = ProjectResources.AddDialog
            Else
                tsmiAddLanguageSelectionFormOrControl.Text = MLString.ml_string(816, "Add language selection form to your project")
                tsmiAddLanguageSelectionFormOrControl.Image = ProjectResources.AddDialog
            End If

            ' Import is disabled for web projects. Unmanaged projects import dialog and menu texts
            ' from the .rc file, and managed projects use the generic import.
            If MenuCommandProject.WebProject Then
                tsmiImportResources.Text = MLString.ml_string(276, "Import resources")
                tsmiImportResources.Image = ProjectResources.Database
                tsmiImportResources.Enabled = False
            ElseIf Not MenuCommandProject.ManagedCode Then
                tsmiImportResources.Text = MLString.ml_string(1111, "Import dialog and menu texts from .rc file")
                tsmiImportResources.Image = ProjectResources.RcFileImport
                tsmiImportResources.Enabled = True
            Else
                tsmiImportResources.Text = MLString.ml_string(276, "Import resources")
                tsmiImportResources.Image = ProjectResources.Database
                tsmiImportResources.Enabled = True
            End If

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Sends each active project to the export that fits its kind, checked in this order: web,
    ''' Windows Store, unmanaged, alternative support, default. This is the same order the
    ''' current-project handler uses, so both commands treat a given project the same way.
    ''' </summary>
    Private Sub tsmiStoreResourcesAllProjects_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiStoreResourcesAllProjects.Click
        Try
            For Each lProject As clsProject In ActiveProjects
                If lProject.WebProject Then
                    ExportResourcesForWebProject(lProject)
                ElseIf lProject.WindowsStoreApp Then
                    ExportResourcesForWindowsStoreProject(lProject)
                ElseIf Not lProject.ManagedCode Then
                    ExportResourcesForUnmanagedProjects(lProject)
                ElseIf lProject.AlternativeSupport Then
                    ContextMenuAlternativeSupport(lProject)
                Else
                    ContextMenuExportResources(lProject)
                End If
            Next
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Relies on MenuCommandProject from the drop-down opening. The item is disabled when that
    ''' field is Nothing, so the click cannot normally reach here without a project.
    ''' </summary>
    Private Sub tsmiStoreResourcesCurrentProject_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles tsmiStoreResourcesCurrentProject.Click

        Try
            If MenuCommandProject.WebProject Then
                ExportResourcesForWebProject(MenuCommandProject)
            ElseIf MenuCommandProject.WindowsStoreApp Then
                ExportResourcesForWindowsStoreProject(MenuCommandProject)
            ElseIf Not MenuCommandProject.ManagedCode Then
                ExportResourcesForUnmanagedProjects(MenuCommandProject)
            ElseIf MenuCommandProject.AlternativeSupport Then
                ContextMenuAlternativeSupport(MenuCommandProject)
            Else
                ContextMenuExportResources(MenuCommandProject)
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Regenerates the .rc strings of every unmanaged project and marks each one clean right after
    ''' its export. Managed projects are left untouched.
    ''' </summary>
    Private Sub tsmiRegenUnmanagedResAllProjects_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiRegenUnmanagedResAllProjects.Click
        Try
            For Each lProject As clsProject In ActiveProjects
                If Not lProject.ManagedCode Then
                    lProject.RcUtil.ExportRcStrings(True)
                    lProject.Dirty = False
                End If
            Next
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' The same regeneration for the current project only. The item is visible only when
    ''' MenuCommandProject is unmanaged.
    ''' </summary>
    Private Sub tsmiRegenreateUnmanagedRes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiRegenreateUnmanagedRes.Click
        Try
            MenuCommandProject.RcUtil.ExportRcStrings(True)
            MenuCommandProject.Dirty = False
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub


    ''' <summary>
    ''' Only reachable for web projects or ordinary managed projects, because the opening handler
    ''' disables the item for all other kinds.
    ''' </summary>
    Private Sub tsmiSupportForRuntimeLanguageSwitching_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles tsmiSupportForRuntimeLanguageSwitching.Click

        Try
            ContextMenuRuntimeSupport(MenuCommandProject)
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub


    ''' <summary>
    ''' Web projects receive a language-selection combo and all other projects a dialog. In both
    ''' cases the dirty resources are stored afterwards, so the added item is persisted at once.
    ''' </summary>
    Private Sub tsmiAddLanguageSelectionFormOrControl_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles tsmiAddLanguageSelectionFormOrControl.Click
        Try
            If MenuCommandProject.WebProject Then
                AddSelectLanguageCombo(MenuCommandProject)
            Else
                AddSelectLanguageDialog(MenuCommandProject)
            End If
            StoreDirtyResources(MenuCommandProject, True)
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub


    ''' <summary>
    ''' Commits or abandons any open grid cell edit before importing, so the import does not change
    ''' data under an active editor. It then picks the import that matches the project kind.
    ''' </summary>
    Private Sub tsmiImportResources_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles tsmiImportResources.Click

        Try
            If LangEdit IsNot Nothing Then
                ' The editing control only exposes its grid as a DataGridView, so it is converted
                ' to the TreeGridView type through Object. Setting the current cell to column 0 of
                ' the edited row makes the grid leave the cell being edited.
                Dim lTgv As TreeGridView = CType(CObj(LangEdit.EditingControlDataGridView), TreeGridView)
                mEditCancelled = True                                ' necessary to avoid error in Listview_LostFocus.
                lTgv.CurrentCell = lTgv.Rows(LangEdit.EditingControlRowIndex).Cells(0)
            End If
            ' Web projects take no import action here; the menu item is disabled for them when the
            ' drop-down opens.
            If MenuCommandProject.WebProject Then
            Else
                If Not MenuCommandProject.ManagedCode Then
                    ImportResourcesForUnmanagedProjects(MenuCommandProject)
                Else
                    ContextMenuImportResources(MenuCommandProject)
                End If
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the current project into MenuCommandProject before any spreadsheet item is clicked.
    ''' The project item it returns is not used.
    ''' </summary>
    Private Sub tsbExcelMenu_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbExcelMenu.DropDownOpening
        Try
            Dim lProjectItem As EnvDTE.ProjectItem = Nothing
            GetCurrentProjectItemAndProject(lProjectItem, MenuCommandProject)
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Exports the current project through frmExcelCommonExport, passing the license state to the
    ''' dialog.
    ''' </summary>
    Private Sub tsmiExcelExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiExcelExport.Click
        Try
            Using lExport As New frmExcelCommonExport
                lExport.ShowExcelExport(MenuCommandProject, IsLicensed)
            End Using
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' The flag is declared outside the Try block and filled by the import dialog, which reports
    ''' whether the import added a language.
    ''' </summary>
    Private Sub tsmiExceIImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiExceIImport.Click
        Dim lNewLanguageAdded As Boolean
        Try
            Using lExcelImport As New frmExcelCommonImport
                Dim lReturn As DialogResult = lExcelImport.ShowExcelImport(MenuCommandProject, IsLicensed, lNewLanguageAdded)
                ' After a successful import, the steps run in this order. Re-initialise first if a
                ' language was added, then leave compare-to-ResX mode, then store the changed
                ' resources, then run the case-consistency check, and finally repaint all three
                ' grids.
                If lReturn = System.Windows.Forms.DialogResult.OK Then
                    If lNewLanguageAdded Then
                        ReinitAfterAddingLanguage(MenuCommandProject, True)
                    End If
                    ClearCompareToResXMode()
                    StoreDirtyResources(MenuCommandProject, True)
                    MenuCommandProject.CheckForInconsistentCase()
                    Me.tgvControls.Invalidate()
                    Me.tgvSource.Invalidate()
                    Me.tgvResources.Invalidate()
                End If
            End Using
        Catch ex As System.Runtime.InteropServices.COMException
            ' This particular COM error code gets an explanation that the file was opened during
            ' the import. Any other COM error goes to the generic handler.
            If ex.ErrorCode = -2147417848 Then
                clsMessage.ShowMessage(MLString.ml_string(3654, "RPC_E_DISCONNECTED from Excel. This may occur if you open the same file in Excel during the import operation"), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            Else
                ShowErrorAndCleanUp(ex, "Unhandled error", True)
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' The list of resource IDs in use is computed from the current project before the export
    ''' dialog runs and is passed to it.
    ''' </summary>
    Private Sub tsmiOpenDocumentExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiOpenDocumentExport.Click
        Try
            Using lExport As New frmOpenDocumentExport
                Dim lListOfUsedIDs As List(Of Integer) = ListOfUsedIDs(MenuCommandProject)
                lExport.ShowOpenDocumentExport(MenuCommandProject, IsLicensed, oOutputPane, lListOfUsedIDs)
            End Using
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same post-import sequence as the spreadsheet import, but the dialog is disposed
    ''' before the post-processing runs. There is no separate COM error handling here.
    ''' </summary>
    Private Sub tsmiOpenDocumentImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiOpenDocumentImport.Click
        Dim lNewLanguageAdded As Boolean
        Try
            Dim lReturn As DialogResult
            Using lImport As New frmOpenDocumentImport
                lReturn = lImport.ShowOpenDocumentImport(MenuCommandProject, IsLicensed, oOutputPane, lNewLanguageAdded)
            End Using
            If lReturn = System.Windows.Forms.DialogResult.OK Then
                If lNewLanguageAdded Then
                    ReinitAfterAddingLanguage(MenuCommandProject, True)
                End If
                ClearCompareToResXMode()
                StoreDirtyResources(MenuCommandProject, True)
                MenuCommandProject.CheckForInconsistentCase()
                Me.tgvControls.Invalidate()
                Me.tgvSource.Invalidate()
                Me.tgvResources.Invalidate()
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the project properties dialog and then reacts to what changed. The settings are
    ''' captured before the dialog, and each value that differs after OK starts its own conversion.
    ''' Without a current project the method returns at once.
    ''' </summary>
    Private Sub tsbProjectProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbProjectProperties.Click
        Try
            Dim lProject As clsProject = PseudoCurrentProject()
            If lProject Is Nothing Then
                Exit Sub
            End If

            Dim lMlStringModuleAdded As Boolean = False
            Dim lCurrentAlternativeSupportValue As Boolean = lProject.AlternativeSupport
            Dim lCurrentResxForOriginalLangValue As Boolean = lProject.ResxForOriginalLang
            Dim lCurrentMfcPerLanguageRcFile As Boolean = lProject.MfcPerLanguageRcFile
            Dim lCurrentGenerateMultilangResx As Boolean = lProject.GenerateMultilangResx
            Dim lCurrentMfcSatForOriginalLang As Boolean = lProject.MfcSatForOriginalLang
            Dim lCurrentSourceCodeSupportMode As enumSourceCodeSupport = lProject.SourceCodeSupport
            Dim lCurrentSupportSourceCode As Boolean = lProject.SupportSourceCode

            ' Cleared before the dialog so that a True value afterwards can only come from this
            ' dialog session, where it forces the conversion step below.
            lProject.CheckNamedResources = False
            Dim lReturn As DialogResult
            Using lProjectProperties As New frmProjectProperties
                lReturn = lProjectProperties.ShowProperties(lProject)
            End Using
            If lReturn = System.Windows.Forms.DialogResult.OK Then
                ' Turning multilanguage ResX on marks the project and each language dirty, so the
                ' final StoreDirtyResources writes all of them. Turning it off deletes the
                ' generated files.
                If lProject.GenerateMultilangResx <> lCurrentGenerateMultilangResx Then
                    If lProject.GenerateMultilangResx Then
                        lProject.Dirty = True
                        For Each lLanguage As MyCultureInfo In lProject.Languages
                            lLanguage.Dirty = True
                        Next
                        lProject.AddMlStringModule(lMlStringModuleAdded)
                    Else
                        DeleteMultiLangeResX(lProject)
                    End If
                End If
                ' Applies only to Windows Forms projects. The active document window is
                ' re-activated afterwards; any failure there is ignored because only focus is
                ' affected.
                If lProject.AlternativeSupport <> lCurrentAlternativeSupportValue AndAlso lProject.WindowsForms Then
                    If lProject.AlternativeSupport Then
                        AddAlternativeSupport(lProject)
                    Else
                        ContextMenuExportResources(lProject)
                    End If
                    Try
                        If oDte IsNot Nothing AndAlso oDte.ActiveDocument IsNot Nothing AndAlso oDte.ActiveDocument.ActiveWindow IsNot Nothing Then
                            oDte.ActiveDocument.ActiveWindow.Activate()
                        End If
                    Catch ex As Exception
                        ' ignore result
                    End Try
                End If
                ' Turning off the original-language ResX deletes it. Turning it on marks the
                ' original language dirty, and marks each designer form dirty for that tag, so the
                ' final store generates the files.
                If lCurrentResxForOriginalLangValue AndAlso Not lProject.ResxForOriginalLang Then
                    DeleteResX(lProject, lProject.OriginalIetfTag)
                ElseIf Not lCurrentResxForOriginalLangValue AndAlso lProject.ResxForOriginalLang Then
                    lProject.OriginalLanguage.Dirty = True
                    For Each lForm As clsFormOrControl In lProject.FormsAndControls.WithDesigner
                        lForm.SetDirtyLanguage(lProject.OriginalIetfTag)
                    Next
                End If
                ' For unmanaged projects, switching source-code support on adds the string module,
                ' and switching it off removes it.
                If Not lProject.ManagedCode Then
                    If lProject.SupportSourceCode AndAlso Not lCurrentSupportSourceCode Then
                        lProject.AddMlStringModule(lMlStringModuleAdded)
                    ElseIf Not lProject.SupportSourceCode AndAlso lCurrentSupportSourceCode Then
                        lProject.RemoveMlStringModule(True)
                    End If
                End If
                If Not lProject.ManagedCode Then
                    ' A changed satellite setting for the original language re-exports the
                    ' unmanaged resources. A changed per-language .rc setting converts between
                    ' single and multiple .rc files.
                    If lCurrentMfcSatForOriginalLang <> lProject.MfcSatForOriginalLang Then
                        ExportResourcesForUnmanagedProjects(lProject)
                    End If
                    If lCurrentMfcPerLanguageRcFile AndAlso Not lProject.MfcPerLanguageRcFile Then
                        lProject.RcUtil.ConvertToSingleRcFiles()
                    ElseIf Not lCurrentMfcPerLanguageRcFile AndAlso lProject.MfcPerLanguageRcFile Then
                        lProject.RcUtil.ConvertToMultipleRcFiles()
                    End If
                End If
                ' Entered when a check was requested or the source-code mode changed. A request
                ' answers Yes without asking. Otherwise the user is asked only if nodes of the
                ' other kind exist. Example: when switching to NamedResources with ml_string nodes
                ' present, the user is asked, and Yes runs ConvertToNamedResources.
                If lProject.CheckNamedResources OrElse lProject.SourceCodeSupport <> lCurrentSourceCodeSupportMode Then
                    Dim lAnswer As DialogResult = DialogResult.No
                    If lProject.CheckNamedResources Then
                        lAnswer = DialogResult.Yes
                    ElseIf lProject.SourceCodeSupport = enumSourceCodeSupport.NamedResources Then
                        If AnyMlStringNodes(lProject) OrElse AnyPotentialNamedResourceNodes_WPF(lProject) Then
                            lAnswer = clsMessage.ShowMessage(MLString.ml_string(3655, "Do you want to replace ml_string() functions with named resources?"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                        End If
                    ElseIf lProject.SourceCodeSupport = enumSourceCodeSupport.MlString Then
                        If AnyNamedResourceNodes(lProject) OrElse AnyNamedResourceNodes_WPF(lProject) Then
                            lAnswer = clsMessage.ShowMessage(MLString.ml_string(3656, "Do you want to replace named resources with calls to the ml_string() function?"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                        End If
                    End If
                    If lAnswer = System.Windows.Forms.DialogResult.Yes Then
                        ' Each conversion re-checks its own node test, so a Yes converts only the
                        ' kinds actually present. The WPF conversions also require a WPF project.
                        If lProject.SourceCodeSupport = enumSourceCodeSupport.NamedResources Then
                            If AnyMlStringNodes(lProject) Then
                                ConvertToNamedResources(lProject)
                            End If
                            If lProject.WPFProject AndAlso AnyPotentialNamedResourceNodes_WPF(lProject) Then
                                ConvertToNamedResources_WPF(lProject)
                            End If
                        ElseIf lProject.SourceCodeSupport = enumSourceCodeSupport.MlString Then
                            If AnyNamedResourceNodes(lProject) Then
                                ConvertToMlString(lProject)
                            End If
                            If lProject.WPFProject AndAlso AnyNamedResourceNodes_WPF(lProject) Then
                                ConvertToNumberedResources_WPF(lProject)
                            End If
                        End If
                    End If
                End If
            End If
            ' Runs whenever a current project exists, even if the dialog was cancelled. Only
            ' resources marked dirty above, or earlier, are affected.
            StoreDirtyResources(lProject, True)
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try

    End Sub
#End Region

#Region "Tree Menu"

    ''' <summary>
    ''' The escape-sequence toggle is hidden for C# projects. For other projects, or with no current
    ''' project, it is shown and its check mark mirrors the saved display setting.
    ''' </summary>
    Private Sub tsbPlusMinusMenu_DropDownOpening(sender As Object, e As EventArgs) Handles tsbPlusMinusMenu.DropDownOpening
        Try
            If Tabber.SelectedIndex = enumTabNumbers.tnControls Then
                tsmiExpandOneLevel.Enabled = True
            Else
                tsmiExpandOneLevel.Enabled = True
            End If

            Dim lProject As clsProject = PseudoCurrentProject()
            If lProject IsNot Nothing AndAlso lProject.ProgrammingLanguage = enumProgrammingLanguage.clCSharp Then
                tsmiShowEscapeSequences.Visible = False
            Else
                tsmiShowEscapeSequences.Visible = True
                If AddInSettings.ShowEscapeSequences = clsAddInSettings.DisplayEscapeSequences.EscapeSequences Then
                    tsmiShowEscapeSequences.Checked = True
                Else
                    tsmiShowEscapeSequences.Checked = False
                End If
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Acts on the grid of the selected tab; any other tab index does nothing.
    ''' </summary>
    Private Sub tsmiExpandAllItems_Click(sender As Object, e As EventArgs) Handles tsmiExpandAllItems.Click
        Try
            Select Case Tabber.SelectedIndex
                Case enumTabNumbers.tnControls
                    tgvControls.ExpandAll
                Case enumTabNumbers.tnSource
                    tgvSource.ExpandAll
                Case enumTabNumbers.tnResources
                    tgvResources.ExpandAll
            End Select
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Collapses every node of the grid on the selected tab; any other tab index does nothing.
    ''' </summary>
    Private Sub tsmiCollapseAllItems_Click(sender As Object, e As EventArgs) Handles tsmiCollapseAllItems.Click
        Try
            Select Case Tabber.SelectedIndex
                Case enumTabNumbers.tnControls
                    tgvControls.CollapseAll
                Case enumTabNumbers.tnSource
                    tgvSource.CollapseAll
                Case enumTabNumbers.tnResources
                    tgvResources.CollapseAll
            End Select
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Expands one more level of the selected tab's grid.
    ''' </summary>
    Private Sub tsmiExpandOneLevel_Click(sender As Object, e As EventArgs) Handles tsmiExpandOneLevel.Click
        Try
            Select Case Tabber.SelectedIndex
                Case enumTabNumbers.tnControls
                    tgvControls.ExpandLevels(1)
                Case enumTabNumbers.tnSource
                    tgvSource.ExpandLevels(1)
                Case enumTabNumbers.tnResources
                    tgvResources.ExpandLevels(1)
            End Select
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub
#End Region

#Region "Goto Line tsmi"

    ''' <summary>
    ''' Flips between the two display modes and refreshes all three grids, not just the visible one,
    ''' so every tab shows the new mode at once.
    ''' </summary>
    Private Sub tsmiShowEscapeSequences_Click(sender As Object, e As EventArgs) Handles tsmiShowEscapeSequences.Click
        Try
            If AddInSettings.ShowEscapeSequences = clsAddInSettings.DisplayEscapeSequences.EscapeSequences Then
                AddInSettings.ShowEscapeSequences = clsAddInSettings.DisplayEscapeSequences.FormattedText
            Else
                AddInSettings.ShowEscapeSequences = clsAddInSettings.DisplayEscapeSequences.EscapeSequences
            End If
            tgvControls.Refresh
            tgvSource.Refresh
            tgvResources.Refresh
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub
#End Region

#End Region


    ''' <summary>
    ''' Passes the click to GotoLine; any exception goes to the shared error handler.
    ''' </summary>
    Private Sub tsbGotoLine_Click(sender As Object, e As EventArgs) Handles tsbGotoLine.Click
        Try
            GotoLine()
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

#Region "Hide Hidden Properties"

    ''' <summary>
    ''' The sunset image marks the initial state: the first click hides hidden properties and
    ''' switches to the sun image. Later clicks take the setting from the button's Checked state:
    ''' checked hides and shows the sun, unchecked shows hidden properties and the moon.
    ''' SetHiddenStateOfNodes then applies the setting to the trees.
    ''' </summary>
    Private Sub tsbHideHidden_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbHideHidden.Click
        Try
            If tsbHideHidden.Image Is ProjectResources.sunset Then
                AddInSettings.ShowHiddenProperties = False    ' questionable, but then sun_16_16 et al. are available at first execution of SetHiddenStateOfNonde() as well as in subsequent calls.
                tsbHideHidden.Checked = True
                tsbHideHidden.Image = ProjectResources.sun_16_16
            Else
                AddInSettings.ShowHiddenProperties = Not tsbHideHidden.Checked
                tsbHideHidden.Image = If(AddInSettings.ShowHiddenProperties, ProjectResources.moon_16_16, ProjectResources.sun_16_16)
            End If
            SetHiddenStateOfNodes()
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub
#End Region
End Class
