' Checks whether translatable source-code grid rows still point at their text and finds them again
' after the code has been edited, and runs bulk actions over source and resource rows.
' LineNumberCorrect3 opens a text view on the row's file and passes it to LineNumberCorrect2.
' LineNumberCorrect2 first asks LineNumberCorrect1 to reparse only the row's own statement. If
' that fails, it rescans the component and lets MatchUpNodeSourceCode choose the nearest row with
' the same text, which replaces the caller's row by reference. FilterInSourceCode runs a regular
' expression over every component's rows to hide, show, select or deselect them, asking the user
' to confirm each one if requested. The remaining methods wrap resource export and import,
' runtime-support dialogs, Windows Store resource export and marking forms localizable.
Imports Microsoft.VisualStudio.Shell.Interop
Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Forms.VisualStyles
Imports TreeGridViewVirtual
Imports Wintellect.PowerCollections

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Looks at the rows in ComponentNodes that are not yet in AlreadyMatched and keeps those whose
    ''' OriginalText equals Node's. Among these it returns the one whose position best fits Node's
    ''' SourceNodeInfo and records it in AlreadyMatched. It returns Nothing when no unclaimed row
    ''' has the same text. Sharing one AlreadyMatched list across calls keeps two old rows from
    ''' being mapped onto the same new row.
    ''' </summary>
    Private Function MatchUpNodeSourceCode(ByVal Node As clsLanguageGridRow,
                                           ByVal ComponentNodes As TreeGridViewVirtual.TreeGridNodeCollection,
                                           ByVal AlreadyMatched As List(Of clsLanguageGridRow)) As clsLanguageGridRow

        ' The CType throws unless Node.AssociatedObject is a SourceNodeInfo, and every candidate
        ' row with equal text is cast the same way below.
        Dim SNI As SourceNodeInfo = CType(Node.AssociatedObject, SourceNodeInfo)
        Dim RebuiltLine As String = Node.OriginalText
        Dim NewNode As clsLanguageGridRow = Nothing
        For Each PropNode As clsLanguageGridRow In ComponentNodes
            ' Rows claimed by an earlier call with the same list are skipped, so repeated texts
            ' are matched one-to-one.
            If AlreadyMatched.Contains(PropNode) Then ' In case of duplicate property names
            Else
                If PropNode.OriginalText = RebuiltLine Then
                    ' The first row with equal text is taken outright; later rows with equal text
                    ' replace it only by winning the tie-break below.
                    If NewNode Is Nothing Then
                        NewNode = PropNode
                    Else
                        Dim SNINew As SourceNodeInfo = CType(PropNode.AssociatedObject, SourceNodeInfo)
                        Dim SNIOld As SourceNodeInfo = CType(NewNode.AssociatedObject, SourceNodeInfo)
                        ' Once the current pick is in Node's function, a candidate from any other
                        ' function can never replace it.
                        If SNIOld.FunctionName = SNI.FunctionName Then
                            If SNINew.FunctionName = SNI.FunctionName Then
                                ' Both rows are on Node's relative line, so the index decides. A
                                ' pick whose index already equals Node's is kept; otherwise an
                                ' exact or strictly closer index wins. Example: Node index 2, pick
                                ' 0, candidate 3 gives |3-2|=1 < |0-2|=2, so the candidate wins.
                                ' On equal distance the earlier pick stays.
                                If SNIOld.RelativeLineNumber = SNI.RelativeLineNumber Then
                                    If SNINew.RelativeLineNumber = SNI.RelativeLineNumber Then
                                        If SNIOld.IndexOnLine <> SNI.IndexOnLine Then
                                            If SNINew.IndexOnLine = SNI.IndexOnLine Then
                                                NewNode = PropNode
                                            ElseIf Math.Abs(SNINew.IndexOnLine - SNI.IndexOnLine) < Math.Abs(SNIOld.IndexOnLine - SNI.IndexOnLine) Then
                                                NewNode = PropNode
                                            End If
                                        End If
                                    End If
                                ElseIf SNINew.RelativeLineNumber = SNI.RelativeLineNumber Then
                                    NewNode = PropNode
                                ElseIf Math.Abs(SNINew.RelativeLineNumber - SNI.RelativeLineNumber) < Math.Abs(SNIOld.RelativeLineNumber - SNI.RelativeLineNumber) Then
                                    NewNode = PropNode
                                End If
                            End If
                        ElseIf SNINew.FunctionName = SNI.FunctionName Then
                            NewNode = PropNode
                        ElseIf Math.Abs(SNINew.LineNumber - SNI.LineNumber) < Math.Abs(SNIOld.LineNumber - SNI.LineNumber) Then
                            NewNode = PropNode
                        End If
                    End If
                End If
            End If
        Next PropNode
        ' The winner is claimed so that later calls with the same list cannot return it again.
        If NewNode IsNot Nothing Then
            AlreadyMatched.Add(NewNode)
        End If
        Return NewNode
    End Function

    ''' <summary>
    ''' Checks whether the row's stored position still holds its text. It reparses only the
    ''' statement span recorded in ParserInfo and compares the IndexOnLine-th parsed item's Text
    ''' with the expected text. It returns False without throwing when there is no text document,
    ''' when the line is past the end, or when the text differs. It throws for non-source node types
    ''' and for components not found in the project.
    ''' </summary>
    Private Function LineNumberCorrect1(ByVal ViewWrapper As TextViewWrapper,
                                        ByVal Node As clsLanguageGridRow) As Boolean

        ' Only source-code node types may be checked here; any other type is treated as a caller
        ' error.
        If Not IsSourceCode(Node.NodeType) Then
            Throw New ApplicationException(String.Format("LineNumberCorrect1 called with NodeType {0} = {1}",
                                                         Node.NodeType, Node.NodeType.ToString))
        End If

        Dim Result As Boolean = False
        If ViewWrapper.TextDoc IsNot Nothing Then
            Dim SourceNode As clsSourceNode = TryCast(Node, clsSourceNode)
            Dim LineNumber As Integer = SourceNode.LineNumber
            Dim IndexOnLine As Integer = SourceNode.IndexOnLine
            Dim FullSourceLine As String = Node.OriginalText
            Dim LineCount As Integer = ViewWrapper.LineCount()
            Dim MLProject As clsProject = Node.MLProject
            ' For localizer and validation-attribute rows, the parsed item is compared with
            ' FullName instead of OriginalText.
            If IsLocalizer(Node.NodeType) OrElse IsValidationAttribute(Node.NodeType) Then
                FullSourceLine = Node.FullName
            End If

            ' A stored line number beyond the document's line count leaves Result False, which
            ' makes LineNumberCorrect2 rescan.
            If LineNumber <= LineCount Then
                Dim ProjItem As clsFile = MLProject.FormsAndControls.Files.FindByInternalName(Node.ComponentName)
                If ProjItem Is Nothing Then
                    Throw New ApplicationException(String.Format("Failed to get ProjectItem for Component {0} in LineNumberCorrect1",
                                                                 Node.ComponentName))
                End If
                Dim AttributesMap As OrderedMultiDictionary(Of Integer, EnvDTE.CodeAttribute) = Nothing
                ' The attributes map is built only for attribute rows; all other rows are parsed
                ' with Nothing.
                If IsAttribute(Node.NodeType) Then
                    AttributesMap = GetAttributesMap(ProjItem.Pit)
                End If
                Dim ParseFileData As clsFileCodeInfo = Nothing
                ' Managed-code projects get code info built fresh from the file code model, which
                ' is disposed at the end. Other projects reuse the project's cached entry, keyed
                ' by the lower-cased first file name, and fall back to an empty clsFileCodeInfo.
                If MLProject.ManagedCode Then
                    ParseFileData = New clsFileCodeInfo
                    ParseFileData.InitFromFileCodeModel(MLProject, ProjItem.Pit)
                Else
                    Dim FileName As String = ProjItem.Pit.FileNames(0).ToLower
                    If MLProject.FuntionsInSourceFile.ContainsKey(FileName) Then
                        ParseFileData = MLProject.FuntionsInSourceFile(FileName)
                    End If
                    If ParseFileData Is Nothing Then
                        ParseFileData = New clsFileCodeInfo
                    End If
                End If
                Dim P As New clsSourceParser(ProjItem.ProgLang, MLProject.MlHideCommentString)
                ' The buffer covers only the statement from StartOfStatement to EndOfStatement, so
                ' the parsed items are those of this statement and IndexOnLine indexes into them.
                Dim CodeBuf As New MyCodeBuffer(ViewWrapper, SourceNode.ParserInfo.StartOfStatement,
                                                SourceNode.ParserInfo.EndOfStatement)

                Dim Size As Integer = P.Parse(CodeBuf, MLProject, ProjItem, False, AttributesMap, ParseFileData)
                ' Size is the number of parsed items, so IndexOnLine must lie in 0..Size-1.
                ' Example: Size 2 with IndexOnLine 2 yields False.
                If Size > IndexOnLine Then
                    If P.Item(IndexOnLine).Text = FullSourceLine Then
                        Result = True
                    End If
                End If
                ' Only the instance created above for managed code is disposed; the cached
                ' instance stays with the project.
                If MLProject.ManagedCode Then
                    ParseFileData.Dispose()
                    ParseFileData = Nothing
                End If
            End If
        End If

        If Not Result Then
            Log("LineNumberCorrect1() returns false")
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Fast path: LineNumberCorrect1. If that fails, the whole component is rescanned and Node,
    ''' passed ByRef, is replaced with the matching new row, which can optionally be selected.
    ''' Returns False when there is no document, when the rescan yields no component node, or when
    ''' no new row has the same text.
    ''' </summary>
    Private Function LineNumberCorrect2(ByVal ViewWrapper As TextViewWrapper,
                                        ByRef Node As clsLanguageGridRow,
                                        ByVal Reselect As Boolean) As Boolean

        Dim Result As Boolean = False
        If ViewWrapper.TextDoc IsNot Nothing Then
            Result = LineNumberCorrect1(ViewWrapper, Node)
            If Not Result Then
                Dim ComponentName As String = Node.ComponentName
                Dim StringId As Integer = Node.StringId
                Dim FullSourceLine As String = Node.OriginalText
                Dim ProjItem As clsFile = Node.MLProject.FormsAndControls.Files.FindByInternalName(ComponentName)
                If ProjItem Is Nothing Then
                    Throw New ApplicationException(String.Format("Failed to get ProjectItem for Component {0} in LineNumberCorrect2",
                                                                 ComponentName))
                End If

                Log("Rescanning {0} in LineNumberCorrect2", ProjItem.InternalName)
                ' The rescan rebuilds the component's rows, so the new rows under ComponentNode
                ' are searched rather than the old grid rows.
                Dim ComponentNode As clsLanguageGridRow = RescanSourceSingleComponent(ProjItem)
                If ComponentNode Is Nothing Then
                    Return False
                End If
                ' A fresh list is used because this is a single lookup and nothing has been
                ' claimed yet.
                Dim AlreadyMatched As New List(Of clsLanguageGridRow)
                Dim NewNode As clsLanguageGridRow = MatchUpNodeSourceCode(Node, ComponentNode.Nodes, AlreadyMatched)
                If NewNode IsNot Nothing Then
                    Result = True
                    ' Callers that pass their variable ByRef continue with the rescanned row
                    ' instead of the stale one.
                    Node = NewNode
                    If Reselect Then
                        Node.Selected = True
                    End If
                End If
            End If
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Entry point for callers that have no open view. It opens a TextViewWrapper on the
    ''' component's project item, which the Using block disposes on every return path, then
    ''' delegates to LineNumberCorrect2. Reselect defaults to True.
    ''' </summary>
    Private Function LineNumberCorrect3(ByRef Node As clsLanguageGridRow,
                                        Optional ByVal Reselect As Boolean = True) As Boolean
        Dim ComponentName As String = Node.ComponentName
        Dim ProjItem As clsFile = Node.MLProject.FormsAndControls.Files.FindByInternalName(ComponentName)
        If ProjItem Is Nothing Then
            Throw New ApplicationException(String.Format("Failed to get ProjectItem for Component {0} in LineNumberCorrect3",
                                                         ComponentName))
        End If
        Using ViewWrapper As New TextViewWrapper(ProjItem.Pit, False)
            If ViewWrapper.TextDoc Is Nothing Then
                Return False ' Should be rare
            End If

            Return LineNumberCorrect2(ViewWrapper, Node, Reselect)
        End Using
    End Function

    ''' <summary>
    ''' Sets the hidden flag on every row of Nodes that is translatable but disabled and whose
    ''' hidden state differs, then saves it as a stored property. Rows are grouped by project so
    ''' each project's stores are switched into bulk-update mode once while its rows are processed.
    ''' </summary>
    Private Sub ShowOrHideResourceNodes(ByVal NewHiddenState As Boolean, ByVal Nodes As List(Of clsLanguageGridRow))
        ' The set removes duplicate projects, so each project's bulk-update bracket is opened only
        ' once.
        Dim Projects As New [Set](Of clsProject)
        For Each Node As clsLanguageGridRow In Nodes
            Projects.Add(Node.MLProject)
        Next Node
        For Each Project As clsProject In Projects
            ' Finally resets both BulkUpdate flags even if finding, adding or saving a property
            ' throws.
            Try
                Project.TranslationStore.BulkUpdate = True
                Project.ProjectInfo.BulkUpdate = True
                For Each Node As clsLanguageGridRow In From X In Nodes Where X.MLProject Is Project
                    If IsTranslatableDisabled(Node.NodeType) AndAlso Node.IsHidden <> NewHiddenState Then
                        Node.IsHidden = NewHiddenState
                        Dim CPP As IControlProperty = Node.MLProject.ProjectInfo.FindProperty(Node.ComponentName,
                                                                                              Node.FullName)
                        ' A row with no stored property gets a new one, created with -1 and the
                        ' new hidden state; an existing property only has its hidden flag changed.
                        If CPP Is Nothing Then
                            CPP = Node.MLProject.ProjectInfo.AddProperty(Node.ComponentName, Node.FullName, -1,
                                                                         False, Node.FullName, NewHiddenState)
                        Else
                            Node.MLProject.ProjectInfo.SetHidden(CPP, NewHiddenState)
                        End If
                        Node.MLProject.ProjectInfo.SaveProperty(CPP)
                        Node.InvalidateRow()
                    End If
                Next Node
            Finally
                Project.TranslationStore.BulkUpdate = False
                Project.ProjectInfo.BulkUpdate = False
            End Try
        Next
        ' After hiding while hidden properties are not shown, the toolbar button shows the sunset
        ' image; the reference comparison skips the assignment when it is already set.
        If NewHiddenState AndAlso Not AddInSettings.ShowHiddenProperties Then
            If tsbHideHidden.Image IsNot ProjectResources.sunset Then
                tsbHideHidden.Image = ProjectResources.sunset
            End If
        End If
    End Sub

    ''' <summary>
    ''' Compiles the pattern, and for an invalid pattern shows a message and returns without
    ''' changing anything. For each component it first brings its rows' line numbers up to date,
    ''' then tests every eligible row against either its string or its whole code line. Each match
    ''' is optionally confirmed and then has the action applied. The view is saved when changed,
    ''' scan results are saved, and the project list is refreshed at the end even after an
    ''' exception.
    ''' </summary>
    Private Sub FilterInSourceCode(ByVal RegExString As String,
                                   ByVal FilterAction As enumFilterAction,
                                   ByVal CaseSensitive As Boolean,
                                   ByVal Prompted As Boolean,
                                   ByVal ComparedToWhat As enumSearchOption)

        Log(String.Format("Filter with RegEx {0}, Action={1}, CaseSensitive={2}, Prompted={3}, CompareTo={4}",
            RegExString, FilterAction.ToString, CaseSensitive, Prompted, ComparedToWhat.ToString))

        Dim RegxOption As RegexOptions = RegexOptions.None
        ' IgnoreCase is used only when the search is not case sensitive; otherwise no options are
        ' set.
        If Not CaseSensitive Then
            RegxOption = RegexOptions.IgnoreCase
        End If
        Dim Regx As Regex
        Try
            Regx = New Regex(RegExString, RegxOption)
        Catch ex As ArgumentException
            clsMessage.ShowMessage(ml_string(989, "Error parsing Regular Expression") & vbCrLf & ex.Message,
                                          MessageBoxButtons.OK,
                                          MessageBoxIcon.Exclamation,
                                          MessageBoxDefaultButton.Button1)
            Regx = Nothing
        End Try
        If Regx Is Nothing Then
            Exit Sub
        End If

        ShowProgressBar()
        InitProgressBar(tgvSource.Nodes.Count, String.Format(ml_string(783, "Filtering with {0}"), RegExString))
        Try
            Dim ComponentNodes As New List(Of clsLanguageGridRow)
            ' Collects the component rows from the whole tree; each component is handled
            ' separately below.
            GetComponentNodes(tgvSource.Nodes, ComponentNodes)
            For Each Component As clsLanguageGridRow In ComponentNodes
                Dim FileName As String = Component.ComponentName
                Dim MLProject As clsProject = Component.MLProject
                Dim ProjItem As clsFile = MLProject.FormsAndControls.Files.FindByInternalName(FileName)
                ' A component whose file is not found is not edited, but it still reaches
                ' SaveSourceScanResults and a progress step.
                If ProjItem IsNot Nothing Then
                    Dim Pit As EnvDTE.ProjectItem = ProjItem.Pit
                    Dim ParseFileData As clsFileCodeInfo = Nothing
                    Log(String.Format("Processing {0}", FileName))
                    ' Same code-info source as in LineNumberCorrect1: built fresh and disposed in
                    ' the Finally for managed code, or taken from the project cache otherwise.
                    If MLProject.ManagedCode Then
                        ParseFileData = New clsFileCodeInfo
                        ParseFileData.InitFromFileCodeModel(MLProject, ProjItem.Pit)
                    Else
                        Dim SourceFileName As String = Pit.FileNames(0).ToLower
                        If MLProject.FuntionsInSourceFile.ContainsKey(SourceFileName) Then
                            ParseFileData = MLProject.FuntionsInSourceFile(SourceFileName)
                        End If
                        If ParseFileData Is Nothing Then
                            ParseFileData = New clsFileCodeInfo
                        End If
                    End If

                    ' The project item is checked out before the view is opened, ahead of any
                    ' edits the actions below make through it.
                    CheckOutProjectItem(Pit)

                    Try
                    Using ViewWrapper As New TextViewWrapper(ProjItem.Pit, False)
                        Dim Properties As New List(Of clsLanguageGridRow)
                        ' Starts at zero for each component and is handed to every
                        ' SelectOrDeselectSourceNodeCore call made for that component.
                        Dim CumulativeLineOffset As Integer = 0

                        For Each Prop As clsLanguageGridRow In Component.Nodes
                            Properties.Add(Prop)
                        Next Prop
                        ' All of the component's rows have their positions corrected in one pass
                        ' before any row is matched or edited.
                        LineNumberCorrectMultiple(Properties, MLProject, FileName, ViewWrapper, ProjItem, True, Nothing)

                        For Each Node As clsLanguageGridRow In Component.Nodes
                            Dim NodeType As enumNodeType = Node.NodeType
                            Dim WorkToDo As Boolean = False
                            ' Which rows qualify: Hide and Select take rows that are not enabled
                            ' and not hidden, Show takes hidden rows, and Deselect takes enabled
                            ' rows. Hidden-block rows and rows that are not translatable never
                            ' qualify.
                            If IsTranslatable(NodeType) AndAlso Not Node.IsHiddenBlock Then
                                Select Case FilterAction
                                    Case enumFilterAction.faHide
                                        If IsNotEnabled(NodeType) AndAlso Not Node.IsHidden Then
                                            WorkToDo = True
                                        End If
                                    Case enumFilterAction.faShow
                                        If Node.IsHidden Then
                                            WorkToDo = True
                                        End If
                                    Case enumFilterAction.faSelect
                                        If IsNotEnabled(NodeType) AndAlso Not Node.IsHidden Then
                                            WorkToDo = True
                                        End If
                                    Case enumFilterAction.faDeselect
                                        If IsEnabled(NodeType) Then
                                            WorkToDo = True
                                        End If
                                End Select
                            End If
                            If WorkToDo Then
                                Dim Source As clsSourceNode = CType(Node, clsSourceNode)
                                Dim SearchString As String = Nothing
                                Select Case ComparedToWhat
                                    Case enumSearchOption.soStringOnly
                                        SearchString = Node.OriginalText
                                    Case enumSearchOption.soFullCodeLine
                                        ' GetLines(n, n+1) returns only line n, so in this mode
                                        ' the pattern is tested against the whole code line rather
                                        ' than just the string.
                                        SearchString = ViewWrapper.StartEditPoint.GetLines(Source.LineNumber,
                                                                                           Source.LineNumber + 1)
                                End Select
                                If Regx.Match(SearchString).Success Then
                                    Dim MBS As DialogResult = System.Windows.Forms.DialogResult.Yes
                                    ' Before the modal dialog, the row is revealed, selected and
                                    ' scrolled into view and its source line is shown. DoEvents
                                    ' lets the grid and editor repaint first.
                                    If Prompted Then
                                        Node.ExpandParent()
                                        tgvSource.ClearSelection()
                                        Node.Selected = True
                                        EnsureRowVisible(Me.tgvSource, Node.VirtualIndex)
                                        ShowSourceLine(Node)
                                        System.Windows.Forms.Application.DoEvents()
                                        Using frm As New frmConfirmAction
                                            MBS = frm.ConfirmAction(FilterAction,
                                                                    SearchString,
                                                                    Node.ComponentName,
                                                                    Source.LineNumber)
                                        End Using
                                        ' Cancel leaves only this component's row loop; the view
                                        ' is still saved and the remaining components are still
                                        ' processed.
                                        If MBS = DialogResult.Cancel Then
                                            Exit For
                                        ElseIf MBS = DialogResult.Ignore Then
                                            MBS = DialogResult.Yes
                                            Prompted = False
                                        End If
                                    End If
                                    If MBS = DialogResult.Yes Then
                                        Select Case FilterAction
                                            Case enumFilterAction.faHide
                                                ShowOrHideSourceNodeCore(True, Node, ViewWrapper, ProjItem,
                                                                         AddInSettings.HideInSourceCode)
                                            Case enumFilterAction.faShow
                                                ShowOrHideSourceNodeCore(False, Node, ViewWrapper, ProjItem,
                                                                         AddInSettings.HideInSourceCode)
                                            Case enumFilterAction.faSelect
                                                ' When selecting or deselecting fails, GoTo leaves
                                                ' the Using and the Try, so the view is disposed and
                                                ' the Finally runs. This component's
                                                ' SaveConditional, SaveSourceScanResults and
                                                ' progress step are skipped.
                                                If Not SelectOrDeselectSourceNodeCore(True, Source, ViewWrapper,
                                                                                      ProjItem, ParseFileData,
                                                                                      CumulativeLineOffset) Then
                                                    GoTo NextComponent
                                                End If
                                            Case enumFilterAction.faDeselect
                                                If Not SelectOrDeselectSourceNodeCore(False, Source, ViewWrapper,
                                                                                      ProjItem, ParseFileData,
                                                                                      CumulativeLineOffset) Then
                                                    GoTo NextComponent
                                                End If
                                        End Select
                                    End If ' User selected yes
                                End If ' Filter matches
                            End If
                        Next Node
                        ' Saves the view once after all of the component's rows have been handled.
                        ViewWrapper.SaveConditional()
                    End Using
                    Finally
                        ' Only the managed-code instance is disposed here; the cached instance
                        ' belongs to the project.
                        If MLProject.ManagedCode Then
                            ParseFileData.Dispose()
                            ParseFileData = Nothing
                        End If
                    End Try
                End If
                MLProject.SaveSourceScanResults()
                IncrementProgressBar()
