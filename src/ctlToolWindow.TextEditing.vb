' Handles the tool window's context-menu actions on the resource, control and source trees
' (deleting a resource, ignoring or un-ignoring components, rescanning one component) and applies
' edited text to strings: the original text, one translation, a copy to every language, or removal
' of a translation. The edit methods share the DirtyNodes field. GetNodesForStringIdWithLineCheck
' fills it with every row using the edited string id, CheckForMultipleUse2 may narrow it or
' cancel, and then the text is stored and pushed into designers, source files and resx files
' before the rows are repainted. The menu handlers read the clicked row from MouseClickNode and
' the grid from MouseClickGrid. The parameterless UpdateOriginalStringDirtyNodes relies on
' TextForUpdate having been set on each dirty row first.
Imports EnvDTE
Imports EnvDTE80
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop
Imports System.ComponentModel.Design
Imports System.IO
Imports MultiLang.modNewGridsUtil
Imports MultiLang.modGlobal
Imports System.Runtime.InteropServices

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

#Region "Context Menu for Resources Tree, Delete Resource"
    ''' <summary>
    ''' Deletes the clicked resource row. Its stored property is removed and saved first, then the
    ''' resource itself is removed. The parent is captured beforehand because the row is detached
    ''' from it at the end.
    ''' </summary>
    Private Sub cmiDeleteResource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiDeleteResource.Click
        Try
            Dim MyProject As clsProject = MouseClickNode.MLProject
            Dim ResId As String = MouseClickNode.Name
            Dim RowParent As TreeGridViewVirtual.TreeGridNode = MouseClickNode.Parent

            ' The property entry is keyed by the row's component name and full name, and is saved
            ' at once, before any resource file is touched.
            MyProject.ProjectInfo.RemoveSingleProperty(MouseClickNode.ComponentName, _
                                                       MouseClickNode.FullName)
            MyProject.ProjectInfo.SaveProperties()
            ' ASP.NET Core resx rows are not removed from a component. The deletion is recorded on
            ' the project, and the component's original language is marked dirty for later
            ' storing.
            If MouseClickNode.AspNetCoreResx Then
                MyProject.DeletedAspCoreResources.Add(MouseClickNode.ComponentName, ResId)
                MyProject.DirtyAspCoreLanguages.Add(MouseClickNode.ComponentName, MyProject.OriginalIetfTag)
            Else
                ' Other projects delete the resource from the clicked row's own component.
                ' Nothing is deleted if it is not found.
                Dim MyFAC As clsFormOrControl = MyProject.FormsAndControls.FindByInternalName(MouseClickNode.ComponentName)
                If Not MyFAC Is Nothing Then
                    MyFAC.DeleteResource(ResId)
                End If
            End If
            ' This runs for both branches and before the row leaves the tree, so dirty resources
            ' are stored while the node is still in place.
            StoreDirtyResources(MyProject, True)
            ' Removes the row from the parent captured at the start. MouseClickNode itself is not
            ' cleared here.
            RowParent.Nodes.Remove(MouseClickNode)
            '----------------------------------------------------------------
            'added this in so that casing conflicts are recalculated when
            'deleting resources
            MyProject.CheckForInconsistentCase()
            '----------------------------------------------------------------
        Catch ex As Exception
            ' Any failure in the steps above ends here, so a partly finished delete is reported
            ' rather than rethrown.
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub
#End Region

#Region "Exclude String Resource Files from String Extraction"
    ''' <summary>
    ''' The menu item's Tag holds the direction as a Boolean: True ignores and False un-ignores, so
    ''' one handler serves both captions.
    ''' </summary>
    Private Sub cmiIgnoreThisComponent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiIgnoreThisComponent.Click
        Try
            Dim MyNodes As New List(Of clsLanguageGridRow)
            Dim IgnoreModule As Boolean = CBool(cmiIgnoreThisComponent.Tag)
            ' Only the clicked row is used when it is outside the selection or at most one row is
            ' selected. For example, right-clicking an unselected row while three rows are
            ' selected acts on that row alone. With no clicked node, the grid's selected rows are
            ' used.
            If Not MouseClickNode Is Nothing AndAlso _
               (Not MouseClickNode.Selected OrElse MouseClickGrid.SelectedRows.Count <= 1) Then
                MyNodes.Add(MouseClickNode)
            Else
                GetSelectedNodes(MouseClickGrid, MyNodes)
            End If
            IgnoreModulesForNodes(IgnoreModule, MyNodes)
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the ignored state per distinct component. Rows are grouped by project, then by
    ''' non-empty component name. Components already in the requested state are skipped, so nothing
    ''' is rescanned for them. For each component that changes, the files are switched, the matching
    ''' rows in all three trees are restyled, and the component is rescanned once.
    ''' </summary>
    Private Sub IgnoreModulesForNodes(ByVal IgnoreModule As Boolean, ByVal Nodes As List(Of clsLanguageGridRow))
        Try
            ' A Set keeps each project once even when many selected rows belong to it.
            Dim MyProjects As New Wintellect.PowerCollections.Set(Of clsProject)
            Dim MyRow As clsLanguageGridRow

            For Each MyRow In Nodes
                MyProjects.Add(MyRow.MLProject)
            Next

            For Each MyProject As clsProject In MyProjects
                Dim ComponentNames As New Wintellect.PowerCollections.Set(Of String)
                Dim MyRow2 As clsLanguageGridRow

                For Each MyRow2 In Nodes
                    If MyRow2.MLProject Is MyProject Then
                        ' Rows without a component name cannot be mapped to a file and are left
                        ' out.
                        If Not String.IsNullOrEmpty(MyRow2.ComponentName) Then
                            ComponentNames.Add(MyRow2.ComponentName)
                        End If
                    End If
                Next

                For Each ComponentName In ComponentNames
                    ' Comparing the current state with the requested one makes repeated clicks
                    ' harmless. For example, ignoring an already ignored module changes nothing
                    ' and triggers no rescan.
                    If MyProject.ProjectInfo.IsIgnoredModule(ComponentName) <> IgnoreModule Then

                        ' For a form or control, both its main and secondary file are switched.
                        ' For a plain source file, only that file is. The Set stops a name from
                        ' being set twice.
                        Dim FilesToSet As New Wintellect.PowerCollections.Set(Of String)
                        Dim MyFAC As clsFormOrControl = MyProject.FormsAndControls.FindByInternalName(ComponentName)
                        Dim MyFile As clsFile
                        If Not MyFAC Is Nothing Then
                            MyFile = MyFAC.MainFile
                            If Not MyFile Is Nothing Then
                                FilesToSet.Add(MyFile.InternalName)
                            End If
                            MyFile = MyFAC.SecondaryFile
                            If Not MyFile Is Nothing Then
                                FilesToSet.Add(MyFile.InternalName)
                            End If
                        Else
                            MyFile = MyProject.FormsAndControls.Files.FindByInternalName(ComponentName)
                            If Not MyFile Is Nothing Then
                                FilesToSet.Add(MyFile.InternalName)
                            End If
                        End If

                        For Each FileToSet In FilesToSet
                            MyProject.ProjectInfo.IgnoreModule(FileToSet, IgnoreModule)
                            Dim MyNode As clsLanguageGridRow = Nothing
                            ' When ignoring, each tree's row gets the no-entry icon. The row is
                            ' hidden only when the HideIgnoredModules setting is on.
                            If IgnoreModule Then
                                '-- ignore within controls tree --
                                MyNode = FindComponentInControlsTreeByInternalName(MyProject, FileToSet)
                                If Not MyNode Is Nothing Then
                                    MyNode.ImageIndex = enumToolbarImages.tiNoEntry
                                    MyNode.IsHidden = AddInSettings.HideIgnoredModules
                                End If
                                '-- ignore within source code tree --
                                MyNode = FindComponentInSourceTreeByInternalName(MyProject, FileToSet)
                                If Not MyNode Is Nothing Then
                                    MyNode.ImageIndex = enumToolbarImages.tiNoEntry
                                    MyNode.IsHidden = AddInSettings.HideIgnoredModules
                                End If
                                '-- ignore within resources tree --
                                MyNode = FindComponentInResourcesTreeByInternalName(MyProject, FileToSet)
                                If Not MyNode Is Nothing Then
                                    MyNode.ImageIndex = enumToolbarImages.tiNoEntry
                                    MyNode.IsHidden = AddInSettings.HideIgnoredModules
                                End If
                            Else
                                '-- undo ignore within controls tree --
                                Dim ImageIndex As enumToolbarImages
                                If Not MyFAC Is Nothing Then
                                    Select Case MyFAC.UiType
                                        Case enumFormOrControl.Control, _
                                             enumFormOrControl.DerivedControl
                                            ImageIndex = enumToolbarImages.tiControl
                                        Case enumFormOrControl.Form, _
                                             enumFormOrControl.DerivedForm
                                            ImageIndex = enumToolbarImages.tiForm
                                        Case enumFormOrControl.ProdigeDrawingPicture
                                            ImageIndex = enumToolbarImages.tiCanvas
                                        Case enumFormOrControl.WebPage
                                            ImageIndex = enumToolbarImages.tiWebPage
                                        Case enumFormOrControl.WebControl
                                            ImageIndex = enumToolbarImages.tiWebControl
                                        Case enumFormOrControl.MasterPage
                                            ImageIndex = enumToolbarImages.tiMasterPage
                                        Case Else
                                            ImageIndex = enumToolbarImages.tiClosedFolder
                                    End Select
                                Else
                                    ImageIndex = enumToolbarImages.tiClosedFolder
                                End If
                                MyNode = FindComponentInControlsTreeByInternalName(MyProject, FileToSet)
                                If Not MyNode Is Nothing Then
                                    MyNode.ImageIndex = ImageIndex
                                    MyNode.IsHidden = False
                                End If
                                '-- undo ignore within source code tree --
                                MyNode = FindComponentInSourceTreeByInternalName(MyProject, FileToSet)
                                If Not MyNode Is Nothing Then
                                    MyNode.ImageIndex = ImageIndex
                                    MyNode.IsHidden = False
                                End If
                                '-- undo ignore within resources tree --
                                MyNode = FindComponentInResourcesTreeByInternalName(MyProject, FileToSet)
                                If Not MyNode Is Nothing Then
                                    MyNode.ImageIndex = ImageIndex
                                    MyNode.IsHidden = False
                                End If
                            End If
                        Next
                        '-- remove the controls from the other trees
                        If Not MyFAC Is Nothing Then
                            RescanSingleComponent(MyFAC)
                        ElseIf Not MyFile Is Nothing Then
                            Dim MyRescannedRow = RescanSourceSingleComponent(MyFile)
                            If Not MyRescannedRow Is Nothing Then
                                ' A rescanned row that is hidden, for instance under
                                ' HideIgnoredModules, is not expanded or scrolled to.
                                If Not MyRescannedRow.IsHidden Then
                                    MyRescannedRow.ExpandParent()
                                    EnsureRowVisible(tgvSource, MyRescannedRow.VirtualIndex)
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub
#End Region

#Region "Rescan Single Component"
    ''' <summary>
    ''' Rescans the clicked row's component, choosing the scanner from its parent form or control.
    ''' The order is: a designer, a global resource file, an ASP.NET Core resource file, and
    ''' otherwise a source file looked up by component name.
    ''' </summary>
    Private Sub cmiRescanThisModule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiRescanThisModule.Click
        Try
            If Not MouseClickNode Is Nothing AndAlso Not MouseClickNode.MLProject Is Nothing Then
                Dim MyProject As clsProject = MouseClickNode.MLProject
                Dim FAC As clsFormOrControl = MouseClickNode.File.ParentFOC
                If Not FAC Is Nothing AndAlso FAC.HasDesigner Then
                    RescanSingleComponent(FAC)
                ElseIf Not FAC Is Nothing AndAlso FAC.UiType = enumFormOrControl.GlobalResourceFile Then
                    ScanSingleAdditionalResourceFileGlobal(MyProject, FAC)
                ElseIf Not FAC Is Nothing AndAlso FAC.UiType = enumFormOrControl.AspCoreResourceFile Then
                    ' The ASP.NET Core rescan returns the component's rebuilt resources node, and
                    ' required-resource marking is applied to that fresh node.
                    Dim ComponentResourcesNode = ScanSingleAdditionalResourceFileAspCore(MyProject, FAC.MainFile)

                    ' mark ResourceNodes as 'Required', if Necessary
                    modNewGridsUtil.MarkRequiredResourcesAspNetCore2(MyProject, ComponentResourcesNode)
                Else
                    ' This fallback also covers rows whose file has no parent form or control. If
                    ' the name matches no file, nothing happens.
                    Dim MyFile = MyProject.FormsAndControls.Files.FindByInternalName(MouseClickNode.ComponentName)
                    If Not MyFile Is Nothing Then
                        Dim MyRow = RescanSourceSingleComponent(MyFile)
                        If Not MyRow Is Nothing Then
                            If Not MyRow.IsHidden Then
                                MyRow.ExpandParent()
                                EnsureRowVisible(tgvSource, MyRow.VirtualIndex)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub
