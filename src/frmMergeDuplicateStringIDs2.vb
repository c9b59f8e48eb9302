' Shows a virtual tree grid that lets the user merge translations whose original-language text
' occurs more than once, and returns the chosen merges to the caller. MergeTranslations sets up
' the form state, adds one column and one toolbar button per active language, builds the groups
' through InitializeItems and shows the dialog modally. Each group is a root clsMergeItem with one
' child per translation, from one translation store. Clicks in the target and arrow columns change
' each child's NodeType. After OK, every child marked for removal is given the string ID and text
' of its group's target. Cell contents are supplied on demand through CellValueNeeded rather than
' stored in the grid.
Imports VB = Microsoft.VisualBasic
Imports TreeGridViewVirtual
Imports MultiLangUtil

Friend Class frmMergeDuplicateStringIDs2
    Inherits System.Windows.Forms.Form

    'ML[Ignore]
    Private Enum enumMergeColumns As Integer
        ''' <summary>
        ''' Values are used as column indexes in tgvMerge, so the grid's fixed columns must appear
        ''' in this order. Language columns start at colLanguage (index 5), in the same order as
        ''' ActiveLanguages.
        ''' </summary>
        colScope
        colTarget
        colArrow
        colOriginal
        colComment
        colLanguage
    End Enum

    ''' <summary>
    ''' Culture whose translations are grouped by text; set by MergeTranslations before
    ''' InitializeItems reads it.
    ''' </summary>
    Private mOriginalCulture As System.Globalization.CultureInfo
    ''' <summary>
    ''' Number of toolbar items that exist before the language buttons are appended, so
    ''' ShowHideAllLanguages touches only the language buttons.
    ''' </summary>
    Private mFirstLanguageButton As Integer = 0
    ''' <summary>
    ''' True means texts must match exactly to form a group. The toolbar button shows the opposite
    ''' state.
    ''' </summary>
    Private mCaseSensitive As Boolean = True
    Private mSpecificProject As clsProject
    ''' <summary>
    ''' Store that holds mSpecificStringID. It is compared by reference in InitializeItems to find
    ''' the row to highlight.
    ''' </summary>
    Private mSpecificTS As ITranslationStore
    Private mSpecificStringID As Integer
    ''' <summary>
    ''' Child node for the caller's specific string ID, or Nothing. It is reset on every rebuild and
    ''' used for scrolling and for the Khaki row highlight.
    ''' </summary>
    Private mSpecificNode As clsMergeItem = Nothing

    Private Shared Function CompareTranslationByText(ByVal x As ITranslation, ByVal y As ITranslation) As Integer
        Return String.Compare(x.Text, y.Text)
    End Function

    ''' <summary>
    ''' Returns Cancel unless the user confirms. ResultList is only replaced on OK; on Cancel the
    ''' caller's list is left as passed. SpecificProject and SpecificStringID only mark which row is
    ''' highlighted and scrolled into view.
    ''' </summary>
    Public Function MergeTranslations(ByVal OriginalCulture As System.Globalization.CultureInfo, ByRef ResultList As IList(Of clsMergeItem), Optional ByVal SpecificProject As clsProject = Nothing, Optional ByVal SpecificStringID As Integer = -1, Optional ByVal CaseSensitive As Boolean = False) As System.Windows.Forms.DialogResult

        Dim Result As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Try

            mOriginalCulture = OriginalCulture
            mCaseSensitive = CaseSensitive
            tsbCaseInsensitive.Checked = Not mCaseSensitive
            mSpecificProject = SpecificProject
            mSpecificStringID = SpecificStringID
            ' A project stored at solution level shares SolutionLevelTS, so that store is the one
            ' the specific string ID is searched in.
            If mSpecificProject Is Nothing Then
                mSpecificTS = Nothing
            Else
                If mSpecificProject.ProjectStorage = enumProjectStorage.SolutionLevelXML Then
                    mSpecificTS = SolutionLevelTS
                Else
                    mSpecificTS = mSpecificProject.TranslationStore()
                End If
            End If

            ' Taken before the loop below appends language buttons, so it equals the index of the
            ' first language button.
            mFirstLanguageButton = tsToolbar.Items.Count

            colTarget.ImageUnchecked = ProjectResources.RadioButtonUnchecked
            colTarget.ImageChecked = ProjectResources.RadioButtonChecked
            colArrow.ImageChecked = ProjectResources.CheckedLeftArrow
            colArrow.ImageFalse = ProjectResources.UncheckedDisabled
            colTarget.RaiseClickEvent = True
            colArrow.RaiseClickEvent = True

            ' Each iteration adds both a grid column and a toolbar button, keeping column
            ' colLanguage + i and the i-th language button paired with ActiveLanguages(i).
            For Each Language As MyCultureInfo In ActiveLanguages
                Dim column As New DataGridViewTextBoxColumn()
                column.FillWeight = 100.0F
                column.Resizable = DataGridViewTriState.True
                column.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                column.HeaderText = Language.CultureInfo.DisplayName
                column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft
                column.ReadOnly = True
                tgvMerge.Columns.Add(column)

                'add a toolbar button:
                Dim button As New ToolStripButton
                button.DisplayStyle = ToolStripItemDisplayStyle.Text
                ' The culture name is also the key that tsToolbar_ItemClicked matches to find the
                ' column to toggle.
                button.Text = Language.CultureInfo.Name
                button.ToolTipText = String.Format(ml_string(3672, "Show the language column :{0}"), Language.CultureInfo.DisplayName)
                button.Checked = True
                button.CheckOnClick = True
                tsToolbar.Items.Add(button)
            Next

            ' Groups are built before the dialog is shown. Column visibility is then taken from
            ' the toolbar buttons and from the saved comment-column setting.
            InitializeItems(mCaseSensitive)
            colScope.Visible = tsbScope.Checked
            tsbComment.Checked = GeneralSettings.ShowCommentInMergeDialog
            colComment.Visible = tsbComment.Checked

            Result = ShowDialog(controlToolWindow)

            If Result = System.Windows.Forms.DialogResult.OK Then

                'Merge translations by changing the string ID
                ResultList = New List(Of clsMergeItem)
                ' Each top-level node is one group of duplicates. A group whose target was never
                ' chosen contributes nothing to ResultList.
                For Each _Node As TreeGridNode In tgvMerge.Nodes

                    Dim NewStringID As Integer = -1
                    Dim NewText As String = Nothing

                    'find target:
                    For Each MergeItemNode As clsMergeItem In _Node.Nodes
                        If MergeItemNode.NodeType = clsMergeItem.MergeItemType.mitTarget Then
                            NewStringID = MergeItemNode.Translation.ID
                            ' The target's original text is copied as well, so in case-insensitive
                            ' mode the merged items can adopt the target's exact casing.
                            NewText = MergeItemNode.OriginalText
                            Exit For
                        End If
                    Next

                    If NewStringID <> -1 Then
                        ' Only children explicitly marked with the arrow are merged. Unmarked
                        ' siblings keep their own string IDs.
                        For Each MergeItemNode As clsMergeItem In _Node.Nodes()
                            If MergeItemNode.NodeType = clsMergeItem.MergeItemType.mitToBeRemoved Then
                                MergeItemNode.NewStringID = NewStringID
                                MergeItemNode.NewText = NewText
                                ResultList.Add(MergeItemNode)
                            End If
                        Next
                    End If

                Next

            End If

        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Rebuilds the whole tree from scratch, so any targets or arrows chosen earlier are lost. It
    ''' runs on first display and whenever the case option is toggled.
    ''' </summary>
    Private Sub InitializeItems(ByVal CaseSensitive As Boolean)

        tgvMerge.Nodes.Clear()
        mSpecificNode = Nothing

        'Solution-level translations:
        If SolutionLevelTS IsNot Nothing Then
            ' Each store is grouped separately, so identical texts in two different stores never
            ' end up in the same group.
            InitializeItems(SolutionLevelTS, "Solution", CaseSensitive)
        End If

        'Project-level translations:
        For Each Project As clsProject In ActiveProjects
            ' Projects stored at solution level are skipped here because their translations were
            ' already listed under the "Solution" scope above.
            If Project.ProjectStorage <> enumProjectStorage.SolutionLevelXML Then
                InitializeItems(Project.TranslationStore, Project.ProjectName, CaseSensitive)
            End If
        Next

        If mSpecificNode IsNot Nothing Then
            ' Scrolls to the group row (the parent) that contains the highlighted translation.
            EnsureRowVisible(tgvMerge, mSpecificNode.Parent.VirtualIndex)
        End If

    End Sub

    Private Sub InitializeItems(ByVal ts As ITranslationStore, ByVal Scope As String, ByVal CaseSensitive As Boolean)

        ' Only translations in the original culture are grouped. Their texts are what identify
        ' duplicates.
        Dim c As ICollection(Of ITranslation) = ts.TranslationsForLang(mOriginalCulture.Name, ITranslationStore.SortTranslations.stNone)
        Dim TranslationGroups As IEnumerable(Of String)
        Dim Translations As IEnumerable(Of ITranslation)

        If CaseSensitive Then
            ' Keeps only texts that occur at least twice. For example, texts "OK", "OK", "ok" and
            ' "Cancel" give a single group, "OK".
            TranslationGroups = From Translation In c Group Translation By TranslationText = Translation.Text Into Group Where Group.Count > 1 Select TranslationText
        Else
            ' Keys are lowercased, so in the same example "OK", "OK" and "ok" form one group of
            ' three. The group's root then shows the lowercased key "ok".
            TranslationGroups = From Translation In c Group Translation By TranslationText = Translation.Text.ToLower Into Group Where Group.Count > 1 Select TranslationText
        End If

        For Each TranslationText As String In TranslationGroups

            Dim RootNode As New clsMergeItem(TranslationText, Scope, ts)
            RootNode.Expand()
            tgvMerge.Nodes.Add(RootNode)

            If CaseSensitive Then
                ' Members are looked up again by comparing each text with the group key, in the
                ' same case mode the key was built with.
                Translations = From Translation In c Where Translation.Text = TranslationText Select Translation
            Else
                Translations = From Translation In c Where Translation.Text.ToLower = TranslationText Select Translation
            End If
            For Each Translation As ITranslation In Translations

                Dim Node As New clsMergeItem(Translation, Scope, ts)
                RootNode.Nodes.Add(Node)
                ' Reference comparison of stores plus ID pins the highlight to one row, even when
                ' other stores reuse the same numeric ID.
                If ts Is mSpecificTS AndAlso Translation.ID = mSpecificStringID Then
                    mSpecificNode = Node
                End If

            Next

        Next

    End Sub

    ''' <summary>
    ''' Handles the two clickable image columns. Group rows never change state, because their type
    ''' falls through to Case Else in both branches.
    ''' </summary>
    Private Sub tgvMerge_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles tgvMerge.CellContentClick

        Try

            If e.ColumnIndex = enumMergeColumns.colTarget Then

                Dim MergeItem As clsMergeItem = CType(tgvMerge.GetNodeForVirtualIndex(e.RowIndex), clsMergeItem)

                Select Case MergeItem.NodeType()
                    ' Clicking an existing target does nothing. Any other child becomes the new
                    ' target.
                    Case clsMergeItem.MergeItemType.mitTranslation, clsMergeItem.MergeItemType.mitToBeRemoved, clsMergeItem.MergeItemType.mitNoTarget
                        'Select this one as target:

                        Dim RootNode As TreeGridNode = MergeItem.Parent

                        ' Every sibling is reset to a plain translation first. This keeps one
                        ' target per group and clears arrow marks made against the previous
                        ' target.
                        For Each Node As TreeGridNode In RootNode.Nodes
                            Dim MI As clsMergeItem = TryCast(Node, clsMergeItem)
                            If MI IsNot Nothing Then
                                MI.NodeType = clsMergeItem.MergeItemType.mitTranslation
                            End If

                        Next

                        MergeItem.NodeType = clsMergeItem.MergeItemType.mitTarget

                        ' The whole grid is redrawn because sibling rows changed, not just the
                        ' clicked one.
                        tgvMerge.Invalidate()

                    Case Else
                        'Nop
                End Select

            ElseIf e.ColumnIndex = enumMergeColumns.colArrow Then

                Dim MergeItem As clsMergeItem = CType(tgvMerge.GetNodeForVirtualIndex(e.RowIndex), clsMergeItem)

                Select Case MergeItem.NodeType()
                    Case clsMergeItem.MergeItemType.mitTarget, clsMergeItem.MergeItemType.mitNoTarget
                        'Do nothing
                    Case clsMergeItem.MergeItemType.mitTranslation
                        'Allow if there is a target, otherwise ignore:

                        Dim RootNode As TreeGridNode = MergeItem.Parent

                        Dim CanChangeNode As Boolean = False

                        ' An item can only be marked for removal once its group has a target.
                        ' Without one, MergeTranslations would have no ID to assign to it.
                        For Each Node As TreeGridNode In RootNode.Nodes
                            Dim MI As clsMergeItem = TryCast(Node, clsMergeItem)
                            If MI IsNot Nothing AndAlso MI.NodeType = clsMergeItem.MergeItemType.mitTarget Then
                                'Can change:
                                CanChangeNode = True
                                Exit For
                            End If
                        Next

                        If CanChangeNode Then
                            MergeItem.NodeType = clsMergeItem.MergeItemType.mitToBeRemoved
                            tgvMerge.InvalidateRow(e.RowIndex)
                        End If

                    ' A second click on a marked item clears the mark. No target check is needed
                    ' when un-marking.
                    Case clsMergeItem.MergeItemType.mitToBeRemoved
                        MergeItem.NodeType = clsMergeItem.MergeItemType.mitTranslation
                        tgvMerge.InvalidateRow(e.RowIndex)
                    Case Else
                        'nop
                End Select

            End If

        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try

    End Sub

    ''' <summary>
    ''' The grid asks for every cell value here. Values come from the merge item's state and its
    ''' translation store, so changes to NodeType show after the row is invalidated.
    ''' </summary>
    Private Sub tgvMerge_CellValueNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValueEventArgs) Handles tgvMerge.CellValueNeeded

        Try

            Dim MergeItem As clsMergeItem = CType(tgvMerge.GetNodeForVirtualIndex(e.RowIndex), clsMergeItem)

            If MergeItem IsNot Nothing Then

                ' Group rows show only scope and the shared text. Comment and language cells stay
                ' empty because no value is set for them.
                If MergeItem.NodeType() = clsMergeItem.MergeItemType.mitGroup Then
                    'this is a group (root node)
                    Select Case e.ColumnIndex
                        Case enumMergeColumns.colScope
                            e.Value = MergeItem.Scope
                        Case enumMergeColumns.colTarget
                            ' AlwaysBlank hides the radio and arrow images on group rows so they
                            ' cannot be mistaken for choices.
                            e.Value = enumExtendedCheckboxValue.AlwaysBlank
                        Case enumMergeColumns.colArrow
                            e.Value = enumExtendedCheckboxValue.AlwaysBlank
                        Case enumMergeColumns.colOriginal
                            e.Value = MergeItem.OriginalText
                        Case Else
                            'Nop
                    End Select

                Else

                    Dim StringID As Integer = MergeItem.Translation.ID


                    Select Case e.ColumnIndex
                        Case enumMergeColumns.colScope
                            e.Value = MergeItem.Scope
                        Case enumMergeColumns.colTarget
                            Select Case MergeItem.NodeType
                                Case clsMergeItem.MergeItemType.mitGroup
                                    e.Value = enumExtendedCheckboxValue.AlwaysBlank
                                Case clsMergeItem.MergeItemType.mitTarget
                                    e.Value = enumExtendedCheckboxValue.Checked
                                Case Else
                                    e.Value = enumExtendedCheckboxValue.Unchecked
                            End Select
                        Case enumMergeColumns.colArrow
                            Select Case MergeItem.NodeType
                                Case clsMergeItem.MergeItemType.mitGroup
                                    e.Value = enumExtendedCheckboxValue.AlwaysBlank
                                Case clsMergeItem.MergeItemType.mitTarget, clsMergeItem.MergeItemType.mitNoTarget
                                    ' The target and mitNoTarget rows show a disabled arrow,
                                    ' matching the click handler, which ignores arrow clicks on
                                    ' these rows.
                                    e.Value = enumExtendedCheckboxValue.AlwaysFalse
                                Case clsMergeItem.MergeItemType.mitToBeRemoved
                                    e.Value = enumExtendedCheckboxValue.Checked
                                Case Else
                                    e.Value = enumExtendedCheckboxValue.Unchecked
                            End Select
                        Case enumMergeColumns.colOriginal
                            ' For child rows this column shows the numeric string ID instead of
                            ' the text, which is already on the group row.
                            e.Value = StringID
                        Case enumMergeColumns.colComment
                            e.Value = MergeItem.Comment
                        Case Else
                            ' Maps the column back to its language. For example, column 7 minus
                            ' colLanguage (5) gives ActiveLanguages(2), the third language added
                            ' in MergeTranslations.
                            Dim LanguageIndex As Integer = e.ColumnIndex - enumMergeColumns.colLanguage
                            Dim CultureInfo As String = ActiveLanguages.Item(LanguageIndex).CultureInfo.Name

                            Dim Translation As ITranslation = MergeItem.TranslationStore.TranslationForIDAndLang(StringID, CultureInfo)
                            ' A language with no translation for this ID leaves the cell empty.
                            If Translation IsNot Nothing Then
                                e.Value = Translation.Text
                            End If
                    End Select

                End If

            End If

        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try

    End Sub

    Private Sub tgvMerge_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles tgvMerge.CellPainting

        Try

            ' Only header cells (row index -1) of the target and arrow columns are custom drawn.
            ' All other cells paint normally.
            If e.RowIndex = -1 Then
                If e.ColumnIndex = 1 Then
                    ' Every part except ContentForeground is painted, so the header text is left
                    ' out and replaced by an image.
                    e.Paint(e.ClipBounds, DataGridViewPaintParts.Background Or DataGridViewPaintParts.Border Or DataGridViewPaintParts.ContentBackground Or DataGridViewPaintParts.ErrorIcon Or DataGridViewPaintParts.Focus Or DataGridViewPaintParts.SelectionBackground)
                    ' The offset of 8 centres a 16-pixel image. For example, a cell at X = 100
                    ' with width 40 gives 100 + 20 - 8 = 112.
                    e.Graphics.DrawImageUnscaled(ProjectResources.MergeTarget, CInt(e.CellBounds.X + e.CellBounds.Width / 2 - 8), CInt(e.CellBounds.Y + e.CellBounds.Height / 2 - 8))
                    ' Handled stops the grid from painting the cell again over the image.
                    e.Handled = True

                ElseIf e.ColumnIndex = 2 Then
                    e.Paint(e.ClipBounds, DataGridViewPaintParts.Background Or DataGridViewPaintParts.Border Or DataGridViewPaintParts.ContentBackground Or DataGridViewPaintParts.ErrorIcon Or DataGridViewPaintParts.Focus Or DataGridViewPaintParts.SelectionBackground)
                    e.Graphics.DrawImageUnscaled(ProjectResources.MergeArrow, CInt(e.CellBounds.X + e.CellBounds.Width / 2 - 8), CInt(e.CellBounds.Y + e.CellBounds.Height / 2 - 8))
                    e.Handled = True
                End If
            End If

        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try

    End Sub

    Private Sub tgvMerge_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tgvMerge.SelectionChanged
        ' Selection is always cleared, so rows never show a selection highlight and only the Khaki
        ' marker and the column images stand out.
        tgvMerge.ClearSelection()
    End Sub

    Private Sub tsbScope_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbScope.Click
        colScope.Visible = tsbScope.Checked
    End Sub

    Private Sub tsbComment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbComment.Click
        colComment.Visible = tsbComment.Checked
        ' The comment column choice is saved at once, and MergeTranslations restores it the next
        ' time the dialog opens.
        GeneralSettings.ShowCommentInMergeDialog = tsbComment.Checked
        GeneralSettings.SaveSettingsToStorage()
    End Sub

    ''' <summary>
    ''' Language buttons have CheckOnClick set, and this event is raised before the button's Checked
    ''' state flips. Visibility is therefore set to the inverse of the current value, which matches
    ''' the state the button is about to take.
    ''' </summary>
    Private Sub tsToolbar_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tsToolbar.ItemClicked

        Dim tsb As ToolStripButton = TryCast(e.ClickedItem, ToolStripButton)
        If tsb Is Nothing Then Exit Sub

        For i As Integer = 0 To ActiveLanguages.Count - 1
            ' A clicked item is matched to its language by comparing its text with the culture
            ' name. Items that match no culture change nothing.
            If ActiveLanguages.Item(i).CultureInfo.Name = e.ClickedItem.Text Then
                tgvMerge.Columns(enumMergeColumns.colLanguage + i).Visible = Not tsb.Checked
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Sets every language column and every language button to the same state, so buttons and
    ''' columns stay in agreement.
    ''' </summary>
    Private Sub ShowHideAllLanguages(ByVal ShowColumns As Boolean)

        Dim ColumnsCount As Integer = tgvMerge.Columns.Count
        Dim ToolBarItemsCount As Integer = tsToolbar.Items.Count

        For i As Integer = enumMergeColumns.colLanguage To ColumnsCount - 1
            tgvMerge.Columns(i).Visible = ShowColumns
        Next

        For i As Integer = mFirstLanguageButton To ToolBarItemsCount - 1
            Dim btn As ToolStripButton = TryCast(tsToolbar.Items.Item(i), ToolStripButton)
            If btn IsNot Nothing Then btn.Checked = ShowColumns
        Next
    End Sub

    Private Sub tsbAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbAll.Click
        ShowHideAllLanguages(True)
    End Sub

    Private Sub tsbNone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbNone.Click
        ShowHideAllLanguages(False)
    End Sub


    ''' <summary>
    ''' Re-reads every caption through ml_string, using the numeric key with the given default text.
    ''' It runs at construction and again whenever the runtime language changes.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()

        Me.Text = ml_string(1894, "Merge duplicate translations")
        btCancel.Text = ml_string(43, "Cancel")
        btHelp.Text = ml_string(44, "Help")
        btMerge.Text = ml_string(1895, "Merge")
        colArrow.ToolTipText = ml_string(1899, "Select string IDs which will be replaced by the 'target' string ID.")
        colComment.HeaderText = ml_string(1103, "Comment")
        colOriginalText.HeaderText = ml_string(876, "Original Text")
        colScope.HeaderText = ml_string(1896, "Scope")
        colScope.ToolTipText = ml_string(1897, "Indicates the project name. ""Solution"" indicates that translations are stored as solution scope.")
        colTarget.ToolTipText = ml_string(1898, "Select the 'target' string ID to be used after merging.")
        tsbAll.Text = ml_string(123, "All")
        tsbAll.ToolTipText = ml_string(1904, "Show all language columns")
        tsbCaseInsensitive.ToolTipText = ml_string(3716, "Case Senesitive")
        tsbColumnSizeMode.ToolTipText = ml_string(1585, "Resize columns freely")
        tsbComment.Text = ml_string(1103, "Comment")
        tsbComment.ToolTipText = ml_string(1903, "Show the comment column")
        tsbNone.Text = ml_string(124, "None")
        tsbNone.ToolTipText = ml_string(1905, "Hide all language columns")
        tsbScope.Text = ml_string(1896, "Scope")
        tsbScope.ToolTipText = ml_string(1902, "Show the scope column")
        tslOptions.Text = ml_string(2208, "OPTIONS:")
        tslTitle.Text = ml_string(1900, "COLUMNS:")
        tslTitle.ToolTipText = ml_string(1901, "Use buttons on the toolbar to show and hide columns")

    End Sub

    Private Sub btHelp_Click(sender As Object, e As System.EventArgs) Handles btHelp.Click
        Try
            ' The keyword comes from HelpProvider1, whose namespace the constructor sets to the
            ' same help file.
            Help.ShowHelp(Me, AddInSettings.HelpFileName, HelpProvider1.GetHelpKeyword(Me))
        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    Public Sub New()

        InitializeComponent()

        ml_UpdateControls()

        Me.HelpProvider1.HelpNamespace = AddInSettings.HelpFileName

        ' The form subscribes to a language change event outside itself. The matching
        ' RemoveHandler in the Disposed handler ensures the event no longer calls into this form
        ' after disposal.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls

    End Sub

    Private Sub frmMergeDuplicateStringIDs2_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed

        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls

    End Sub

    Private Sub tsbColumnSizeMode_Click(sender As Object, e As System.EventArgs) Handles tsbColumnSizeMode.Click

        Try
            ' Checked means fixed widths. Each language column is set to 200 pixels and the grid
            ' scrolls both ways. Unchecked returns language columns to equal fill weights. In both
            ' cases only the columns from colLanguage onward are changed.
            If tsbColumnSizeMode.Checked Then
                tgvMerge.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
                tgvMerge.ScrollBars = ScrollBars.Both
                For i As Integer = enumMergeColumns.colLanguage To tgvMerge.ColumnCount - 1
                    tgvMerge.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    tgvMerge.Columns(i).Width = 200
                Next
            Else
                tgvMerge.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                For i As Integer = enumMergeColumns.colLanguage To tgvMerge.ColumnCount - 1
                    tgvMerge.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    tgvMerge.Columns(i).FillWeight = 100
                Next
            End If
        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try

    End Sub

    Private Sub tsbCaseInsensitive_Click(sender As Object, e As System.EventArgs) Handles tsbCaseInsensitive.Click
        Try
            ' The button represents case-insensitive grouping, hence the inversion. Rebuilding
            ' discards every target and arrow chosen so far.
            mCaseSensitive = Not tsbCaseInsensitive.Checked
            InitializeItems(mCaseSensitive)
        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

    Private Sub tgvMerge_RowPrePaint(sender As Object, e As System.Windows.Forms.DataGridViewRowPrePaintEventArgs) Handles tgvMerge.RowPrePaint
        Try

            ' Marks the caller's specific translation with a Khaki background by comparing its
            ' virtual row index with the row about to be painted.
            If mSpecificNode IsNot Nothing Then
                If mSpecificNode.VirtualIndex = e.RowIndex Then
                    tgvMerge.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.Khaki
                End If
            End If


        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Unhandled error")
            End Using
        End Try
    End Sub

End Class
