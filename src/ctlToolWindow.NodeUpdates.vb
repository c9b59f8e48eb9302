' Pushes edits made in the language grids back into their sources: source and Razor files opened
' through TextViewWrapper, form designers reached through designer window info, and the projects'
' scan-result caches. It also handles keys in the language text editor and context-menu commands
' that copy or remove translations for the clicked language. Nodes go from grid selection into
' lists, are sorted and grouped by project and then by file, and line numbers are corrected before
' any text is touched in a file. Each file is then saved conditionally, and the project's cache is
' saved afterwards. Shared state includes MLHideInformationShown, mEditCell,
' MultiUseInfo.ApplyToAll and the MouseClickNode, MouseClickGrid and MouseClickIetfTag or
' MouseClickLang context captured when the menu was opened.
Imports EnvDTE
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop
Imports TreeGridViewVirtual
Imports Wintellect.PowerCollections

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

#Region "Class Fields and Constants"
#End Region

    ''' <summary>
    ''' Show or hide selected source code elements
    ''' </summary>
    Friend Sub ShowOrHideSourceNodes(ByVal NewHiddenState As Boolean, ByVal Nodes As List(Of clsLanguageGridRow), ByVal ReselectNodes As Boolean, ByVal HideMode As enumHideInSourceCode)

        'Show information dialog but only once per session and only if enabled in options
        If NewHiddenState AndAlso Not MLHideInformationShown AndAlso GeneralSettings.ShowMLHideInfo Then
            Using Dlg As New frmHidingTextsInfo()
                Dlg.ShowInfo()
            End Using
            ' The flag is set only after the dialog closes, so later hide requests skip it. Show
            ' requests (NewHiddenState False) never reach the dialog.
            MLHideInformationShown = True
        End If

        ' Becomes True when any code file's line-number correction reports a change, and only then
        ' may the grid selection be rebuilt at the end.
        Dim ResDirty As Boolean = False

        'Sort nodes
        Nodes.Sort(AddressOf clsLanguageGridRow.CompareSortKeys)

        'Collect affected projects
        Dim UniqueProjects As New [Set](Of clsProject)
        ' The set keeps each project once, however many nodes share it, so each project is
        ' processed and its cache saved once.
        For Each Nd In Nodes
            UniqueProjects.Add(Nd.MLProject)
        Next

        'Process project by project
        For Each Prj In UniqueProjects

            'Create sorted set of project files
            Dim ProjectFiles As New OrderedSet(Of String)
            ' Duplicate component names collapse here, so each file is checked out, opened and
            ' saved once per project. Example: three nodes in Form1 and one in Form2 give two file
            ' passes.
            For Each Nd In Nodes
                If Nd.MLProject Is Prj Then
                    ProjectFiles.Add(Nd.ComponentName)
                End If
            Next

            ' Nodes.Count is the total over all projects, not only the nodes of Prj.
            Log($"Hidden={NewHiddenState} for {Nodes.Count} node(s) in {ProjectFiles.Count} source files")

            For Each CompName In ProjectFiles

                ' A component name with no matching file is skipped without a message, and its
                ' nodes stay as they were.
                Dim Fi As clsFile = Prj.FormsAndControls.Files.FindByInternalName(CompName)
                If Fi Is Nothing Then Continue For
                Dim Pit As ProjectItem = Fi.Pit
                Log($"Processing {CompName}")

                'Check out project item
                CheckOutProjectItem(Pit)

                'Open source file
                Using Vw As New TextViewWrapper(Fi.Pit, False)

                    ' Code files and Razor files take separate paths. A file that is neither is
                    ' still opened and conditionally saved, but nothing in it is edited.
                    If Fi.CodeFile Then

                        'Correct line numbers
                        Dim ret As Boolean = LineNumberCorrectMultiple(Nodes, Prj, CompName, Vw, Fi, True, Nothing)
                        ' The call runs before the OrElse, so correction happens for every code
                        ' file even after ResDirty is already True.
                        ResDirty = ResDirty OrElse ret

                        ' The whole sorted list is scanned for each file. Hidden-block nodes and
                        ' nodes that are not translatable source code are skipped.
                        For ndx = 0 To Nodes.Count - 1
                            Dim Nd As clsLanguageGridRow = Nodes(ndx)
                            If Nd.MLProject Is Prj AndAlso Nd.ComponentName = CompName AndAlso Not Nd.IsHiddenBlock AndAlso IsSourceCode(Nd.NodeType) AndAlso IsTranslatable(Nd.NodeType) Then
                                ShowOrHideSourceNodeCore(NewHiddenState, Nd, Vw, Fi, HideMode)
                            End If
                        Next

                    ElseIf Fi.RazorFile Then

                        ' The Razor correction result is not added to ResDirty, so Razor files
                        ' alone never cause the selection to be rebuilt.
                        LineNumberCorrectRazorMultiple(Nodes, Prj, CompName, Vw, Fi)

                        'Loop in reverse order
                        For ndx = Nodes.Count - 1 To 0 Step -1
                            ' The sorted list is walked from its end, so matching nodes are
                            ' visited in descending sort-key order. Only disabled Razor code
                            ' strings of this project and file are passed on.
                            Dim Nd As clsLanguageGridRow = Nodes(ndx)
                            If Nd.NodeType = enumNodeType.ntRazorCodeStringDisabled AndAlso Nd.MLProject Is Prj AndAlso Nd.ComponentName = CompName Then
                                ShowOrHideRazorNodeCore(NewHiddenState, Nd, Vw)
                            End If
                        Next

                    End If

                    'Save conditionally
                    Vw.SaveConditional()

                End Using

            Next

            'Save cache
            Prj.SaveSourceScanResults()

        Next

        'Refresh nodes
        If ResDirty AndAlso ReselectNodes Then
            ' Only tgvSource is cleared before every processed node is marked selected again,
            ' whichever grid the nodes came from.
            tgvSource.ClearSelection()
            For Each Nd In Nodes
                Nd.Selected = True
                Log($"Selecting node: {Nd.Name}")
            Next
        End If

        Log($"Finished: Hidden={NewHiddenState} for {Nodes.Count} node(s)")
    End Sub

    ''' <summary>
    ''' The grid is virtual, so each selected row index is mapped through GetNodeForVirtualIndex to
    ''' reach its node. Nodes are appended to the caller's list without clearing it first.
    ''' </summary>
    Private Sub GetSelectedNodes(ByVal tgv As TreeGridView, ByVal Nodes As List(Of clsLanguageGridRow))
        For Each Row As DataGridViewRow In tgv.SelectedRows
            Dim Node As clsLanguageGridRow = CType(tgv.GetNodeForVirtualIndex(Row.Index), clsLanguageGridRow)
            Nodes.Add(Node)
        Next
    End Sub

    ''' <summary>
    ''' Same mapping as GetSelectedNodes, but only nodes whose type is translatable are appended.
    ''' </summary>
    Private Sub GetSelectedTranslatableNodes(ByVal tgv As TreeGridView, ByVal Nodes As List(Of clsLanguageGridRow))
        For Each Row As DataGridViewRow In tgv.SelectedRows
            Dim Node As clsLanguageGridRow = CType(tgv.GetNodeForVirtualIndex(Row.Index), clsLanguageGridRow)
            If IsTranslatable(Node.NodeType) Then Nodes.Add(Node)
        Next
    End Sub

    ''' <summary>
    ''' Writes texts into the designer of Pit for the control nodes that belong to that file. Mode
    ''' chooses whether the original text, the pending update text or a stored translation is used,
    ''' and IetfTag matters only for Language mode.
    ''' </summary>
    Private Sub UpdateNodesInDesignerWindow(ByVal MLProject As clsProject, ByVal Pit As ProjectItem, ByVal Nodes As List(Of clsLanguageGridRow), ByVal Mode As enumUpdateSource, ByVal IetfTag As String)

        'Check whether designer window may be present
        Dim Info As clsDesignerWindowInfo = GetDesignerWindowInfo(Pit, False)
        ' Info is disposed when the block ends, whether or not a designer was found.
        Using Info

            'Check whether designer window is present
            If Info.HasDesigner Then

                ' A designer opened here shows the neutral texts: a language's texts go into that
                ' language (the root's Language), not over the neutral ones.
                If Mode = enumUpdateSource.Language AndAlso Not Info.WasOpen Then
                    ' Language is looked up by name through TypeDescriptor, so a root component
                    ' without such a property is left unchanged.
                    Dim LangProp As System.ComponentModel.PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(Info.IDH.RootComponent)("Language")
                    If LangProp IsNot Nothing Then LangProp.SetValue(Info.IDH.RootComponent, New System.Globalization.CultureInfo(IetfTag))
                End If

                ' Only control nodes whose component name equals the item name and whose project
                ' is the item's containing project are applied.
                For Each Nd In Nodes

                    'Process only controls or components in the current source file
                    If IsControls(Nd.NodeType) AndAlso Nd.ComponentName = Pit.Name AndAlso Nd.MLProject.Project Is ContainingProjectOrNothing(Pit) Then

                        'Check whether the node is associated with a ControlsNodeInfo object
                        Dim Ctrl As ControlsNodeInfo = TryCast(Nd.AssociatedObject, ControlsNodeInfo)
                        If Ctrl IsNot Nothing Then

                            'Split name into parts
                            Dim NameParts() As String = Nd.FullName.Split(DelimiterDot)

                            'Get root object
                            Dim Subject As Object = Info.IDH.Container.Components(NameParts(0))
                            ' FullName is dot-separated. Part 0 names a component in the designer
                            ' container, the middle parts are walked as child objects, and the
                            ' last part is not used; the property comes from Ctrl.SimpleName
                            ' instead.
                            If Subject Is Nothing Then
                                AddError(ml_string(893, "Failed to get object ") + NameParts(0))
                                Continue For
                            End If

                            'Traverse down parts
                            Dim Part As String
                            ' For a name with two parts, 1 To 0 is empty and the root itself is
                            ' the subject. For "A.B.C" only PartIndex 1 ("B") is visited.
                            For PartIndex As Integer = 1 To NameParts.Length - 2
                                Part = NameParts(PartIndex)
                                Subject = GetChildViaPropertyDescriptor(Subject, Part)
                                If Subject Is Nothing Then
                                    AddError(ml_string(423, "Failed to get child object ") + Nd.FullName)
                                End If
                            Next
                            ' A failed child lookup skips the node only after the traversal loop
                            ' has finished.
                            If Subject Is Nothing Then Continue For

                            'Get property descriptor
                            Dim Descriptor As System.ComponentModel.PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(Subject)(Ctrl.SimpleName)
                            ' The descriptor is taken from the final subject by Ctrl.SimpleName. A
                            ' missing property is reported and the node is skipped.
                            If Descriptor Is Nothing Then
                                AddError(ml_string(278, "Failed to get property descriptor for ") + Nd.FullName)
                                Continue For
                            End If

                            'Modify the property
                            Dim Text As String = Nd.OriginalText
                            Select Case Mode
                                Case enumUpdateSource.OriginalText
                                    Text = Nd.OriginalText
                                Case enumUpdateSource.TextForUpdate
                                    Text = Nd.TextForUpdate
                                Case enumUpdateSource.Language
                                    If IsEnabled(Nd.NodeType) Then
                                        Dim Trn As ITranslation = Nothing
                                        ' The exact tag is tried first. If nothing is found and
                                        ' the culture is specific with a non-invariant parent, the
                                        ' parent's tag is tried. Example: "de-AT" falls back to
                                        ' "de"; "de" is neutral and gets no fallback.
                                        Trn = MLProject.TranslationStore.TranslationForIDAndLang(Nd.StringId, IetfTag)
                                        If Trn Is Nothing Then
                                            Dim Info2 As System.Globalization.CultureInfo = New System.Globalization.CultureInfo(IetfTag)
                                            If Not Info2.IsNeutralCulture AndAlso Info2.Parent IsNot System.Globalization.CultureInfo.InvariantCulture Then
                                                Dim ParentTag As String = Info2.Parent.Name
                                                Trn = MLProject.TranslationStore.TranslationForIDAndLang(Nd.StringId, ParentTag)
                                            End If
                                        End If
                                        If Trn IsNot Nothing Then
                                            Text = Trn.Text
                                        End If
                                    End If
                            End Select

                            'Update designer
                            Select Case Nd.NodeType
                                ' Simple and extended properties, enabled or disabled, receive the
                                ' text directly. A setter exception is reported and the loop goes
                                ' on with the next node.
                                Case enumNodeType.ntSimplePropertyDisabled,
                                     enumNodeType.ntExtendedPropertyDisabled,
                                     enumNodeType.ntSimpleProperty,
                                     enumNodeType.ntExtendedProperty
                                    Try
                                        Descriptor.SetValue(Subject, Text)
                                    Catch Ex As Exception
                                        AddError(ml_string(279, "Failed to update property ") + Nd.FullName)
                                    End Try

                                Case enumNodeType.ntStringArrayElementDisabled,
                                     enumNodeType.ntStringArrayElement

                                    'Element of a StringCollection
                                    Dim PropertyValue As Object
                                    ' For array nodes ArrayIndexOrCount is used as the element
                                    ' position.
                                    Dim Index As Integer = Ctrl.ArrayIndexOrCount
                                    Try
                                        Dim StrArray() As String
                                        Dim StrList As System.Collections.IList
                                        ' The current value is read, one element is replaced, and
                                        ' the same array or list is written back through the
                                        ' descriptor. A value that is neither a string array nor
                                        ' an IList is left as is with no error. An index out of
                                        ' range is reported as a failed update.
                                        PropertyValue = Descriptor.GetValue(Subject)
                                        StrArray = TryCast(PropertyValue, String())
                                        If StrArray IsNot Nothing Then
                                            StrArray(Index) = Text
                                            Descriptor.SetValue(Subject, StrArray)
                                        Else
                                            StrList = TryCast(PropertyValue, System.Collections.IList)
                                            If StrList IsNot Nothing Then
                                                StrList(Index) = Text
                                                Descriptor.SetValue(Subject, StrList)
                                            End If
                                        End If
                                    Catch Ex As Exception
                                        AddError(ml_string(279, "Failed to update property ") + Nd.FullName)
                                    End Try

                            End Select

                        End If

                    End If

                Next

            End If
        End Using

    End Sub

    ''' <summary>
    ''' Rewrites the string literal of each matching node in one file with its TextForUpdate,
    ''' re-parsing only the statement that holds it.
    ''' </summary>
    Private Sub UpdateSpecificNodesInSourceCode(ByVal MLProject As clsProject, ByVal CompName As String, ByVal Nodes As List(Of clsLanguageGridRow))

        'Find file
        Dim Fi As clsFile = MLProject.FormsAndControls.Files.FindByInternalName(CompName)
        If Fi Is Nothing Then Exit Sub

        'Retrieve file
        Dim Pit As ProjectItem = Fi.Pit
        ' One parser is built per call and reused for every node, configured with the file's
        ' language and the project's hide comment string.
        Dim Prs As New clsSourceParser(Fi.ProgLang, MLProject.MlHideCommentString)

        'Check out project item
        CheckOutProjectItem(Pit)

        Using Vw As New TextViewWrapper(Pit, False)

            'Process all source code and style sheet nodes
            For Each Nd In Nodes
                ' Nodes of other files, non-source nodes and enabled named resources are skipped
                ' before any line lookup.
                If Nd.ComponentName <> CompName Then Continue For
                If Not IsSourceCode(Nd.NodeType) Then Continue For
                If IsNamedResourceEnabled(Nd.NodeType) Then Continue For

                Dim SrcNode As clsSourceNode = TryCast(Nd, clsSourceNode)
                ' A node is edited only if it is a clsSourceNode and LineNumberCorrect2 succeeds,
                ' so stale positions are never written to.
                If SrcNode Is Nothing OrElse Not LineNumberCorrect2(Vw, Nd, False) Then Continue For

                Log("Update original string in source code")
                Log($"File: {Nd.ComponentName}")
                Log($"Line: {SrcNode.LineNumber}")

                ' The new text passes through Escape with the project's language and the node's
                ' verbatim flag before it goes into the code.
                Dim EscapedString As String = Escape(Nd.TextForUpdate, Nd.MLProject.ProgrammingLanguage, Nd.IsVerbatim)

                'Quick update
                Dim Buf As New MyCodeBuffer(Vw, SrcNode.ParserInfo.StartOfStatement, SrcNode.ParserInfo.EndOfStatement)
                ' Only the span from StartOfStatement to EndOfStatement is parsed. The parsed
                ' items are indexed by IndexOnLine, and an item the parse marks as a named
                ' resource is left untouched.
                Prs.Parse(Buf, MLProject, Fi, False, Nothing, Nothing)
                If Not Prs(SrcNode.IndexOnLine).IsNamedResource Then
                    Prs(SrcNode.IndexOnLine).QuickUpdateString(EscapedString, Vw, Nd.MLProject.ProgrammingLanguage)
                End If

            Next

            'Save conditionally
            Vw.SaveConditional()

        End Using

    End Sub

    ''' <summary>
    ''' Copies each node's OriginalText into the cached scan row of one project, found by the scan
    ''' ID on the node's associated info object. Nothing happens unless CacheAdditionalInformation
    ''' is set.
    ''' </summary>
    Private Sub UpdateScanResultsCache(ByVal MLProject As clsProject, ByVal Nodes As List(Of clsLanguageGridRow))

        'Check setting
        If AddInSettings.CacheAdditionalInformation Then

            'Process
            Dim CtlDirty As Boolean = False
            ' Per-cache flags mean that each cache table is saved at most once, and only when a
            ' row in it was changed.
            Dim CodeDirty As Boolean = False
            Dim HtmDirty As Boolean = False

            For Each Nd In Nodes

                'Update string value for current project
                If Nd.MLProject Is MLProject Then
                    ' Nodes of other projects are ignored. A node without info, or whose row is
                    ' not found, leaves the flags unchanged.
                    If IsControls(Nd.NodeType) Then
                        Dim Info As ControlsNodeInfo = TryCast(Nd.AssociatedObject, ControlsNodeInfo)
                        If Info IsNot Nothing Then
                            Dim Row As ControlsScanResultsCache.ControlsScanResultsRow = MLProject.FindByControlsScanID(Info.ControlsScanID)
                            If Row IsNot Nothing Then
                                Row.OriginalText = Nd.OriginalText
                                CtlDirty = True
                            End If
                        End If
                    ElseIf IsSourceCode(Nd.NodeType) Then
                        Dim Info As SourceNodeInfo = TryCast(Nd.AssociatedObject, SourceNodeInfo)
                        If Info IsNot Nothing Then
                            Dim Row As SourceScanResultsCache.SourceScanResultsRow = MLProject.FindBySourceScanID(Info.SourceScanID)
                            If Row IsNot Nothing Then
                                Row.OriginalText = Nd.OriginalText
                                CodeDirty = True
                            End If
                        End If
                    End If
                End If
            Next

            'Save results
            If CtlDirty Then MLProject.SaveControlsScanResults()
            If CodeDirty Then MLProject.SaveSourceScanResults()
            If HtmDirty Then MLProject.SaveHtmlScanResults()

        End If
    End Sub

    ''' <summary>
    ''' Same row update as UpdateScanResultsCache but for every project in the list. The sets hold
    ''' each changed project once, so each cache is saved once per project.
    ''' </summary>
    Private Sub UpdateScanResultsCacheAllProjects(ByVal Nodes As List(Of clsLanguageGridRow))

        'Check setting
        If AddInSettings.CacheAdditionalInformation Then

            'Process
            Dim CtlDirtyPrj As New [Set](Of clsProject)
            Dim CodeDirtyPrj As New [Set](Of clsProject)

            For Each Nd In Nodes

                Dim P As clsProject = Nd.MLProject

                If IsControls(Nd.NodeType) Then
                    Dim Info As ControlsNodeInfo = TryCast(Nd.AssociatedObject, ControlsNodeInfo)
                    If Info IsNot Nothing Then
                        Dim Row As ControlsScanResultsCache.ControlsScanResultsRow = P.FindByControlsScanID(Info.ControlsScanID)
                        If Row IsNot Nothing Then
                            Row.OriginalText = Nd.OriginalText
                            CtlDirtyPrj.Add(P)
                        End If
                    End If
                ElseIf IsSourceCode(Nd.NodeType) Then
                    Dim Info As SourceNodeInfo = TryCast(Nd.AssociatedObject, SourceNodeInfo)
                    If Info IsNot Nothing Then
                        Dim Row As SourceScanResultsCache.SourceScanResultsRow = P.FindBySourceScanID(Info.SourceScanID)
                        If Row IsNot Nothing Then
                            Row.OriginalText = Nd.OriginalText
                            CodeDirtyPrj.Add(P)
                        End If
                    End If
                End If
            Next

            'Save results (all projects, regardless of which one is being processed)
            For Each Prj In CtlDirtyPrj
                Prj.SaveControlsScanResults()
            Next
            For Each Prj In CodeDirtyPrj
                Prj.SaveSourceScanResults()
            Next
        End If
    End Sub

