' Provides the tool window's actions for localizing web markup. These actions upgrade ASP files by
' inserting meta resource keys, merge duplicate string IDs and rewrite every node that used them,
' mark resource rows as required when UI nodes reference them, and switch Razor strings between
' literal text and localized references in the editor buffer. Razor edits go through a
' TextViewWrapper, and each edited clsRazorNode gets its stored span reread from the edit points,
' so later edits in the same file use current positions. Merging relies on the shared DirtyNodes
' list, which is reset to a single node before each per-type update call.
Imports EnvDTE
Imports System.Globalization
Imports System.Web.Razor.Text
Imports TreeGridViewVirtual
Imports Wintellect.PowerCollections

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Disables the UI, switches to the Controls tab and walks every web project in ActiveProjects.
    ''' For each ASP form or control it collects the enabled nodes from the Controls tree and
    ''' inserts a meta resource key for each one.
    ''' </summary>
    Private Sub tsbUpgradeASP_1p1_Click(sender As Object, e As EventArgs) Handles tsmiUpgradeASP_1p1.Click

        ' Turned back on at the end of the method, after all projects have been processed.
        EnableUserInterface(False, True)
        Me.ShowProgressBar()

        Me.SetTabIndex(enumTabNumbers.tnControls)

        Log("tsbUpgradeASP_1p1_Click()")
        Dim foc As clsFormOrControl
        For Each MLProject As clsProject In ActiveProjects
            If MLProject.WebProject Then
                Dim AspFiles As List(Of clsFormOrControl) = MLProject.FormsAndControls.Asp

                ' The progress bar is reinitialised for each project and counts files, not nodes.
                ' It advances once per ASP file, including files that have no enabled nodes.
                Dim nProgressBar As Integer = AspFiles.Count
                InitProgressBar(nProgressBar, String.Format(ml_string(3661, "Upgrading project: {0}"), MLProject.ProjectName))

                For Each foc In AspFiles
                    Dim CurrentList As New List(Of clsLanguageGridRow)
                    GetEnabledNodesForComponentInControlsTree(foc.MLProject, foc.InternalName, CurrentList)
                    Log($"Processing {foc.InternalName}: {CurrentList.Count} noted")
                    If CurrentList.Count > 0 Then
                        ' One editor wrapper per file on its MainPit, shared by all of that file's
                        ' nodes and disposed only after the last insertion.
                        Using ViewWrapper As New TextViewWrapper(foc.MainPit, False)
                            ' The nodes are sorted with the descending-position comparer before
                            ' editing. When later positions are handled first, text inserted for
                            ' one node does not move the recorded positions of nodes still waiting
                            ' in the list.
                            CurrentList.Sort(AddressOf clsLanguageGridRow.CompareInnerPosDescending2)
                            For Each Node In CurrentList
                                InsertMetaResourceKeyEx(Node, False, ViewWrapper)
                            Next
                        End Using
                    End If

                    IncrementProgressBar()
                Next

            End If
        Next

        ' Refreshes the projects list once, after every project has been upgraded.
        Me.ShowProjectsList()

        Me.EnableUserInterface(True, True)

    End Sub

#Region "Duplicate code strings"

    ''' <summary>
    ''' Runs the merge for the menu command's project in its original culture, and reports any
    ''' exception through ShowErrorAndCleanUp.
    ''' </summary>
    Private Sub tsmiMergeDuplicateStringIDs_Click(sender As Object, e As EventArgs) Handles tsmiMergeDuplicateStringIDs.Click

        Try
            ShowMergeTranslations(Me.MenuCommandProject.OriginalCultureInfo)
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)

        End Try

    End Sub

    ''' <summary>
    ''' Shows the merge dialog, then handles each chosen merge item. It repoints every node that
    ''' used the old string ID to the new one, using the code writer that matches the node's type,
    ''' then stores the merged text and deletes the old ID from the translation store. Finally it
    ''' flags and saves every active project that shares a translation store with any merge item.
    ''' </summary>
    Private Sub ShowMergeTranslations(OriginalCulture As CultureInfo, Optional SpecificProject As clsProject = Nothing, Optional SpecificStringID As Integer = -1, Optional CaseSensitive As Boolean = False)

        Dim dr As DialogResult = System.Windows.Forms.DialogResult.Cancel
        Dim MergeItemList As IList(Of clsMergeItem) = Nothing
        Using dlgMerge As New frmMergeDuplicateStringIDs2
            ' MergeItemList goes in as Nothing and is only used after an OK result, so the dialog
            ' is expected to fill it. The optional arguments pass straight through and narrow what
            ' the dialog offers.
            dr = dlgMerge.MergeTranslations(OriginalCulture, MergeItemList, SpecificProject, SpecificStringID, CaseSensitive)
        End Using

        If dr = System.Windows.Forms.DialogResult.OK AndAlso MergeItemList IsNot Nothing Then
            'Normalize strings
            For Each MergeItem In MergeItemList
                Dim OldStringID As Integer = MergeItem.Translation.ID
                Dim NewStringID = MergeItem.NewStringID
                Dim Nodes As List(Of clsLanguageGridRow) = Nothing
                ' Nodes receives every grid row that currently uses the old string ID.
                GetNodesForStringIdWithLineCheck(MergeItem.TranslationStore, OldStringID, Nothing, Nodes)
                For Each Node In Nodes
                    Dim MLProject As clsProject = Node.MLProject
                    ' DirtyNodes is replaced with a one-node list for each node, so the update
                    ' call and UpdateOriginalStringDirtyNodes below act on this node only.
                    Me.DirtyNodes = New List(Of clsLanguageGridRow)
                    Me.DirtyNodes.Add(Node)

                    'If the component is a Named resources file, remove the key from there.
                    Dim FullNodes As List(Of clsLanguageGridRow) = Nothing
                    Dim ResourceName As String = Nothing
                    Dim ResourceValue As String = Nothing
                    ' For named resources, looks up the property that carries the new ID to get
                    ' the name used in code (ResourceValue). It then gathers every node in the
                    ' Source and Controls trees with the same full name, to decide whether the old
                    ' key is still needed.
                    If IsNamedResource(Node.NodeType) Then
                        For Each rs In MLProject.ProjectInfo.PropertiesForComponent(MLProject.FileForNamedResources)
                            If rs.StringID = NewStringID Then
                                ResourceName = rs.ResourceName
                                ResourceValue = rs.Name
                                Exit For
                            End If
                        Next

                        FullNodes = New List(Of clsLanguageGridRow)
                        GetNodesForNamedResource(MLProject.RootNodeSource.Nodes, FullNodes, Node.FullName)
                        GetNodesForNamedResource(MLProject.RootNodeControls.Nodes, FullNodes, Node.FullName)

                        ' The old key is deleted only when a matching property exists and exactly
                        ' one node uses this full name. If two nodes in different files reference
                        ' the same name, FullNodes.Count is 2 and the properties, tree and
                        ' resource file stay untouched.
                        If Not String.IsNullOrEmpty(ResourceName) AndAlso FullNodes.Count = 1 Then
                            MLProject.ProjectInfo.RemoveSingleProperty(MLProject.FileForNamedResources, Node.FullName)
                            MLProject.ProjectInfo.SaveProperties()

                            ' Besides the properties store, the key is also removed from the
                            ' Resources tree node and from the named resources file itself.
                            Dim namedResources =
                                FindComponentInResourcesTreeByInternalName(MLProject, MLProject.FileForNamedResources)
                            If namedResources IsNot Nothing Then
                                Dim nodeToRemove = FindNodeWithFullNameRecursive(namedResources.Nodes, Node.FullName)

                                If nodeToRemove IsNot Nothing Then
                                    namedResources.Nodes.Remove(nodeToRemove)

                                    Dim file As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(MLProject.FileForNamedResources)
                                    If file IsNot Nothing Then
                                        ' The ID item should be the relative name
                                        file.DeleteResource(nodeToRemove.Name)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' The first matching category decides which writer rewrites the code. Node
                    ' types that match none of them get only the text update below. ResourceValue
                    ' and FullNodes are still Nothing here unless the node is a named resource.
                    If IsSourceCode(Node.NodeType) Then
                        UpdateStringIdsInSourceCodeForNodes(DirtyNodes, NewStringID, ResourceValue, FullNodes)
                    ElseIf IsRazor(Node.NodeType) Then
                        UpdateStringIdsInRazorForNodes(DirtyNodes, NewStringID, ResourceValue, FullNodes)
                    ElseIf IsAspScript(Node.NodeType) OrElse Node.NodeType = enumNodeType.ntHtmlStringResource Then
                        UpdateStringIdsInAspScriptForNodes(DirtyNodes, NewStringID, ResourceValue, FullNodes)
                    ElseIf IsControlsTab(Node.NodeType) Then
                        UpdateStringIdsInPropertiesForNodes(DirtyNodes, NewStringID)
                    ElseIf IsAdditionalResources(Node.NodeType) Then
                        UpdateStringIdsInResourcesForNodes(DirtyNodes, NewStringID)
                    End If

                    ' Runs after the code rewrite, for every node type, so the grid shows the
                    ' merged text.
                    UpdateOriginalStringDirtyNodes(MergeItem.NewText)
                    MLProject.CheckForInconsistentCase()
                Next

                'Remove the StringID
                Dim s = MergeItem.TranslationStore.GetStringID(OldStringID)
                ' The old ID is removed only after all of its nodes have been repointed.
                ' GetStringID can return Nothing, in which case there is nothing to remove.
                If s IsNot Nothing Then
                    MergeItem.TranslationStore.RemoveStringID(s)
                End If

                ' Repaints the rows that changed for this merge item.
                InvalidateNodes(Nodes)
            Next

            ' Update all dirty projects (some now superfluous).
            Dim DirtyProjects As IEnumerable(Of clsProject) = From MLProject In ActiveProjects
                                                              Join MergeItem In MergeItemList On MLProject.TranslationStore Equals MergeItem.TranslationStore
                                                              Select MLProject
            ' The join yields a project once for each merge item that shares its store. With three
            ' merge items from one store, this loop visits that project three times.
            For Each Project In DirtyProjects
                Project.Dirty = True
                ' Each language is flagged dirty before StoreDirtyResources runs for the project.
                For Each lng In Project.Languages
                    lng.Dirty = True
                Next
                StoreDirtyResources(Project, True)
                Project.CheckForInconsistentCase()
            Next

        End If

    End Sub

#End Region

#Region "'Source code selection/checkbox grid"

    ''' <summary>
    ''' Applies the plain-text colours to the control, the tab container and the three tab pages, so
    ''' the tool window matches the editor theme.
    ''' </summary>
    Private Sub SetupColours()

        Me.ForeColor = PlainTextForeground
        Me.BackColor = PlainTextBackground

        Me.Tabber.ForeColor = PlainTextForeground
        Me.Tabber.BackColor = PlainTextBackground

        Me.tpControlsGrid.ForeColor = PlainTextForeground
        Me.tpControlsGrid.BackColor = PlainTextBackground

        Me.tpSourceGrid.ForeColor = PlainTextForeground
        Me.tpSourceGrid.BackColor = PlainTextBackground

        Me.tpAdditionalResources.ForeColor = PlainTextForeground
        Me.tpAdditionalResources.BackColor = PlainTextBackground

    End Sub

    ''' <summary>
    ''' Keeps the highest value that XamlParser reports across designer components that are not
    ''' ignored, are WPF and exist on disk. If results are 12 and 40, MaxMLIdForXaml becomes 40; if
    ''' no file qualifies, it stays -1.
    ''' </summary>
    Private Sub GetMaxMLIdForXaml(MLProject As clsProject)

        Log("GetMaxMLIdForXaml()")

        Dim MaxMLId As Integer = -1

        For Each fc In MLProject.FormsAndControls.WithDesigner
            If Not MLProject.ProjectInfo.IsIgnoredModule(fc.InternalName) AndAlso IsWPF(fc.UiType) AndAlso fc.MainFile.FileExists Then

                Dim Max = XamlParser.GetMaxMLIdForXamlInFile(fc)
                If Max > MaxMLId Then
                    MaxMLId = Max
                End If
            End If
        Next

        MLProject.MaxMLIdForXaml = MaxMLId

    End Sub

    ''' <summary>
    ''' Collects the names referenced by named resource nodes and by enabled XAML nodes in the
    ''' Controls tree. Any translatable row in the Resources tree with one of those full names is
    ''' then retyped as required.
    ''' </summary>
    Private Sub MarkRequiredResources(MLProject As clsProject)

        ' A Set ignores duplicates, so a name referenced by many nodes is stored once.
        Dim RequiredNames = New [Set](Of String)

        ' Named resources.
        Dim NamedResourceNodes As List(Of clsLanguageGridRow) = GetNamedResourceNodes(MLProject)
        For Each r In NamedResourceNodes
            RequiredNames.Add(r.FullName)
        Next

        ' Named resources in Controls grid.
        Dim ControlsWithContent As New List(Of clsLanguageGridRow)
        GetEnabledNodes(MLProject.RootNodeControls, ControlsWithContent)
        ' Have to get from node.
        For Each Row In ControlsWithContent
            ' Only XAML rows contribute their ResourceName; other enabled control rows are
            ' skipped.
            Dim cn As clsXamlNode = TryCast(Row, clsXamlNode)
            If cn IsNot Nothing Then
                RequiredNames.Add(cn.ResourceName)
            End If
        Next

        ' Any named resource used, which also appears in the UI, is "required".
        Dim AllResources As New List(Of clsLanguageGridRow)
        GetTranslatableNodes(MLProject.RootNodeResources.Nodes, AllResources)

        ' A dotted name such as "Form1.Title" becomes a fixed required resource, while a plain
        ' name such as "Title" becomes a named required resource.
        For Each r In AllResources
            If RequiredNames.Contains(r.FullName) Then
                If r.FullName.Contains(".") Then
                    r.NodeType = enumNodeType.ntFixedResourceRequired
                Else
                    r.NodeType = enumNodeType.ntNamedResourceRequired
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Does the same marking for a single form or control against its own local resource file. It
    ''' then drops resource rows that only mirror disabled controls. It does nothing when the
    ''' component has no local resource file or when either tree node cannot be found.
    ''' </summary>
    Private Sub MarkRequiredResourcesLocal(MLProject As clsProject, foc As clsFormOrControl, IsAsp As Boolean)

        ' Given component in Controls grid, find the Named resource with the same name but at a line with content in the control's file.

        If foc.LocalResourceFile Is Nothing Then
            Exit Sub
        End If

        Dim CompNode = FindComponentInControlsTreeByRelativeName(MLProject, foc.RelativePath)

        Dim ResCompNode As clsLanguageGridRow = Nothing
        ResCompNode = FindComponentInResourcesTreeByRelativeName(MLProject, foc.LocalResourceFile.RelativePath)
        If CompNode Is Nothing OrElse ResCompNode Is Nothing Then
            Exit Sub
        End If

        ' Create a Set with names in use somewhere in this form or control.
        Dim Names As New [Set](Of String)
        Dim ContentLines As New List(Of clsLanguageGridRow)
        GetEnabledNodes(CompNode, ContentLines)

        For Each clg In ContentLines

            ' ASP rows carry their resource name in an HtmlStringInfo attached to the row. C# and
            ' VB rows expose it directly, and empty names are skipped there.
            If IsAsp Then

                ' ASP
                Dim html = TryCast(clg.AssociatedObject, HtmlStringInfo)
                If html IsNot Nothing Then
                    Names.Add(html.ResourceName)
                End If
            Else

                ' C# or VB.
                Dim cn As clsControlsNodeBase = TryCast(clg, clsControlsNodeBase)
                If cn IsNot Nothing Then
                    Dim ResNm = cn.ResourceName
                    If HasContent(ResNm) Then
                        Names.Add(ResNm)
                    End If
                End If

            End If
        Next

        ' Any named resource used, which also appears in the UI, is "required".
        Dim AllResources = New List(Of clsLanguageGridRow)
        GetTranslatableNodes(ResCompNode.Nodes, AllResources)

        ' Unlike MarkRequiredResources, every match here becomes a fixed required resource,
        ' whether or not the name contains a dot.
        For Each r In AllResources
            If Names.Contains(r.FullName) Then
                r.NodeType = enumNodeType.ntFixedResourceRequired
            End If
        Next

        ' Remove resource lines duplicated by disabled nodes in the Controls grid.
        For Each child As clsLanguageGridRow In CompNode.Nodes.Where(Function(x As clsLanguageGridRow) IsNotEnabled(x.NodeType))
            Dim c As clsControlsNodeBase = TryCast(child, clsControlsNodeBase)
            If c IsNot Nothing Then
                Dim line As clsLanguageGridRow = CType(ResCompNode.Nodes.FirstOrDefault(Function(y As clsLanguageGridRow) y.FullName = c.ResourceName), clsLanguageGridRow)
                If line IsNot Nothing Then
                    ResCompNode.Nodes.Remove(line)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reapplies the setup options, and shows any failure instead of letting it escape the handler.
    ''' </summary>
    Private Sub SettingsChanged()

        Try
            InitAccordingToSetupOptions()

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try

    End Sub

    ''' <summary>
    ''' Gives a disabled translatable node a string ID. It reuses an existing ID for identical text
    ''' or creates a new one. It returns False only when a new ID is needed but the store is
    ''' read-only; every other path, including nodes of other types left untouched, returns True.
    ''' </summary>
    Private Function FindOrCreateStringID(Node As clsLanguageGridRow) As Boolean

        If IsTranslatableDisabled(Node.NodeType) Then

            Dim MLProject As clsProject = Node.MLProject
            Dim Text As String = Node.OriginalText
            Node.StringId = GetExistingStringIdForText(MLProject, Text)
            ' -1 means no existing string carries this exact text.
            If Node.StringId = -1 Then

                ' Store a new String ID
                If MLProject.TranslationStore.IsReadOnly Then
                    ShowMessage(ml_string(272, "Project database is Read-Only.") & vbCrLf & ml_string(273, "A new StringID cannot be created"))
                    Return False
                End If

                Node.StringId = MLProject.GetNewStringIDValue

                ' The text is stored as the original translation only when an original language is
                ' set; the optional global database scan depends on that as well.
                If MLProject.OriginalLanguageDefined Then
                    MLProject.StoreText(Node.StringId, MLProject.OriginalLanguage, Text, ITranslation.enumTranslationStatus.tsOriginalText)
                    If AddInSettings.GlobalDBAlwaysScan Then
                        FindGlobalTextsNewStringID(Node)
                    End If
                End If
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Switches a Razor node between literal text and a localized reference. It first updates the
    ''' node's type flags and names, then replaces the node's outer span in the editor with the new
    ''' code and rereads the span. Non-Razor nodes and nodes already in the requested state are left
    ''' as they are, and the method returns True on every path.
    ''' </summary>
    Private Function SelectOrDeselectRazorNodeCore(NewState As Boolean, Node As clsLanguageGridRow, ViewWrapper As TextViewWrapper, cf As clsFile) As Boolean

        Dim rn As clsRazorNode = TryCast(Node, clsRazorNode)
        If rn Is Nothing Then
            Return True
        End If

        Dim StringID = Node.StringId
        Dim MLProject As clsProject = Node.MLProject

        Dim Currently As Boolean = IsEnabled(Node.NodeType)

        Dim NewResourceName As String = Nothing
        Dim ReplacementCode As String = Nothing

        If NewState <> Currently Then

            If NewState Then

                ' Activate it.

                Node.Enabled = True
                Node.IsHiddenString = False

                ' The enabled and localizer flags are set first, so the full name built next is
                ' seen as a localizer key when existing codes are checked.
                If MLProject.SourceCodeSupport = enumSourceCodeSupport.StringLocalizer Then
                    ' First need to create full name so it can be checked for in existing codes:
                    SetEnabled(Node.NodeType)
                    ClearNamedResource(Node.NodeType)
                    SetLocalizer(Node.NodeType)

                    NewResourceName = Node.OriginalText
                    Node.FullName = NewResourceName

                    ' Need Resource name for next call.
                    Select Case MLProject.ProgrammingLanguage
                        ' With RazorLocalizer "Localizer" and text "Save", VB gives
                        ' Localizer("Save") and C# gives Localizer["Save"]. For any other language
                        ' ReplacementCode stays Nothing before the optional "@".
                        Case enumProgrammingLanguage.clVisualBasic
                            ReplacementCode = $"{cf.RazorLocalizer}(""{NewResourceName}"")"
                        Case enumProgrammingLanguage.clCSharp
                            ReplacementCode = $"{cf.RazorLocalizer}[""{NewResourceName}""]"
                    End Select

                    ' In HTML context the expression needs the Razor "@" prefix, giving
                    ' @Localizer["Save"].
                    If IsRazorHtml(Node.NodeType) Then
                        ReplacementCode = "@" & ReplacementCode

                    End If

                    ' ChangeExtension with Nothing strips the extension, so
                    ' "Views\Home\Index.cshtml" becomes "Views.Home.Index". With root namespace
                    ' "MyApp" the TranslationID is "MyApp.Views.Home.Index".
                    Dim ResourceName As String = System.IO.Path.ChangeExtension(cf.RelativePath, Nothing).Replace("\"c, "."c)
                    ' Fails if same Translation name is used in two nodes, but this should never happen, and would lead to confusion anyway.
                    Dim TranslationID As String = $"{MLProject.RootNamespace}.{ResourceName}"
                    MLProject.SimilarStuffLocalizerResources(StringID, TranslationID, Node.OriginalText)
                    ' Each language that already has a translation for this ID is registered as
                    ' dirty for this resource ID.
                    For Each Translation In MLProject.TranslationStore.TranslationsForID(StringID)
                        MLProject.DirtyAspCoreLanguages.Add(TranslationID, Translation.IetfTag)
                    Next
                Else
                    ' First need to create full name so it can be checked for in existing codes:
                    SetEnabled(Node.NodeType)
                    SetNamedResource(Node.NodeType)
                    ClearLocalizer(Node.NodeType)

                    ' In named resource mode the key comes from the string ID and text, and the
                    ' code references it through the project's namespace prefix.
                    NewResourceName = MLProject.GetOrFabricateResourceName(StringID, Node.OriginalText)
                    Node.FullName = NewResourceName

                    ' Need Resource name for next call.
                    ReplacementCode = MLProject.PrefixNamespaceForNamedResources(NewResourceName, True)

                    If IsRazorHtml(Node.NodeType) Then
                        ReplacementCode = "@" & ReplacementCode
                    End If
                End If


            Else

                ' Hide it

                NewResourceName = Node.FullName

                Node.Enabled = False
                ClearEnabled(Node.NodeType)
                ClearNamedResource(Node.NodeType)
                ClearLocalizer(Node.NodeType)

                ' The old ID is kept in CS so it can still be removed from the store after the
                ' node loses it. That removal only happens when the node's original text is empty.
                Dim CS = StringID
                StringID = -1
                Node.StringId = StringID

                If IsNullOrEmpty(Node.OriginalText) Then
                    RemoveStringIdIfUnused(Node.MLProject.TranslationStore, CS, True)
                End If

                ' The literal is restored bare in HTML context and quoted in code: text Save
                ' becomes Save or "Save".
                ReplacementCode = If(IsRazorHtml(Node.NodeType),
                                     Node.OriginalText,
                                     """" & Node.OriginalText & """")

                ' In localizer mode the key equals the original text, and it is dropped from the
                ' class's resources by RemoveLocalizerResoourceIfNotUsed.
                If MLProject.SourceCodeSupport = enumSourceCodeSupport.StringLocalizer Then
                    NewResourceName = Node.OriginalText
                    If Not String.IsNullOrEmpty(NewResourceName) Then
                        MLProject.RemoveLocalizerResoourceIfNotUsed(Node.ClassName, NewResourceName)

                    End If
                End If
            End If

            ' The outer span covers the whole expression. SourceLocation indices are zero-based
            ' while edit points are one-based, hence the +1 here and the -1 when reading back.
            Dim xInnerStart = rn.OuterPos
            Dim xInnerEnd = rn.OuterEnd

            Dim ep1 = ViewWrapper.EditPointAtLineAndOffset(xInnerStart.LineIndex + 1, xInnerStart.CharacterIndex + 1)
            Dim ep2 = ViewWrapper.EditPointAtLineAndOffset(xInnerEnd.LineIndex + 1, xInnerEnd.CharacterIndex + 1)

            ' An end point at column one of a line is moved to the end of the previous line, which
            ' keeps the line break out of the replaced text.
            If ep2.AtStartOfLine Then
                ep2.LineUp(1)
                ep2.EndOfLine()
            End If
            ' Equal start and end offsets mean an empty span, so the code is inserted rather than
            ' replaced.
            If xInnerStart.AbsoluteIndex = xInnerEnd.AbsoluteIndex Then
                ViewWrapper.Insert(ep2, ReplacementCode)
            Else
                ViewWrapper.ReplaceText(ep1, ep2, ReplacementCode, 0)
            End If

            ' The span is rebuilt from the edit points after the edit, so the node's stored
            ' positions reflect the new text length for any later edit or check.
            xInnerStart = New SourceLocation(ep1.AbsoluteCharOffset - 1, ep1.Line - 1, ep1.LineCharOffset - 1)
            xInnerEnd = New SourceLocation(ep2.AbsoluteCharOffset - 1, ep2.Line - 1, ep2.LineCharOffset - 1)

            rn.SetPositions(xInnerStart, xInnerEnd)

            Node.InvalidateRow()

        End If

        Return True

    End Function

    ''' <summary>
    ''' Toggles a Razor literal between its hidden form (("Hi")) and its plain form "Hi" by
    ''' rewriting the outer span. Non-Razor nodes and nodes already in the requested state are
    ''' skipped.
    ''' </summary>
    Private Sub ShowOrHideRazorNodeCore(NewHiddenState As Boolean,
                                       Node As clsLanguageGridRow, ViewWrapper As TextViewWrapper)

        Dim rn As clsRazorNode = TryCast(Node, clsRazorNode)
        If rn Is Nothing Then
            Exit Sub
        End If

        If Node.IsHiddenString = NewHiddenState Then
            Exit Sub
        End If

        ' The flag is updated before the edit, so the row repaints in the new state.
        Node.IsHiddenString = NewHiddenState

        Dim ReplacementCode As String = Nothing
        If NewHiddenState Then
            ReplacementCode = "((""" & Node.OriginalText & """))"

        Else
            ReplacementCode = """" & Node.OriginalText & """"

        End If

        Dim xInnerStart = rn.OuterPos
        Dim xInnerEnd = rn.OuterEnd

        Dim ep1 = ViewWrapper.EditPointAtLineAndOffset(xInnerStart.LineIndex + 1, xInnerStart.CharacterIndex + 1)
        Dim ep2 = ViewWrapper.EditPointAtLineAndOffset(xInnerEnd.LineIndex + 1, xInnerEnd.CharacterIndex + 1)

        If xInnerStart.AbsoluteIndex = xInnerEnd.AbsoluteIndex Then
            ViewWrapper.Insert(ep2, ReplacementCode)
        Else
            ViewWrapper.ReplaceText(ep1, ep2, ReplacementCode, 0)
        End If

        ' The span is reread from the edit points, as in SelectOrDeselectRazorNodeCore, to keep
        ' later edits aligned.
        xInnerStart = New SourceLocation(ep1.AbsoluteCharOffset - 1, ep1.Line - 1, ep1.LineCharOffset - 1)
        xInnerEnd = New SourceLocation(ep2.AbsoluteCharOffset - 1, ep2.Line - 1, ep2.LineCharOffset - 1)

        rn.SetPositions(xInnerStart, xInnerEnd)

        Node.InvalidateRow()

    End Sub

    ''' <summary>
    ''' For Razor nodes of the given project and component, reads the text between each node's inner
    ''' positions and compares it with what the node expects. If any check fails, the component is
    ''' rescanned and the node list is pruned.
    ''' </summary>
    Private Sub LineNumberCorrectRazorMultiple(Nodes As List(Of clsLanguageGridRow), MLProject As clsProject, CompName As String, ViewWrapper As TextViewWrapper, cf As clsFile)

        ' Check if nodes need line-number-corrected:
        Dim BadLineNumbers As Boolean = False
        For Each Node In Nodes
            If IsRazor(Node.NodeType) AndAlso Node.MLProject Is MLProject AndAlso Node.ComponentName = CompName Then
                Dim rn As clsRazorNode = TryCast(Node, clsRazorNode)
                If rn IsNot Nothing Then

                    Try
                        Dim xInnerStart = rn.InnerPos
                        Dim xInnerEnd = rn.InnerEnd

                        Dim ep1 = ViewWrapper.EditPointAtLineAndOffset(xInnerStart.LineIndex + 1, xInnerStart.CharacterIndex + 1)
                        Dim ep2 = ViewWrapper.EditPointAtLineAndOffset(xInnerEnd.LineIndex + 1, xInnerEnd.CharacterIndex + 1)

                        Dim sCurrentText As String = ep1.GetText(ep2)

                        ' Disabled nodes should show their original text; enabled nodes should
                        ' show the namespace-prefixed full name. Only these four types are
                        ' compared, and any other Razor type leaves the flag unchanged.
                        Select Case Node.NodeType
                            Case enumNodeType.ntRazorCodeStringDisabled
                                If sCurrentText <> Node.OriginalText Then
                                    BadLineNumbers = True
                                End If
                            Case enumNodeType.ntRazorCodeStringEnabled
                                Dim FullName As String = Node.FullName
                                Dim PrefixedName As String = MLProject.PrefixNamespaceForNamedResources(FullName, False)
                                If sCurrentText <> PrefixedName Then
                                    BadLineNumbers = True
                                End If
                            Case enumNodeType.ntRazorHtmlStringDisabled
                                If sCurrentText <> Node.OriginalText Then
                                    BadLineNumbers = True
                                End If
                            Case enumNodeType.ntRazorHtmlStringEnabled
                                Dim FullName As String = Node.FullName
                                Dim PrefixedName As String = MLProject.PrefixNamespaceForNamedResources(FullName, False)
                                If sCurrentText <> PrefixedName Then
                                    BadLineNumbers = True
                                End If
                        End Select

                    Catch ex As Exception
                        ' A position that cannot be resolved or read is also treated as drift.
                        BadLineNumbers = True
                    End Try

                End If

                ' The first mismatch is enough to force a rescan, so the remaining nodes are not
                ' checked.
                If BadLineNumbers Then
                    Exit For

                End If
            End If
        Next

        If BadLineNumbers Then

            Using ChildParser As New clsRazorParser
                ' The rescan rebuilds the component's nodes, so rows from the old tree end up
                ' without a parent.
                ChildParser.ScanRazorSingleComponent(cf, 100, MLProject)
                ' The loop runs backwards so that RemoveAt does not shift the indices still to be
                ' visited.
                For i = Nodes.Count - 1 To 0 Step -1
                    If Nodes(i).Parent Is Nothing Then
                        Nodes.RemoveAt(i)
                    End If
                Next
            End Using
        End If

    End Sub

    ''' <summary>
    ''' The enum value doubles as the tab index. Focus moves to the grid of the Controls, Source or
    ''' Resources tab, and any other value only switches tabs.
    ''' </summary>
    Private Sub SetTabIndex(tb As enumTabNumbers)
        Me.Tabber.SelectedIndex = tb

        Select Case tb
            Case enumTabNumbers.tnControls
                Me.tgvControls.Focus()
            Case enumTabNumbers.tnSource
                Me.tgvSource.Focus()
            Case enumTabNumbers.tnResources
                Me.tgvResources.Focus()
        End Select

    End Sub

#End Region

End Class
