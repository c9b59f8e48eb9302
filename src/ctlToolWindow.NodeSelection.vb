' Turns localization on or off for rows of the tool window's grid and writes the change into the
' project's records and, for web pages, into the page source.
' SelectOrDeselectControlsNodesAllProjects and SelectOrDeselectResourceNodes split the rows by
' project. Web projects go to SelectOrDeselectHtmlNodes, which works page by page and passes each
' row to one of four per-row core routines. Other projects go to SelectOrDeselectControlsNodes.
' Every bulk routine sets BulkUpdate on the translation store and ProjectInfo inside Try/Finally
' and saves properties inside that block. StoreDirtyResources is called only after the flags are
' reset; when a new StringID is needed, the code first reuses the ID of an identical text and
' refuses to create one if the store is read-only.
#Region "Imports statements"

Option Strict On
Option Explicit On
Option Infer Off

Imports System.Diagnostics

Imports EnvDTE
Imports EnvDTE80

Imports VB = Microsoft.VisualBasic
Imports System.Resources
Imports System.Globalization
Imports System.Threading
Imports TreeGridViewVirtual

Imports MultiLangUtil
Imports Wintellect.PowerCollections
Imports System.IO
Imports System.Text.RegularExpressions

Imports Microsoft.Win32
Imports Microsoft.VisualStudio.Shell.Interop
Imports Microsoft.VisualStudio.Shell

#End Region

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

#Region "Windows - Web Forms Compatibility: Control Scan filter"

#End Region