NextComponent:
            Next Component
        Finally
            ' Refreshes the project list whether the loop finishes, exits early or throws.
            ShowProjectsList()
        End Try
    End Sub

    ''' <summary>
    ''' Shows the export dialog. On OK it disables the UI, closes editor windows, marks all forms
    ''' localizable, optionally repairs resource names and writes the ResX files. On success the
    ''' project is marked clean and the UI is re-enabled. The Finally always clears
    ''' mSelectedLanguages, including when the dialog is cancelled or an export throws.
    ''' </summary>
    Private Sub ContextMenuExportResources(ByVal MLProject As clsProject)
        Dim MBS As DialogResult
        Dim ScanResourceNames As Boolean = False
        Dim CleanUpResourceStrings As Boolean = False
        Try
            Using ResX As New frmExportToResX
                MBS = ResX.ExportResx(MLProject, mSelectedLanguages, ScanResourceNames, CleanUpResourceStrings)
            End Using
            If MBS = System.Windows.Forms.DialogResult.OK Then
                Log("Exporting resources (native mode) ScanResourceNames = {0}, CleanUpResourceStrings = {1}",
                    ScanResourceNames, CleanUpResourceStrings)
                ClearCompareToResXMode()
                EnableUserInterface(False, True)

                ShowProgressBar()
                CloseNonVisibleWindows()
                CloseResourceEditorWindows()

                SetLocalizableAll(MLProject, True)
                If ScanResourceNames Then
                    FixInfragisticsResourecNames(MLProject)
                End If

                ' Progress total is (languages + 1) plus languages times the number of forms and
                ' controls with designer selected. Example: 2 languages and 5 such forms give 3 +
                ' 10 = 13 steps.
                Dim ProgressCount As Integer =
                        0 + (mSelectedLanguages.Count + 1) + (mSelectedLanguages.Count * MLProject.FormsAndControls.WithDesignerSelectedCount)
                InitProgressBar(ProgressCount, ml_string(277, "Exporting Properties"))

                ' Only the project's ResX items are passed to the export calls.
                Dim ProjItems As New clsProjectItemArray(MLProject.Project, clsProjectItemArray.enumFilter.OnlyResX)

                ' The combined multi-language ResX is written only when GenerateMultilangResx is
                ' set; the per-component and additional global resources are always written.
                If MLProject.GenerateMultilangResx Then
                    oOutputPane.OutputString("About to save to MultiLang[.xx].ResX" & vbCrLf)
                    MLProject.ResXUtil.ExportToResx_AllStr_SelLang(ProjItems, mSelectedLanguages, enumProgress.WithProgress)
                End If
                oOutputPane.OutputString("About to save to <Component>[.xx].ResX files" & vbCrLf)
                MLProject.ResXUtil.ExportLocalResxForWindowsForms(ProjItems, mSelectedLanguages, CleanUpResourceStrings)
                oOutputPane.OutputString("About to save to additional global resource files")
                MLProject.ResXUtil.ExportAdditionalGlobalResources(ProjItems, mSelectedLanguages,
                                                                   enumProgress.WithoutProgress)
                ShowProjectsList()

                ' The project is marked clean only after all three export steps have returned.
                MLProject.Dirty = False
                EnableUserInterface(True, True)
            End If
        Finally
            mSelectedLanguages = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Disables the UI, remembers the selected tab and shows the import dialog. On OK, any selected
    ''' language the project lacks is added to the translation store before the local ResX files are
    ''' imported and the changed resources are stored. The UI, project list and tab are restored
    ''' afterwards whatever the dialog result.
    ''' </summary>
    Private Sub ContextMenuImportResources(ByVal MLProject As clsProject)
        EnableUserInterface(False, True)
        ShowProgressBar()
        Dim SelectedTab As Integer = Tabber.SelectedIndex

        Using ResX As New frmImportFromResX
            If ResX.ImportResx(MLProject, mSelectedLanguages) = System.Windows.Forms.DialogResult.OK Then
                Dim Added As Boolean = False
                Dim Langs As MyCultureInfoCollection = MLProject.Languages
                For Each Culture As MyCultureInfo In mSelectedLanguages
                    ' Languages are matched by IETF tag, so a culture already in the project is
                    ' not added again.
                    If Not Langs.ExistsByIetfTag(Culture.CultureInfo.Name) Then
                        Langs.AddToPdb(Culture, MLProject.TranslationStore)
                        Added = True
                    End If
                Next Culture
                Langs = Nothing
                ' Reinitialisation runs once, and only when at least one language was actually
                ' added, before the import uses the new languages.
                If Added Then
                    ReinitAfterAddingLanguage(MLProject, True)
                End If
                ClearCompareToResXMode()
                ImportLocalResxForWindowsForms(MLProject, mSelectedLanguages)
                StoreDirtyResources(MLProject, True)
            End If
        End Using

        ShowProjectsList()
        EnableUserInterface(True, True)
        ' Restores the tab that was showing before the import.
        SetTabIndex(CType(SelectedTab, enumTabNumbers))
    End Sub

    ''' <summary>
    ''' Web projects get the web variant of the language-switching dialog; all other projects get
    ''' the standard one.
    ''' </summary>
    Private Sub ContextMenuRuntimeSupport(ByVal MLProject As clsProject)
        If MLProject.WebProject Then
            Using LangSwitch As New frmLanguageSwitchingWeb
                LangSwitch.AddSupport(MLProject)
            End Using
        Else
            Using LangSwitch As New frmLanguageSwitching
                LangSwitch.AddSupport(MLProject)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The UI is disabled while the dialog runs, and the Finally re-enables it even if AddSupport
    ''' throws.
    ''' </summary>
    Private Sub ContextMenuAlternativeSupport(ByVal MLProject As clsProject)
        Try
            EnableUserInterface(False, True)
            Using LangSwitch As New frmAlternativeRuntimeSupport
                LangSwitch.AddSupport(MLProject)
            End Using
        Finally
            EnableUserInterface(True, True)
        End Try
    End Sub

    ''' <summary>
    ''' For each language tag, writes the resource file to
    ''' NamedResxDirectory\&lt;tag&gt;\&lt;InternalName&gt;. It ensures the project holds a Strings
    ''' folder, a subfolder for the tag and the file, adding only what is missing. Project items are
    ''' touched only for languages whose export returns True.
    ''' </summary>
    Private Sub ExportResourcesForWindowsStoreProject(ByVal MLProject As clsProject,
                                                      ByVal ExportLanguages As [Set](Of String),
                                                      ByVal DeletedResources As [Set](Of String))
        Log("Exporting language resources for Windows Store project")
        Dim InternalName As String = MLProject.FileForNamedResources

        Dim StringsPI As EnvDTE.ProjectItem = Nothing
        ' Only the project's top level is searched, and the Strings folder name is compared
        ' without regard to case.
        For Each Item As EnvDTE.ProjectItem In MLProject.Project.ProjectItems
            If Item.Kind = EnvDTE.Constants.vsProjectItemKindPhysicalFolder AndAlso
               MatchesNoCase(Item.Name, "Strings") Then
                StringsPI = Item
                Exit For
            End If
        Next Item
        If StringsPI Is Nothing Then
            Log("Adding Strings directory to project.")
            StringsPI = MLProject.Project.ProjectItems.AddFolder("Strings", EnvDTE.Constants.vsProjectItemKindPhysicalFolder)
        End If

        For Each SelectedLanguage As String In ExportLanguages
            Dim FolderName As String = MLProject.NamedResxDirectory & "\" & SelectedLanguage
            Dim FileName As String = FolderName & "\" & InternalName
            ' CreateDirectory also succeeds when the folder already exists, so repeated exports
            ' reuse it.
            Directory.CreateDirectory(FolderName)
            Log("Exporting to " & FileName)

            If MLProject.ResXUtil.ExportToResxSingleCulture(FileName, InternalName, SelectedLanguage, False, DeletedResources) Then
                Dim LanguagePI As EnvDTE.ProjectItem = Nothing
                For Each Item As EnvDTE.ProjectItem In StringsPI.ProjectItems
                    If Item.Kind = EnvDTE.Constants.vsProjectItemKindPhysicalFolder AndAlso
                       Item.Name = SelectedLanguage Then
                        LanguagePI = Item
                        Exit For
                    End If
                Next Item
                If LanguagePI Is Nothing Then
                    Log("Adding resource directory {0} to project.", SelectedLanguage)
                    LanguagePI = StringsPI.ProjectItems.AddFolder(SelectedLanguage, EnvDTE.Constants.vsProjectItemKindPhysicalFolder)
                End If
                Dim ResourceItem As EnvDTE.ProjectItem = Nothing
                For Each Item As EnvDTE.ProjectItem In LanguagePI.ProjectItems
                    If Item.Kind = EnvDTE.Constants.vsProjectItemKindPhysicalFile AndAlso
                       Item.Name = InternalName Then
                        ResourceItem = Item
                        Exit For
                    End If
                Next Item
                ' A file that is already in the language folder is left as it is; otherwise the
                ' written file is added to the project.
                If ResourceItem Is Nothing Then
                    Log("Adding resource file {0} to project.", FileName)
                    ResourceItem = LanguagePI.ProjectItems.AddFromFile(FileName)
                End If

                ' Sets the item type to PRIResource. A failure here is ignored, and the export of
                ' this language still counts as done.
                Try
                    ResourceItem.Properties.Item("ItemType").Value = "PRIResource"
                Catch ex As Exception
                End Try

            End If
        Next

    End Sub
    ''' <summary>
    ''' Copies every enabled control row that has a StringId into the named-resources component as
    ''' an ntFixedResourceRequired row, registering the property under its existing StringId. It
    ''' then exports all project languages with no deleted-resource set and clears the component's
    ''' dirty languages and deleted resources. The Finally re-enables the UI even if a step throws.
    ''' </summary>
    Private Sub ExportResourcesForWindowsStoreProject(ByVal MLProject As clsProject)
        Try
            EnableUserInterface(False, True)
            Log("Exporting resources for Windows Store project")
            ClearCompareToResXMode()
            CloseNonVisibleWindows()
            CloseResourceEditorWindows()
            Dim InternalName As String = MLProject.FileForNamedResources
            Dim Nodes As New List(Of clsLanguageGridRow)
            GetEnabledNodes(MLProject.RootNodeControls, Nodes)
            For Each Node As clsLanguageGridRow In Nodes
                Dim FullName As String = Node.FullName
                Dim StringId As Integer = Node.StringId
                ' Rows with StringId -1 have no stored string to reuse and are skipped.
                If StringId <> -1 Then
                    AddPropertyWithExistingStringId(MLProject, InternalName, FullName, FullName, StringId)
                    ' Gets the component named InternalName under the resources root, creating it
                    ' if absent, so the copied rows have a parent.
                    Dim Component As clsLanguageGridRow = FindOrCreateComponentNodeInNodes(MLProject,
                                                                                           MLProject.RootNodeResources.Nodes,
                                                                                           InternalName, Nothing)
                    Dim NewNode As clsLanguageGridRow = FindNodeWithFullNameRecursive(Component.Nodes, FullName)
                    ' An existing row with this FullName is only retyped and repainted; otherwise
                    ' a new row is added with the original text, StringId and visible state copied
                    ' over.
                    If NewNode IsNot Nothing Then
                        NewNode.NodeType = enumNodeType.ntFixedResourceRequired
                        NewNode.InvalidateRow()
                    Else
                        NewNode = New clsLanguageGridRow(enumNodeType.ntSimpleProperty, MLProject, FullName,
                                                         InternalName, Component.File, Nothing)
                        Component.Nodes.Add(NewNode)
                        NewNode.OriginalText = Node.OriginalText
                        NewNode.StringId = StringId
                        NewNode.IsHidden = False
                        NewNode.FullName = FullName
                        NewNode.NodeType = enumNodeType.ntFixedResourceRequired
                    End If
                End If
            Next Node

            ' Exports every project language; Nothing means no deleted resources are passed.
            ExportResourcesForWindowsStoreProject(MLProject, MLProject.Languages.TagArray, Nothing)

            ' The form or control for InternalName is expected to exist here, since its dirty and
            ' deleted state is cleared without a check.
            Dim FAC As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(InternalName)
            FAC.ClearAllDirtyLanguages()
            FAC.ClearDeletedResources()
        Finally
            EnableUserInterface(True, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the localizable dialog for the whole project with the given state; the Using block
    ''' disposes the dialog afterwards.
    ''' </summary>
    Private Sub SetLocalizableAll(ByVal MLProject As clsProject, ByVal NewState As Boolean)
        Using LF As New frmSetLocalizable()
            LF.SetLocalizable(MLProject, NewState)
        End Using
    End Sub

    ''' <summary>
    ''' Keeps only items from Windows Forms projects whose module is not ignored, then sets those
    ''' items localizable in one dialog run.
    ''' </summary>
    Private Sub SetLocalizableFacs(ByVal SelectedFacs As List(Of clsFormOrControl))
        Dim Frms As New List(Of clsFormOrControl)
        For Each Item As clsFormOrControl In SelectedFacs
            If Item.MLProject.WindowsForms AndAlso
                    Not Item.MLProject.ProjectInfo.IsIgnoredModule(Item.InternalName) Then
                Frms.Add(Item)
            End If
        Next
        Using LF As New frmSetLocalizable()
            LF.SetLocalizable(Frms, True)
        End Using
    End Sub

End Class
