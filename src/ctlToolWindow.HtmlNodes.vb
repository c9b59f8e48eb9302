' Turns a parsed ASP.NET page into rows of the tool window's language grid, moves the editor to a
' row's source text, and checks that rows still match the file. The page's parse tree is walked
' from its root, and every node under it becomes a row directly beneath one component row, so the
' tree turns into a flat list. While rows are built, string IDs are looked up or created, and
' texts from the project's resource files are copied into the translation store. Before the editor
' selects a row's text, the row's stored text is compared with the document. If they differ, the
' file is rescanned and stale rows are swapped for uniquely matching rescanned ones. The hidden
' state of a row is kept in three places at once: the row, its parse info and the project's
' property store.
Imports System.ComponentModel.Design
Imports System.Diagnostics
Imports System.IO

Imports EnvDTE
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports TreeGridViewVirtual
Imports MultiLangUtil
Imports System.Resources

Partial Public Class ctlToolWindow
    Inherits UserControl

    ''' <summary>
    ''' Builds the rows for one parse node, then calls itself for every child with the same
    ''' ComponentNode, so all descendants sit side by side under the component row. Script blocks
    ''' other than a single named resource are passed to AddAspScriptNodes. Every other kind creates
    ''' at most one row here, and that row is finished in the shared block after the Select.
    ''' UnlicensedLimit is ByRef, so a Cancelled import seen anywhere in the recursion stops
    ''' imported translations for the rest of the page.
    ''' </summary>
    Private Sub AddAspNodesFlatList(hni As HtmlStringInfo,
                                    foc As clsFormOrControl,
                                ComponentNode As clsLanguageGridRow,
                                ByRef UnlicensedLimit As Boolean)

        Dim Name As String

        ' Loop variable for the per-culture resource import further down.
        Dim Culture As MyCultureInfo
        ' Selected, Hidden and InProjectDB are handed to GetStringIDForProperty. Selected then
        ' picks whether the node type is enabled and whether the string type is Translate.
        Dim Selected As Boolean = False
        Dim InProjectDB As Boolean = False
        Dim Hidden As Boolean = False
        Dim newNodeType As enumNodeType = enumNodeType.ntUndefined
        Dim ComponentName As String = foc.InternalName
        Dim PropertyName As String
        Dim LangText As String
        Dim prj As clsProject = foc.MLProject
        Dim node As clsHtmlNode = Nothing
        ' A value of -1 means the row has no string record. Together with empty text, it causes a
        ' disabled row to be removed at the end.
        Dim StringId As Integer = -1

        ' Each row starts with a disabled node type. It is enabled only if the string lookup below
        ' marks it Selected.
        Select Case hni.AspNodeType
            Case enumAspNodeType.Text
                Name = MLString.ml_string(1057, "Static text")
                newNodeType = enumNodeType.ntHtmlStringDisabled
                Selected = False
                node = New clsHtmlNode(newNodeType, prj, Name, ComponentName, foc.MainFile, hni)
                ComponentNode.Nodes.Add(node)

            Case enumAspNodeType.AspTag
                If hni.CanBeTranslated Then
                    If hni.InferredText Then
                        newNodeType = enumNodeType.ntAspTagInferredTextDisabled
                    Else
                        newNodeType = enumNodeType.ntAspTagDisabled
                    End If
                    ' A Literal tag (compared without case) that is not flagged NotOurLiteral gets
                    ' the same row type as static text.
                    If String.Compare(hni.Tag, "Literal", True) = 0 AndAlso Not hni.NotOurLiteral Then
                        newNodeType = enumNodeType.ntHtmlStringDisabled
                    End If
                    node = New clsHtmlNode(newNodeType, prj, "", ComponentName, foc.MainFile, hni)
                    ComponentNode.Nodes.Add(node)
                    If hni.ResourceKeyPresent OrElse Not String.IsNullOrEmpty(hni.TagIdAttribute) Then
                        node.Name = hni.DatabaseName
                    Else
                        Name = String.Format(MLString.ml_string(823, "Line {0}, Column {1}"), hni.LineNumber, hni.ColumnNumber)
                        node.Name = Name
                    End If
                End If
            ' A translatable child tag is named by its attribute name and gets the same
            ' inferred/plain type choice as a tag.
            Case enumAspNodeType.AspChildTag
                If hni.CanBeTranslated Then
                    If hni.InferredText Then
                        newNodeType = enumNodeType.ntAspTagInferredTextDisabled
                    Else
                        newNodeType = enumNodeType.ntAspTagDisabled
                    End If
                    node = New clsHtmlNode(newNodeType, prj, hni.AttributeName, ComponentName, foc.MainFile, hni)
                    ComponentNode.Nodes.Add(node)
                End If
            Case enumAspNodeType.AspAttribute
                newNodeType = enumNodeType.ntAspAttributeDisabled
                node = New clsHtmlNode(newNodeType, prj, hni.DatabaseName, ComponentName, foc.MainFile, hni)
                ComponentNode.Nodes.Add(node)
            Case enumAspNodeType.InferredAttribute
                newNodeType = enumNodeType.ntAspInferredAttribDisabled
                node = New clsHtmlNode(newNodeType, prj, hni.AttributeName, ComponentName, foc.MainFile, hni)
                ComponentNode.Nodes.Add(node)

            Case enumAspNodeType.Script, enumAspNodeType.ScriptEquals, enumAspNodeType.ScriptHash

                ' Special case: an "=" script holding exactly one substring that refers to a named
                ' resource. It becomes one enabled resource row, and its text is tied straight to
                ' that resource.
                If Not hni.ScriptNodes Is Nothing AndAlso hni.ScriptNodes.Count = 1 AndAlso
           hni.AspNodeType = enumAspNodeType.ScriptEquals AndAlso
           hni.ScriptNodes(0).IsNamedResource Then
                    Dim ssi As SubStringInfo = hni.ScriptNodes(0)
                    newNodeType = enumNodeType.ntHtmlStringResource
                    Name = MLString.ml_string(1057, "Static text")
                    Selected = True
                    node = New clsHtmlNode(newNodeType, prj, Name, ComponentName, foc.MainFile, hni)
                    ComponentNode.Nodes.Add(node)

                    LangText = ssi.Text
                    PropertyName = ssi.NamedResource.ResourceName
                    ' For this lookup, the resource file name takes the place of the component,
                    ' and the resource name serves as both property and resource name.
                    StringId = modDbUtil.GetOrCreateStringIdForProperty(prj,
                                                            ssi.NamedResource.ResourceFile.FileName,
                                                            PropertyName,
                                                            PropertyName,
                                                            LangText)
                    ' A store record and its original-language text are created only when the ID
                    ' is not in the store yet, so existing entries are left as they are.
                    If prj.TranslationStore.GetStringID(StringId) Is Nothing Then
                        prj.TranslationStore.NewStringID(StringId)
                        prj.StoreText(StringId, prj.OriginalLanguage, LangText, ITranslation.enumTranslationStatus.tsOriginalText)
                    End If
                    node.OriginalText = LangText
                    node.StringId = StringId
                    CType(node, clsLanguageGridRow).IsHidden = False
                    node.IsHiddenBlock = False
                    node.IsVerbatim = False
                    node.FullName = PropertyName
                    node.SortKey = String.Format("{0:D5}_{1:D5}", ssi.InnerLine, ssi.InnerChar)
                    ssi = Nothing
                ElseIf Not hni.ScriptNodes Is Nothing Then
                    Dim NewNodeType1 As enumNodeType = enumNodeType.ntAspScriptStringDisabled
                    Select Case hni.AspNodeType
                        Case enumAspNodeType.Script
                            NewNodeType1 = enumNodeType.ntAspScriptStringDisabled
                        Case enumAspNodeType.ScriptEquals
                            NewNodeType1 = enumNodeType.ntAspScriptEqualsDisabled
                        Case enumAspNodeType.ScriptHash
                            NewNodeType1 = enumNodeType.ntAspScriptHashDisabled
                    End Select
                    AddAspScriptNodes(ComponentNode, hni, foc, NewNodeType1)
                End If

            ' No row is made for a component node, but its children are still visited by the
            ' recursion at the end.
            Case enumAspNodeType.Component

        End Select

        If node IsNot Nothing Then

            ' Resource rows from the script case are already complete. The text, ID and type
            ' handling below applies only to the other row types.
            If newNodeType <> enumNodeType.ntHtmlStringResource Then
                node.OriginalText = hni.Text
                If IsTranslatable(newNodeType) Then
                    ' Without a valid database name, no lookup is done: StringId stays -1 and the
                    ' row cannot be selected.
                    If hni.DatabaseNameValid Then
                        StringId = GetStringIDForProperty(prj, ComponentName, hni.DatabaseName, Selected, Hidden, InProjectDB)
                    Else
                        Selected = False
                    End If
                    ' OldID remembers whether an ID existed before the resource import. When it is
                    ' -1, the import may fill every language. Otherwise it fills only languages
                    ' that are still empty.
                    Dim OldID As Integer = StringId
                    If hni.ResourceKeyPresent Then
                        Dim str As String = hni.Text

                        ' The project-level resource set is read only when there is no ID yet or
                        ' the page has no text. Its value can create the ID and can also stand in
                        ' for the missing page text.
                        If StringId = -1 OrElse String.IsNullOrEmpty(str) Then
                            Dim resourceSet As ResourceSet = prj.Languages.ResourceSet
                            Dim SingleString As String = Nothing
                            If resourceSet IsNot Nothing Then SingleString = GetStringFromResourceSet(resourceSet, hni.ResourceName)
                            ' An ID is created here only if the resource set actually holds the
                            ' key.
                            If StringId = -1 AndAlso SingleString IsNot Nothing Then
                                StringId = modDbUtil.GetOrCreateStringIdForProperty(prj, ComponentName, hni.DatabaseName, hni.ResourceName, SingleString)
                            End If
                            If String.IsNullOrEmpty(str) Then
                                str = SingleString
                            End If
                        End If

                        If StringId <> -1 Then
                            'If we don't have a translation of the original language from the main file,
                            'and there is one in the resource file, save it.
                            If Not String.IsNullOrEmpty(str) Then
                                ' The page or resource text becomes the original-language text if
                                ' the ID is new, or if the store has nothing for the original tag.
                                If OldID = -1 OrElse String.IsNullOrEmpty(GetLangTextForCtrl(prj.TranslationStore, StringId, prj.OriginalIetfTag)) Then
                                    prj.StoreText(StringId, prj.OriginalLanguage, str, ITranslation.enumTranslationStatus.tsOriginalText)
                                End If
                            End If

                            'Add translations from resource files.
                            For Each Culture In prj.Languages
                                ' Cultures without a resource set add nothing.
                                Dim ResourceSet = Culture.ResourceSet
                                If ResourceSet Is Nothing Then Continue For

                                str = GetStringFromResourceSet(ResourceSet, hni.ResourceName)

                                If HasContent(str) Then
                                    ' When the form has a current language set, the resource text
                                    ' for the original culture replaces the row's displayed
                                    ' original text.
                                    If foc.CurrentLanguage IsNot Nothing AndAlso Culture.IetfTag = prj.OriginalIetfTag Then
                                        'When the current form is shown in the designer, use it's language.
                                        node.OriginalText = str
                                    End If
                                    ' Same rule as for the original text: existing store entries
                                    ' are kept, and only an empty language or a new ID is filled.
                                    If OldID = -1 OrElse String.IsNullOrEmpty(GetLangTextForCtrl(prj.TranslationStore, StringId, Culture.IetfTag)) Then
                                        ' Original-language text is stored whatever the state of
                                        ' UnlicensedLimit. Only the imported translations in the
                                        ' Else branch are limited.
                                        If prj.IsOriginalLanguage(Culture) Then
                                            prj.StoreText(StringId, Culture, str, ITranslation.enumTranslationStatus.tsOriginalText)
                                        Else
                                            'Add translations from resource files.
                                            If Not UnlicensedLimit AndAlso prj.StoreText(StringId, Culture, str, ITranslation.enumTranslationStatus.tsImportedLocalization) = ITranslationStore.AddTranslationStatus.Cancelled Then
                                                ' A Cancelled result sets the shared flag and leaves
                                                ' the culture loop. Because the flag is tested
                                                ' first, later imports in this page never call
                                                ' StoreText.
                                                UnlicensedLimit = True
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If

                    ' The Selected flag decides both the node type's enabled flag and the string
                    ' type written back to the parse info, which later decides how the string is
                    ' treated.
                    If Selected Then
                        SetEnabled(newNodeType)
                        hni.StringType = enumHtmlStringType.Translate
                    Else
                        ClearEnabled(newNodeType)
                        ' Hidden only matters for rows that are not selected. A selected row
                        ' always gets the Translate string type.
                        If Hidden Then
                            hni.StringType = enumHtmlStringType.Hidden
                        Else
                            hni.StringType = enumHtmlStringType.Basic
                        End If
                    End If

                    ' Static text keeps no FullName. Other nodes take their DatabaseName as the
                    ' full name when one exists.
                    If hni.AspNodeType <> enumAspNodeType.Text AndAlso Not String.IsNullOrEmpty(hni.DatabaseName) Then
                        node.FullName = hni.DatabaseName
                    End If

                End If
                ' Type, ID and hidden flag are written last, once the enable decision and the
                ' lookup are done.
                node.NodeType = newNodeType
                node.StringId = StringId
                CType(node, clsLanguageGridRow).IsHidden = Hidden
            End If

            ' A disabled translatable row with no page text and no string ID is removed again, so
            ' empty entries do not show in the grid.
            If IsTranslatableDisabled(newNodeType) AndAlso String.IsNullOrEmpty(hni.Text) AndAlso StringId = -1 Then
                ComponentNode.Nodes.Remove(node)
            End If

        End If

        ' Children go to the same ComponentNode, which is what makes the list flat.
        For Each ChildNode As HtmlStringInfo In hni.ChildNodes
            AddAspNodesFlatList(ChildNode, foc, ComponentNode, UnlicensedLimit)
        Next

    End Sub

    ''' <summary>
    ''' Builds the component row for the page whose parse tree is currently in HtmlParser.AspTree,
    ''' so the parser must already have scanned this page. The row is found or created under the
    ''' project's control root and its fields are reset. The UnlicensedLimit flag is created per
    ''' call, so each page scan starts without the limit.
    ''' </summary>
    Private Function AddNodesAfterHtmlScan(foc As clsFormOrControl) As clsLanguageGridRow

        Dim hsi As HtmlStringInfo
        Dim prj As MultiLang.clsProject
        Dim ComponentNode As clsHtmlNode
        Dim ComponentName As String
        Dim Row As HtmlScanResultsCache.HtmlScanResultsRow
        Dim UnlicensedLimit As Boolean = False

        hsi = HtmlParser.AspTree
        prj = foc.MLProject
        ComponentName = foc.InternalName

        ' CreateHtmlNode is the factory for a new row, so the result can be cast to clsHtmlNode.
        ComponentNode = CType(modNewGridsUtil.FindOrCreateEmptyComponentNode(
            prj.RootNodeControls.Nodes,
            ComponentName,
            foc.MainFile,
            AddressOf CreateHtmlNode), clsHtmlNode)

        ComponentNode.Collapse()
        ComponentNode.SortKey = ComponentName
        ' The component row keeps the whole parse tree root as its associated object.
        ComponentNode.AssociatedObject = hsi
        ComponentNode.NodeType = enumNodeType.ntComponent
        ComponentNode.StringId = -1
        CType(ComponentNode, clsLanguageGridRow).IsHidden = False
        ComponentNode.OriginalText = ""
        Select Case foc.UiType
            Case enumFormOrControl.WebPage
                ComponentNode.ImageIndex = enumToolbarImages.tiWebPage
            Case enumFormOrControl.WebControl
                ComponentNode.ImageIndex = enumToolbarImages.tiWebControl
            Case enumFormOrControl.MasterPage
                ComponentNode.ImageIndex = enumToolbarImages.tiMasterPage
            Case Else
                ComponentNode.ImageIndex = enumToolbarImages.tiClosedFolder
        End Select

        ' The current language is restored from the cached scan results before the children are
        ' added. The resource import reads foc.CurrentLanguage to decide which original text to
        ' show.
        Row = prj.GetHtmlScanResults().FindByNodeName(ComponentName)
        If Row IsNot Nothing Then
            If Not Row.IsCurrentLanguageNull Then
                foc.CurrentLanguage = prj.Languages.GetByIetfTag(Row.CurrentLanguage)
            End If
        End If

        For Each hni As HtmlStringInfo In hsi.ChildNodes
            Me.AddAspNodesFlatList(hni, foc, ComponentNode, UnlicensedLimit)
        Next
        Return ComponentNode
    End Function

    ''' <summary>
    ''' Selects a row's source text in the editor. Tag, attribute and component rows use the
    ''' HtmlStringInfo outer span, while script rows use the SubStringInfo outer span. Rows whose
    ''' type is an inferred attribute are ignored.
    ''' </summary>
    Private Sub ShowHtmlLine(ByVal Node As clsLanguageGridRow)

        Dim NewLine As Integer
        Dim name As String
        Dim NodeType As enumNodeType = Node.NodeType

        If Not IsSameBasicType(NodeType, enumNodeType.ntAspInferredAttrib) Then
            If NodeType = enumNodeType.ntComponent OrElse NodeType = enumNodeType.ntChildObject OrElse IsAsp(NodeType) Then

                Dim HtmlStringInfo As HtmlStringInfo = CType(Node.AssociatedObject, HtmlStringInfo)
                ' Nothing can be selected for a row with no outer text.
                If HtmlStringInfo Is Nothing OrElse HtmlStringInfo.OuterText.Length <= 0 Then Exit Sub

                name = Node.ComponentName

                ' The project item is found by component name before validation.
                ' LineNumberCorrectHtml takes Node ByRef and may swap it for a rescanned row,
                ' which is why the associated object is read again afterwards.
                Dim pit As ProjectItem = Node.MLProject.FormsAndControls.GetPitByInternalName(name)

                If Not LineNumberCorrectHtml(Node, True) Then
                    Exit Sub
                End If

                HtmlStringInfo = CType(Node.AssociatedObject, HtmlStringInfo)

                ' An inferred attribute has no span of its own in the file, so its parent tag's
                ' span is selected.
                If HtmlStringInfo.AspNodeType = enumAspNodeType.InferredAttribute Then
                    HtmlStringInfo = HtmlStringInfo.Parent
                End If

                Dim view As Window = pit.Open(EnvDTE.Constants.vsViewKindTextView)
                Dim td As TextDocument = CType(pit.Document.Object(""), TextDocument)
                view.Visible = True
                Try
                    Dim ts As TextSelection = td.Selection
                    ' The selection runs from the end back to the start, which leaves the active
                    ' point at the start of the text.
                    ts.MoveToLineAndOffset(HtmlStringInfo.OuterEnd.Line, HtmlStringInfo.OuterEnd.Column)
                    ts.MoveToLineAndOffset(HtmlStringInfo.OuterPos.Line, HtmlStringInfo.OuterPos.Column, True)
                Catch ex As Exception
                    ' A failed selection is only written to the output pane, and the tool window
                    ' is still shown afterwards.
                    oOutputPane.OutputString("Error calling TextSelection.MoveToLineAndOffset()" & vbCrLf)
                    oOutputPane.OutputString("Line: " & CStr(HtmlStringInfo.LineNumber()) & vbCrLf)
                    oOutputPane.OutputString("Name: " & name & vbCrLf)
                    oOutputPane.OutputString(ex.GetType().ToString() & vbCrLf)
                    oOutputPane.OutputString(ex.Message & vbCrLf)
                    oOutputPane.OutputString(ex.StackTrace & vbCrLf)
                End Try

                ShowToolWindow()

            ElseIf IsAspScript(NodeType) Then

                ' Script rows carry a SubStringInfo, and an empty one ends the call.
                Dim ssi As SubStringInfo = CType(Node.AssociatedObject, SubStringInfo)
                If ssi Is Nothing Then Return

                name = Node.ComponentName
                Dim pit As ProjectItem = Node.MLProject.FormsAndControls.GetPitByInternalName(name)
                If Not LineNumberCorrectHtml(Node, True) Then Return
                ssi = CType(Node.AssociatedObject, SubStringInfo)

                NewLine = ssi.InnerLine

                Dim view As Window = pit.Open(EnvDTE.Constants.vsViewKindTextView)
                Dim td As TextDocument = CType(pit.Document.Object(""), TextDocument)
                view.Visible = True

                Dim ts As TextSelection = td.Selection
                ts.MoveToLineAndOffset(ssi.OuterEndLine, ssi.OuterEndChar)
                ts.MoveToLineAndOffset(ssi.OuterLine, ssi.OuterChar, True)

                ShowToolWindow()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Selects a XAML row's text using the positions that XamlParser.GetLineAndColumn returns.
    ''' Nothing happens if no positions are found or the component is unknown, and errors during
    ''' selection are swallowed.
    ''' </summary>
    Private Sub ShowXamlLine(ByVal Node As clsLanguageGridRow)

        Dim Line As Integer
        Dim Column As Integer
        Dim EndLine As Integer
        Dim EndColumn As Integer
        Dim Length As Integer
        Dim ComponentName As String

        Dim prj As MultiLang.clsProject = Node.MLProject

        If Not XamlParser.GetLineAndColumn(Node, Line, Column, EndLine, EndColumn, Length) Then
            Return
        End If

        ComponentName = Node.ComponentName
        Dim dc As MultiLang.clsFormOrControl = prj.FormsAndControls.FindByInternalName(ComponentName)
        If dc Is Nothing Then Return
        Dim pit As EnvDTE.ProjectItem = dc.MainPit

        Dim WasOpen As Boolean = pit.IsOpen(EnvDTE.Constants.vsViewKindTextView)

        Dim view As Window = pit.Open(EnvDTE.Constants.vsViewKindTextView)
        Dim td As TextDocument = CType(pit.Document.Object(""), TextDocument)
        Try
            view.Activate()
            Dim ts As TextSelection = td.Selection
            ts.MoveToLineAndOffset(Line, Column)
            ' A negative Length means the end is given as a line and column. Otherwise the
            ' selection is extended by Length characters from the start.
            If Length < 0 Then
                ts.MoveToLineAndOffset(EndLine, EndColumn, True)
            Else
                ts.CharRight(True, Length)
            End If
            ts = Nothing
            ShowToolWindow()

        Catch ex As System.Exception
            'the form isn't ready to jump to this point -maybe not yet converted to xaml?
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the row's stored positions still match the document, or when its type
    ''' needs no check. Non-translatable and inferred rows pass at once. On a mismatch, the file is
    ''' rescanned, and if exactly one rescanned row matches, Node is replaced through ByRef and,
    ''' when Reselect is set, becomes the only selected grid row.
    ''' </summary>
    Private Function LineNumberCorrectHtml(ByRef Node As clsLanguageGridRow, ByVal Reselect As Boolean) As Boolean

        Dim ep As EditPoint = Nothing
        Dim LineTxt As String = String.Empty
        Dim InfoText As String = String.Empty
        Dim ComponentName As String = Nothing
        Dim Form As clsFormOrControl = Nothing
        Dim VsProjItem As ProjectItem = Nothing
        Dim PropertyName As String = Nothing
        Dim ssi As SubStringInfo = Nothing
        Dim hsi As HtmlStringInfo = Nothing
        Dim ok As Boolean = False
        Dim NodeType As enumNodeType = Node.NodeType

        Select Case NodeType
            Case enumNodeType.ntUndefined
                ok = False
            Case Else
                If IsNotTranslatable(NodeType) Then
                    ok = True
                ElseIf IsSameBasicType(NodeType, enumNodeType.ntAspInferredAttrib) OrElse IsSameBasicType(NodeType, enumNodeType.ntAspTagInferredText) Then
                    ok = True
                End If
        End Select

        If Not ok Then
            ' ntUndefined (the document node) and ASP rows carry an HtmlStringInfo, while script
            ' rows carry a SubStringInfo. An ASP row with empty outer text passes unchecked.
            If NodeType = enumNodeType.ntUndefined OrElse IsAsp(NodeType) Then
                hsi = CType(Node.AssociatedObject, HtmlStringInfo)
            ElseIf IsAspScript(NodeType) Then
                ssi = CType(Node.AssociatedObject, SubStringInfo)
            End If

            If NodeType = enumNodeType.ntUndefined OrElse IsAsp(NodeType) Then
                If hsi.OuterText.Length = 0 Then ok = True
            End If

        End If

        If Not ok Then
            ComponentName = Node.ComponentName
            Form = Node.MLProject.FormsAndControls.FindByInternalName(ComponentName)
            If Form IsNot Nothing Then

                VsProjItem = Form.MainPit()
                If VsProjItem Is Nothing Then
                    ' A known component without a project item is treated as an error rather than
                    ' as a failed check.
                    Throw New ApplicationException(String.Format("Failed to get ProjectItem for Component {0} in LineNumberCorrectHtml", ComponentName))
                End If

                Using tvw As New TextViewWrapper(VsProjItem, False)

                    If NodeType = enumNodeType.ntUndefined OrElse IsAsp(NodeType) Then
                        InfoText = hsi.OuterText
                        PropertyName = hsi.DatabaseName
                        Try
                            ' Reads exactly OuterTextCharacterCount characters from the stored
                            ' line and column. Any exception, such as a position beyond the end of
                            ' the document, gives an empty string and so a mismatch.
                            LineTxt = tvw.EditPointAtLineAndOffset(hsi.LineNumber, hsi.ColumnNumber).GetText(hsi.OuterTextCharacterCount)
                        Catch ex As Exception
                            LineTxt = String.Empty
                        End Try
                        If LineTxt <> InfoText Then
                            ok = False
                        ElseIf NodeType = enumNodeType.ntUndefined Then
                            'document node - ok.
                            ok = True
                        ElseIf hsi.InnerPos.AbsoluteOffset >= hsi.OuterPos.AbsoluteOffset AndAlso hsi.InnerPos.AbsoluteOffset < hsi.OuterEnd.AbsoluteOffset Then
                            'Static text, but InnerPos is inside the outer text. ok.
                            ok = True
                        Else
                            'static html node - check original string
                            LineTxt = tvw.EditPointAtLineAndOffset(hsi.InnerPos.Line, hsi.InnerPos.Column).GetText(hsi.InnerLen)
                            ' When the inner span lies outside the outer text, the inner text read
                            ' from the file must also equal the row's OriginalText.
                            If LineTxt <> Node.OriginalText Then
                                ok = False
                            Else
                                ok = True
                            End If
                        End If
                    ElseIf IsAspScript(NodeType) Then
                        ' A script row passes only if the text between its stored outer start and
                        ' end is unchanged.
                        InfoText = ssi.OuterText
                        Try
                            Dim ep1 As EditPoint = tvw.EditPointAtLineAndOffset(ssi.OuterLine, ssi.OuterChar)
                            ep = tvw.EditPointAtLineAndOffset(ssi.OuterEndLine, ssi.OuterEndChar)
                            LineTxt = ep1.GetText(ep)
                        Catch ex As Exception
                            LineTxt = String.Empty
                        End Try
                        If LineTxt = InfoText Then
                            ok = True
                        End If

                    Else
                        'unhandled, ok = false
                    End If

                End Using

            End If
        End If

        If Not ok Then

            'Rescan the file in case the user has rearranged the file

            hsi = Nothing
            ' Both are cleared so the matching loop can reuse them for rescanned rows.
            ssi = Nothing

            'Replace the incorrect node with the re-scanned node
            Dim RescannedNode As clsLanguageGridRow = RescanSingleHtmlFile(Form, enumProgress.WithoutProgress)
            ' The first matching rescanned row is kept, and MatchingNodeCount counts every match,
            ' so the row is replaced only when the match is unique.
            Dim RescannedNodesAfterRescan As clsLanguageGridRow = Nothing
            Dim MatchingNodeCount As Integer = 0

            ' For the document node, the rescanned component row is the match.
            If NodeType = enumNodeType.ntUndefined Then
                'We have a single source page node
                RescannedNodesAfterRescan = RescannedNode
                MatchingNodeCount = 1
            Else
                Dim TranslatableNodes As New List(Of clsLanguageGridRow)
                GetTranslatableNodes(RescannedNode.Nodes, TranslatableNodes)
                For Each node2 In TranslatableNodes
                    If IsSameBasicType(node2.NodeType, NodeType) Then
                        If IsAsp(NodeType) Then
                            hsi = CType(node2.AssociatedObject, HtmlStringInfo)
                            ' When both sides have a database name, rows are matched by name.
                            ' Otherwise they are matched by outer text. For example, two identical
                            ' unnamed tags give a count of 2, and the row is not replaced.
                            If PropertyName IsNot Nothing AndAlso hsi.DatabaseName IsNot Nothing Then
                                If hsi.DatabaseName = PropertyName Then
                                    If RescannedNodesAfterRescan Is Nothing Then RescannedNodesAfterRescan = node2
                                    MatchingNodeCount += 1
                                End If
                            ElseIf hsi.OuterText = InfoText Then
                                If RescannedNodesAfterRescan Is Nothing Then RescannedNodesAfterRescan = node2
                                MatchingNodeCount += 1
                            End If
                        ElseIf IsAspScript(NodeType) Then
                            ssi = CType(node2.AssociatedObject, SubStringInfo)
                            If ssi.OuterText = InfoText Then
                                If RescannedNodesAfterRescan Is Nothing Then RescannedNodesAfterRescan = node2
                                MatchingNodeCount += 1
                            End If
                        End If
                    End If
                Next
            End If
            ' When there are no matches or several, ok stays False and Node is left as it was.
            If MatchingNodeCount = 1 Then
                ok = True
                Node = RescannedNodesAfterRescan
                If Reselect Then
                    Me.tgvControls.ClearSelection()
                    Node.Selected = True
                End If
            End If
        End If

        Return ok
    End Function

    ''' <summary>
    ''' Checks many rows of one component against an already open view. It stops at the first
    ''' mismatch, then rescans once and repairs the list in place. Unlike LineNumberCorrectHtml, it
    ''' returns True when a mismatch was found and the list was changed.
    ''' </summary>
    Private Function LineNumberCorrectHtmlMultiple(Nodes As List(Of clsLanguageGridRow),
                                                  CompName As String,
                                                  ViewWrapper As TextViewWrapper,
                                                  foc As clsFormOrControl,
                                                  Optional Reselect As Boolean = True) As Boolean

        Dim Textline As String
        Dim ssi As SubStringInfo
        Dim hsi As HtmlStringInfo
        Dim incorrect As Boolean = False

        Dim prj As clsProject = foc.MLProject

        For Each node As clsLanguageGridRow In Nodes
            ' During the check, rows from other projects or components are skipped.
            If node.MLProject Is prj AndAlso node.ComponentName = CompName Then
                If IsAsp(node.NodeType) Then
                    ' Inferred rows have no fixed span of their own, so they are not checked.
                    If IsSameBasicType(node.NodeType, enumNodeType.ntAspInferredAttrib) OrElse IsSameBasicType(node.NodeType, enumNodeType.ntAspTagInferredText) Then
                        Continue For
                    End If
                    hsi = CType(node.AssociatedObject, HtmlStringInfo)
                    Textline = String.Empty
                    Try
                        Dim ep As EditPoint

                        ep = ViewWrapper.EditPointAtLineAndOffset(hsi.LineNumber, hsi.ColumnNumber)
                        Dim LineTxt As String = ep.GetText(hsi.OuterTextCharacterCount)
                        If LineTxt <> hsi.OuterText Then
                            incorrect = True
                        ElseIf hsi.InnerPos.AbsoluteOffset < hsi.OuterPos.AbsoluteOffset OrElse hsi.InnerPos.AbsoluteOffset >= hsi.OuterEnd.AbsoluteOffset Then
                            'Ok if attribute is in tag, or static text.
                            'Also not ok if precense of resource key has been changed.
                            ep = ViewWrapper.EditPointAtLineAndOffset(hsi.InnerPos.Line, hsi.InnerPos.Column)
                            LineTxt = ep.GetText(hsi.InnerLen)
                            If LineTxt <> hsi.OriginalText Then
                                incorrect = True
                            End If
                        End If

                    Catch ex As System.Exception
                        ' Any failure to read the document counts as a mismatch.
                        incorrect = True
                    End Try
                    If incorrect Then
                        Log(String.Format("Line number incorrect in {0}", CompName))
                        Exit For
                    End If

                ElseIf IsAspScript(node.NodeType) Then

                    ssi = CType(node.AssociatedObject, SubStringInfo)

                    Dim OriginalString As String = ssi.OuterText
                    Dim FileString As String = String.Empty
                    Try
                        Dim ep As EditPoint
                        Dim ep2 As EditPoint
                        ep = ViewWrapper.EditPointAtLineAndOffset(ssi.OuterLine, ssi.OuterChar)
                        ep2 = ViewWrapper.EditPointAtLineAndOffset(ssi.OuterEndLine, ssi.OuterEndChar)
                        FileString = ep.GetText(ep2)
                        If FileString <> OriginalString Then
                            incorrect = True
                        End If

                        If Not incorrect Then
                            ' For "=" and "#" script rows on a hidden line, the hide marker span
                            ' must still match RegExServerSideMlHide.
                            If node.NodeType = enumNodeType.ntAspScriptEqualsDisabled OrElse node.NodeType = enumNodeType.ntAspScriptHashDisabled Then
                                If ssi.IsHiddenLine Then
                                    ep = ViewWrapper.EditPointAtLineAndOffset(ssi.MlHidePos.Line, ssi.MlHidePos.Column)
                                    ep2 = ViewWrapper.EditPointAtLineAndOffset(ssi.MlHideEnd.Line, ssi.MlHideEnd.Column)
                                    FileString = ep.GetText(ep2)
                                    If Not Me.RegExServerSideMlHide.IsMatch(FileString) Then
                                        incorrect = True
                                    End If
                                End If
                            End If

                        End If

                    Catch ex As System.Exception
                        incorrect = True
                    End Try


                End If
            End If
            ' A single mismatch is enough to rescan, so the remaining rows are not checked.
            If incorrect Then Exit For
        Next

        If incorrect Then
            Dim rescannedNode As clsLanguageGridRow = RescanSingleHtmlFile(foc, enumProgress.WithoutProgress)
            Dim TranslatableNodes As New List(Of clsLanguageGridRow)
            GetTranslatableNodes(rescannedNode.Nodes, TranslatableNodes)

            Log(String.Format("Examining {0} selected nodes", Nodes.Count))

            ' Walks backwards so that RemoveAt and Insert at NodeIndex do not shift entries not
            ' yet visited.
            For NodeIndex As Integer = Nodes.Count - 1 To 0 Step -1
                Dim originalNode As clsLanguageGridRow = Nodes(NodeIndex)
                Dim NodeType As enumNodeType = originalNode.NodeType
                Dim RescannedNodesAfterRescan As clsLanguageGridRow = Nothing
                Dim MatchingNodeCount As Integer = 0
                If originalNode.ComponentName = CompName Then
                    If IsAsp(NodeType) Then
                        Dim hsiOriginal As HtmlStringInfo = CType(originalNode.AssociatedObject, HtmlStringInfo)
                        Dim hsirescanned As HtmlStringInfo = Nothing
                        Dim OriginalFileString As String = hsiOriginal.OuterText
                        Dim PropertyName As String = hsiOriginal.DatabaseName
                        ' Uses the same name-or-outer-text matching as LineNumberCorrectHtml.
                        For Each rescannedNode In TranslatableNodes
                            If IsSameBasicType(rescannedNode.NodeType, NodeType) Then
                                hsirescanned = CType(rescannedNode.AssociatedObject, HtmlStringInfo)
                                If PropertyName IsNot Nothing AndAlso hsirescanned.DatabaseName IsNot Nothing Then
                                    If hsirescanned.DatabaseName = PropertyName Then
                                        If RescannedNodesAfterRescan Is Nothing Then RescannedNodesAfterRescan = rescannedNode
                                        MatchingNodeCount += 1
                                    End If
                                ElseIf hsirescanned.OuterText = OriginalFileString Then
                                    If RescannedNodesAfterRescan Is Nothing Then RescannedNodesAfterRescan = rescannedNode
                                    MatchingNodeCount += 1
                                End If
                            End If
                        Next
                    ElseIf IsAspScript(NodeType) Then
                        Dim ssiOriginal As SubStringInfo = CType(originalNode.AssociatedObject, SubStringInfo)
                        Dim ssiRescanned As SubStringInfo = Nothing
                        Dim OriginalFileString As String = ssiOriginal.OuterText
                        For Each rescannedNode In TranslatableNodes
                            If IsSameBasicType(rescannedNode.NodeType, NodeType) Then
                                ssiRescanned = CType(rescannedNode.AssociatedObject, SubStringInfo)
                                If ssiRescanned.OuterText = OriginalFileString Then
                                    If RescannedNodesAfterRescan Is Nothing Then
                                        RescannedNodesAfterRescan = rescannedNode
                                        ' A new closest candidate resets the count, so earlier,
                                        ' farther matches no longer make the result ambiguous.
                                        MatchingNodeCount = 1
                                    Else
                                        'They can't all be at the same location, but we could have several copies of the
                                        'equivalent ASP statement used for separate ML statements - in this case pick the
                                        'nearest one, and run checks to see which one is nearest, if 2 are the same we don't know.
                                        Dim ssiClosest As SubStringInfo = CType(RescannedNodesAfterRescan.AssociatedObject, SubStringInfo)
                                        Dim ClosestDistanceDown As Integer = Math.Abs(ssiClosest.OuterLine - ssiOriginal.OuterLine)
                                        Dim NewRowDistanceDown As Integer = Math.Abs(ssiRescanned.OuterLine - ssiOriginal.OuterLine)
                                        If NewRowDistanceDown < ClosestDistanceDown Then
                                            RescannedNodesAfterRescan = rescannedNode
                                            MatchingNodeCount = 1
                                        ElseIf NewRowDistanceDown = ClosestDistanceDown Then
                                            Dim ClosestDistanceAcross As Integer = Math.Abs(ssiClosest.OuterChar - ssiOriginal.OuterChar)
                                            Dim NewRowDistanceAcross As Integer = Math.Abs(ssiRescanned.OuterChar - ssiOriginal.OuterChar)
                                            If NewRowDistanceAcross < ClosestDistanceAcross Then
                                                RescannedNodesAfterRescan = rescannedNode
                                                MatchingNodeCount = 1
                                            ElseIf NewRowDistanceAcross = ClosestDistanceAcross Then
                                                MatchingNodeCount += 1
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Else
                        'Currently all other nodes have a textmap
                    End If

                    ' Every row of this component is taken out. A row goes back only if it has a
                    ' unique match, so rows of other types, which find no match, drop out too.
                    Nodes.RemoveAt(NodeIndex)
                    If MatchingNodeCount = 1 Then
                        Log(String.Format("Replacing node {0} with node {1}", originalNode.Name, RescannedNodesAfterRescan.Name))
                        'If the node is a rescan, replace the node with that from the scan
                        Nodes.Insert(NodeIndex, RescannedNodesAfterRescan)
                        ' The replacement row is selected only when Reselect is set. The original
                        ' row is not deselected here.
                        If Reselect Then RescannedNodesAfterRescan.Selected = True
                    Else
                        Log(String.Format("Removing node {0}, {1} potential matches found.", originalNode.Name, MatchingNodeCount))
                    End If
                End If

            Next


        End If
        ' True tells the caller that the list now holds rescanned rows and fewer entries.
        Return incorrect

    End Function

    ''' <summary>
    ''' Sets or clears the hidden state of an HTML row. The state is copied to the parse info's
    ''' string type and saved to the project's property store, and the grid cell is redrawn.
    ''' </summary>
    Private Sub SetHiddenHtmlState(ByVal Node As clsLanguageGridRow, ByVal NewHiddenState As Boolean)

        Dim hsi As HtmlStringInfo = CType(Node.AssociatedObject, HtmlStringInfo)
        Dim prj As clsProject = Node.MLProject

        'Changing hidden state in the node is not permitted for a disabled node
        If NewHiddenState AndAlso IsEnabled(Node.NodeType) Then
            ' Unhiding is always allowed, but hiding an enabled (selected) row is refused and
            ' reported.
            oOutputPane.OutputString(String.Format(MLString.ml_string(1367, "Attempt to hide selected string: {0}"), hsi.ResourceName))
            Exit Sub
        End If

        Node.IsHidden = NewHiddenState

        If NewHiddenState Then
            hsi.StringType = enumHtmlStringType.Hidden
        Else
            hsi.StringType = enumHtmlStringType.Basic
        End If

        ' Only rows with a database name are saved. If no property exists yet, one is added with
        ' string ID -1, not selected, and the requested hidden state.
        If hsi.DatabaseName IsNot Nothing Then

            Dim prop As IControlProperty = prj.ProjectInfo.FindProperty(Node.ComponentName, hsi.DatabaseName)
            If prop Is Nothing Then
                'True if a node has been added since the last scan
                prop = prj.ProjectInfo.AddProperty(Node.ComponentName, hsi.DatabaseName, -1, False, hsi.ResourceName, NewHiddenState)
            Else
                prj.ProjectInfo.SetHidden(prop, NewHiddenState)
            End If
            prj.ProjectInfo.SaveProperty(prop)
        End If

        ' Only rows that currently have a virtual index in the grid are repainted, and only cell 0
        ' of that row.
        If Node.VirtualIndex >= 0 Then
            Me.tgvControls.InvalidateCell(0, Node.VirtualIndex)
        End If

    End Sub

End Class
