' Right-clicks on the source, controls and resources grids are turned into one of three context
' menus here: the sun/moon menu for the first column, the check-box menu for the image in the Name
' cell, and the general grid menu elsewhere. Before a menu is shown, the clicked grid, row, node,
' cell, column and language are stored in the shared MouseClick* fields so the menu item handlers
' can act on them. The other handlers swap folder images when nodes expand or collapse, and set
' the read-only state of the comment and rename cells just before each row paints. They also
' toggle node selection when a tree image is clicked and keep column order the same across all
' three grids and every project's translation store. When the current cell changes, the view
' follows to the matching control or source line.
#Region "Imports statements"

Imports System.Text.RegularExpressions
Imports TreeGridViewVirtual

#End Region


Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

#Region "Private event handlers"
    ''' <summary>
    ''' Three mutually exclusive outcomes are checked in order: sun/moon menu, then check-box menu,
    ''' then the general grid menu. Each branch sets the visibility, text and enabled state of its
    ''' items for this click before calling Show. Items that depend on the grid kind or the column
    ''' are reset on every click, because the menus are shared by all three grids.
    ''' </summary>
    Private Sub tgv_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles tgvSource.MouseUp, tgvControls.MouseUp, tgvResources.MouseUp
        Try
            ' did we really click the right mouse button?
            If e.Button <> System.Windows.Forms.MouseButtons.Right Then
                Exit Sub
            End If
            ' With no active project, no menu is built, so the later code that falls back to
            ' ActiveProjects(0) always has at least one project to use.
            If modGlobal.ActiveProjects.Count < 1 Then
                Exit Sub
            End If

            ' Do nothing while another context menu is showing
            If cmCheckBox.Visible OrElse cmSunMoon.Visible OrElse cmGrids.Visible Then
                Exit Sub
            End If

            ' If we're currently editing something, clean that up first
            If LangEdit IsNot Nothing Then
                ' The cancel flag is set first, and then the current cell moves to column 0 of the
                ' row being edited. This ends the in-place language edit while keeping the same
                ' row current.
                mEditCancelled = True

                ' Put the cell back the way it was
                Dim grid As TreeGridViewVirtual.TreeGridView = CType(LangEdit.EditingControlDataGridView, TreeGridViewVirtual.TreeGridView)
                grid.CurrentCell = grid.Rows(LangEdit.EditingControlRowIndex).Cells(0)
            End If

            ' The handler is bound only to the three tree grids, so sender is always one of them.
            Dim grid1 As TreeGridViewVirtual.TreeGridView = CType(sender, TreeGridViewVirtual.TreeGridView)

            ' get the enclosing row/column
            Dim hit As DataGridView.HitTestInfo = grid1.HitTest(e.X, e.Y)

            ' These defaults apply when the click misses every row: nothing is enabled, no
            ' language column is found, and there is no project or stored translation.
            Dim bEnabled As Boolean = False
            Dim bLanguageColumn As Boolean = False
            Dim oFallbackTrans As ITranslation = Nothing
            Dim bOnCheckBox As Boolean = False
            Dim bOnSunMoon As Boolean = False
            Dim oMLProj As clsProject = Nothing
            ' More than one selected row changes how Remove Translation and the single-item
            ' actions are offered further down.
            Dim bMultiRowsSelected As Boolean = grid1.SelectedRows.Count > 1

            ' Indicate what cell was clicked (for use by the Language context menu handler)
            MouseClickColumn = hit.ColumnIndex
            ' A RowIndex or ColumnIndex of -1 means the click hit a header or an empty area; it is
            ' stored as is.
            MouseClickIndex = hit.RowIndex
            MouseClickGrid = grid1
            ' Row, node and cell are cleared so a menu handler never sees values left over from an
            ' earlier click.
            MouseClickRow = Nothing
            MouseClickNode = Nothing
            MouseClickCell = Nothing

            ' The grids are virtual, so the node behind a row index comes from
            ' GetNodeForVirtualIndex and not from the row object.
            If hit.RowIndex >= 0 Then
                MouseClickRow = grid1.Rows(hit.RowIndex)

                ' Indicate what clsNode was clicked (for use by the Language context menu handler)
                MouseClickNode = CType(grid1.GetNodeForVirtualIndex(hit.RowIndex), clsLanguageGridRow)
            End If

            ' bEnabled, the clicked cell and the node's project are only known when both a row and
            ' its node were found; otherwise they stay at their defaults.
            If MouseClickNode IsNot Nothing AndAlso Not MouseClickRow Is Nothing Then
                bEnabled = modGlobal.IsEnabled(MouseClickNode.NodeType)
                MouseClickCell = MouseClickRow.Cells(MouseClickColumn)
                oMLProj = MouseClickNode.MLProject
            End If

            ' Is this a column for a language (not the comment column)?
            If e.Button = System.Windows.Forms.MouseButtons.Right AndAlso
               hit.ColumnIndex >= enumTgvColumns.FirstLanguage AndAlso
               hit.ColumnIndex <> gCommentCol Then
                bLanguageColumn = True
            ElseIf MouseClickNode IsNot Nothing AndAlso modGlobal.IsTranslatable(MouseClickNode.NodeType) Then
                ' A right-click on the first column shows the sun/moon menu
                If e.Button = System.Windows.Forms.MouseButtons.Right AndAlso
                   hit.ColumnIndex = enumTgvColumns.Hidden Then
                    bOnSunMoon = True
                ElseIf hit.ColumnIndex = enumTgvColumns.Name Then
                    ' LastClickWasOnImage separates a click on the tree cell's image, the
                    ' selection check box, from a click on its text.
                    Dim nodeCell As TreeGridCell = TryCast(MouseClickCell, TreeGridCell)
                    If nodeCell IsNot Nothing Then
                        bOnCheckBox = nodeCell.LastClickWasOnImage
                    End If
                End If
            End If

            ' Reference comparison against the three grid fields picks the items that only apply
            ' to one grid.
            Dim bSourceGrid As Boolean = (MouseClickGrid Is tgvSource)
            Dim bControlsGrid As Boolean = (MouseClickGrid Is tgvControls)
            Dim bResourcesGrid As Boolean = (MouseClickGrid Is tgvResources)

            ' Property items apply only to the controls grid; regex filtering and hiding single
            ' strings or lines apply only to the source grid.
            If bOnSunMoon Then
                cmiSMHideProperty.Visible = bControlsGrid
                cmiSMShowProperty.Visible = bControlsGrid
                cmiSMPropertySep.Visible = bControlsGrid
                cmiSMHideAllNonSelected.Visible = bControlsGrid
                cmiSMTextSep.Visible = bControlsGrid
                cmiSMSourceOnlySep.Visible = bSourceGrid
                cmiSMFilterRegEx.Visible = bSourceGrid
                cmiSMHideSpecificMethodSep.Visible = bSourceGrid
                cmiSMHideIndividualString.Visible = bSourceGrid
                cmiSMHideLine.Visible = bSourceGrid

                ' Long text is cut so the menu stays readable; for example, an 80-character text
                ' becomes its first 50 characters followed by "...", 53 characters in all.
                Dim sButtonText As String = MouseClickNode.OriginalText
                If sButtonText.Length > 50 Then sButtonText = sButtonText.Substring(0, 50) & "..."

                ' Empty text gives nothing to match on, so the text items fall back to generic
                ' captions and are disabled.
                If sButtonText.Length = 0 Then
                    cmiSMHideText.Text = ml_string(1360, "Hide this text everywhere")
                    cmiSMHideText.Enabled = False
                    cmiSMShowText.Text = ml_string(1361, "Show this text everywhere")
                    cmiSMShowText.Enabled = False
                Else
                    cmiSMHideText.Text = String.Format(ml_string(1380, "Hide ""{0}"" everywhere"), sButtonText)
                    cmiSMHideText.Enabled = True
                    cmiSMShowText.Text = String.Format(ml_string(1379, "Show ""{0}"" everywhere"), sButtonText)
                    cmiSMShowText.Enabled = True
                End If

                ' The property name comes from ControlsNodeInfo.SimpleName or, failing that,
                ' HtmlStringInfo.AttributeName; if the node carries neither, it stays empty and
                ' the property items are disabled.
                If bControlsGrid Then
                    Dim sButtonProperty As String = ""
                    Dim oControlsNodeInfo As ControlsNodeInfo = TryCast(MouseClickNode.AssociatedObject, ControlsNodeInfo)
                    Dim oHtmlStringInfo As HtmlStringInfo = TryCast(MouseClickNode.AssociatedObject, HtmlStringInfo)
                    If oControlsNodeInfo IsNot Nothing Then
                        sButtonProperty = oControlsNodeInfo.SimpleName
                    ElseIf oHtmlStringInfo IsNot Nothing Then
                        sButtonProperty = oHtmlStringInfo.AttributeName
                    End If

                    If sButtonProperty.Length = 0 Then
                        cmiSMHideProperty.Text = ml_string(1358, "Hide this property everywhere")
                        cmiSMHideProperty.Enabled = False
                        cmiSMShowProperty.Text = ml_string(1359, "Show this property everywhere")
                        cmiSMShowProperty.Enabled = False
                    Else
                        cmiSMHideProperty.Text = String.Format(ml_string(1378, "Hide property ""{0}"" everywhere"), sButtonProperty)
                        cmiSMHideProperty.Enabled = True
                        cmiSMShowProperty.Text = String.Format(ml_string(1377, "Show property ""{0}"" everywhere"), sButtonProperty)
                        cmiSMShowProperty.Enabled = True
                    End If
                End If

                ' Each hide action is disabled when it would change nothing: Hide Individual
                ' String when the string is already hidden, and Hide Line when the node is already
                ' hidden.
                If bSourceGrid Then
                    cmiSMHideIndividualString.Enabled = Not MouseClickNode.IsHiddenString
                    cmiSMHideLine.Enabled = Not MouseClickNode.IsHidden
                End If

                ' e.Location is relative to the grid, so the menu opens at the pointer.
                cmSunMoon.Show(grid1, e.Location)
            ElseIf bOnCheckBox Then
                cmiCBSelectProperty.Visible = bControlsGrid
                cmiCBDeselectProperty.Visible = bControlsGrid
                cmiCBPropertySep.Visible = bControlsGrid
                cmiCBSourceOnlySep.Visible = bSourceGrid
                cmiCBFilterRegEx.Visible = bSourceGrid

                Dim sButtonText As String = MouseClickNode.OriginalText
                If sButtonText.Length > 50 Then sButtonText = sButtonText.Substring(0, 50) & "..."

                If sButtonText.Length = 0 Then
                    cmiCBSelectText.Text = ml_string(1355, "Select this text everywhere")
                    cmiCBSelectText.Enabled = False
                    cmiCBDeselectText.Text = ml_string(1356, "Deselect this text everywhere")
                    cmiCBDeselectText.Enabled = False
                Else
                    cmiCBSelectText.Text = String.Format(ml_string(1376, "Select ""{0}"" everywhere"), sButtonText)
                    cmiCBSelectText.Enabled = True
                    cmiCBDeselectText.Text = String.Format(ml_string(1375, "Deselect ""{0}"" everywhere"), sButtonText)
                    cmiCBDeselectText.Enabled = True
                End If

                If bControlsGrid Then
                    Dim sButtonProperty As String = ""
                    Dim oControlsNodeInfo As ControlsNodeInfo = TryCast(MouseClickNode.AssociatedObject, ControlsNodeInfo)
                    Dim oHtmlStringInfo As HtmlStringInfo = TryCast(MouseClickNode.AssociatedObject, HtmlStringInfo)
                    If oControlsNodeInfo IsNot Nothing Then
                        sButtonProperty = oControlsNodeInfo.SimpleName
                    ElseIf oHtmlStringInfo IsNot Nothing Then
                        sButtonProperty = oHtmlStringInfo.AttributeName
                    End If

                    If sButtonProperty.Length = 0 Then
                        cmiCBSelectProperty.Text = ml_string(1353, "Select this property everywhere")
                        cmiCBSelectProperty.Enabled = False
                        cmiCBDeselectProperty.Text = ml_string(1354, "Deselect this property everywhere")
                        cmiCBDeselectProperty.Enabled = False
                    Else
                        cmiCBSelectProperty.Text = String.Format(ml_string(1374, "Select property ""{0}"" everywhere"), sButtonProperty)
                        cmiCBSelectProperty.Enabled = True
                        cmiCBDeselectProperty.Text = String.Format(ml_string(1373, "Deselect property ""{0}"" everywhere"), sButtonProperty)
                        cmiCBDeselectProperty.Enabled = True
                    End If
                End If

                cmCheckBox.Show(grid1, e.Location)
            Else
                ' First pass for the general menu: language items are shown only in a language
                ' column, translation actions also need an enabled node, and grid-specific items
                ' follow the grid kind. The language column block below refines several of these
                ' once the column's language is known.
                cmiLanguage.Visible = bLanguageColumn
                cmiIsLangSep.Visible = bLanguageColumn
                cmiCopyToCurrentText.Visible = bEnabled AndAlso bLanguageColumn
                cmiCopyFromCurrentText.Visible = bEnabled AndAlso bLanguageColumn
                cmiCopyFromResourceString.Visible = bEnabled AndAlso bLanguageColumn AndAlso CompareToResXMode
                ' This expression reduces to (bEnabled OrElse bMultiRowsSelected) AndAlso
                ' bLanguageColumn, so Remove Translation can appear for a multi-row selection even
                ' when the clicked node is not enabled.
                cmiRemoveTranslation.Visible = (Not bEnabled AndAlso Not bMultiRowsSelected) = False AndAlso bLanguageColumn
                cmiTranslationMemory.Visible = bEnabled AndAlso bLanguageColumn
                cmiTranslationSep.Visible = bEnabled AndAlso bLanguageColumn
                cmiTranslationStatus.Visible = bEnabled AndAlso bLanguageColumn
                cmiTranslationStatusSep.Visible = bEnabled AndAlso bLanguageColumn
                cmiSelectDifferentStringID.Visible = bEnabled
                cmiSyncWithGlobalDatabase.Visible = bEnabled
                cmiSelectedSep.Visible = bEnabled
                cmiSelectAllNonHidden.Visible = bSourceGrid
                cmiHideAllNonSelected.Visible = bSourceGrid
                cmiFilterUsingRegex.Visible = bSourceGrid
                cmiContextSourceOnlySep.Visible = bSourceGrid
                cmiDeleteResource.Visible = bResourcesGrid
                ' With several rows selected, the actions that work on a single string are
                ' disabled but stay visible.
                cmiCopyFromResourceString.Enabled = (grid1.SelectedRows.Count <= 1)
                cmiRemoveTranslation.Enabled = (grid1.SelectedRows.Count <= 1)
                ' Choosing a different string ID also needs a clicked node whose type is an
                ' optional translation.
                cmiSelectDifferentStringID.Enabled = (grid1.SelectedRows.Count <= 1 AndAlso MouseClickNode IsNot Nothing AndAlso modGlobal.IsOptionalTranslation(MouseClickNode.NodeType))
                cmiSyncWithGlobalDatabase.Enabled = (grid1.SelectedRows.Count <= 1)
                cmiTranslationMemory.Enabled = (grid1.SelectedRows.Count <= 1)

                ' Without a component name there is nothing to ignore or rescan, so both items are
                ' disabled and the caption is generic.
                If MouseClickNode Is Nothing OrElse MouseClickNode.ComponentName Is Nothing OrElse MouseClickNode.ComponentName.Length = 0 Then
                    cmiIgnoreThisComponent.Text = ml_string(1372, "Ignore component (Control+Shift+Space)")
                    cmiIgnoreThisComponent.Image = ProjectResources.NoEntry_16_16
                    cmiIgnoreThisComponent.Enabled = False
                    cmiRescanThisModule.Enabled = False
                Else
                    ' The caption and image toggle on the module's current state, and the Tag
                    ' records which action the item will perform: True means ignore, False means
                    ' handle again. For example, a component already on the ignore list shows
                    ' "Handle <name>" with Tag False.
                    If oMLProj.ProjectInfo.IsIgnoredModule(MouseClickNode.ComponentName) Then
                        cmiIgnoreThisComponent.Text = String.Format(ml_string(1371, "Handle {0} (Control+Shift+Space)"), MouseClickNode.ComponentName)
                        cmiIgnoreThisComponent.Image = ProjectResources.StraightOn
                        cmiIgnoreThisComponent.Tag = False
                    Else
                        cmiIgnoreThisComponent.Text = String.Format(ml_string(1370, "Ignore {0} (Control+Shift+Space)"), MouseClickNode.ComponentName)
                        cmiIgnoreThisComponent.Image = ProjectResources.NoEntry_16_16
                        cmiIgnoreThisComponent.Tag = True
                    End If
                    cmiIgnoreThisComponent.Enabled = True
                    cmiRescanThisModule.Enabled = True
                End If

                ' A resource can be deleted only when no node in the project's source or controls
                ' tree refers to it by full name. GetNodesForNamedResource adds every reference it
                ' finds to one list, and any non-zero count disables Delete.
                If bResourcesGrid Then
                    If MouseClickNode IsNot Nothing AndAlso modGlobal.IsTranslatable(MouseClickNode.NodeType) Then
                        Dim nlReferencedBy As New System.Collections.Generic.List(Of clsLanguageGridRow)
                        modNewGridsUtil.GetNodesForNamedResource(oMLProj.RootNodeSource.Nodes, nlReferencedBy, _
                                                                 MouseClickNode.FullName)
                        modNewGridsUtil.GetNodesForNamedResource(oMLProj.RootNodeControls.Nodes, nlReferencedBy, _
                                                                 MouseClickNode.FullName)
                        If nlReferencedBy.Count > 0 Then
                            cmiDeleteResource.Enabled = False
                        Else
                            cmiDeleteResource.Enabled = True
                        End If
                        nlReferencedBy = Nothing
                    Else
                        cmiDeleteResource.Enabled = False
                    End If
                End If

                If bLanguageColumn Then
                    ' Any column passing the language column test above is expected to be a
                    ' clsDgvLanguageTextColumn; a failing cast lands in the Catch below.
                    Dim oLangCol As clsDgvLanguageTextColumn = CType(grid1.Columns(hit.ColumnIndex), clsDgvLanguageTextColumn)

                    Dim bIsOriginalLanguage As Boolean = False
                    ' When no node was hit, such as a right-click below the last row, the column
                    ' counts as the original language if any active project treats it as one.
                    If oMLProj IsNot Nothing Then
                        bIsOriginalLanguage = oMLProj.IsOriginalLanguage(oLangCol.LanguageIetfTag)
                    Else
                        Dim iProj As clsProject
                        For Each iProj In modGlobal.ActiveProjects
                            If iProj.IsOriginalLanguage(oLangCol.LanguageIetfTag) Then
                                bIsOriginalLanguage = True
                                Exit For
                            End If
                        Next iProj
                    End If
                    ' The original language can be neither removed nor chosen again, and its check
                    ' mark shows that it is the original.
                    cmiRemoveLanguage.Enabled = Not bIsOriginalLanguage
                    cmiLanguageOriginal.Enabled = Not bIsOriginalLanguage
                    cmiLanguageOriginal.Checked = bIsOriginalLanguage

                    'Show the copy menu options based on defined nodeTypes
                    Dim bTranslationsMenu As Boolean = bEnabled AndAlso (Not bIsOriginalLanguage)
                    cmiCopyToCurrentText.Visible = bTranslationsMenu
                    cmiCopyFromCurrentText.Visible = bTranslationsMenu
                    cmiCopyFromResourceString.Visible = bEnabled AndAlso bLanguageColumn AndAlso CompareToResXMode
                    cmiRemoveTranslation.Visible = (bEnabled OrElse bMultiRowsSelected) AndAlso bLanguageColumn AndAlso (Not bIsOriginalLanguage)
                    cmiTranslationMemory.Visible = bTranslationsMenu
                    cmiTranslationSep.Visible = bTranslationsMenu

                    cmiLanguage.Text = String.Format(ml_string(1369, "Language: {0}"), oLangCol.LanguageName)
                    cmiRemoveLanguage.Text = ml_string(248, "Remove Language: ") & oLangCol.LanguageName
                    cmiSetFontForLanguage.Text = ml_string(249, "Set Font for ") & oLangCol.LanguageName
                    cmiLanguageMicrosoftTranslator.Text = String.Format("Microsoft Translator: {0}", oLangCol.LanguageName)
                    cmiLanguageGoogleTranslator.Text = String.Format("Google Translator: {0}", oLangCol.LanguageName)

                    If bEnabled Then
                        ' A stored translation is looked up only for enabled nodes. Otherwise
                        ' oFallbackTrans stays Nothing, which the status items below read as
                        ' "using fallback".
                        oFallbackTrans = oMLProj.TranslationStore.TranslationForIDAndLang(MouseClickNode.StringId, oLangCol.LanguageIetfTag)
                    End If

                    ' For a single row, Remove Translation is enabled only when a translation is
                    ' stored for this string and language; for several rows it is always enabled.
                    If bMultiRowsSelected Then
                        cmiRemoveTranslation.Enabled = True
                    Else
                        cmiRemoveTranslation.Enabled = (oFallbackTrans IsNot Nothing)
                    End If

                    ' Remember what language was clicked
                    MouseClickIetfTag = oLangCol.LanguageIetfTag
                    MouseClickLang = modGlobal.ActiveLanguages.GetByIetfTag(MouseClickIetfTag)

                    ' Add to Project is disabled when there is no clicked project or when the
                    ' project already has this language.
                    If oMLProj Is Nothing Then
                        cmiLanguageAddToProject.Text = String.Format(ml_string(3652, "Add {0} to <current project>"), oLangCol.LanguageName)
                        cmiLanguageAddToProject.Enabled = False
                    Else
                        cmiLanguageAddToProject.Text = String.Format(ml_string(3653, "Add {0} to {1}"), oLangCol.LanguageName, oMLProj.ProjectName)
                        cmiLanguageAddToProject.Enabled = Not oMLProj.Languages.ExistsByIetfTag(MouseClickIetfTag)
                    End If

                    ' Translator availability needs a project to test against, so the first active
                    ' project is used when no node was clicked. ActiveProjects is never empty here
                    ' because of the earlier exit.
                    Dim availabilityTesterProj As clsProject = oMLProj
                    If availabilityTesterProj Is Nothing AndAlso modGlobal.ActiveProjects.Count > 0 Then
                        availabilityTesterProj = modGlobal.ActiveProjects(0)
                    End If
                    cmiLanguageMicrosoftTranslator.Enabled = modGlobal.MicrosoftTranslatorReallyAvailable(availabilityTesterProj) AndAlso MouseClickLang.MicrosoftTranslatorSupport
                    cmiLanguageGoogleTranslator.Enabled = modGlobal.GoogleTranslatorReallyAvailable(availabilityTesterProj) AndAlso MouseClickLang.GoogleTranslatorSupport

                    ' At most one status item is checked: Fallback when nothing is stored,
                    ' otherwise the item that matches the stored status.
                    cmiFallback.Checked = (oFallbackTrans Is Nothing)
                    cmiOriginalText.Checked = (oFallbackTrans IsNot Nothing) AndAlso oFallbackTrans.Status = ITranslation.enumTranslationStatus.tsOriginalText
                    cmiEdited.Checked = (oFallbackTrans IsNot Nothing) AndAlso oFallbackTrans.Status = ITranslation.enumTranslationStatus.tsEdited
                    cmiGlobalDatabase.Checked = (oFallbackTrans IsNot Nothing) AndAlso oFallbackTrans.Status = ITranslation.enumTranslationStatus.tsGlobalDatabase
                    cmiSpreadsheetImport.Checked = (oFallbackTrans IsNot Nothing) AndAlso oFallbackTrans.Status = ITranslation.enumTranslationStatus.tsExcelImport
                    cmiOnlineTranslation.Checked = (oFallbackTrans IsNot Nothing) AndAlso oFallbackTrans.Status = ITranslation.enumTranslationStatus.tsOnlineTranslation
                    cmiImportedLocalization.Checked = (oFallbackTrans IsNot Nothing) AndAlso oFallbackTrans.Status = ITranslation.enumTranslationStatus.tsImportedLocalization
                    cmiOutOfDate.Checked = (oFallbackTrans IsNot Nothing) AndAlso oFallbackTrans.Status = ITranslation.enumTranslationStatus.tsOutOfDate

                    ' With no stored translation, no status can be chosen. With one, every status
                    ' except Fallback can be set; Fallback is never enabled here.
                    If oFallbackTrans Is Nothing Then
                        cmiFallback.Enabled = False
                        cmiOriginalText.Enabled = False
                        cmiEdited.Enabled = False
                        cmiGlobalDatabase.Enabled = False
                        cmiSpreadsheetImport.Enabled = False
                        cmiOnlineTranslation.Enabled = False
                        cmiImportedLocalization.Enabled = False
                        cmiOutOfDate.Enabled = False
                    Else
                        ' This is an active node
                        cmiFallback.Enabled = False
                        cmiOriginalText.Enabled = True
                        cmiEdited.Enabled = True
                        cmiGlobalDatabase.Enabled = True
                        cmiSpreadsheetImport.Enabled = True
                        cmiOnlineTranslation.Enabled = True
                        cmiImportedLocalization.Enabled = True
                        cmiOutOfDate.Enabled = True
                    End If

                    ' These two check marks mirror the add-in settings, so toggling them from the
                    ' menu starts from their current values.
                    cmiUseBackgroundColours.Checked = modGlobal.AddInSettings.TranslationStatusColours
                    cmiUseStatusTooltip.Checked = modGlobal.AddInSettings.TranslationStatusTooltips
                Else
                    ' Hide the language related options
                    cmiCopyToCurrentText.Visible = False
                    cmiCopyFromCurrentText.Visible = False
                    cmiCopyFromResourceString.Visible = False
                    cmiRemoveTranslation.Visible = False
                    cmiTranslationMemory.Visible = False
                    cmiTranslationSep.Visible = False
                End If

                ' Only one of the three menus is shown per click.
                cmGrids.Show(grid1, e.Location)
            End If
        Catch ex As Exception
            ' Any exception while building a menu is routed to ShowErrorAndCleanUp, and no menu is
            ' shown.
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' Only project, child-object and string-array nodes get the closed-folder image when they
    ''' collapse; every other node type keeps its own image.
    ''' </summary>
    Private Sub tgv_NodeCollapsing(ByVal sender As Object, ByVal e As TreeGridViewVirtual.CollapsingEventArgs) _
            Handles tgvSource.NodeCollapsing, tgvControls.NodeCollapsing, tgvResources.NodeCollapsing
        Dim node As clsLanguageGridRow = CType(e.Node, clsLanguageGridRow)
        Select Case node.NodeType
            Case enumNodeType.ntProject, enumNodeType.ntChildObject, enumNodeType.ntStringArrayObject
                ' Do nothing
            Case Else
                Return
        End Select

        node.ImageIndex = enumToolbarImages.tiClosedFolder
    End Sub

    ''' <summary>
    ''' The same three node types as in tgv_NodeCollapsing get the open-folder image when they
    ''' expand, so the two handlers stay in step.
    ''' </summary>
    Private Sub tgv_NodeExpanding(ByVal sender As Object, ByVal e As TreeGridViewVirtual.ExpandingEventArgs) _
            Handles tgvSource.NodeExpanding, tgvControls.NodeExpanding, tgvResources.NodeExpanding

        Dim node As clsLanguageGridRow = CType(e.Node, clsLanguageGridRow)
        Select Case node.NodeType
            Case enumNodeType.ntProject, enumNodeType.ntChildObject, enumNodeType.ntStringArrayObject
                ' Do nothing
            Case Else
                Return
        End Select

        node.ImageIndex = enumToolbarImages.tiOpenFolder
    End Sub

    ''' <summary>
    ''' Before each data row paints, the node runs its own PrePaint, and the row's editable cells
    ''' are brought into line with the node. The comment cell is writable only when the node has a
    ''' string ID other than -1; in the resources grid, column 1 is read-only for node types that
    ''' cannot be renamed. Any exception is discarded so painting goes on.
    ''' </summary>
    Private Sub tgv_RowPrePaint(ByVal sender As System.Object, _
                                ByVal e As System.Windows.Forms.DataGridViewRowPrePaintEventArgs) _
            Handles tgvSource.RowPrePaint, tgvControls.RowPrePaint, tgvResources.RowPrePaint
        Try
            ' A negative RowIndex has no node behind it, so nothing is adjusted.
            If e.RowIndex < 0 Then Return

            Dim oGrid As TreeGridViewVirtual.TreeGridView = CType(sender, TreeGridViewVirtual.TreeGridView)
            Dim iNode As clsLanguageGridRow = CType(oGrid.GetNodeForVirtualIndex(e.RowIndex), clsLanguageGridRow)
            Dim bCommentReadOnly As Boolean = True
            If iNode IsNot Nothing Then
                iNode.PrePaint()
                If iNode.StringId <> -1 Then bCommentReadOnly = False
            End If

            Dim oRow As DataGridViewRow = oGrid.Rows(e.RowIndex)
            If oRow IsNot Nothing Then
                Dim oCell As DataGridViewCell = oRow.Cells(gCommentCol)
                If oCell IsNot Nothing Then
                    ' ReadOnly is written only when it differs, leaving rows that are already
                    ' correct untouched on every repaint.
                    If oCell.ReadOnly <> bCommentReadOnly Then
                        oCell.ReadOnly = bCommentReadOnly
                    End If
                End If

                If sender Is tgvResources Then
                    oRow.Cells(1).ReadOnly = CannotBeRenamed(iNode.NodeType)
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A click on the tree image of an optional-translation node flips its selection. If the
    ''' clicked row is not selected, only that node changes; if it is part of the selection, every
    ''' selected translatable node changes with it. The new state comes from the clicked node's
    ''' state before the change, so a mixed selection all moves to one state. The node list then
    ''' goes to the routine that belongs to the grid clicked.
    ''' </summary>
    Private Sub tgv_TreeGridCellImageClick(ByVal sender As Object, ByVal e As TreeGridViewVirtual.TreeGridCellImageClickEventArgs) Handles tgvSource.TreeGridCellImageClick, tgvControls.TreeGridCellImageClick, tgvResources.TreeGridCellImageClick
        Try
            Dim oGrid As TreeGridViewVirtual.TreeGridView = DirectCast(sender, TreeGridViewVirtual.TreeGridView)
            Dim iGridRow As clsLanguageGridRow = CType(e.Node, clsLanguageGridRow)
            If IsOptionalTranslation(iGridRow.NodeType) Then
                'capture hidden state of clicked node
                Dim bHidden As Boolean = IsNotEnabled(iGridRow.NodeType)

                ' DirtyNodes is replaced with a fresh list on each click, so nodes from an earlier
                ' click are not carried over.
                DirtyNodes = New List(Of clsLanguageGridRow)
                'add clicked node to dirty nodes
                If Not e.Row.Selected Then
                    DirtyNodes.Add(iGridRow)
                Else
                    'add selected nodes to dirty nodes
                    GetSelectedTranslatableNodes(oGrid, DirtyNodes)
                End If

                If oGrid Is tgvSource Then
                    SelectOrDeselectSourceNodes(bHidden, DirtyNodes, True, False)
                ElseIf oGrid Is tgvControls Then
                    SelectOrDeselectControlsNodesAllProjects(bHidden, DirtyNodes)
                ElseIf oGrid Is tgvResources Then
                    SelectOrDeselectResourceNodes(bHidden, DirtyNodes)
                End If
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' When a column is moved in one grid, the same column, matched by Index, is moved in the other
    ''' two grids, and each language column's new position is saved to every active project's
    ''' translation store. Setting DisplayIndex on the other grids raises this same event for them,
    ''' so bInternalUpdate turns those nested calls into no-ops. The Finally block clears it even
    ''' after an error.
    ''' </summary>
    Private Sub tgvControls_ColumnDisplayIndexChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles tgvControls.ColumnDisplayIndexChanged, tgvSource.ColumnDisplayIndexChanged, tgvResources.ColumnDisplayIndexChanged
        If Not bInternalUpdate Then
            Try
                bInternalUpdate = True
                Dim oGrid As TreeGridViewVirtual.TreeGridView = CType(sender, TreeGridViewVirtual.TreeGridView)
                Dim oProject As clsProject
                ' BulkUpdate is switched on in every store for the whole loop of SetColumnNumber
                ' calls and switched off again afterwards.
                For Each oProject In ActiveProjects
                    oProject.TranslationStore.BulkUpdate = True
                Next

                'synch the other grids' display index with this grid
                Dim iColumn As System.Windows.Forms.DataGridViewColumn
                For Each iColumn In oGrid.Columns
                    If oGrid Is tgvSource Then
                        tgvControls.Columns(iColumn.Index).DisplayIndex = iColumn.DisplayIndex
                        tgvResources.Columns(iColumn.Index).DisplayIndex = iColumn.DisplayIndex
                    ElseIf oGrid Is tgvControls Then
                        tgvSource.Columns(iColumn.Index).DisplayIndex = iColumn.DisplayIndex
                        tgvResources.Columns(iColumn.Index).DisplayIndex = iColumn.DisplayIndex
                    ElseIf oGrid Is tgvResources Then
                        tgvSource.Columns(iColumn.Index).DisplayIndex = iColumn.DisplayIndex
                        tgvControls.Columns(iColumn.Index).DisplayIndex = iColumn.DisplayIndex
                    End If

                    ' Only language columns carry an IETF tag, so other columns are moved in the
                    ' grids but not recorded in any store.
                    Dim oLangCol As clsDgvLanguageTextColumn = TryCast(iColumn, clsDgvLanguageTextColumn)
                    If oLangCol IsNot Nothing Then
                        For Each oProject In ActiveProjects
                            oProject.TranslationStore.SetColumnNumber(oLangCol.LanguageIetfTag, iColumn.DisplayIndex)
                        Next
                    End If
                Next iColumn

                For Each oProject In ActiveProjects
                    oProject.TranslationStore.BulkUpdate = False
                Next
            Catch ex As Exception
                ShowErrorAndCleanUp(ex, "Unhandled error", True)
            Finally
                bInternalUpdate = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' When the setting to show the selected control is on, each settled current-cell change in the
    ''' controls grid shows the matching control. Nothing happens during unsiting or when no row is
    ''' current or selected.
    ''' </summary>
    Private Sub tgvControls_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tgvControls.DelayedCellChangedInteractive
        Try
            If ActiveProjects.Count > 0 AndAlso Not tgvControls.InUnsiting AndAlso tgvControls.CurrentRow IsNot Nothing AndAlso AddInSettings.ShowSelectedControl AndAlso tgvControls.SelectedRows.Count > 0 Then
                Dim iSelectedNode As clsLanguageGridRow
                ' If the current row is outside the selection, the first selected row's node is
                ' used instead of the current node.
                If tgvControls.CurrentRow.Selected = False Then
                    iSelectedNode = CType(tgvControls.GetNodeForVirtualIndex(tgvControls.SelectedRows(0).Index),
                                          clsLanguageGridRow)
                Else
                    iSelectedNode = CType(tgvControls.CurrentNode, clsLanguageGridRow)
                End If

                ' With multiple objects selected, which is active? The current node can have mismatched control
                ShowControlsNode(iSelectedNode)
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub

    ''' <summary>
    ''' When the setting to show the selected line is on, each settled current-cell change in the
    ''' source grid shows the source line of the current node. Nothing happens during unsiting or
    ''' while renumbering is suspended.
    ''' </summary>
    Private Sub tgvSource_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tgvSource.DelayedCellChangedInteractive
        Try
            If ActiveProjects.Count > 0 AndAlso tgvSource.CurrentRow IsNot Nothing AndAlso Not tgvSource.InUnsiting _
               AndAlso Not tgvSource.RenumberingSuspended AndAlso AddInSettings.ShowSelectedLine _
               AndAlso tgvSource.SelectedRows.Count > 0 Then
                Dim iSelectedNode As clsLanguageGridRow = CType(tgvSource.CurrentNode, clsLanguageGridRow)
                ' The source line is shown only when the node's project has a translation store.
                If iSelectedNode.MLProject.TranslationStore IsNot Nothing Then
                    ShowSourceLine(iSelectedNode)
                End If
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try
    End Sub
#End Region

End Class
