' Maps the caret position in the active Visual Studio editor to the matching row in the add-in's
' translation grids. It also removes generated resource files and folders from a project and lets
' the user pick a display font per language. GotoLine first resolves the active text or HTML
' window and the tracked project. It then picks one of four searches by window and file kind: WPF
' XAML controls, parsed code, Razor pages, or HTML/ASP markup. Each search first looks in the tree
' built by an earlier scan and, if nothing matches, rescans only the current file once. The
' deletion methods walk the project's item tree and fall back from deleting an item on disk to
' only removing it from the project.
Imports System.IO
Imports System.Web.Razor.Text
Imports Microsoft.VisualStudio.Shell.Interop
Imports MultiLangUtil
Imports MultiLang.modCodeModel
Imports System.Text.RegularExpressions
Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

#Region "Local Variables"

#End Region

#Region "Goto Line"
    ''' <summary>
    ''' Reads the caret as a line and character offset and selects the grid row whose recorded span
    ''' contains it, switching to the Controls or Source tab first. Most failures end in an
    ''' information message. When the document is missing from the project's file list, the list is
    ''' reinitialised and the method ends without searching or showing anything.
    ''' </summary>
    Private Sub GotoLine()
        ' With no open document there is nothing to locate, so the method ends without a message.
        Dim ActiveDoc As EnvDTE.Document = oDTE.ActiveDocument
        If ActiveDoc Is Nothing Then Return
        Dim ActiveWin As EnvDTE.Window = ActiveDoc.ActiveWindow
        If ActiveWin Is Nothing Then Return

        ' The loop variable is ActiveWin itself, so after the loop it holds the first text or HTML
        ' window of the document, or the last window tried if none qualifies; the check below
        ' rejects that last case.
        For Each ActiveWin In ActiveDoc.Windows
            If TypeOf ActiveWin.Object Is EnvDTE.TextWindow Then Exit For
            If TypeOf ActiveWin.Object Is EnvDTE.HTMLWindow Then Exit For
        Next

        If Not TypeOf ActiveWin.Object Is EnvDTE.TextWindow AndAlso Not TypeOf ActiveWin.Object Is EnvDTE.HTMLWindow Then
            clsMessage.ShowMessage(MLString.ml_string(292, "Cursor is not positioned in a text window."), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return
        End If

        ' Only projects already in ActiveProjects can be searched, because the grid trees come
        ' from their scans; the match is by reference to the DTE project object.
        Dim MLProject As clsProject = Nothing
        For Each pvc As clsProject In ActiveProjects
            If pvc.Project Is ActiveWin.Project Then
                MLProject = pvc
                Exit For
            End If
        Next
        If MLProject Is Nothing Then
            clsMessage.ShowMessage(MLString.ml_string(289, "Cursor is positioned in window belonging to a different project.") & vbCrLf &
                                    MLString.ml_string(290, "To work with this project in Multi-Language for Visual Studio, select it") & vbCrLf &
                                    MLString.ml_string(291, "in the drop down project list"),
                                   MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return
        End If

        ' Got window, project => find node pointed to
        Dim VirtualPoint As EnvDTE.VirtualPoint = DirectCast(ActiveDoc.Object(""), EnvDTE.TextDocument).Selection.ActivePoint
        ' EnvDTE Line and LineCharOffset are both 1-based; ln and co are the caret coordinates
        ' compared against node spans in the source and Razor searches, while the XAML and HTML
        ' searches read VirtualPoint directly.
        Dim ln As Integer = VirtualPoint.Line
        Dim co As Integer = VirtualPoint.LineCharOffset
        Dim DocumentFound As Boolean = False
        ' Pass counter shared by every search loop: 0 searches the tree from the last scan, 1
        ' rescans just this file, and loops stop at 2, so at most two passes run. Starting at 1
        ' skips the first pass.
        Dim RescanModule As Integer = 0


        Dim file As clsFile = MLProject.FormsAndControls.Files.FindByProjectItem(ActiveDoc.ProjectItem)

        ' Only this case reinitialises the list, and because file stays Nothing the block below is
        ' skipped, so this call does no search and shows no message.
        If file Is Nothing Then
            ' Things have changed since last scan => refresh information
            MLProject.FormsAndControls.Reinitialise()
        End If

        If file IsNot Nothing Then

            ' uidoc is the form or control found for this project item, or Nothing; the XAML
            ' branch needs it to qualify and the HTML rescan needs it to run.
            Dim uidoc As clsFormOrControl = MLProject.FormsAndControls.FindByProjectItem(ActiveDoc.ProjectItem, False)
            Dim IsIgnored As Boolean = MLProject.ProjectInfo.IsIgnoredModule(file.InternalName)
            ' Ignored modules are never searched. If the user agrees to stop ignoring,
            ' RescanModule is set to 1 so the search goes straight to a fresh scan of this file
            ' instead of the existing tree.
            If IsIgnored Then
                If clsMessage.ShowMessage(String.Format(MLString.ml_string(1545, "The module {0} is currently ignored by Multi-Language for Visual Studio.") & vbCrLf &
                                                   MLString.ml_string(1546, "Do you want to stop ignoring this module?"),
                                                  file.InternalName),
                                    MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    MLProject.ProjectInfo.IgnoreModule(file.InternalName, False)
                    IsIgnored = False
                    RescanModule = 1
                End If
            End If

            If Not IsIgnored Then

                ' Text windows split three ways: a non-code file whose form or control has a WPF
                ' UI type searches XAML controls; anything else searches the source tree, with
                ' CsHtml and VbHtml files handled by the Razor parser and the rest by the source
                ' parser.
                If TypeOf ActiveWin.Object Is EnvDTE.TextWindow Then
                    ' Code file, Designer file or other file
                    If Not file.CodeFile AndAlso uidoc IsNot Nothing AndAlso IsWPF(uidoc.UiType) Then
                        Dim Node As clsLanguageGridRow = Nothing

                        SetTabIndex(enumTabNumbers.tnControls)

                        ' Each pass either finds a node or falls through to the next; Exit While
                        ' on a missing control tree also skips any remaining pass.
                        While Not DocumentFound AndAlso (RescanModule < 2)
                            Dim FoundControl As clsLanguageGridRow
                            Dim ControlNodes As New List(Of clsLanguageGridRow)

                            If RescanModule = 0 Then
                                FoundControl = FindComponentInControlsTreeByRelativeName(file.MLProject, file.RelativePath)
                            Else
                                ' On the rescan pass the XAML file is scanned by
                                ' ScanSingleXamlFile, called between ActionPreScanProperties and
                                ' ActionPostScanControls for the project; keep the three calls
                                ' together and in this order.
                                ActionPreScanProperties(MLProject)
                                FoundControl = ScanSingleXamlFile(uidoc)
                                ActionPostScanControls(MLProject)
                            End If

                            If FoundControl Is Nothing Then Exit While

                            ' Collects the translatable nodes under the control into ControlNodes,
                            ' which the loop below checks in list order.
                            GetTranslatableNodes(FoundControl.Nodes, ControlNodes)

                            For Each BrowseNode As clsLanguageGridRow In ControlNodes
                                Dim XamlNode As clsXamlNode = TryCast(BrowseNode, clsXamlNode)
                                ' Nodes with -1 as line or position carry no source location and
                                ' are never compared with the caret.
                                If XamlNode IsNot Nothing AndAlso (XamlNode.LineNumber <> -1) AndAlso (XamlNode.LinePosition <> -1) Then
                                    Dim NodeEndEp As EnvDTE.EditPoint = VirtualPoint.CreateEditPoint
                                    ' Any exception while moving the edit point skips just this
                                    ' node; the loop continues with the next one.
                                    Try
                                        NodeEndEp.MoveToLineAndOffset(XamlNode.LineNumber, XamlNode.LinePosition)
                                        NodeEndEp.CharRight(XamlNode.Length)

                                        Dim NodeEndLn As Integer = NodeEndEp.Line
                                        Dim NodeEndCo As Integer = NodeEndEp.LineCharOffset
                                        ' The four tests reject a caret before the start line,
                                        ' after the end line, left of the start on the start line,
                                        ' or right of the end on the end line; only a caret inside
                                        ' the inclusive span selects the node, and the first such
                                        ' node in list order wins.
                                        If VirtualPoint.Line < XamlNode.LineNumber Then
                                            DocumentFound = False
                                        ElseIf VirtualPoint.Line > NodeEndLn Then
                                            DocumentFound = False
                                        ElseIf (VirtualPoint.Line = XamlNode.LineNumber) AndAlso (VirtualPoint.LineCharOffset < XamlNode.LinePosition) Then
                                            DocumentFound = False
                                        ElseIf (VirtualPoint.Line = NodeEndLn) AndAlso (VirtualPoint.LineCharOffset > NodeEndCo) Then
                                            DocumentFound = False
                                        Else
                                            DocumentFound = True
                                            Node = BrowseNode
                                            Exit For

                                        End If
                                    Catch ex As Exception
                                    End Try
                                End If
                            Next
                            RescanModule += 1
                        End While

                        ' Node is set together with DocumentFound, so it is not Nothing here; the
                        ' parent is expanded before selection, and EnsureRowVisible scrolls the
                        ' Controls grid to the row's VirtualIndex.
                        If DocumentFound Then
                            Node.ExpandParent()
                            tgvControls.ClearSelection()
                            Node.Selected = True
                            EnsureRowVisible(tgvControls, Node.VirtualIndex)
                        End If
                    Else
                        ' Every non-XAML text file lands on the Source tab before searching, even
                        ' when no row is found.
                        SetTabIndex(enumTabNumbers.tnSource) ' Change focus to the source view, and scroll to the selected node
                        If file.ProgLang <> enumProgrammingLanguage.clCsHtml AndAlso
                                                                                file.ProgLang <> enumProgrammingLanguage.clVbHtml Then
                            ' One parser is built per call for the file's language and the
                            ' project's hide-comment marker, and is reused on both passes.
                            Dim SP As New clsSourceParser(file.ProgLang, file.MLProject.MlHideCommentString)
                            While Not DocumentFound AndAlso (RescanModule < 2)
                                Dim SeenStartOfStatement As Boolean = False

                                Dim TopParserPoint As EnvDTE.EditPoint
                                Dim NewSubRowIndex As Integer
                                Dim i As Integer
                                Dim Top As clsLanguageGridRow

                                ' find node containing the searchstring
                                Dim FoundStatements As New List(Of clsLanguageGridRow)

                                ' Pass 0 takes the file's node from the existing source tree; pass
                                ' 1 rescans this file alone.
                                If RescanModule = 0 Then
                                    Top = FindComponentInSourceTreeByRelativeName(MLProject, file.RelativePath)
                                Else
                                    Top = RescanSourceSingleComponent(file)
                                End If
                                ' GoTo NextFile only advances the pass counter; with DocumentFound
                                ' still False the loop tries the rescan, or ends after it.
                                If Top Is Nothing Then GoTo NextFile

                                GetTranslatableNodes(Top.Nodes, FoundStatements)

                                For Each SelectedNode As clsLanguageGridRow In FoundStatements
                                    Dim SourceRow As clsSourceNode = TryCast(SelectedNode, clsSourceNode)
                                    ' The first row whose statement range covers the caret line
                                    ' triggers a reparse of just that statement;
                                    ' SeenStartOfStatement limits this to one reparse per pass.
                                    If (Not SeenStartOfStatement) AndAlso
                                       (SourceRow.ParserInfo IsNot Nothing) AndAlso
                                       (SourceRow.ParserInfo.StartOfStatement <= ln) AndAlso SourceRow.ParserInfo.EndOfStatement >= ln Then
                                        SeenStartOfStatement = True
                                        TopParserPoint = VirtualPoint.CreateEditPoint
                                        ' The buffer is built from an edit point on the live
                                        ' document and the statement's line range, and SP.Parse
                                        ' returns how many strings it found there; zero ends this
                                        ' pass.
                                        Dim cb As New MyCodeBuffer(TopParserPoint, SourceRow.ParserInfo.StartOfStatement, SourceRow.ParserInfo.EndOfStatement)
                                        Dim ParserCount As Integer = SP.Parse(cb, MLProject, file, False, Nothing, Nothing)
                                        If ParserCount = 0 Then
                                            GoTo NextFile
                                        ElseIf ParserCount > 0 Then
                                            NewSubRowIndex = 0
                                            For i = 1 To ParserCount - 1
                                                If SP.Item(i).OuterLine > ln Then
                                                    Exit For
                                                ElseIf SP.Item(i).OuterLine < ln Then
                                                    NewSubRowIndex = i
                                                Else
                                                    ' Scan cannot cope with two statements on the same line
                                                    If SP.Item(i).OuterChar <= co Then
                                                        NewSubRowIndex = i
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                    ' Once a row starts below the caret line, no later row in the
                                    ' list is checked and the pass ends without a match.
                                    If SourceRow.ParserInfo IsNot Nothing AndAlso SourceRow.ParserInfo.StartOfStatement > ln Then
                                        DocumentFound = False
                                        GoTo NextFile
                                    End If
                                    ' A row is chosen only after the reparse, and only when its
                                    ' IndexOnLine equals the string index picked above.
                                    If SeenStartOfStatement AndAlso SourceRow.IndexOnLine = NewSubRowIndex Then
                                        ' Overview of stuff that may go wrong
                                        '   source scan messed up or user has changed lang code/m in xml file
                                        ' I think not much we can do if this occurs
                                        Dim OriginalText As String = SelectedNode.OriginalText
                                        ' If the freshly parsed text differs from the row's stored
                                        ' original text, the pass ends rather than selecting a row
                                        ' whose text does not match the editor.
                                        If SP.Item(NewSubRowIndex).Text <> OriginalText Then
                                            DocumentFound = False
                                            GoTo NextFile
                                        End If

                                        ' When hidden properties are not shown, a hidden row is
                                        ' marked HiddenPending and the grid renumbers its virtual
                                        ' rows before selection, and the hide-hidden toolbar
                                        ' button gets the sunset image; the Razor branch does the
                                        ' same.
                                        If SelectedNode.IsHidden OrElse SelectedNode.IsHiddenBlock Then
                                            If Not AddInSettings.ShowHiddenProperties Then
                                                SelectedNode.HiddenPending = True
                                                SelectedNode.Grid.NumberVirtualRows()
                                                tsbHideHidden.Image = My.Resources.sunset

                                            End If
                                        End If
                                        SelectedNode.ExpandParent()
                                        tgvSource.ClearSelection()
                                        SelectedNode.Selected = True
                                        EnsureRowVisible(tgvSource, SelectedNode.VirtualIndex)
                                        ' Besides selecting the row, this branch also calls
                                        ' ShowSourceLine for it; the XAML, Razor and HTML branches
                                        ' do not.
                                        ShowSourceLine(SelectedNode)
                                        DocumentFound = True
                                        GoTo NextFile
                                    End If
                                Next
' Every exit from a pass of the source search lands here, whether found or not; the While test
' then decides whether to stop.
NextFile:
                                RescanModule += 1
                            End While
                        Else
                            ' Razor pages are not reparsed per statement; each pass checks the
                            ' caret against the outer span of each direct child of the file's node
                            ' that is a Razor node.
                            Dim RzNode As clsLanguageGridRow
                            While Not DocumentFound AndAlso (RescanModule < 2)
                                If RescanModule = 0 Then
                                    RzNode = FindComponentInSourceTreeByRelativeName(MLProject, file.RelativePath)
                                Else
                                    ' The Razor parser is disposed after the single-file scan;
                                    ' after a successful rescan the source grid's hidden-node
                                    ' display is set from the setting.
                                    Using rp As New clsRazorParser
                                        RzNode = rp.ScanRazorSingleComponent(file, 100, MLProject)
                                        If RzNode IsNot Nothing Then
                                            tgvSource.ShowHiddenNodes = AddInSettings.ShowHiddenProperties
                                        End If
                                    End Using
                                End If

                                If RzNode IsNot Nothing Then
                                    For Each Node As clsLanguageGridRow In RzNode.Nodes
                                        Dim Rzn As clsRazorNode = TryCast(Node, clsRazorNode)
                                        If Rzn IsNot Nothing Then
                                            Dim st As SourceLocation = Rzn.OuterPos
                                            Dim en As SourceLocation = Rzn.OuterEnd

                                            If (ln > st.LineIndex + 1) OrElse (ln = st.LineIndex + 1 AndAlso co >= st.CharacterIndex + 1) Then
                                                If (ln < en.LineIndex + 1) OrElse (ln = en.LineIndex + 1 AndAlso co <= en.CharacterIndex + 1) Then
                                                    If Node.IsHidden OrElse Node.IsHiddenBlock Then
                                                        If Not AddInSettings.ShowHiddenProperties Then
                                                            Node.HiddenPending = True
                                                            Node.Grid.NumberVirtualRows()
                                                            tsbHideHidden.Image = My.Resources.sunset
                                                        End If
                                                    End If
                                                    Node.ExpandParent()
                                                    tgvSource.ClearSelection()
                                                    Node.Selected = True
                                                    EnsureRowVisible(tgvSource, Node.VirtualIndex)
                                                    DocumentFound = True
                                                    Exit For
                                                End If
                                            End If
                                            ' The first Razor node that starts below the caret
                                            ' line ends the pass, without checking the remaining
                                            ' nodes.
                                            If (ln < st.LineIndex + 1) Then GoTo NextRazorFile
                                        End If
                                    Next
                                End If
NextRazorFile:
                                RescanModule += 1
                            End While
                        End If
                    End If
                ElseIf TypeOf ActiveWin.Object Is EnvDTE.HTMLWindow Then
                    ' HTML windows always search the Controls tree; the rescan needs the owning
                    ' form or control, and without one the loop stops after the first pass.
                    Dim Node As clsLanguageGridRow = Nothing
                    SetTabIndex(enumTabNumbers.tnControls)

                    While Not DocumentFound AndAlso (RescanModule < 2)
                        Dim FoundControl As clsLanguageGridRow
                        Dim ControlNodes As New List(Of clsLanguageGridRow)

                        If RescanModule = 0 Then
                            FoundControl = FindComponentInControlsTreeByRelativeName(file.MLProject, file.RelativePath)
                        ElseIf uidoc IsNot Nothing Then
                            FoundControl = RescanSingleHtmlFile(uidoc, enumProgress.WithoutProgress)
                        Else
                            FoundControl = Nothing
                        End If

                        If FoundControl Is Nothing Then
                            Exit While
                        End If

                        GetTranslatableNodes(FoundControl.Nodes, ControlNodes)

                        For Each BrowseNode As clsLanguageGridRow In ControlNodes
                            ' Two kinds of node carry spans: ASP nodes hold an HtmlStringInfo and
                            ' ASP script nodes a SubStringInfo; nodes of other types, or without
                            ' the expected object, are skipped.
                            If IsAsp(BrowseNode.NodeType) Then
                                Dim si As HtmlStringInfo = TryCast(BrowseNode.AssociatedObject, HtmlStringInfo)
                                If si Is Nothing Then Continue For
                                ' A node starting below the caret line stops this pass without a
                                ' match; later nodes are not checked.
                                If VirtualPoint.Line < si.OuterPos.Line Then
                                    DocumentFound = False
                                    Exit For
                                End If
                                ' The span ends at InnerEnd when its absolute offset lies beyond
                                ' OuterEnd, otherwise at OuterEnd; the start is always OuterPos,
                                ' and the same inclusive four-way test as for XAML nodes follows.
                                If si.InnerEnd.AbsoluteOffset > si.OuterEnd.AbsoluteOffset Then
                                    If VirtualPoint.Line > si.InnerEnd.Line Then
                                        DocumentFound = False
                                    ElseIf (VirtualPoint.Line = si.OuterPos.Line) AndAlso (VirtualPoint.LineCharOffset < si.OuterPos.Column) Then
                                        DocumentFound = False
                                    ElseIf (VirtualPoint.Line = si.InnerEnd.Line) AndAlso (VirtualPoint.LineCharOffset > si.InnerEnd.Column) Then
                                        DocumentFound = False
                                    Else
                                        DocumentFound = True
                                        Node = BrowseNode
                                        Exit For
                                    End If
                                Else
                                    If VirtualPoint.Line > si.OuterEnd.Line Then
                                        DocumentFound = False
                                    ElseIf (VirtualPoint.Line = si.OuterPos.Line) AndAlso (VirtualPoint.LineCharOffset < si.OuterPos.Column) Then
                                        DocumentFound = False
                                    ElseIf (VirtualPoint.Line = si.OuterEnd.Line) AndAlso (VirtualPoint.LineCharOffset > si.OuterEnd.Column) Then
                                        DocumentFound = False
                                    Else
                                        DocumentFound = True
                                        Node = BrowseNode
                                        Exit For
                                    End If
                                End If
                            ElseIf IsAspScript(BrowseNode.NodeType) Then
                                ' Script substrings use their own line and character fields for
                                ' the same inclusive span test, with the same early stop for a
                                ' node starting below the caret line.
                                Dim sbs As SubStringInfo = TryCast(BrowseNode.AssociatedObject, SubStringInfo)
                                If sbs Is Nothing Then Continue For
                                If VirtualPoint.Line < sbs.OuterLine Then
                                    DocumentFound = False
                                    Exit For
                                End If
                                If VirtualPoint.Line > sbs.OuterEndLine Then
                                    DocumentFound = False
                                ElseIf (VirtualPoint.Line = sbs.OuterLine) AndAlso (VirtualPoint.LineCharOffset < sbs.OuterChar) Then
                                    DocumentFound = False
                                ElseIf (VirtualPoint.Line = sbs.OuterEndLine) AndAlso (VirtualPoint.LineCharOffset > sbs.OuterEndChar) Then
                                    DocumentFound = False
                                Else
                                    DocumentFound = True
                                    Node = BrowseNode
                                    Exit For
                                End If

                            End If
                        Next
                        RescanModule += 1
                    End While

                    If DocumentFound Then
                        ' For the moment, IDs are never hidden but this may change
                        Node.ExpandParent()
                        tgvControls.ClearSelection()
                        Node.Selected = True
                        EnsureRowVisible(tgvControls, Node.VirtualIndex)
                    End If
                End If
                ' Shown for every non-ignored file where no pass matched; a module the user chose
                ' to keep ignored gets no second message.
                If Not DocumentFound Then clsMessage.ShowMessage(MLString.ml_string(288, "Selected line does not contain a string"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            End If
        End If

    End Sub
#End Region

#Region "Delete ResX"
    Private Sub DeleteMultiLangeResX(ByVal MLProject As clsProject)
        Try
            ' Matches names such as MultiLang.resx or MultiLang.de.resx, case-insensitively; the
            ' pattern is not anchored, so any file name containing such a text matches too,
            ' anywhere in the project tree.
            Dim RegExResFile As New Regex("MultiLang(\.[^\.]+)?\.resx", RegexOptions.IgnoreCase)
            DeleteMatchRecursive(RegExResFile, MLProject.Project.ProjectItems)
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unexpected error deleting ResX files.", True)
        End Try
    End Sub
    Private Sub DeleteResX(ByVal MLProject As clsProject, ByVal IetfTag As String)

        Try
            ' Deletes .IetfTag.resx for all forms 
            If MLProject.WindowsStoreApp Then
                DeleteResW(MLProject, IetfTag)
            Else
                ' For tag fr this matches names like Form1.fr.resx, case-insensitively; the tag is
                ' placed into the pattern unchanged. Windows Store app projects take the .resw
                ' route above instead.
                Dim RegExResFile As New Regex(".*\." + IetfTag + "\.resx", RegexOptions.IgnoreCase)
                DeleteMatchRecursive(RegExResFile, MLProject.Project.ProjectItems)
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unexpected error deleting ResX files.", True)
        End Try

    End Sub
    ''' <summary>
    ''' Removes Strings/&lt;tag&gt;/&lt;FileForNamedResources&gt; and then the &lt;tag&gt; folder
    ''' itself; the Strings folder name is matched case-insensitively, the other two names with
    ''' plain =. Nothing happens if Strings or the language folder is absent.
    ''' </summary>
    Private Sub DeleteResW(ByVal MLProject As clsProject, ByVal IetfTag As String)
        Dim TargetFileName As String = MLProject.FileForNamedResources
        Dim App As EnvDTE.ProjectItem = Nothing

        ' Look for the Strings folder
        For Each item As EnvDTE.ProjectItem In MLProject.Project.ProjectItems
            If item.Kind = EnvDTE.Constants.vsProjectItemKindPhysicalFolder AndAlso
                     MatchesNoCase(item.Name, "Strings") Then
                App = item
                Exit For
            End If
        Next

        If App IsNot Nothing Then
            ' Look for resources folder
            Dim ResFolder As EnvDTE.ProjectItem = Nothing
            For Each item As EnvDTE.ProjectItem In App.ProjectItems
                If item.Kind = EnvDTE.Constants.vsProjectItemKindPhysicalFolder AndAlso
                         item.Name = IetfTag Then
                    ResFolder = item
                    Exit For
                End If
            Next

            If ResFolder IsNot Nothing Then
                ' Look for our project file 
                Dim ResFile As EnvDTE.ProjectItem = Nothing
                For Each item As EnvDTE.ProjectItem In ResFolder.ProjectItems
                    If item.Kind = EnvDTE.Constants.vsProjectItemKindPhysicalFile AndAlso
                     item.Name = TargetFileName Then
                        ResFile = item
                        Exit For
                    End If
                Next

                Dim FileDeleted As Boolean = False

                If ResFile IsNot Nothing Then
                    FileDeleted = False

                    ' Delete is tried first and removes the item from disk as well as the project;
                    ' if it throws, Remove takes it out of the project only, and a failure there
                    ' is ignored.
                    Try
                        ResFile.Delete() ' Note, REALLY deletes from file system
                        FileDeleted = True
                    Catch ex As Exception
                        ' Maybe we don't have write permission, so try to just remove it from the VS project
                    End Try

                    If Not FileDeleted Then
                        Try
                            ResFile.Remove() ' Just remove from the VS project
                        Catch ex As Exception
                            ' Don't worry about it
                        End Try
                    End If
                End If

                ' Remove the language folder too
                FileDeleted = False
                ' The language folder is deleted regardless of whether the resource file was found
                ' or deleted, with the same Delete-then-Remove fallback.
                Try
                    ResFolder.Delete() ' Note, REALLY deletes from file system
                    FileDeleted = True
                Catch ex As Exception
                    ' Maybe we don't have write permission, so try to just remove it from the VS project
                End Try

                If Not FileDeleted Then
                    Try
                        ResFolder.Remove() ' Just remove from the VS project
                    Catch ex As Exception
                        ' Don't worry about it
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Depth-first walk: a matching physical file is deleted or removed, and any other item with
    ''' child items is searched recursively; children of a matched file are not visited. Only
    ''' physical files are tested against the pattern, so folders are never removed here.
    ''' </summary>
    Private Sub DeleteMatchRecursive(ByVal RegExResFile As Regex, ByVal Pits As EnvDTE.ProjectItems)
        Dim Pit As EnvDTE.ProjectItem

        For Each Pit In Pits
            Dim IsMatch As Boolean = False
            If Pit.Kind = EnvDTE.Constants.vsProjectItemKindPhysicalFile Then
                If RegExResFile.IsMatch(Pit.Name) Then
                    IsMatch = True
                End If
            End If
            If IsMatch Then
                Dim Deleted As Boolean = False
                Try
                    ' Note, REALLY deletes from file system
                    Pit.Delete()
                    Deleted = True
                Catch ex As Exception
                    ' Maybe we don't have write permission, so try to just remove it from the VS project
                End Try
                If Not Deleted Then
                    Try
                        Pit.Remove() ' Just remove from the VS project
                    Catch ex As Exception
                        ' Don't worry about it
                    End Try
                End If
            ElseIf Pit.ProjectItems IsNot Nothing Then  ' Does it have children?
                DeleteMatchRecursive(RegExResFile, Pit.ProjectItems)
            End If
        Next
    End Sub

#End Region

#Region "Font"
    ''' <summary>
    ''' The language's current font name and size seed the dialog, with the size rounded by CInt
    ''' (9.75 becomes 10); the dialog also shows the language's display name and SampleString.
    ''' </summary>
    Private Sub ChangeFont(ByVal mci As MyCultureInfo, ByVal SampleString As String)
        Dim frmFont As frmSelectFont = Nothing
        Dim FontName As String
        Dim FontSize As Integer

        Try
            FontName = mci.Font.Name
            FontSize = CInt(mci.Font.Size)

            frmFont = New frmSelectFont
            If frmFont.SelectFont(mci.CultureInfo.DisplayName, FontName, FontSize, SampleString, MLString.ml_string(293, "For use in Multi-Language for Visual Studio's grid")) = System.Windows.Forms.DialogResult.OK Then
                ' On OK a new Font is built from FontName and FontSize and stored on the language.
                ' It is then assigned to each language text column with the same IETF tag in the
                ' Controls, Source and Resources grids, and other columns keep their fonts.
                mci.Font = New System.Drawing.Font(FontName, FontSize)
                For Each col As DataGridViewColumn In tgvControls.Columns
                    Dim dgvcol As clsDgvLanguageTextColumn = TryCast(col, clsDgvLanguageTextColumn)
                    If dgvcol IsNot Nothing AndAlso dgvcol.LanguageIetfTag = mci.IetfTag Then
                        dgvcol.Font = mci.Font
                    End If
                Next

                For Each col As DataGridViewColumn In tgvSource.Columns
                    Dim dgvcol As clsDgvLanguageTextColumn = TryCast(col, clsDgvLanguageTextColumn)
                    If dgvcol IsNot Nothing AndAlso dgvcol.LanguageIetfTag = mci.IetfTag Then
                        dgvcol.Font = mci.Font
                    End If
                Next

                For Each col As DataGridViewColumn In tgvResources.Columns
                    Dim dgvcol As clsDgvLanguageTextColumn = TryCast(col, clsDgvLanguageTextColumn)
                    If dgvcol IsNot Nothing AndAlso dgvcol.LanguageIetfTag = mci.IetfTag Then
                        dgvcol.Font = mci.Font
                    End If
                Next
            End If
        Finally
            ' Disposes the dialog whether it returned OK, was cancelled, or an exception occurred.
            If frmFont IsNot Nothing Then frmFont.Dispose()
            frmFont = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Uses the value of the clicked cell, if there is one, as sample text and MouseClickLang as
    ''' the language; any exception is reported through ShowErrorAndCleanUp.
    ''' </summary>
    Private Sub cmiSetFontForLanguage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiSetFontForLanguage.Click
        Try
            Dim SampleString As String = String.Empty
            If MouseClickCell IsNot Nothing Then
                SampleString = CStr(MouseClickCell.Value)
            End If
            ChangeFont(MouseClickLang, SampleString)
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub
#End Region

End Class
