' Searches and maintains the three language grids, which are the source code, controls and
' resources trees. Each grid has a global top-level collection, and each project has a root node
' in it. Most routines walk a TreeGridNodeCollection depth-first, parent before children, and
' append matching rows to a list the caller supplies. Thin overloads wrap them, create the list or
' start from a project root, and return the result. The project roots must first be created by the
' CreateProjectRootNode routines, because the component lookups read them from the project. The
' UpdateStringId routines find a component, then try positional matching before text matching on
' its rows, and then call the tool window to select, deselect or renumber the row found.
Imports EnvDTE
Imports EnvDTE80
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text.RegularExpressions
Imports MultiLangUtil
Imports TreeGridViewVirtual
Imports Wintellect.PowerCollections
Imports Microsoft.VisualBasic

''' <summary>
''' Stateless helpers. The shared state they read or change lives elsewhere: the global grids
''' tgvSourceGlobal, tgvControlsGlobal and tgvResourcesGlobal, the CopyInfo settings, and
''' controlToolWindow.
''' </summary>
Module modNewGridsUtil
#Region "Find component nodes in the grids"

    ''' <summary>
    ''' Factory signature that FindOrCreateEmptyComponentNode calls when no component row exists
    ''' yet. CreateComponentNode and CreateHtmlNode both match it, so the caller chooses which row
    ''' class is built.
    ''' </summary>
    Friend Delegate Function CreateNodeDelegate(ComponentName As String, cf As clsFile) As clsLanguageGridRow

    ''' <summary>
    ''' A new component row of the controls tree for the file cf.
    ''' </summary>
    Friend Function CreateComponentNode(ComponentName As String, cf As clsFile) As clsLanguageGridRow
        ' The component name serves as both the name and the full name of the new row.
        Return New clsControlsNode(enumNodeType.ntComponent, cf.MLProject, ComponentName, ComponentName, cf)
    End Function

    ''' <summary>
    ''' A new component row for the HTML page or control cf.
    ''' </summary>
    Friend Function CreateHtmlNode(ComponentName As String, cf As clsFile) As clsLanguageGridRow
        Return New clsHtmlNode(enumNodeType.ntComponent, cf.MLProject, ComponentName, ComponentName, cf, Nothing)
    End Function

    ''' <summary>
    ''' Scans only the direct children of Nodes, not deeper levels. It matches on the display Name
    ''' of component rows and returns Nothing when none matches.
    ''' </summary>
    Friend Function FindComponentNodeByRelativeName(ByVal Nodes As TreeGridNodeCollection, ByVal ComponentName As String) As clsLanguageGridRow
        Dim Result As clsLanguageGridRow
        ' The first matching row wins, so if two component rows share a name, the later one is
        ' never returned.
        Result = Nodes.FirstOrDefault(Function(x As clsLanguageGridRow) x.NodeType = enumNodeType.ntComponent AndAlso x.Name = ComponentName)
        Return Result
    End Function

    ''' <summary>
    ''' Same single-level scan as the relative-name search, but it matches the row's ComponentName
    ''' property instead of its Name. The copy, string-id and update routines use this one.
    ''' </summary>
    Friend Function FindComponentNodeByInternalName(ByVal Nodes As TreeGridNodeCollection, ByVal ComponentName As String) As clsLanguageGridRow
        Dim Result As clsLanguageGridRow
        Result = Nodes.FirstOrDefault(Function(x As clsLanguageGridRow) x.NodeType = enumNodeType.ntComponent AndAlso x.ComponentName = ComponentName)
        Return Result
    End Function

    ''' <summary>
    ''' Reuses an existing component row, emptied of its children, or creates a new row. Callers can
    ''' then refill it with freshly parsed strings.
    ''' </summary>
    Friend Function FindOrCreateEmptyComponentNode(ByVal Nodes As TreeGridNodeCollection, ByVal ComponentName As String, ByVal cf As clsFile, ByVal CreateNode As CreateNodeDelegate) As clsLanguageGridRow
        Dim RelativeName As String
        Dim Result As clsLanguageGridRow
        RelativeName = cf.RelativePath
        ' The file's relative path is tried first, and the bare component name only as a fallback.
        ' A row created under either naming is therefore reused instead of being duplicated.
        Result = FindComponentNodeByRelativeName(Nodes, RelativeName)
        If Result Is Nothing Then
            Result = FindComponentNodeByRelativeName(Nodes, ComponentName)
        End If
        If Not Result Is Nothing Then
            'Delete associated string ids
            If Result.HasChildren Then
                ' Runs before ClearNodes because it needs the child rows that are still attached.
                ' Clearing first would leave their entries behind in the project's string-id
                ' index.
                Result.MLProject.RemoveNodesFromStringIDIndex(Result.Nodes)
                Result.ClearNodes()
            End If
            ' A reused row may have been hidden earlier; it is shown again because it is about to
            ' be refilled.
            Result.IsHidden = False
        Else
            Result = CreateNode(ComponentName, cf)
            Result.ImageIndex = enumImageIndex.iiProject
            ' New rows go in sorted position by name, so the grid stays alphabetical without a
            ' separate sort pass.
            InsertNodeAlphabetically(Nodes, Result)
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Unlike FindOrCreateEmptyComponentNode, this looks up only by ComponentName and keeps any
    ''' existing children. A new row is always a plain clsLanguageGridRow.
    ''' </summary>
    Friend Function FindOrCreateComponentNodeInNodes(ByVal MLProject As clsProject, ByVal Nodes As TreeGridNodeCollection, ByVal ComponentName As String, ByVal FormOrControl As clsFormOrControl) As clsLanguageGridRow
        Dim Result As clsLanguageGridRow

        Result = FindComponentNodeByRelativeName(Nodes, ComponentName)
        If Result Is Nothing Then
            Dim cf As clsFile
            cf = Nothing
            ' FormOrControl may be Nothing, in which case the new row is created without an
            ' associated file.
            If Not FormOrControl Is Nothing Then
                cf = FormOrControl.MainFile
            End If
            Result = New clsLanguageGridRow(enumNodeType.ntComponent, MLProject, ComponentName, ComponentName, cf, Nothing)
            Result.ImageIndex = enumImageIndex.iiProject
            InsertNodeAlphabetically(Nodes, Result)
        End If
        Return Result
    End Function

    Friend Function FindComponentInSourceTreeByRelativeName(MLProject As clsProject, ByVal ComponentName As String) As clsLanguageGridRow
        ' Dereferences the project's RootNodeSource, so CreateProjectRootNodeSource must have run
        ' for this project. The other five wrappers below need their own root in the same way.
        Return FindComponentNodeByRelativeName(MLProject.RootNodeSource.Nodes, ComponentName)
    End Function

    Friend Function FindComponentInResourcesTreeByRelativeName(MLProject As clsProject, ByVal ComponentName As String) As clsLanguageGridRow
        Return FindComponentNodeByRelativeName(MLProject.RootNodeResources.Nodes, ComponentName)
    End Function

    Friend Function FindComponentInControlsTreeByRelativeName(MLProject As clsProject, ByVal ComponentName As String) As clsLanguageGridRow
        Return FindComponentNodeByRelativeName(MLProject.RootNodeControls.Nodes, ComponentName)
    End Function

    Friend Function FindComponentInSourceTreeByInternalName(MLProject As clsProject, ByVal InternalName As String) As clsLanguageGridRow
        Return FindComponentNodeByInternalName(MLProject.RootNodeSource.Nodes, InternalName)
    End Function

    Friend Function FindComponentInResourcesTreeByInternalName(MLProject As clsProject, ByVal InternalName As String) As clsLanguageGridRow
        Return FindComponentNodeByInternalName(MLProject.RootNodeResources.Nodes, InternalName)
    End Function

    Friend Function FindComponentInControlsTreeByInternalName(MLProject As clsProject, ByVal InternalName As String) As clsLanguageGridRow
        Return FindComponentNodeByInternalName(MLProject.RootNodeControls.Nodes, InternalName)
    End Function

    ''' <summary>
    ''' Checks only the direct children, comparing FullName exactly, and returns the first hit or
    ''' Nothing.
    ''' </summary>
    Friend Function FindNodeWithFullNameSimple(ByVal Nodes As TreeGridNodeCollection, ByVal FullName As String) As clsLanguageGridRow
        Dim Result As clsLanguageGridRow
        Result = Nodes.FirstOrDefault(Function(x As clsLanguageGridRow) (x.FullName = FullName))
        Return Result
    End Function

    ''' <summary>
    ''' Depth-first search, parent before children. The first row anywhere in the subtree whose
    ''' FullName matches is returned, and siblings after it are not examined.
    ''' </summary>
    Friend Function FindNodeWithFullNameRecursive(ByVal Nodes As TreeGridNodeCollection, ByVal FullName As String) As clsLanguageGridRow
        For Each Node As clsLanguageGridRow In Nodes
            Dim Result As clsLanguageGridRow
            If Node.FullName = FullName Then
                Return Node
            ElseIf Node.Nodes.Count > 0 Then
                ' A Nothing result from a subtree lets the loop continue with the next sibling.
                ' Only a real hit stops the search.
                Result = FindNodeWithFullNameRecursive(Node.Nodes, FullName)
                If Not Result Is Nothing Then
                    Return Result
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects, into a Set so each name appears once, the part of every translatable row's
    ''' FullName before the first dot. For example, "Button1.Text" and "Button1.ToolTip" both add
    ''' "Button1".
    ''' </summary>
    Friend Sub GetControlNames(ByVal Nodes As TreeGridNodeCollection, ByVal Names As [Set](Of String))
        For Each Node As clsLanguageGridRow In Nodes
            If IsTranslatable(Node.NodeType) Then
                Dim Name As String = Node.FullName
                Dim i As Integer
                i = Name.IndexOf("."c)
                ' Requiring i > 0 skips names with no dot (-1) and names that start with a dot
                ' (0), so neither adds an empty or whole name.
                If i > 0 Then
                    Name = Name.Substring(0, i)
                    Names.Add(Name)
                End If
            End If
            If Node.Nodes.Count > 0 Then
                GetControlNames(Node.Nodes, Names)
            End If
        Next
    End Sub

    Friend Function GetControlNames(ByVal Nodes As TreeGridNodeCollection) As [Set](Of String)
        Dim Result As New [Set](Of String)
        GetControlNames(Nodes, Result)
        Return Result
    End Function

#End Region

    ''' <summary>
    ''' The ByRef list is replaced by a new empty list before the search, so nothing the caller had
    ''' in it survives. All three global grids are searched in the order source, controls,
    ''' resources.
    ''' </summary>
    Friend Sub GetNodesForStringId(ByVal TransStore As ITranslationStore, ByVal StringId As Integer, ByRef NodesForStringID As List(Of clsLanguageGridRow))
        Dim Result As New List(Of clsLanguageGridRow)
        NodesForStringID = Result
        GetNodesForStringIdRecursive(tgvSourceGlobal.Nodes, TransStore, StringId, NodesForStringID)
        GetNodesForStringIdRecursive(tgvControlsGlobal.Nodes, TransStore, StringId, NodesForStringID)
        GetNodesForStringIdRecursive(tgvResourcesGlobal.Nodes, TransStore, StringId, NodesForStringID)
    End Sub

    Private Sub GetNodesForStringIdRecursive(ByVal Nodes As TreeGridNodeCollection, _
        ByVal TransStore As ITranslationStore, _
        ByVal StringId As Integer, _
        ByRef NodesForStringID As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            ' A row matches only when it is enabled, carries the requested string id, and its
            ' project uses the very same translation store instance. Equal ids from other stores
            ' are ignored.
            If IsEnabled(Node.NodeType) AndAlso _
                Node.StringId = StringId AndAlso Object.ReferenceEquals(Node.MLProject.TranslationStore, TransStore) Then
                NodesForStringID.Add(Node)
            End If
            ' Descends into rows without a project, such as top-level grouping rows, and into rows
            ' of projects on this store. Subtrees of projects on another store are skipped
            ' entirely.
            If Node.MLProject Is Nothing OrElse Object.ReferenceEquals(Node.MLProject.TranslationStore, TransStore) Then
                GetNodesForStringIdRecursive(Node.Nodes, TransStore, StringId, NodesForStringID)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Asks each row to repaint, so the grids show changed translation text for those rows.
    ''' </summary>
    Friend Sub InvalidateNodes(ByVal Nodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            Node.InvalidateRow()
        Next
    End Sub

    ''' <summary>
    ''' Typical use after a translation for one id changes: every visible row that shows that id in
    ''' any grid is refreshed.
    ''' </summary>
    Friend Sub InvalidateNodesForStringId(ByVal TransStore As ITranslationStore, StringID As Integer)
        Dim NodesForStringId As New List(Of clsLanguageGridRow)
        GetNodesForStringId(TransStore, StringID, NodesForStringId)
        InvalidateNodes(NodesForStringId)
    End Sub

    ''' <summary>
    ''' Filters a whole forest. Every row at any depth for which Condition returns True is appended,
    ''' in depth-first order with the parent before its children.
    ''' </summary>
    Friend Sub Where(ByVal Nodes As TreeGridNodeCollection, _
                     ByVal SelectedNodes As List(Of clsLanguageGridRow), _
                     ByVal Condition As Func(Of clsLanguageGridRow, Boolean))
        For Each Node As clsLanguageGridRow In Nodes
            If Condition(Node) Then
                SelectedNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                Where(Node.Nodes, SelectedNodes, Condition)
            End If
        Next
    End Sub

    Friend Sub Where(ByVal Node As clsLanguageGridRow, _
                     ByVal SelectedNodes As List(Of clsLanguageGridRow), _
                     ByVal Condition As Func(Of clsLanguageGridRow, Boolean))
        For Each ChildNode As clsLanguageGridRow In Node.Nodes
            If Condition(ChildNode) Then
                SelectedNodes.Add(ChildNode)
            End If
            If Node.HasChildren Then
                Where(ChildNode, SelectedNodes, Condition)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns a new list with the matching descendants of Node, not including Node itself. The
    ''' list is empty when Node has no children.
    ''' </summary>
    Friend Function Where(ByVal Node As clsLanguageGridRow, ByVal Condition As Func(Of clsLanguageGridRow, Boolean)) As List(Of clsLanguageGridRow)
        Dim Result As New List(Of clsLanguageGridRow)
        If Node.HasChildren Then
            Where(Node, Result, Condition)
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Builds the row list for a copy operation from the shared CopyInfo settings. Scope1 sets the
    ''' breadth: one text, one component, one project or the whole solution. Scope2 picks which
    ''' grids are included.
    ''' </summary>
    Friend Function GetNodesForCopyOperation() As List(Of clsLanguageGridRow)
        Dim Result As New List(Of clsLanguageGridRow)
        Select Case CopyInfo.Scope1
            Case enumCopyScope.csSingleText
                Result.Add(CopyInfo.CurrentNode)
            Case enumCopyScope.csComponent
                Select Case CopyInfo.Scope2
                    Case enumSearchMode.smControls
                        ' The component is found by internal name under the project's controls
                        ' root. If it is missing, nothing is added.
                        GetEnabledNodesForComponentInControlsTree(CopyInfo.MLProject, CopyInfo.ComponentName, Result)
                    Case enumSearchMode.smSourceCode
                        GetEnabledNodesForComponentInSourceTree(CopyInfo.MLProject, CopyInfo.ComponentName, Result)
                    Case enumSearchMode.smAdditionalResources
                        GetEnabledNodesForComponentInResourcesTree(CopyInfo.MLProject, CopyInfo.ComponentName, Result)
                    ' For smAll the rows are appended in the order controls, source, resources,
                    ' and the other branches below follow the same order. An unmatched Scope2
                    ' leaves the result empty.
                    Case enumSearchMode.smAll
                        GetEnabledNodesForComponentInControlsTree(CopyInfo.MLProject, CopyInfo.ComponentName, Result)
                        GetEnabledNodesForComponentInSourceTree(CopyInfo.MLProject, CopyInfo.ComponentName, Result)
                        GetEnabledNodesForComponentInResourcesTree(CopyInfo.MLProject, CopyInfo.ComponentName, Result)
                End Select
            Case enumCopyScope.csProject
                Select Case CopyInfo.Scope2
                    Case enumSearchMode.smControls
                        GetEnabledNodes(CopyInfo.MLProject.RootNodeControls, Result)
                    Case enumSearchMode.smSourceCode
                        GetEnabledNodes(CopyInfo.MLProject.RootNodeSource, Result)
                    Case enumSearchMode.smAdditionalResources
                        GetEnabledNodes(CopyInfo.MLProject.RootNodeResources, Result)
                    Case enumSearchMode.smAll
                        GetEnabledNodes(CopyInfo.MLProject.RootNodeControls, Result)
                        GetEnabledNodes(CopyInfo.MLProject.RootNodeSource, Result)
                        GetEnabledNodes(CopyInfo.MLProject.RootNodeResources, Result)
                End Select
            Case enumCopyScope.csSolution
                Select Case CopyInfo.Scope2
                    Case enumSearchMode.smControls
                        ' Solution scope walks the global grids, so rows from every project are
                        ' included.
                        GetEnabledNodes(tgvControlsGlobal.Nodes, Result)
                    Case enumSearchMode.smSourceCode
                        GetEnabledNodes(tgvSourceGlobal.Nodes, Result)
                    Case enumSearchMode.smAdditionalResources
                        GetEnabledNodes(tgvResourcesGlobal.Nodes, Result)
                    Case enumSearchMode.smAll
                        GetEnabledNodes(tgvControlsGlobal.Nodes, Result)
                        GetEnabledNodes(tgvSourceGlobal.Nodes, Result)
                        GetEnabledNodes(tgvResourcesGlobal.Nodes, Result)
                End Select
        End Select
        Return Result
    End Function

    ''' <summary>
    ''' Appends the enabled rows below the named component in the project's controls tree. Nothing
    ''' is added when the component does not exist, and the two sibling routines below do the same
    ''' for the source and resources trees.
    ''' </summary>
    Friend Sub GetEnabledNodesForComponentInControlsTree(ByVal MLProject As clsProject, ByVal InternalName As String, ByVal NodesForComponent As List(Of clsLanguageGridRow))
        Dim Node As clsLanguageGridRow
        Node = FindComponentInControlsTreeByInternalName(MLProject, InternalName)
        If Not Node Is Nothing Then
            GetEnabledNodes(Node, NodesForComponent)
        End If
    End Sub

    Friend Sub GetEnabledNodesForComponentInSourceTree(ByVal MLProject As clsProject, ByVal InternalName As String, ByVal NodesForComponent As List(Of clsLanguageGridRow))
        Dim Node As clsLanguageGridRow
        Node = FindComponentInSourceTreeByInternalName(MLProject, InternalName)
        If Not Node Is Nothing Then
            GetEnabledNodes(Node, NodesForComponent)
        End If
    End Sub

    Friend Sub GetEnabledNodesForComponentInResourcesTree(ByVal MLProject As clsProject, ByVal InternalName As String, ByVal NodesForComponent As List(Of clsLanguageGridRow))
        Dim Node As clsLanguageGridRow
        Node = FindComponentInResourcesTreeByInternalName(MLProject, InternalName)
        If Not Node Is Nothing Then
            GetEnabledNodes(Node, NodesForComponent)
        End If
    End Sub

    ''' <summary>
    ''' Narrows the component's rows to those whose string id is in StringIDs. The component row
    ''' itself is never tested, only its descendants.
    ''' </summary>
    Friend Sub GetEnabledNodesForComponentStringIDsInControlsTree(ByVal MLProject As clsProject, ByVal InternalName As String, ByVal StringIDs As ICollection(Of Integer), ByVal SelectedNodes As List(Of clsLanguageGridRow))
        Dim Node As clsLanguageGridRow
        Node = FindComponentInControlsTreeByInternalName(MLProject, InternalName)
        If Not Node Is Nothing Then
            GetEnabledNodesForStringIDs(Node.Nodes, StringIDs, SelectedNodes)
        End If
    End Sub

    Friend Sub GetEnabledNodesForComponentStringIDsInSourceTree(ByVal MLProject As clsProject, ByVal InternalName As String, ByVal StringIDs As ICollection(Of Integer), ByVal SelectedNodes As List(Of clsLanguageGridRow))
        Dim Node As clsLanguageGridRow
        Node = FindComponentInSourceTreeByInternalName(MLProject, InternalName)
        If Not Node Is Nothing Then
            GetEnabledNodesForStringIDs(Node.Nodes, StringIDs, SelectedNodes)
        End If
    End Sub

    Friend Sub GetEnabledNodesForComponentStringIDsInResourcesTree(ByVal MLProject As clsProject, ByVal InternalName As String, ByVal StringIDs As ICollection(Of Integer), ByVal SelectedNodes As List(Of clsLanguageGridRow))
        Dim Node As clsLanguageGridRow
        Node = FindComponentInResourcesTreeByInternalName(MLProject, InternalName)
        If Not Node Is Nothing Then
            GetEnabledNodesForStringIDs(Node.Nodes, StringIDs, SelectedNodes)
        End If
    End Sub

    ''' <summary>
    ''' Walks a forest of mixed projects. Rows of MLProject that are enabled and whose id is in
    ''' StringIDs are collected.
    ''' </summary>
    Friend Sub GetEnabledNodesForProjectStringIDs(ByVal MLProject As clsProject, ByVal Nodes As TreeGridNodeCollection, ByVal StringIDs As ICollection(Of Integer), ByVal SelectedNodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            If Object.ReferenceEquals(Node.MLProject, MLProject) AndAlso IsEnabled(Node.NodeType) AndAlso StringIDs.Contains(Node.StringId) Then
                SelectedNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                ' A row without a project is treated as a container, and the project filter is
                ' carried down into it.
                If Node.MLProject Is Nothing Then
                    GetEnabledNodesForProjectStringIDs(MLProject, Node.Nodes, StringIDs, SelectedNodes)
                ElseIf Object.ReferenceEquals(Node.MLProject, MLProject) Then
                    GetEnabledNodesForStringIDs(Node.Nodes, StringIDs, SelectedNodes)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' StringIDs.Contains is called once per row, so a hashed collection keeps large trees fast.
    ''' Duplicate ids in StringIDs change nothing.
    ''' </summary>
    Friend Sub GetEnabledNodesForStringIDs(ByVal Nodes As TreeGridNodeCollection, ByVal StringIDs As ICollection(Of Integer), ByVal SelectedNodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            If IsEnabled(Node.NodeType) AndAlso StringIDs.Contains(Node.StringId) Then
                SelectedNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                GetEnabledNodesForStringIDs(Node.Nodes, StringIDs, SelectedNodes)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gathers the project's enabled rows from the controls, source and resources roots, in that
    ''' order, into a new list. The roots themselves are not included.
    ''' </summary>
    Friend Function GetEnabledNodesForProjectAllGrids(ByVal MLProject As clsProject) As List(Of clsLanguageGridRow)
        Dim Result As New List(Of clsLanguageGridRow)
        GetEnabledNodes(MLProject.RootNodeControls, Result)
        GetEnabledNodes(MLProject.RootNodeSource, Result)
        GetEnabledNodes(MLProject.RootNodeResources, Result)
        Return Result
    End Function

    ''' <summary>
    ''' Same descent rule as GetEnabledNodesForProjectStringIDs: filter by project under
    ''' project-less rows, and take everything enabled under the project's own rows. Note that this
    ''' uses IsEnabled for the filtered level but GetEnabledNodes below it.
    ''' </summary>
    Friend Sub GetEnabledNodesForProject(ByVal MLProject As clsProject, ByVal Nodes As TreeGridNodeCollection, ByVal SelectedNodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            If Object.ReferenceEquals(Node.MLProject, MLProject) AndAlso IsEnabled(Node.NodeType) Then
                SelectedNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                If Node.MLProject Is Nothing Then
                    GetEnabledNodesForProject(MLProject, Node.Nodes, SelectedNodes)
                ElseIf Object.ReferenceEquals(Node.MLProject, MLProject) Then
                    GetEnabledNodes(Node.Nodes, SelectedNodes)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Selects rows by translation store rather than by project, so several projects sharing one
    ''' store are gathered together. Rows with no project are never added themselves, but they are
    ''' searched into.
    ''' </summary>
    Friend Sub GetEnabledNodesForTranslationStore(ByVal TransStore As ITranslationStore, ByVal Nodes As TreeGridNodeCollection, ByVal SelectedNodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            If Not Node.MLProject Is Nothing AndAlso Object.ReferenceEquals(Node.MLProject.TranslationStore, TransStore) AndAlso IsEnabled(Node.NodeType) Then
                SelectedNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                If Node.MLProject Is Nothing Then
                    GetEnabledNodesForTranslationStore(TransStore, Node.Nodes, SelectedNodes)
                ElseIf Object.ReferenceEquals(Node.MLProject.TranslationStore, TransStore) Then
                    GetEnabledNodes(Node.Nodes, SelectedNodes)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Despite the name, the test is IsOptionalEnabledTranslation together with a real string id.
    ''' Rows whose StringId is -1 are left out even if their type qualifies.
    ''' </summary>
    Friend Sub GetEnabledNodes(ByVal Nodes As TreeGridNodeCollection, ByVal SelectedNodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            If IsOptionalEnabledTranslation(Node.NodeType) AndAlso Node.StringId <> -1 Then
                SelectedNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                GetEnabledNodes(Node.Nodes, SelectedNodes)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Starts from the parent's children, so ParentNode itself is never added.
    ''' </summary>
    Friend Sub GetEnabledNodes(ByVal ParentNode As clsLanguageGridRow, ByVal SelectedNodes As List(Of clsLanguageGridRow))
        GetEnabledNodes(ParentNode.Nodes, SelectedNodes)
    End Sub

    Friend Function GetEnabledNodes(ByVal ParentNode As clsLanguageGridRow) As List(Of clsLanguageGridRow)
        Dim Result As New List(Of clsLanguageGridRow)
        GetEnabledNodes(ParentNode.Nodes, Result)
        Return Result
    End Function

    ''' <summary>
    ''' Project-filtered form of GetEnabledOptionalNodes. At the project-matched level, rows are
    ''' added without the StringId &lt;&gt; -1 check that the unfiltered descent applies.
    ''' </summary>
    Friend Sub GetEnabledOptionalNodesForProject(ByVal MLProject As clsProject, ByVal Nodes As TreeGridNodeCollection, ByVal SelectedNodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            If Object.ReferenceEquals(Node.MLProject, MLProject) AndAlso IsOptionalEnabledTranslation(Node.NodeType) Then
                SelectedNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                If Node.MLProject Is Nothing Then
                    GetEnabledOptionalNodesForProject(MLProject, Node.Nodes, SelectedNodes)
                ElseIf Object.ReferenceEquals(Node.MLProject, MLProject) Then
                    GetEnabledOptionalNodes(Node.Nodes, SelectedNodes)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Applies exactly the same test as GetEnabledNodes: an optional or enabled translation type
    ''' and a string id other than -1.
    ''' </summary>
    Friend Sub GetEnabledOptionalNodes(ByVal Nodes As TreeGridNodeCollection, ByVal SelectedNodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            If IsOptionalEnabledTranslation(Node.NodeType) AndAlso Node.StringId <> -1 Then
                SelectedNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                GetEnabledOptionalNodes(Node.Nodes, SelectedNodes)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects every translatable row at any depth, regardless of hidden flags, content or string
    ''' id.
    ''' </summary>
    Friend Sub GetTranslatableNodes(ByVal Nodes As TreeGridNodeCollection, ByVal SelectedNodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            If IsTranslatable(Node.NodeType) Then
                SelectedNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                GetTranslatableNodes(Node.Nodes, SelectedNodes)
            End If
        Next
    End Sub

    Friend Sub GetNonHiddenTranslatableNodes(ByVal Nodes As TreeGridNodeCollection, ByVal SelectedNodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            ' Skips hidden rows, rows in hidden blocks and rows whose original text fails
            ' HasContent. Hidden strings are not excluded here, unlike in
            ' GetNonHiddenNonEnabledNodes.
            If Not Node.IsHidden AndAlso Not Node.IsHiddenBlock AndAlso IsTranslatable(Node.NodeType) AndAlso HasContent(Node.OriginalText) Then
                SelectedNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                GetNonHiddenTranslatableNodes(Node.Nodes, SelectedNodes)
            End If
        Next
    End Sub

    Friend Sub GetNonHiddenNonEnabledNodes(ByVal Nodes As TreeGridNodeCollection, ByVal FoundNodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            ' Finds translatable rows that are not enabled and are not hidden by any of the three
            ' hidden flags.
            If Not Node.IsHidden AndAlso Not Node.IsHiddenString AndAlso Not Node.IsHiddenBlock AndAlso IsTranslatableDisabled(Node.NodeType) Then
                FoundNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                GetNonHiddenNonEnabledNodes(Node.Nodes, FoundNodes)
            End If
        Next
    End Sub

    Friend Sub GetNonHiddenNonEnabledWithTextNodes(ByVal Nodes As TreeGridNodeCollection, ByVal FoundNodes As List(Of clsLanguageGridRow), ByVal WithText As String)
        For Each Node As clsLanguageGridRow In Nodes
            ' Same filter as GetNonHiddenNonEnabledNodes, limited to rows whose original text
            ' equals WithText.
            If Not Node.IsHidden AndAlso Not Node.IsHiddenString AndAlso Not Node.IsHiddenBlock AndAlso IsTranslatableDisabled(Node.NodeType) AndAlso Node.OriginalText = WithText Then
                FoundNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                GetNonHiddenNonEnabledWithTextNodes(Node.Nodes, FoundNodes, WithText)
            End If
        Next
    End Sub

    Friend Sub GetEnabledWithTextNodes(ByVal Nodes As TreeGridNodeCollection, ByVal FoundNodes As List(Of clsLanguageGridRow), ByVal WithText As String)
        For Each Node As clsLanguageGridRow In Nodes
            ' Does not look at hidden flags, so an enabled row is found even when hidden.
            If IsEnabled(Node.NodeType) AndAlso Node.OriginalText = WithText Then
                FoundNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                GetEnabledWithTextNodes(Node.Nodes, FoundNodes, WithText)
            End If
        Next
    End Sub

    Friend Sub GetHiddenWithTextNodes(ByVal Nodes As TreeGridNodeCollection, ByVal FoundNodes As List(Of clsLanguageGridRow), ByVal WithText As String)
        For Each Node As clsLanguageGridRow In Nodes
            ' A row counts as hidden here if either IsHidden or IsHiddenString is set.
            ' IsHiddenBlock alone does not qualify it.
            If (Node.IsHidden OrElse Node.IsHiddenString) AndAlso IsTranslatable(Node.NodeType) AndAlso Node.OriginalText = WithText Then
                FoundNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                GetHiddenWithTextNodes(Node.Nodes, FoundNodes, WithText)
            End If
        Next
    End Sub

    Friend Sub GetHiddenNodes(ByVal Nodes As TreeGridNodeCollection, ByVal FoundNodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            ' Only IsHidden is checked; rows hidden through IsHiddenString or IsHiddenBlock are
            ' not collected.
            If Node.IsHidden AndAlso IsTranslatable(Node.NodeType) Then
                FoundNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                GetHiddenNodes(Node.Nodes, FoundNodes)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Hidden translatable rows at this level are added whatever their project. Below, project-less
    ''' rows are searched with the same rule, rows of MLProject have their subtree taken whole, and
    ''' other projects' subtrees are skipped.
    ''' </summary>
    Friend Sub GetHiddenNodesForProject(ByVal MLProject As clsProject, ByVal Nodes As TreeGridNodeCollection, ByVal FoundNodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            If Node.IsHidden AndAlso IsTranslatable(Node.NodeType) Then
                FoundNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                If Node.MLProject Is Nothing Then
                    GetHiddenNodesForProject(MLProject, Node.Nodes, FoundNodes)
                ElseIf Object.ReferenceEquals(Node.MLProject, MLProject) Then
                    GetHiddenNodes(Node.Nodes, FoundNodes)
                End If
            End If
        Next
    End Sub

    Friend Sub GetNonHiddenNonEnabledPropertyNodes(ByVal Nodes As TreeGridNodeCollection, _
                                                   ByVal FoundNodes As List(Of clsLanguageGridRow), _
                                                   ByVal PropName As String)
        For Each Node As clsLanguageGridRow In Nodes
            ' The property name is held in the row's ControlsNodeInfo. TryCast yields Nothing for
            ' rows that carry another kind of info, and those rows are simply passed over.
            If Not Node.IsHidden AndAlso Not Node.IsHiddenBlock AndAlso IsTranslatableDisabled(Node.NodeType) Then
                Dim oci As ControlsNodeInfo
                oci = TryCast(Node.AssociatedObject, ControlsNodeInfo)
                ' Compares the property's SimpleName with PropName. For example, PropName "Text"
                ' matches every non-enabled "Text" property of every control in the subtree.
                If Not oci Is Nothing AndAlso oci.SimpleName = PropName Then
                    FoundNodes.Add(Node)
                End If
            End If
            If Node.Nodes.Count > 0 Then
                GetNonHiddenNonEnabledPropertyNodes(Node.Nodes, FoundNodes, PropName)
            End If
        Next
    End Sub

    Friend Sub GetEnabledPropertyNodes(ByVal Nodes As TreeGridNodeCollection, _
                                       ByVal FoundNodes As List(Of clsLanguageGridRow), _
                                       ByVal PropName As String)
        For Each Node As clsLanguageGridRow In Nodes
            ' Enabled rows are taken whatever their hidden flags.
            If IsEnabled(Node.NodeType) Then
                Dim oci As ControlsNodeInfo
                oci = TryCast(Node.AssociatedObject, ControlsNodeInfo)
                If Not oci Is Nothing AndAlso oci.SimpleName = PropName Then
                    FoundNodes.Add(Node)
                End If
            End If
            If Node.Nodes.Count > 0 Then
                GetEnabledPropertyNodes(Node.Nodes, FoundNodes, PropName)
            End If
        Next
    End Sub

    Friend Sub GetHiddenPropertyNodes(ByVal Nodes As TreeGridNodeCollection, _
                                      ByVal FoundNodes As List(Of clsLanguageGridRow), _
                                      ByVal PropName As String)
        For Each Node As clsLanguageGridRow In Nodes
            ' Only rows flagged IsHidden qualify; the other hidden flags are not consulted.
            If Node.IsHidden AndAlso IsTranslatable(Node.NodeType) Then
                Dim oci As ControlsNodeInfo
                oci = TryCast(Node.AssociatedObject, ControlsNodeInfo)
                If Not oci Is Nothing AndAlso oci.SimpleName = PropName Then
                    FoundNodes.Add(Node)
                End If
            End If
            If Node.Nodes.Count > 0 Then
                GetHiddenPropertyNodes(Node.Nodes, FoundNodes, PropName)
            End If
        Next
    End Sub


    Friend Sub GetNonHiddenNonEnabledAttributeNodes(ByVal Nodes As TreeGridNodeCollection, _
                                                    ByVal FoundNodes As List(Of clsLanguageGridRow), _
                                                    ByVal PropName As String)
        For Each Node As clsLanguageGridRow In Nodes
            ' HTML rows carry an HtmlStringInfo. Here PropName is matched against its
            ' AttributeName rather than a control property name.
            If Not Node.IsHidden AndAlso Not Node.IsHiddenBlock AndAlso IsTranslatableDisabled(Node.NodeType) Then
                Dim oci As HtmlStringInfo
                oci = TryCast(Node.AssociatedObject, HtmlStringInfo)
                If Not oci Is Nothing AndAlso oci.AttributeName = PropName Then
                    FoundNodes.Add(Node)
                End If
            End If
            If Node.Nodes.Count > 0 Then
                GetNonHiddenNonEnabledAttributeNodes(Node.Nodes, FoundNodes, PropName)
            End If
        Next
    End Sub

    Friend Sub GetEnabledAttributeNodes(ByVal Nodes As TreeGridNodeCollection, _
                                        ByVal FoundNodes As List(Of clsLanguageGridRow), _
                                        ByVal PropName As String)
        For Each Node As clsLanguageGridRow In Nodes
            ' Enabled counterpart of GetNonHiddenNonEnabledAttributeNodes; hidden flags are
            ' ignored.
            If IsEnabled(Node.NodeType) Then
                Dim oci As HtmlStringInfo
                oci = TryCast(Node.AssociatedObject, HtmlStringInfo)
                If Not oci Is Nothing AndAlso oci.AttributeName = PropName Then
                    FoundNodes.Add(Node)
                End If
            End If
            If Node.Nodes.Count > 0 Then
                GetEnabledAttributeNodes(Node.Nodes, FoundNodes, PropName)
            End If
        Next
    End Sub

    Friend Sub GetHiddenAttributeNodes(ByVal Nodes As TreeGridNodeCollection, _
                                       ByVal FoundNodes As List(Of clsLanguageGridRow), _
                                       ByVal PropName As String)
        For Each Node As clsLanguageGridRow In Nodes
            ' Counterpart of GetHiddenPropertyNodes for HTML attribute rows.
            If Node.IsHidden AndAlso IsTranslatable(Node.NodeType) Then
                Dim oci As HtmlStringInfo
                oci = TryCast(Node.AssociatedObject, HtmlStringInfo)
                If Not oci Is Nothing AndAlso oci.AttributeName = PropName Then
                    FoundNodes.Add(Node)
                End If
            End If
            If Node.Nodes.Count > 0 Then
                GetHiddenAttributeNodes(Node.Nodes, FoundNodes, PropName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects every enabled named-resource row whose FullName equals the given name. The update
    ''' routines use it to find the resource rows that share a renumbered string's name.
    ''' </summary>
    Friend Sub GetNodesForNamedResource(ByVal Nodes As TreeGridNodeCollection, _
                                        ByVal FoundNodes As List(Of clsLanguageGridRow), _
                                        ByVal FullResourceName As String)
        For Each Node As clsLanguageGridRow In Nodes
            If IsNamedResourceEnabled(Node.NodeType) AndAlso Node.FullName = FullResourceName Then
                FoundNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                GetNodesForNamedResource(Node.Nodes, FoundNodes, FullResourceName)
            End If
        Next
    End Sub

    Friend Sub GetNodesForLocalizerResource(ByVal Nodes As TreeGridNodeCollection, _
                                            ByVal FoundNodes As List(Of clsLanguageGridRow), _
                                            ByVal ClassName As String, _
                                            ByVal ResourceName As String)
        For Each Node As clsLanguageGridRow In Nodes
            ' Only source rows, meaning those that cast to clsSourceNode, can match, because the
            ' class name is stored there. Both the class and the resource name must be equal.
            If IsLocalizerEnabled(Node.NodeType) Then
                Dim sn As clsSourceNode
                sn = TryCast(Node, clsSourceNode)
                If Not sn Is Nothing AndAlso sn.ClassName = ClassName AndAlso Node.FullName = ResourceName Then
                    FoundNodes.Add(Node)
                End If
            End If
            If Node.Nodes.Count > 0 Then
                GetNodesForLocalizerResource(Node.Nodes, FoundNodes, ClassName, ResourceName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stops descending at the first component row on each path, so components nested inside
    ''' another component are not returned. Non-component rows are always searched into.
    ''' </summary>
    Friend Sub GetComponentNodes(ByVal Nodes As TreeGridNodeCollection, ByVal FoundNodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            If Node.NodeType = enumNodeType.ntComponent Then
                FoundNodes.Add(Node)
            Else
                GetComponentNodes(Node.Nodes, FoundNodes)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Flattens the forest in depth-first order with each parent before its children. Every row is
    ''' included, whatever its type.
    ''' </summary>
    Friend Sub GetAllNodes(ByVal Nodes As TreeGridNodeCollection, ByVal FoundNodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            FoundNodes.Add(Node)
            If Node.Nodes.Count > 0 Then
                GetAllNodes(Node.Nodes, FoundNodes)
            End If
        Next
    End Sub

    Friend Sub GetMlStringNodes(ByVal Nodes As TreeGridNodeCollection, ByVal SelectedNodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            ' Only the exact type ntSourceCodeStringEnabled counts, not the other enabled source
            ' types.
            If Node.NodeType = enumNodeType.ntSourceCodeStringEnabled Then
                SelectedNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                GetMlStringNodes(Node.Nodes, SelectedNodes)
            End If
        Next
    End Sub

    Friend Function GetMlStringNodes(ByVal MLProject As clsProject) As List(Of clsLanguageGridRow)
        Dim Result As New List(Of clsLanguageGridRow)
        GetMlStringNodes(MLProject.RootNodeSource.Nodes, Result)
        Return Result
    End Function

    ''' <summary>
    ''' Collects rows of the types that IsNotNamedResource_IsEnabled accepts, at any depth.
    ''' </summary>
    Friend Sub GetPotentialNamedResourceNodesWPF(ByVal Nodes As TreeGridNodeCollection, ByVal SelectedNodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            If IsNotNamedResource_IsEnabled(Node.NodeType) Then
                SelectedNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                GetPotentialNamedResourceNodesWPF(Node.Nodes, SelectedNodes)
            End If
        Next
    End Sub

    ''' <summary>
    ''' WPF rows live in the controls grid, so this starts at the controls root rather than the
    ''' source root.
    ''' </summary>
    Friend Function GetPotentialNamedResourceNodesWPF(ByVal MLProject As clsProject) As List(Of clsLanguageGridRow)
        Dim Result As New List(Of clsLanguageGridRow)
        GetPotentialNamedResourceNodesWPF(MLProject.RootNodeControls.Nodes, Result)
        Return Result
    End Function

    ''' <summary>
    ''' Stops at the first qualifying row, so the cost is often far less than a full walk. The
    ''' result is False for an empty collection.
    ''' </summary>
    Friend Function AnyMlStringNodes(ByVal Nodes As TreeGridNodeCollection) As Boolean
        For Each Node As clsLanguageGridRow In Nodes
            If Node.NodeType = enumNodeType.ntSourceCodeStringEnabled Then
                Return True
            End If
            If Node.Nodes.Count > 0 AndAlso AnyMlStringNodes(Node.Nodes) Then
                Return True
            End If
        Next
        Return False
    End Function

    Friend Function AnyMlStringNodes(ByVal MLProject As clsProject) As Boolean
        Return AnyMlStringNodes(MLProject.RootNodeSource.Nodes)
    End Function

    ''' <summary>
    ''' Short-circuit counterpart of GetPotentialNamedResourceNodesWPF; it returns on the first
    ''' qualifying row at any depth.
    ''' </summary>
    Friend Function AnyPotentialNamedResourceNodes_WPF(ByVal Nodes As TreeGridNodeCollection) As Boolean
        For Each Node As clsLanguageGridRow In Nodes
            If IsNotNamedResource_IsEnabled(Node.NodeType) Then
                Return True
            End If
            If Node.Nodes.Count > 0 AndAlso AnyPotentialNamedResourceNodes_WPF(Node.Nodes) Then
                Return True
            End If
        Next
        Return False
    End Function

    Friend Function AnyPotentialNamedResourceNodes_WPF(ByVal MLProject As clsProject) As Boolean
        Return AnyPotentialNamedResourceNodes_WPF(MLProject.RootNodeControls.Nodes)
    End Function

    Friend Function AnyNamedResourceNodes(ByVal Nodes As TreeGridNodeCollection) As Boolean
        For Each Node As clsLanguageGridRow In Nodes
            If IsNamedResourceEnabled(Node.NodeType) Then
                Return True
            End If
            If Node.Nodes.Count > 0 AndAlso AnyNamedResourceNodes(Node.Nodes) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Searches the source tree. AnyNamedResourceNodes_WPF below applies the same test to the
    ''' controls tree instead.
    ''' </summary>
    Friend Function AnyNamedResourceNodes(ByVal MLProject As clsProject) As Boolean
        Return AnyNamedResourceNodes(MLProject.RootNodeSource.Nodes)
    End Function

    Friend Function AnyNamedResourceNodes_WPF(ByVal MLProject As clsProject) As Boolean
        Return AnyNamedResourceNodes(MLProject.RootNodeControls.Nodes)
    End Function

    Friend Sub GetNamedResourceNodes(ByVal Nodes As TreeGridNodeCollection, ByVal SelectedNodes As List(Of clsLanguageGridRow))
        For Each Node As clsLanguageGridRow In Nodes
            If IsNamedResourceEnabled(Node.NodeType) Then
                SelectedNodes.Add(Node)
            End If
            If Node.Nodes.Count > 0 Then
                GetNamedResourceNodes(Node.Nodes, SelectedNodes)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Named resources are read from the source tree here, and from the controls tree in the _WPF
    ''' variant that follows.
    ''' </summary>
    Friend Function GetNamedResourceNodes(ByVal MLProject As clsProject) As List(Of clsLanguageGridRow)
        Dim Result As New List(Of clsLanguageGridRow)
        GetNamedResourceNodes(MLProject.RootNodeSource.Nodes, Result)
        Return Result
    End Function

    Friend Function GetNamedResourceNodes_WPF(ByVal MLProject As clsProject) As List(Of clsLanguageGridRow)
        Dim Result As New List(Of clsLanguageGridRow)
        GetNamedResourceNodes(MLProject.RootNodeControls.Nodes, Result)
        Return Result
    End Function

    ''' <summary>
    ''' Positional match: finds the child row on the given source line that carries the old or the
    ''' new id. Every child must carry a SourceNodeInfo, because CType is applied to each one before
    ''' the line is compared.
    ''' </summary>
    Friend Function FindSourceGridIndex_Strategy_1(ByVal ComponentNode As clsLanguageGridRow, _
                                                   ByVal LineNumber As Integer, _
                                                   ByVal OldId As Integer, _
                                                   ByVal NewID As Integer, _
                                                 ByVal OriginalText As String) As clsLanguageGridRow
        Dim Found As Boolean
        Found = False
        For Each Node As clsLanguageGridRow In ComponentNode.Nodes
            Dim sni As SourceNodeInfo
            sni = CType(Node.AssociatedObject, SourceNodeInfo)
            If LineNumber = sni.LineNumber Then
                Found = True
                If Node.StringId = OldId Then
                    Log("Match found in source code grid at index {0}, line number {1} and (old) String ID {2}", Node.VirtualIndex, LineNumber, OldId)
                    Return Node
                ElseIf Node.StringId = NewID Then
                    Log("Match found in source code grid at index {0}, line number {1} and (new) String ID {2}", Node.VirtualIndex, LineNumber, NewID)
                    Return Node
                End If
            ElseIf Found Then
                Exit For
            End If
        Next
        Log("Strategy 1 failed. Line number probably changed since export.")
        Return Nothing
    End Function

    ''' <summary>
    ''' Text match: succeeds only when exactly one enabled child has this original text. Zero or
    ''' several matches fail, so an ambiguous text is never guessed. The line number and both ids
    ''' are not used.
    ''' </summary>
    Friend Function FindSourceGridIndex_Strategy_2(ByVal ComponentNode As clsLanguageGridRow, _
                                                   ByVal LineNumber As Integer, _
                                                   ByVal OldId As Integer, _
                                                   ByVal NewID As Integer, _
                                                   ByVal OriginalText As String) As clsLanguageGridRow
        Dim Count As Integer
        Dim FoundNode As clsLanguageGridRow = Nothing
        Count = 0
        For Each Node As clsLanguageGridRow In ComponentNode.Nodes
            If IsEnabled(Node.NodeType) AndAlso Node.OriginalText = OriginalText Then
                FoundNode = Node
                Count += 1
            End If
        Next
        ' If OriginalText came back empty because the store lookup failed, only rows with empty
        ' original text can match.
        If Count = 1 Then
            Log("Text {0} found in source code grid at index {1}", OriginalText, FoundNode.VirtualIndex)
            Return FoundNode
        Else
            Log("Strategy 2 failed.")
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Overload keyed by the containing function name and a line offset inside it, which survives
    ''' edits elsewhere in the file. Each child must carry a SourceNodeInfo.
    ''' </summary>
    Friend Function FindSourceGridIndex_Strategy_1(ByVal ComponentNode As clsLanguageGridRow, _
                                                   ByVal ElementName As String, _
                                                   ByVal LineOffset As Integer, _
                                                   ByVal OldId As Integer, _
                                                   ByVal NewID As Integer, _
                                                  ByVal OriginalText As String) As clsLanguageGridRow
        Dim Found As Boolean
        Found = False
        For Each Node As clsLanguageGridRow In ComponentNode.Nodes
            Dim sni As SourceNodeInfo
            sni = CType(Node.AssociatedObject, SourceNodeInfo)
            ' Both the function name and the relative line must match. The rows matching both are
            ' assumed to be contiguous, as in the line-number overload.
            If sni.FunctionName = ElementName AndAlso sni.RelativeLineNumber = LineOffset Then
                Found = True
                If Node.StringId = OldId Then
                    ' The {2:D3} format pads the offset to three digits; for example, offset 7 is
                    ' logged as "+007".
                    Log("Match found in source code grid at index {0}, function {1}+{2:D3} and (old) String ID {3}", Node.VirtualIndex, ElementName, LineOffset, OldId)
                    Return Node
                ElseIf Node.StringId = NewID Then
                    Log("Match found in source code grid at index {0}, function {1}+{2:D3} and (new) String ID {3}", Node.VirtualIndex, ElementName, LineOffset, NewID)
                    Return Node
                End If
            ElseIf Found Then
                Exit For
            End If
        Next
        Log("Strategy 1 failed. Function probably edited since export.")
        Return Nothing
    End Function

    ''' <summary>
    ''' Text match confined to the function: only enabled rows of ElementName are compared, and the
    ''' scan ends at the first enabled row of another function after the run. LineOffset and the ids
    ''' are not used.
    ''' </summary>
    Friend Function FindSourceGridIndex_Strategy_2(ByVal ComponentNode As clsLanguageGridRow, _
                                                   ByVal ElementName As String, _
                                                   ByVal LineOffset As Integer, _
                                                   ByVal OldId As Integer, _
                                                   ByVal NewID As Integer, _
                                                  ByVal OriginalText As String) As clsLanguageGridRow
        Dim Count As Integer
        Dim FoundNode As clsLanguageGridRow = Nothing
        Dim Found As Boolean
        Count = 0
        Found = False
        For Each Node As clsLanguageGridRow In ComponentNode.Nodes
            Dim sni As SourceNodeInfo
            sni = CType(Node.AssociatedObject, SourceNodeInfo)
            ' Disabled rows are skipped without ending the run, so a disabled row between two rows
            ' of the same function does not cut the search short.
            If IsEnabled(Node.NodeType) Then
                If sni.FunctionName = ElementName Then
                    Found = True
                    If Node.OriginalText = OriginalText Then
                        FoundNode = Node
                        Count += 1
                    End If
                Else
                    If Found Then
                        Exit For
                    End If
                End If
            End If
        Next
        If Count = 1 Then
            Log("Text {0} found in source code grid at index {1}", OriginalText, FoundNode.VirtualIndex)
            Return FoundNode
        Else
            Log("Strategy 2 failed.")
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Positional match for script strings in the controls grid. Only ASP script rows are
    ''' considered, and their line is read from the SubStringInfo OuterLine.
    ''' </summary>
    Friend Function FindScriptGridIndex_Strategy_1(ByVal ComponentNode As clsLanguageGridRow, _
                                                   ByVal LineNumber As Integer, _
                                                   ByVal OldId As Integer, _
                                                   ByVal NewID As Integer, _
                                                   ByVal OriginalText As String) As clsLanguageGridRow
        Dim Found As Boolean
        Found = False
        For Each Node As clsLanguageGridRow In ComponentNode.Nodes
            ' Rows that are not script rows neither start nor end the line run; they are stepped
            ' over.
            If IsAspScript(Node.NodeType) Then
                Dim ssi As SubStringInfo
                ssi = CType(Node.AssociatedObject, SubStringInfo)
                If LineNumber = ssi.OuterLine Then
                    Found = True
                    If Node.StringId = OldId Then
                        Log("Match found in source code grid at index {0}, line number {1} and (old) String ID {2}", Node.VirtualIndex, LineNumber, OldId)
                        Return Node
                    ElseIf Node.StringId = NewID Then
                        Log("Match found in source code grid at index {0}, line number {1} and (new) String ID {2}", Node.VirtualIndex, LineNumber, NewID)
                        Return Node
                    End If
                ElseIf Found Then
                    Exit For
                End If
            End If
        Next
        Log("Strategy 1 failed. Line number probably changed since export.")
        Return Nothing
    End Function

    ''' <summary>
    ''' Unlike the positional version, this compares all enabled children, not just script rows. The
    ''' line number is ignored, and exactly one text match is required.
    ''' </summary>
    Friend Function FindScriptGridIndex_Strategy_2(ByVal ComponentNode As clsLanguageGridRow, _
                                                   ByVal LineNumber As Integer, _
                                                   ByVal OldId As Integer, _
                                                   ByVal NewID As Integer, _
                                                   ByVal OriginalText As String) As clsLanguageGridRow
        Dim Count As Integer
        Dim FoundNode As clsLanguageGridRow = Nothing
        Count = 0
        For Each Node As clsLanguageGridRow In ComponentNode.Nodes
            If IsEnabled(Node.NodeType) AndAlso Node.OriginalText = OriginalText Then
                FoundNode = Node
                Count += 1
            End If
        Next
        If Count = 1 Then
            Log("Text {0} found in source code grid at index {1}", OriginalText, FoundNode.VirtualIndex)
            Return FoundNode
        Else
            Log("Strategy 2 failed.")
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Reapplies an id change to a source row. It finds the component by internal name, recovers
    ''' the original text for the old id, locates the row by line and then by text, and updates the
    ''' tool window.
    ''' </summary>
    Friend Sub UpdateStringIdForSource( _
        ByVal MLProject As clsProject, _
        ByVal OldId As Integer, _
        ByVal NewId As Integer, _
        ByVal InternalName As String, _
        ByVal LineNumber As Integer, _
        ByVal HasBeenSelected As Boolean, _
        ByVal HasBeenDeselected As Boolean _
        )
        Dim lgrComponent As clsLanguageGridRow
        ' A component that is not in this project's source tree makes the routine a no-op.
        lgrComponent = FindComponentInSourceTreeByInternalName(MLProject, InternalName)
        If Not lgrComponent Is Nothing Then
            Dim TranslationLanguage As String
            Dim OriginalText As String
            Dim NodeFound As clsLanguageGridRow

            'First, find the translation language IETF tag.
            Try
                ' The text is looked up in the project's original language for the old id. Any
                ' failure, such as an id unknown to the store, leaves the text empty, so that
                ' strategy 2 can only match empty rows.
                TranslationLanguage = MLProject.OriginalIetfTag
                OriginalText = MLProject.TranslationStore.TranslationForIDAndLang(OldId, TranslationLanguage).Text
            Catch ex As Exception
                OriginalText = ""
            End Try

            ' Strategy 2 is tried only when the positional match fails, because the text match is
            ' less exact.
            NodeFound = FindSourceGridIndex_Strategy_1(lgrComponent, LineNumber, OldId, NewId, OriginalText)
            If NodeFound Is Nothing Then
                NodeFound = FindSourceGridIndex_Strategy_2(lgrComponent, LineNumber, OldId, NewId, OriginalText)
            End If
            If Not NodeFound Is Nothing Then
                Dim SelectedNodes As New List(Of clsLanguageGridRow)
                SelectedNodes.Add(NodeFound)
                ' Deselection takes precedence. A deselected row is not renumbered, even when
                ' HasBeenSelected is also True.
                If HasBeenDeselected Then
                    controlToolWindow.SelectOrDeselectSourceNodes(False, SelectedNodes, False, False)
                Else
                    If HasBeenSelected Then
                        controlToolWindow.SelectOrDeselectSourceNodes(True, SelectedNodes, False, False)
                    End If
                    ' No renumbering is needed when strategy 1 matched the row by the new id
                    ' already.
                    If NodeFound.StringId <> NewId Then
                        Dim FoundNameResourceNodes As New List(Of clsLanguageGridRow)
                        ' Named-resource rows with the same full name, from both the source and
                        ' controls trees, are passed along to the tool window with the renumbered
                        ' row.
                        GetNodesForNamedResource(MLProject.RootNodeSource.Nodes, FoundNameResourceNodes, NodeFound.FullName)
                        GetNodesForNamedResource(MLProject.RootNodeControls.Nodes, FoundNameResourceNodes, NodeFound.FullName)
                        controlToolWindow.UpdateStringIdsInSourceCodeForNodes(SelectedNodes, NewId, Nothing, FoundNameResourceNodes)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as UpdateStringIdForSource, but the row is located by function name and line
    ''' offset, which still fits after lines above the function moved.
    ''' </summary>
    Friend Sub UpdateStringIdForSourceElement( _
        ByVal MLProject As clsProject, _
        ByVal OldId As Integer, _
        ByVal NewId As Integer, _
        ByVal InternalName As String, _
        ByVal ElementName As String, _
        ByVal LineOffset As Integer, _
        ByVal HasBeenSelected As Boolean, _
        ByVal HasBeenDeselected As Boolean _
        )
        Dim lgrComponent As clsLanguageGridRow
        lgrComponent = FindComponentInSourceTreeByInternalName(MLProject, InternalName)
        If Not lgrComponent Is Nothing Then
            Dim TranslationLanguage As String
            Dim OriginalText As String
            Dim NodeFound As clsLanguageGridRow

            'First, find the translation language IETF tag.
            Try
                TranslationLanguage = MLProject.OriginalIetfTag
                OriginalText = MLProject.TranslationStore.TranslationForIDAndLang(OldId, TranslationLanguage).Text
            Catch ex As Exception
                OriginalText = ""
            End Try

            ' The element-keyed overloads of both strategies are chosen by their extra ElementName
            ' and LineOffset arguments.
            NodeFound = FindSourceGridIndex_Strategy_1(lgrComponent, ElementName, LineOffset, OldId, NewId, OriginalText)
            If NodeFound Is Nothing Then
                NodeFound = FindSourceGridIndex_Strategy_2(lgrComponent, ElementName, LineOffset, OldId, NewId, OriginalText)
            End If
            If Not NodeFound Is Nothing Then
                Dim SelectedNodes As New List(Of clsLanguageGridRow)
                SelectedNodes.Add(NodeFound)
                If HasBeenDeselected Then
                    controlToolWindow.SelectOrDeselectSourceNodes(False, SelectedNodes, False, False)
                Else
                    If HasBeenSelected Then
                        controlToolWindow.SelectOrDeselectSourceNodes(True, SelectedNodes, False, False)
                    End If
                    If NodeFound.StringId <> NewId Then
                        Dim FoundNameResourceNodes As New List(Of clsLanguageGridRow)
                        GetNodesForNamedResource(MLProject.RootNodeSource.Nodes, FoundNameResourceNodes, NodeFound.FullName)
                        GetNodesForNamedResource(MLProject.RootNodeControls.Nodes, FoundNameResourceNodes, NodeFound.FullName)
                        controlToolWindow.UpdateStringIdsInSourceCodeForNodes(SelectedNodes, NewId, Nothing, FoundNameResourceNodes)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Script strings belong to the controls grid, so the component is looked up there instead of
    ''' in the source tree.
    ''' </summary>
    Friend Sub UpdateStringIdForScript( _
        ByVal MLProject As clsProject, _
        ByVal OldId As Integer, _
        ByVal NewId As Integer, _
        ByVal InternalName As String, _
        ByVal LineNumber As Integer, _
        ByVal HasBeenSelected As Boolean, _
        ByVal HasBeenDeselected As Boolean _
        )
        Dim lgrComponent As clsLanguageGridRow
        lgrComponent = FindComponentInControlsTreeByInternalName(MLProject, InternalName)
        If Not lgrComponent Is Nothing Then
            Dim TranslationLanguage As String
            Dim OriginalText As String
            Dim NodeFound As clsLanguageGridRow

            'First, find the translation language IETF tag.
            Try
                TranslationLanguage = MLProject.OriginalIetfTag
                OriginalText = MLProject.TranslationStore.TranslationForIDAndLang(OldId, TranslationLanguage).Text
            Catch ex As Exception
                OriginalText = ""
            End Try

            ' The script strategies keep to ASP script rows positionally but fall back to any
            ' enabled row with the same text.
            NodeFound = FindScriptGridIndex_Strategy_1(lgrComponent, LineNumber, OldId, NewId, OriginalText)
            If NodeFound Is Nothing Then
                NodeFound = FindScriptGridIndex_Strategy_2(lgrComponent, LineNumber, OldId, NewId, OriginalText)
            End If
            If Not NodeFound Is Nothing Then
                Dim SelectedNodes As New List(Of clsLanguageGridRow)
                SelectedNodes.Add(NodeFound)
                If HasBeenDeselected Then
                    controlToolWindow.SelectOrDeselectSourceNodes(False, SelectedNodes, False, False)
                Else
                    If HasBeenSelected Then
                        controlToolWindow.SelectOrDeselectSourceNodes(True, SelectedNodes, False, False)
                    End If
                    ' Script rows are renumbered through the property update path, and no
                    ' named-resource rows are gathered for them.
                    If NodeFound.StringId <> NewId Then
                        controlToolWindow.UpdateStringIdsInPropertiesForNodes(SelectedNodes, NewId)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' For each extended property among the parent's direct children, removes at most one simple
    ''' property whose ResourceName equals its own, ignoring case. The extended property is kept.
    ''' </summary>
    Friend Sub RemoveDuplicateProperties(ByVal ParentNode As clsLanguageGridRow)
        If ParentNode.Nodes.Count > 0 Then
            Dim i As Integer
            i = ParentNode.Nodes.Count - 1
            ' Walking backwards keeps the indexes below the current one valid when a child is
            ' removed.
            Do While i >= 0
                Dim Node As clsLanguageGridRow
                Dim Type1 As enumNodeType
                Node = CType(ParentNode.Nodes.Item(i), clsLanguageGridRow)
                Type1 = Node.NodeType
                If Type1 = enumNodeType.ntExtendedProperty OrElse _
                    Type1 = enumNodeType.ntExtendedPropertyDisabled Then
                    Dim Property1 As clsControlsNodeBase
                    Property1 = TryCast(Node, clsControlsNodeBase)
                    If Not Property1 Is Nothing Then
                        Dim PropertyName As String
                        PropertyName = Property1.ResourceName
                        Dim j As Integer
                        ' The inner scan also runs from the end, so when several simple properties
                        ' share the name, the one with the highest index is removed.
                        j = ParentNode.Nodes.Count - 1
                        Do While j >= 0
                            Dim PropNode2 As clsLanguageGridRow
                            Dim Type2 As enumNodeType
                            PropNode2 = CType(ParentNode.Nodes.Item(j), clsLanguageGridRow)
                            Type2 = PropNode2.NodeType
                            If Type2 = enumNodeType.ntSimpleProperty OrElse _
                                Type2 = enumNodeType.ntSimplePropertyDisabled Then
                                Dim Property2 As clsControlsNodeBase
                                Property2 = TryCast(PropNode2, clsControlsNodeBase)
                                If Not Property2 Is Nothing Then
                                    Dim PropertyName2 As String
                                    PropertyName2 = Property2.ResourceName
                                    ' A True third argument makes the comparison case-insensitive,
                                    ' so "Text" and "text" count as duplicates.
                                    If String.Compare(PropertyName, PropertyName2, True) = 0 Then
                                        Log("Removing duplicate property: " & PropertyName)
                                        ParentNode.Nodes.Remove(PropNode2)
                                        ' A removal above i does not shift the current row, so the
                                        ' inner loop just ends and the outer i -= 1 moves on.
                                        If j >= i Then
                                            Exit Do
                                        End If
                                        ' A removal below i shifts the current row down by one.
                                        ' This decrement keeps i on it, and the decrement at the
                                        ' bottom of the loop then passes it. For example, with
                                        ' [simple "Text", extended "text"], i goes 1, then 0, then
                                        ' -1, and one row remains.
                                        i -= 1
                                        Exit Do
                                    End If
                                End If
                            End If
                            j -= 1
                        Loop
                    End If
                End If
                i -= 1
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Chooses the component's icon from the name of its root type. Any name not listed falls
    ''' through to the project icon.
    ''' </summary>
    Friend Sub SetComponentNodeImageControls(ByVal ComponentNode As clsLanguageGridRow, ByVal RootName As String)
        Try
            If RootName = "System.Windows.Forms.Form" Then
                ComponentNode.ImageIndex = enumImageIndex.iiForm
            ElseIf RootName = "System.Windows.Forms.UserControl" Then
                ComponentNode.ImageIndex = enumImageIndex.iiUserControlBlack
            ElseIf RootName = "System.Web.UI.Page" Then
                ComponentNode.ImageIndex = enumImageIndex.iiWebPage
            ElseIf RootName = "System.Web.UI.UserControl" Then
                ComponentNode.ImageIndex = enumImageIndex.iiWebUserControl
            ElseIf RootName = "System.Web.UI.MasterPage" Then
                ComponentNode.ImageIndex = enumImageIndex.iiDialog
            ElseIf RootName = "Prodige.Drawing.Picture" Then
                ComponentNode.ImageIndex = enumImageIndex.iiBitmap
            ElseIf RootName = "DevExpress.XtraReports.UI.XtraReport" Then
                ComponentNode.ImageIndex = enumImageIndex.iiReport
            ElseIf RootName = "Dialog" Then
                ComponentNode.ImageIndex = enumImageIndex.iiForm
            ElseIf RootName = "Menu" Then
                ComponentNode.ImageIndex = enumImageIndex.iiMenu
            ElseIf RootName = "System.Windows.Controls.Page" Then
                ComponentNode.ImageIndex = enumImageIndex.iiWebPageWpf
            ElseIf RootName = "System.Windows.Controls.UserControl" Then
                ComponentNode.ImageIndex = enumImageIndex.iiWebUserControlWpf
            ElseIf RootName = "System.Windows.Window" Then
                ComponentNode.ImageIndex = enumImageIndex.iiWindowWpf
            ElseIf RootName = "System.Windows.Application" Then
                ComponentNode.ImageIndex = enumImageIndex.iiApplicationWpf
            ElseIf RootName = "System.Web.Mvc.ViewPage" Then
                ComponentNode.ImageIndex = enumImageIndex.iiWebView
            Else
                ComponentNode.ImageIndex = enumImageIndex.iiProject
            End If
        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Error setting ItemPicture")
            End Using
        End Try
    End Sub


    ''' <summary>
    ''' Inserts before the first row whose Name sorts after the new one, using culture-aware
    ''' String.Compare. A row with an equal name goes after its existing equals.
    ''' </summary>
    Friend Sub InsertNodeAlphabetically(ByVal Nodes As TreeGridNodeCollection, ByVal Node As clsLanguageGridRow)
        Dim i As Integer
        ' When no row sorts after, the loop completes and i ends at Nodes.Count, so the row is
        ' appended; an empty collection gives i = 0. For example, inserting "B" among "A" and "C"
        ' stops at i = 1.
        For i = 0 To Nodes.Count - 1
            If String.Compare(Node.Name, CType(Nodes(i), clsLanguageGridRow).Name) < 0 Then
                Exit For
            End If
        Next
        Nodes.Insert(i, Node)
    End Sub


    Friend Sub CreateProjectRootNodeControls(ByVal MLProject As clsProject)
        Dim Node As clsControlsNode
        ' The project root has the project name and an empty full name, and it has no associated
        ' file.
        Node = New clsControlsNode(enumNodeType.ntProject, MLProject, MLProject.ProjectName, "", Nothing)
        Node.ImageIndex = enumImageIndex.iiProject
        Node.SimpleName = MLProject.ProjectName
        ' -1 is the value given to this root's ArrayIndexOrCount.
        Node.ArrayIndexOrCount = -1
        Node.ResourceName = ""
        InsertNodeAlphabetically(tgvControlsGlobal.Nodes, Node)
        ' The root is stored on the project. Every per-project lookup in the controls grid, such
        ' as FindComponentInControlsTreeByInternalName, starts from this reference.
        MLProject.RootNodeControls = Node
    End Sub


    Friend Sub CreateProjectRootNodeSource(ByVal MLProject As clsProject)
        Dim Node As clsSourceNode
        ' The source root is a clsSourceNode with the same naming as the controls root.
        Node = New clsSourceNode(enumNodeType.ntProject, MLProject, MLProject.ProjectName, "", Nothing)
        Node.ImageIndex = enumImageIndex.iiProject
        InsertNodeAlphabetically(tgvSourceGlobal.Nodes, Node)
        MLProject.RootNodeSource = Node
    End Sub


    Friend Sub CreateProjectRootNodeResources(ByVal MLProject As clsProject)
        Dim Node As clsLanguageGridRow = Nothing
        ' The resources root is a plain grid row; its last two constructor arguments are Nothing.
        Node = New clsLanguageGridRow(enumNodeType.ntProject, MLProject, MLProject.ProjectName, "", Nothing, Nothing)
        Node.ImageIndex = enumImageIndex.iiProject
        InsertNodeAlphabetically(tgvResourcesGlobal.Nodes, Node)
        MLProject.RootNodeResources = Node
    End Sub

    ''' <summary>
    ''' Resets HiddenPending on every row at any depth. Children are cleared before their parent,
    ''' and nodes that are not clsLanguageGridRow are stepped over by TryCast.
    ''' </summary>
    Friend Sub ClearHiddenPendingNodes(ByVal Nodes As TreeGridNodeCollection)
        For Each Node1 As TreeGridNode In Nodes
            ClearHiddenPendingNodes(Node1.Nodes)
            Dim lgr As clsLanguageGridRow
            lgr = TryCast(Node1, clsLanguageGridRow)
            If Not lgr Is Nothing Then
                lgr.HiddenPending = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Finds the resources component whose ClassName matches by scanning only the direct children
    ''' of the project's resources root. Its translatable rows whose full names match enabled rows
    ''' of the given source component become ntNamedResourceRequired.
    ''' </summary>
    Friend Sub MarkRequiredResourcesAspNetCore(ByVal MLProject As clsProject, ByVal ComponentSourceNode As clsLanguageGridRow, ByVal ClassName As String)
        Dim lgrResources As clsLanguageGridRow
        lgrResources = MLProject.RootNodeResources.Nodes.FirstOrDefault(Function(x As clsLanguageGridRow) x.NodeType = enumNodeType.ntComponent AndAlso x.ClassName = ClassName)
        ' Nothing happens when either the source component or the resources component is missing.
        If Not ComponentSourceNode Is Nothing AndAlso Not lgrResources Is Nothing Then
            'Get the full names of all the enabled nodes for the component in the source code grid
            Dim EnabledStringIds As New [Set](Of String)
            Dim NodesSource As New List(Of clsLanguageGridRow)
            GetEnabledNodes(ComponentSourceNode, NodesSource)
            For Each Node As clsLanguageGridRow In NodesSource
                EnabledStringIds.Add(Node.FullName)
            Next
            Dim NodesResources As New List(Of clsLanguageGridRow)
            GetTranslatableNodes(lgrResources.Nodes, NodesResources)
            For Each Node As clsLanguageGridRow In NodesResources
                If EnabledStringIds.Contains(Node.FullName) Then
                    ' Changing NodeType changes how the other filters in this module treat the row
                    ' afterwards.
                    Node.NodeType = enumNodeType.ntNamedResourceRequired
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Marks resources as required from the project's list of properties for the component class
    ''' instead of from enabled source rows. Only direct children of the component are searched, and
    ''' only the first translatable row per resource name is marked.
    ''' </summary>
    Friend Sub MarkRequiredResourcesAspNetCore2(ByVal MLProject As clsProject, ByVal ComponentResourcesNode As clsLanguageGridRow)
        Dim ClassName As String
        ClassName = ComponentResourcesNode.ClassName
        Dim PropertiesForComponent As System.Collections.Generic.ICollection(Of IControlProperty)
        PropertiesForComponent = MLProject.ProjectInfo.PropertiesForComponent(ClassName)
        For Each Prop As IControlProperty In PropertiesForComponent
            Dim ResourceName As String = Prop.ResourceName
            Dim lgr As clsLanguageGridRow
            lgr = ComponentResourcesNode.Nodes.FirstOrDefault(Function(x As clsLanguageGridRow) IsTranslatable(x.NodeType) AndAlso x.FullName = ResourceName)
            If Not lgr Is Nothing Then
                lgr.NodeType = enumNodeType.ntNamedResourceRequired
            End If
        Next
    End Sub

    ''' <summary>
    ''' Convenience overload that clears HiddenPending across a whole grid.
    ''' </summary>
    Friend Sub ClearHiddenPendingNodes(ByVal tgv As TreeGridView)
        ClearHiddenPendingNodes(tgv.Nodes)
    End Sub

    ''' <summary>
    ''' Scrolls only when the row is off screen. An index outside 0 to RowCount - 1 is ignored.
    ''' </summary>
    Friend Sub EnsureRowVisible(ByVal tgv As TreeGridView, ByVal Index As Integer)
        If Index >= 0 AndAlso Index < tgv.RowCount Then
            Dim FirstRowIndex As Integer
            Dim LastRowIndex As Integer
            FirstRowIndex = tgv.FirstDisplayedScrollingRowIndex
            ' DisplayedRowCount(False) counts only fully visible rows. For example, with first row
            ' 10 and 20 rows shown, LastRowIndex is 30, so index 30 causes a scroll but 29 does
            ' not.
            LastRowIndex = FirstRowIndex + tgv.DisplayedRowCount(False)
            If Index < FirstRowIndex OrElse Index >= LastRowIndex Then
                tgv.FirstDisplayedScrollingRowIndex = Index
                ' Making the row's first cell current moves the grid's selection as well as its
                ' scroll position, which happens only when a scroll was needed.
                tgv.CurrentCell = tgv.Rows(Index).Cells(0)
            End If
        End If
    End Sub

End Module
