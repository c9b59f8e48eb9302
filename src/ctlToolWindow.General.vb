Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports Microsoft.VisualStudio.Shell.Interop
Imports System.Web.Razor
Imports System.IO
Imports System.Collections.Generic
Imports System.Collections.Concurrent
Imports System.Linq
Imports Wintellect.PowerCollections
Imports EnvDTE
Imports EnvDTE80
Imports System.ComponentModel


Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

    'Remember which grid was right-clicked

    Private Sub UpdateControlsTranslationInProject(ByVal NewText As String, ByVal IetfTag As String)
        Dim Project As clsProject
        ' Sets keep each project and component once, however many dirty nodes share them.
        Dim DirtyProjects As New [Set](Of clsProject)
        Dim DirtyStrings As [Set](Of String)
        Dim foc As clsFormOrControl
        Dim DirtyAspCoreComponents As [Set](Of String)

        'Build list of affected projects
        For Each node As clsLanguageGridRow In DirtyNodes
            DirtyProjects.Add(node.MLProject)
        Next

        'Loop all projects
        For Each Project In DirtyProjects
            'Build list of dirty forms and components
            DirtyStrings = New [Set](Of String)
            DirtyAspCoreComponents = New [Set](Of String)
            For Each Node As clsLanguageGridRow In DirtyNodes
                If Node.MLProject Is Project Then
                    If IsNamedResource(Node.NodeType) Then
                        'Could just mark the main resource component dirty, but we'll repaint
                        'all columns so we can more easily delete deselected columns.
                        DirtyStrings.Add(Project.FileForNamedResources)
                    ElseIf IsLocalizer(Node.NodeType) Then
                        Dim node2 As clsSourceNode = TryCast(Node, clsSourceNode)
                        If node2 IsNot Nothing Then
                            DirtyAspCoreComponents.Add(node2.ClassName)
                        End If
                    ElseIf Project.WindowsStoreApp AndAlso IsControlsTab(Node.NodeType) Then
                        DirtyStrings.Add(Project.FileForNamedResources)
                    ElseIf IsControlsTab(Node.NodeType) OrElse IsAdditionalResources(Node.NodeType) Then
                        'Dirty the component (control or resource file)
                        DirtyStrings.Add(Node.ComponentName)
                        'Fix text in control tree immediately
                        Node.TextForUpdate = NewText
                    End If
                End If
            Next

            For Each compname In DirtyStrings
                'Form or control
                foc = Project.FormsAndControls.FindByInternalName(compname)
                ' Components not found by internal name are skipped.
                If foc IsNot Nothing Then
                    foc.SetDirtyLanguage(IetfTag)
                End If
            Next

            For Each compname In DirtyAspCoreComponents
                Project.DirtyAspCoreLanguages.Add(compname, IetfTag)
            Next

        Next

    End Sub

    Private Sub StoreDirtyLocalResources(ByVal MLProject As clsProject, ByVal ResxPitArray As clsProjectItemArray)

        Dim IsWebProject As Boolean = MLProject.WebProject
        Dim OriginalIetfTag As String = MLProject.OriginalIetfTag
        Dim BaseFilename As String
        Dim ResourceFilename As String
        Dim Filename As String
        Dim ResourceComponent As String
        Dim ParentPit As ProjectItem

        'When localizability is set (may change number of strings for sources and controls, e.g. for Label controls in VB forms)
        If MLProject.WindowsForms AndAlso MLProject.NativeSupport Then
            'Must be done BEFORE exporting resources for controls
            SetLocalizableAll(MLProject, True)
        End If

        'Export dirty resource columns for forms and controls
        If IsWebProject OrElse (MLProject.ManagedCode AndAlso MLProject.NativeSupport) Then
            For Each foc As clsFormOrControl In MLProject.FormsAndControls.WithDesigner

                Dim IsWPF As Boolean = modCodeModel.IsWPF(foc.UiType)
                'Need to delete resource files if all languages have been removed
                'NOTE: Tested with webforms, other project types should work in a similar way.
                If foc.AnyDeletedResources Then
                    For Each lang As MyCultureInfo In MLProject.Languages
                        foc.SetDirtyLanguage(lang.IetfTag)
                    Next
                End If

                If foc.RescanResourceNames Then
                    'Run scan to fix possible problems with resource names caused by inconsistent file names and T_ names
                    'NOTE: This will be done again when saving also in SaveAllProjectToolStripMenuItem_Click
                    'and in StoreDirtyResources. The resourcenames flag is cleared in FixInfragisticsResourecNamesSingleComponent
                    FixInfragisticsResourecNamesSingleComponent(foc)
                    foc.RescanResourceNames = False
                End If


                If foc.AnyDirtyLanguages Then

                    ' ASP.NET Core localizer components have no UI. Their files go to the
                    ' project's localizer resource directory and are named by namespace, for
                    ' example "<namespace>.resx" and "<namespace>.<tag>.resx".
                    If MLProject.AspNetCore AndAlso foc.UiType = enumFormOrControl.NoneOfThem Then
                        'ASP.NET CORE - PLUGIN ASSEMBLY X.DLL LOCALIZERS

                        Dim aspCoreResourceDir As String = Path.Combine(MLProject.BaseDirectory, MLProject.AspNetCoreResourceDirectory)
                        Dim resourceComponent2 As String = foc.MainFile.LocalizerRelativeNamespace
                        Dim resourceFilename2 As String = resourceComponent2 & ".resx"
                        System.IO.Directory.CreateDirectory(aspCoreResourceDir)

                        'Make sure the original language resource is always updated
                        Filename = Path.Combine(aspCoreResourceDir, resourceFilename2)

                        'Use namespace for resource component
                        If MLProject.ResXUtil.ExportToResxSingleCulture(Filename, resourceComponent2, "", False, foc.DeletedResources) Then
                            MLProject.ResXUtil.AddResxToProjectLocalOrGlobal(ResxPitArray, foc.MainPit, Filename, IsWPF, True, True)
                        End If

                        'Update dirty languages. Actually only one possible for these components...
                        If MLProject.Languages.Count > 1 Then
                            For Each IetfTag As String In foc.DirtyLanguages
                                ' The original language gets a tag-suffixed file only when
                                ' ResxForOriginalLang is set. Otherwise the neutral file above
                                ' covers it.
                                If MLProject.ResxForOriginalLang OrElse IetfTag <> OriginalIetfTag Then
                                    Filename = Path.Combine(aspCoreResourceDir, resourceComponent2 & "." & IetfTag & ".resx")
                                    Log("Exporting to " & Filename)
                                    If MLProject.ResXUtil.ExportToResxSingleCulture(Filename, resourceComponent2, IetfTag, False, foc.DeletedResources) Then
                                        MLProject.ResXUtil.AddResxToProjectLocalOrGlobal(ResxPitArray, foc.MainPit, Filename, IsWPF, False, True)
                                    End If
                                End If
                            Next
                        End If


                    Else
                        'ONLY WEB FORMS, MVC, ASP.NET CORE(?) AND WIN FORMS FROM HERE
                        'ONLY ONE CULTURE IF LegacyAsp*, xaml or aspx, rest one language in controls

                        'NOTE: LOCALIZER STRINGS ARE UPDATED IN UpdateLanguageString

                        'NOTE: THIS CODE WILL NOT CHECK OUT ALL TEMP FILES FROM SOURCE CONTROL

                        'Code won't work when startup directory is changed
                        ParentPit = foc.MainPit
                        ' Filename starts as the directory of the main file. It is passed with
                        ' BaseFilename to the call below, and both are used afterwards to build
                        ' the neutral resx path.
                        Filename = System.IO.Path.GetDirectoryName(ParentPit.FileNames(0))
                        BaseFilename = Nothing
                        FullPathOfResXFileForProjectItemCore(ParentPit, IsWebProject, Filename, BaseFilename)
                        ResourceComponent = foc.InternalName

                        'Make sure target directory exists
                        System.IO.Directory.CreateDirectory(Filename)

                        'Make sure the original language resource is always updated
                        Dim LangDirty As Boolean = foc.DirtyLanguages.Contains(OriginalIetfTag)
                        ' A Windows Forms component open in the designer in a non-original
                        ' language must not have its neutral file rewritten here. LangDirty is
                        ' dropped so the designer path handles it instead.
                        If LangDirty AndAlso Not IsWebProject AndAlso Not IsWPF AndAlso IsDesignerOpenInLanguage(ParentPit, Nothing) Then
                            'If a Windows Forms component is open in a non-original language all dirty resources will handled be handled by UpdateNodesInDesignerWindow
                            'NOTE: ReadonlyStatus OriginalLanguages shall NOT be marked dirty for Windows Forms or WPF components open in a non-original language
                            LangDirty = False
                        End If
                        ' Web projects always rewrite the neutral file, even when the original
                        ' language is not dirty.
                        If LangDirty OrElse IsWebProject Then
                            'True for Web
                            ResourceFilename = System.IO.Path.Combine(Filename, BaseFilename & ".resx")
                            If MLProject.ResXUtil.ExportToResxSingleCulture(ResourceFilename, ResourceComponent,
                                                                            "", False, foc.DeletedResources) Then
                                MLProject.ResXUtil.AddResxToProjectLocalOrGlobal(ResxPitArray, foc.MainPit, ResourceFilename, IsWPF, True, True)
                            End If
                        End If

                        If MLProject.Languages.Count > 1 AndAlso (MLProject.WebProject OrElse MLProject.ManagedCode) Then
                            'NOTE: Even for forms containing both ListBoxes etc and WebBrowser for Web projects we use text505 for
                            'language specific files and whatever is on control for original language files, not resources.
                            For Each IetfTag As String In foc.DirtyLanguages.ToArray()
                                If MLProject.ResxForOriginalLang OrElse IetfTag <> OriginalIetfTag Then

                                    If Not IsWebProject AndAlso Not IsWPF AndAlso IsDesignerOpenInLanguage(ParentPit, IetfTag) Then
                                        'UpdateAllGridsInLanguage opens these components when they are language dependent but not currently open
                                        'So we only handle the case of any open form/control here!
                                        'Get node -> DirtyNodes is an additional list used for StringID or file name refactoring
                                        Dim Nodes As List(Of clsLanguageGridRow) = DirtyNodes
                                        If Nodes Is Nothing Then
                                            Dim Node As clsLanguageGridRow = FindComponentInControlsTreeByRelativeName(foc.MLProject, foc.RelativePath)
                                            If Node IsNot Nothing Then
                                                Nodes = New List(Of clsLanguageGridRow)
                                                GetTranslatableNodes(Node.Nodes, Nodes)
                                            End If
                                        End If

                                        If Nodes IsNot Nothing Then
                                            UpdateNodesInDesignerWindow(MLProject, foc.MainPit, Nodes, enumUpdateSource.Language, IetfTag)
                                        End If
                                    Else
                                        ' Culture files are named from BaseFilename like the
                                        ' neutral file and are written into the same directory.
                                        ResourceFilename = BaseFilename & "." & IetfTag & ".resx"

                                        Dim CultureFilename As String = System.IO.Path.Combine(Filename, ResourceFilename)
                                        Log("Exporting to " & CultureFilename)

                                        If MLProject.ResXUtil.ExportToResxSingleCulture(CultureFilename, ResourceComponent, IetfTag,
                                                                                        False, foc.DeletedResources) Then
                                            MLProject.ResXUtil.AddResxToProjectLocalOrGlobal(ResxPitArray, foc.MainPit, CultureFilename, IsWPF, False, True)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If

                End If
                ' Flags are cleared for every visited component, whatever the export calls above
                ' returned. The next store then starts from an empty dirty set.
                foc.ClearAllDirtyLanguages()
                foc.ClearDeletedResources()
            Next
        End If

    End Sub

    ''' <summary>
    ''' Updates named resource files for a single MLProject.
    ''' </summary>
    Private Sub StoreDirtyNamedResources(ByVal MLProject As clsProject, ByVal ResxPitArray As clsProjectItemArray)

        Dim IsWebProject As Boolean = MLProject.WebProject
        Dim OriginalIetfTag As String = MLProject.OriginalIetfTag
        Dim ResourceFilename As String
        Dim Filename As String
        Dim BaseFilename As String
        Dim ResourcePath As String

        'Export named resources
        For Each foc As clsFormOrControl In MLProject.FormsAndControls.GlobalResources
            'Need to delete resource files if all languages have been removed
            If foc.AnyDeletedResources Then
                For Each lang As MyCultureInfo In MLProject.Languages
                    foc.SetDirtyLanguage(lang.IetfTag)
                Next
            End If
            If foc.AnyDirtyLanguages Then

                Dim ParentPit As EnvDTE.ProjectItem = foc.MainPit
                ' Windows Store projects export all dirty languages of this component in one call,
                ' not per-file resx.
                If MLProject.WindowsStoreApp Then
                    ExportResourcesForWindowsStoreProject(MLProject, foc.DirtyLanguages, foc.DeletedResources)
                Else
                    'Code won't work when startup directory is changed
                    Filename = Path.GetDirectoryName(ParentPit.FileNames(0))
                    ' The file extension is dropped for the base name. For example
                    ' "Resources.resx" gives "Resources.resx" and "Resources.fr-FR.resx" in the
                    ' same folder.
                    BaseFilename = Path.GetFileNameWithoutExtension(foc.InternalName)
                    Dim IsWPF As Boolean = modCodeModel.IsWPF(foc.UiType)

                    'Make sure the original language resource is always updated
                    If foc.DirtyLanguages.Contains(OriginalIetfTag) Then
                        ' an embedded resource file obviously has to be unloaded before
                        ' it can be deleted from source control
                        If ParentPit.IsOpen(EnvDTE.Constants.vsViewKindDesigner) Then
                            ParentPit.Open(EnvDTE.Constants.vsViewKindDesigner).Close(EnvDTE.vsSaveChanges.vsSaveChangesYes)
                        End If

                        ResourceFilename = BaseFilename & ".resx"
                        ResourcePath = Path.Combine(Filename, ResourceFilename)
                        Log("Exporting to " & ResourcePath)

                        ' Only a successful export of the neutral file reruns the custom tool.
                        ' Culture files are added to the project but do not trigger it.
                        If MLProject.ResXUtil.ExportToResxSingleCulture(ResourcePath, foc.InternalName, "",
                            False, foc.DeletedResources) Then
                            'Use CustomTool
                            MLProject.ResXUtil.SetAndRunCustomTool(ParentPit, False)
                        End If
                    End If

                    'NOTE: THIS CODE WILL NOT CHECK OUT ALL TEMP FILES FROM SOURCE CONTROL

                    'Update dirty languages
                    For Each IetfTag As String In foc.DirtyLanguages
                        If MLProject.ResxForOriginalLang OrElse IetfTag <> OriginalIetfTag Then
                            ResourceFilename = BaseFilename & "." & IetfTag & ".resx"
                            ResourcePath = Path.Combine(Filename, ResourceFilename)
                            Log("Exporting to " & ResourcePath)

                            If MLProject.ResXUtil.ExportToResxSingleCulture(ResourcePath, foc.InternalName, IetfTag, False, foc.DeletedResources) Then
                                MLProject.ResXUtil.AddResxToProjectLocalOrGlobal(ResxPitArray, foc.MainPit, ResourcePath, IsWPF, False, False)
                            End If
                        End If

                    Next
                End If
            End If
            foc.ClearAllDirtyLanguages()
            foc.ClearDeletedResources()
        Next

    End Sub

    ''' <summary>
    ''' Update dirty mlUpdateControls methods search replace to keep handwritten cs and vb code in synch after string refactoring
    ''' </summary>
    Private Sub UpdateDirtyMlUpdateControls(ByVal MLProject As clsProject)

        ' AddMlWpfModule runs once per project before any component is handled.
        If MLProject.AlternativeSupport OrElse MLProject.RuntimeSwitching Then
            MLProject.AddMlWpfModule()
            For Each foc As clsFormOrControl In MLProject.FormsAndControls
                ' WPF components are never given MlUpdateControls code here.
                If foc.MlUpdateControlsDirty AndAlso Not modCodeModel.IsWPF(foc.UiType) Then
                    'Add or Update MlUpdateControls code function
                    Dim ParentPit As EnvDTE.ProjectItem = foc.UserCodePit
                    'If we have fixed the necessary code class import (not here but after loading) this shoud not happen
                    If ParentPit Is Nothing Then
                        Log("UpdateDirtyMlUpdateControls: UserCodePit=Null for {0}", foc.InternalName)
                        ' The component keeps its dirty flag, because nothing below runs for it.
                        Continue For
                    End If

                    ' This used to be done lots of places, but testing has revealed that you have to make the file modifyable (load it
                    ' into code window) to get intellisense to use it.  Actually it primarily impacts ReSharper.
                    ' Executing Replace All on a tiny, nearly empty file seems to have an especially nasty impact on VS6.
                    ParentPit.Open(EnvDTE.Constants.vsViewKindTextView)
                    ' The class array is disposed before the text view is saved, and the text view
                    ' only after SaveConditional.
                    Using tvw As New TextViewWrapper(ParentPit, False)
                        Using ProjItemClassArray As New clsClassArray(ParentPit)
                            Dim mainClass As CodeElement = ProjItemClassArray.FormControlPageClass
                            'Update textview
                            AddMlUpdateControlsProjectItemEx(tvw, foc, mainClass)
                        End Using
                        tvw.SaveConditional()
                    End Using
                End If
            Next
        End If

    End Sub

