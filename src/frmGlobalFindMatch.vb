''' <summary>
''' Looks for the entries of the global translations database whose text in the original language
''' (or, failing that, in its neutral language) is the original text of a project string; the
''' accelerator '&amp;' does not count. One entry is returned at once; several are listed for the
''' user to choose; none (or New Entry) gives -1.
''' </summary>
Friend Class frmGlobalFindMatch

    Private Class MatchEntry
        Public StringID As Integer
        Public TextCount As Integer
        Public Texts As String
    End Class

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' OriginalLangID is the project language ID of the string's original language. MatchCount
    ''' receives the number of matching entries; NoneUseStringId the first matching entry that
    ''' holds no text besides the original one (-1 if there is none).
    ''' </summary>
    Public Function FindMatch(ByVal MLProject As clsProject, _
                              ByVal StringID As Integer, _
                              ByVal OriginalLangID As Integer, _
                              ByRef NoneUseStringId As Integer, _
                              ByRef MatchCount As Integer) As Integer
        NoneUseStringId = -1
        MatchCount = 0

        Dim OrigLang As MyCultureInfo = Nothing
        For Each mci As MyCultureInfo In MLProject.Languages
            If mci.ProjLanguageId = OriginalLangID Then OrigLang = mci
        Next
        If OrigLang Is Nothing Then OrigLang = MLProject.OriginalLanguage

        Dim Trans As ITranslation = MLProject.TranslationStore.TranslationForIDAndLang(StringID, OrigLang.IetfTag)
        If Trans Is Nothing OrElse String.IsNullOrEmpty(Trans.Text) Then Return -1
        Dim SearchText As String = Trans.Text
        If SearchText.IndexOf("&"c) >= 0 Then
            SearchText = Replace(SearchText, "&", "", 1, 1)
        End If

        Dim IDs As New List(Of Integer)
        OrigLang.AddSpecificAndNeutralToGDB()
        gdb.GeneralTexts_FillByLanguageIDAndText(OrigLang.GdbLanguageId, SearchText)
        For Each Row As IGdbGeneralTextsRow In gdb.GeneralTexts
            If Not IDs.Contains(Row.StringID) Then IDs.Add(Row.StringID)
        Next
        If IDs.Count = 0 Then
            For Each Row As IGdbGeneralTextsRow In gdb.GeneralTexts_GetDataByNeutralIDAndText(OrigLang.GdbNeutralId, SearchText)
                If Not IDs.Contains(Row.StringID) Then IDs.Add(Row.StringID)
            Next
        End If
        MatchCount = IDs.Count
        If IDs.Count = 0 Then Return -1

        Dim Entries As New List(Of MatchEntry)
        For Each ID As Integer In IDs
            Dim Entry As New MatchEntry
            Entry.StringID = ID
            gdb.GeneralTexts_FillByStringID(ID)
            Entry.TextCount = gdb.GeneralTexts.Count
            Dim Texts As New List(Of String)
            For Each Row As IGdbGeneralTextsRow In gdb.GeneralTexts
                Texts.Add(Row.LanguageText)
            Next
            Entry.Texts = String.Join(" | ", Texts.ToArray())
            If Entry.TextCount <= 1 AndAlso NoneUseStringId = -1 Then NoneUseStringId = ID
            Entries.Add(Entry)
        Next
        If Entries.Count = 1 Then Return Entries(0).StringID

        lblTitle.Text = String.Format(ml_string(9251, """{0}"" is in the global translations database more than once. Select the entry to use:"), Trans.Text)
        lvMatches.Items.Clear()
        For Each Entry As MatchEntry In Entries
            Dim Item As New ListViewItem(Entry.StringID.ToString())
            Item.SubItems.Add(Entry.TextCount.ToString())
            Item.SubItems.Add(Entry.Texts)
            Item.Tag = Entry
            lvMatches.Items.Add(Item)
        Next
        ' The entry with the most translations is offered first.
        Dim Best As ListViewItem = lvMatches.Items(0)
        For Each Item As ListViewItem In lvMatches.Items
            If CType(Item.Tag, MatchEntry).TextCount > CType(Best.Tag, MatchEntry).TextCount Then Best = Item
        Next
        Best.Selected = True

        If Me.ShowDialog(controlToolWindow) = DialogResult.OK AndAlso lvMatches.SelectedItems.Count > 0 Then
            Return CType(lvMatches.SelectedItems(0).Tag, MatchEntry).StringID
        End If
        Return -1
    End Function

    Private Sub lvMatches_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvMatches.DoubleClick
        If lvMatches.SelectedItems.Count > 0 Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9250, "Matches in the Global Translations Database")
        colID.Text = ml_string(9094, "String ID")
        colCount.Text = ml_string(9252, "Translations")
        colTexts.Text = ml_string(9253, "Texts")
        btOK.Text = ml_string(40, "OK")
        btCancel.Text = ml_string(9254, "New Entry")
    End Sub

    Private Sub frmGlobalFindMatch_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