#Region "SelectOrDeselectHtmlNodeCore"

    ''' <summary>
    ''' Switches one HTML string row between translated and plain text. The only False return is
    ''' when a new StringID is needed and the translation store is read-only. It returns True in
    ''' every other case, including when NewState already matches the row's state and nothing is
    ''' done.
    ''' </summary>
    Private Function SelectOrDeselectHtmlNodeCore(ByVal NewState As Boolean, _
                                                  ByVal Node As clsLanguageGridRow, _
                                                  ByVal ViewWrapper As TextViewWrapper, _
                                                  ByVal foc As clsFormOrControl) As Boolean
        ' The row's associated object must be an HtmlStringInfo; CType throws for any other type.
        Dim StringInfo As HtmlStringInfo = CType(Node.AssociatedObject, HtmlStringInfo)
        Dim NodeType As enumNodeType = Node.NodeType
        Dim NewStringId As Boolean = False
        Dim StringId As Integer = Node.StringId
        ' The current state comes from the node type, and the comparison below skips all work when
        ' it already equals NewState.
        Dim OldState As Boolean = IsEnabled(Node.NodeType)
        Dim MLProject As clsProject = Node.MLProject

        If NewState <> OldState Then
            If NewState Then
                ' The text comes from the HtmlStringInfo, unlike the script and plain-text
                ' routines, which use Node.OriginalText.
                Dim OriginalText As String = StringInfo.Text
                ' GetExistingStringIdForText gives -1 when no stored text matches, so identical
                ' texts share one StringID.
                StringId = GetExistingStringIdForText(MLProject, OriginalText)
                If StringId = -1 Then
                    If MLProject.TranslationStore.IsReadOnly Then
                        clsMessage.ShowMessage(ml_string(272, "Project database is Read-Only.") & vbCrLf & _
                                               ml_string(273, "A new StringID cannot be created"), _
                                               MessageBoxButtons.OK, MessageBoxIcon.Asterisk, _
                                               MessageBoxDefaultButton.Button1)
                        Return False
                    End If
                    ' NewStringId stays False when no original language is defined, so a fresh ID
                    ' without stored text does not start the global database scan below.
                    StringId = MLProject.GetNewStringIDValue(Nothing)
                    If MLProject.OriginalLanguageDefined Then
                        MLProject.StoreText(StringId, MLProject.OriginalLanguage, OriginalText, _
                                            ITranslation.enumTranslationStatus.tsOriginalText)
                        NewStringId = True
                    End If
                End If
                Node.Enabled = True
                StringInfo.StringType = enumHtmlStringType.Translate
                ' The meta resource key is written into the page only once the StringID is known,
                ' so the read-only check above returns with the node and the page unchanged.
                InsertMetaResourceKeyEx(Node, False, ViewWrapper)
                ' Only rows whose basic type matches ntHtmlStringEnabled get the resource name as
                ' display name; other ASP row types keep their name.
                If IsSameBasicType(NodeType, enumNodeType.ntHtmlStringEnabled) Then
                    Node.Name = StringInfo.ResourceName
                End If
                ' StringId here is either an ID shared with other rows having the same text or the
                ' one just created.
                Node.StringId = StringId

                If NewStringId AndAlso AddInSettings.GlobalDBAlwaysScan Then
                    FindGlobalTextsNewStringID(Node)
                End If

                ' Selecting a hidden row makes it visible again.
                If Node.IsHidden Then
                    SetHiddenHtmlState(Node, False)
                End If
            Else
                Node.Enabled = False
                StringInfo.StringType = enumHtmlStringType.Basic
                ' On deselect the row's StringId is left unchanged and the local StringId keeps
                ' the old ID. The dirty loop below therefore marks every language that had a
                ' translation for it.
                RemoveMetaResourceKeyEx(Node, ViewWrapper)
                If IsSameBasicType(NodeType, enumNodeType.ntHtmlStringEnabled) Then
                    Node.Name = ml_string(1057, "Static text")
                End If

                ' The StringID is offered for removal from the store only when the row has no
                ' original text.
                If NewState = False AndAlso Node.OriginalText.Length = 0 Then
                    RemoveStringIdIfUnused(Node.MLProject.TranslationStore, StringId, True)
                End If
            End If

            ' Update StringId in ProjectInfo.xml
            If Not StringInfo.DatabaseName Is Nothing Then
                ' The ProjectInfo record is keyed by page name and DatabaseName. A new record
                ' starts with StringID -1 and gets its final value just below, so both branches
                ' end with the same selected flag and ID.
                Dim Property1 As IControlProperty = MLProject.ProjectInfo.FindProperty(Node.ComponentName, StringInfo.DatabaseName)
                If Property1 Is Nothing Then
                    Property1 = MLProject.ProjectInfo.AddProperty( _
                        Node.ComponentName, StringInfo.DatabaseName, _
                        -1, NewState, StringInfo.ResourceName, False)
                Else
                    MLProject.ProjectInfo.SetSelected(Property1, NewState)
                End If

                If NewState Then
                    ' On select Node.StringId equals the local StringId, since it was assigned
                    ' above.
                    MLProject.ProjectInfo.SetStringID(Property1, Node.StringId)
                Else
                    MLProject.ProjectInfo.SetStringID(Property1, -1)
                End If
            End If

            ' Dirty flag for each Language
            For Each Translation As ITranslation In MLProject.TranslationStore.TranslationsForID(StringId)
                foc.SetDirtyLanguage(Translation.IetfTag)
            Next

            Node.InvalidateRow()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Same select/deselect flow for a string inside server script, but the result is written back
    ''' as a rebuilt source expression. ImportNamespaceRequired is ByRef and is only ever set to
    ''' True here, so the caller can gather it over all rows of a page and add the import once. With
    ''' a read-only store and no matching text it returns with page and row unchanged.
    ''' </summary>
    Private Sub SelectOrDeselectAspScriptNodeCore(ByVal NewState As Boolean, _
                                                  ByVal Node As clsLanguageGridRow, _
                                                  ByVal ViewWrapper As TextViewWrapper, _
                                                  ByRef ImportNamespaceRequired As Boolean)
        Dim StringInfo As SubStringInfo = CType(Node.AssociatedObject, SubStringInfo)
        Dim NewStringId As Boolean = False
        Dim StringId As Integer = Node.StringId
        Dim OldState As Boolean = IsEnabled(Node.NodeType)
        Dim OuterString As String = Nothing
        Dim MLProject As clsProject = Node.MLProject
        Dim ResourceName As String = Nothing

        If NewState <> OldState Then
            If NewState Then
                Dim OriginalText As String = Node.OriginalText
                StringId = GetExistingStringIdForText(MLProject, OriginalText)
                If StringId = -1 Then
                    If MLProject.TranslationStore.IsReadOnly Then
                        clsMessage.ShowMessage(ml_string(272, "Project database is Read-Only.") & vbCrLf & _
                                               ml_string(273, "A new StringID cannot be created"), _
                                               MessageBoxButtons.OK, MessageBoxIcon.Asterisk, _
                                               MessageBoxDefaultButton.Button1)
                        Return
                    End If
                    StringId = MLProject.GetNewStringIDValue(Nothing)
                    If MLProject.OriginalLanguageDefined Then
                        MLProject.StoreText(StringId, MLProject.OriginalLanguage, OriginalText, _
                                            ITranslation.enumTranslationStatus.tsOriginalText)
                        NewStringId = True
                    End If
                End If

                Node.Enabled = True
                ' Both the row and the StringInfo carry the ID, because the outer expression below
                ' is built from the StringInfo.
                Node.StringId = StringId
                StringInfo.StringID = StringId

                If NewStringId AndAlso AddInSettings.GlobalDBAlwaysScan Then
                    FindGlobalTextsNewStringID(Node)
                End If

                ' Three exclusive outcomes follow. JavaScript strings mark the project as using
                ' JavaScript, and the caller then adds a module. Projects with named-resource
                ' support flag the node type as a named resource. All others need the namespace
                ' import.
                If StringInfo.ProgrammingLanguage = enumProgrammingLanguage.clJavascript Then
                    MLProject.UsesJavaScript = True
                    ClearNamedResource(Node.NodeType)
                ElseIf MLProject.SourceCodeSupport = enumSourceCodeSupport.NamedResources Then
                    SetNamedResource(Node.NodeType)
                Else
                    ImportNamespaceRequired = True
                    ClearNamedResource(Node.NodeType)
                End If
            Else
                ' Deselect writes -1 to the row and the StringInfo, so the expression rebuilt
                ' below carries no StringID.
                StringId = -1
                If IsNamedResourceEnabled(Node.NodeType) Then
                    ' The name is taken before the row is disabled. It is used after the ID is
                    ' cleared, to drop the named resource when nothing else refers to it.
                    ResourceName = Node.FullName
                End If

                Node.Enabled = False
                Node.StringId = StringId
                StringInfo.StringID = StringId

                If NewState = False AndAlso Node.OriginalText.Length = 0 Then
                    RemoveStringIdIfUnused(Node.MLProject.TranslationStore, StringId, True)
                End If

                If Not String.IsNullOrEmpty(ResourceName) Then
                    RemoveNamedResourceIfUnused(Node.MLProject, ResourceName)
                End If
            End If

            ' The outer text follows the node type as it stands after the branch above. With named
            ' resources it is the namespace-prefixed resource name, and FullName is updated to the
            ' bare name. Otherwise StringInfo builds it for the project's programming language.
            If IsNamedResourceEnabled(Node.NodeType) Then
                ResourceName = CStr(MLProject.GetOrFabricateResourceName(StringId, Node.OriginalText))
                OuterString = CStr(MLProject.PrefixNamespaceForNamedResources(ResourceName, False))
                Node.FullName = ResourceName
            Else
                OuterString = StringInfo.FabricateOuterString(MLProject.ProgrammingLanguage)
            End If

            ' The rebuilt text replaces the script string in the page for both select and
            ' deselect.
            InsertAspScriptOuterString(ViewWrapper, StringInfo, OuterString, True)
        End If
    End Sub

    ''' <summary>
    ''' Turns a plain HTML text into a &lt;%=...%&gt; expression that reads a named resource; the
    ''' caller uses this only when selecting and the project's plain HTML localization uses global
    ''' resources. The StringID is reused or created as in the other core routines, and the resource
    ''' name is derived from it. If the prefixed name is "Res.Hello", the page text becomes
    ''' "&lt;%=Res.Hello%&gt;".
    ''' </summary>
    Private Sub SelectHtmlTextCore(ByVal Node As clsLanguageGridRow, ByVal ViewWrapper As TextViewWrapper)
        Dim StringInfo As HtmlStringInfo = CType(Node.AssociatedObject, HtmlStringInfo)
        Dim MLProject As clsProject = Node.MLProject
        Dim NewStringId As Boolean = False

        Dim OriginalText As String = Node.OriginalText
        Dim StringId As Integer = GetExistingStringIdForText(MLProject, OriginalText)
        If StringId = -1 Then
            If MLProject.TranslationStore.IsReadOnly Then
                clsMessage.ShowMessage(ml_string(272, "Project database is Read-Only.") & vbCrLf & _
                                       ml_string(273, "A new StringID cannot be created"), _
                                       MessageBoxButtons.OK, MessageBoxIcon.Asterisk, _
                                       MessageBoxDefaultButton.Button1)
                Return
            End If
            StringId = MLProject.GetNewStringIDValue(Nothing)
            If MLProject.OriginalLanguageDefined Then
                MLProject.StoreText(StringId, MLProject.OriginalLanguage, OriginalText, _
                                    ITranslation.enumTranslationStatus.tsOriginalText)
                NewStringId = True
            End If
        End If

        Dim ResourceName As String = Nothing
        ResourceName = CStr(MLProject.GetOrFabricateResourceName(StringId, Node.OriginalText))
        Dim FullResourceName As String = CStr(MLProject.PrefixNamespaceForNamedResources(ResourceName, False))
        Dim NewText As String = String.Format("<%={0}%>", FullResourceName)

        ' Line/column positions come from the earlier page scan. EditPoints for both ends are
        ' created before any edit, so the end point moves with the inserted text.
        ViewWrapper.EnsureHtmlVisible()
        Dim StartPos As PosLineCol = StringInfo.InnerPos
        Dim EndPos As PosLineCol = StringInfo.InnerEnd
        Dim StartEditPoint As EditPoint = ViewWrapper.EditPointAtLineAndOffset(StartPos.Line, StartPos.Column)
        Dim EndEditPoint As EditPoint = ViewWrapper.EditPointAtLineAndOffset(EndPos.Line, EndPos.Column)

        ' An empty OuterText means there is no tag to replace, so the expression is inserted at
        ' the end position; otherwise the inner range is replaced.
        If StringInfo.OuterText.Length = 0 Then
            ViewWrapper.Insert(EndEditPoint, NewText)
        Else
            ViewWrapper.ReplaceText(StartEditPoint, EndEditPoint, NewText, 0)
        End If

        ' Only the end is read back from its EditPoint; the edit starts at StartPos, which
        ' therefore stays valid. The tag range now spans the whole expression.
        EndPos = New PosLineCol(EndEditPoint.AbsoluteCharOffset, EndEditPoint.Line, EndEditPoint.LineCharOffset)
        StringInfo.SetTagPositionAndText(StartPos, EndPos, NewText)

        ' Inner text without "<%=" and "%>"
        StartPos.AbsoluteOffset += 3
        StartPos.Column += 3
        EndPos.AbsoluteOffset -= 2
        EndPos.Column -= 2
        StringInfo.SetInnerPositionAndText(StartPos, EndPos, FullResourceName)

        ' Type, ID and name switch to the resource form, so a later deselect of this row goes
        ' through DeselectHtmlResourceCore.
        Node.NodeType = enumNodeType.ntHtmlStringResource
        Node.StringId = StringId
        Node.FullName = ResourceName
        StringInfo.ConvertToHtmlResource()

        If NewStringId AndAlso AddInSettings.GlobalDBAlwaysScan Then
            FindGlobalTextsNewStringID(Node)
        End If

        Node.InvalidateRow()
    End Sub

    ''' <summary>
    ''' Reverses SelectHtmlTextCore by replacing the &lt;%=...%&gt; expression at the outer range
    ''' with the row's original text. Tag and inner ranges are then both set to the new span, and
    ''' the named resource is dropped if no other use remains. This routine removes no StringID and
    ''' does not check the store's read-only state.
    ''' </summary>
    Private Sub DeselectHtmlResourceCore(ByVal Node As clsLanguageGridRow, ByVal ViewWrapper As TextViewWrapper)
        Dim StringInfo As HtmlStringInfo = CType(Node.AssociatedObject, HtmlStringInfo)
        Dim MLProject As clsProject = Node.MLProject
        ' The resource name is read before the row changes, for the cleanup at the end.
        Dim ResourceName As String = Node.FullName

        Node.NodeType = enumNodeType.ntHtmlStringDisabled
        StringInfo.StringType = enumHtmlStringType.Basic
        StringInfo.ConvertToHtmlText()

        Dim OriginalText As String = Node.OriginalText

        ViewWrapper.EnsureHtmlVisible()
        Dim StartPos As PosLineCol = StringInfo.OuterPos
        Dim EndPos As PosLineCol = StringInfo.OuterEnd
        Dim StartEditPoint As EditPoint = ViewWrapper.EditPointAtLineAndOffset(StartPos.Line, StartPos.Column)
        Dim EndEditPoint As EditPoint = ViewWrapper.EditPointAtLineAndOffset(EndPos.Line, EndPos.Column)

        ' As in SelectHtmlTextCore, an empty OuterText leads to an insert at the end point instead
        ' of a replace.
        If StringInfo.OuterText.Length = 0 Then
            ViewWrapper.Insert(EndEditPoint, OriginalText)
        Else
            ViewWrapper.ReplaceText(StartEditPoint, EndEditPoint, OriginalText, 0)
        End If

        ' Both ends are read back from the EditPoints because the restored text differs in length
        ' from the removed expression.
        StartPos = New PosLineCol(StartEditPoint.AbsoluteCharOffset, StartEditPoint.Line, StartEditPoint.LineCharOffset)
        EndPos = New PosLineCol(EndEditPoint.AbsoluteCharOffset, EndEditPoint.Line, EndEditPoint.LineCharOffset)
        StringInfo.SetTagPositionAndText(StartPos, EndPos, OriginalText)
        StringInfo.SetInnerPositionAndText(StartPos, EndPos, OriginalText)

        RemoveNamedResourceIfUnused(MLProject, ResourceName)

        Node.InvalidateRow()
    End Sub

#End Region

#Region "SelectOrDeselectControlsNodesEx"

    ' Select or deselect multiple node if Project is Nothing
    ' Otherwise only specified project
    Friend Sub SelectOrDeselectControlsNodesAllProjects(ByVal NewState As Boolean, _
                                                        ByVal Nodes As List(Of clsLanguageGridRow))

        ' Projects is a set, so each project is handled once however many of its rows are
        ' selected. The full Nodes list goes to each call, and each callee picks out the rows of
        ' its own project.
        Dim Projects As New [Set](Of clsProject)  ' List of clsProject
        For Each TgvNode As clsLanguageGridRow In Nodes
            Projects.Add(TgvNode.MLProject)
        Next

        ' Select or deselect for each project separate
        For Each pPorject As clsProject In Projects
            If pPorject.WebProject Then
                SelectOrDeselectHtmlNodes(pPorject, NewState, Nodes)
            Else
                SelectOrDeselectControlsNodes(pPorject, NewState, Nodes)
            End If
        Next

        ' When exactly one row was changed, it is shown in the grid afterwards.
        If Nodes.Count = 1 Then
            ShowControlsNode(Nodes(0))
        End If
    End Sub

    ''' <summary>
    ''' Handles web projects page by page. For each page found in FormsAndControls it corrects the
    ''' rows' line numbers, sorts the page's rows and dispatches each to a core routine. It then
    ''' adds a needed import or module and saves the page conditionally. Rows whose page is not
    ''' found are skipped.
    ''' </summary>
    Friend Sub SelectOrDeselectHtmlNodes( _
            ByVal MLProject As clsProject, _
            ByVal NewState As Boolean, _
            ByVal Nodes As List(Of clsLanguageGridRow))

        Try
            ' Lock Translation Store for writing. No event should go out
            MLProject.TranslationStore.BulkUpdate = True
            MLProject.ProjectInfo.BulkUpdate = True

            Dim NodeSelectionChanged As Boolean = False

            ' Step 1: Collect all ComponentName (ASP Pages) to be processed 
            '       -> Allows to process single pages in one call for LineNumberCorrect
            Dim ComponentNames As Wintellect.PowerCollections.OrderedSet(Of String) = _
            New Wintellect.PowerCollections.OrderedSet(Of String)
            ' Comp In the order of tgv rows (no jumping around the page)
            ComponentNames = New Wintellect.PowerCollections.OrderedSet(Of String)
            ' The set keeps each page name once, so a page with many changed rows is opened and
            ' corrected a single time.
            For Each Node As clsLanguageGridRow In Nodes
                If Node.MLProject Is MLProject Then
                    ComponentNames.Add(Node.ComponentName)
                End If
            Next

            ' The node count includes rows of other projects, since Nodes is not filtered for the
            ' log.
            Log(String.Format("Select={0} for {1} node(s) in {2} ASP pages", NewState, Nodes.Count, ComponentNames.Count))

            ' Step 2: Process changes ASP page by page - bottum-up
            '       -> moves virtually all SetDirty calls to page level
            For Each ComponentName As String In ComponentNames
                Dim Form As clsFormOrControl = _
                    MLProject.FormsAndControls.FindByInternalName(ComponentName)

                If Not Form Is Nothing Then
                    Dim vsItem As EnvDTE.ProjectItem = Form.MainPit

                    Dim ImportNamespaceRequired As Boolean = False

                    ' UsesJavaScript is read before this page's rows are processed, so the module
                    ' below is added only when this page switched the project to JavaScript.
                    Dim HadJavaScript As Boolean = MLProject.UsesJavaScript
                    Log(String.Format("Processing {0}", ComponentName))

                    ' One wrapper per page; the Using block disposes it after SaveConditional.
                    Using ViewWrapper As TextViewWrapper = New TextViewWrapper(vsItem, False)
                        Dim NodeSelectionChangedLocal As Boolean = _
                            LineNumberCorrectHtmlMultiple(Nodes, ComponentName, ViewWrapper, Form, True)

                        NodeSelectionChanged = NodeSelectionChanged OrElse NodeSelectionChangedLocal

                        ' All html nodes for the current Page
                        Dim PageNodes As New List(Of clsLanguageGridRow)
                        For Each Node As clsLanguageGridRow In Nodes
                            If (Node.MLProject Is MLProject) AndAlso (Node.ComponentName = ComponentName) Then
                                PageNodes.Add(Node)
                            End If
                        Next

                        '+ Improvement: Bottom-Up Html Tags + StringIDs
                        PageNodes.Sort(AddressOf clsLanguageGridRow.CompareInnerPosDescending2)
                        For Each tgvNode As clsLanguageGridRow In PageNodes
                            ' The order of checks decides the routine. Script rows come first.
                            ' Plain text being selected under global-resource HTML localization is
                            ' next, then resource rows being deselected. Any other row for which
                            ' IsAsp holds goes to SelectOrDeselectHtmlNodeCore. Its False result
                            ' is not acted on here.
                            If IsAspScript(tgvNode.NodeType) Then
                                SelectOrDeselectAspScriptNodeCore(NewState, tgvNode, ViewWrapper, ImportNamespaceRequired)
                            ElseIf (tgvNode.NodeType = enumNodeType.ntHtmlStringDisabled) AndAlso NewState _
                                AndAlso MLProject.HtmlLocalization = clsAddInSettings.PlainHtmlLocalization.UseGlobalResource Then

                                SelectHtmlTextCore(tgvNode, ViewWrapper)
                            ElseIf (tgvNode.NodeType = enumNodeType.ntHtmlStringResource) AndAlso Not NewState Then
                                DeselectHtmlResourceCore(tgvNode, ViewWrapper)
                            ElseIf IsAsp(tgvNode.NodeType) Then
                                ' Update StringId in ProjectInfo.xml
                                SelectOrDeselectHtmlNodeCore(NewState, tgvNode, ViewWrapper, Form)
                            End If
                        Next

                        ' The import directive is added only for pages whose secondary file ends
                        ' in ".cs". It is added only when a regular-expression search from the
                        ' page start finds no existing MultiLang import, and it is inserted at the
                        ' start point.
                        If ImportNamespaceRequired Then
                            If Form.SecondaryFile.DotExtension = ".cs" Then
                                Dim EditStartPoint As EditPoint = ViewWrapper.StartEditPoint
                                ' Find out if there is an ML import line
                                If (EditStartPoint.FindPattern("<%@ *Import *Namespace *= *""MultiLang"" *%\>", _
                                                               CInt(vsFindOptions.vsFindOptionsRegularExpression), _
                                                               Nothing, Nothing) = False) Then
                                    ViewWrapper.InsertLine(EditStartPoint, "<%@ Import Namespace=""MultiLang"" %>")
                                End If
                            End If
                        End If

                        ' The module is added only on the change from not using JavaScript to
                        ' using it during this page.
                        If HadJavaScript = False AndAlso MLProject.UsesJavaScript Then
                            Dim MlStringModuleAdded As Boolean = False
                            MLProject.AddMlStringModule(MlStringModuleAdded)
                        End If

                        ViewWrapper.SaveConditional()
                    End Using ' ViewWrapper'
                End If
            Next

            ' If line-number correction reported a change, the grid selection is cleared and every
            ' sited row from Nodes is selected again.
            If NodeSelectionChanged Then
                TgvControls.ClearSelection()

                For Each Node As clsLanguageGridRow In Nodes
                    If Node.IsSited Then
                        Node.Selected = True
                        Log(String.Format("Selecting node: {0}", Node.Name))
                    End If
                Next
            End If

            ' Properties are saved while BulkUpdate is still on; the case check follows.
            MLProject.ProjectInfo.SaveProperties()
            MLProject.CheckForInconsistentCase()

        Finally
            ' Unlock Translation Store
            MLProject.TranslationStore.BulkUpdate = False
            MLProject.ProjectInfo.BulkUpdate = False
        End Try

        ' Runs after the flags are reset, once for the whole project rather than per page.
        StoreDirtyResources(MLProject, True)

        Log(String.Format("Finished: Select={0} for {1} node(s)", NewState, Nodes.Count))
    End Sub

    ''' <summary>
    ''' Handles non-web projects row by row. The rows acted on belong to this project, are
    ''' translatable and have an enabled state that differs from NewState. For each one, Enabled is
    ''' set and the ProjectInfo property is found or added. A StringID is then created on select, or
    ''' cleared on deselect. After the loop each page is marked dirty once, and properties and scan
    ''' results are saved.
    ''' </summary>
    Friend Sub SelectOrDeselectControlsNodes( _
             ByVal MLProject As clsProject, _
             ByVal NewState As Boolean, _
             ByVal Nodes As List(Of clsLanguageGridRow) _
             )

        Try
            ' Lock Translation Store for writing. No event should go out
            MLProject.TranslationStore.BulkUpdate = True
            MLProject.ProjectInfo.BulkUpdate = True

            For Each TgvNode As clsLanguageGridRow In Nodes
                If (TgvNode.MLProject Is MLProject AndAlso _
                    IsTranslatable(TgvNode.NodeType) AndAlso _
                    IsEnabled(TgvNode.NodeType) <> NewState) Then

                    ' StringId stays -1 when selecting does not create an ID, for example without
                    ' an original language or without text.
                    Dim StringId As Integer = -1

                    If NewState Then
                        TgvNode.Enabled = True
                        ' Selecting a hidden row makes it visible again.
                        TgvNode.IsHidden = False
                    Else
                        TgvNode.Enabled = False
                    End If

                    Dim Node As clsControlsNodeBase = TryCast(TgvNode, clsControlsNodeBase)
                    Dim XamlNode As clsXamlNode = TryCast(TgvNode, clsXamlNode)
                    Dim PropertyComponentName As String = TgvNode.ComponentName

                    ' 2016-07-18
                    ' property name could include "Inline.Texts".
                    '   <TextBlock Inlines.="Linking partially formatted [text]..
                    ' Brakes the node detection in findproperty.
                    Dim PropertyPropName As String = TgvNode.FullName
                    ' Node comes from TryCast, so the row must derive from clsControlsNodeBase for
                    ' this line and the later ProgID and ControlsScanID reads.
                    Dim ResourceName As String = Node.ResourceName

                    ' Windows - Web Forms Compatibility 
                    ' Mark Form or control Dirty. A C++ .rc file has no form.
                    Dim FormOrControl As clsFormOrControl = TgvNode.File.ParentFOC

                    ' 2016-08-01: Adjust XAML Node properties with InlineString .Text
                    If FormOrControl IsNot Nothing AndAlso IsWPF(FormOrControl.UiType) AndAlso PropertyPropName.EndsWith(".Inlines") Then
                        PropertyPropName = PropertyPropName.Replace(".Inlines", ".Text")
                        ResourceName = ResourceName.Replace(".Inlines", ".Text")
                    End If

                    ' The lookup uses the adjusted name, so the ProjectInfo record is keyed by the
                    ' ".Text" form.
                    Dim Property1 As IControlProperty = MLProject.ProjectInfo.FindProperty(PropertyComponentName, PropertyPropName)
                    ' Property may not exists yet
                    If Property1 Is Nothing Then
                        Property1 = MLProject.ProjectInfo.AddProperty( _
                            PropertyComponentName, PropertyPropName, _
                            -1, NewState, ResourceName, False)
                    Else
                        ' ****************************************************************************
                        ' Property already exists
                        ' ****************************************************************************
                        MLProject.ProjectInfo.SetSelected(Property1, NewState)
                    End If

                    ' ****************************************************************************
                    ' Assign new StringId
                    ' ****************************************************************************
                    If NewState Then
                        ' Should never be possible to have IDC_STATIC selected
                        If MLProject.ManagedCode = False AndAlso Node.SimpleName = "IDC_STATIC" Then
                            clsMessage.ShowMessage(ml_string(1368, "Not allowed for IDC_STATIC. Assign a different ID"), _
                                                   MessageBoxButtons.OK, MessageBoxIcon.None, _
                                                   MessageBoxDefaultButton.Button1)
                        ElseIf MLProject.OriginalLanguageDefined AndAlso TgvNode.OriginalText.Length > 0 Then
                            ' Windows Store apps and WPF with named resources keep the resource
                            ' name. All other cases store the StringID with the property (WPF
                            ' also the name in the named-resource file).
                            If MLProject.WindowsStoreApp Then
                                StringId = NewPropertyWithString(MLProject, _
                                                                 PropertyComponentName, PropertyPropName, _
                                                                 ResourceName, TgvNode.OriginalText)
                                TgvNode.StringId = StringId

                                ' StringId is not stored in ProjectInfo.xml
                                MLProject.CommonStuffNamedResources(StringId, _
                                                                    TgvNode.OriginalText, ResourceName, False)
                            ElseIf FormOrControl IsNot Nothing AndAlso IsWPF(FormOrControl.UiType) _
                                AndAlso MLProject.SourceCodeSupport = enumSourceCodeSupport.NamedResources Then
                                StringId = NewNamedResourcePropertyWithString(MLProject, _
                                                                              PropertyComponentName, _
                                                                              PropertyPropName, _
                                                                              TgvNode.OriginalText, _
                                                                              ResourceName)
                                TgvNode.StringId = StringId

                                If Not XamlNode Is Nothing Then
                                    SetNamedResource(XamlNode.NodeType)
                                    XamlNode.ResourceName = ResourceName
                                End If
                            Else
                                StringId = NewPropertyWithString( _
                                    MLProject, PropertyComponentName, _
                                    PropertyPropName, _
                                    ResourceName, TgvNode.OriginalText)
                                TgvNode.StringId = StringId

                                ' Windows - Web Forms Compatibility 
                                If FormOrControl IsNot Nothing AndAlso IsWinForms(FormOrControl.UiType) AndAlso AddInSettings.ScanLocalResources Then
                                    AddWindowsFormsLocalResource(TgvNode)
                                End If
                                ' The XAML parser writes the name as {m:Lang name}, which is read from the
                                ' named-resource file (created here when missing), so the name goes there too.
                                If XamlNode IsNot Nothing Then MLProject.CommonStuffNamedResources(StringId, TgvNode.OriginalText, ResourceName, False)
                            End If

                            ' The global scan runs for every StringID obtained in this branch,
                            ' whether it was new or reused.
                            If AddInSettings.GlobalDBAlwaysScan Then
                                FindGlobalTextsNewStringID(TgvNode)
                            End If
                        End If
                    Else
                        ' ****************************************************************************
                        ' Deselect the control
                        ' ****************************************************************************
                        StringId = TgvNode.StringId

                        ' There is no related string anymore, so we remove it.
                        MLProject.ProjectInfo.SetStringID(Property1, -1)
                        TgvNode.StringId = -1
                        ' The named resource is removed only for Windows Store apps and only when
                        ' the row has a resource name.
                        If MLProject.WindowsStoreApp AndAlso HasContent(ResourceName) Then
                            RemoveNamedResourceIfUnused(TgvNode.MLProject, ResourceName)
                        End If

                        ' Windows - Web Forms Compatibility 
                        If MLProject.WindowsForms AndAlso AddInSettings.ScanLocalResources Then
                            RemoveWindowsFormsLocalResource(TgvNode)
                        End If

                    End If

                    ' Per-language dirty marking happens only for managed projects with native
                    ' support and a known parent form or control.
                    If MLProject.ManagedCode AndAlso MLProject.NativeSupport Then
                        If Not FormOrControl Is Nothing Then

                            If Not Nodes Is DirtyNodes Then
                                DirtyNodes = New List(Of clsLanguageGridRow)
                                DirtyNodes.Add(TgvNode)
                            End If
                            For Each Translation As ITranslation In MLProject.TranslationStore.TranslationsForID(StringId)
                                FormOrControl.SetDirtyLanguage(Translation.IetfTag)

                                ' Inside the language loop, a rescan of resource names is
                                ' requested when two things hold. The control's ProgID matches
                                ' RegExInfragistics or starts with "Telerik." (ignoring case), and
                                ' the row's full name equals the control's resource name.
                                If RegExInfragistics.IsMatch(Node.ProgID) AndAlso _
                                    TgvNode.FullName = Node.ResourceName Then
                                    FormOrControl.RescanResourceNames = True
                                End If

                                If Node.ProgID.StartsWith("Telerik.", True, Nothing) AndAlso _
                                    TgvNode.FullName = Node.ResourceName Then
                                    FormOrControl.RescanResourceNames = True
                                End If
                            Next
                        End If
                    End If

                    ' The StringID is offered for removal only on deselect of a row without
                    ' original text.
                    If NewState = False AndAlso TgvNode.OriginalText.Length = 0 Then
                        RemoveStringIdIfUnused(MLProject.TranslationStore, StringId, True)
                    End If

                    ' 2015-03-02: Update scan result ML enabled flag (for simplified Add String to Language)
                    If MLProject.WPFProject = False AndAlso AddInSettings.CacheAdditionalInformation Then
                        MLProject.FindByControlsScanID(Node.ControlsScanID).NodeType = CInt(TgvNode.NodeType)
                    End If

                    TgvNode.InvalidateRow()
                End If
            Next

            ' Windows - Web Forms Compatibility 
            ' Mark Form or control Dirty
            If MLProject.ManagedCode Then
                Dim Components As New [Set](Of String)
                For Each Node As clsLanguageGridRow In Nodes
                    If Node.MLProject Is MLProject Then
                        Components.Add(Node.ComponentName)
                    End If
                Next
                For Each ComponentName As String In Components
                    Dim FormOrControl As clsFormOrControl = _
                        MLProject.FormsAndControls.FindByInternalName(ComponentName)
                    If Not FormOrControl Is Nothing Then
                        If IsWPF(FormOrControl.UiType) Then
                            ' Recalculate LineNumber, BottomUp sorting
                            XamlParser.SelectOrDeselectNodes(NewState, Nodes, FormOrControl)
                        End If
                        If MLProject.AlternativeSupport OrElse _
                            MLProject.RuntimeSwitching Then
                            FormOrControl.MlUpdateControlsDirty = True
                        End If
                    End If
                Next
            Else
                MLProject.Dirty = True
            End If
            ' Both saves happen inside Try, before the BulkUpdate flags are reset.
            MLProject.ProjectInfo.SaveProperties()

            MLProject.SaveControlsScanResults()
        Finally
            ' Unlock Translation Store
            MLProject.TranslationStore.BulkUpdate = False
            MLProject.ProjectInfo.BulkUpdate = False
        End Try

        ' Runs after the flags are reset; the case check comes last, after the resources are
        ' stored.
        StoreDirtyResources(MLProject, True)

        MLProject.CheckForInconsistentCase()
    End Sub

    ''' <summary>
    ''' Same flow as SelectOrDeselectControlsNodes for resource rows, but each project gets its own
    ''' Try/Finally, save and StoreDirtyResources. If one project throws, its flags are still reset
    ''' and later projects are not processed. StringIDs and dirty languages are handled only for
    ''' managed projects; others change only Enabled, the property selection and the row display.
    ''' </summary>
    Private Sub SelectOrDeselectResourceNodes(ByVal NewState As Boolean, ByVal Nodes As List(Of clsLanguageGridRow))
        Dim Projects As New [Set](Of clsProject)  ' List of clsProject
        For Each TgvNode As clsLanguageGridRow In Nodes
            Projects.Add(TgvNode.MLProject)
        Next

        ' Select or deselect for each project separate
        For Each pPorject As clsProject In Projects
            Try
                pPorject.TranslationStore.BulkUpdate = True
                pPorject.ProjectInfo.BulkUpdate = True

                For Each TgvNode As clsLanguageGridRow In Nodes
                    If (TgvNode.MLProject Is pPorject AndAlso _
                        IsTranslatable(TgvNode.NodeType) AndAlso _
                        IsEnabled(TgvNode.NodeType) <> NewState) Then

                        Dim StringId As Integer = -1

                        If NewState Then
                            TgvNode.Enabled = True
                            TgvNode.IsHidden = False
                        Else
                            TgvNode.Enabled = False
                        End If

                        Dim PropertyComponentName As String = TgvNode.ComponentName
                        Dim PropertyPropName As String = TgvNode.FullName
                        Dim Property1 As IControlProperty = pPorject.ProjectInfo.FindProperty(PropertyComponentName, PropertyPropName)
                        ' Property may not exists yet
                        If Property1 Is Nothing Then
                            ' Resource rows store the row's Name as the resource name of a new
                            ' property.
                            Property1 = pPorject.ProjectInfo.AddProperty( _
                                PropertyComponentName, PropertyPropName, -1, NewState, TgvNode.Name, False)
                        Else
                            ' ****************************************************************************
                            ' Property already exists
                            ' ****************************************************************************
                            pPorject.ProjectInfo.SetSelected(Property1, NewState)
                        End If

                        ' ****************************************************************************
                        ' .NET
                        ' ****************************************************************************
                        If pPorject.ManagedCode Then
                            If NewState Then
                                ' An ID already on the row is kept. A new one is obtained only
                                ' when the row has none, the original language is defined and the
                                ' row has text, and only then is the property's ID written.
                                StringId = TgvNode.StringId
                                If StringId = -1 AndAlso pPorject.OriginalLanguageDefined AndAlso _
                                    TgvNode.OriginalText.Length > 0 Then
                                    StringId = GetOrCreateStringIdForProperty(pPorject, _
                                                                              PropertyComponentName, PropertyPropName, _
                                                                              PropertyPropName, TgvNode.OriginalText)
                                    TgvNode.StringId = StringId
                                    pPorject.ProjectInfo.SetStringID(Property1, StringId)
                                    If AddInSettings.GlobalDBAlwaysScan Then
                                        FindGlobalTextsNewStringID(TgvNode)
                                    End If
                                End If
                            Else
                                ' The old ID stays in StringId for the dirty marking and cleanup
                                ' below, while the property and the row get -1.
                                StringId = TgvNode.StringId
                                pPorject.ProjectInfo.SetStringID(Property1, -1)
                                TgvNode.StringId = -1
                            End If

                            ' Mark Form or control Dirty
                            Dim FormOrControl As clsFormOrControl = _
                                pPorject.FormsAndControls.FindByInternalName(PropertyComponentName)
                            If Not FormOrControl Is Nothing Then
                                ' Each language that has a translation for StringId marks the
                                ' row's page dirty, on select and on deselect alike.
                                For Each Translation As ITranslation In pPorject.TranslationStore.TranslationsForID(StringId)
                                    FormOrControl.SetDirtyLanguage(Translation.IetfTag)
                                Next
                            End If

                            ' The StringID is offered for removal only on deselect of a row
                            ' without original text.
                            If NewState = False AndAlso TgvNode.OriginalText.Length = 0 Then
                                RemoveStringIdIfUnused(pPorject.TranslationStore, StringId, True)
                            End If
                        End If
                        TgvNode.InvalidateRow()
                    End If
                Next

                ' Saved inside Try, while this project's BulkUpdate flags are still on.
                pPorject.ProjectInfo.SaveProperties()
                pPorject.SaveControlsScanResults()

            Finally
                ' Unlock Translation Store
                pPorject.TranslationStore.BulkUpdate = False
                pPorject.ProjectInfo.BulkUpdate = False
            End Try

            ' Runs after this project's flags are reset in Finally, before the next project
            ' starts.
            StoreDirtyResources(pPorject, True)
            pPorject.CheckForInconsistentCase()

        Next

    End Sub

#End Region

End Class