#Region " Menu Handlers "

    Private Sub cmiSelectDifferentStringID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiSelectDifferentStringID.Click
        Try

            Dim RelevantTab As enumTabNumbers = CType(Tabber.SelectedIndex, enumTabNumbers)
            Dim Res As DialogResult = DialogResult.Cancel
            Dim NewStringID As Integer
            Dim ComponentName As String
            Dim LineNumberOK As Boolean = True

            If MouseClickNode IsNot Nothing Then

                Dim MLProject As clsProject = MouseClickNode.MLProject
                If IsControls(MouseClickNode.NodeType) Then
                    ComponentName = MouseClickNode.FullName
                ElseIf IsSourceCode(MouseClickNode.NodeType) Then
                    ' Source and ASP nodes are checked against the current code first. If the
                    ' location cannot be confirmed, no dialog is shown.
                    LineNumberOK = LineNumberCorrect3(MouseClickNode, True)
                    ComponentName = MouseClickNode.Name 'OK for source code node...
                ElseIf IsAsp(MouseClickNode.NodeType) Then
                    LineNumberOK = LineNumberCorrectHtml(MouseClickNode, True)
                    'For old HTML code nodes SplitStringlongname returns the string id as the "language"
                    Dim info As HtmlStringInfo = DirectCast(MouseClickNode.AssociatedObject, HtmlStringInfo)
                    ComponentName = info.DatabaseName
                Else
                    ComponentName = ""
                End If

                If LineNumberOK AndAlso IsEnabled(MouseClickNode.NodeType) Then

                    Using f As New frmSelectDifferentString()
                        Res = f.SelectDifferentString(MLProject, RelevantTab, MouseClickNode.ComponentName, ComponentName, MouseClickNode.StringId, NewStringID)
                    End Using

                    ' -1 means nothing was chosen in the dialog. Choosing the same ID needs no
                    ' change.
                    If Res = DialogResult.OK AndAlso NewStringID <> -1 AndAlso NewStringID <> MouseClickNode.StringId Then

                        'Assume that list of dirty nodes is fresh
                        DirtyNodes = New List(Of clsLanguageGridRow)
                        DirtyNodes.Add(MouseClickNode)

                        Dim nodes As List(Of clsLanguageGridRow) = Nothing
                        Dim NewResourceName As String = Nothing
                        If IsNamedResource(MouseClickNode.NodeType) Then

                            'Check if resource name needs to be changed
                            For Each prop As IControlProperty In MLProject.ProjectInfo.PropertiesForComponent(MLProject.FileForNamedResources)
                                If prop.StringID = NewStringID Then
                                    NewResourceName = prop.ResourceName
                                    Exit For
                                End If
                            Next

                            'Need to get these BEFORE changing resource name
                            nodes = New List(Of clsLanguageGridRow)
                            GetNodesForNamedResource(MLProject.RootNodeSource.Nodes, nodes, MouseClickNode.FullName)
                            GetNodesForNamedResource(MLProject.RootNodeControls.Nodes, nodes, MouseClickNode.FullName)

                            ' The resource is renamed only when exactly one node uses it. A shared
                            ' resource keeps its name, and the StringID update below still runs.
                            If Not String.IsNullOrEmpty(NewResourceName) AndAlso nodes.Count = 1 Then
                                'Experimental require this is not a duplicate string to rename component to stay out of trouble
                                'Update project setup
                                MLProject.ProjectInfo.RemoveSingleProperty(MLProject.FileForNamedResources, MouseClickNode.FullName)
                                MLProject.ProjectInfo.SaveProperties()

                                'Update resources tree
                                Dim NamedResComp As clsLanguageGridRow = FindComponentInResourcesTreeByInternalName(MLProject, MLProject.FileForNamedResources)
                                If NamedResComp IsNot Nothing Then
                                    Dim NamedResNode As clsLanguageGridRow = FindNodeWithFullNameRecursive(NamedResComp.Nodes, MouseClickNode.FullName)
                                    If NamedResNode IsNot Nothing Then
                                        NamedResComp.Nodes.Remove(NamedResNode)
                                        Dim NamedResFileFoc As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(MLProject.FileForNamedResources)
                                        If NamedResFileFoc IsNot Nothing Then
                                            NamedResFileFoc.DeleteResource(NamedResNode.Name)
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        'Update code
                        Select Case RelevantTab
                            ' Only these tabs have a StringID update. On any other tab only the
                            ' original text and resources are refreshed.
                            Case enumTabNumbers.tnControls
                                UpdateStringIdsInPropertiesForNodes(DirtyNodes, NewStringID)
                                UpdateStringIdsInAspScriptForNodes(DirtyNodes, NewStringID, NewResourceName, nodes)
                            Case enumTabNumbers.tnSource
                                UpdateStringIdsInSourceCodeForNodes(DirtyNodes, NewStringID, NewResourceName, nodes)
                                UpdateStringIdsInRazorForNodes(DirtyNodes, NewStringID, NewResourceName, nodes)
                            Case enumTabNumbers.tnResources
                                UpdateStringIdsInResourcesForNodes(DirtyNodes, NewStringID)
                        End Select
                        ' When the new ID already has original-language text, the dirty nodes take
                        ' over that text.
                        Dim trans As ITranslation = MLProject.TranslationStore.TranslationForIDAndLang(NewStringID, MLProject.OriginalIetfTag)
                        If trans IsNot Nothing Then
                            UpdateOriginalStringDirtyNodes(trans.Text)
                        End If

                        'Update main translation tree and other grids
                        InvalidateNodes(DirtyNodes)

                        'Update resource files
                        StoreDirtyResources(MLProject, True)

                        MLProject.CheckForInconsistentCase()
                    End If

                End If

            End If

        Catch ex As Exception

            ShowErrorAndCleanUp(ex, "Unhandled error", True)

        End Try

    End Sub

    Private Sub cmiSyncWithGlobalDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiSyncWithGlobalDatabase.Click

        Try

            ' Without a global database, only the message is shown and nothing is synced.
            If gdb Is Nothing Then
                clsMessage.ShowMessage(MLString.ml_string(867, "Global database not available. Database file or connection string must be configured via the Multi-Language for Visual Studio setup dialog."), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            ElseIf MouseClickNode IsNot Nothing AndAlso IsEnabled(MouseClickNode.NodeType) Then
                Dim MLProject As clsProject = MouseClickNode.MLProject
                Using f As New frmGlobalSyncString()
                    f.SyncSingle(MLProject, MouseClickNode, MLProject.OriginalLanguageID)
                End Using

                StoreDirtyResources(MLProject, True)
            End If

        Catch ex As Exception

            ShowErrorAndCleanUp(ex, "Unhandled error", True)

        End Try

    End Sub

    Private Sub cmiTranslationMemory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiTranslationMemory.Click
        Dim Res As DialogResult
        Dim NewText As String
        Dim MLProject As clsProject
        Dim NewStatus As ITranslation.enumTranslationStatus
        Dim Cancelled As Boolean
        Dim CurrentTranslation As ITranslation

        Try

            If MouseClickNode IsNot Nothing AndAlso MouseClickCell IsNot Nothing AndAlso IsEnabled(MouseClickNode.NodeType) Then

                Res = DialogResult.Cancel
                MLProject = MouseClickNode.MLProject
                NewText = CStr(MouseClickCell.Value)
                CurrentTranslation = MLProject.TranslationStore.TranslationForIDAndLang(MouseClickNode.StringId, MouseClickIetfTag)
                ' With no stored translation, the dialog starts from status tsUnknown.
                If CurrentTranslation Is Nothing Then
                    NewStatus = ITranslation.enumTranslationStatus.tsUnknown
                Else
                    NewStatus = CurrentTranslation.Status
                End If
                Using f As New frmTranslationMemory()
                    Res = f.ShowTranslationMemory(MLProject, MLProject.OriginalLanguage, MouseClickLang, MouseClickNode.OriginalText, NewText, NewStatus)
                End Using
                ' Only OK writes the text and stores resources. Cancel leaves everything
                ' unchanged.
                If Res = DialogResult.OK Then
                    UpdateLanguageString(MouseClickNode, NewText, NewStatus, MLProject.Languages.GetByIetfTag(MouseClickIetfTag), False, enumMultipleUsageBehaviour.ShowDialogForAnyStatus, True, Cancelled)
                    StoreDirtyResources(MLProject, True)
                End If

            End If

        Catch ex As Exception

            ShowErrorAndCleanUp(ex, "Unhandled error", True)

        End Try

    End Sub


    Private Sub ShowControlsLine(ByVal Node As clsLanguageGridRow)

        If IsControls(Node.NodeType) Then
            ' Only control nodes have a designer location to jump to.
            Dim pit As EnvDTE.ProjectItem = Node.MLProject.FormsAndControls.GetPitByInternalName(Node.ComponentName)
            ActivateControlInDesigner(Node.MLProject, pit, Node.FullName)
            ShowToolWindow()
        End If

    End Sub

#End Region

#Region " Advanced Copy "

    ''' <summary>
    ''' Copy OriginalText to TextForUpdate for given nodes depending on copy dialog settings
    ''' </summary>
    Private Sub GetTextsForCopyToCurrent(ByVal Nodes As List(Of clsLanguageGridRow), ByVal PreviewMode As Boolean)
        'We must update the original text to setup missing translations in control tree but if text is the same then no change will be saved...
        Dim PreviewLang As String = Nothing
        Dim trans As ITranslation

        For i As Integer = Nodes.Count - 1 To 0 Step -1
            Dim Node As clsLanguageGridRow = Nodes(i)
            Select Case CopyInfo.SourceSelect
                Case enumCopySelect.ctCurrentText
                    Node.TextForUpdate = Node.OriginalText
                Case enumCopySelect.ctCopyToPreview
                    Node.TextForUpdate = Node.OriginalText

                Case enumCopySelect.ctSelectedLang
                    trans = Node.MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, CopyInfo.SourceLang.IetfTag)
                    If trans Is Nothing Then
                        If PreviewMode Then
                            'Fallback in preview mode
                            PreviewLang = CopyInfo.SourceLang(Node.MLProject)
                            If PreviewLang.Length > 0 Then
                                trans = Node.MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, PreviewLang)
                            End If
                        End If
                    End If
                    If trans Is Nothing Then
                        ' No translation in either lookup clears the text rather than keeping the
                        ' old one.
                        Node.TextForUpdate = ""
                    Else
                        Node.TextForUpdate = trans.Text
                    End If
                ' Other source modes leave TextForUpdate unchanged.
                Case Else
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Copy TextForUpdate to OriginalText for given nodes
    ''' </summary>
    Private Sub CopyUpdateTextToOriginalText(ByVal Nodes As List(Of clsLanguageGridRow))

        For Each Node As clsLanguageGridRow In Nodes
            Node.OriginalText = Node.TextForUpdate
        Next

    End Sub

    Friend Sub CopyToCurrentForControls(ByVal foc As clsFormOrControl, ByVal PreviewMode As Boolean, Optional ByVal StringIDs As ICollection(Of Integer) = Nothing)

        Dim Nodes As New List(Of clsLanguageGridRow)
        Dim MLProject As clsProject = foc.MLProject

        If StringIDs Is Nothing Then
            GetEnabledNodesForComponentInControlsTree(MLProject, foc.InternalName, Nodes)
        Else
            GetEnabledNodesForComponentStringIDsInControlsTree(MLProject, foc.InternalName, StringIDs, Nodes)
        End If
        'Get texts for update
        GetTextsForCopyToCurrent(Nodes, PreviewMode)

        'Update VS window or resx source
        'Allow copy to current source language when using original localizers
        'This replaces current text in the control(s)
        If IsDesignerOpenInLanguage(foc.MainPit, Nothing) Then
            UpdateNodesInDesignerWindow(MLProject, foc.MainPit, Nodes, enumUpdateSource.TextForUpdate, "")
        Else
            Dim CurrentDir As String = Path.GetDirectoryName(foc.MainPit.FileNames(0))
            Dim BaseFilename As String
            If MLProject.WebProject Then
                ' Web projects keep the full file name inside App_LocalResources. For example
                ' "Default.aspx" gives "App_LocalResources\Default.aspx.resx", while a Windows
                ' form "Form1.vb" gives "Form1.resx".
                CurrentDir &= "\App_LocalResources"
                BaseFilename = Path.GetFileName(foc.InternalName)
            Else
                BaseFilename = Path.GetFileNameWithoutExtension(foc.InternalName)
            End If
            Dim resxFilename As String = CurrentDir & "\" & BaseFilename & ".resx"
            Log("Exporting to " & resxFilename)
            MLProject.ResXUtil.ExportSpecificNodesToOriginalResx(resxFilename, foc.InternalName, Nodes)
        End If
        ' In preview mode OriginalText is kept, so the tree still shows the stored original after
        ' the preview.
        If Not PreviewMode Then
            CopyUpdateTextToOriginalText(Nodes)
        End If
        InvalidateNodes(Nodes)

    End Sub

    Friend Sub CopyToCurrentForSource(ByVal cf As clsFile, Optional ByVal StringIDs As ICollection(Of Integer) = Nothing)

        Dim pit As EnvDTE.ProjectItem = cf.Pit
        Dim Nodes As New List(Of clsLanguageGridRow)
        Dim HaveCodeModule As Boolean = False

        'Include all nodes
        If StringIDs Is Nothing Then
            GetEnabledNodesForComponentInSourceTree(cf.MLProject, cf.InternalName, Nodes)
        Else
            GetEnabledNodesForComponentStringIDsInSourceTree(cf.MLProject, cf.InternalName, StringIDs, Nodes)
        End If

        If Nodes.Count > 0 Then

            'Exclude named and non source code nodes
            For Each Node As clsLanguageGridRow In Nodes
                ' A single node that is not a named resource is enough to require editing the code
                ' file.
                If Not IsNamedResourceEnabled(Node.NodeType) Then
                    HaveCodeModule = True
                End If
            Next
            If HaveCodeModule Then

                'Need to update source based on current string ids, not based on current source.
                'Therefore we can't use UpdateSource to get the correct node locations
                CheckOutProjectItem(pit)

                'Get text views
                Using TextWrapper As New TextViewWrapper(pit, False)
                    'Update code
                    If LineNumberCorrectMultiple(Nodes, cf.MLProject, cf.InternalName, TextWrapper, cf, False, Nothing) Then
                        'Get nodes with updated location data
                        Nodes = New List(Of clsLanguageGridRow)
                        If StringIDs Is Nothing Then
                            GetEnabledNodesForComponentInSourceTree(cf.MLProject, cf.InternalName, Nodes)
                        Else
                            GetEnabledNodesForComponentStringIDsInSourceTree(cf.MLProject, cf.InternalName, StringIDs, Nodes)
                        End If
                    End If

                    GetTextsForCopyToCurrent(Nodes, False)

                    UpdateSpecificNodesInSourceCode(cf.MLProject, cf.InternalName, Nodes)

                    CopyUpdateTextToOriginalText(Nodes)

                    TextWrapper.SaveConditional()
                End Using

            Else
                'No module code - don't update language resources
                GetTextsForCopyToCurrent(Nodes, False)
                CopyUpdateTextToOriginalText(Nodes)
            End If
            UpdateScanResultsCache(cf.MLProject, Nodes)
            InvalidateNodes(Nodes)

        End If

    End Sub

    Friend Sub CopyToCurrentForResources(ByVal foc As clsFormOrControl, Optional ByVal StringIDs As ICollection(Of Integer) = Nothing)

        Dim Nodes As New List(Of clsLanguageGridRow)
        Dim MLProject As clsProject = foc.MLProject

        ' Global and ASP.NET Core resource files are written in place. Other components are
        ' redirected to their own resx below.
        Dim FileName As String = foc.MainPit.FileNames(0)
        If StringIDs Is Nothing Then
            GetEnabledNodesForComponentInResourcesTree(MLProject, foc.InternalName, Nodes)
        Else
            GetEnabledNodesForComponentStringIDsInResourcesTree(MLProject, foc.InternalName, StringIDs, Nodes)
        End If

        GetTextsForCopyToCurrent(Nodes, False)

        'Update resx source
        If foc.UiType <> enumFormOrControl.GlobalResourceFile AndAlso foc.UiType <> enumFormOrControl.AspCoreResourceFile Then
            Dim CurrentDir As String = Path.GetDirectoryName(foc.MainPit.FileNames(0))
            Dim BaseFilename As String
            If MLProject.WebProject Then
                CurrentDir &= "\App_LocalResources"
                BaseFilename = Path.GetFileName(foc.InternalName)
            Else
                BaseFilename = Path.GetFileNameWithoutExtension(foc.InternalName)
            End If
            FileName = CurrentDir & "\" & BaseFilename & ".resx"
        End If
        Log("Exporting to " & FileName)
        MLProject.ResXUtil.ExportSpecificNodesToOriginalResx(FileName, foc.InternalName, Nodes)
        CopyUpdateTextToOriginalText(Nodes)
        InvalidateNodes(Nodes)

    End Sub


    Private Sub cmiAdvancedCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmiAdvancedCopy.Click
        Try

            'Open advanced copy of property dialog
            Dim Res As DialogResult
            Dim cf2 As clsFile = Nothing
            Dim Text As String = ""
            Dim ComponentName As String = ""
            Dim StringID As Integer = -1
            Dim MLProject As clsProject = Nothing

            If MouseClickNode IsNot Nothing Then
                Text = MouseClickNode.OriginalText
                ComponentName = MouseClickNode.ComponentName
                StringID = MouseClickNode.StringId
                MLProject = MouseClickNode.MLProject
                ' A file is looked up only when the node names a component.
                If MLProject IsNot Nothing AndAlso ComponentName.Length > 0 Then
                    'Only needed when copying from files
                    cf2 = MLProject.FormsAndControls.Files.FindByInternalName(ComponentName)
                End If
            Else
                ' With no clicked node, the copy works on the pseudo current project, with empty
                ' text and StringID -1.
                MLProject = PseudoCurrentProject()
            End If

            ' CopyInfo must be filled before the dialog. DoCopyOperation reads it afterwards.
            With CopyInfo
                .CurrentTab = CType(Tabber.SelectedIndex, enumTabNumbers)
                .CurrentIndex = MouseClickIndex
                .CurrentNode = MouseClickNode
                .StringID = StringID
                .ComponentName = ComponentName
                .MLProject = MLProject
            End With

            Using f As New frmCopy()
                Res = f.ShowCopyDialog(MLProject, MouseClickLang, Text, StringID, cf2)

                If Res = DialogResult.OK Then
                    'Perform copy
                    DoCopyOperation()
                    StoreDirtyResources(MLProject, True)
                    MLProject.CheckForInconsistentCase()
                End If
            End Using


        Catch ex As Exception

            ShowErrorAndCleanUp(ex, "Unhandled error", True)

        End Try

    End Sub

#End Region

#Region " Goto next missing translation "

    ''' <summary>
    ''' Walks the tree depth-first in display order. Nothing is tested until CurrentNode has been
    ''' passed, and CurrentNode itself is never tested, so the search starts with the row after it.
    ''' CurrentNodeFound is ByRef so that state carries across recursion levels. A row counts as
    ''' missing when it has fewer stored translations than the project has languages. For example, 2
    ''' translations with 3 languages is a hit.
    ''' </summary>
    Private Function FindNextMissingTranslation(ByVal Nodes As TreeGridViewVirtual.TreeGridNodeCollection, ByVal CurrentNode As clsLanguageGridRow, ByRef CurrentNodeFound As Boolean) As clsLanguageGridRow

        Dim Res As clsLanguageGridRow = Nothing

        For Each n As clsLanguageGridRow In Nodes
            If CurrentNodeFound Then
                If IsEnabled(n.NodeType) AndAlso n.MLProject.TranslationStore.CountForId(n.StringId) < n.MLProject.Languages.Count Then
                    'Found it
                    Res = n
                    Exit For
                End If
            Else
                If n Is CurrentNode Then
                    'From here on we look for missing translations
                    CurrentNodeFound = True
                End If
            End If

            If n.Nodes.Count > 0 Then
                Res = FindNextMissingTranslation(n.Nodes, CurrentNode, CurrentNodeFound)
                If Res IsNot Nothing Then
                    Exit For
                End If
            End If
        Next

        Return Res

    End Function

    Private Sub cmiGotoNextMissingTranslation_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmiGotoNextMissingTranslation.Click
        Try
            Dim CurrentNodeFound As Boolean = False
            Dim StartNode As clsLanguageGridRow = MouseClickNode
            If StartNode Is Nothing Then
                ' Falls back to the grid's current row when nothing was right-clicked. If both are
                ' Nothing, the start row is never met, so the search returns Nothing and the "no
                ' more" message is shown.
                StartNode = MouseClickGrid.CurrentNode
            End If
            Dim FoundNode As clsLanguageGridRow = FindNextMissingTranslation(MouseClickGrid.Nodes, StartNode, CurrentNodeFound)

            If FoundNode Is Nothing Then
                clsMessage.ShowMessage(MLString.ml_string(419, "No (more) missing translations found."), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
            Else
                FoundNode.ExpandParent() 'Make sure node is visible (parent is expanded)
                ' ClearSelection has to come before Selected is set, or the old selection remains.
                MouseClickGrid.ClearSelection() 'Needed due to SingleSelectCurrentRowEventEnabled
                FoundNode.Selected = True 'PowerPacks class will set it as the current node and scroll it into view
                EnsureRowVisible(MouseClickGrid, FoundNode.VirtualIndex)  'Needed.
                UsageForm_NodeClicked(FoundNode)
            End If

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

#End Region

End Class
