' Copies text between a string's original text, a chosen language, all languages, and the forms,
' source files and resources of the projects shown in a tool window. It also handles selecting a
' project, applying setup options, removing and adding resource entries, removing string IDs that
' are no longer used, and previewing a language. DoCopyOperation reads its whole request from
' CopyInfo. It then either updates one grid row or walks lists of grid rows, forms and files. For
' HTML pages it passes the work to CopyToCurrentForHTML. The resource and string ID routines keep
' three things in step: the project's stored properties, the resources tree rows, and the
' translation store.
Imports EnvDTE
Imports EnvDTE80
Imports Microsoft.VisualStudio.Shell.Interop
Imports System.ComponentModel.Design
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports TreeGridViewVirtual
Imports Microsoft.VisualStudio.OLE.Interop
Imports System.Web
Imports MultiLangUtil
Imports MultiLang.clsTranslationStoreEditor
Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Handles a single row when Scope1 is csSingleText and every other scope in bulk. SourceSelect
    ''' chooses where the text comes from. DestSelect chooses where it goes. Scope1 and Scope2
    ''' choose which rows, forms or files are included. Both language checks run before any change
    ''' is made, so a rejected request leaves everything untouched.
    ''' </summary>
    Private Sub DoCopyOperation()
        Dim bUserCancelled As Boolean = False
        Dim Original As String = Nothing
        Dim EditStatus As ITranslation.enumTranslationStatus = ITranslation.enumTranslationStatus.tsUnknown
        ClearCompareToResXMode()
        ' SourceLang.IetfTag is read later in both the single-row path and the bulk path, so a
        ' missing source language has to be rejected here before anything is dereferenced.
        If CopyInfo.SourceSelect = enumCopySelect.ctSelectedLang AndAlso CopyInfo.SourceLang Is Nothing Then
            clsMessage.ShowMessage("Internal error in copy operation." & vbNewLine & _
                       "Copy from ""Selected Language"" was specified, but no language was selected.", _
                       System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)
            Exit Sub
        End If
        ' DestLang is passed straight to UpdateLanguageString, so the same check is made for the
        ' destination.
        If CopyInfo.DestSelect = enumCopySelect.ctSelectedLang AndAlso CopyInfo.DestLang Is Nothing Then
            clsMessage.ShowMessage("Internal error in copy operation." & vbNewLine & _
                       "Copy to ""Selected Language"" was specifued, but no language was selected.", _
                       System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)
            Exit Sub
        End If

        ' The single-row path uses CopyInfo.CurrentNode and CopyInfo.StringID. It does not disable
        ' the interface or show progress.
        If CopyInfo.Scope1 = enumCopyScope.csSingleText Then
            ' A single node has been selected:

            ' First get the original from the source
            Select Case CopyInfo.SourceSelect
                ' Preview as a source is treated like the current text: the row's original text is
                ' used, with status tsOriginalText.
                Case enumCopySelect.ctCurrentText, enumCopySelect.ctCopyToPreview
                    Original = CopyInfo.CurrentNode.OriginalText
                    EditStatus = ITranslation.enumTranslationStatus.tsOriginalText
                Case enumCopySelect.ctSelectedLang
                    ' If the store has no translation for this ID in the source language, Original
                    ' stays Nothing and EditStatus stays tsUnknown, as they were initialised
                    ' above, and both are handed to the destination as they are.
                    Dim Trans As ITranslation = CopyInfo.MLProject.TranslationStore.TranslationForIDAndLang(CopyInfo.StringID, CopyInfo.SourceLang.IetfTag)
                    If Not Trans Is Nothing Then
                        Original = Trans.Text
                        EditStatus = Trans.Status
                    End If
                Case enumCopySelect.ctAllLanguages
                    ' There is no handler in this branch, so the raised error passes to the caller
                    ' of DoCopyOperation.
                    Err.Raise(513, Nothing, MLString.ml_string(294, "Cannot copy FROM All Languages"))
                Case enumCopySelect.ctResources
                    Err.Raise(513, Nothing, "Oops! Copy from resources not yet implemented")
            End Select

            Select Case CopyInfo.DestSelect
                Case enumCopySelect.ctCurrentText, enumCopySelect.ctCopyToPreview
                    ' Single-row updates pass False in the argument position where the bulk loop
                    ' below passes True.
                    UpdateOriginalString(CopyInfo.CurrentNode, Original, False, bUserCancelled)
                Case enumCopySelect.ctSelectedLang
                    UpdateLanguageString(CopyInfo.CurrentNode, Original, EditStatus, CopyInfo.DestLang, _
                                         False, enumMultipleUsageBehaviour.ShowDialogForAnyStatus, False, bUserCancelled)
                Case enumCopySelect.ctAllLanguages
                    UpdateAllLanguageString(CopyInfo.CurrentNode, Original, EditStatus, _
                                        False, bUserCancelled)

                ' A resources destination makes no change for a single row.
                Case enumCopySelect.ctResources
            End Select
        Else
            ' The Finally block restores the project list and re-enables the interface. In VB it
            ' also runs on every Exit Sub inside this Try, so cancelling or failing part way still
            ' leaves the window usable.
            Try
                EnableUserInterface(False, True)
                ShowProgressBar()
                ' ApplyToAll is shared state, so it is reset on every bulk run and a value left by
                ' an earlier run is not reused. It becomes True only for a whole project with
                ' every search mode.
                MultiUseInfo.ApplyToAll = False
                If CopyInfo.Scope1 = enumCopyScope.csProject AndAlso CopyInfo.Scope2 = enumSearchMode.smAll Then
                    MultiUseInfo.ApplyToAll = True
                End If
                ' Only the two language destinations work row by row. Current text and preview
                ' write into forms and files. A resources destination has no case here, so a bulk
                ' request of that kind changes nothing.
                Select Case CopyInfo.DestSelect
                    Case enumCopySelect.ctSelectedLang, enumCopySelect.ctAllLanguages
                        ' Use nodes:
                        Dim AllNodes As List(Of clsLanguageGridRow) = GetNodesForCopyOperation()
                        ' Several grid rows can share one string ID, and only the first row seen
                        ' for each ID is copied. For example, rows with IDs 7, 12 and 7 give two
                        ' updates. The progress bar still advances three times, so it ends at
                        ' AllNodes.Count.
                        Dim CopiedIDs As New Wintellect.PowerCollections.OrderedSet(Of Integer)
                        InitProgressBar(AllNodes.Count, MLString.ml_string(1215, "Copying strings"))
                        For Each Node As clsLanguageGridRow In AllNodes
                            If Not CopiedIDs.Contains(Node.StringId) Then
                                CopiedIDs.Add(Node.StringId)
                                ' Original and EditStatus are reused across iterations. This flag
                                ' stops a row whose source language has no translation from being
                                ' written with the text left over from the previous ID.
                                Dim IsMissingFromSource As Boolean = False
                                Select Case CopyInfo.SourceSelect
                                    Case enumCopySelect.ctCurrentText, enumCopySelect.ctCopyToPreview
                                        Original = Node.OriginalText
                                        EditStatus = ITranslation.enumTranslationStatus.tsOriginalText

                                    Case enumCopySelect.ctSelectedLang
                                        Dim trans As ITranslation = Node.MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, CopyInfo.SourceLang.IetfTag)
                                        If trans Is Nothing Then
                                            'Does not have translation in source language
                                            IsMissingFromSource = True
                                        Else
                                            Original = trans.Text
                                            EditStatus = trans.Status
                                        End If

                                    ' These source choices end the whole run at the first new ID
                                    ' and show a message. The Finally block still restores the
                                    ' interface.
                                    Case enumCopySelect.ctAllLanguages
                                        clsMessage.ShowMessage(MLString.ml_string(294, "Cannot copy FROM All Languages"),
                                                        MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                                        Exit Sub
                                    Case enumCopySelect.ctResources
                                        clsMessage.ShowMessage("Oops! Copy from resources not yet implemented",
                        MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                                        Exit Sub
                                    ' Any other source value also ends the run without copying.
                                    Case Else
                                        Exit Sub
                                End Select

                                If Not IsMissingFromSource Then
                                    Select Case CopyInfo.DestSelect
                                        Case enumCopySelect.ctSelectedLang
                                            UpdateLanguageString(Node, Original, EditStatus, CopyInfo.DestLang, _
                                                 True, enumMultipleUsageBehaviour.ShowDialogForAnyStatus, False, bUserCancelled)
                                            ' The store collects each dirty form's rows itself, not only this last string's.
                                            DirtyNodes = Nothing
                                        Case enumCopySelect.ctAllLanguages
                                            UpdateAllLanguageString(Node, Original, EditStatus, _
                                        True, bUserCancelled)
                                    End Select
                                    ' A cancel chosen in a dialog during the update stops the loop
                                    ' at this row. No further IDs are visited.
                                    If bUserCancelled Then
                                        Exit Sub
                                    End If
                                End If
                            End If
                            IncrementProgressBar()
                        Next
                    ' For current text, Scope2 picks controls, source code, additional resources,
                    ' or all three. With smAll the three passes run one after another, and each
                    ' one restarts the progress bar with its own count and caption.
                    Case enumCopySelect.ctCurrentText
                        ' Scope1 builds the list. csComponent adds the one form found by
                        ' ComponentName, or nothing if none matches. csProject adds every form of
                        ' CopyInfo.MLProject. csSolution adds the forms of every active project.
                        If CopyInfo.Scope2 = enumSearchMode.smControls OrElse _
                            CopyInfo.Scope2 = enumSearchMode.smAll Then
                            Dim AllForms As New List(Of clsFormOrControl)
                            Select Case CopyInfo.Scope1
                                Case enumCopyScope.csComponent
                                    Dim foc As clsFormOrControl = CopyInfo.MLProject.FormsAndControls.FindByInternalName(CopyInfo.ComponentName)
                                    If foc IsNot Nothing Then
                                        AllForms.Add(foc)
                                    End If
                                Case enumCopyScope.csProject
                                    AllForms.AddRange(CopyInfo.MLProject.FormsAndControls)
                                Case enumCopyScope.csSolution
                                    For Each Prj As clsProject In ActiveProjects
                                        AllForms.AddRange(Prj.FormsAndControls)
                                    Next
                            End Select
                            SetLocalizableFacs(AllForms) 'Means does the file have a native resource file, so only do this once, not for every form

                            InitProgressBar(AllForms.Count, MLString.ml_string(1217, "Copying strings to properties"))
                            For Each foc As clsFormOrControl In AllForms
                                ' Web projects go through the HTML routine with preview off.
                                ' Others go through CopyToCurrentForControls. Passing Nothing for
                                ' the string IDs means every enabled row of the form is included.
                                If foc.MLProject.WebProject Then
                                    CopyToCurrentForHTML(foc, False, Nothing)
                                Else
                                    CopyToCurrentForControls(foc, False, Nothing)
                                End If
                                IncrementProgressBar()
                            Next
                        End If
                        If CopyInfo.Scope2 = enumSearchMode.smSourceCode OrElse _
                            CopyInfo.Scope2 = enumSearchMode.smAll Then
                            Dim All As New List(Of clsFile)
                            Select Case CopyInfo.Scope1
                                Case enumCopyScope.csComponent
                                    ' For source code, the component is looked up in the Files
                                    ' collection rather than in the forms list.
                                    Dim file As clsFile = CopyInfo.MLProject.FormsAndControls.Files.FindByInternalName(CopyInfo.ComponentName)
                                    If file IsNot Nothing Then
                                        All.Add(file)
                                    End If
                                Case enumCopyScope.csProject
                                    All.AddRange(CopyInfo.MLProject.FormsAndControls.Files)
                                Case enumCopyScope.csSolution
                                    For Each Prj As clsProject In ActiveProjects
                                        All.AddRange(Prj.FormsAndControls.Files)
                                    Next
                            End Select
                            InitProgressBar(All.Count, MLString.ml_string(1218, "Copying strings to the source code"))
                            For Each file As clsFile In All
                                ' Nothing for the string IDs again means no filtering by ID.
                                CopyToCurrentForSource(file, Nothing)
                                IncrementProgressBar()
                            Next
                        End If
                        If CopyInfo.Scope2 = enumSearchMode.smAdditionalResources OrElse _
                        CopyInfo.Scope2 = enumSearchMode.smAll Then
                            Dim All As New List(Of clsFormOrControl)
                            Select Case CopyInfo.Scope1
                                Case enumCopyScope.csComponent
                                    Dim foc As clsFormOrControl = CopyInfo.MLProject.FormsAndControls.FindByInternalName(CopyInfo.ComponentName)
                                    If foc IsNot Nothing Then
                                        All.Add(foc)
                                    End If
                                Case enumCopyScope.csProject
                                    All.AddRange(CopyInfo.MLProject.FormsAndControls)
                                Case enumCopyScope.csSolution
                                    For Each Prj As clsProject In ActiveProjects
                                        All.AddRange(Prj.FormsAndControls)
                                    Next
                            End Select

                            InitProgressBar(All.Count, MLString.ml_string(1364, "Copying strings to additional resources"))
                            For Each foc As clsFormOrControl In All
                                ' Each form in the list is handed to CopyToCurrentForResources in
                                ' turn, one progress step per form.
                                CopyToCurrentForResources(foc, Nothing)
                                IncrementProgressBar()
                            Next
                        End If

                    ' Preview handles only the controls scope. Requests for source code or
                    ' additional resources alone do nothing here.
                    Case enumCopySelect.ctCopyToPreview
                        If CopyInfo.Scope2 = enumSearchMode.smControls OrElse _
                            CopyInfo.Scope2 = enumSearchMode.smAll Then
                            Dim AllForms As New List(Of clsFormOrControl)
                            Select Case CopyInfo.Scope1
                                Case enumCopyScope.csComponent
                                    Dim foc As clsFormOrControl = CopyInfo.MLProject.FormsAndControls.FindByInternalName(CopyInfo.ComponentName)
                                    If foc IsNot Nothing Then
                                        AllForms.Add(foc)
                                    End If
                                Case enumCopyScope.csProject
                                    AllForms.AddRange(CopyInfo.MLProject.FormsAndControls)
                                Case enumCopyScope.csSolution
                                    For Each Prj As clsProject In ActiveProjects
                                        AllForms.AddRange(Prj.FormsAndControls)
                                    Next
                            End Select

                            InitProgressBar(AllForms.Count, MLString.ml_string(1217, "Copying strings to properties"))
                            For Each foc As clsFormOrControl In AllForms
                                If foc.MLProject.WebProject Then
                                    ' Web forms are rewritten by the HTML routine with PreviewMode
                                    ' True, so the rows' original text is not changed.
                                    CopyToCurrentForHTML(foc, True, Nothing)
                                Else
                                    Dim CtlNodes As New List(Of clsLanguageGridRow)
                                    ' Non-web forms are not written to disk. Their enabled rows
                                    ' are pushed into the designer window instead.
                                    GetEnabledNodesForComponentInControlsTree(foc.MLProject, foc.InternalName, CtlNodes)
                                    ' The source choice decides whether the designer shows
                                    ' original text or the source language's text. Any other
                                    ' source value leaves the designer as it was, but progress
                                    ' still advances.
                                    Select Case CopyInfo.SourceSelect
                                        Case enumCopySelect.ctCurrentText, enumCopySelect.ctCopyToPreview
                                            UpdateNodesInDesignerWindow(foc.MLProject, foc.MainPit, CtlNodes, enumUpdateSource.OriginalText, "")
                                        Case enumCopySelect.ctSelectedLang
                                            UpdateNodesInDesignerWindow(foc.MLProject, foc.MainPit, CtlNodes, enumUpdateSource.Language, CopyInfo.SourceLang.IetfTag)
                                    End Select
                                End If
                                IncrementProgressBar()
                            Next
                        End If
                End Select
            Finally
                ShowProjectsList()
                EnableUserInterface(True, True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Acts only on .aspx, .ascx and .master items, and only when the source is current text or
    ''' preview; a selected-language source falls into an empty case. The file is rescanned, and its
    ''' enabled rows are gathered, either all of them or only those whose IDs are in StringIDs.
    ''' Their replacement texts are then spliced into the full page text, which is finally written
    ''' to the text view.
    ''' </summary>
    Friend Sub CopyToCurrentForHTML(foc As clsFormOrControl, PreviewMode As Boolean, Optional StringIDs As ICollection(Of Integer) = Nothing)
        Dim CtlNodes As New List(Of clsLanguageGridRow)
        Dim ProjItem As ProjectItem = foc.MainPit
        Dim strExtension As String = DotExtension(ProjItem)
        If strExtension = ".aspx" OrElse strExtension = ".ascx" OrElse strExtension = ".master" Then
            Select Case CopyInfo.SourceSelect
                Case enumCopySelect.ctCurrentText, enumCopySelect.ctCopyToPreview
                    Using txtView As New TextViewWrapper(ProjItem, False)
                        ' The full text is read straight after the rescan so that the offsets held
                        ' in each row's HtmlStringInfo refer to this exact text.
                        Dim HtmlGrid As clsLanguageGridRow = RescanSingleHtmlFile(foc, enumProgress.WithoutProgress)
                        Dim strNewText As String = HtmlParser.FullText
                        If StringIDs Is Nothing Then
                            GetEnabledNodes(HtmlGrid, CtlNodes)
                        Else
                            GetEnabledNodesForStringIDs(HtmlGrid.Nodes, StringIDs, CtlNodes)
                        End If
                        ' Fills in each row's TextForUpdate, which the loop below inserts into the
                        ' page.
                        GetTextsForCopyToCurrent(CtlNodes, PreviewMode)
                        ' Replacing from the end of the text backwards keeps earlier offsets
                        ' valid. With strings at offsets 10 (length 5) and 40 (length 3), the one
                        ' at 40 is replaced first. If 10 went first with 9 new characters, the
                        ' string at 40 would have moved to 44.
                        CtlNodes.Sort(AddressOf clsLanguageGridRow.CompareInnerPosDescending2)
                        For Each CurrentLanguageNode As clsLanguageGridRow In CtlNodes
                            If IsAsp(CurrentLanguageNode.NodeType) Then
                                Dim HtmlStringInfo As HtmlStringInfo = DirectCast(CurrentLanguageNode.AssociatedObject, HtmlStringInfo)
                                ' Markup text is HTML-encoded before insertion, so for example "<"
                                ' is written as "&lt;".
                                Dim strNewToInsert As String = HttpUtility.HtmlEncode(CurrentLanguageNode.TextForUpdate)
                                strNewText = strNewText.Remove(HtmlStringInfo.InnerPosOffset, HtmlStringInfo.InnerLen)
                                strNewText = strNewText.Insert(HtmlStringInfo.InnerPosOffset, strNewToInsert)
                            ElseIf IsAspScript(CurrentLanguageNode.NodeType) Then
                                ' QuickUpdateString works on the text view, not on the string. The
                                ' current text is therefore pushed into the view first and read
                                ' back afterwards, keeping both copies identical for the next row.
                                txtView.FullText = strNewText
                                DirectCast(CurrentLanguageNode.AssociatedObject, SubStringInfo).QuickUpdateString(CurrentLanguageNode.TextForUpdate, txtView, foc.MLProject.ProgrammingLanguage)
                                strNewText = txtView.FullText
                            End If
                        Next
                        ' Only outside preview mode are the updated rows passed to
                        ' CopyUpdateTextToOriginalText.
                        If Not PreviewMode Then
                            CopyUpdateTextToOriginalText(CtlNodes)
                        End If
                        ' The text view holds the final text before SaveConditional is called.
                        txtView.FullText = strNewText
                        txtView.SaveConditional()
                    End Using
                Case enumCopySelect.ctSelectedLang
            End Select
        End If
    End Sub

#Region "Command Handlers"

    ''' <summary>
    ''' Offers only the clsProject entries of the project combo box and skips any other items. On
    ''' OK, the project returned by the dialog becomes the combo box's selection.
    ''' </summary>
    Private Sub ShowSelectProjectDialog()
        Dim ProjectList As New List(Of clsProject)
        For i As Integer = 0 To cboProjects.Items.Count - 1
            Dim Prj As clsProject = TryCast(cboProjects.Items(i), clsProject)
            If Prj IsNot Nothing Then
                ProjectList.Add(Prj)
            End If
        Next
        Using frm As New frmSelectProject
            Dim SelectedProject As clsProject = Nothing
            If frm.ShowSelectProjectDialog(ProjectList, SelectedProject) = DialogResult.OK Then
                cboProjects.SelectedItem = SelectedProject
            End If
        End Using
    End Sub

    Private Sub ShowOrHideResourceTab()
    End Sub

    Private Sub InitAccordingToSetupOptions()
        If AddInSettings.UseMicrosoftTranslator Then
            ' A background test is started only when the status shows no result yet. Any other
            ' status keeps the result of an earlier test.
            If MTStatus = enumMtStatus.mtCheckRequired OrElse MTStatus = enumMtStatus.mtOptionNotSelected Then
                bwTestMicrosoftTranslator.RunWorkerAsync()
            End If
        Else
            ' Turning a translator off in the settings resets its status, so turning it on again
            ' starts a fresh test.
            MTStatus = enumMtStatus.mtOptionNotSelected
        End If

        If AddInSettings.UseGoogleTranslator Then
            If GTStatus = enumMtStatus.mtCheckRequired OrElse GTStatus = enumMtStatus.mtOptionNotSelected Then
                bwTestGoogleTranslator.RunWorkerAsync()
            End If
        Else
            GTStatus = enumMtStatus.mtOptionNotSelected
        End If

        HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        ShowOrHideResourceTab()

        GetTextEditorColours()
        SetupColours()
        Dim NeedRefresh As Boolean = False
        ' With no active project the grids are left alone. The new settings take effect when
        ' columns are next built.
        If ActiveProjects.Count > 0 Then

            ' gCommentCol is the position of the comment column. Every combination where the
            ' current position no longer matches the settings forces a rebuild. For example, a
            ' value of 4 with comments on and CommentInLastColumn set to Right rebuilds the
            ' columns.
            Select Case gCommentCol
                Case -1
                    ' Setup has not been called
                    If AddInSettings.ShowCommentColumn Then
                        NeedRefresh = True
                    End If
                Case 4
                    ' Covers two cases:
                    ' Comments disabled, but previously enabled with added column at end
                    ' When having last column selected changes it from not present to present (or viceversa)
                    If AddInSettings.ShowCommentColumn = False Then
                        NeedRefresh = True
                    ElseIf AddInSettings.CommentInLastColumn = clsAddInSettings.LeftOrRight.Right Then
                        NeedRefresh = True
                    End If
                Case Else
                    ' Two cases:
                    'From disabled to enabled at beginning 
                    'From enabled at end to enabled beginning
                    If AddInSettings.ShowCommentColumn = False Then
                        NeedRefresh = True
                    ElseIf AddInSettings.CommentInLastColumn = clsAddInSettings.LeftOrRight.Left Then
                        NeedRefresh = True
                    End If
            End Select

            If NeedRefresh Then
                ' Column may have been added and/or removed:
                InitLanguageColumns(Nothing)
            Else
                ' When the column layout still matches, the three grids are only repainted, so the
                ' colours set above are drawn.
                tgvControls.Refresh()
                tgvSource.Refresh()
                tgvResources.Refresh()
            End If
        End If 'else no project active so doesn't matter yet
    End Sub

    ''' <summary>
    ''' Removes a named resource only when no row in the source tree or the controls tree still uses
    ''' ResourceName. It removes, in order: the stored project property (saved at once), the
    ''' resources-tree row together with the named-resource form's resource, and the namespace map
    ''' entry. An empty or Nothing name does nothing.
    ''' </summary>
    Private Sub RemoveNamedResourceIfUnused(MLProject As clsProject, ResourceName As String)
        If String.IsNullOrEmpty(ResourceName) = False Then
            Dim NodeList As New List(Of clsLanguageGridRow)
            GetNodesForNamedResource(MLProject.RootNodeSource.Nodes, NodeList, ResourceName)
            GetNodesForNamedResource(MLProject.RootNodeControls.Nodes, NodeList, ResourceName)
            If NodeList.Count = 0 Then
                MLProject.ProjectInfo.RemoveSingleProperty(MLProject.FileForNamedResources, ResourceName)
                MLProject.ProjectInfo.SaveProperties()
                Dim ResourceNode As clsLanguageGridRow = FindComponentInResourcesTreeByInternalName(MLProject, MLProject.FileForNamedResources)
                If ResourceNode IsNot Nothing Then
                    ' The tree row and the form resource are deleted only when both the file node
                    ' and a row with that full name are found. The namespace map is cleaned up
                    ' either way.
                    Dim CurrentNode As clsLanguageGridRow = FindNodeWithFullNameRecursive(ResourceNode.Nodes, ResourceName)
                    If CurrentNode IsNot Nothing Then
                        ResourceNode.Nodes.Remove(CurrentNode)
                        Dim NamedResourceFOC As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(MLProject.FileForNamedResources)
                        If NamedResourceFOC IsNot Nothing Then
                            NamedResourceFOC.DeleteResource(CurrentNode.Name)
                        End If
                    End If
                End If
                ' The map has two levels: namespace key, then resource name, then
                ' clsResourceString. Only the entry under the named-resource namespace key is
                ' removed.
                Dim dsKey As Dictionary(Of String, Dictionary(Of String, clsResourceString)) = MLProject.NamespaceResourceMap
                Dim dsNameSpace As Dictionary(Of String, clsResourceString)
                Dim strNameSpace As String = MLProject.KeyForNamespaceForNamedResources
                If dsKey.ContainsKey(strNameSpace) Then
                    dsNameSpace = dsKey(strNameSpace)
                    If dsNameSpace.ContainsKey(ResourceName) Then
                        dsNameSpace.Remove(ResourceName)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Undoes a local form resource. It works only when the row's form has a local resource file.
    ''' The stored property is removed and saved, then the resources-tree row whose Name matches,
    ''' then the form's resource. The TryCast result is used directly, so the row is expected to be
    ''' a clsControlsNodeBase.
    ''' </summary>
    Private Sub RemoveWindowsFormsLocalResource(ControlsNode As clsLanguageGridRow)
        Dim foc As clsFormOrControl = ControlsNode.File.ParentFOC
        Dim MLProject As clsProject = ControlsNode.MLProject
        If foc IsNot Nothing AndAlso foc.LocalResourceFile IsNot Nothing Then
            Dim ResourceName As String = TryCast(ControlsNode, clsControlsNodeBase).ResourceName
            MLProject.ProjectInfo.RemoveSingleProperty(foc.LocalResourceFile.InternalName, ResourceName)
            MLProject.ProjectInfo.SaveProperties()
            Dim FileNode As clsLanguageGridRow = FindComponentInResourcesTreeByRelativeName(MLProject, foc.LocalResourceFile.RelativePath)
            If FileNode IsNot Nothing Then
                ' Only direct children of the file node are searched, and they are matched by
                ' Name.
                Dim ResourceNode As TreeGridNode = FileNode.Nodes.FirstOrDefault(
                                Function(nd As TreeGridNode)
                                    Dim ResourceRow As clsLanguageGridRow = TryCast(nd, clsLanguageGridRow)
                                    Return ResourceRow IsNot Nothing AndAlso ResourceRow.Name = ResourceName
                                End Function)
                If ResourceNode IsNot Nothing Then
                    FileNode.Nodes.Remove(ResourceNode)
                    foc.DeleteResource(ResourceName)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Makes sure the row's form has a local resource file, a resources-tree node for that file,
    ''' and a resource row for this control. Each one is created when missing. The resource row is
    ''' then refreshed from the control's row on every call.
    ''' </summary>
    Private Sub AddWindowsFormsLocalResource(ControlsNode As clsLanguageGridRow)
        Dim foc As clsFormOrControl = ControlsNode.File.ParentFOC
        Dim MLProject As clsProject = ControlsNode.MLProject
        If foc IsNot Nothing Then
            Dim LocalResourceFile As clsFile = foc.LocalResourceFile
            Dim FileNode As clsLanguageGridRow
            If LocalResourceFile Is Nothing Then
                ' Create resource file if it doesn't exist
                Dim strFile As String = foc.MainFile.FullPath
                ' The new file sits beside the form's main file, with the same base name. For
                ' example, Main.vb gives Main.resx in the same folder.
                Dim strResourceFile As String = Path.GetDirectoryName(strFile)
                Dim strFileNoExt As String = Path.GetFileNameWithoutExtension(strFile)
                strFileNoExt &= ".resx"
                strResourceFile = Path.Combine(strResourceFile, strFileNoExt)
                ' An empty resource file is written to disk before it is added to the project, so
                ' the project item points at an existing file.
                Using objWriter As New Resources.ResXResourceWriter(strResourceFile)
                    objWriter.OpenIfEmpty()
                    objWriter.Generate()
                    objWriter.Close() 'Safe
                End Using
                Dim resourceItem As ProjectItem = MLProject.ResXUtil.AddResxFileToProject(MLProject.Project.ProjectItems, strResourceFile)
                LocalResourceFile = New clsFile(MLProject, resourceItem)
                MLProject.FormsAndControls.Files.Add(LocalResourceFile)
                ' Registering the new file in Files and linking it to the form makes later calls
                ' take the branch for an existing file.
                foc.LocalResourceFile = LocalResourceFile

                FileNode = New clsLanguageGridRow(enumNodeType.ntComponent, MLProject, LocalResourceFile.InternalName, LocalResourceFile.InternalName, LocalResourceFile, Nothing)
                FileNode.ImageIndex = clsLanguageGridRow.ImageIndexOfType(FileNode.NodeType)
                modNewGridsUtil.InsertNodeAlphabetically(MLProject.RootNodeResources.Nodes, FileNode)
            Else
                ' File exists
                FileNode = FindComponentInResourcesTreeByRelativeName(MLProject, LocalResourceFile.RelativePath)
                ' The file may exist without a tree node. In that case a node is created and
                ' inserted in alphabetical order among the resources roots.
                If FileNode Is Nothing Then
                    FileNode = New clsLanguageGridRow(enumNodeType.ntComponent, MLProject, LocalResourceFile.InternalName, LocalResourceFile.InternalName, LocalResourceFile, Nothing)
                    FileNode.ImageIndex = clsLanguageGridRow.ImageIndexOfType(FileNode.NodeType)
                    modNewGridsUtil.InsertNodeAlphabetically(MLProject.RootNodeResources.Nodes, FileNode)
                End If
            End If
            Dim ResourceName As String = TryCast(ControlsNode, clsControlsNodeBase).ResourceName

            Dim ResourceRow As clsLanguageGridRow = DirectCast(FileNode.Nodes.FirstOrDefault(
                        Function(nd As TreeGridNode)
                            Dim ResourceNode As clsLanguageGridRow = TryCast(nd, clsLanguageGridRow)
                            Return ResourceNode IsNot Nothing AndAlso ResourceNode.Name = ResourceName
                        End Function), clsLanguageGridRow)
            ' An existing row with the same name is reused, so calling this again does not add
            ' duplicates.
            If ResourceRow Is Nothing Then
                ' Create row if it doesn't exist
                ResourceRow = New clsWindowsFormsResourceRow(enumNodeType.ntNamedResourceRequired, MLProject, ResourceName, LocalResourceFile.InternalName, LocalResourceFile)
                FileNode.Nodes.Add(ResourceRow)
            End If
            ' Refresh row
            ResourceRow.OriginalText = ControlsNode.OriginalText
            ResourceRow.StringId = ControlsNode.StringId
            ResourceRow.IsHidden = False
            ResourceRow.FullName = ResourceName
            ResourceRow.NodeType = enumNodeType.ntNamedResourceRequired
            ResourceRow.InvalidateRow()
        End If
    End Sub

    ''' <summary>
    ''' Acts only when no row uses the ID. With Strict the ID is always deleted. Without it, the ID
    ''' is deleted only when the store's CountForId returns 0 or 1. For example, non-strict with a
    ''' count of 3 keeps the ID, but the grid is still updated below.
    ''' </summary>
    Private Sub RemoveStringIdIfUnused(TransStore As ITranslationStore, StringID As Integer, Strict As Boolean)
        ' As StringIDs have been re-used, before deleting a string ID it must be checked that it is not used in any of the projects using this database.
        Dim bExplicitDelete As Boolean = Strict
        If GetUsageCount(TransStore, StringID) = 0 Then
            If Not Strict AndAlso TransStore.CountForId(StringID) <= 1 Then
                bExplicitDelete = True
            End If
            If bExplicitDelete Then
                Dim ID As IStringID = TransStore.GetStringID(StringID)
                If ID IsNot Nothing Then
                    TransStore.RemoveStringID(ID)
                End If
            End If
            ' Could no longer be hidden, not hidden, in which case need to update the grid:
            UnusedStringIdRemoved(TransStore, StringID)
        End If
    End Sub

    ''' <summary>
    ''' Collects translatable rows from all three trees of every active project that uses this same
    ''' store object. Any disabled row still holding the ID has its StringId reset to -1 and is
    ''' repainted.
    ''' </summary>
    Private Sub UnusedStringIdRemoved(TransStore As ITranslationStore, EditedStringID As Integer)
        Dim AllNodes As New List(Of clsLanguageGridRow)
        For Each PrjLoop As clsProject In ActiveProjects
            If PrjLoop.TranslationStore Is TransStore Then
                GetTranslatableNodes(PrjLoop.RootNodeControls.Nodes, AllNodes)
                GetTranslatableNodes(PrjLoop.RootNodeSource.Nodes, AllNodes)
                GetTranslatableNodes(PrjLoop.RootNodeResources.Nodes, AllNodes)
            End If
        Next
        For Each CurrentNode As clsLanguageGridRow In AllNodes
            If IsTranslatableDisabled(CurrentNode.NodeType) AndAlso CurrentNode.StringId = EditedStringID Then
                CurrentNode.StringId = -1
                CurrentNode.InvalidateRow()
            End If
        Next
    End Sub

#End Region

#Region "Languages Grid"

    ''' <summary>
    ''' Applies the chosen language to the preview. Web projects and projects with alternative
    ''' support use PreviewLanguageByCopy. Other projects set the Language property of the active
    ''' designer's root component. Any exception is reported through ShowErrorAndCleanUp.
    ''' </summary>
    Private Sub cboLangauges_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboLangauges.SelectedIndexChanged
        ' Change the preview window to display the currently selected language.
        Try
            ' While bInternalUpdate is True the handler does nothing, so selection changes made
            ' while it is set do not run this logic again. The inner Finally clears the flag even
            ' when an error occurs.
            If bInternalUpdate = False Then
                Try
                    bInternalUpdate = True
                    If ActiveFoc Is Nothing Then
                        cboLangauges.Enabled = False
                    Else
                        Dim MLProject As clsProject = ActiveFoc.MLProject
                        If MLProject Is Nothing Then
                            cboLangauges.Enabled = False
                        Else
                            Dim SelectedMyCulture As MyCultureInfo = DirectCast(cboLangauges.SelectedItem, MyCultureInfo)
                            Dim NewCulture As CultureInfo
                            ' The invariant-culture entry is passed to the designer as Nothing
                            ' rather than as a culture object.
                            If SelectedMyCulture.CultureInfo.Equals(CultureInfo.InvariantCulture) Then
                                NewCulture = Nothing
                            Else
                                NewCulture = SelectedMyCulture.CultureInfo
                            End If

                            If MLProject.WebProject OrElse MLProject.AlternativeSupport Then
                                ' Copy untranslated strings into selected language

                                PreviewLanguageByCopy(SelectedMyCulture)
                            Else
                                If iActiveDesigner Is Nothing Then
                                    Log("iActiveDesigner Is Nothing in cboLangauges_SelectedIndexChanged")
                                Else
                                    Dim Comp As Object = iActiveDesigner.RootComponent
                                    If Comp Is Nothing Then
                                        Log("iActiveDesigner.RootComponent Is Nothing in cboLangauges_SelectedIndexChanged")
                                    Else
                                        ' The Language property is found at run time through
                                        ' TypeDescriptor, because the root component's type is not
                                        ' known here. Each missing piece along the way is logged
                                        ' instead of raising an error.
                                        Dim pd As PropertyDescriptor = TypeDescriptor.GetProperties(Comp)("Language")
                                        If pd Is Nothing Then
                                            Log("Root component of designer window does not have a Language property.")
                                        Else
                                            pd.SetValue(Comp, NewCulture)
                                        End If
                                    End If
                                End If
                            End If

                        End If
                    End If
                Finally
                    bInternalUpdate = False
                End Try
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

#End Region

End Class
