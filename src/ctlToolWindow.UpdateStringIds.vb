Imports System.ComponentModel
Imports Microsoft.VisualStudio.Shell
Imports EnvDTE80
Imports System.IO
Imports Wintellect.PowerCollections
Imports MultiLangUtil
Imports System.Web.Razor.Text
Imports EnvDTE
Imports Microsoft.VisualStudio.Shell.Interop

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Moves the selected Razor usages to StringId, writing named-resource text over each usage,
    ''' one component at a time.
    ''' </summary>
    Friend Sub UpdateStringIdsInRazorForNodes(SelectedNodes As List(Of clsLanguageGridRow), StringId As Integer,
                                                      NewNamedResource As String, AllNodesForStringID As List(Of clsLanguageGridRow))

        Dim NamedResource As String = NewNamedResource
        ' This sorts the caller's list in place, and the caller sees the new order. The reverse
        ' loop below relies on it so that edits later in a file are made before earlier ones.
        SelectedNodes.Sort(AddressOf clsLanguageGridRow.CompareSortKeys)
        Dim RazorProjects = New [Set](Of clsProject)
        For Each NodeA In SelectedNodes
            If IsRazor(NodeA.NodeType) Then
                RazorProjects.Add(NodeA.MLProject)
            End If
        Next

        For Each MLProject In RazorProjects

            ' This is built from every usage of the string, not filtered by MLProject, and it
            ' leaves out nodes that are being moved.
            Dim RequiredNamedResourceNodes = New List(Of clsLanguageGridRow)
            If AllNodesForStringID IsNot Nothing Then
                For Each NodeA In AllNodesForStringID
                    If IsNamedResource(NodeA.NodeType) Then
                        If Not SelectedNodes.Contains(NodeA) Then RequiredNamedResourceNodes.Add(NodeA)
                    End If
                Next
            End If

            Dim ComponentNames As OrderedSet(Of String) = New OrderedSet(Of String)
            For Each Node In SelectedNodes
                If IsRazor(Node.NodeType) AndAlso Node.MLProject Is MLProject Then
                    ComponentNames.Add(Node.ComponentName)
                End If
            Next

            For Each ComponentName In ComponentNames

                ' A component with no matching file is skipped without notice.
                Dim FileA As clsFile = MLProject.FormsAndControls.Files.FindByInternalName(ComponentName)


                If FileA IsNot Nothing Then
                    Dim pit As EnvDTE.ProjectItem = FileA.Pit
                    Dim Changed As Boolean = False
                    Using ProjectItemWrapper = New TextViewWrapper(pit, False)

                        ' Possibly we've been called with a node that was manually added text that shouldn't be there so we rescanned
                        ' in which caase the line numbers will be off, so let's call LineNumberCorrectRazorMultiple() to rescan 
                        ' The component if required.
                        LineNumberCorrectRazorMultiple(SelectedNodes, MLProject, ComponentName, ProjectItemWrapper, FileA)

                        ' Iterate the selected nodes, but in reverse order so the change in offset for the string replacement
                        ' don't affect the values for items further down the list
                        For inx As Integer = SelectedNodes.Count - 1 To 0 Step -1
                            Dim Node As clsLanguageGridRow = SelectedNodes.Item(inx)
                            If IsRazor(Node.NodeType) AndAlso Node.MLProject Is MLProject AndAlso Node.ComponentName = ComponentName Then

                                Dim OrgStringId As Integer = Node.StringId
                                ' Every matching Razor node gets the new id, even when no
                                ' named-resource text is written for it.
                                Node.StringId = StringId
                                Dim NamedResourceExists As Boolean = False
                                ' A name passed in always counts as existing. Otherwise the node
                                ' counts only if an unselected named-resource usage has the same
                                ' FullName.
                                If Not String.IsNullOrEmpty(NewNamedResource) Then
                                    NamedResourceExists = True
                                Else
                                    For Each NamedResourceRow In RequiredNamedResourceNodes
                                        If NamedResourceRow.FullName = Node.FullName Then
                                            NamedResourceExists = True
                                            Exit For
                                        End If
                                    Next
                                End If

                                If NamedResourceExists Then

                                    ' this only handles string fully enabled
                                    ' Sharing a StringId version is clsProject.UpdateStringIdsInMTRequiredRazor()

                                    Dim HtmlAttributeNode As clsRazorNode = TryCast(Node, clsRazorNode)

                                    ' NamedResource lives outside every loop. Once a name is
                                    ' fabricated for the first node, every later node gets that
                                    ' same name, across components and projects.
                                    If String.IsNullOrEmpty(NamedResource) Then
                                        NamedResource = MLProject.GetOrFabricateResourceName(StringId, Node.OriginalText)
                                    Else
                                        ' we've already established the component in resources so make the rrid we intend to use a real string
                                        ' delete from source and add to resources in SaveChangesForRazor
                                        Dim ResourceRoot As clsLanguageGridRow = FindComponentInResourcesTreeByInternalName(MLProject, MLProject.FileForNamedResources)
                                        ' If the resource root or the named node is not found,
                                        ' nothing is marked, but Node.FullName is still set below.
                                        If ResourceRoot IsNot Nothing Then
                                            Dim FoundNode As clsLanguageGridRow = FindNodeWithFullNameRecursive(ResourceRoot.Nodes, NamedResource)
                                            If FoundNode IsNot Nothing Then
                                                FoundNode.NodeType = enumNodeType.ntNamedResourceRequired
                                                FoundNode.InvalidateRow()
                                            End If
                                        End If
                                    End If

                                    Node.FullName = NamedResource


                                    Dim NewOnterText As String = MLProject.OuterTextForNamedResources(NamedResource)

                                    Changed = True

                                    ' The "@" prefix makes the replacement a Razor expression
                                    ' inside HTML.
                                    If Node.NodeType = enumNodeType.ntRazorHtmlStringEnabled Then
                                        ' At present no javascript code either javascript in a script tag, or javascript in an event
                                        NewOnterText = "@" & NewOnterText
                                    End If
                                    Dim StartPos As SourceLocation = HtmlAttributeNode.OuterPos
                                    Dim EndPos As SourceLocation = HtmlAttributeNode.OuterEnd

                                    Dim EditPointStart As EnvDTE.EditPoint = ProjectItemWrapper.EditPointAtLineAndOffset(StartPos.LineIndex + 1, StartPos.CharacterIndex + 1)
                                    Dim EditPointEnd As EnvDTE.EditPoint = ProjectItemWrapper.EditPointAtLineAndOffset(EndPos.LineIndex + 1, EndPos.CharacterIndex + 1)

                                    ' Equal start and end mean an empty span, so the text is
                                    ' inserted rather than replaced.
                                    If StartPos.AbsoluteIndex = EndPos.AbsoluteIndex Then
                                        ' It's an empty string, does not exist in the code at present
                                        ' It is possible that it was added manually and the line numbers are incorrect. This was partialy fixed by calling clsLanguageGridRow.LineNumberCorrect()
                                        ' above, but the values there, and those in the grids are not automaticaly updated, unless a change is made, when the comparison of code/gridm/translationstore values (sliently)
                                        ' forces the grid values to be corrected by calling RescanSource(). So setting the grids to the correct values manualy here for the row
                                        ' we are busy with. The values for the other rows will probably be wrong, but if another change is made to that row then the comparison of code/grid/translationstore
                                        ' will trigger another RescanSource() anyway. 
                                        ProjectItemWrapper.Insert(EditPointEnd, NewOnterText)
                                    Else
                                        ' It's not an emprty string
                                        ProjectItemWrapper.ReplaceText(EditPointStart, EditPointEnd, NewOnterText, 0)

                                    End If

                                    ' This converts the edit points back to zero-based
                                    ' SourceLocation values, the reverse of the +1 above. For
                                    ' example, AbsoluteCharOffset 1 becomes AbsoluteIndex 0. The
                                    ' node then holds positions read back from the document after
                                    ' the edit.
                                    StartPos = New SourceLocation(EditPointStart.AbsoluteCharOffset - 1, EditPointStart.Line - 1, EditPointStart.LineCharOffset - 1)
                                    EndPos = New SourceLocation(EditPointEnd.AbsoluteCharOffset - 1, EditPointEnd.Line - 1, EditPointEnd.LineCharOffset - 1)
                                    HtmlAttributeNode.SetPositions(StartPos, EndPos)

                                End If
                            End If
                        Next
                        ' The resource namespace is checked only when at least one replacement was
                        ' written, and the file is saved once per component after all its edits.
                        If Changed Then MLProject.CheckForUsingResourceNamespace(FileA)
                        ProjectItemWrapper.SaveConditional()
                    End Using

                End If
            Next


        Next

    End Sub

    ''' <summary>
    ''' Update the string id for all the selected nodes of the same type, all in the same project, ie all ntRazorHtml, ntRazorJava, ntAspScript etc
    ''' </summary>
    ''' <param name="SelectedNodes">The current nodes to be updated</param>
    ''' <param name="StringId">the string id usage instances will be assigned to</param>
    ''' <param name="NewNamedResource">If a named resourece was fabricated, it's name. If the string was edited to refer to existing stringid
    ''' then Nothing</param>
    ''' <param name="AllNodesForStringID">A list of all the instances of the string id in the project, or Nothing if called from 
    ''' clsMultiLangus.CheckForMultipleUse, in which case it will be recalculated</param>
    ''' <remarks>called from clsLanguageGridRow.UpdateStringId, frmMultipleUsage2.(In ctlToolWindow.CheckForMultipleUse2</remarks>
    Friend Sub UpdateStringIdsInAspScriptForNodes(SelectedNodes As List(Of clsLanguageGridRow), StringId As Integer,
                                                  NewNamedResource As String, AllNodesForStringID As List(Of clsLanguageGridRow))

        Dim NamedResource As String = NewNamedResource
        Dim AnyDone As Boolean = False

        Dim ProjectsToChange = New [Set](Of clsProject)
        For Each NodeA In SelectedNodes
            If IsAspScript(NodeA.NodeType) OrElse NodeA.NodeType = enumNodeType.ntHtmlStringResource Then
                ProjectsToChange.Add(NodeA.MLProject)
            End If
        Next

        For Each MLProject In ProjectsToChange


            Dim RequiredNamedResourceNodes = New List(Of clsLanguageGridRow)
            If AllNodesForStringID IsNot Nothing Then
                For Each NodeA In AllNodesForStringID
                    If IsNamedResource(NodeA.NodeType) Then
                        If Not SelectedNodes.Contains(NodeA) Then RequiredNamedResourceNodes.Add(NodeA)
                    End If
                Next
            End If

            Dim ComponentNames As OrderedSet(Of String) = New OrderedSet(Of String)
            For Each Node In SelectedNodes
                If IsAspScript(Node.NodeType) OrElse Node.NodeType = enumNodeType.ntHtmlStringResource Then
                    If Node.MLProject Is MLProject Then
                        ComponentNames.Add(Node.ComponentName)
                    End If
                End If
            Next

            For Each ComponentName In ComponentNames
                ' A component that is not found is skipped without notice.
                Dim FormOrControl As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(ComponentName)

                If FormOrControl IsNot Nothing Then

                    Dim pit As EnvDTE.ProjectItem = FormOrControl.MainPit
                    ' The item is checked out before the wrapper opens it for editing.
                    CheckOutProjectItem(pit)
                    Using ProjectItemWrapper = New TextViewWrapper(pit, False)

                        Dim Nodes As New List(Of clsLanguageGridRow)
                        For Each Node As clsLanguageGridRow In SelectedNodes
                            If Node.MLProject Is MLProject AndAlso Node.ComponentName = ComponentName Then
                                If IsAspScript(Node.NodeType) OrElse Node.NodeType = enumNodeType.ntHtmlStringResource Then
                                    Nodes.Add(Node)
                                End If
                            End If
                        Next

                        Dim thisDone As Boolean = LineNumberCorrectHtmlMultiple(Nodes, ComponentName, ProjectItemWrapper, FormOrControl, True)
                        AnyDone = If(AnyDone, True, thisDone)

                        ' Edits run from the end of the file toward the start, so the text
                        ' inserted for one node does not move the positions of nodes still to be
                        ' done. This sort follows LineNumberCorrectHtmlMultiple because that call
                        ' can replace nodes with rescanned ones.
                        Nodes.Sort(AddressOf clsLanguageGridRow.CompareInnerPosDescending2)

                        For Each Node In Nodes
                            Node.StringId = StringId
                            If IsNamedResource(Node.NodeType) Then
                                Dim NamedResourceExists As Boolean = False
                                If Not String.IsNullOrEmpty(NewNamedResource) Then
                                    NamedResourceExists = True
                                Else
                                    For Each NamedResourceRow In RequiredNamedResourceNodes
                                        If NamedResourceRow.FullName = Node.FullName Then
                                            NamedResourceExists = True
                                            Exit For
                                        End If
                                    Next
                                End If

                                If NamedResourceExists Then

                                    ' this only handles string fully enabled
                                    ' Sharing a StringId version is clsProject.UpdateStringIdsInMTRequiredAsp()
                                    If String.IsNullOrEmpty(NamedResource) Then
                                        NamedResource = MLProject.GetOrFabricateResourceName(StringId, Node.OriginalText)
                                    Else
                                        ' we've already established the component in resources so make the rrid we intend to use a real string
                                        ' delete from source and add to resources in SaveChangesForAspScript
                                        Dim ResourceRoot As clsLanguageGridRow = FindComponentInResourcesTreeByInternalName(MLProject, MLProject.FileForNamedResources)
                                        If ResourceRoot IsNot Nothing Then
                                            Dim FoundNode As clsLanguageGridRow = FindNodeWithFullNameRecursive(ResourceRoot.Nodes, NamedResource)
                                            If FoundNode IsNot Nothing Then
                                                FoundNode.NodeType = enumNodeType.ntNamedResourceRequired
                                                FoundNode.InvalidateRow()
                                            End If
                                        End If
                                    End If

                                    Dim NewOnterText As String = MLProject.PrefixNamespaceForNamedResources(NamedResource, False)

                                    If Node.NodeType = enumNodeType.ntHtmlStringResource Then
                                        Dim HtmlInfo As HtmlStringInfo = Node.AssociatedObject
                                        Node.FullName = NamedResource
                                        ' Edit positions must be loaded from the open document
                                        ' before the insert and saved after it, in that order.
                                        HtmlInfo.LoadEditPositions(ProjectItemWrapper)
                                        HtmlInfo.InsertText(NewOnterText, ProjectItemWrapper)
                                        HtmlInfo.SaveEditPositions()
                                    ElseIf IsNamedResourceEnabled(Node.NodeType) Then
                                        Dim MT As SubStringInfo = Node.AssociatedObject
                                        Node.FullName = NamedResource
                                        InsertAspScriptOuterString(ProjectItemWrapper, MT, NewOnterText, True)
                                    End If
                                End If
                            Else
                                ' Nodes that are not named resources get the numeric string id
                                ' written in place.
                                Dim MT As SubStringInfo = TryCast(Node.AssociatedObject, SubStringInfo)
                                If MT IsNot Nothing Then
                                    Node.StringId = StringId
                                    MT.StringID = StringId
                                    MT.QuickInsertMlString(StringId, ProjectItemWrapper, MLProject.ProgrammingLanguage)
                                End If
                            End If
                        Next
                        ProjectItemWrapper.SaveConditional()
                    End Using

                End If
            Next

        Next

    End Sub

    ''' <summary>
    ''' Stores StringId against each selected property node, keyed by component, a name and its
    ''' resource name, then marks the affected forms dirty.
    ''' </summary>
    Friend Sub UpdateStringIdsInPropertiesForNodes(SelectedNodes As List(Of clsLanguageGridRow), StringId As Integer)

        For Each Node In SelectedNodes
            Dim HtmlStringAttribute As clsHtmlNode = TryCast(Node, clsHtmlNode)
            Dim XamlNode As clsXamlNode = TryCast(Node, clsXamlNode)
            Dim ControlsNode As clsControlsNode = TryCast(Node, clsControlsNode)
            If HtmlStringAttribute IsNot Nothing Then
                Node.StringId = StringId
                ' HTML nodes are keyed by DatabaseName, whereas XAML and controls nodes use
                ' FullName.
                Node.MLProject.StoreStringIdForProperty(Node.ComponentName, HtmlStringAttribute.DatabaseName, HtmlStringAttribute.ResourceName, StringId)
            End If
            If XamlNode IsNot Nothing Then
                Node.StringId = StringId
                Node.MLProject.StoreStringIdForProperty(Node.ComponentName, Node.FullName, XamlNode.ResourceName, StringId)
            End If
            If ControlsNode IsNot Nothing Then
                Node.StringId = StringId
                Node.MLProject.StoreStringIdForProperty(Node.ComponentName, Node.FullName, ControlsNode.ResourceName, StringId)
            End If
        Next

        ' Controls. Just find the form and set it dirty
        Dim ControlsComponentsToChange = New [Set](Of clsProject)
        For Each NodeA In SelectedNodes
            If IsControls(NodeA.NodeType) Then
                ControlsComponentsToChange.Add(NodeA.MLProject)
            End If
        Next

        For Each MLProject In ControlsComponentsToChange

            Dim ComponentNames As OrderedSet(Of String) = New OrderedSet(Of String)
            Dim FcsToDo As New List(Of clsFormOrControl)

            For Each Node In SelectedNodes
                If IsControls(Node.NodeType) Then
                    If Node.MLProject Is MLProject Then
                        ComponentNames.Add(Node.ComponentName)
                    End If
                End If
            Next
            For Each ComponentName In ComponentNames
                Dim FormOrControl As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(ComponentName)
                If FormOrControl IsNot Nothing Then
                    FcsToDo.Add(FormOrControl)
                End If
            Next


            For Each FormOrControl In FcsToDo

                ' Only forms in ExplicitGlobal mode get the controls-dirty flag. Every form gets
                ' each project language marked dirty.
                If FormOrControl.EffectiveUpdateControlsMode = clsAddInSettings.enumUpdateControlsMode.ExplicitGlobal Then
                    FormOrControl.MlUpdateControlsDirty = True
                End If

                ' Set the dirty flag for each language of the project
                For Each LangInfo In FormOrControl.MLProject.Languages
                    FormOrControl.SetDirtyLanguage(LangInfo.IetfTag)
                Next

            Next

        Next


    End Sub
    ''' <summary>
    ''' Only additional-resource nodes are changed. All other selected nodes are left for the other
    ''' updaters.
    ''' </summary>
    Friend Sub UpdateStringIdsInResourcesForNodes(SelectedNodes As List(Of clsLanguageGridRow), StringId As Integer)


        For Each Node In SelectedNodes
            If IsAdditionalResources(Node.NodeType) Then

                Node.StringId = StringId
                Node.MLProject.StoreStringIdForProperty(Node.ComponentName, Node.FullName, Node.Name, StringId)

            End If
        Next

    End Sub

    ''' <summary>
    ''' The order of the tests matters. ASP nodes win over the WPF check, and any node in a WPF
    ''' project goes to the XAML view before the controls check. Nodes matching none of the tests
    ''' are ignored.
    ''' </summary>
    Private Sub UsageForm_NodeClicked(Node As clsLanguageGridRow) Handles UsageForm.NodeClicked
        If IsAsp(Node.NodeType) Then
            ShowHtmlLine(Node)
        ElseIf Node.MLProject.WPFProject Then
            ShowXamlLine(Node)
        ElseIf IsControls(Node.NodeType) Then
            ShowControlsLine(Node)
        ElseIf IsSourceTab(Node.NodeType) Then
            ShowSourceLine(Node)
        End If
    End Sub
    ''' <summary>
    ''' Asks, or reuses a stored answer, which usages of a shared string get a new string id, and
    ''' rewrites those usages. StringID returns the id now in use.
    ''' </summary>
    Friend Function CheckForMultipleUse2(Node As clsLanguageGridRow, NodesForStringId As List(Of clsLanguageGridRow), WhatWasEdited As String, NewText As String, AllowPersitant As Boolean, TranslationRemoved As Boolean,
                                                 ByRef StringID As Integer,
                                                 ByRef Cancelled As Boolean) As List(Of clsLanguageGridRow)

        Dim ApplyToAll As Boolean = False
        Dim UsageResult As enumMultipleUsage = enumMultipleUsage.muCancel
        Dim SelectedNodes As List(Of clsLanguageGridRow) = Nothing

        StringID = Node.StringId

        ' When an earlier answer was "apply to all" and persistence is allowed, the stored action
        ' is reused with every usage selected, and no dialog is shown.
        If AllowPersitant AndAlso MultiUseInfo.ApplyToAll Then
            UsageResult = MultiUseInfo.StoredAction
            SelectedNodes = NodesForStringId
        Else
            ' UsageForm is WithEvents, so NodeClicked is handled only while the dialog is shown.
            ' Setting it to Nothing afterwards detaches the handler.
            UsageForm = New frmMultipleUsage2
            UsageResult = UsageForm.ShowMultipleUsage(Node, NodesForStringId, AllowPersitant, TranslationRemoved, WhatWasEdited, NewText, SelectedNodes, ApplyToAll)
            UsageForm.Dispose()
            UsageForm = Nothing

            ' The answer is stored even when AllowPersitant is False. A later call with
            ' AllowPersitant True can then reuse it.
            MultiUseInfo.ApplyToAll = ApplyToAll
            MultiUseInfo.StoredAction = UsageResult
        End If
        If UsageResult = enumMultipleUsage.muCancel Then
            ' Cancelled is only ever set to True here, so the caller must start it at False.
            Cancelled = True
        Else

            If (SelectedNodes IsNot Nothing) Then
                ' Only these two results move the selected usages to a new cloned id. Other
                ' results keep StringID, but the rows are still repainted.
                If UsageResult = enumMultipleUsage.muHereOnly OrElse UsageResult = enumMultipleUsage.muSelectedLocations Then
                    StringID = Node.MLProject.CloneStringId(StringID)
                    ' Each updater filters SelectedNodes by its own node types, so the full list
                    ' can be passed to all of them. Nothing as NewNamedResource means a name is
                    ' looked up or fabricated per node.
                    UpdateStringIdsInSourceCodeForNodes(SelectedNodes, StringID, Nothing, NodesForStringId)
                    UpdateStringIdsInRazorForNodes(SelectedNodes, StringID, Nothing, NodesForStringId)
                    UpdateStringIdsInAspScriptForNodes(SelectedNodes, StringID, Nothing, NodesForStringId)
                    UpdateStringIdsInPropertiesForNodes(SelectedNodes, StringID)
                    UpdateStringIdsInResourcesForNodes(SelectedNodes, StringID)
                End If
                ' We changed the strngid, so we need to ensure the grid display is updated
                For Each tdp In SelectedNodes
                    tdp.InvalidateRow()
                Next
            End If
        End If

        ' This can return Nothing when the dialog yields no selection, and it returns the
        ' selection even on cancel.
        Return SelectedNodes

    End Function
    ''' <summary>
    ''' Counts every usage of the string id in the given store.
    ''' </summary>
    Private Function GetUsageCount(TransStore As ITranslationStore, EditedStringID As Integer) As Integer
        Dim usages As New List(Of clsLanguageGridRow)
        GetNodesForStringId(TransStore, EditedStringID, usages)
        Return usages.Count
    End Function

    ''' <summary>
    ''' This does nothing when the node has no associated object, the project has no translation
    ''' store, or the component is not found.
    ''' </summary>
    Private Sub ShowControlsNode(Node As clsLanguageGridRow)
        Dim MLProject = Node.MLProject
        If Node.AssociatedObject Is Nothing OrElse MLProject.TranslationStore Is Nothing Then
            ' We can;t do anything
        Else
            Dim mt = Node.MLProject.FormsAndControls.FindByInternalName(Node.ComponentName)
            If mt Is Nothing Then
                ' We can't do anything
            Else
                ' Window and WPF types go to the XAML view, and web types go to the HTML view. The
                ' empty Form-family cases fall through to ShowControlsLine, while any other UiType
                ' returns without showing anything.
                Select Case mt.UiType
                    Case enumFormOrControl.Window, enumFormOrControl.WpfUserControl
                        ShowXamlLine(Node)
                        Return
                    Case enumFormOrControl.WebPage, enumFormOrControl.WebControl, enumFormOrControl.MasterPage
                        ShowHtmlLine(Node)
                        Return
                    Case enumFormOrControl.Form
                    Case enumFormOrControl.DerivedForm
                    Case enumFormOrControl.Control
                    Case enumFormOrControl.DerivedControl
                    Case enumFormOrControl.ProdigeDrawingPicture
                    Case Else
                        Return
                End Select
                If IsTranslatable(Node.NodeType) Then
                    ShowControlsLine(Node)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Node is ByRef. After a rescan it is replaced by the matching rescanned node, and the caller
    ''' gets that node back.
    ''' </summary>
    Private Function ShowSourceLine(ByRef Node As clsLanguageGridRow) As Boolean
        ' At present used to position on a compiler error line and by clicking on the string id column

        Dim ReScanCompleted As Boolean = False

        If IsSourceCode(Node.NodeType) Then
            Dim snode As clsSourceNode = TryCast(Node, clsSourceNode)
            If snode Is Nothing Then
                ' An array (or whatever)
            Else
                Dim SourceNodeInfo As SourceNodeInfo = Node.AssociatedObject
                Dim CompName As String = Node.ComponentName
                Dim MlProject = Node.MLProject
                Dim Win As EnvDTE.Window = MlProject.FormsAndControls.GetPitByInternalName(CompName).Open(EnvDTE.Constants.vsViewKindCode)
                Dim textDoc As EnvDTE.TextDocument = CType(Win.Document.Object(""), EnvDTE.TextDocument)
                Dim RescanNeeded As Boolean = True
                Win.Visible = True

                Try

                    ' This highlights the offensive line of code
                    If snode.ParserInfo IsNot Nothing Then
                        ' This selects the stored outer span and compares it with the saved text.
                        ' A mismatch means the lines have shifted and a rescan is needed.
                        Dim Sel As EnvDTE.TextSelection = textDoc.Selection
                        Sel.MoveToLineAndOffset(snode.ParserInfo.OuterLine, snode.ParserInfo.OuterChar)
                        Sel.MoveToLineAndOffset(snode.ParserInfo.OuterEndLine, snode.ParserInfo.OuterEndChar, True)
                        ' quick check to see if we are on track
                        If Sel.Text = snode.ParserInfo.OuterText Then
                            RescanNeeded = False
                        End If
                    End If

                    If RescanNeeded Then
                        Dim cf As clsFile = MlProject.FormsAndControls.Files.FindByInternalName(CompName)
                        If cf Is Nothing Then
                            ' This is thrown inside the Try, so it ends up in the output pane
                            ' below rather than reaching the caller.
                            Throw New ApplicationException(String.Format("Failed to get ProjectItem for Component {0} in LineNumberCorrect3", CompName))
                        End If
                        Using ViewWrapper = New TextViewWrapper(cf.Pit, False)

                            ' This raw rescan plus matchup will not give us an imptively correct node, particulary if
                            ' the component has multuple models with more than onme isntance of the same html string contained

                            Log("Rescanning {0} in ShowSourceLine", cf.InternalName)
                            Dim tempComponentNode As clsLanguageGridRow = RescanSourceSingleComponent(cf)
                            If tempComponentNode IsNot Nothing Then
                                Dim matched As New List(Of clsLanguageGridRow)
                                Dim foundNode As clsLanguageGridRow = MatchUpNodeSourceCode(Node, tempComponentNode.Nodes, matched)
                                If foundNode IsNot Nothing Then
                                    Node = foundNode
                                    ReScanCompleted = True
                                    snode = TryCast(Node, clsSourceNode)
                                    Node.Selected = True
                                    Dim Sel As EnvDTE.TextSelection = textDoc.Selection
                                    ' The selection starts at the inner position, not the outer
                                    ' one used for the check above.
                                    Sel.MoveToLineAndOffset(snode.ParserInfo.InnerLine, snode.ParserInfo.InnerChar, False)
                                    If snode.IsVerbatim Then
                                        Dim multiLIneBump As Integer = snode.ParserInfo.OuterEndLine - snode.ParserInfo.OuterLine
                                        Dim remainingCount As Integer = snode.OriginalText.Length - multiLIneBump
                                        Sel.MoveToAbsoluteOffset(Sel.ActivePoint.AbsoluteCharOffset + remainingCount, True)
                                    Else
                                        Sel.CharRight(True, snode.OriginalText.Length)
                                    End If
                                End If
                            End If
                        End Using
                    End If

                Catch ex As Exception
                    ' Errors are logged and not rethrown, and ShowToolWindow still runs
                    ' afterwards.
                    oOutputPane.OutputString("Error calling TextSelection.MoveToLineAndOffset()" & vbCrLf)
                    oOutputPane.OutputString("Line: " & SourceNodeInfo.LineNumber & vbCrLf)
                    oOutputPane.OutputString("Name: " & CompName & vbCrLf)
                    oOutputPane.OutputString(ex.GetType().ToString() & vbCrLf)
                    oOutputPane.OutputString(ex.Message & vbCrLf)
                    oOutputPane.OutputString(ex.StackTrace & vbCrLf)
                End Try
                ShowToolWindow()


            End If

        ElseIf IsRazor(Node.NodeType) Then

            Dim RazorNode As clsRazorNode = TryCast(Node, clsRazorNode)
            If RazorNode IsNot Nothing Then
                Dim CompName As String = Node.ComponentName

                ' OuterPos and OuterEnd are zero-based here too, hence the +1 on each.
                Dim Win As EnvDTE.Window = Node.MLProject.FormsAndControls.Files.GetPitByInternalName(CompName).Open(EnvDTE.Constants.vsViewKindCode)
                Dim textDoc As EnvDTE.TextDocument = CType(Win.Document.Object(""), EnvDTE.TextDocument)
                Try
                    ' Any exception in this branch is swallowed silently, and ShowToolWindow is
                    ' then skipped.
                    Win.Activate()
                    Dim Sel As EnvDTE.TextSelection = textDoc.Selection
                    Sel.MoveToLineAndOffset(RazorNode.OuterPos.LineIndex + 1, RazorNode.OuterPos.CharacterIndex + 1, False)
                    Sel.MoveToLineAndOffset(RazorNode.OuterEnd.LineIndex + 1, RazorNode.OuterEnd.CharacterIndex + 1, True)

                    ShowToolWindow()

                Catch ex As Exception

                End Try
            End If
        End If
        Return ReScanCompleted
    End Function

    ''' <summary>
    ''' Correct the Line and Offset numbers in clsLanguageNode if they are wrong.
    ''' If wrong rescan the component.
    ''' </summary>
    ''' <param name="Nodes">The list of selected nodes. We will serach this rather than iterate the whole of the root node's children</param>
    ''' <param name="MLProject">The project these nodes come from</param>
    ''' <param name="CompName">The component</param>
    ''' <param name="ViewWrapper">The open document</param>
    ''' <param name="Reselect">Whether the replacement nodes found by the rescan are to be selected</param>
    ''' <remarks></remarks>
    Private Function LineNumberCorrectMultiple(Nodes As List(Of clsLanguageGridRow), MLProject As clsProject, CompName As String, ViewWrapper As TextViewWrapper, cf As clsFile, Optional Reselect As Boolean = True, Optional ByRef OriginalNode As clsLanguageGridRow = Nothing) As Boolean

        Dim RescanNeeded As Boolean = False

        Dim iOldLineCount = ViewWrapper.LineCount()

        Dim Parser = New clsSourceParser(cf.ProgLang, cf.MLProject.MlHideCommentString)
        For Each Node In Nodes
            If IsSourceCode(Node.NodeType) AndAlso Node.MLProject Is MLProject AndAlso Node.ComponentName = CompName Then
                Dim CsNode As clsSourceNode = TryCast(Node, clsSourceNode)
                If CsNode IsNot Nothing Then
                    ' A stored line past the current end of the document means the file has shrunk
                    ' since the scan.
                    If CsNode.LineNumber > iOldLineCount Then
                        RescanNeeded = True
                    ElseIf CsNode.ParserInfo Is Nothing Then
                        ' It will be a transient constant, no parser info saved
                        RescanNeeded = True
                    Else
                        Dim Sel As EnvDTE.TextSelection = ViewWrapper.TextDoc.Selection
                        Sel.MoveToLineAndOffset(CsNode.ParserInfo.OuterLine, CsNode.ParserInfo.OuterChar)
                        Sel.MoveToLineAndOffset(CsNode.ParserInfo.OuterEndLine, CsNode.ParserInfo.OuterEndChar, True)
                        ' quick check to see if we are on track
                        If Sel.Text <> CsNode.ParserInfo.OuterText Then
                            RescanNeeded = True
                        End If
                    End If

                End If
                ' One stale node is enough to force a rescan of the whole component, so checking
                ' stops at the first one.
                If RescanNeeded Then
                    Log(String.Format("Line number incorrect in {0}", CompName))
                    Exit For
                End If
            End If
        Next

        If RescanNeeded Then

            Log("Rescanning {0} in LineNumberCorrectMultiple", cf.InternalName)

            Dim LanguageNode As clsLanguageGridRow = RescanSourceSingleComponent(cf)

            ' Nodes is a List reference, so RemoveAt changes the caller's own list. OriginalNode
            ' is ByRef, so the caller learns when its node was dropped.
            If LanguageNode Is Nothing Then
                ' The file no longer considered to be of the type that contains translatable sourcecode
                ' Remove all Nodes if selected, but we also need to do it in the caller as simply removing the node from this list
                ' simply creates local copy, the original is the same but with the current node still in use as SelectedNodes() is ByVal
                For inx As Integer = Nodes.Count - 1 To 0 Step -1
                    Dim Node As clsLanguageGridRow = Nodes.Item(inx)
                    If IsSourceCode(Node.NodeType) AndAlso Node.MLProject Is MLProject AndAlso Node.ComponentName = CompName Then
                        Nodes.RemoveAt(inx)
                        If Node Is OriginalNode Then
                            OriginalNode = Nothing
                        End If
                    End If
                Next
            Else
                Log(String.Format("Examining {0} selected nodes", Nodes.Count))
                Dim NodesMatched As New List(Of clsLanguageGridRow) 'First step is to find all the selected nodes, the rest can be skipped

                ' Going backwards keeps RemoveAt and Insert at inx from shifting the indexes still
                ' to be visited.
                For inx As Integer = Nodes.Count - 1 To 0 Step -1
                    Dim NodeA As clsLanguageGridRow = Nodes.Item(inx)
                    If IsSourceCode(NodeA.NodeType) AndAlso NodeA.MLProject Is MLProject AndAlso NodeA.ComponentName = CompName Then

                        Dim Node As clsLanguageGridRow = MatchUpNodeSourceCode(NodeA, LanguageNode.Nodes, NodesMatched)
                        ' The old node is always removed. A rescanned match goes back in at the
                        ' same index, so the list order is kept, and an unmatched node simply
                        ' drops out.
                        Nodes.RemoveAt(inx)
                        If Node IsNot Nothing Then
                            Log(String.Format("Replacing node {0} with node {1}", NodeA.Name, Node.Name))
                            Nodes.Insert(inx, Node)
                            If Reselect Then
                                Node.Selected = True
                            End If
                        Else
                            Log(String.Format("Removing node {0}", NodeA.Name))
                        End If

                        ' OriginalNode follows its replacement, or becomes Nothing when no match
                        ' was found.
                        If NodeA Is OriginalNode Then
                            OriginalNode = Node
                        End If
                    End If
                Next

            End If
        End If
        ' This is True whenever a rescan ran, including when the rescan found no translatable
        ' component.
        Return RescanNeeded


    End Function
End Class
