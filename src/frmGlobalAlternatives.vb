''' <summary>
''' Modal dialog that lists the stored translations of one string as a two-level virtual tree grid,
''' grouped by language. Each language's first row in the fill order becomes a top-level node, and
''' that language's other texts become its children. ShowAlternativeTranslations must be called to
''' fill the tree and show the dialog. It returns Cancel unless a handler wrote to the gdb tables
''' while the dialog was open, in which case Response has been set to OK. The add, delete, prefer
''' and validation handlers change both the tree and the database, while CellValueNeeded draws each
''' cell from its node's fields, using fonts from mFonts, which is disposed with the form.
''' </summary>
Friend Class frmGlobalAlternatives

    ''' <summary>
    ''' Reset to Cancel on each show, and set to OK by every handler that writes translations, so
    ''' the caller can tell whether anything changed.
    ''' </summary>
    Dim Response As DialogResult
    ''' <summary>
    ''' The string whose translations are listed; prefer and cell validation use it to scope their
    ''' database writes.
    ''' </summary>
    Dim mStringID As Integer
    Private mFonts As New clsFontCache
#Region "Code for showing the alternative translations"

    ''' <summary>
    ''' Tree node holding one translation plus the language and font needed to draw it. Level 1
    ''' nodes are the first text of a language, and level 2 nodes are the other texts of that
    ''' language.
    ''' </summary>
    Private Class clsGlobalAlternativesRow
        Inherits TreeGridViewVirtual.TreeGridNode
        Public TextId As Integer
        Public LangRow As IGdbLanguagesRow
        Public DisplayText As String
        Public FontName As String
        Public FontSize As Integer

        ''' <summary>
        ''' Copies the language's preferred font and size so CellValueNeeded can draw the text in
        ''' that language's font, then attaches itself to the given collection.
        ''' </summary>
        Public Sub New(ByVal Nodes As TreeGridViewVirtual.TreeGridNodeCollection, ByVal TRow As IGdbGeneralTextsRow)
            Dim LRow As IGdbLanguagesRow

            LRow = TRow.LanguagesRow

            TextId = TRow.TextID
            LangRow = TRow.LanguagesRow

            FontName = LRow.PreferredFont
            FontSize = LRow.PreferredSize

            Nodes.Add(Me)
            DisplayText = TRow.TextWithAccelerator
        End Sub

        ''' <summary>
        ''' Builds an empty placeholder child for a text the user is about to type. TextId -1 marks
        ''' it as not yet stored, and it inherits the parent's language and font so the edit cell
        ''' draws correctly.
        ''' </summary>
        Public Sub New(ByVal ParentNode As clsGlobalAlternativesRow)
            TextId = -1
            LangRow = ParentNode.LangRow
            DisplayText = ""

            FontName = ParentNode.FontName
            FontSize = ParentNode.FontSize

            ParentNode.Nodes.Add(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Grouping relies on rows of one language being adjacent in the fill order. For example,
    ''' language IDs 3, 3, 5 give a top-level node for the first 3, a child for the second 3 and a
    ''' new top-level node for 5, whereas 3, 5, 3 would list language 3 twice at top level.
    ''' </summary>
    Public Function ShowAlternativeTranslations(ByVal StringID As Integer) As System.Windows.Forms.DialogResult
        Dim GText As IGdbGeneralTextsRow
        Dim CurrentLanguageID As Integer
        Dim NewLanguage As Boolean
        Dim CurrentRow As clsGlobalAlternativesRow = Nothing

        mStringID = StringID

        Response = System.Windows.Forms.DialogResult.Cancel

        gdb.GeneralTexts_FillByStringIDOrdered(StringID)
        ' Starting at -1 makes the first row open a new language group unless its own LanguageID
        ' is -1.
        CurrentLanguageID = -1
        For Each GText In gdb.GeneralTexts
            If GText.LanguageID <> CurrentLanguageID Then
                CurrentLanguageID = GText.LanguageID
                NewLanguage = True
            End If
            Dim ParentNodes As TreeGridViewVirtual.TreeGridNodeCollection
            If NewLanguage Then
                ParentNodes = tgvAlternatives.Nodes
            Else
                ' CurrentRow is always set before this branch runs, because the first row always
                ' takes the NewLanguage branch, unless its LanguageID is -1.
                ParentNodes = CurrentRow.Nodes
            End If
            Dim NewRow As clsGlobalAlternativesRow = New clsGlobalAlternativesRow(ParentNodes, GText)
            If NewLanguage Then
                CurrentRow = NewRow
                CurrentRow.Expand()
            End If
            NewLanguage = False
        Next
        ' Blocks until the form closes; the handlers may set Response to OK meanwhile.
        Me.ShowDialog(controlToolWindow)
        Return Response
    End Function

    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim CurrentNode As clsGlobalAlternativesRow
        Dim NewNode As clsGlobalAlternativesRow
        Dim CurrentRow As System.Windows.Forms.DataGridViewRow
        Try

            CurrentNode = GetVirtualNode(tgvAlternatives, (tgvAlternatives.CurrentRow.Index))
            If Not CurrentNode Is Nothing Then

                ' When an alternative is selected, the new text is added as its sibling under the
                ' language node, so the tree never grows deeper than two levels.
                If CurrentNode.Level > 1 Then
                    CurrentNode = CurrentNode.Parent
                End If
                NewNode = New clsGlobalAlternativesRow(CurrentNode)

                ' Expanding first gives the new child a visible grid row, so its VirtualIndex can
                ' be used to find that row.
                CurrentNode.Expand()

                CurrentRow = tgvAlternatives.Rows(NewNode.VirtualIndex)
                tgvAlternatives.CurrentCell = CurrentRow.Cells(1)
                ' Opens the text column for editing; nothing is stored until CellValidating
                ' accepts a non-empty value.
                tgvAlternatives.BeginEdit(False)

                cmdDelete.Enabled = True
                cmdPrefer.Enabled = True
            End If

        Catch ex As Exception
            Dim ferror As New frmError : ferror.ShowError(ex, "Unhandled error")
        End Try

    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            ' Closing a form shown with ShowDialog ends the modal loop, so
            ' ShowAlternativeTranslations then returns Response.
            Me.Close()
        Catch ex As Exception
            Dim ferror As New frmError : ferror.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim CurrentNode As clsGlobalAlternativesRow
        Dim GText As IGdbGeneralTextsRow
        Try


            CurrentNode = tgvAlternatives.CurrentNode
            If Not CurrentNode Is Nothing Then
                ' Level 1 nodes are the preferred texts, and they may only be replaced through
                ' Prefer, never deleted.
                If CurrentNode.Level <= 1 Then
                    clsMessage.ShowMessage(MLString.ml_string(571, "You cannot delete the preferred translation.") & vbNewLine & _
                        MLString.ml_string(572, "First select an alternative text as the preferred translation."), _
                        MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Else

                    ' A placeholder that was never saved has no database row, so it is only
                    ' removed from the tree.
                    If CurrentNode.TextId <> -1 Then
                        gdb.GeneralTexts_FillByTextID(CurrentNode.TextId)
                        For Each GText In gdb.GeneralTexts
                            GText.DeleteMe()
                        Next
                        gdb.GeneralTexts_Update()
                    End If
                    Response = System.Windows.Forms.DialogResult.OK

                    CurrentNode.Parent.Nodes.Remove(CurrentNode)
                End If

            End If
        Catch ex As Exception
            Dim ferror As New frmError : ferror.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Try
            Call System.Windows.Forms.Help.ShowHelp(Me, AddInSettings.HelpFileName, HelpProvider1.GetHelpKeyword(Me))
        Catch ex As Exception
            Dim ferror As New frmError : ferror.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub cmdPrefer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrefer.Click
        Dim CurrentNode As clsGlobalAlternativesRow
        Dim LanguageNode As clsGlobalAlternativesRow
        Dim SubNode As clsGlobalAlternativesRow
        Dim Index As Integer
        Dim SubNodes As List(Of clsGlobalAlternativesRow)
        Dim GText As IGdbGeneralTextsRow
        Try

            CurrentNode = tgvAlternatives.CurrentNode
            If Not CurrentNode Is Nothing Then
                ' Level 1 is already preferred, and a placeholder has nothing stored to mark, so
                ' only saved level 2 texts reach the swap below.
                If CurrentNode.Level = 1 Then
                    clsMessage.ShowMessage(MLString.ml_string(573, "To make this text 'non preferred', select an alternative text") & vbNewLine & _
                        MLString.ml_string(574, "as 'preferred'."), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                ElseIf CurrentNode.TextId = -1 Then
                    clsMessage.ShowMessage(MLString.ml_string(1394, "Enter a text before making it the preferred translation."), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                ElseIf CurrentNode.Level = 2 Then
                    ' Swaps the chosen child with its language node. With node P holding children
                    ' A, B (chosen) and C, the loop collects A, P and C; P is then replaced at the
                    ' same top-level index by B, and B receives A, P and C, so the old preferred
                    ' text takes B's place.
                    LanguageNode = CurrentNode.Parent
                    Index = LanguageNode.Index

                    SubNodes = New List(Of clsGlobalAlternativesRow)
                    For Each SubNode In LanguageNode.Nodes
                        If SubNode Is CurrentNode Then
                            SubNodes.Add(LanguageNode)
                        Else
                            SubNodes.Add(SubNode)
                        End If
                    Next

                    ' Emptying P's collection first detaches B and its siblings, so none of them
                    ' stays under P once they are re-added under the chosen node.
                    LanguageNode.Nodes.Clear()

                    tgvAlternatives.Nodes.RemoveAt(Index)
                    tgvAlternatives.Nodes.Insert(Index, CurrentNode)
                    CurrentNode.Expand()
                    For Each SubNode In SubNodes
                        CurrentNode.Nodes.Add(SubNode)
                    Next

                    tgvAlternatives.CurrentCell = tgvAlternatives.Rows(CurrentNode.VirtualIndex).Cells(0)

                    tgvAlternatives.Refresh()

                    ' Marks exactly the chosen text as preferred among every stored text of this
                    ' string and language, and clears the flag on all the others.
                    gdb.GeneralTexts_FillByStringIDAndLanguageID(mStringID, CurrentNode.LangRow.LanguageID)
                    For Each GText In gdb.GeneralTexts
                        If GText.TextID = CurrentNode.TextId Then GText.PreferredTranslation = True Else GText.PreferredTranslation = False
                    Next
                    gdb.GeneralTexts_Update()
                    Response = System.Windows.Forms.DialogResult.OK
                End If
            End If

        Catch ex As Exception
            Dim ferror As New frmError : ferror.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Private Sub tgvAlternatives_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles tgvAlternatives.CellValidating
        Dim Node As clsGlobalAlternativesRow
        Dim CurrentCell As System.Windows.Forms.DataGridViewCell
        Try
            ' Only column 1 holds editable text; column 0 shows the language name.
            If e.ColumnIndex = 1 Then
                Node = tgvAlternatives.GetNodeForVirtualIndex(e.RowIndex)
                CurrentCell = tgvAlternatives.Rows(e.RowIndex).Cells(e.ColumnIndex)
                If e.FormattedValue <> CurrentCell.Value Then
                    ' Cancelling on an empty value keeps the user in the cell, so a blank
                    ' translation is never saved.
                    If e.FormattedValue.Length = 0 Then
                        e.Cancel = True
                    Else
                        ' Writes the edited text for this node's text ID and language under the
                        ' dialog's string, then updates the node so the virtual grid redraws the
                        ' new value.
                        gdb.SaveString(mStringID, Node.TextId, Node.LangRow, e.FormattedValue)
                        Node.DisplayText = e.FormattedValue
                        Response = System.Windows.Forms.DialogResult.OK
                    End If
                End If

            End If
        Catch ex As Exception
            Dim ferror As New frmError : ferror.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    ''' <summary>
    ''' Enables buttons by node level: Delete and Prefer only act on alternatives, so they are
    ''' disabled on level 1 nodes and when nothing is selected.
    ''' </summary>
    Private Sub tgvAlternatives_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tgvAlternatives.SelectionChanged
        Dim CurrentNode As clsGlobalAlternativesRow
        Try
            CurrentNode = tgvAlternatives.CurrentNode
            If CurrentNode Is Nothing Then
                cmdAdd.Enabled = False
                cmdDelete.Enabled = False
                cmdPrefer.Enabled = False
            Else
                cmdAdd.Enabled = True
                If CurrentNode.Level = 1 Then
                    cmdDelete.Enabled = False
                    cmdPrefer.Enabled = False
                Else
                    cmdDelete.Enabled = True
                    cmdPrefer.Enabled = True
                End If
            End If
        Catch ex As Exception
            Dim ferror As New frmError : ferror.ShowError(ex, "Unhandled error")
        End Try
    End Sub


    ''' <summary>
    ''' The grid runs in virtual mode and asks for each cell on demand. The text cell also gets its
    ''' language's font from the cache, so a font is not created on every repaint.
    ''' </summary>
    Private Sub tgvAlternatives_CellValueNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValueEventArgs) Handles tgvAlternatives.CellValueNeeded
        Dim Node As clsGlobalAlternativesRow
        Dim CurrentRow As DataGridViewRow
        Dim CurrentFont As Font = Nothing
        Node = tgvAlternatives.GetNodeForVirtualIndex(e.RowIndex)

        If Not Node Is Nothing Then

            Select Case e.ColumnIndex
                Case 0
                    e.Value = Node.LangRow.LanguageName
                Case 1
                    e.Value = Node.DisplayText
                    CurrentRow = tgvAlternatives.Rows(e.RowIndex)
                    CurrentFont = mFonts.GetFont(Node.FontName, Node.FontSize)
                    CurrentRow.Cells(1).Style.Font = CurrentFont
            End Select
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Applies localized captions at construction and again whenever the runtime language changes.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()

        Me.Text = MLString.ml_string(532, "Alternative Translations")

        cmdAdd.Text = MLString.ml_string(533, "Add")
        cmdClose.Text = MLString.ml_string(63, "Close")
        cmdDelete.Text = MLString.ml_string(534, "Delete")
        cmdHelp.Text = MLString.ml_string(44, "Help")
        cmdPrefer.Text = MLString.ml_string(535, "Prefer")
        Me.colLanguage.HeaderText = MLString.ml_string(396, "Language")
        Me.colText.HeaderText = MLString.ml_string(984, "Text")
    End Sub

    Public Sub New()

        Call InitializeComponent()
        ml_UpdateControls()
        HelpProvider1.HelpNamespace = AddInSettings.HelpFileName
        ' The static LanguageChanged event holds a reference to this form until the handler is
        ' removed in the Disposed handler.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, New MlRuntime.MlRuntime.LanguageChangedEventHandler(AddressOf ml_UpdateControls)
    End Sub
    Private Sub frmGlobalAlternatives_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' A new delegate for the same method on the same instance compares equal to the one added,
        ' so this removes the subscription made in the constructor.
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, New MlRuntime.MlRuntime.LanguageChangedEventHandler(AddressOf ml_UpdateControls)
        mFonts.Dispose()
    End Sub
End Class
