Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VSLangProj
Imports EnvDTE
Imports EnvDTE80
Imports System.Runtime.InteropServices.Marshal

Imports MultiLang.clsAddInSettings
Imports Microsoft.VisualStudio.OLE.Interop.OLECMDEXECOPT
Imports System.ComponentModel
Imports Microsoft.VisualStudio.TextManager.Interop
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell.Interop
Imports Microsoft.VisualStudio.Shell
Imports System.Runtime.InteropServices
Imports Wintellect.PowerCollections
Imports System.Globalization
Imports MultiLang.clsLanguageGridRow

Partial Public Class ctlToolWindow

    Inherits UserControl

    ' The current cell being edited
    ' need to know if the current edit was cancelled with escape...if so, don't validate the cell

    ''' <summary>
    ''' Common routine for hiding/showing a given node, called from either ShowOrHideControlsAndHtmlNodes or ReScanPageCore.
    ''' ViewWrapper should already be open and visible.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ShowOrHideHtmlNodeCore(ByVal NewHiddenState As Boolean, ByVal Node As clsLanguageGridRow, ByVal ViewWrapper As TextViewWrapper)

        ' No change is made when the node is already in the requested state.
        If Node.IsHidden <> NewHiddenState Then
            'oops, we entered a node that cannot be hidden...
            If NewHiddenState AndAlso IsEnabled(Node.NodeType) Then
                Dim hni As HtmlStringInfo = Node.AssociatedObject
                oOutputPane.OutputString(String.Format(ml_string(1367, "Attempt to hide selected string: {0}"), hni.ResourceName))
            Else

                'want to hide this item
                If NewHiddenState Then
                    'need to put meta:resourcekey in the code so we can find it later
                    ' Since we are hiding this node, don't change the node type to "disabled"
                    InsertMetaResourceKeyEx(Node, True, ViewWrapper)
                Else
                    RemoveMetaResourceKeyEx(Node, ViewWrapper)
                End If

                'mark it as hidden in the database so next time we know about it!
                SetHiddenHtmlState(Node, NewHiddenState)
            End If

            If NewHiddenState AndAlso _
                    Not AddInSettings.ShowHiddenProperties AndAlso _
                    tsbHideHidden.Image IsNot ProjectResources.sunset Then
                'hides all hidden nodes, so change the button to sunset!
                tsbHideHidden.Image = ProjectResources.sunset
            End If
        End If

    End Sub

    ''' <summary>
    ''' Common routine for hiding/showing a given node, called from either ShowOrHideControlsAndHtmlNodes or ReScanPageCore.
    ''' ViewWrapper should already be open and visible.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ShowOrHideAspScriptNodeCore(ByVal NewHiddenState As Boolean, ByVal Node As clsLanguageGridRow, _
            ByVal ViewWrapper As TextViewWrapper, ByVal ScriptLanguage As enumProgrammingLanguage)

        ' A node counts as hidden if either its line is hidden or its string is bracketed. Nothing
        ' is done when that already matches the requested state.
        If (Node.IsHidden OrElse Node.IsHiddenString) <> NewHiddenState Then
            Dim ssi As SubStringInfo = TryCast(Node.AssociatedObject, SubStringInfo)
            If ssi IsNot Nothing Then
                Select Case Node.NodeType
                    Case enumNodeType.ntAspScriptStringDisabled
                        Dim StartEditPoint As EnvDTE.EditPoint = ViewWrapper.StartEditPoint
                        Dim EndEditPoint As EnvDTE.EditPoint = ViewWrapper.StartEditPoint
                        Dim SingleLineScript As Boolean = False
                        Dim StartLine As Integer = ssi.StartOfStatement
                        Dim StartLineCharOffset As Integer
                        ' The statement text starts at the script's own column only when the
                        ' statement begins on the script's first line. Otherwise it starts at
                        ' column 1.
                        If StartLine = ssi.ScriptPos.Line Then
                            StartLineCharOffset = ssi.ScriptPos.Column
                        Else
                            StartLineCharOffset = 1
                        End If
                        StartEditPoint.MoveToLineAndOffset(StartLine, StartLineCharOffset)

                        Dim EndLine As Integer = ssi.EndOfStatement
                        ' If the statement ends on the script's last line, the span stops at
                        ' ScriptEnd and that end is tracked for the update further down. Otherwise
                        ' the span runs to the end of the statement's last line.
                        If EndLine = ssi.ScriptEnd.Line Then
                            EndEditPoint.MoveToLineAndOffset(EndLine, ssi.ScriptEnd.Column)
                            SingleLineScript = True
                        Else
                            EndEditPoint.MoveToLineAndOffset(EndLine, 1)
                            EndEditPoint.EndOfLine()
                        End If
                        Dim AspText As String = StartEditPoint.GetText(EndEditPoint)
                        ' The buffer carries the start line and column so the parser's positions
                        ' map back to document coordinates.
                        Dim cb As New MyCodeBuffer(AspText, StartLine, StartLineCharOffset)
                        Dim Parser As New clsSourceParser(ScriptLanguage, Node.MLProject.MlHideCommentString)

                        ' Parse now so we can hide the comment string, if there is one.
                        Parser.Parse(cb, Node.MLProject, Nothing, False, Nothing, Nothing)

                        ' When hiding, only one of the two blocks below runs: the comment block
                        ' for the HideLineWithComment setting, the double-bracket block for
                        ' HideWithDoubleBrackets. When showing, both run, so either kind of hiding
                        ' is undone.
                        If Not NewHiddenState OrElse (AddInSettings.HideInSourceCode = enumHideInSourceCode.HideLineWithComment) Then

                            'the next step replaces the current code with ML_WEB_ORIGINAL or REM ML_ORIGINAL or similar;
                            'in that case there's no need to also put double brackets in there.
                            Parser.QuickSetHiddenAspScript(NewHiddenState, ViewWrapper, EndEditPoint, ssi.ProgrammingLanguage)

                            'hide the grid row
                            If Node.OnSameLine Is Nothing Then
                                Node.IsHidden = NewHiddenState
                                ssi.IsHiddenLine = NewHiddenState
                                Node.InvalidateRow()
                            Else
                                ' All rows that share the statement's line change together,
                                ' because hiding works on the whole line.
                                For Each LineMate In Node.OnSameLine
                                    LineMate.IsHidden = NewHiddenState
                                    Dim MateInfo As SubStringInfo = TryCast(LineMate.AssociatedObject, SubStringInfo)
                                    If MateInfo IsNot Nothing Then
                                        MateInfo.IsHiddenLine = NewHiddenState
                                    End If
                                    LineMate.InvalidateRow()
                                Next
                            End If
                        End If

                        If Not NewHiddenState OrElse (AddInSettings.HideInSourceCode = enumHideInSourceCode.HideWithDoubleBrackets) Then

                            'We want to use the INNER string in the Properties page, not the OUTER string.
                            ssi.StringID = -1 'to avoid having the outer string inherit the stringid of the inner string
                            Dim new_outer_string As String = ssi.FabricateOuterString(Node.MLProject.ProgrammingLanguage)

                            If NewHiddenState Then
                                ' Double brackets around the outer string mark it as hidden.
                                ' Showing writes the same fabricated string back without them.
                                ssi.QuickInsertOuterString("((" & new_outer_string & "))", ViewWrapper)
                            Else
                                ssi.QuickInsertOuterString(new_outer_string, ViewWrapper)
                            End If

                            Node.IsHiddenString = NewHiddenState
                            Node.InvalidateRow()
                        End If

                        ' Only a script ending inside this statement has its end moved by the
                        ' insertions above. EndEditPoint sits after the new text, so it gives the
                        ' new end.
                        If SingleLineScript Then
                            'because of the insertions made above, we need to update the string's ScriptEnd
                            ssi.ScriptEnd = New PosLineCol(EndEditPoint.AbsoluteCharOffset, EndEditPoint.Line, EndEditPoint.LineCharOffset)
                        End If

                        If NewHiddenState AndAlso _
                                Not AddInSettings.ShowHiddenProperties AndAlso _
                                tsbHideHidden.Image IsNot ProjectResources.sunset Then
                            'hides all hidden nodes, so change the button to sunset!
                            tsbHideHidden.Image = ProjectResources.sunset
                        End If

                    Case enumNodeType.ntAspScriptEqualsDisabled, enumNodeType.ntAspScriptHashDisabled
                        'put in or remove a marker, <%--MLHIDE--%>, just before the string itself...
                        Dim StartEditPoint As EditPoint = ViewWrapper.StartEditPoint
                        Dim EndEditPoint As EditPoint = ViewWrapper.StartEditPoint

                        ' The marker is added or removed based on ssi.IsHiddenLine, not
                        ' NewHiddenState. That flag must reflect whether the marker is currently
                        ' in the text.
                        If ssi.IsHiddenLine Then
                            'this line is hidden...remove multi-string style comment before string
                            StartEditPoint.MoveToLineAndOffset(ssi.MlHidePos.Line, ssi.MlHidePos.Column)
                            ' The delete span comes from the positions recorded when the marker
                            ' was inserted.
                            EndEditPoint.MoveToLineAndOffset(ssi.MlHideEnd.Line, ssi.MlHideEnd.Column)
                            ViewWrapper.Delete(StartEditPoint, EndEditPoint)
                            ssi.ShiftRightOnLine(ssi.ScriptPos.Line, -14) '14 is length of "<%--MLHIDE--%>"
                        Else
                            'this line is not hidden...make comment before string
                            StartEditPoint.MoveToLineAndOffset(ssi.ScriptPos.Line, ssi.ScriptPos.Column - 3) '3 is length of "<%="
                            ' MlHidePos is taken before the insert and MlHideEnd after it.
                            ' Together they bracket exactly the marker, so a later show deletes
                            ' only those 14 characters.
                            ssi.MlHidePos = New PosLineCol(StartEditPoint.AbsoluteCharOffset, StartEditPoint.Line, StartEditPoint.LineCharOffset)
                            ViewWrapper.Insert(StartEditPoint, "<%--MLHIDE--%>")
                            ssi.MlHideEnd = New PosLineCol(StartEditPoint.AbsoluteCharOffset, StartEditPoint.Line, StartEditPoint.LineCharOffset)
                            ssi.ShiftRightOnLine(ssi.ScriptPos.Line, 14) '14 is length of "<%--MLHIDE--%>"
                        End If

                        If NewHiddenState AndAlso _
                                Not AddInSettings.ShowHiddenProperties AndAlso _
                                tsbHideHidden.Image IsNot ProjectResources.sunset Then
                            'hides all hidden nodes, so change the button to sunset!
                            tsbHideHidden.Image = ProjectResources.sunset
                        End If
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hides or shows all strings and properties in file associated with each given control to match current state.
    ''' </summary>
    ''' <remarks>Optimized to reduce # of times each file is opened, 
    ''' can be called with multiple HTML controls in the same file.
    ''' </remarks>
    Friend Sub ShowOrHideControlsAndHtmlNodes _
            (ByVal NewHiddenState As Boolean, ByVal Nodes As List(Of clsLanguageGridRow))

        Dim RowsChanged As Boolean = False

        ' in big projects, the following enquiries to the SQL database were taking lots of time and memory
        ' now, BulkUpdate will cause changes to be batched up in memory before being written to the database
        Dim AllProjects As New [Set](Of clsProject)
        ' Set removes duplicates, so each project gets one BulkUpdate pass however many of its
        ' nodes were given.
        For Each Node In Nodes
            AllProjects.Add(Node.MLProject)
        Next
        ' BulkUpdate is set per project and always cleared in Finally, so a failure on one page
        ' cannot leave the stores batching.
        For Each MLProject As clsProject In AllProjects
            Try
                MLProject.TranslationStore.BulkUpdate = True
                MLProject.ProjectInfo.BulkUpdate = True

                If MLProject.WebProject Then
                    ' OrderedSet opens each page once, in the order its first node appears.
                    Dim ComponentNames As New OrderedSet(Of String)
                    For Each lr In Nodes
                        If lr.MLProject Is MLProject Then
                            ComponentNames.Add(lr.ComponentName)
                        End If
                    Next

                    Log(String.Format("Hidden={0} for {1} node(s) in {2} ASP pages", NewHiddenState, Nodes.Count, ComponentNames.Count))

                    For Each ComponentName As String In ComponentNames
                        Dim fac As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(ComponentName)
                        If fac IsNot Nothing Then
                            Dim pit As EnvDTE.ProjectItem = fac.MainPit
                            Log(String.Format("Processing {0}", ComponentName))
                            ' The page is checked out before the view is opened for editing.
                            CheckOutProjectItem(pit)
                            Using ViewWrapper As New TextViewWrapper(pit, False)
                                ' Stored line numbers may be stale, so they are corrected before
                                ' any edit. A correction can rebuild rows, and that is why
                                ' RowsChanged forces a reselection at the end.
                                Dim LinesCorrected As Boolean = LineNumberCorrectHtmlMultiple(Nodes, ComponentName, ViewWrapper, fac, True)
                                RowsChanged = RowsChanged OrElse LinesCorrected
                                For Each Node In Nodes
                                    ' Nodes inside a hidden block and non-translatable nodes are
                                    ' skipped. Nodes from other pages are skipped here and handled
                                    ' in their own page's pass.
                                    If Node.ComponentName = ComponentName AndAlso _
                                                Not Node.IsHiddenBlock AndAlso _
                                                IsTranslatable(Node.NodeType) Then
                                        If IsAspScript(Node.NodeType) Then
                                            ShowOrHideAspScriptNodeCore(NewHiddenState, Node, ViewWrapper, fac.ScriptLanguage)
                                        ElseIf IsAsp(Node.NodeType) Then
                                            ShowOrHideHtmlNodeCore(NewHiddenState, Node, ViewWrapper)
                                        End If
                                    End If
                                Next
                                ' The page is saved once, after all of its nodes have been
                                ' processed.
                                ViewWrapper.SaveConditional()
                            End Using
                        End If
                    Next

                Else

                    ' now we process the disabled translatable nodes
                    For Each Node In Nodes
                        ' Nodes holds rows from every project, so each one is filtered to this
                        ' project. Only disabled translatable nodes whose state actually changes
                        ' are touched.
                        If IsTranslatableDisabled(Node.NodeType) AndAlso Node.IsHidden <> NewHiddenState AndAlso Node.MLProject Is MLProject Then
                            Dim ilr As clsControlsNodeBase = TryCast(Node, clsControlsNodeBase)
                            Node.IsHidden = NewHiddenState
                            ' If no property record exists yet, one is created with string id -1
                            ' and the resource name found by the scan.
                            Dim pr As IControlProperty = MLProject.ProjectInfo.FindProperty(Node.ComponentName, Node.FullName)

                            If pr Is Nothing Then
                                pr = MLProject.ProjectInfo.AddProperty(Node.ComponentName, Node.FullName, -1, False, ilr.ResourceNameFromScan, NewHiddenState)
                            Else
                                MLProject.ProjectInfo.SetHidden(pr, NewHiddenState)
                            End If
                            MLProject.ProjectInfo.SaveProperty(pr)

                            Node.InvalidateRow()
                        End If
                    Next

                    ' For WPF files, parents of the changed nodes get UIDs so their names are
                    ' unique within the file.
                    If MLProject.ManagedCode Then
                        'let's fix the text names so that they are unique at least within this file
                        Dim Names As New [Set](Of String)
                        For Each Node In Nodes
                            If Node.MLProject Is MLProject Then
                                Names.Add(Node.ComponentName)
                            End If
                        Next
                        For Each FacName In Names
                            Dim FacWPF = MLProject.FormsAndControls.FindByInternalName(FacName)
                            If FacWPF IsNot Nothing AndAlso IsWPF(FacWPF.UiType) Then
                                XamlParser.MakeSureParentsHaveNames(Nodes, FacWPF, NameOrUID.UID)
                            End If
                        Next
                    End If

                End If

            Finally
                MLProject.TranslationStore.BulkUpdate = False
                MLProject.ProjectInfo.BulkUpdate = False
            End Try
        Next

        ' Rows may have been rebuilt by line correction, so the given nodes are reselected. Only
        ' rows still sited in the grid can be selected.
        If RowsChanged Then
            tgvControls.ClearSelection()
            For Each lr In Nodes
                If lr.IsSited Then
                    lr.Selected = True
                    Log(String.Format("Selecting node: {0}", lr.Name))
                End If
            Next
        End If

        ' The detail view is refreshed only when exactly one node was changed.
        If Nodes.Count = 1 Then
            ShowControlsNode(Nodes(0))
        End If

        If NewHiddenState AndAlso _
                Not AddInSettings.ShowHiddenProperties AndAlso _
                tsbHideHidden.Image IsNot ProjectResources.sunset Then
            'hides all hidden nodes, so change the button to sunset!
            tsbHideHidden.Image = ProjectResources.sunset
        End If

        Log(String.Format("Finished: Hidden={0} for {1} node(s)", NewHiddenState, Nodes.Count))

    End Sub

    ''' <summary>
    ''' Adds the language selection control to a web project.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddSelectLanguageCombo(ByVal MLProject As clsProject)

        Dim AspLangExt As String = String.Empty
        Dim LangTemplatePath As String = String.Empty
        Dim SelectLangPath As String = String.Empty
        Dim SelectLangControl As String = String.Empty
        Dim SelectTargetFolder As String = String.Empty
        Dim SelectTargetPath As String = String.Empty
        Dim dResult As DialogResult = DialogResult.OK

        If MLProject.WebProject Then
            For Each pitASPX In New clsProjectItemArray(MLProject.Project, clsProjectItemArray.enumFilter.AllExceptResX)
                ' The first project item whose code-model language matches decides whether the VB
                ' or the C# template is used.
                Select Case modCodeModel.ComputerLanguage(pitASPX)
                    Case "{B5E9BD33-6D3E-4B5D-925E-8A43B79820B4}"
                        AspLangExt = ".vb"
                        LangTemplatePath = AddInSettings.Web_VBLangSelectTemplate
                        Exit For
                    Case "{B5E9BD34-6D3E-4B5D-925E-8A43B79820B4}"
                        AspLangExt = ".cs"
                        LangTemplatePath = AddInSettings.Web_CSLangSelectTemplate
                        Exit For
                End Select
            Next

            ' VB is the default when no item matched either language.
            If String.IsNullOrEmpty(AspLangExt) Then
                AspLangExt = ".vb"
                LangTemplatePath = AddInSettings.Web_VBLangSelectTemplate
            End If

            SelectLangControl = System.IO.Path.GetFileName(LangTemplatePath)
            ' If the control is already present, only a message is shown. dResult stays OK, so the
            ' supported cultures list is still regenerated below.
            If MLProject.FormsAndControls.GetPitByInternalName(SelectLangControl) IsNot Nothing Then
                clsMessage.ShowMessage(ml_string(825, "Language Select Control already present in this project"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Else
                'We will put the control in your project directory:
                SelectTargetFolder = MLProject.BaseDirectory & "\"
                SelectTargetPath = SelectTargetFolder & SelectLangControl
                ' The code file is named by adding the language extension. For example, template
                ' Sel.ascx gives Sel.ascx and Sel.ascx.vb in the project directory.
                Dim SelectLangASPX As String = LangTemplatePath & AspLangExt
                Dim SelectCodeFile As String = SelectTargetPath & AspLangExt

                'ASPX file:
                If System.IO.File.Exists(SelectTargetPath) Then
                    dResult = clsMessage.ShowMessage(SelectLangControl & ml_string(233, " already exists in your project directory.") _
                        & vbCrLf & ml_string(234, "Do you want to use this file?"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    ' Yes keeps the existing file and No overwrites it with the template. Cancel
                    ' leaves dResult as Cancel, which skips every later step, including
                    ' regeneration of the cultures list.
                    If dResult = DialogResult.Yes Then
                        dResult = DialogResult.OK
                    ElseIf dResult = DialogResult.No Then
                        System.IO.File.Copy(LangTemplatePath, SelectTargetPath, True)
                        dResult = DialogResult.OK
                    End If
                Else
                    ' No overwrite is needed here because the file was just shown not to exist.
                    System.IO.File.Copy(LangTemplatePath, SelectTargetPath)
                End If

                'Codefile:
                If dResult <> DialogResult.Cancel Then
                    If System.IO.File.Exists(SelectCodeFile) Then
                        dResult = clsMessage.ShowMessage(SelectLangControl & AspLangExt & ml_string(233, " already exists in your project directory.") _
                            & vbCrLf & ml_string(234, "Do you want to use this file?"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                        If dResult = DialogResult.Yes Then
                            dResult = DialogResult.OK
                        ElseIf dResult = DialogResult.No Then
                            System.IO.File.Copy(SelectLangASPX, SelectCodeFile, True)
                            dResult = DialogResult.OK
                        End If
                    Else
                        System.IO.File.Copy(SelectLangASPX, SelectCodeFile)
                    End If
                End If

                If dResult <> DialogResult.Cancel Then
                    ' Both files are added to the project only when neither prompt was cancelled.
                    MLProject.Project.ProjectItems.AddFromFile(SelectTargetPath)
                    MLProject.Project.ProjectItems.AddFromFile(SelectCodeFile)
                    clsMessage.ShowMessage(String.Format(ml_string(826, "{0} added to project."), SelectLangControl), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End If

            End If
            If dResult <> DialogResult.Cancel Then
                MLProject.GenerateSupportedCulturesList()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts a String to an Asp:Literal object with the StringInfo's contents.
    ''' </summary>
    ''' <param name="ViewWrapper"></param>
    ''' <param name="hni">The information about the string to convert to an ASP Literal.</param>
    ''' <param name="WithResKey">If True, also adds meta:resourcekey attribute.</param>
    ''' <param name="SelectString">If True, select the string when done.</param>
    ''' <remarks>This insertion adds a Literal tag and, optionally, a meta:resourcekey attribute.</remarks>
    Private Sub ConvertToAspLiteral(ByVal ViewWrapper As TextViewWrapper, ByVal hni As HtmlStringInfo, ByVal WithResKey As Boolean, Optional ByVal SelectString As Boolean = True)
        Dim Prepend As String = Nothing
        Dim Append As String = Nothing
        Dim New_outer_string As String = Nothing
        Dim New_inner_string As String = Nothing

        ViewWrapper.EnsureHtmlVisible()
        If WithResKey Then
            ' The resource key is used both as the control ID and as the meta:resourcekey value.
            Prepend = String.Format("<asp:Literal ID=""{0}"" runat=""server"" meta:resourcekey=""{1}"">", hni.ResourceKey, hni.ResourceKey)
            Append = "</asp:Literal>"
        Else
            Prepend = String.Format("<asp:Literal ID=""{0}"" runat=""server"">", hni.ResourceKey)
            Append = "</asp:Literal>"
        End If
        New_inner_string = hni.Text

        If WithResKey Then
            hni.ResourceKeyPresent = True
        End If

        New_outer_string = Prepend & New_inner_string & Append

        Dim ap1, ap2 As PosLineCol
        ' For plain text only the inner span is replaced. For other node types the whole outer tag
        ' is replaced.
        If hni.AspNodeType = enumAspNodeType.Text Then
            ap1 = hni.InnerPos
            ap2 = hni.InnerEnd
        Else
            ap1 = hni.OuterPos
            ap2 = hni.OuterEnd
        End If

        Dim ep1 As EnvDTE.EditPoint = ViewWrapper.EditPointAtLineAndOffset(ap1.Line, ap1.Column)
        Dim ep2 As EnvDTE.EditPoint = ViewWrapper.EditPointAtLineAndOffset(ap2.Line, ap2.Column)
        ' When there is no outer text there is nothing to replace, so the literal is inserted at
        ' the end position.
        If hni.OuterText.Length = 0 Then
            ViewWrapper.Insert(ep2, New_outer_string)
        Else
            ViewWrapper.ReplaceText(ep1, ep2, New_outer_string, vsFindOptions.vsFindOptionsNone)
        End If

        ap1 = New PosLineCol(ep1.AbsoluteCharOffset, ep1.Line, ep1.LineCharOffset)
        ap2 = New PosLineCol(ep2.AbsoluteCharOffset, ep2.Line, ep2.LineCharOffset)

        hni.SetTagPositionAndText(ap1, ap2, New_outer_string)
        ' ep1 moves to the resource key attribute and ep2 searches for the Text attribute from
        ' there. The key's length is the column difference, so both must be on the same line.
        ep1.FindPattern("meta:resourcekey=")
        ep2.MoveToAbsoluteOffset(ep1.AbsoluteCharOffset)
        ep2.FindPattern(" Text=")
        Dim aResourceKeyPos As PosLineCol = New PosLineCol(ep1.AbsoluteCharOffset, ep1.Line, ep1.LineCharOffset)
        hni.SetResourceKeyPosition(aResourceKeyPos, ep2.LineCharOffset - ep1.LineCharOffset)

        'this means the inner text starts just after the <asp:Literal> opening tag
        ap1.AbsoluteOffset += Prepend.Length
        ap1.Column += Prepend.Length
        'this means the tag ends at the beginning of </asp:Literal>
        ap2.AbsoluteOffset -= Append.Length
        ap2.Column -= Append.Length
        hni.SetInnerPositionAndText(ap1, ap2, New_inner_string)
        hni.ConvertToAspLiteral()
        ViewWrapper.SaveConditional()
        If SelectString Then
            'select what we just did!
            Dim sel As EnvDTE.TextSelection = ViewWrapper.TextDoc.Selection
            ' The selection is placed at the inner start and then extended to the inner end.
            sel.MoveToLineAndOffset(ap1.Line, ap1.Column)
            sel.MoveToLineAndOffset(ap2.Line, ap2.Column, True)
            ShowToolWindow()
        End If
    End Sub

    ''' <summary>
    ''' Converts a Asp literal object back to an HtmlText object, originally an HtmlString object.
    ''' </summary>
    ''' <param name="ViewWrapper"></param>
    ''' <param name="hni">The information about the string to convert from an ASP Literal to plain HTML text.</param>
    ''' <param name="SelectString">If True, select the string when done.</param>
    ''' <remarks></remarks>
    Private Sub ConvertToHtmlText(ByVal ViewWrapper As TextViewWrapper, ByVal hni As HtmlStringInfo, Optional ByVal SelectString As Boolean = True)
        Dim New_inner_string As String

        ViewWrapper.EnsureHtmlVisible()
        ' The whole literal tag is replaced by the original text. Afterwards the tag and inner
        ' positions are the same span.
        New_inner_string = hni.OriginalText

        Dim ap1 As PosLineCol = hni.OuterPos, ap2 As PosLineCol = hni.OuterEnd
        Dim ep1 As EnvDTE.EditPoint = ViewWrapper.EditPointAtLineAndOffset(ap1.Line, ap1.Column)
        Dim ep2 As EnvDTE.EditPoint = ViewWrapper.EditPointAtLineAndOffset(ap2.Line, ap2.Column)

        ViewWrapper.ReplaceText(ep1, ep2, New_inner_string, vsFindOptions.vsFindOptionsNone)
        ap1 = New PosLineCol(ep1.AbsoluteCharOffset, ep1.Line, ep1.LineCharOffset)
        ap2 = New PosLineCol(ep2.AbsoluteCharOffset, ep2.Line, ep2.LineCharOffset)

        hni.SetTagPositionAndText(ap1, ap2, New_inner_string)
        ' The node is marked as plain text between the two position updates, matching the order
        ' used when converting to a literal.
        hni.ConvertToHtmlText()
        hni.SetInnerPositionAndText(ap1, ap2, New_inner_string)
        ViewWrapper.SaveConditional()
        If SelectString Then
            'select what we just did
            Dim sel As EnvDTE.TextSelection = ViewWrapper.TextDoc.Selection
            sel.MoveToLineAndOffset(ap1.Line, ap1.Column)
            sel.MoveToLineAndOffset(ap2.Line, ap2.Column, True)
            ShowToolWindow()
        End If
    End Sub

    ''' <summary>
    ''' Inserts the given text as a new OuterString into a ScriptContainingString.
    ''' </summary>
    ''' <param name="ViewWrapper">The TextViewWrapper from which this node was created.</param>
    ''' <param name="ssi">The ssi containing the string to use.</param>
    ''' <param name="OuterString">The text to insert in the AspScript.</param>
    ''' <param name="SelectString">If True, selects the modified section of code.</param>
    Private Sub InsertAspScriptOuterString(ByVal ViewWrapper As TextViewWrapper, ByVal ssi As SubStringInfo, _
            ByVal OuterString As String, Optional ByVal SelectString As Boolean = True)
        ViewWrapper.EnsureHtmlVisible()

        Dim ep1 As EnvDTE.EditPoint = ViewWrapper.EditPointAtLineAndOffset(ssi.OuterLine, ssi.OuterChar)
        Dim ep2 As EnvDTE.EditPoint = ViewWrapper.EditPointAtLineAndOffset(ssi.OuterEndLine, ssi.OuterEndChar)
        ViewWrapper.ReplaceText(ep1, ep2, OuterString, vsFindOptions.vsFindOptionsNone)

        ' Positions are re-read from the edit points after the replace, so they describe the new
        ' outer string.
        ssi.SetOuterPosStartEnd2(ep1.Line, ep1.LineCharOffset, ep2.Line, ep2.LineCharOffset, OuterString)

        If SelectString Then
            'select what we just did
            Dim sel As EnvDTE.TextSelection = ViewWrapper.TextDoc.Selection
            ' The selection starts at the end and extends back to the start, leaving the caret at
            ' the start.
            sel.MoveToLineAndOffset(ep2.Line, ep2.LineCharOffset)
            sel.MoveToLineAndOffset(ep1.Line, ep1.LineCharOffset, True)
            ShowToolWindow()
        End If

    End Sub

    ''' <summary>
    ''' Inserts a meta:resourcekey attribute into the given HTML element, unless it already has one.
    ''' </summary>
    ''' <param name="ViewWrapper"></param>
    ''' <param name="hni">The HTML element to which the resourcekey is added.</param>
    ''' <param name="SelectString"></param>
    Private Sub InsertMetaResourceKey _
            (ByVal ViewWrapper As TextViewWrapper, ByVal hni As HtmlStringInfo, Optional ByVal SelectString As Boolean = True)
        ' Nothing is inserted twice when the element already carries a resource key.
        If hni.ResourceKeyPresent Then
            'this string already has a resourcekey, do nothing
        Else
            ViewWrapper.EnsureHtmlVisible()
            hni.InsertMetaResourceKey(ViewWrapper, True)
            ViewWrapper.SaveConditional()
        End If
    End Sub

    Private Sub InsertMetaResourceKeyEx _
            (ByVal Node As clsLanguageGridRow, ByVal ForHiddenNode As Boolean, ByVal ViewWrapper As TextViewWrapper)

        Dim hni As HtmlStringInfo = Node.AssociatedObject

        ' Enabled maps the node type to its enabled form, so enabled and disabled variants share
        ' these cases.
        Select Case modGlobal.Enabled(Node.NodeType)
            Case enumNodeType.ntAspAttribute, enumNodeType.ntAspInferredAttrib
                Dim AspTagParent As HtmlStringInfo = hni.Parent
                ' The walk goes up to the nearest ASP or HTML tag, or to the page itself (the Page
                ' directive's Title), and stops at the root if none is found. That is why the tag
                ' type is checked again after the loop.
                While AspTagParent.AspNodeType <> enumAspNodeType.AspTag AndAlso AspTagParent.AspNodeType <> enumAspNodeType.HtmlTag AndAlso AspTagParent.AspNodeType <> enumAspNodeType.Component
                    If AspTagParent.Parent Is Nothing Then
                        'this should not occur, need to throw out this Case...
                        Exit While
                    End If
                    AspTagParent = AspTagParent.Parent
                End While
                If AspTagParent.AspNodeType = enumAspNodeType.AspTag OrElse AspTagParent.AspNodeType = enumAspNodeType.HtmlTag OrElse AspTagParent.AspNodeType = enumAspNodeType.Component Then
                    ' A parent that already has a valid database name would not be found by the
                    ' scan under its automatic name, so it is left alone when hiding.
                    If ForHiddenNode AndAlso AspTagParent.DatabaseNameValid Then
                        'this property is already named, in which case it would not be found by the scan, which would find an "automatic" name
                        Exit Select
                    End If
                    Dim pit As EnvDTE.ProjectItem = Node.MLProject.FormsAndControls.GetPitByInternalName(Node.ComponentName)
                    InsertMetaResourceKey(ViewWrapper, AspTagParent)
                    Node.FullName = hni.DatabaseName
                End If
            Case enumNodeType.ntAspTag, enumNodeType.ntAspTagInferredText
                If ForHiddenNode AndAlso hni.DatabaseNameValid Then
                    'this property is already named, in which case it would not be found by the scan, which would find an "automatic" name
                    Exit Select
                End If
                Dim pit As EnvDTE.ProjectItem = Node.MLProject.FormsAndControls.GetPitByInternalName(Node.ComponentName)
                InsertMetaResourceKey(ViewWrapper, hni)
                Node.FullName = hni.DatabaseName
            Case enumNodeType.ntHtmlStringEnabled
                Dim pit As EnvDTE.ProjectItem = Node.MLProject.FormsAndControls.GetPitByInternalName(Node.ComponentName)
                ' Hidden strings become literals without meta:resourcekey. Only visible strings
                ' get the attribute.
                ConvertToAspLiteral(ViewWrapper, hni, Not ForHiddenNode)
                Node.FullName = hni.DatabaseName
        End Select
    End Sub

    ''' <summary>
    ''' Removes just the given MetaResourceKey from the HTML element clicked on.
    ''' </summary>
    ''' <param name="ViewWrapper"></param>
    ''' <param name="hni">The information about the HTML element from which to delete the MetaResourceKey.</param>
    Private Sub RemoveMetaResourceKey(ByVal MLProject As clsProject, ByVal ComponentName As String, ByVal ViewWrapper As TextViewWrapper, _
                ByVal hni As HtmlStringInfo)

        ViewWrapper.EnsureHtmlVisible()
        hni.RemoveMetaResourceKey(ViewWrapper)
        ViewWrapper.SaveConditional()
        ShowToolWindow()

        Dim DatabaseControlName As String = hni.DatabaseControlName
        If DatabaseControlName IsNot Nothing Then
            MLProject.ProjectInfo.RemoveProperties(ComponentName, DatabaseControlName)
        End If
    End Sub


    Private Sub RemoveMetaResourceKeyEx(ByVal Node As clsLanguageGridRow, ByVal ViewWrapper As TextViewWrapper)
        Dim hni As HtmlStringInfo = Node.AssociatedObject
        Select Case modGlobal.Enabled(Node.NodeType)
            Case enumNodeType.ntHtmlStringEnabled
                ConvertToHtmlText(ViewWrapper, hni)
            Case enumNodeType.ntAspTagInferredText
                Dim Text As String = hni.Text
                hni.LoadEditPositions(ViewWrapper)
                hni.InsertTextAttribute(ViewWrapper, Text)
                hni.SaveEditPositions()
                ' Once the Text attribute is written back, the node becomes a disabled ASP tag.
                Node.NodeType = enumNodeType.ntAspTagDisabled
            Case Else
                Dim AspTagParent As HtmlStringInfo = hni
                ' The walk stops at the nearest ASP tag, HTML tag, Algorithm node or the page itself.
                Do Until AspTagParent Is Nothing
                    Select Case AspTagParent.AspNodeType
                        Case enumAspNodeType.Component, enumAspNodeType.AspTag, enumAspNodeType.HtmlTag, enumAspNodeType.Algorithm
                            Exit Do
                        Case Else
                            AspTagParent = AspTagParent.Parent
                    End Select
                Loop
                ' Having no ID attribute is taken to mean the text was inferred, and this affects
                ' whether the tag still needs its key.
                Dim isInferredAttribText As Boolean = hni.TagIdAttribute Is Nothing
                ' The key is removed only when the tag no longer requires it.
                If Not AspTagParent.ResourceTagRequired(isInferredAttribText) Then
                    RemoveMetaResourceKey(Node.MLProject, Node.ComponentName, ViewWrapper, AspTagParent)
                End If
        End Select
    End Sub

    Private Sub F3Ev_BeforeExecute(ByVal Guid As String, ByVal ID As Integer, ByVal CustomIn As Object, ByVal CustomOut As Object, ByRef CancelDefault As Boolean) Handles F3Ev.BeforeExecute
        If lblTip.Visible AndAlso LangEdit IsNot Nothing Then
            'if we get here it means F3 was hit while editing a cell...so, simulate a FIND NEXT
            Dim windowKind = oDte.ActiveWindow.ObjectKind
            Const vsWindowKindFindReplace As String = "{611e332f-b0e6-4940-a9b8-3dc90ee812ac}"
            ' Find-next is simulated only when the Find/Replace window is active. The window-kind
            ' GUID is compared without regard to case.
            If String.Compare(windowKind, vsWindowKindFindReplace, True) = 0 Then
                CancelDefault = True
                ' F12 in the cell editor performs find-next, so F3 is passed on as F12.
                Dim ev = New KeyEventArgs(Keys.F12)
                LangEdit_KeyDown(LangEdit, ev)
            End If
        End If
    End Sub

    Private Sub EscapeEv_BeforeExecute(ByVal Guid As String, ByVal ID As Integer, ByVal CustomIn As Object, ByVal CustomOut As Object, ByRef CancelDefault As Boolean) Handles EscapeEv.BeforeExecute
        If lblTip.Visible AndAlso LangEdit IsNot Nothing Then
            Dim tgv As TreeGridViewVirtual.TreeGridView = LangEdit.EditingControlDataGridView
            'if we get here it means Escape was hit while editing a cell
            LangEdit.Text = mEditCell.Value
            mEditCancelled = True
            ' Moving the current cell to column 0 ends the edit. CancelDefault then keeps the IDE
            ' from also handling Escape.
            tgv.CurrentCell = tgv.Rows(LangEdit.EditingControlRowIndex).Cells(0)
            CancelDefault = True
        End If
    End Sub

    'Standard VS events
    Private Sub OptionsEv_AfterExecute(ByVal Guid As String, ByVal ID As Integer, ByVal CustomIn As Object, ByVal CustomOut As Object) Handles OptionsEv.AfterExecute
        ' re-read the text editor colours if the tool window uses them
        If AddInSettings.ColourConfig = clsAddInSettings.enumColourConfig.UseTextEditorColours Then
            ' Colours are re-read before they are reapplied, so the grid follows changes made in
            ' the Options dialog.
            GetTextEditorColours()
            SetupColours()
        End If
    End Sub

#Region "Customer-specific option"

    Private Sub UpdateMlStringToUseUnderscore(ByVal MLProject As clsProject)
        ' This runs once per project. The attribute is set even when the module is missing, so it
        ' is never retried.
        If Not MLProject.ProjectInfo.GetBooleanAttribute("QueryUseUnderscore", False) Then
            Dim ItemName As String = MLProject.MlStringModuleName
            Dim MLstringPit As EnvDTE.ProjectItem = MLProject.GetPit(ItemName)
            If MLstringPit IsNot Nothing Then
                Using ViewWrapper As New TextViewWrapper(MLstringPit, False)
                    Dim td As TextDocument = ViewWrapper.TextDoc
                    If td IsNot Nothing Then
                        ' For any other language the module is left unchanged, but the attribute
                        ' is still set below.
                        Select Case MLProject.ProgrammingLanguage
                            Case enumProgrammingLanguage.clVisualBasic
                                ' The pattern matches ( StringID.ToString() ) with any whitespace
                                ' inside the parentheses and prefixes the ID with "_". After the
                                ' replacement the text no longer matches, so a second run changes
                                ' nothing.
                                td.ReplacePattern("\([ \f\n\r\t\v]*StringID\.ToString\(\)[ \f\n\r\t\v]*\)", "( ""_"" & StringID.ToString() )", _
                                    vsFindOptions.vsFindOptionsRegularExpression, Nothing)
                            Case enumProgrammingLanguage.clCSharp
                                td.ReplacePattern("\([ \f\n\r\t\v]*StringID\.ToString\(\)[ \f\n\r\t\v]*\)", "( ""_"" + StringID.ToString() )", _
                                vsFindOptions.vsFindOptionsRegularExpression, Nothing)
                            Case enumProgrammingLanguage.clCpp
                                td.ReplacePattern("\([ \f\n\r\t\v]*StringID\.ToString\(\)[ \f\n\r\t\v]*\)", "( String::Concat ( S""_"", StringID.ToString() ) )", _
                                vsFindOptions.vsFindOptionsRegularExpression, Nothing)
                        End Select
                        ViewWrapper.SaveConditional()
                    End If
                End Using
            End If
            MLProject.ProjectInfo.SetBooleanAttribute("QueryUseUnderscore", True)
        End If
    End Sub
#End Region

#Region "Customer-specific options: Infragistics"

    Private Sub FixInfragisticsResourecNames(ByVal MLProject As clsProject)
        ActionPreScanControlsProgressBar(MLProject, ml_string(915, "Determining Resource Names"), True)

        ' Store updates are batched while every designer form is processed, then written out when
        ' batching is switched off.
        MLProject.TranslationStore.BulkUpdate = True
        MLProject.ProjectInfo.BulkUpdate = True
        ' Only forms and controls with their designer selected are processed.
        For Each fac As clsFormOrControl In MLProject.FormsAndControls.WithDesignerSelected
            FixInfragisticsResourecNamesCore(fac)
        Next
        MLProject.TranslationStore.BulkUpdate = False
        MLProject.ProjectInfo.BulkUpdate = False

    End Sub

#End Region

End Class
