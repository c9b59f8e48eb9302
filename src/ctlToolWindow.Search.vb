' Finds the next or previous row in the three tree grids (controls, source, resources) whose text
' or string ID matches the criteria held in SearchInfo, then reveals and selects that row.
' SearchNext and SearchPrev pick which grids to walk and in what order. The four recursive walkers
' share a ByRef CurrentNodeFound flag, which must be reset to False before each walk. SearchCore
' decides whether a single row matches, using CompareToSearchString for the text tests. The same
' partial class also resolves a child object from a property path, opens the language-selection
' dialog for a project, and leaves ResX compare mode.
Imports System.Reflection
Imports System.ComponentModel.Design
Imports EnvDTE

Imports DocumentFormat.OpenXml
Imports System.IO
Imports System.Web
Imports System.Runtime.Serialization.Formatters.Binary

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

#Region "Constants and Fields"

#End Region

#Region "Find via PropertyDescriptor"

    ''' <summary>
    ''' Resolves SimplePropName on Ctrl through TypeDescriptor, so the lookup also sees properties
    ''' added by type descriptors. The name is either a plain property name or a collection property
    ''' followed by an indexer in brackets. For example, "Items(2)" reads the Items property and
    ''' then element 2, and a quoted key reads the element with that name. Any exception along the
    ''' way, such as a missing item, a bad index or a non-numeric key, makes the function return
    ''' Nothing.
    ''' </summary>
    Private Function GetChildViaPropertyDescriptor(Ctrl As Object, _
                                          SimplePropName As String) As Object

        Dim myProp As ComponentModel.PropertyDescriptor
        GetChildViaPropertyDescriptor = Nothing
        Try
            Dim Find() As String
            ' Round brackets are checked first, so a name that contains both bracket kinds is
            ' split on the round-bracket delimiters. Find stays Nothing when there is no bracket
            ' at all.
            If SimplePropName.IndexOf("("c) <> -1 Then
                Find = SimplePropName.Split(DelimiterRoundBrackets)
            ElseIf SimplePropName.IndexOf("["c) <> -1 Then
                Find = SimplePropName.Split(DelimiterSquareBrackets)
            Else
                Find = Nothing
            End If

            If Find Is Nothing Then
                ' A plain name is looked up directly, and an unknown property yields Nothing
                ' without an exception.
                myProp = ComponentModel.TypeDescriptor.GetProperties(Ctrl).Item(SimplePropName)
                If myProp IsNot Nothing Then
                    GetChildViaPropertyDescriptor = myProp.GetValue(Ctrl)
                End If
            Else
                'Now Find contains two strings, the first is the name of a collection, the second the name of an obect in that collection
                myProp = ComponentModel.TypeDescriptor.GetProperties(Ctrl).Item(Find(0))
                ' Find(0) is the collection property and Find(1) is the text between the brackets.
                ' If the collection property is missing, the result stays Nothing.
                If myProp IsNot Nothing Then

                    Dim PropVID As Object = myProp.GetValue(Ctrl)
                    ' A first character of a double quote marks a key. The first and last
                    ' characters are cut off, so Find(1) = "Name" in quotes becomes Name.
                    If Find(1)(0) = """"c Then
                        'Second part in Quotes => It is a name
                        Dim FindName As String = Find(1).Substring(1, Find(1).Length - 2)
                        ' Item is called late-bound on the collection value, so the call works on
                        ' whatever indexer the runtime type provides.
                        GetChildViaPropertyDescriptor = PropVID.Item(FindName) 'Use Default Propperty
                    Else
                        ' Text that is not a number throws here, and the outer Catch turns that
                        ' into Nothing.
                        Dim FindIndex As Integer = Convert.ToInt32(Find(1))
                        Try
                            ' Indexing by integer is tried first. Collections without an integer
                            ' Item end up in the Catch below.
                            GetChildViaPropertyDescriptor = PropVID.Item(FindIndex) 'Use Default Propperty
                        Catch
                            ' The fallback copies the collection into an array and indexes that
                            ' array. It needs PropVID to implement ICollection; otherwise the cast
                            ' throws and the outer handler returns Nothing.
                            Dim ChildCollection As ICollection = CType(PropVID, ICollection)
                            ' A VB array bound is the upper index, so this array has Count + 1
                            ' slots; CopyTo fills slots 0 to Count - 1.
                            Dim ChildArray(ChildCollection.Count) As Object
                            ChildCollection.CopyTo(ChildArray, 0)
                            GetChildViaPropertyDescriptor = ChildArray(FindIndex)
                        End Try
                    End If
                End If
            End If
        Catch
            ' Every failure in this function collapses to Nothing, so callers cannot tell a
            ' missing property from a bad index.
            GetChildViaPropertyDescriptor = Nothing
        End Try
    End Function

#End Region

#Region "Language Select Dialog"

    ''' <summary>
    ''' Opens the dialog that adds language selection to MLProject, but only after checking the
    ''' project. Web projects are skipped silently. Library output and project kinds outside a fixed
    ''' list get an information message instead of the dialog.
    ''' </summary>
    Private Sub AddSelectLanguageDialog(MLProject As clsProject)
        Dim kind As String

        Dim outputType As VSLangProj.prjOutputType

        kind = MLProject.Project.Kind.ToUpper
        ' This return comes before any message, so web projects get no feedback.
        If MLProject.WebProject Then
            Return
        End If

        ' For this one project kind the output type is taken as an executable without reading the
        ' OutputType property.
        If kind.ToUpper = "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}" Then
            outputType = VSLangProj.prjOutputType.prjOutputTypeExe
        Else
            ' Every other kind reads OutputType from the project's property bag and casts it to
            ' prjOutputType.
            outputType = CType(MLProject.Project.Properties.Item("OutputType").Value, VSLangProj.prjOutputType)
        End If

        ' Only library output is refused here; any other output type goes on to the project-kind
        ' check.
        If outputType = VSLangProj.prjOutputType.prjOutputTypeLibrary Then
            clsMessage.ShowMessage(MLString.ml_string(284, "You can only add the Language-Selection-Dialog to Windows-Exe projects."), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return
        End If

        ' kind was upper-cased above, so these GUID literals must stay in upper case for the
        ' comparisons to match.
        If kind = "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}" _
            OrElse kind = "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}" _
            OrElse kind = "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}" _
            OrElse kind = "{CB4CE8C6-1BDB-4DC7-A4D3-65A1999772F8}" _
            OrElse kind = "{20D4826A-C6FA-45DB-90F4-C717570B9F32}" Then
            ' Using disposes the form once ShowAddLanguageSelect returns. The form receives the
            ' project together with this control's XamlParser.
            Using This As New frmAddLanguageSelect2()
                This.ShowAddLanguageSelect(MLProject, XamlParser)
            End Using
        Else
            clsMessage.ShowMessage(MLString.ml_string(285, "You can only add the Language-Selection-Dialog to VB and C# projects."), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If
    End Sub

#End Region

#Region "Search"

    ''' <summary>
    ''' Applies the current SearchInfo match mode to one candidate text. Nothing or empty text never
    ''' matches. Case sensitivity picks between the invariant-culture comparisons.
    ''' </summary>
    Private Function CompareToSearchString(CurrentText As String) As Boolean

        CompareToSearchString = False
        If HasContent(CurrentText) Then
            Dim StringCompare As StringComparison
            With SearchInfo
                If SearchInfo.CaseSensitive Then
                    StringCompare = StringComparison.InvariantCulture
                Else
                    StringCompare = StringComparison.InvariantCultureIgnoreCase
                End If
                ' Only the candidate loses its ampersands; SearchText is left as it is. For
                ' example, "&Open" matches the search "Open" in full-string mode.
                If .IgnoreAndSigns Then
                    CurrentText = Replace(CurrentText, "&", "")
                End If
                ' A MatchMode outside these three cases leaves the result False.
                Select Case .MatchMode
                    Case Is = enumMatchMode.FullString
                        If String.Compare(CurrentText, .SearchText, StringCompare) = 0 Then
                            CompareToSearchString = True
                        End If
                    Case Is = enumMatchMode.PartialString
                        If CurrentText.IndexOf(.SearchText, StringCompare) >= 0 Then
                            CompareToSearchString = True
                        End If
                    Case Is = enumMatchMode.StartsWith
                        If CurrentText.StartsWith(.SearchText, StringCompare) Then
                            CompareToSearchString = True
                        End If
                End Select
            End With
        End If
    End Function

    ''' <summary>
    ''' Decides whether one grid row matches. Only translatable node types can match. In Text mode
    ''' the row's original text and/or its translations are compared, depending on LanguageMode. In
    ''' any other mode the row's StringId must equal SearchStringID, and only for enabled node
    ''' types.
    ''' </summary>
    Private Function SearchCore(Node As clsLanguageGridRow) As Boolean
        If IsTranslatable(Node.NodeType) Then
            If SearchInfo.SearchForWhat = enumSearchForWhat.Text Then

                ' A hidden row, or a row in a hidden block, is skipped only when its node type is
                ' not enabled and hidden rows are excluded from the search.
                If (Not IsEnabled(Node.NodeType)) AndAlso (Not SearchInfo.SearchHidden) AndAlso (Node.IsHidden OrElse Node.IsHiddenBlock) Then
                    Return False
                End If

                ' The original text is tested first, so a row that matches there returns True
                ' without looking up any translation.
                If SearchInfo.LanguageMode = enumSearchLanguages.slCurrentText _
                OrElse SearchInfo.LanguageMode = enumSearchLanguages.slAllLanguagesAndCurrentText Then
                    If CompareToSearchString(Node.OriginalText) Then
                        Return True
                    End If
                End If

                ' Translations are searched only for enabled node types; rows of other types can
                ' match on their original text alone.
                If IsEnabled(Node.NodeType) Then
                    If SearchInfo.LanguageMode = enumSearchLanguages.slAllLanguages _
                    OrElse SearchInfo.LanguageMode = enumSearchLanguages.slAllLanguagesAndCurrentText Then
                        ' Every stored translation for this StringId is tested, and the first
                        ' non-empty text that matches ends the search.
                        For Each oTranlation As ITranslation In Node.MLProject.TranslationStore.TranslationsForID(Node.StringId)
                            If HasContent(oTranlation.Text) Then
                                If CompareToSearchString(oTranlation.Text) Then
                                    Return True
                                End If
                            End If
                        Next
                    End If
                    ' Selected-language mode looks up only the translation for SearchLangIetfTag.
                    ' When none is stored, the row does not match.
                    If SearchInfo.LanguageMode = enumSearchLanguages.slSelectedLanguage Then
                        Dim Translation As ITranslation = _
                            Node.MLProject.TranslationStore.TranslationForIDAndLang( _
                                Node.StringId, SearchInfo.SearchLangIetfTag)
                        If Translation IsNot Nothing Then
                            If HasContent(Translation.Text) Then
                                If CompareToSearchString(Translation.Text) Then
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                If IsEnabled(Node.NodeType) Then
                    If Node.StringId = SearchInfo.SearchStringID Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Walks the tree in pre-order (each node, then its children) and returns the first match that
    ''' comes after CurrentNode. The ByRef flag keeps its value across recursion levels, so once
    ''' CurrentNode is reached in any branch, all later nodes are tested. Example: roots A(A1, A2)
    ''' and B with CurrentNode A1 tests A2, then B.
    ''' </summary>
    Private Function SearchForwardsFromCurrent(Nodes As TreeGridViewVirtual.TreeGridNodeCollection, CurrentNode As clsLanguageGridRow, ByRef CurrentNodeFound As Boolean) As clsLanguageGridRow
        Dim TheNode As clsLanguageGridRow = Nothing
        For Each Node As clsLanguageGridRow In Nodes
            ' CurrentNode itself is never tested; only the node where the flag turns True is
            ' skipped. Its children are still visited below, because they come after it in
            ' pre-order.
            If CurrentNodeFound Then
                If SearchCore(Node) Then
                    TheNode = Node
                    Exit For
                End If
            Else
                If Node Is CurrentNode Then
                    CurrentNodeFound = True
                End If
            End If

            ' The loop exits on a match before this point, so the children of a matching node are
            ' not searched. Children are visited before the next sibling is.
            If Node.Nodes.Count > 0 Then
                TheNode = SearchForwardsFromCurrent(Node.Nodes, CurrentNode, CurrentNodeFound)
                If TheNode IsNot Nothing Then
                    Exit For
                End If
            End If
        Next
        Return TheNode
    End Function

    ''' <summary>
    ''' This is the wrap-around half of a forward search: a pre-order walk from the top that stops
    ''' at CurrentNode. Passing Nothing as CurrentNode never stops early, so the whole grid is
    ''' searched. The other grids are searched this way in all-grid mode.
    ''' </summary>
    Private Function SearchForwardsToCurrent(Nodes As TreeGridViewVirtual.TreeGridNodeCollection, CurrentNode As clsLanguageGridRow, ByRef CurrentNodeFound As Boolean) As clsLanguageGridRow
        Dim TheNode As clsLanguageGridRow = Nothing
        For Each Node As clsLanguageGridRow In Nodes
            ' Reaching CurrentNode ends the walk, so CurrentNode and its children are left to
            ' SearchForwardsFromCurrent.
            If Node Is CurrentNode Then
                CurrentNodeFound = True
            Else
                ' The children are searched only when the node itself does not match, which keeps
                ' the node ahead of its children.
                If SearchCore(Node) Then
                    TheNode = Node
                ElseIf Node.Nodes.Count > 0 Then
                    TheNode = SearchForwardsToCurrent(Node.Nodes, CurrentNode, CurrentNodeFound)
                End If
            End If

            ' A recursive call may set the flag inside a child branch; the check here makes every
            ' level above stop as well.
            If CurrentNodeFound Then
                Exit For
            End If
            If TheNode IsNot Nothing Then
                Exit For
            End If
        Next
        Return TheNode
    End Function

    ''' <summary>
    ''' This mirrors SearchForwardsFromCurrent in reverse pre-order: last sibling first, and
    ''' children before their parent. It returns the nearest match before CurrentNode. Example:
    ''' roots A(A1, A2) and B with CurrentNode A1 passes B and A2 untested, sets the flag at A1,
    ''' then tests A.
    ''' </summary>
    Private Function SearchBackwardsFromCurrent(Nodes As TreeGridViewVirtual.TreeGridNodeCollection, CurrentNode As clsLanguageGridRow, ByRef CurrentNodeFound As Boolean) As clsLanguageGridRow
        Dim TheNode As clsLanguageGridRow = Nothing
        For i As Integer = Nodes.Count - 1 To 0 Step -1
            Dim Node As clsLanguageGridRow = CType(Nodes(i), clsLanguageGridRow)
            ' Children are searched before their parent, because the parent comes before them in
            ' forward order. The children of CurrentNode are therefore walked while the flag is
            ' still False and are never tested.
            If Node.Nodes.Count > 0 Then
                TheNode = SearchBackwardsFromCurrent(Node.Nodes, CurrentNode, CurrentNodeFound)
                If TheNode IsNot Nothing Then
                    Exit For
                End If
            End If
            ' The parent is tested after its children, once the flag may have been set inside
            ' them.
            If CurrentNodeFound Then
                If SearchCore(Node) Then
                    TheNode = Node
                    Exit For
                End If
            Else
                If Node Is CurrentNode Then
                    CurrentNodeFound = True
                End If
            End If
        Next
        Return TheNode
    End Function

    ''' <summary>
    ''' This is the wrap-around half of a backward search. It walks in reverse pre-order from the
    ''' end of the grid, testing every node until it reaches CurrentNode; with Nothing it searches
    ''' the whole grid.
    ''' </summary>
    Private Function SearchBackwardsToCurrent(Nodes As TreeGridViewVirtual.TreeGridNodeCollection, CurrentNode As clsLanguageGridRow, ByRef CurrentNodeFound As Boolean) As clsLanguageGridRow
        Dim TheNode As clsLanguageGridRow = Nothing
        For i As Integer = Nodes.Count - 1 To 0 Step -1
            Dim Node As clsLanguageGridRow = CType(Nodes(i), clsLanguageGridRow)
            ' The walk stops when the flag is set inside a child branch, so a parent that comes
            ' before CurrentNode is not tested in this pass; SearchBackwardsFromCurrent has
            ' already covered it.
            If Node.Nodes.Count > 0 Then
                TheNode = SearchBackwardsToCurrent(Node.Nodes, CurrentNode, CurrentNodeFound)
                If CurrentNodeFound OrElse TheNode IsNot Nothing Then
                    Exit For
                End If
            End If
            ' CurrentNode is not tested, and the loop continues only until a match is found or the
            ' flag stops it at the top of the next iteration.
            If Node Is CurrentNode Then
                CurrentNodeFound = True
            Else
                If SearchCore(Node) Then
                    TheNode = Node
                    Exit For
                End If
            End If
        Next
        Return TheNode
    End Function

    ''' <summary>
    ''' Finds the next match after the current row and shows it. Single-grid modes search forward
    ''' from the current row, then wrap to the top of the same grid. In all-grid mode, the grid on
    ''' the active tab is searched from its current row, then the other two grids are searched
    ''' whole, and finally the first grid is searched from its top up to the current row.
    ''' MessageOnFail lets callers suppress the "no more" message.
    ''' </summary>
    Private Sub SearchNext(MessageOnFail As Boolean)
        Dim TheNode As clsLanguageGridRow = Nothing
        Dim CurrentNodeFound As Boolean = False

        If SearchInfo.Valid Then
            ' Each walk is preceded by resetting CurrentNodeFound, because the walkers only ever
            ' set it to True.
            Select Case SearchInfo.SearchMode
                Case enumSearchMode.smAdditionalResources
                    CurrentNodeFound = False
                    TheNode = SearchForwardsFromCurrent(tgvResources.Nodes, tgvResources.CurrentNode, CurrentNodeFound)
                    If TheNode Is Nothing Then
                        CurrentNodeFound = False
                        TheNode = SearchForwardsToCurrent(tgvResources.Nodes, tgvResources.CurrentNode, CurrentNodeFound)
                    End If

                Case enumSearchMode.smControls
                    CurrentNodeFound = False
                    TheNode = SearchForwardsFromCurrent(tgvControls.Nodes, tgvControls.CurrentNode, CurrentNodeFound)
                    If TheNode Is Nothing Then
                        CurrentNodeFound = False
                        TheNode = SearchForwardsToCurrent(tgvControls.Nodes, tgvControls.CurrentNode, CurrentNodeFound)
                    End If

                Case enumSearchMode.smSourceCode
                    CurrentNodeFound = False
                    TheNode = SearchForwardsFromCurrent(tgvSource.Nodes, tgvSource.CurrentNode, CurrentNodeFound)
                    If TheNode Is Nothing Then
                        CurrentNodeFound = False
                        TheNode = SearchForwardsToCurrent(tgvSource.Nodes, tgvSource.CurrentNode, CurrentNodeFound)
                    End If

                ' The grid order depends on the tab: controls, source, resources; source,
                ' resources, controls; or resources, controls, source. Each cycle ends by coming
                ' back to the starting grid. A tab index outside these cases searches nothing and
                ' ends as "not found".
                Case enumSearchMode.smAll
                    Select Case Tabber.SelectedIndex
                        Case enumTabNumbers.tnControls
                            CurrentNodeFound = False
                            TheNode = SearchForwardsFromCurrent(tgvControls.Nodes, tgvControls.CurrentNode, CurrentNodeFound)
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                ' Passing Nothing as CurrentNode makes SearchForwardsToCurrent
                                ' scan this whole grid.
                                TheNode = SearchForwardsToCurrent(tgvSource.Nodes, Nothing, CurrentNodeFound)
                            End If
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                TheNode = SearchForwardsToCurrent(tgvResources.Nodes, Nothing, CurrentNodeFound)
                            End If
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                TheNode = SearchForwardsToCurrent(tgvControls.Nodes, tgvControls.CurrentNode, CurrentNodeFound)
                            End If
                        Case enumTabNumbers.tnSource
                            CurrentNodeFound = False
                            TheNode = SearchForwardsFromCurrent(tgvSource.Nodes, tgvSource.CurrentNode, CurrentNodeFound)
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                TheNode = SearchForwardsToCurrent(tgvResources.Nodes, Nothing, CurrentNodeFound)
                            End If
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                TheNode = SearchForwardsToCurrent(tgvControls.Nodes, Nothing, CurrentNodeFound)
                            End If
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                TheNode = SearchForwardsToCurrent(tgvSource.Nodes, tgvSource.CurrentNode, CurrentNodeFound)
                            End If
                        Case enumTabNumbers.tnResources
                            CurrentNodeFound = False
                            TheNode = SearchForwardsFromCurrent(tgvResources.Nodes, tgvResources.CurrentNode, CurrentNodeFound)
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                TheNode = SearchForwardsToCurrent(tgvControls.Nodes, Nothing, CurrentNodeFound)
                            End If
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                TheNode = SearchForwardsToCurrent(tgvSource.Nodes, Nothing, CurrentNodeFound)
                            End If
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                TheNode = SearchForwardsToCurrent(tgvResources.Nodes, tgvResources.CurrentNode, CurrentNodeFound)
                            End If
                    End Select
            End Select

            ' A valid search with no match anywhere shows a message only when MessageOnFail is
            ' True; an invalid SearchInfo does nothing at all.
            If TheNode Is Nothing Then
                If MessageOnFail Then
                    clsMessage.ShowMessage(MLString.ml_string(286, "No more occurances found."), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End If
            Else
                ' The parent is expanded first, so the row is part of the visible tree before it
                ' is scrolled to.
                TheNode.ExpandParent()

                Log("FoundNode in SearchNext()")

                LogNodeInformation(TheNode)
                ' A hidden match is marked HiddenPending, and the grid's virtual rows are
                ' renumbered before VirtualIndex is read below. The hide-hidden button image is
                ' switched as well.
                If TheNode.IsHidden OrElse TheNode.IsHiddenBlock Then
                    TheNode.HiddenPending = True
                    TheNode.Grid.NumberVirtualRows()
                    tsbHideHidden.Image = ProjectResources.sunset
                End If

                ' The node type selects the target tab. Source-code rows also call ShowSourceLine,
                ' Razor rows go to the source tab without it, resource rows go to the resources
                ' tab, and all other rows go to the controls tab with ShowControlsNode.
                If IsSourceCode(TheNode.NodeType) Then
                    SetTabIndex(enumTabNumbers.tnSource)

                    tgvSource.ClearSelection()

                    ' Each branch clears the grid's selection before selecting the found row, so
                    ' only that row stays selected, and scrolls it into view before selecting it.
                    ShowSourceLine(TheNode)
                    modNewGridsUtil.EnsureRowVisible(tgvSource, TheNode.VirtualIndex)
                    TheNode.Selected = True
                ElseIf IsRazor(TheNode.NodeType) Then
                    SetTabIndex(enumTabNumbers.tnSource)

                    tgvSource.ClearSelection()

                    modNewGridsUtil.EnsureRowVisible(tgvSource, TheNode.VirtualIndex)
                    TheNode.Selected = True

                ElseIf IsAdditionalResources(TheNode.NodeType) Then
                    SetTabIndex(enumTabNumbers.tnResources)
                    tgvResources.ClearSelection()
                    modNewGridsUtil.EnsureRowVisible(tgvResources, TheNode.VirtualIndex)
                    TheNode.Selected = True
                Else
                    SetTabIndex(enumTabNumbers.tnControls)
                    tgvControls.ClearSelection()
                    ShowControlsNode(TheNode)
                    modNewGridsUtil.EnsureRowVisible(tgvControls, TheNode.VirtualIndex)
                    TheNode.Selected = True

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' This is the backward counterpart of SearchNext and uses the reverse walkers. It always shows
    ''' the "no more" message when nothing is found.
    ''' </summary>
    Private Sub SearchPrev()
        Dim TheNode As clsLanguageGridRow = Nothing
        Dim CurrentNodeFound As Boolean = False

        If SearchInfo.Valid Then
            Select Case SearchInfo.SearchMode
                Case enumSearchMode.smAdditionalResources
                    CurrentNodeFound = False
                    TheNode = SearchBackwardsFromCurrent(tgvResources.Nodes, tgvResources.CurrentNode, CurrentNodeFound)
                    If TheNode Is Nothing Then
                        CurrentNodeFound = False
                        TheNode = SearchBackwardsToCurrent(tgvResources.Nodes, tgvResources.CurrentNode, CurrentNodeFound)
                    End If

                Case enumSearchMode.smControls
                    CurrentNodeFound = False
                    TheNode = SearchBackwardsFromCurrent(tgvControls.Nodes, tgvControls.CurrentNode, CurrentNodeFound)
                    If TheNode Is Nothing Then
                        CurrentNodeFound = False
                        TheNode = SearchBackwardsToCurrent(tgvControls.Nodes, tgvControls.CurrentNode, CurrentNodeFound)
                    End If

                Case enumSearchMode.smSourceCode
                    CurrentNodeFound = False
                    TheNode = SearchBackwardsFromCurrent(tgvSource.Nodes, tgvSource.CurrentNode, CurrentNodeFound)
                    If TheNode Is Nothing Then
                        CurrentNodeFound = False
                        TheNode = SearchBackwardsToCurrent(tgvSource.Nodes, tgvSource.CurrentNode, CurrentNodeFound)
                    End If

                ' All-grid mode visits the grids in the reverse cycle of SearchNext: controls,
                ' resources, source; source, controls, resources; or resources, source, controls.
                ' Each cycle wraps back to the starting grid.
                Case enumSearchMode.smAll
                    Select Case Tabber.SelectedIndex
                        ' The starting grid is searched backwards from its current row, and the
                        ' last step covers it from its end back to the current row.
                        Case enumTabNumbers.tnControls
                            CurrentNodeFound = False
                            TheNode = SearchBackwardsFromCurrent(tgvControls.Nodes, tgvControls.CurrentNode, CurrentNodeFound)
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                TheNode = SearchBackwardsToCurrent(tgvResources.Nodes, Nothing, CurrentNodeFound)
                            End If
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                TheNode = SearchBackwardsToCurrent(tgvSource.Nodes, Nothing, CurrentNodeFound)
                            End If
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                TheNode = SearchBackwardsToCurrent(tgvControls.Nodes, tgvControls.CurrentNode, CurrentNodeFound)
                            End If
                        Case enumTabNumbers.tnSource
                            CurrentNodeFound = False
                            TheNode = SearchBackwardsFromCurrent(tgvSource.Nodes, tgvSource.CurrentNode, CurrentNodeFound)
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                TheNode = SearchBackwardsToCurrent(tgvControls.Nodes, Nothing, CurrentNodeFound)
                            End If
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                TheNode = SearchBackwardsToCurrent(tgvResources.Nodes, Nothing, CurrentNodeFound)
                            End If
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                TheNode = SearchBackwardsToCurrent(tgvSource.Nodes, tgvSource.CurrentNode, CurrentNodeFound)
                            End If
                        Case enumTabNumbers.tnResources
                            CurrentNodeFound = False
                            TheNode = SearchBackwardsFromCurrent(tgvResources.Nodes, tgvResources.CurrentNode, CurrentNodeFound)
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                TheNode = SearchBackwardsToCurrent(tgvSource.Nodes, Nothing, CurrentNodeFound)
                            End If
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                TheNode = SearchBackwardsToCurrent(tgvControls.Nodes, Nothing, CurrentNodeFound)
                            End If
                            If TheNode Is Nothing Then
                                CurrentNodeFound = False
                                TheNode = SearchBackwardsToCurrent(tgvResources.Nodes, tgvResources.CurrentNode, CurrentNodeFound)
                            End If
                    End Select
            End Select

            ' Unlike SearchNext, the failure message cannot be suppressed here.
            If TheNode Is Nothing Then
                clsMessage.ShowMessage(MLString.ml_string(286, "No more occurances found."), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Else
                TheNode.ExpandParent()

                Log("FoundNode in SearchNext()")

                LogNodeInformation(TheNode)
                If TheNode.IsHidden OrElse TheNode.IsHiddenBlock Then
                    TheNode.HiddenPending = True
                    TheNode.Grid.NumberVirtualRows()
                    tsbHideHidden.Image = ProjectResources.sunset
                End If

                If IsSourceCode(TheNode.NodeType) Then
                    SetTabIndex(enumTabNumbers.tnSource)

                    tgvSource.ClearSelection()

                    ShowSourceLine(TheNode)
                    modNewGridsUtil.EnsureRowVisible(tgvSource, TheNode.VirtualIndex)
                    TheNode.Selected = True

                ElseIf IsRazor(TheNode.NodeType) Then
                    SetTabIndex(enumTabNumbers.tnSource)

                    tgvSource.ClearSelection()

                    modNewGridsUtil.EnsureRowVisible(tgvSource, TheNode.VirtualIndex)
                    TheNode.Selected = True
                ElseIf IsAdditionalResources(TheNode.NodeType) Then
                    SetTabIndex(enumTabNumbers.tnResources)
                    tgvResources.ClearSelection()

                    modNewGridsUtil.EnsureRowVisible(tgvResources, TheNode.VirtualIndex)
                    TheNode.Selected = True
                Else
                    SetTabIndex(enumTabNumbers.tnControls)
                    tgvControls.ClearSelection()
                    ShowControlsNode(TheNode)
                    modNewGridsUtil.EnsureRowVisible(tgvControls, TheNode.VirtualIndex)
                    TheNode.Selected = True
                End If

            End If
        End If
    End Sub

#End Region

#Region "ShowTab - Comparing with a ResX File"

    ''' <summary>
    ''' Turns CompareToResXMode off when it is on; when it is already off, nothing changes.
    ''' </summary>
    Private Sub ClearCompareToResXMode()
        If CompareToResXMode Then
            CompareToResXMode = False
        End If
    End Sub

#End Region

End Class