#End Region

#Region "Update Original String"

    ''' <summary>
    ''' Applies a new original text to the row and to every row sharing its string id. A StringId of
    ''' -1, or a disabled node type, means only this row is updated. When several rows share the id,
    ''' CheckForMultipleUse2 may narrow DirtyNodes or set Cancelled.
    ''' </summary>
    Private Sub UpdateOriginalString(ByVal MyRow As clsLanguageGridRow, ByVal NewText As String, ByVal AllowPersitant As Boolean, ByRef Cancelled As Boolean)
        If IsEnabled(MyRow.NodeType) AndAlso MyRow.StringId <> -1 Then
            ' This call can set MyRow to Nothing when the row no longer exists after a rescan,
            ' which is why MyRow is tested straight afterwards.
            GetNodesForStringIdWithLineCheck(MyRow.MLProject.TranslationStore, MyRow.StringId, MyRow, DirtyNodes)
            If MyRow Is Nothing Then
                Cancelled = True
                Log("Cancelling UpdateLanguageString(), because current node was removed after a rescan!")
                Exit Sub
            ElseIf DirtyNodes.Count > 1 Then
                Dim tmpID As Integer = MyRow.StringId
                ' tmpID is handed over, but this method does not use it afterwards. The row's text
                ' is applied through DirtyNodes only.
                DirtyNodes = CheckForMultipleUse2(MyRow, DirtyNodes, MLString.ml_string(876, "Original Text"), NewText, AllowPersitant, False, tmpID, Cancelled)
            End If
        Else
            DirtyNodes = New List(Of clsLanguageGridRow)
            DirtyNodes.Add(MyRow)
        End If
        If Not Cancelled Then
            ' DirtyNodes holds whatever survived the multiple-use check. These rows receive the
            ' text and are then repainted.
            UpdateOriginalStringDirtyNodes(NewText)
            InvalidateNodes(DirtyNodes)
        End If
    End Sub

    ''' <summary>
    ''' TextForUpdate must be set on every dirty row before the parameterless overload runs, because
    ''' that overload and the updaters it calls read the text from the rows.
    ''' </summary>
    Private Sub UpdateOriginalStringDirtyNodes(ByVal NewText As String)
        For Each MyRow In DirtyNodes
            MyRow.TextForUpdate = NewText
        Next
        UpdateOriginalStringDirtyNodes()
    End Sub

    ''' <summary>
    ''' Pushes each dirty row's TextForUpdate into its storage in three passes, each grouped by
    ''' project and then by component. The first pass handles controls-tab rows, the second
    ''' source-code rows, and the third additional-resource rows in global resx files. After these,
    ''' update texts are copied to the original text and the scan cache is refreshed.
    ''' </summary>
    Private Sub UpdateOriginalStringDirtyNodes()
        Dim MyProjects As New Wintellect.PowerCollections.Set(Of clsProject)
        For Each MyRow In DirtyNodes
            If IsControlsTab(MyRow.NodeType) Then
                MyProjects.Add(MyRow.MLProject)
            End If
        Next

        For Each MyProject In MyProjects
            ' OrderedSet keeps each component once, in the order it was first met among the dirty
            ' rows.
            Dim MyComponents As New Wintellect.PowerCollections.OrderedSet(Of String)
            Dim DirtyFACs As New List(Of clsFormOrControl)

            For Each MyRow In DirtyNodes
                If IsControlsTab(MyRow.NodeType) AndAlso MyRow.MLProject Is MyProject Then
                    MyComponents.Add(MyRow.ComponentName)
                End If
            Next
            For Each ComponentName In MyComponents
                Dim MyFAC As clsFormOrControl = MyProject.FormsAndControls.FindByInternalName(ComponentName)
                ' Global resource files are left out here because the third pass exports them.
                If Not MyFAC Is Nothing AndAlso MyFAC.UiType <> enumFormOrControl.GlobalResourceFile Then
                    DirtyFACs.Add(MyFAC)
                End If
            Next

            ' WinForms projects with native support get their dirty components marked localizable
            ' before the designers are touched.
            If MyProject.WindowsForms AndAlso _
                        MyProject.NativeSupport Then SetLocalizableFacs(DirtyFACs)

            For Each MyFac In DirtyFACs
                ' Managed WinForms components are written through the designer when alternative
                ' support is on or the designer is open in the language. Every other component is
                ' only marked dirty for the original language.
                If modCodeModel.IsWinForms(MyFac.UiType) AndAlso _
                   MyProject.ManagedCode AndAlso (MyProject.AlternativeSupport OrElse _
                                                  modComponentModel.IsDesignerOpenInLanguage(MyFac.MainPit, Nothing)) Then
                    '-- update string literals + designer
                    UpdateNodesInDesignerWindow(MyProject, MyFac.MainPit, DirtyNodes, enumUpdateSource.TextForUpdate, "")
                Else
                    MyFac.SetDirtyLanguage(MyProject.OriginalIetfTag)
                End If
                ' In web projects, ASP and ASP script rows that do not use named resources have
                ' their literal edited directly in the component's text view.
                If MyProject.WebProject Then
                    '-- string literals within C# / VB code can be updated in-place!
                    Dim MyUpdateList As New List(Of clsLanguageGridRow)
                    For Each MyRow In DirtyNodes
                        If MyRow.MLProject Is MyProject AndAlso MyRow.ComponentName = MyFac.InternalName Then
                            If IsAsp(MyRow.NodeType) OrElse IsAspScript(MyRow.NodeType) Then
                                If Not IsNamedResourceEnabled(MyRow.NodeType) Then
                                    MyUpdateList.Add(MyRow)
                                End If
                            End If
                        End If
                    Next
                    If MyUpdateList.Count > 0 Then
                        Using MyTVW As New TextViewWrapper(MyFac.MainPit, False)
                            ' Sorting by descending inner position applies edits from the end of
                            ' the text backwards, so each edit leaves the offsets of the rows
                            ' still to be edited unchanged.
                            MyUpdateList.Sort(AddressOf clsLanguageGridRow.CompareInnerPosDescending2)
                            For Each MyRow In MyUpdateList
                                If IsAsp(MyRow.NodeType) Then
                                    ' Inferred attributes and inferred tag text are not edited in
                                    ' place here.
                                    If Not IsSameBasicType(MyRow.NodeType, enumNodeType.ntAspInferredAttrib) AndAlso
                                       Not IsSameBasicType(MyRow.NodeType, enumNodeType.ntAspTagInferredText) Then
                                        '-- HTML attribute value --
                                        Dim MyStr As HtmlStringInfo = CType(MyRow.AssociatedObject, HtmlStringInfo)
                                        ' The stored edit positions are loaded into the text view
                                        ' before the insert and saved after it.
                                        MyStr.LoadEditPositions(MyTVW)
                                        MyStr.InsertTextAttribute(MyTVW, MyRow.TextForUpdate)
                                        MyStr.SaveEditPositions()
                                    End If
                                ElseIf IsAspScript(MyRow.NodeType) AndAlso Not IsNamedResource(MyRow.NodeType) Then
                                    '-- not a named resource --
                                    Dim MySubs As SubStringInfo = TryCast(MyRow.AssociatedObject, SubStringInfo)
                                    If Not MySubs Is Nothing Then
                                        MySubs.QuickUpdateString(MyRow.TextForUpdate, MyTVW, MyProject.ProgrammingLanguage)
                                    End If
                                End If
                            Next
                            ' SaveConditional runs once per component, after all of its rows have
                            ' been edited.
                            MyTVW.SaveConditional()
                        End Using
                    End If
                ElseIf MyProject.WindowsStoreApp Then
                    ' Windows Store apps pass the whole dirty list with the component to the XAML
                    ' updater.
                    Call XamlParser.UpdateOriginalString(DirtyNodes, MyFac)
                End If
            Next
        Next

        '- update string literals within .cs/.vb/.cpp or .ts code
        MyProjects = New Wintellect.PowerCollections.Set(Of clsProject)
        For Each MyRow In DirtyNodes
            If IsSourceCode(MyRow.NodeType) Then
                MyProjects.Add(MyRow.MLProject)
            End If
        Next
        For Each MyProject In MyProjects
            Dim MyComponents As New Wintellect.PowerCollections.OrderedSet(Of String)
            Dim DirtyFACs As New List(Of clsFormOrControl)

            For Each MyRow In DirtyNodes
                If IsSourceCode(MyRow.NodeType) AndAlso MyRow.MLProject Is MyProject Then
                    ' A localizer row whose original text equals its full name is a rename. The
                    ' new text becomes the property's name and resource name, the matching
                    ' resource rows are renamed, and every project language of the class is marked
                    ' dirty.
                    If IsLocalizer(MyRow.NodeType) Then
                        '-- Field/Property "Text" under "Text" in Controls Tree
                        Dim MySourceNode = TryCast(MyRow, clsSourceNode)
                        If Not MySourceNode Is Nothing AndAlso
                           MyRow.OriginalText = MyRow.FullName Then
                            '-- due to limitation of previous version of TrackingList  
                            '-- it was not possible to track inherited forms / UserControls
                            Dim OldName As String = MyRow.FullName
                            Dim NewName As String = MyRow.TextForUpdate
                            '-- control Name
                            Dim MyPropInfo As IProjectInfo = MyProject.ProjectInfo
                            Dim MyProperty As IControlProperty = _
                                MyPropInfo.FindProperty(MySourceNode.ClassName, OldName)
                            If Not MyProperty Is Nothing Then
                                MyPropInfo.SetName(MyProperty, NewName)
                                MyPropInfo.SetResourceName(MyProperty, NewName)
                                MyPropInfo.SaveProperties()
                            End If
                            MyPropInfo = Nothing

                            MyRow.FullName = NewName
                            '-- sourcecode node resource node --
                            Dim OldResourceNode = DirectCast(MyProject.RootNodeResources.Nodes.FirstOrDefault(Function(t) DirectCast(t, clsLanguageGridRow).ClassName = MySourceNode.ClassName), clsLanguageGridRow)
                            For Each MyResourceNode As clsLanguageGridRow In OldResourceNode.Nodes
                                If MyResourceNode.FullName = OldName Then
                                    MyResourceNode.Name = NewName
                                    MyResourceNode.FullName = NewName
                                End If
                            Next
                            '-- rename the xx.prstrings.yy resx file as well --
                            For Each MyLanguage In MyProject.Languages
                                ' Marking each language dirty for the class covers every
                                ' language's resx file of the class, not only the original.
                                MyProject.DirtyAspCoreLanguages.Add(MySourceNode.ClassName, MyLanguage.IetfTag)
                            Next
                            MyComponents.Add(MyRow.ComponentName)
                        End If
                    Else
                        If Not IsNamedResourceEnabled(MyRow.NodeType) Then
                            MyComponents.Add(MyRow.ComponentName)
                        End If
                    End If
                End If
                ' Any source row without named resources is added here again, and OrderedSet
                ' ignores components already added above.
                If IsSourceCode(MyRow.NodeType) AndAlso Not IsNamedResourceEnabled(MyRow.NodeType) AndAlso MyRow.MLProject Is MyProject Then
                    MyComponents.Add(MyRow.ComponentName)
                End If
            Next

            For Each ComponentName In MyComponents
                ' Each component is updated once and given the full dirty list, so rows from other
                ' components are also passed in.
                UpdateSpecificNodesInSourceCode(MyProject, ComponentName, DirtyNodes)
            Next
        Next

        '- if we have a global resource file, update it
        MyProjects = New Wintellect.PowerCollections.Set(Of clsProject)
        For Each MyRow In DirtyNodes
            If IsAdditionalResources(MyRow.NodeType) Then
                MyProjects.Add(MyRow.MLProject)
            End If
        Next
        For Each MyProject In MyProjects
            Dim MyComponents As New Wintellect.PowerCollections.OrderedSet(Of String)
            Dim DirtyFACs As New List(Of clsFormOrControl)

            For Each MyRow In DirtyNodes
                If IsAdditionalResources(MyRow.NodeType) AndAlso MyRow.MLProject Is MyProject Then
                    MyComponents.Add(MyRow.ComponentName)
                End If
            Next
            For Each ComponentName In MyComponents
                Dim MyFAC As clsFormOrControl = MyProject.FormsAndControls.FindByInternalName(ComponentName)
                If Not MyFAC Is Nothing AndAlso MyFAC.UiType = enumFormOrControl.GlobalResourceFile Then
                    DirtyFACs.Add(MyFAC)
                End If
            Next

            For Each DirtyFAC In DirtyFACs
                ' The first file name of the component's main item is the resx that receives this
                ' component's dirty rows.
                Dim ResXFileName = DirtyFAC.MainPit.FileNames(0)
                Log("Exporting to " & ResXFileName)
                MyProject.ResXUtil.ExportSpecificNodesToOriginalResx(ResXFileName, DirtyFAC.InternalName, DirtyNodes)
            Next
        Next

        '- update the text in the "Text for update" column
        Call CopyUpdateTextToOriginalText(DirtyNodes)
        Call UpdateScanResultsCacheAllProjects(DirtyNodes)
    End Sub
#End Region

#Region "UpdateLanguageString"

    ''' <summary>
    ''' Stores NewText as the translation of one language. It collects the rows sharing the string
    ''' id and resolves multiple use according to Behaviour. For original-language edits it can mark
    ''' the old text out of date. It then stores the text, updates controls, and for the original
    ''' language also rewrites the original strings.
    ''' </summary>
    Private Sub UpdateLanguageString(ByVal MyRow As clsLanguageGridRow, ByVal NewText As String, _
                                     ByVal TranslationStatus As ITranslation.enumTranslationStatus, _
                                     ByVal mci As MyCultureInfo, ByVal AllowPersitent As Boolean, _
                                     ByVal Behaviour As enumMultipleUsageBehaviour, _
                                     ByVal UseOutOfDateLogic As Boolean, ByRef Cancelled As Boolean)
        If IsEnabled(MyRow.NodeType) Then
            Dim MyProject As clsProject = MyRow.MLProject
            Dim tmpID As Integer = MyRow.StringId
            Dim RowIsOriginalLanguage As Boolean = MyProject.IsOriginalLanguage(mci)

            '-- Make sure that MyRow is valid afterwards --
            GetNodesForStringIdWithLineCheck(MyProject.TranslationStore, tmpID, MyRow, DirtyNodes)
            If MyRow Is Nothing Then
                Cancelled = True
                Log("Cancelling UpdateLanguageString(), because current node was removed after a rescan!")
                Exit Sub
            End If

            If Not Cancelled AndAlso DirtyNodes.Count > 1 Then
                ' This mode splits off the edited row only when a different translation already
                ' exists in this language. For example, id 12 is used by three rows with German
                ' text "Datei" and the new text is "Akte": the row gets a cloned id and the other
                ' two keep "Datei". If no translation exists yet, or it has the same text, all
                ' rows take the change without a prompt.
                If Behaviour = enumMultipleUsageBehaviour.MultipleUsageOnlyIfNoPreviousTranslation Then
                    Dim OldTranslation = MyProject.TranslationStore.TranslationForIDAndLang(tmpID, mci.IetfTag)
                    If Not OldTranslation Is Nothing AndAlso Not NewText.Equals(OldTranslation.Text) Then
                        tmpID = MyRow.MLProject.CloneStringId(tmpID)

                        Dim ListOfRowsToChange As New List(Of clsLanguageGridRow)
                        ListOfRowsToChange.Add(MyRow)
                        UpdateStringIdsInSourceCodeForNodes(ListOfRowsToChange, tmpID, Nothing, DirtyNodes)
                        UpdateStringIdsInRazorForNodes(ListOfRowsToChange, tmpID, Nothing, DirtyNodes)
                        UpdateStringIdsInAspScriptForNodes(ListOfRowsToChange, tmpID, Nothing, DirtyNodes)
                        Call UpdateStringIdsInPropertiesForNodes(ListOfRowsToChange, tmpID)
                        Call UpdateStringIdsInResourcesForNodes(ListOfRowsToChange, tmpID)
                        ' Once the id is cloned and rewritten in source, Razor, ASP script,
                        ' properties and resources, only the edited row remains dirty.
                        DirtyNodes = ListOfRowsToChange
                    End If
                Else
                    ' The prompt is skipped for text from the global database or online
                    ' translation, unless the behaviour is ShowDialogForAnyStatus.
                    If Behaviour = enumMultipleUsageBehaviour.ShowDialogForAnyStatus _
                       OrElse (TranslationStatus <> ITranslation.enumTranslationStatus.tsGlobalDatabase _
                               AndAlso TranslationStatus <> ITranslation.enumTranslationStatus.tsOnlineTranslation) Then
                        DirtyNodes = CheckForMultipleUse2(MyRow, DirtyNodes, String.Format(MLString.ml_string(1369, "Language: {0}"), mci.CultureInfo.DisplayName), NewText, AllowPersitent, False, tmpID, Cancelled)
                    End If
                End If
            End If
            If Not Cancelled Then
                ' The old original text is read before StoreText replaces it. Strings whose
                ' original actually changed are then marked out of date with that old text.
                If RowIsOriginalLanguage AndAlso UseOutOfDateLogic Then
                    Dim OldTranslation = MyProject.TranslationStore.TranslationForIDAndLang(tmpID, MyProject.OriginalIetfTag)
                    If Not OldTranslation Is Nothing AndAlso Not OldTranslation.Text Is Nothing AndAlso OldTranslation.Text <> NewText Then
                        Log("Original text edited")
                        SetOutOfDate(MyProject.TranslationStore, tmpID, OldTranslation.Text)
                    End If
                End If

                ' tmpID can differ from MyRow.StringId here after the cloning above.
                Dim AddStatus As ITranslationStore.AddTranslationStatus = _
                    MyProject.StoreText(tmpID, mci, NewText, TranslationStatus)

                ' A cancelled store stops the control updates and the repaint below.
                If AddStatus = ITranslationStore.AddTranslationStatus.Cancelled Then
                    Cancelled = True
                End If
            End If

            If Not Cancelled Then
                UpdateControlsTranslationInProject(NewText, mci.IetfTag)
                ' An original-language edit also goes through the original-string path, which sets
                ' TextForUpdate on the dirty rows.
                If RowIsOriginalLanguage Then UpdateOriginalStringDirtyNodes(NewText)

                InvalidateNodes(DirtyNodes)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores NewText for every project language under the row's string id, after the same row
    ''' collection and multiple-use check as a single-language edit. Afterwards it repaints the
    ''' rows, stores dirty resources and recalculates casing conflicts.
    ''' </summary>
    Private Sub UpdateAllLanguageString(ByVal MyRow As clsLanguageGridRow, ByVal NewText As String, _
                                        ByVal TranslationStatus As ITranslation.enumTranslationStatus, _
                                        ByVal AllowPersitant As Boolean, ByRef Cancelled As Boolean)
        If IsEnabled(MyRow.NodeType) Then
            Dim MyProject As clsProject = MyRow.MLProject
            GetNodesForStringIdWithLineCheck(MyProject.TranslationStore, MyRow.StringId, MyRow, DirtyNodes)
            If MyRow Is Nothing Then
                Cancelled = True
                Log("Cancelling UpdateLanguageString(), because current node was removed after a rescan!")
                Exit Sub
            ElseIf Not Cancelled AndAlso DirtyNodes.Count > 1 Then
                Dim tmpID As Integer = MyRow.StringId
                DirtyNodes = CheckForMultipleUse2(MyRow, DirtyNodes, MLString.ml_string(1382, "Copy to all languages"), NewText, AllowPersitant, False, tmpID, Cancelled)
            End If
            If Not Cancelled Then
                Dim AddStatus As ITranslationStore.AddTranslationStatus
                ' The first cancelled store stops the remaining languages. Only the languages
                ' stored before it get the new text in the controls.
                For Each mci In MyProject.Languages
                    ' The store uses MyRow.StringId, not the tmpID given to CheckForMultipleUse2.
                    AddStatus = MyProject.StoreText(MyRow.StringId, mci, NewText, TranslationStatus)
                    If AddStatus = ITranslationStore.AddTranslationStatus.Cancelled Then
                        Cancelled = True
                        Exit For
                    End If
                    UpdateControlsTranslationInProject(NewText, mci.IetfTag)
                Next

                ' This runs even when the loop stopped on a cancelled store, so the languages
                ' stored before it are still repainted and stored.
                InvalidateNodes(DirtyNodes)
                StoreDirtyResources(MyProject, True)
                '----------------------------------------------------------------
                'added this in so that casing conflicts are recalculated when
                'a copy to all language is executed
                MyProject.CheckForInconsistentCase()
                '----------------------------------------------------------------
            End If
        End If
    End Sub

