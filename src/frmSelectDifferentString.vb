''' <summary>
''' Lets the user give a text another String ID of the project: the list shows every ID that has
''' an original text, narrowed by the filter (text or ID), with the current ID preselected. OK
''' returns the chosen ID, or -1 when none is chosen.
''' </summary>
Friend Class frmSelectDifferentString

    ''' <summary>
    ''' One list row: the string ID, its original text and the comment of its string-ID record,
    ''' which is Nothing when the store has no record.
    ''' </summary>
    Private Class StringEntry
        Public ID As Integer
        Public Text As String
        Public Comment As String
    End Class

    ''' <summary>
    ''' Built once per call to SelectDifferentString; FillList only filters it. mCurrentID marks the
    ''' row to preselect.
    ''' </summary>
    Private mEntries As List(Of StringEntry)
    Private mCurrentID As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Public Function SelectDifferentString(ByVal MLProject As clsProject, _
                                          ByVal Tab As enumTabNumbers, _
                                          ByVal ComponentName As String, _
                                          ByVal LocationName As String, _
                                          ByVal OldStringID As Integer, _
                                          ByRef NewStringID As Integer) As DialogResult
        mCurrentID = OldStringID
        ' -1 is what the caller gets unless OK is pressed with a row selected.
        NewStringID = -1
        Dim Where As String = ComponentName
        ' "Form1" with location "Button1" gives "Form1 - Button1"; an empty or identical location
        ' gives just "Form1".
        If Not String.IsNullOrEmpty(LocationName) AndAlso LocationName <> ComponentName Then
            Where = ComponentName & " - " & LocationName
        End If
        lblTitle.Text = String.Format(ml_string(9201, "{0}: string ID {1}. Select the string ID this text is to use:"), Where, OldStringID)

        Dim Store As ITranslationStore = MLProject.TranslationStore
        mEntries = New List(Of StringEntry)
        ' Only translations in the original language are read, in ascending ID order, so an ID
        ' without an original text never appears in the list.
        For Each Trans As ITranslation In Store.TranslationsForLang(MLProject.OriginalIetfTag, ITranslationStore.SortTranslations.stStringIDAscending)
            Dim Entry As New StringEntry
            Entry.ID = Trans.ID
            Entry.Text = Trans.Text
            Dim SID As IStringID = Store.GetStringID(Trans.ID)
            If SID IsNot Nothing Then Entry.Comment = SID.Comment
            mEntries.Add(Entry)
        Next
        FillList()

        Dim Result As DialogResult = Me.ShowDialog(controlToolWindow)
        If Result = DialogResult.OK AndAlso lvStrings.SelectedItems.Count > 0 Then
            NewStringID = CType(lvStrings.SelectedItems(0).Tag, StringEntry).ID
        End If
        Return Result
    End Function

    Private Sub FillList()
        Dim Filter As String = txtFilter.Text.Trim
        lvStrings.BeginUpdate()
        Try
            lvStrings.Items.Clear()
            For Each Entry As StringEntry In mEntries
                ' The filter matches an ID exactly or any part of the text, ignoring case. For
                ' example, "12" lists ID 12 but not ID 120, unless the text of ID 120 contains
                ' "12".
                If Filter.Length = 0 OrElse Entry.ID.ToString() = Filter OrElse _
                   (Entry.Text IsNot Nothing AndAlso Entry.Text.IndexOf(Filter, StringComparison.CurrentCultureIgnoreCase) >= 0) Then
                    Dim Item As New ListViewItem(Entry.ID.ToString())
                    Item.SubItems.Add(Entry.Text)
                    Item.SubItems.Add(Entry.Comment)
                    Item.Tag = Entry
                    lvStrings.Items.Add(Item)
                    ' When the filter hides the current ID, no row is selected and OK is disabled
                    ' until the user picks one.
                    If Entry.ID = mCurrentID Then Item.Selected = True
                End If
            Next
        Finally
            ' EndUpdate sits in Finally so the list is never left frozen if filling throws.
            lvStrings.EndUpdate()
        End Try
        If lvStrings.SelectedItems.Count > 0 Then lvStrings.SelectedItems(0).EnsureVisible()
        btOK.Enabled = lvStrings.SelectedItems.Count > 0
    End Sub

    Private Sub txtFilter_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilter.TextChanged
        FillList()
    End Sub

    Private Sub lvStrings_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvStrings.SelectedIndexChanged
        btOK.Enabled = lvStrings.SelectedItems.Count > 0
    End Sub

    ''' <summary>
    ''' A double click on a row acts like OK; a double click with nothing selected does nothing.
    ''' </summary>
    Private Sub lvStrings_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvStrings.DoubleClick
        If lvStrings.SelectedItems.Count > 0 Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9200, "Select a Different String ID")
        lblFilter.Text = ml_string(9130, "Filter:")
        colID.Text = ml_string(9094, "String ID")
        colText.Text = ml_string(9102, "Original text")
        colComment.Text = ml_string(9202, "Comment")
        btOK.Text = ml_string(40, "OK")
        btCancel.Text = ml_string(43, "Cancel")
    End Sub

    Private Sub frmSelectDifferentString_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
