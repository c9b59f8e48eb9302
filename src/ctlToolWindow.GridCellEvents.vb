' Handles the cell, key and search events shared by the three virtual-mode TreeGridView grids for
' controls, source and resources. CellValueNeeded builds each cell's text, tooltip and colours on
' demand from the node's project and translation store, and stores the translation status on the
' cell. An edit runs EditingControlShowing, which records mEditCell and resets mEditCancelled,
' then CellBeginEdit, CellValuePushed (writes name, comment or translation) and CellEndEdit
' (applies a changed status and clears the edit state). Space toggles selection, hiding or module
' ignoring through the shared DirtyNodes list, and typed letters drive an incremental search that
' SearchTimer closes.
Imports EnvDTE
Imports EnvDTE80
Imports System.Collections.Generic
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Windows.Forms
Imports TreeGridViewVirtual

Imports MultiLangUtil
Imports clsProject = MultiLang.clsProject
Imports System.ComponentModel

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The grid holds no values of its own, so each request resolves the row's clsLanguageGridRow
    ''' through its virtual index. The comment column reads IStringID.Comment. Language columns work
    ''' out text, tooltip and colours, then set EditStatus and LanguageInProject on the language
    ''' cell, which the editing handlers read later.
    ''' </summary>
    Private Sub tgv_CellValueNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValueEventArgs) Handles tgvControls.CellValueNeeded, tgvSource.CellValueNeeded, tgvResources.CellValueNeeded
        Dim gv As TreeGridView = Nothing
        Dim cell As DataGridViewCell = Nothing
        Dim node As clsLanguageGridRow = Nothing
        Try
            gv = CType(sender, TreeGridView)
            cell = gv.Rows(e.RowIndex).Cells(e.ColumnIndex)
            node = CType(gv.GetNodeForVirtualIndex(e.RowIndex), clsLanguageGridRow)
        Catch ex As Exception
            ' If a row has been deleted, the grid sometimes request it's value. Just ignore this.
        End Try
        ' Any failed guard returns without setting e.Value. This covers a row lookup that threw, a
        ' node with no project and a project with no translation store.
        If node Is Nothing Then Exit Sub
        If node.MLProject Is Nothing Then Exit Sub
        If node.MLProject.TranslationStore Is Nothing Then Exit Sub
        ' The comment column is tested first. Its index can fall inside the language range (the
        ' editing handlers exclude it explicitly), so testing it first keeps it out of the
        ' language branch even when it yields no value. A StringId of -1 means the node has no
        ' string, so it gets no comment.
        If e.ColumnIndex = gCommentCol Then
            If IsEnabled(node.NodeType) Then
                Dim id As Integer = node.StringId
                If id <> -1 Then
                    Dim sid As IStringID = node.MLProject.TranslationStore.GetStringID(id)
                    If sid IsNot Nothing Then
                        e.Value = sid.Comment
                        ' The node keeps a copy of the stored comment, taken each time the cell is
                        ' shown.
                        node.Comment = sid.Comment
                        Exit Sub
                    End If
                End If
            End If
        ElseIf e.ColumnIndex >= enumTgvColumns.FirstLanguage AndAlso e.RowIndex >= 0 Then
            ' The language column supplies the IETF tag and the language cell receives the status.
            ' If either cast fails, no value is set.
            Dim ol As clsDgvLanguageTextColumn = TryCast(gv.Columns(e.ColumnIndex), clsDgvLanguageTextColumn)
            Dim cl As clsDgvLanguageTextCell = TryCast(cell, clsDgvLanguageTextCell)

            If ol IsNot Nothing Then
                If cl IsNot Nothing Then
                    Dim SelectedLanguageIetfTag As String = ol.LanguageIetfTag
                    Dim sid As Integer
                    Dim t As ITranslation
                    Dim s As String = ""
                    ' These defaults survive when no translation is found: plain colours, not a
                    ' fallback, and status tsUnknown.
                    Dim backcol As Color = PlainTextBackground
                    Dim forecol As Color = PlainTextForeground
                    Dim IsFallbackTranslation As Boolean = False
                    Dim EditStatus As ITranslation.enumTranslationStatus = ITranslation.enumTranslationStatus.tsUnknown
                    Dim proj As clsProject = node.MLProject
                    ' Rows from different projects share the same columns, so a column's language
                    ' may not be in this node's project. In that case the cell gets an empty
                    ' string and LanguageInProject False.
                    Dim LanguageInProject As Boolean = False
                    If proj Is Nothing Then
                        Log("MLProject is null in tgv_CellValueNeeded()")
                    Else
                        If proj.Languages Is Nothing Then
                            Log("MLProject.Languages is null in tgv_CellValueNeeded()")
                        Else
                            If proj.Languages.ExistsByIetfTag(SelectedLanguageIetfTag) Then LanguageInProject = True
                        End If
                    End If
                    If LanguageInProject Then
                        ' A project row shows only the "(Original language)" marker, in dimmed
                        ' colours, and only in its original-language column. Its other language
                        ' cells stay empty.
                        If node.NodeType = enumNodeType.ntProject Then
                            If proj.IsOriginalLanguage(SelectedLanguageIetfTag) Then
                                s = ml_string(3651, "(Original language)")
                                cell.Style.ForeColor = Color.DarkGray
                                cell.Style.SelectionForeColor = Color.WhiteSmoke
                            End If
                        Else
                            Dim ts As ITranslationStore = proj.TranslationStore
                            If ts IsNot Nothing Then
                                sid = node.StringId
                                t = Nothing
                                ' A lookup needs an enabled node type, a real string id and a
                                ' non-empty tag. Otherwise t stays Nothing, and only a
                                ' translatable node in the original-language column gets its
                                ' original text.
                                If IsEnabled(node.NodeType) AndAlso sid <> -1 AndAlso SelectedLanguageIetfTag.Length <> 0 Then
                                    t = ts.TranslationForIDAndLang(sid, SelectedLanguageIetfTag)
                                    ' There is no translation for the column's language, so the
                                    ' tag is swapped for its fallback and the lookup is tried once
                                    ' more. An empty fallback tag skips that second lookup.
                                    ' IsFallbackTranslation stays True even if the fallback also
                                    ' finds nothing, so the original text is then painted in
                                    ' fallback colours.
                                    If t Is Nothing Then
                                        IsFallbackTranslation = True
                                        EditStatus = ITranslation.enumTranslationStatus.tsUnknown
                                        SelectedLanguageIetfTag = proj.Languages.FallBackIetfTag(SelectedLanguageIetfTag)
                                        If SelectedLanguageIetfTag.Length > 0 Then
                                            t = ts.TranslationForIDAndLang(sid, SelectedLanguageIetfTag)
                                        End If
                                    Else
                                        ' Only a direct hit carries its real status. A fallback
                                        ' leaves EditStatus at tsUnknown, so a status chosen while
                                        ' editing is compared against tsUnknown.
                                        EditStatus = t.Status
                                    End If
                                    If t Is Nothing Then
                                        s = node.OriginalText
                                    Else
                                        s = t.Text

                                        ' The tooltip is assigned even when status tooltips are
                                        ' off. The empty string then clears a tooltip left from an
                                        ' earlier value of this cell.
                                        Dim tooltip As String = ""
                                        If AddInSettings.TranslationStatusTooltips Then
                                            If IsFallbackTranslation Then
                                                tooltip = ml_string(1277, "Status: Fallback")
                                            Else
                                                Select Case t.Status
                                                    Case ITranslation.enumTranslationStatus.tsUnknown : tooltip = ml_string(1276, "Status: Unknown")
                                                    Case ITranslation.enumTranslationStatus.tsOriginalText : tooltip = ml_string(1275, "Status: Original text")
                                                    Case ITranslation.enumTranslationStatus.tsEdited : tooltip = ml_string(1274, "Status: Edited")
                                                    Case ITranslation.enumTranslationStatus.tsGlobalDatabase : tooltip = ml_string(1273, "Status: Global database")
                                                    Case ITranslation.enumTranslationStatus.tsExcelImport : tooltip = ml_string(1272, "Status: Spreadsheet import")
                                                    Case ITranslation.enumTranslationStatus.tsOnlineTranslation : tooltip = ml_string(1271, "Status: Online translation")
                                                    Case ITranslation.enumTranslationStatus.tsImportedLocalization : tooltip = ml_string(1270, "Status: Imported localization")
                                                    Case ITranslation.enumTranslationStatus.tsOutOfDate : tooltip = ml_string(1539, "Status: Out of date")
                                                End Select
                                            End If
                                        End If
                                        cell.ToolTipText = tooltip

                                        ' Status colours apply only to a translation in the
                                        ' column's own language. GetStatusColoursGrid gets backcol
                                        ' and forecol, which the styling below applies.
                                        If Not IsFallbackTranslation Then
                                            If AddInSettings.TranslationStatusColours Then
                                                GetStatusColoursGrid(t.Status, backcol, forecol)
                                            End If
                                        End If
                                    End If
                                ElseIf IsTranslatable(node.NodeType) AndAlso proj.IsOriginalLanguage(SelectedLanguageIetfTag) Then
                                    s = node.OriginalText
                                End If
                                ' Styles take precedence in this order: fallback colours first,
                                ' then red text on the status background for tsOutOfDate, then the
                                ' status or plain colours.
                                If IsEnabled(node.NodeType) Then
                                    If IsFallbackTranslation Then
                                        cell.Style.BackColor = FallbackBackground
                                        cell.Style.ForeColor = FallbackForeground
                                        cell.Style.SelectionForeColor = Color.WhiteSmoke
                                    ElseIf t IsNot Nothing AndAlso t.Status = ITranslation.enumTranslationStatus.tsOutOfDate Then
                                        cell.Style.ForeColor = Color.Red
                                        cell.Style.BackColor = backcol
                                        cell.Style.SelectionForeColor = Color.Red
                                    Else
                                        cell.Style.BackColor = backcol
                                        cell.Style.ForeColor = forecol
                                        cell.Style.SelectionForeColor = SelectedTextForeground
                                    End If
                                Else
                                    ' A disabled but translatable node is drawn in the
                                    ' not-selected colours. Other disabled node types keep their
                                    ' current style.
                                    If IsTranslatable(node.NodeType) Then
                                        cell.Style.BackColor = NotSelectedBackground
                                        cell.Style.ForeColor = NotSelectedForeground
                                        cell.Style.SelectionForeColor = SelectedTextForeground
                                    End If
                                End If
                                ' Escape sequences are shown only for source-code nodes or
                                ' unmanaged projects, and only when ReallyShowEscapeSequences is
                                ' set. CellValuePushed calls UnEscape under the same condition, so
                                ' the two tests must stay in step or edited text would be stored
                                ' escaped.
                                If IsSourceCodeInclRazor(node.NodeType) OrElse Not proj.ManagedCode Then
                                    '   Source code preview
                                    If proj.ReallyShowEscapeSequences Then
                                        s = Escape(s, proj.ProgrammingLanguage, node.IsVerbatim)
                                    End If
                                End If
                                If sid <> -1 Then
                                    If IsEnabled(node.NodeType) Then
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' These are set on every path that reaches a language cell, including when the
                    ' language is not in the project. EditingControlShowing copies EditStatus into
                    ' NewEditStatus, and CellEndEdit compares the two.
                    cl.EditStatus = EditStatus
                    cl.LanguageInProject = LanguageInProject
                    e.Value = s
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' An edit is cancelled for a read-only cell, an unresolved node or a disabled node type. A
    ''' language column only shows a tip about Translation Memory, and the edit goes ahead. When the
    ''' UI is disabled or no project is active, nothing is cancelled.
    ''' </summary>
    Private Sub tgv_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles tgvControls.CellBeginEdit, tgvSource.CellBeginEdit, tgvResources.CellBeginEdit
        Try
            If mUIEnabled And ActiveProjects.Count > 0 Then
                Dim cell As DataGridViewCell = Nothing
                Dim node As clsLanguageGridRow = Nothing
                Try
                    Dim tv As TreeGridView = CType(sender, TreeGridView)
                    cell = tv.Rows(e.RowIndex).Cells(e.ColumnIndex)
                    node = CType(tv.GetNodeForVirtualIndex(e.RowIndex), clsLanguageGridRow)
                Catch ex As Exception
                End Try

                ' The lookups are in a Try with an empty Catch, so node can still be Nothing here.
                ' That is why it is tested before its NodeType is read.
                If cell.ReadOnly Then
                    e.Cancel = True
                ElseIf node Is Nothing Then
                    e.Cancel = True
                ElseIf Not IsEnabled(node.NodeType) Then
                    e.Cancel = True
                ElseIf e.ColumnIndex >= enumTgvColumns.FirstLanguage AndAlso e.ColumnIndex <> gCommentCol Then
                    ' gdb being Nothing means there is no translation memory, so the tip explains
                    ' why F3 would not help.
                    If gdb Is Nothing Then
                        ShowTip(ml_string(954, "Translation Memory not available. Check configuration of global database."))
                    Else
                        ShowTip(ml_string(870, "Use F3 (or F12) for Translation Memory"))
                    End If
                End If
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' A click in the Hidden column toggles hiding. A click in the Flags column opens the merge
    ''' dialog for a text that duplicates another when case is ignored.
    ''' </summary>
    Private Sub tgv_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles tgvControls.CellContentClick, tgvSource.CellContentClick, tgvResources.CellContentClick
        Try
            If e.ColumnIndex = enumTgvColumns.Hidden Then
                If mUIEnabled And ActiveProjects.Count > 0 Then
                    Dim tv As TreeGridView = CType(sender, TreeGridView)
                    Dim node As clsLanguageGridRow = TryCast(tv.GetNodeForVirtualIndex(e.RowIndex), clsLanguageGridRow)
                    If node IsNot Nothing Then
                        ' An unselected row acts alone. Clicking a selected row applies the change
                        ' to all selected translatable nodes. Either way the new state is the
                        ' inverse of the clicked node's state.
                        Dim DirtyNodes As New List(Of clsLanguageGridRow)
                        If Not node.Selected Then
                            DirtyNodes.Add(node)
                        Else
                            GetSelectedTranslatableNodes(tv, DirtyNodes)
                        End If
                        ' Source and controls rows count as hidden when either IsHidden or
                        ' IsHiddenString is set; resource rows test only IsHidden. For example, a
                        ' source node with IsHiddenString True passes False, while a node with
                        ' neither flag set passes True.
                        If tv Is tgvSource Then
                            ShowOrHideSourceNodes(Not node.IsHidden AndAlso Not node.IsHiddenString, DirtyNodes, True, AddInSettings.HideInSourceCode)
                        ElseIf tv Is tgvControls Then
                            ShowOrHideControlsAndHtmlNodes(Not node.IsHidden AndAlso Not node.IsHiddenString, DirtyNodes)
                        ElseIf tv Is tgvResources Then
                            ShowOrHideResourceNodes(Not node.IsHidden, DirtyNodes)
                        End If
                    End If
                End If
            ElseIf e.ColumnIndex = enumTgvColumns.Flags Then
                If mUIEnabled And ActiveProjects.Count > 0 Then
                    Dim tgv As TreeGridView = CType(sender, TreeGridView)
                    Dim node As clsLanguageGridRow = CType(tgv.GetNodeForVirtualIndex(e.RowIndex), clsLanguageGridRow)
                    If node IsNot Nothing Then
                        If node.TextIsDuplicate_CI Then
                            ' The duplicate check looks only at the flags, and the merge starts
                            ' from the project's original culture and the node's string id.
                            ShowMergeTranslations(node.MLProject.OriginalCultureInfo, node.MLProject, node.StringId, False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' CellEndEdit applies a status chosen during the edit. It writes the status only when
    ''' NewEditStatus differs from the EditStatus the cell was shown with, an existing translation
    ''' is found and the project's LicenseCheck passes. Afterwards it always refreshes the projects
    ''' list and clears LangEdit and mEditCell.
    ''' </summary>
    Private Sub tgv_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles tgvControls.CellEndEdit, tgvSource.CellEndEdit, tgvResources.CellEndEdit
        Try
            If e.ColumnIndex >= enumTgvColumns.FirstLanguage AndAlso e.ColumnIndex <> gCommentCol Then
                Dim proj As clsProject = Nothing
                Dim node As clsLanguageGridRow = Nothing
                Dim LangCell As clsDgvLanguageTextCell = Nothing
                Dim LangColumn As clsDgvLanguageTextColumn = Nothing
                Try
                    Dim tgv As TreeGridView = CType(sender, TreeGridView)
                    node = CType(tgv.GetNodeForVirtualIndex(e.RowIndex), clsLanguageGridRow)
                    ' The cell comes from mEditCell, recorded in EditingControlShowing, not from
                    ' the event's row and column.
                    LangCell = TryCast(mEditCell, clsDgvLanguageTextCell)
                    LangColumn = TryCast(tgv.Columns(e.ColumnIndex), clsDgvLanguageTextColumn)
                    proj = node.MLProject
                Catch ex As Exception
                End Try
                If LangColumn IsNot Nothing Then
                    If node IsNot Nothing Then
                        If LangCell IsNot Nothing Then
                            If proj IsNot Nothing Then
                                ' CellValuePushed already sets EditStatus to NewEditStatus after a
                                ' text change, so this branch handles an edit in which only the
                                ' status was changed.
                                If LangCell.EditStatus <> LangCell.NewEditStatus Then
                                    Dim t As ITranslation = proj.TranslationStore.TranslationForIDAndLang(node.StringId, LangColumn.LanguageIetfTag)
                                    If t IsNot Nothing Then
                                        If proj.LicenseCheck(LangCell.NewEditStatus) Then
                                            proj.TranslationStore.SetTranslationStatus(t, LangCell.NewEditStatus)
                                            ' This tests the status from before the change,
                                            ' because EditStatus is updated only afterwards.
                                            ' Leaving tsOutOfDate is what triggers
                                            ' CheckPreviousTextComment.
                                            If LangCell.EditStatus = ITranslation.enumTranslationStatus.tsOutOfDate Then
                                                proj.CheckPreviousTextComment(node.StringId)
                                            End If
                                            ' Every row that uses the same string id is
                                            ' invalidated, since all of them show this
                                            ' translation.
                                            modNewGridsUtil.InvalidateNodesForStringId(proj.TranslationStore, node.StringId)
                                            ' If the license check fails, EditStatus is left
                                            ' unchanged, so the cell still shows the stored
                                            ' status.
                                            LangCell.EditStatus = LangCell.NewEditStatus
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' This runs for every column and even when nothing changed, so the edit state is
            ' always reset for the next EditingControlShowing.
            ShowProjectsList()
            LangEdit = Nothing
            mEditCell = Nothing
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Only the header cell of the flags column is painted here. Every other cell keeps default
    ''' painting because e.Handled stays False.
    ''' </summary>
    Private Sub tgv_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles tgvControls.CellPainting, tgvSource.CellPainting, tgvResources.CellPainting
        ' RowIndex -1 is the header. The flags column's header is drawn without its text and shows a
        ' 16-pixel image centred by the -8 offsets: a cell 24 wide at X 100 puts the image at X
        ' 104.
        If e.RowIndex = -1 AndAlso e.ColumnIndex = enumTgvColumns.Flags Then
            ' Paint the cell without its content
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All And Not DataGridViewPaintParts.ContentForeground)
            ' Find image index for current cell
            Dim imageIndex As Integer = enumToolbarImages.tiFlag
            ' Draw image
            e.Graphics.DrawImageUnscaled(ilToolbar.Images(imageIndex), e.CellBounds.X + e.CellBounds.Width / 2 - 8, e.CellBounds.Y + e.CellBounds.Height / 2 - 8)
            ' Mark paint event as handled
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' CellValuePushed writes an edited value back into the model. It is skipped entirely while the
    ''' UI is disabled or mEditCancelled is set. The Name column renames resources (resource grid
    ''' only), the comment column updates the string's comment, and language columns store the
    ''' translation.
    ''' </summary>
    Private Sub tgv_CellValuePushed(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValueEventArgs) Handles tgvControls.CellValuePushed, tgvSource.CellValuePushed, tgvResources.CellValuePushed
        Try
            If mUIEnabled Then
                If Not mEditCancelled Then
                    Dim gv As TreeGridView = Nothing
                    Dim cell As DataGridViewCell = Nothing
                    Dim proj As clsProject = Nothing
                    Dim Cancelled As Boolean = False
                    Dim node As clsLanguageGridRow = Nothing
                    ' A null or empty value becomes the empty string, so the comparisons below
                    ' never see Nothing.
                    Dim s As String = CStr(e.Value)
                    If String.IsNullOrEmpty(s) Then s = ""
                    Try
                        gv = CType(sender, TreeGridView)
                        cell = gv.Rows(e.RowIndex).Cells(e.ColumnIndex)
                        node = CType(gv.GetNodeForVirtualIndex(e.RowIndex), clsLanguageGridRow)
                    Catch ex As Exception
                    End Try
                    If node Is Nothing Then Exit Sub
                    If node.MLProject Is Nothing Then Exit Sub
                    If node.MLProject.TranslationStore Is Nothing Then Exit Sub
                    proj = node.MLProject
                    If proj Is Nothing Then Exit Sub

                    If e.ColumnIndex = enumTgvColumns.Name Then
                        If gv Is tgvResources Then
                            If Not String.IsNullOrEmpty(s) Then
                                ' The resources for the named-resources namespace are grouped in a
                                ' dictionary keyed by name. It is created and added to the
                                ' project's map the first time it is needed.
                                Dim ResourceMap As Dictionary(Of String, Dictionary(Of String, clsResourceString)) = proj.NamespaceResourceMap
                                Dim ns As Dictionary(Of String, clsResourceString)
                                Dim MapKey As String = proj.KeyForNamespaceForNamedResources
                                If ResourceMap.ContainsKey(MapKey) Then
                                    ns = ResourceMap(MapKey)
                                Else
                                    ns = New Dictionary(Of String, clsResourceString)
                                    ResourceMap.Add(MapKey, ns)
                                End If
                                ' Both names are captured before the node is renamed. ResourceName
                                ' is the key removed from the dictionary and the form.
                                ' PropertyName locates the property and the old references in
                                ' source code.
                                Dim ResourceName As String = node.Name
                                Dim PropertyName As String = node.FullName   ' For resource it's the original name <--> Resource name
                                Dim FullName As String
                                Dim SourceParser As clsSourceParser
                                ' The comparison ignores case. A case-only change, such as Title
                                ' to TITLE, keeps the typed name and skips
                                ' FabricateUniqueResourceName. Any other change is made unique
                                ' against the component's suggested properties and the namespace's
                                ' existing names.
                                If String.Compare(ResourceName, s, True) <> 0 Then
                                    Dim SuggestedProperties As ICollection(Of IControlProperty) = proj.ProjectInfo.PropertiesForComponent(node.ComponentName)
                                    s = proj.FabricateUniqueResourceName(s, SuggestedProperties, "", ns)
                                End If
                                FullName = s
                                node.Name = s
                                node.FullName = FullName
                                With proj.ProjectInfo
                                    Dim prop As IControlProperty = proj.ProjectInfo.FindProperty(node.ComponentName, PropertyName)
                                    .SetName(prop, FullName)
                                    .SetResourceName(prop, s)
                                    .SaveProperties()
                                End With
                                ' One parser, built for the project's language and hide-comment
                                ' marker, is shared by both the source-code and the ASP rewrites
                                ' of the old name.
                                SourceParser = New clsSourceParser(proj.ProgrammingLanguage, proj.MlHideCommentString)
                                UpdateResourceNameInSourceCode(proj, PropertyName, FullName, SourceParser)
                                UpdateResourceNameInAspCode(proj, PropertyName, FullName, SourceParser)
                                Dim ResFile As New clsResourceFile(proj.FileForNamedResources, proj.NamespaceForNamedResources)
                                ' The old key is removed before the new entry is added, so keeping
                                ' the same name does not add a duplicate key.
                                If ns.ContainsKey(ResourceName) Then
                                    ns.Remove(ResourceName)
                                End If
                                ns.Add(s, New clsResourceString(ResFile, s, node.OriginalText))
                                Dim frm As clsFormOrControl = proj.FormsAndControls.FindByInternalName(proj.FileForNamedResources)
                                If frm IsNot Nothing Then
                                    ' The old resource is deleted from the form or control that
                                    ' owns the named-resources file, if one is found.
                                    frm.DeleteResource(ResourceName)
                                End If
                                StoreDirtyResources(proj, True)
                            End If
                        End If
                    ElseIf e.ColumnIndex = gCommentCol Then
                        ' A comment is written only when it differs from both the cell and the
                        ' stored IStringID comment. UpdateComment's result replaces the shared
                        ' DirtyNodes list, which StoreDirtyResourcesForDirtyNodes then saves.
                        If cell.Value <> s Then
                            If IsEnabled(node.NodeType) Then
                                Dim sid As IStringID = proj.TranslationStore.GetStringID(node.StringId)
                                If sid IsNot Nothing Then
                                    If sid.Comment <> s Then
                                        DirtyNodes = UpdateComment(node, s)
                                        StoreDirtyResourcesForDirtyNodes(True)
                                    End If
                                End If
                            End If
                        End If
                    ElseIf e.ColumnIndex >= enumTgvColumns.FirstLanguage Then
                        Dim lc As clsDgvLanguageTextCell = Nothing
                        Dim LangColumn As clsDgvLanguageTextColumn = Nothing
                        Try
                            lc = TryCast(cell, clsDgvLanguageTextCell)
                            LangColumn = TryCast(gv.Columns(e.ColumnIndex), clsDgvLanguageTextColumn)
                        Catch ex As Exception
                        End Try
                        If LangColumn IsNot Nothing Then
                            If lc IsNot Nothing Then
                                If cell.Value <> s Then
                                    ' The target culture comes from the column's tag. The escape
                                    ' test below mirrors the one in CellValueNeeded, so text shown
                                    ' escaped is stored unescaped.
                                    Dim lang As MyCultureInfo = proj.Languages.GetByIetfTag(LangColumn.LanguageIetfTag)
                                    If IsSourceCodeInclRazor(node.NodeType) OrElse Not proj.ManagedCode Then
                                        '   Source code preview
                                        If proj.ReallyShowEscapeSequences Then
                                            s = UnEscape(s, proj.ProgrammingLanguage, node.IsVerbatim)
                                        End If
                                    End If
                                    ' The text is saved with the status chosen during the edit,
                                    ' NewEditStatus.
                                    UpdateLanguageString(node, s, lc.NewEditStatus, lang, False, enumMultipleUsageBehaviour.MultipleUsageAlwaysForGlobalOrOnline, True, Cancelled)
                                    ' Cancelled starts False and is read only after
                                    ' UpdateLanguageString, so only that call can make it True. In
                                    ' that case only the row is redrawn; otherwise the dirty
                                    ' resources are stored.
                                    If Cancelled Then
                                        node.InvalidateRow()
                                    Else
                                        StoreDirtyResourcesForDirtyNodes(True)
                                    End If
                                    ' After this, EditStatus equals NewEditStatus, so CellEndEdit
                                    ' finds nothing left to change for this edit.
                                    lc.EditStatus = lc.NewEditStatus
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Because a handler exists, the grid does not show its own error dialog. The error is only
    ''' logged with the grid and the cell position.
    ''' </summary>
    Private Sub tgv_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles tgvControls.DataError, tgvSource.DataError, tgvResources.DataError
        Log(String.Format("Data error in {0}, row={1}, col={2}", sender.ToString, e.RowIndex, e.ColumnIndex))
    End Sub

    ''' <summary>
    ''' This starts the edit state the later handlers rely on: LangEdit holds the text box,
    ''' mEditCell the cell, and mEditCancelled starts False. NewEditStatus starts equal to
    ''' EditStatus, so leaving the status alone means CellEndEdit writes nothing.
    ''' </summary>
    Private Sub tgv_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles tgvControls.EditingControlShowing, tgvSource.EditingControlShowing, tgvResources.EditingControlShowing
        LangEdit = TryCast(e.Control, DataGridViewTextBoxEditingControl)
        Dim gv As TreeGridView = CType(sender, TreeGridView)
        mEditCell = gv.CurrentCell
        mEditCancelled = False
        Dim cl As clsDgvLanguageTextCell = TryCast(mEditCell, clsDgvLanguageTextCell)
        If cl IsNot Nothing Then
            cl.NewEditStatus = cl.EditStatus
        End If
    End Sub

    ''' <summary>
    ''' Space with Ctrl and Shift toggles ignoring the node's module. Shift and Space toggles
    ''' hiding. Space alone, or with Ctrl only, toggles whether translatable nodes are enabled. Left
    ''' collapses the current node and Right expands it.
    ''' </summary>
    Private Sub tgv_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tgvControls.KeyDown, tgvSource.KeyDown, tgvResources.KeyDown
        Try
            If e.KeyCode = Keys.Space Then
                Dim tgv As TreeGridView = CType(sender, TreeGridView)
                If tgv.CurrentRow IsNot Nothing Then
                    Dim node As clsLanguageGridRow = CType(tgv.CurrentNode, clsLanguageGridRow)
                    ' The shared DirtyNodes list is replaced. It holds the current node, or all
                    ' selected translatable nodes when the current row is selected.
                    DirtyNodes = New List(Of clsLanguageGridRow)
                    If Not tgv.CurrentRow.Selected Then
                        DirtyNodes.Add(node)
                    Else
                        GetSelectedTranslatableNodes(tgv, DirtyNodes)
                    End If
                    If (e.Modifiers And Keys.Shift) Then
                        If (e.Modifiers And Keys.Control) Then
                            ' For ignoring modules, the selected rows also add their
                            ' not-translatable nodes, skipping project rows, so whole modules can
                            ' be toggled from any row.
                            If node.Selected Then
                                For Each row As System.Windows.Forms.DataGridViewRow In tgv.SelectedRows
                                    Dim n As clsLanguageGridRow = CType(tgv.GetNodeForVirtualIndex(row.Index), clsLanguageGridRow)
                                    If n.NodeType <> enumNodeType.ntProject Then
                                        If IsNotTranslatable(n.NodeType) Then
                                            DirtyNodes.Add(n)
                                        End If
                                    End If
                                Next
                            End If
                            ' The new ignored state is the inverse of the current node's module
                            ' state, and it is applied to every node in the list.
                            Dim ignored As Boolean = node.MLProject.ProjectInfo.IsIgnoredModule(node.ComponentName)
                            IgnoreModulesForNodes(Not ignored, DirtyNodes)
                        ElseIf IsTranslatable(node.NodeType) Then
                            If tgv Is tgvSource Then
                                ShowOrHideSourceNodes(Not node.IsHidden, DirtyNodes, True, AddInSettings.HideInSourceCode)
                            ElseIf tgv Is tgvControls Then
                                ShowOrHideControlsAndHtmlNodes(Not node.IsHidden, DirtyNodes)
                            ElseIf tgv Is tgvResources Then
                                ShowOrHideResourceNodes(Not node.IsHidden, DirtyNodes)
                            End If
                        End If
                    Else
                        If IsTranslatable(node.NodeType) Then
                            ' Selected is True when the current node is disabled. For example,
                            ' Space on a disabled node enables all listed nodes, and on an enabled
                            ' node disables them.
                            Dim Selected As Boolean = IsNotEnabled(node.NodeType)
                            If tgv Is tgvSource Then
                                '   Source
                                SelectOrDeselectSourceNodes(Selected, DirtyNodes, True, False)
                            ElseIf tgv Is tgvControls Then
                                '   Controls (Forms, Menus, Strings, ...)
                                SelectOrDeselectControlsNodesAllProjects(Selected, DirtyNodes)
                            ElseIf tgv Is tgvResources Then
                                '   Resources
                                SelectOrDeselectResourceNodes(Selected, DirtyNodes)
                            End If
                        End If
                    End If
                End If
            ElseIf e.KeyCode = Keys.Left Then
                Dim tgv As TreeGridView = CType(sender, TreeGridView)
                If tgv.CurrentRow IsNot Nothing Then
                    ' Only the current node is collapsed or expanded, whatever other rows are
                    ' selected.
                    With CType(tgv.CurrentNode, clsLanguageGridRow)
                        .Collapse()
                    End With
                End If
            ElseIf e.KeyCode = Keys.Right Then
                Dim tgv As TreeGridView = CType(sender, TreeGridView)
                If tgv.CurrentRow IsNot Nothing Then
                    With CType(tgv.CurrentNode, clsLanguageGridRow)
                        .Expand()
                    End With
                End If
            ElseIf e.KeyCode = Keys.ControlKey Then

            ElseIf e.KeyCode = Keys.LControlKey Then

            ElseIf e.KeyCode = Keys.RControlKey Then

            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' A letter or digit opens the search panel, adds the character to SearchString and moves focus
    ''' to the search box with the caret at the end. Later typing therefore goes straight into the
    ''' box.
    ''' </summary>
    Private Sub tgv_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tgvControls.KeyPress, tgvSource.KeyPress, tgvResources.KeyPress
        If GeneralSettings.IncrementalSearch Then
            If Char.IsLetterOrDigit(e.KeyChar) Then
                panelIncrementalSearch.Visible = True
                panelIncrementalSearch.BringToFront()
                SearchString += e.KeyChar
                txtIncrementalSearch.Text = SearchString
                txtIncrementalSearch.Focus()
                txtIncrementalSearch.SelectionStart = SearchString.Length
                txtIncrementalSearch.SelectionLength = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restarting the timer keeps the panel open while the user types. SearchString, as it stands,
    ''' is removed from the history before it is replaced by the box text, and then the search runs
    ''' again.
    ''' </summary>
    Private Sub txtIncrementalSearch_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIncrementalSearch.TextChanged
        SearchTimer.Stop()
        SearchTimer.Start()
        If HasContent(SearchString) Then
            SearchInfo.RemoveFromHistory(SearchString)
        End If
        SearchString = txtIncrementalSearch.Text
        IncrementalSearch()
    End Sub

    ''' <summary>
    ''' Enter finds the next match and keeps the panel open by restarting the timer. Escape closes
    ''' it at once by calling the timer handler directly, which does not read its arguments.
    ''' </summary>
    Private Sub txtIncrementalSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtIncrementalSearch.KeyDown
        If e.KeyCode = Keys.Enter Then
            SearchTimer.Stop()
            SearchTimer.Start()
            SearchNext(False)
            txtIncrementalSearch.Focus()
        ElseIf e.KeyCode = Keys.Escape Then
            SearchTimer_Elapsed(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Each call resets SearchInfo to a case-insensitive starts-with search of the current texts,
    ''' going forwards and skipping hidden rows. It first tests the current node of the active tab's
    ''' grid with SearchCore, so a match that is still current stays put. Otherwise it moves on with
    ''' SearchNext. Tab indexes 0, 1 and 2 map to the controls, source and resources grids; any
    ''' other index goes straight to SearchNext.
    ''' </summary>
    Private Sub IncrementalSearch()
        With SearchInfo
            .SearchMode = enumSearchMode.smAll
            .CaseSensitive = False
            .Forwards = True
            .MatchMode = enumMatchMode.StartsWith
            .MatchFullString = False
            .IgnoreAndSigns = True
            .SearchHidden = False
            .LanguageMode = enumSearchLanguages.slCurrentText
            .SearchLangIetfTag = String.Empty
            .SetSearchText(SearchString)
        End With
        ' The next and previous toolbar buttons are enabled only while the search text is valid.
        tsbSearchNext.Enabled = SearchInfo.Valid
        tsbSearchPrev.Enabled = SearchInfo.Valid
        Dim tgv As TreeGridView = Nothing
        Dim ok As Boolean = False
        Select Case Tabber.SelectedIndex
            Case 0
                tgv = tgvControls
            Case 1
                tgv = tgvSource
            Case 2
                tgv = tgvResources
        End Select
        If tgv IsNot Nothing Then
            If tgv.CurrentRow IsNot Nothing Then
                ok = SearchCore(CType(tgv.CurrentNode, clsLanguageGridRow))
            End If
        End If
        If Not ok Then
            SearchNext(False)
        End If
    End Sub

    ''' <summary>
    ''' This ends incremental search: it clears SearchString, hides the panel and returns focus to
    ''' the active tab's grid. It runs when SearchTimer elapses or on Escape, and any exception is
    ''' ignored.
    ''' </summary>
    Private Sub SearchTimer_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles SearchTimer.Elapsed
        Try
            SearchString = String.Empty
            panelIncrementalSearch.Visible = False
            Select Case Tabber.SelectedIndex
                Case 0 : tgvControls.Focus()
                Case 1 : tgvSource.Focus()
                Case 2 : tgvResources.Focus()
            End Select
        Catch ex As Exception
        End Try
    End Sub

End Class