#End Region

#Region "RemoveLanguageString"
    ''' <summary>
    ''' Removes the translation of one language. The text shown in its place is the fallback
    ''' language's translation if one exists, else the row's original text. For example, removing
    ''' "de-AT" with fallback "de" holding "Datei" shows "Datei". Without a fallback, the original
    ''' text is shown. If the language has no translation, nothing happens.
    ''' </summary>
    Private Sub RemoveLanguageString(ByVal MyRow As clsLanguageGridRow, ByVal mci As MyCultureInfo, ByVal AllowPersitant As Boolean, ByRef Cancelled As Boolean)
        If IsEnabled(MyRow.NodeType) Then
            Dim MyProject As clsProject = MyRow.MLProject

            Dim Translation As ITranslation = MyProject.TranslationStore.TranslationForIDAndLang(MyRow.StringId, mci.IetfTag)
            If Translation Is Nothing Then Exit Sub

            Dim CurrentText = Translation.Text
            Dim FallbackLanguageName = mci.FallbackIetfTagInProject(MyProject)

            Dim FallbackItem As ITranslation = Nothing
            ' An empty fallback tag means no fallback lookup is made.
            If FallbackLanguageName.Length > 0 Then
                FallbackItem = MyProject.TranslationStore.TranslationForIDAndLang(MyRow.StringId, FallbackLanguageName)
            End If

            Dim NextText As String
            If FallbackItem Is Nothing Then
                NextText = MyRow.OriginalText
            Else
                NextText = FallbackItem.Text
            End If
            Dim tmpID As Integer = MyRow.StringId
            GetNodesForStringIdWithLineCheck(MyRow.MLProject.TranslationStore, tmpID, MyRow, DirtyNodes)
            If MyRow Is Nothing Then
                Cancelled = True
                Log("Cancelling RemoveLanguageString(), because current node was removed after a rescan!")
                Exit Sub
            ElseIf DirtyNodes.Count > 1 Then
                ' The True argument marks this multiple-use check as a removal, and the
                ' replacement text is passed as its new text.
                DirtyNodes = CheckForMultipleUse2(MyRow, DirtyNodes, String.Format(MLString.ml_string(1369, "Language: {0}"), mci.CultureInfo.DisplayName), NextText, AllowPersitant, True, tmpID, Cancelled)
            End If
            If Not Cancelled Then
                ' DropText2 receives both the original and the removed text, together with the id
                ' resolved by the multiple-use check.
                MyProject.DropText2(tmpID, mci, MyRow.OriginalText, CurrentText)
                ' Controls are updated with the replacement text, not an empty string.
                UpdateControlsTranslationInProject(NextText, mci.IetfTag)

                InvalidateNodes(DirtyNodes)
            End If
        End If
    End Sub
#End Region

End Class