#Region "Translation Memory"

    ''' <summary>
    ''' Resets the editor's text color to black whenever it gets focus.
    ''' </summary>
    Private Sub LangEdit_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles LangEdit.Enter
        LangEdit.ForeColor = Drawing.Color.Black
    End Sub

    ''' <summary>
    ''' F12 or F3 opens translation memory for the current language column. Ctrl+Up or Ctrl+Down
    ''' moves between rows, and the Alt variants first mark the edit as tsEdited. Alt+Enter only
    ''' sets that status.
    ''' </summary>
    Private Sub LangEdit_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles LangEdit.KeyDown
        Try
            Dim tgv As TreeGridView = CType(LangEdit.EditingControlDataGridView, TreeGridView)
            ' mEditCell is the cell being edited. All keys are ignored unless it is a language
            ' text cell.
            Dim tc As clsDgvLanguageTextCell = TryCast(mEditCell, clsDgvLanguageTextCell)
            If tc IsNot Nothing Then

                If e.KeyCode = Keys.F12 OrElse e.KeyCode = Keys.F3 Then

                    'F12 or F3: Show translation memory
                    Dim ColIdx As Integer = tgv.CurrentCell.ColumnIndex
                    ' Columns with an index below 4 and the comment column are excluded, so the
                    ' key does nothing there.
                    If ColIdx < 4 OrElse ColIdx = gCommentCol Then Exit Try

                    'Get node information
                    Dim DgR As DialogResult = DialogResult.Cancel
                    Dim InputStr As String = LangEdit.Text
                    Dim Nd As clsLanguageGridRow = CType(tgv.GetNodeForVirtualIndex(LangEdit.EditingControlRowIndex), clsLanguageGridRow)
                    Dim Col As clsDgvLanguageTextColumn = TryCast(tgv.Columns(ColIdx), clsDgvLanguageTextColumn)
                    If Nd IsNot Nothing AndAlso Col IsNot Nothing Then

                        Dim P As clsProject = Nd.MLProject
                        Dim Lang As MyCultureInfo = P.Languages.GetByIetfTag(Col.LanguageIetfTag)
                        Dim InputString0 As String = Nd.OriginalText
                        ' The original text is shown escaped only for source-code or Razor nodes,
                        ' or for unmanaged projects, and then only when the project shows escape
                        ' sequences.
                        If IsSourceCodeInclRazor(Nd.NodeType) OrElse Not P.ManagedCode Then
                            If P.ReallyShowEscapeSequences Then
                                InputString0 = Escape(InputString0, P.ProgrammingLanguage, Nd.IsVerbatim)
                            End If
                        End If

                        'Show translation memory
                        Dim NewStatus As ITranslation.enumTranslationStatus = tc.NewEditStatus
                        Using Dlg As New frmTranslationMemory()
                            ' The dialog gets the project, its original language, the column's
                            ' language, the original text, the current editor text and the status.
                            DgR = Dlg.ShowTranslationMemory(P, P.OriginalLanguage, Lang, InputString0, InputStr, NewStatus)
                        End Using

                        ' Only on OK are InputStr and NewStatus copied into the editor and the
                        ' cell. Because Text is assigned first, the dialog's status replaces the
                        ' tsEdited status set by TextChanged.
                        If DgR = DialogResult.OK Then
                            LangEdit.Text = InputStr
                            tc.NewEditStatus = NewStatus
                        End If

                    End If

                ElseIf e.Control AndAlso e.KeyCode = Keys.Up Then
                    tgv.SimulateUpKey()

                ElseIf e.Control AndAlso e.KeyCode = Keys.Down Then
                    tgv.SimulateDownKey()

                ElseIf e.Alt AndAlso e.KeyCode = Keys.Up Then
                    ' The edit is marked tsEdited before the simulated move, so the status is in
                    ' place when the row changes.
                    tc.NewEditStatus = ITranslation.enumTranslationStatus.tsEdited
                    tgv.SimulateUpKey()

                ElseIf e.Alt AndAlso e.KeyCode = Keys.Down Then
                    tc.NewEditStatus = ITranslation.enumTranslationStatus.tsEdited
                    tgv.SimulateDownKey()

                ElseIf e.Alt AndAlso e.KeyCode = Keys.Enter Then
                    tc.NewEditStatus = ITranslation.enumTranslationStatus.tsEdited

                End If

            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Alt+Enter is also caught at the preview stage and sets the same status that KeyDown sets.
    ''' </summary>
    Private Sub LangEdit_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles LangEdit.PreviewKeyDown
        Try
            If e.Alt AndAlso e.KeyCode = Keys.Enter Then
                Dim tgv As TreeGridView = CType(LangEdit.EditingControlDataGridView, TreeGridView)
                Dim tc As clsDgvLanguageTextCell = TryCast(mEditCell, clsDgvLanguageTextCell)
                If tc IsNot Nothing Then
                    tc.NewEditStatus = ITranslation.enumTranslationStatus.tsEdited
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Any text change marks the cell being edited as tsEdited. This includes text assigned in
    ''' code, such as a result from translation memory.
    ''' </summary>
    Private Sub LangEdit_TextChanged(sender As Object, e As EventArgs) Handles LangEdit.TextChanged
        Try
            Dim tgv As TreeGridView = CType(LangEdit.EditingControlDataGridView, TreeGridView)
            Dim tc As clsDgvLanguageTextCell = TryCast(mEditCell, clsDgvLanguageTextCell)
            If tc IsNot Nothing Then
                tc.NewEditStatus = ITranslation.enumTranslationStatus.tsEdited
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Hiding Texts"

    ''' <summary>
    ''' Pending hidden nodes are cleared in all three grids before the ShowHiddenProperties setting
    ''' is applied, so every grid follows the same setting.
    ''' </summary>
    Private Sub SetHiddenStateOfNodes()
        Dim ShowHidden As Boolean = AddInSettings.ShowHiddenProperties
        ClearHiddenPendingNodes(tgvControls)
        ClearHiddenPendingNodes(tgvSource)
        ClearHiddenPendingNodes(tgvResources)
        tgvControls.ShowHiddenNodes = ShowHidden
        tgvSource.ShowHiddenNodes = ShowHidden
        tgvResources.ShowHiddenNodes = ShowHidden
    End Sub

#End Region

#Region "Copy to -> Current Language"

    Private Sub cmiCopyToCurrentText_Click(sender As Object, e As EventArgs) Handles cmiCopyToCurrentText.Click
        Try
            Dim CancelAll As Boolean = False
            ' The single-node path runs when the clicked node is not selected or at most one row
            ' is selected. Otherwise every selected row is processed, whether or not it is the
            ' clicked one.
            If MouseClickNode IsNot Nothing AndAlso (Not MouseClickNode.Selected OrElse MouseClickGrid.SelectedRows.Count <= 1) Then
                ' Single node
                Dim P As clsProject = MouseClickNode.MLProject
                ' The stored translation for the clicked language is written as the node's text in
                ' the project's original language, keeping its status. Nothing happens if no
                ' translation exists.
                Dim Tran As ITranslation = P.TranslationStore.TranslationForIDAndLang(MouseClickNode.StringId, MouseClickIetfTag)
                If Tran IsNot Nothing Then UpdateLanguageString(MouseClickNode, Tran.Text, Tran.Status, P.OriginalLanguage, False, enumMultipleUsageBehaviour.ShowDialogForAnyStatus, False, CancelAll)
            Else
                ' Multiple nodes
                MultiUseInfo.ApplyToAll = False
                For Each Row As DataGridViewRow In MouseClickGrid.SelectedRows
                    Dim Nd As clsLanguageGridRow = CType(MouseClickGrid.GetNodeForVirtualIndex(Row.Index), clsLanguageGridRow)
                    If IsEnabled(Nd.NodeType) Then
                        Dim P As clsProject = Nd.MLProject
                        Dim Tran As ITranslation = P.TranslationStore.TranslationForIDAndLang(Nd.StringId, MouseClickIetfTag)
                        If Tran IsNot Nothing Then
                            UpdateLanguageString(Nd, Tran.Text, Tran.Status, P.OriginalLanguage, False, enumMultipleUsageBehaviour.ShowDialogForAnyStatus, False, CancelAll)
                            If CancelAll Then Exit For
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

#End Region

#Region "Copy from -> Current Language"

    ''' <summary>
    ''' Copies each node's original text into the clicked language with status tsOriginalText, using
    ''' the same single-or-selection rule as the copy-to command.
    ''' </summary>
    Private Sub cmiFromCurrentText_Click(sender As Object, e As EventArgs) Handles cmiCopyFromCurrentText.Click
        Try
            Dim CancelAll As Boolean = False
            Dim UniqueProjects As New [Set](Of clsProject)
            If MouseClickNode IsNot Nothing AndAlso (Not MouseClickNode.Selected OrElse MouseClickGrid.SelectedRows.Count <= 1) Then
                UpdateLanguageString(MouseClickNode, MouseClickNode.OriginalText, ITranslation.enumTranslationStatus.tsOriginalText, MouseClickLang, False, enumMultipleUsageBehaviour.ShowDialogForAnyStatus, False, CancelAll)
                UniqueProjects.Add(MouseClickNode.MLProject)
            Else
                MultiUseInfo.ApplyToAll = False
                For Each Row As DataGridViewRow In MouseClickGrid.SelectedRows
                    Dim Nd As clsLanguageGridRow = CType(MouseClickGrid.GetNodeForVirtualIndex(Row.Index), clsLanguageGridRow)
                    If IsEnabled(Nd.NodeType) Then
                        UpdateLanguageString(Nd, Nd.OriginalText, ITranslation.enumTranslationStatus.tsOriginalText, MouseClickLang, True, enumMultipleUsageBehaviour.ShowDialogForAnyStatus, False, CancelAll)
                        UniqueProjects.Add(Nd.MLProject)
                        If CancelAll Then Exit For
                    End If
                Next
            End If
            ' Resources are stored once per affected project, after all updates, rather than once
            ' per node.
            For Each P In UniqueProjects
                StoreDirtyResources(P, True)
            Next
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

#End Region

#Region "Remove Translation for Current Language"

    ''' <summary>
    ''' Removes the clicked language's string from the clicked node or from every enabled selected
    ''' node. Selection handling and cancelling work as in the copy commands.
    ''' </summary>
    Private Sub cmiRemoveTranslation_Click(sender As Object, e As EventArgs) Handles cmiRemoveTranslation.Click
        Try
            Dim CancelAll As Boolean = False
            Dim UniqueProjects As New [Set](Of clsProject)
            If MouseClickNode IsNot Nothing AndAlso (Not MouseClickNode.Selected OrElse MouseClickGrid.SelectedRows.Count <= 1) Then
                RemoveLanguageString(MouseClickNode, MouseClickLang, False, CancelAll)
                UniqueProjects.Add(MouseClickNode.MLProject)
            Else
                MultiUseInfo.ApplyToAll = False
                For Each Row As DataGridViewRow In MouseClickGrid.SelectedRows
                    Dim Nd As clsLanguageGridRow = CType(MouseClickGrid.GetNodeForVirtualIndex(Row.Index), clsLanguageGridRow)
                    If IsEnabled(Nd.NodeType) Then
                        RemoveLanguageString(Nd, MouseClickLang, True, CancelAll)
                        UniqueProjects.Add(Nd.MLProject)
                        If CancelAll Then Exit For
                    End If
                Next
            End If
            ' Each affected project stores its resources and then runs its inconsistent-case check
            ' once.
            For Each P In UniqueProjects
                StoreDirtyResources(P, True)
                P.CheckForInconsistentCase()
            Next
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

#End Region

End Class
