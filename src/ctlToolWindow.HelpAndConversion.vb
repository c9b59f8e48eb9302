#If VS2010 Then
Imports EnvDTE100
#End If

Imports EnvDTE80
Imports EnvDTE

Imports MultiLangUtil
Imports System.Diagnostics
Imports Wintellect.PowerCollections
Imports Microsoft.VisualStudio.CommandBars
Imports System.Globalization
Imports System.Threading.Thread
Imports System.Windows.Forms

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl


    Private Sub tsmiLookInGdbCurrentProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiLookInGdbCurrentProject.Click
        Try

            Try
                ' BulkUpdate is switched on for both stores only while the operation runs. The
                ' Finally turns it off again even when the operation throws, so neither store is
                ' left in bulk mode after an error.
                MenuCommandProject.TranslationStore.BulkUpdate = True
                MenuCommandProject.ProjectInfo.BulkUpdate = True
                FindGlobalTranslations(MenuCommandProject)
            Finally
                MenuCommandProject.TranslationStore.BulkUpdate = False
                MenuCommandProject.ProjectInfo.BulkUpdate = False
            End Try

            ' This runs only after bulk mode has ended. It is skipped when FindGlobalTranslations
            ' throws, because control then jumps straight to the outer Catch.
            StoreDirtyResources(MenuCommandProject, True)

        Catch Ex As Exception
            ShowErrorAndCleanUp(Ex, "Unhandled error", True)
        End Try

    End Sub

    'Save all resources to the global DB for the current project
    Private Sub tsmiSaveAllToGdbCurrentProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiSaveAllToGdbCurrentProject.Click
        Try

            SaveAllToGlobalDB(MenuCommandProject)
        Catch Ex As Exception
            ShowErrorAndCleanUp(Ex, "Unhandled error", True)
        End Try

    End Sub

    'Perform machine translation on all languages for strings which are
    'not present in all existing languages of the current project
    Private Sub tsmiMicrosoftTranslatorCurrentProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiMicrosoftTranslatorCurrentProject.Click
        Try

            ' The default of Cancel means nothing is translated unless the dialog returns OK.
            Dim translator = DialogResult.Cancel

            Using f As New frmMicrosoftTranslator
                translator = f.GetOnlineTranslationLanguages(MenuCommandProject.Languages, enumOnlineTranslator.otMicrosoft)
            End Using

            If translator = DialogResult.OK Then

                Try
                    MenuCommandProject.TranslationStore.BulkUpdate = True
                    MenuCommandProject.ProjectInfo.BulkUpdate = True
                    MicrosoftTranslator(MenuCommandProject)
                Finally
                    MenuCommandProject.TranslationStore.BulkUpdate = False
                    MenuCommandProject.ProjectInfo.BulkUpdate = False
                End Try

                StoreDirtyResources(MenuCommandProject, True)

            End If

        Catch Ex As Exception
            ShowErrorAndCleanUp(Ex, "Unhandled error", True)
        End Try

    End Sub

  Private Sub tsmiGoogleTranslatorCurrentProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiGoogleTranslatorCurrentProject.Click
        Try

            Dim translator = DialogResult.Cancel

            ' The same dialog class serves both translators. Only the enum value passed in selects
            ' Google.
            Using f As New frmMicrosoftTranslator
                translator = f.GetOnlineTranslationLanguages(MenuCommandProject.Languages, enumOnlineTranslator.otGoogle)
            End Using

            If translator = DialogResult.OK Then

                Try
                    MenuCommandProject.TranslationStore.BulkUpdate = True
                    MenuCommandProject.ProjectInfo.BulkUpdate = True
                    GoogleTranslator(MenuCommandProject)
                Finally
                    MenuCommandProject.TranslationStore.BulkUpdate = False
                    MenuCommandProject.ProjectInfo.BulkUpdate = False
                End Try

                StoreDirtyResources(MenuCommandProject, True)

            End If


        Catch Ex As Exception
            ShowErrorAndCleanUp(Ex, "Unhandled error", True)
        End Try

    End Sub

    'The default MultiLang behaviour is to start from source code,
    'and require the developer to gradually put together the translations.
    'The alternative approach is to start with an existing localization.
    'This can be achieved by
    '   1) adding the additional languages to the project
    '   2) putting the localized resources (named or numbered resx files) into VS
    '   3) doing an initial source scan to populate the source tree
    'Then, open each of your designers in turn, choose the various languages
    'and do 'Look in ResX' to automatically translate those controls to be in sync
    'with your existing localization
    Private Sub tsmiImportExistingLocalization_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiImportExistingLocalization.Click
        Try

            Dim bLanguagesAdded As Boolean
            Dim dlgResult As System.Windows.Forms.DialogResult

            Using frmLocalization As New frmImportLocalization
                dlgResult = frmLocalization.ShowImportLocalization(MenuCommandProject, bLanguagesAdded)
            End Using

            If dlgResult = System.Windows.Forms.DialogResult.OK Then
                Log("Reinitialising after ImportExistingLocalization()")
                ' Reinitialising is done only when the import added languages. The source scan and
                ' the switch to the Source tab happen after every OK.
                If bLanguagesAdded Then
                    ReinitAfterAddingLanguage(MenuCommandProject, True)
                End If

                SourceScanOnly(MenuCommandProject)
                SetTabIndex(enumTabNumbers.tnSource)
            End If

        Catch Ex As Exception
            ShowErrorAndCleanUp(Ex, "Unhandled error", True)
        End Try

    End Sub


    'Update list of supported cultures and root namespace in module Ml_Language
    Private Sub tsmiUpdateSupportedCultures_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiUpdateSupportedCultures.Click

        Try
            If clsMessage.ShowMessage("This is a test function, which will update the definitions of SupportedCultures and RootNamespace in the MlString module." & vbCrLf & _
                         "These updates are performed automatically when you add or remove a language, so there should be no need to use this function.", MessageBoxButtons.OKCancel, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = System.Windows.Forms.DialogResult.OK Then
                MenuCommandProject.GenerateSupportedCulturesList()
                ' The root namespace is generated only for WPF projects. The supported cultures
                ' list is generated for every project.
                If MenuCommandProject.WPFProject Then MenuCommandProject.GenRootNamespaceInLangExtensionModule()

            End If

        Catch Ex As Exception
            ShowErrorAndCleanUp(Ex, "Unhandled error", True)
        End Try

    End Sub


    'Display the integrated help
    Private Sub tsmiHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiHelp.Click
        Try
            Help.ShowHelp(Me, AddInSettings.HelpFileName, "Introducing_the_Multi-Language_Add-In_for_VisualStudio.NET.htm")
        Catch Ex As Exception
            ShowErrorAndCleanUp(Ex, "Unhandled error", True)
        End Try

    End Sub

    'Display the About dialog
    Private Sub tsmiAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiAbout.Click
        Try
            Using frmInfo As New frmAbout()
                frmInfo.ShowAboutBox()
            End Using

        Catch Ex As Exception
            ShowErrorAndCleanUp(Ex, "Unhandled error", True)
        End Try

    End Sub

    'Display the user language selection dialog
    Private Sub tsmiChangeLanguage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiChangeLanguage.Click
        Try
            Using frmSelectLanguage As New SelectLanguage
                frmSelectLanguage.LoadSettingsAndShow(True)
            End Using

        Catch Ex As Exception
            ShowErrorAndCleanUp(Ex, "Unhandled error", True)
        End Try
    End Sub

    'Display the Tutorials directory
    Private Sub tsmiTutorialsDirectory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiTutorialsDirectory.Click
        Try
            Dim LogDir As String

            LogDir = IO.Path.Combine(MultiLangRoot, "Tutorials")
            Dim p2 As System.Diagnostics.Process = New System.Diagnostics.Process
            p2.StartInfo.FileName = LogDir
            ' With UseShellExecute the shell opens the folder in its default handler instead of
            ' trying to run it as a program.
            p2.StartInfo.UseShellExecute = True
            StartWithDesktop(p2)

        Catch Ex As Exception
            ShowErrorAndCleanUp(Ex, "Unhandled error", True)
        End Try

    End Sub

    'Display the Log directory
    Private Sub tsmiOpenLogDirectory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiOpenLogDirectory.Click
        Try
            Dim LogDir As String

            LogDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) & "\MultiLang\Log"
            ' CreateDirectory does nothing when the folder already exists. It makes sure the shell
            ' has a folder to open on first use.
            IO.Directory.CreateDirectory(LogDir)

            Dim p2 As System.Diagnostics.Process = New System.Diagnostics.Process
            p2.StartInfo.FileName = LogDir
            p2.StartInfo.UseShellExecute = True
            StartWithDesktop(p2)

        Catch Ex As Exception
            ShowErrorAndCleanUp(Ex, "Unhandled error", True)
        End Try

    End Sub

    'Display the Log file
    Private Sub tsmiOpenLogFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiOpenLogFile.Click
        Try
            Dim p2 As System.Diagnostics.Process = New System.Diagnostics.Process
            ' The shell opens the log file with whatever program is associated with its extension.
            p2.StartInfo.FileName = LogName
            p2.StartInfo.UseShellExecute = True
            StartWithDesktop(p2)

        Catch Ex As Exception
            ShowErrorAndCleanUp(Ex, "Unhandled error", True)
        End Try

    End Sub


    'Visit the product website
    Private Sub tsmiVisitSolritecCom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiVisitSolritecCom.Click
        Try
            Dim URL As String = "http://www.addin-vendor.example"
            Dim p As System.Diagnostics.Process = New System.Diagnostics.Process
            p.StartInfo.FileName = URL
            p.StartInfo.UseShellExecute = True
            StartWithDesktop(p)

        Catch Ex As Exception
            ShowErrorAndCleanUp(Ex, "Unhandled error", True)
        End Try
    End Sub


    'Send feedback by email
    Private Sub tsmiSendFeedback_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiSendFeedback.Click
        Try
            Dim email As System.Diagnostics.Process = New System.Diagnostics.Process
            ' The shell hands the mailto URI to the default mail client, with the subject taken
            ' from the query string.
            email.StartInfo.FileName = "MailTo:support@addin-vendor.example?Subject=Feedback about Multi-Language for Visual Studio"
            email.StartInfo.UseShellExecute = True
            StartWithDesktop(email)

        Catch Ex As Exception
            ShowErrorAndCleanUp(Ex, "Unhandled error", True)
        End Try
    End Sub


    'Send feedback by email and append log file
    Private Sub tsmiSendFeedbackWithLogFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiSendFeedbackWithLogFile.Click
        Try
            Dim mail As MAPI = New MAPI

            'Attanchments
            mail.AddAttachment(LogName)

            'Recipient
            mail.AddRecipientTo("support@addin-vendor.example")

            'Show email form
            mail.SendMailPopup("Feedback about Multi-Language for Visual Studio", ml_string(3660, "Add your questions here. The log file is attached."))

        Catch Ex As Exception
            ShowErrorAndCleanUp(Ex, "Unhandled error", True)
        End Try
    End Sub


    Private Sub tsbBackToNeutral_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbBackToNeutral.Click
        Try
            ' Web projects and projects with alternative support are reset designer by designer
            ' through copy operations. All other projects go through the queued designer actions
            ' in the Else branch, which puts the designers of all of them into one queue.
            Dim QueuedDesigners As Integer = -1
            For Each proj As clsProject In ActiveProjects
                If proj.WebProject OrElse proj.AlternativeSupport Then
                    For Each foc As clsFormOrControl In proj.FormsAndControls.WithDesigner
                        ' A designer with no current language is skipped, and so is one already on
                        ' the invariant culture. Only the others get their current text copied to
                        ' the preview and their language cleared.
                        If foc.CurrentLanguage IsNot Nothing Then
                            If Not foc.CurrentLanguage.CultureInfo.Equals(CultureInfo.InvariantCulture) Then
                                With CopyInfo
                                    .Scope1 = enumCopyScope.csComponent
                                    .ComponentName = foc.InternalName
                                    .MLProject = foc.MLProject
                                    .SourceSelect = enumCopySelect.ctCurrentText
                                    .DestSelect = enumCopySelect.ctCopyToPreview
                                    .Scope2 = enumSearchMode.smControls
                                End With
                                DoCopyOperation()
                                ' The language is cleared only after the copy, because the copy is
                                ' set up from this designer's state.
                                foc.CurrentLanguage = Nothing
                            End If
                        End If
                    Next

                    ' The combo box is moved to the invariant culture entry, and Exit For stops at
                    ' the first match. CType throws if an item is not a MyCultureInfo.
                    ' bInternalUpdate is raised only while the selection is set from code.
                    For Each itm In cboLangauges.Items
                        Dim ciItm As MyCultureInfo = CType(itm, MyCultureInfo)
                        If ciItm.CultureInfo.Equals(CultureInfo.InvariantCulture) Then
                            bInternalUpdate = True
                            cboLangauges.SelectedItem = ciItm
                            bInternalUpdate = False
                            Exit For
                        End If
                    Next

                    ' Switching back to the designer view is best effort. Any failure is ignored,
                    ' including ActiveFoc or its window being Nothing. ActiveFoc is used here, not
                    ' the designer from the loop.
                    Try
                        If TypeOf ActiveFoc.MainPit.Document.ActiveWindow.Object Is EnvDTE.HTMLWindow Then
                            oDte.ExecuteCommand("View.ViewDesigner", "")
                        End If
                    Catch ex As Exception
                    End Try

                Else
                    'Open all designers in source language
                    Dim oPia As New clsProjectItemArray(proj.Project, clsProjectItemArray.enumFilter.AllExceptResX)

                    'Initialise action list, once for all projects
                    If QueuedDesigners < 0 Then
                        ActionList = New clsActionList
                        QueuedDesigners = 0
                    End If
                    QueuedDesigners += oPia.Count

                    ' Each item queues four actions in this order: open its designer, set the
                    ' designer language to Nothing, save if needed, then advance the progress bar.
                    For Each oPit In oPia
                        'Open designer
                        ActionList.AddNewPitAction(enumActionType.atOpenDesignerForPit, oPit)
                        ActionList.AddNewLanguageAction(enumActionType.atSetDesignerLanguage, Nothing)
                        ActionList.AddNewAction(enumActionType.atSaveConditional)
                        ActionList.AddNewAction(enumActionType.atIncrementProgress)
                    Next
                End If
            Next

            ' The UI is disabled and the progress bar sized before the queue starts. The bar's
            ' maximum is the number of queued items, and each item queues exactly one progress
            ' step. Only the first action is started here; the queue goes on by itself.
            If QueuedDesigners >= 0 Then
                EnableUserInterface(False, True)
                ShowProgressBar()
                InitProgressBar(QueuedDesigners, ml_string(355, "Setting all designers back to default language"))
                DoNextAction()
            End If

        Catch Ex As Exception
            ShowErrorAndCleanUp(Ex, "Unhandled error", True)
        End Try

    End Sub

    Private Sub ctlToolWindow_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' LanguageChanged is reached through the type name, so it is a Shared event. Without this
        ' removal the event would keep the disposed control reachable and keep calling
        ' ml_UpdateControls on it.
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf LanguageChangedHandler
    End Sub

    Private Sub Tabber_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tabber.SelectedIndexChanged
        ' The grid on the newly selected tab takes the current mUIEnabled state before it gets
        ' focus. While the UI is disabled, Focus has no effect on the disabled grid.
        Select Case Tabber.SelectedIndex
            Case enumTabNumbers.tnControls
                tgvControls.Enabled = mUIEnabled
                tgvControls.Focus()
            Case enumTabNumbers.tnSource
                tgvSource.Enabled = mUIEnabled
                tgvSource.Focus()
            Case enumTabNumbers.tnResources
                tgvResources.Enabled = mUIEnabled
                tgvResources.Focus()
        End Select
    End Sub

    'Replaces ml_string literals with resource identifiers, i.e.
    '   MlString.ml_string(2, "two")
    'becomes
    '   My.Resources.TestFormResources.Label2
    Private Sub ConvertToNamedResources(ByVal MLProject As clsProject)
        'Get the list of ml_String nodes
        Dim MlStringNodes As List(Of clsLanguageGridRow) = GetMlStringNodes(MLProject)
        ' OrderedSet keeps the first-seen order and drops repeated file names. Each file is
        ' opened, edited and saved exactly once, however many nodes it holds.
        Dim SourceFiles As New OrderedSet(Of String)

        'Generate a list of all the source files which contain ml_string() calls
        For Each LGR As clsLanguageGridRow In MlStringNodes
            ' The list is filtered here with IsTranslatable, but the edit loop further down
            ' filters with IsSourceCode. A file can therefore be opened and saved without any node
            ' in it being changed.
            If IsTranslatable(LGR.NodeType) AndAlso LGR.MLProject Is MLProject Then SourceFiles.Add(LGR.ComponentName)
        Next

        Log(String.Format("Replacing ml_string with named resources for {0} node(s) in {1} source file(s)", MlStringNodes.Count, SourceFiles.Count))

        'Loop through the source files, replacing ml_string literals for each one in turn
        For Each fileName As String In SourceFiles
            Dim mlFile As clsFile = MLProject.FormsAndControls.Files.FindByInternalName(fileName)

            If mlFile IsNot Nothing Then
                Dim pit As EnvDTE.ProjectItem = mlFile.Pit
                Log(String.Format("Processing {0}", fileName))

                Dim sp As New clsSourceParser(mlFile.ProgLang, mlFile.MLProject.MlHideCommentString)

                Using tvWrapper As New TextViewWrapper(pit, False)
                    ' A file without a start point is skipped as a whole. Continue For still
                    ' leaves the Using block, so the wrapper is disposed.
                    If tvWrapper.StartTextPoint Is Nothing Then
                        Log("Skipping nodes in {0}, because StartPoint=NULL", mlFile.InternalName)
                        Continue For
                    End If

                    'Correct line numbers for any other changes made after the source scan was performed
                    LineNumberCorrectMultiple(MlStringNodes, MLProject, fileName, tvWrapper, mlFile)
                    'From bottom to top, replace each ml_string with the corresponding named resource
                    'This has to be done from the bottom up, because replacing a string usually has an effect
                    'on subsequent string positions, and this algorithm is designed to avoid the need to recalculate
                    'string positions after a string changes
                    For i As Integer = MlStringNodes.Count - 1 To 0 Step -1
                        Dim node As clsLanguageGridRow = MlStringNodes.Item(i)

                        'The node must be a source code node, it must belong to the current project
                        'and it must be for the current source file (fileName)
                        If IsSourceCode(node.NodeType) AndAlso
                            node.MLProject Is MLProject AndAlso
                                node.ComponentName = fileName Then

                            Dim SrcNode As clsSourceNode = TryCast(node, clsSourceNode)
                            Dim nStringId As Integer = node.StringId
                            Dim sNamedResource As String = Nothing


                            ' The node type is changed before the text is replaced. If a later
                            ' step in this iteration throws, the node already reports itself as a
                            ' named resource.
                            node.NodeType = enumNodeType.ntNamedResourceEnabled

                            'Get the named resource and outer (replacement string)
                            Dim buf As New MyCodeBuffer(tvWrapper, SrcNode.ParserInfo.StartOfStatement, SrcNode.ParserInfo.EndOfStatement)
                            ' The statement range is parsed again from the live buffer, so that
                            ' IndexOnLine picks the substring as it stands now. Earlier
                            ' replacements in this file, further down, have already changed the
                            ' text.
                            sp.Parse(buf, MLProject, mlFile, False)
                            ' This reuses the resource name already known for this string id, or
                            ' makes up a new one from the original text.
                            sNamedResource = MLProject.GetOrFabricateResourceName(nStringId, node.OriginalText)
                            Dim sOuterText As String = MLProject.OuterTextForNamedResources(sNamedResource)

                            'Update TreeGrid node fullname
                            node.FullName = sNamedResource

                            'Replace ml_string with named resource
                            sp.SubStrings.Item(SrcNode.IndexOnLine).QuickInsertOuterString(sOuterText, tvWrapper)

                            'Update the source scan cache in the project
                            If AddInSettings.CacheAdditionalInformation Then MLProject.FindBySourceScanID(SrcNode.SourceScanID).NamedResource = sNamedResource
                        End If
                    Next

                    ' The namespace check and the save happen once per file, after all of its
                    ' replacements are done.
                    MLProject.CheckForUsingResourceNamespace(mlFile)
                    tvWrapper.SaveConditional()
                End Using
            End If
        Next

        'Update strings in project file etc.
        StoreDirtyResources(MLProject, True)
        'Save the newly enabled source code strings, so if we restart the IDE the latest changes are preserved
        MLProject.SaveSourceScanResults()
    End Sub

    'Replaces Named Resources (i.e. My.Resources.TestFormResources.Label2)
    'with MlString.ml_string literals (i.e. MlString.ml_string(2, "default text"))
    Private Sub ConvertToMlString(ByVal MLProject As clsProject)
        'Get the list of Named Resource nodes
        Dim NamedResourceNodes As List(Of clsLanguageGridRow) = GetNamedResourceNodes(MLProject)
        Dim SourceFiles As New OrderedSet(Of String)
        ' The Set drops repeated full names, so each resource is removed only once even when
        ' several nodes use it.
        Dim ResourceNames As New [Set](Of String)

        'Generate a list of all the source files which contain named resources
        For Each LGR As clsLanguageGridRow In NamedResourceNodes
            If IsTranslatable(LGR.NodeType) AndAlso LGR.MLProject Is MLProject Then
                SourceFiles.Add(LGR.ComponentName)
                ResourceNames.Add(LGR.FullName)
            End If
        Next

        Log(String.Format("Replacing named resources with ml_string for {0} node(s) in {1} source file(s)", NamedResourceNodes.Count, SourceFiles.Count))

        'Loop through the source files, replacing named resources for each one in turn
        For Each fileName As String In SourceFiles
            Dim mlFile As clsFile = MLProject.FormsAndControls.Files.FindByInternalName(fileName)

            If mlFile IsNot Nothing Then
                Dim pit As EnvDTE.ProjectItem = mlFile.Pit
                Log(String.Format("Processing {0}", fileName))

                Dim sp As New clsSourceParser(mlFile.ProgLang, mlFile.MLProject.MlHideCommentString)

                Using tvWrapper As New TextViewWrapper(pit, False)
                    If tvWrapper.StartTextPoint Is Nothing Then
                        Log("Skipping nodes in {0}, because StartPoint=NULL", mlFile.InternalName)
                        Continue For
                    End If

                    'Correct line numbers for any other changes made after the source scan was performed
                    LineNumberCorrectMultiple(NamedResourceNodes, MLProject, fileName, tvWrapper, mlFile)
                    'From bottom to top, replace each named resource with the corresponding ml_string
                    'This has to be done from the bottom up, because replacing a string usually has an effect
                    'on subsequent string positions, and this algorithm is designed to avoid the need to recalculate
                    'string positions after a string changes
                    For i As Integer = NamedResourceNodes.Count - 1 To 0 Step -1
                        Dim node As clsLanguageGridRow = NamedResourceNodes.Item(i)

                        'The node must be a source code node, it must belong to the current project
                        'and it must be for the current source file (fileName)
                        If IsSourceCode(node.NodeType) AndAlso
                            node.MLProject Is MLProject AndAlso
                                node.ComponentName = fileName Then

                            Dim nStringId As Integer = node.StringId
                            Dim SrcNode As clsSourceNode = TryCast(node, clsSourceNode)
                            node.NodeType = enumNodeType.ntSourceCodeStringEnabled

                            Dim buf As New MyCodeBuffer(tvWrapper, SrcNode.ParserInfo.StartOfStatement, SrcNode.ParserInfo.EndOfStatement)
                            sp.Parse(buf, MLProject, mlFile, False)
                            Dim ss As SubStringInfo = sp.SubStrings.Item(SrcNode.IndexOnLine)
                            'Keep the IsVerbatim status for the node and substring in sync
                            node.IsVerbatim = node.ContainsLineBreak
                            ss.IsVerbatim = node.ContainsLineBreak

                            'Replace named resource with ml_string
                            ss.QuickInsertMlString(nStringId, tvWrapper, MLProject.ProgrammingLanguage)

                            'Update the source scan cache in the project
                            If AddInSettings.CacheAdditionalInformation Then MLProject.FindBySourceScanID(SrcNode.SourceScanID).SetNamedResourceNull()
                        End If
                    Next

                    'Ensure that Imports ML_Language is present
                    If MLProject.ProgrammingLanguage = enumProgrammingLanguage.clCSharp Then
                        CheckForUsingMultiLang(pit)
                    End If
                    tvWrapper.SaveConditional()
                End Using
            End If
        Next

        ' originally, modGlobal.vb in the Multilang project deleted each ResX string resource.
        ' this does not work for file-based resx entries, so pass the ResX file name instead

        'Remove each of changed named resources from project file & Resources grid
        'Get a clsLanguageGridRow representing MultiLangResources.resx in the Resources TreeGrid
        Dim ResourcesResxNode As clsLanguageGridRow = FindComponentInResourcesTreeByInternalName(MLProject, MLProject.FileForNamedResources)
        'Get clsFormOrControl representing MultiLangResources.resx in the FormsAndControls Collection
        Dim FocForNamedResourcesFile As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(MLProject.FileForNamedResources)
        For Each FullResourceName As String In ResourceNames
            ' The resx key is the part after the last delimiter. For example, splitting
            ' "My.Resources.TestFormResources.Label2" at each dot gives four parts, upper bound 3,
            ' key "Label2". A name with no delimiter is used whole as its own key.
            Dim ResourceNameParts() As String = FullResourceName.Split(DelimiterDot)
            Dim iMax As Integer = ResourceNameParts.GetUpperBound(0)
            Dim ResourceKey As String = ResourceNameParts(iMax)
            'Remove from resources.resx
            If FocForNamedResourcesFile IsNot Nothing Then FocForNamedResourcesFile.DeleteResource(ResourceKey)
            'Remove entry from projectinfo database
            MLProject.ProjectInfo.RemoveSingleProperty(MLProject.FileForNamedResources, FullResourceName)
            'Remove from treegridview - causes a treegridview exception dialog, but it seems to work
            If ResourcesResxNode IsNot Nothing Then
                Dim NodeToRemove As clsLanguageGridRow = FindNodeWithFullNameRecursive(ResourcesResxNode.Nodes, FullResourceName)
                If NodeToRemove IsNot Nothing Then
                    ResourcesResxNode.Nodes.Remove(NodeToRemove)
                End If
            End If
        Next FullResourceName
        'Save the projectinfo table property updates. 
        MLProject.ProjectInfo.SaveProperties()

        'Update strings in project file etc.
        StoreDirtyResources(MLProject, True)
        'Save the newly enabled source code strings, so if we restart the IDE the latest changes are preserved
        MLProject.SaveSourceScanResults()
    End Sub

    'Modifies a XAML file from
    '    <Button Content="Param 'one'" Name="Button1" />
    'to this:
    '    <Button Multilang:Name_Button1.Content="one" Name="Button1" />
    Private Sub ConvertToNamedResources_WPF(ByVal MLProject As clsProject)
        Dim NumberedResourceNodes As List(Of clsLanguageGridRow) = GetPotentialNamedResourceNodesWPF(MLProject)

        'First we need to go thru and set the resource names
        For Each node As clsLanguageGridRow In NumberedResourceNodes
            Dim x As clsXamlNode = TryCast(node, clsXamlNode)
            If x IsNot Nothing Then
                Dim sNamedResource As String = Nothing
                sNamedResource = MLProject.GetOrFabricateResourceName(node.StringId, node.OriginalText)
                x.ResourceName = sNamedResource
                Dim row As IControlProperty = GetPropertyRow(MLProject, node.ComponentName, node.FullName)
                MLProject.ProjectInfo.SetResourceName(row, sNamedResource)
            End If
        Next

        'Generate a list of all the source files which contain named resources
        Dim sourceFiles As New OrderedSet(Of String)
        For Each LGR As clsLanguageGridRow In NumberedResourceNodes
            If IsTranslatable(LGR.NodeType) AndAlso LGR.MLProject Is MLProject Then
                sourceFiles.Add(LGR.ComponentName)
            End If
        Next

        Log(String.Format("Replacing numbered resources with named resources for {0} node(s) in {1} XAML file(s)", NumberedResourceNodes.Count, sourceFiles.Count))

        'Loop through the source files, replacing named resources for each one in turn
        For Each fileName As String In sourceFiles
            Dim mlFile As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(fileName)

            If mlFile IsNot Nothing Then
                Log(String.Format("Processing {0}", fileName))
                ' Only files whose UI type is WPF are passed to the XAML parser. Other files in
                ' the list are logged but left unchanged.
                If IsWPF(mlFile.UiType) Then XamlParser.SelectOrDeselectNodes(True, NumberedResourceNodes, mlFile)
            End If
        Next

        'Update strings in project file etc.
        StoreDirtyResources(MLProject, True)
    End Sub


    'Replaces Named Resources (i.e. myresources.TestFormResources.Label2)
    'with xaml resource modifiers (i.e. Name_Label1_Content="one")
    Private Sub ConvertToNumberedResources_WPF(ByVal MLProject As clsProject)
        'Get the list of Named Resource nodes
        Dim NamedResourceNodes As List(Of clsLanguageGridRow) = GetNamedResourceNodes_WPF(MLProject)
        Dim SourceFiles As New OrderedSet(Of String)
        Dim ResourceNames As New [Set](Of String)

        'Generate a list of all the source files which contain named resources
        For Each LGR As clsLanguageGridRow In NamedResourceNodes
            ' Only translatable nodes of this project contribute files and resource names to
            ' remove.
            If IsTranslatable(LGR.NodeType) AndAlso LGR.MLProject Is MLProject Then
                SourceFiles.Add(LGR.ComponentName)
                ResourceNames.Add(LGR.FullName)
            End If
        Next

        Log(String.Format("Replacing named resources with numbered resources for {0} node(s) in {1} source file(s)", NamedResourceNodes.Count, SourceFiles.Count))

        'Loop through the source files, replacing named resources for each one in turn
        For Each fileName As String In SourceFiles
            Dim mlFile As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(fileName)

            If mlFile IsNot Nothing Then
                Log(String.Format("Processing {0}", fileName))
                If IsWPF(mlFile.UiType) Then XamlParser.SelectOrDeselectNodes(True, NamedResourceNodes, mlFile)
            End If
        Next

        ' originally, modGlobal.vb in the Multilang project deleted each ResX string resource.
        ' this does not work for file-based resx entries, so pass the ResX file name instead

        'Remove each of changed named resources from project file & Resources grid
        'Get a clsLanguageGridRow representing MultiLangResources.resx in the Resources TreeGrid
        Dim ResourcesResxNode As clsLanguageGridRow = FindComponentInResourcesTreeByInternalName(MLProject, MLProject.FileForNamedResources)
        'Get clsFormOrControl representing MultiLangResources.resx in the FormsAndControls Collection
        Dim FocForNamedResourcesFile As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(MLProject.FileForNamedResources)
        ' The same removal as in ConvertToMlString. It takes the key after the last delimiter,
        ' removes it from the resx file, ProjectInfo and the grid, and then saves once.
        For Each FullResourceName As String In ResourceNames
            Dim ResourceNameParts() As String = FullResourceName.Split(DelimiterDot)
            Dim iMax As Integer = ResourceNameParts.GetUpperBound(0)
            Dim ResourceKey As String = ResourceNameParts(iMax)
            'Remove from resources.resx
            If FocForNamedResourcesFile IsNot Nothing Then FocForNamedResourcesFile.DeleteResource(ResourceKey)
            'Remove entry from projectinfo database
            MLProject.ProjectInfo.RemoveSingleProperty(MLProject.FileForNamedResources, FullResourceName)
            'Remove from treegridview - causes a treegridview exception dialog, but it seems to work
            If ResourcesResxNode IsNot Nothing Then
                Dim NodeToRemove As clsLanguageGridRow = FindNodeWithFullNameRecursive(ResourcesResxNode.Nodes, FullResourceName)
                If NodeToRemove IsNot Nothing Then
                    ResourcesResxNode.Nodes.Remove(NodeToRemove)
                End If
            End If
        Next FullResourceName
        'Save the projectinfo table property updates. 
        MLProject.ProjectInfo.SaveProperties()

        'Update strings in project file etc.
        StoreDirtyResources(MLProject, True)
        'Save the newly enabled source code strings, so if we restart the IDE the latest changes are preserved
        MLProject.SaveSourceScanResults()
    End Sub

    Private Sub tsbTestCommand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbTestCommand.Click
    End Sub
End Class
