' Wraps a typed ADO.NET DataSet over an OLE DB database of multilingual strings: languages, string
' ids, per-language texts, and a word index that maps words to the texts containing them. InitGdb
' must run first. It stores the shared connection, creates one table adapter per table on it, and
' loads Languages and GeneralAttributes; the other tables are filled on demand. The private
' IGlobalDatabase members forward to those adapters or to the Friend and Public methods, casting
' interface rows back to the concrete row types. SaveString, RemoveString and RemoveLanguage keep
' the word index in step with GeneralTexts by deleting WordMap rows before the texts they
' reference, and CheckGlobalDatabaseVersion upgrades older schemas one step at a time.
Imports System.Data.OleDb

Partial Public Class GlobalDatabase
    Inherits Global.System.Data.DataSet
    Implements IGlobalDatabase

    ''' <summary>
    ''' Connection set by InitGdb and given to every adapter; the commands built by hand here and
    ''' run with ExecuteReader, ExecuteScalar or ExecuteNonQuery need it to be open already.
    ''' </summary>
    Private mConnection As OleDb.OleDbConnection

    ''' <summary>
    ''' The private explicit interface implementations that follow pass straight to
    ''' AdapterGeneralTexts; the Fill variants load into this DataSet's GeneralTexts table and
    ''' return the adapter's count of rows added.
    ''' </summary>
    Private Function GeneralTexts_FillByStringIDAndLanguageIDAndText(ByVal StringID As Integer, ByVal LanguageID As Integer, ByVal LanguageText As String) As Integer Implements IGlobalDatabase.GeneralTexts_FillByStringIDAndLanguageIDAndText
        Return AdapterGeneralTexts.FillByStringIDAndLanguageIDAndText(GeneralTexts, StringID, LanguageID, LanguageText)
    End Function

    Private Function GeneralTexts_FillByLanguageIDPreferredOnlyOrdered(ByVal LanguageID As Integer) As Integer Implements IGlobalDatabase.GeneralTexts_FillByLanguageIDPreferredOnlyOrdered
        Return AdapterGeneralTexts.FillByLanguageIDPreferredOnlyOrdered(GeneralTexts, LanguageID)
    End Function

    Private Function GeneralTexts_FillByNeutralIDAndText(ByVal NeutralID As Integer, ByVal LanguageText As String) As Integer Implements IGlobalDatabase.GeneralTexts_FillByNeutralIDAndText
        ' In Jet/Access LIKE patterns a [ opens a character class, and [[] matches a literal
        ' bracket, so "a[b" is passed on as "a[[]b".
        LanguageText = Replace(LanguageText, "[", "[[]", 1, -1, CompareMethod.Binary)
        Return AdapterGeneralTexts.FillByNeutralIDAndText(GeneralTexts, NeutralID, LanguageText)
    End Function

    Private Function GeneralTexts_FillByStringID(ByVal StringID As Integer) As Integer Implements IGlobalDatabase.GeneralTexts_FillByStringID
        Return AdapterGeneralTexts.FillByStringID(GeneralTexts, StringID)
    End Function

    Private Function GeneralTexts_FillByLanguageID(LanguageID As Integer) As Integer Implements IGlobalDatabase.GeneralTexts_FillByLanguageID
        Return AdapterGeneralTexts.FillByLanguageID(GeneralTexts, LanguageID)
    End Function

    Private Function GeneralTexts_FillByStringIDOrdered(ByVal StringID As Integer) As Integer Implements IGlobalDatabase.GeneralTexts_FillByStringIDOrdered
        Return AdapterGeneralTexts.FillByStringIDOrdered(GeneralTexts, StringID)
    End Function
    Private Function GeneralTexts_FillByTextID(TextID As Integer) As Integer Implements IGlobalDatabase.GeneralTexts_FillByTextID
        Return AdapterGeneralTexts.FillByTextID(GeneralTexts, TextID)
    End Function

    ''' <summary>
    ''' Unlike the Fill variants, GetData returns a new table and leaves this DataSet's GeneralTexts
    ''' untouched.
    ''' </summary>
    Private Function GeneralTexts_GetDataByStringIDAndLanguageIDAndText(ByVal StringID As Integer, ByVal LanguageID As Integer, ByVal LanguageText As String) As IGdbGeneralTexts Implements IGlobalDatabase.GeneralTexts_GetDataByStringIDAndLanguageIDAndText
        Return AdapterGeneralTexts.GetDataByStringIDAndLanguageIDAndText(StringID, LanguageID, LanguageText)
    End Function

    Private Function GeneralTexts_GetDataByNeutralIDAndText(ByVal NeutralID As Integer, ByVal LanguageText As String) As IGdbGeneralTexts Implements IGlobalDatabase.GeneralTexts_GetDataByNeutralIDAndText
        Return AdapterGeneralTexts.GetDataByNeutralIDAndText(NeutralID, LanguageText)
    End Function


    Private Function GeneralTexts_GetCountForStringIDAndLanguageID(ByVal LanguageID As Integer, ByVal StringID As Integer) As Integer Implements IGlobalDatabase.GeneralTexts_GetCountForStringIDAndLanguageID
        Return AdapterGeneralTexts.GetCountForStringIDAndLanguageID(LanguageID, StringID).Value
    End Function


    ''' <summary>
    ''' The casts accept only objects of this DataSet's own row and table types; any other
    ''' IGdbGeneralTextsRow or IGdbGeneralTexts implementation raises InvalidCastException.
    ''' </summary>
    Private Function GeneralTexts_Update(ByVal TextRow As IGdbGeneralTextsRow) As Integer Implements IGlobalDatabase.GeneralTexts_Update
        Return AdapterGeneralTexts.Update(CType(TextRow, GlobalDatabase.GeneralTextsRow))
    End Function

    Private Function GeneralTexts_Update(ByVal TextTab As IGdbGeneralTexts) As Integer Implements IGlobalDatabase.GeneralTexts_Update
        Return AdapterGeneralTexts.Update(CType(TextTab, GlobalDatabase.GeneralTextsDataTable))
    End Function

    ''' <summary>
    ''' Writes every pending change in the DataSet's own GeneralTexts table.
    ''' </summary>
    Private Function GeneralTexts_Update() As Integer Implements IGlobalDatabase.GeneralTexts_Update
        Return AdapterGeneralTexts.Update(GeneralTexts)
    End Function

    Private Function GeneralTexts_GetMaxTextID() As Integer Implements IGlobalDatabase.GeneralTexts_GetMaxTextID
        Return AdapterGeneralTexts.GetMaxTextID().Value
    End Function

    Private Function GeneralTextsNeutral_FillByStringID(ByVal StringID As Integer) As Integer Implements IGlobalDatabase.GeneralTextsNeutral_FillByStringID
        Return AdapterGeneralTextsNeutral.FillByStringID(GeneralTextsNeutral, StringID)
    End Function

    Private Function GeneralTextsNeutral_FillByStringIDPreferredOnly(StringID As Integer) As Integer Implements IGlobalDatabase.GeneralTextsNeutral_FillByStringIDPreferredOnly
        Return AdapterGeneralTextsNeutral.FillByStringIDPreferredOnly(GeneralTextsNeutral, StringID)
    End Function

    Private Function GeneralTextsNeutral_FillByNeutralIDAndText(ByVal NeutralID As Integer, ByVal LanguageText As String) As Integer Implements IGlobalDatabase.GeneralTextsNeutral_FillByNeutralIDAndText
        Return AdapterGeneralTextsNeutral.FillByNeutralIDAndText(GeneralTextsNeutral, NeutralID, LanguageText)
    End Function

    ''' <summary>
    ''' Loads into Words the rows for one neutral language whose WordText is in WordList, sorted by
    ''' text, and returns the number of rows loaded.
    ''' </summary>
    Private Function Words_FillByNeutralIdAndWordList(ByVal NeutralId As Integer, ByVal WordList As Wintellect.PowerCollections.Set(Of String)) As Integer Implements IGlobalDatabase.Words_FillByNeutralIdAndWordList
        Dim WordListString As String = ""
        For Each Word As String In WordList
            If WordListString.Length > 0 Then WordListString &= ","
            ' Doubling single quotes keeps each word a single SQL literal, e.g. it's becomes
            ' 'it''s', and the words are joined as 'a','it''s'.
            Dim WordEsc As String = Replace(Word, "'", "''")
            WordListString &= "'" & WordEsc & "'"
        Next
        Dim Command As String = "" _
            & "SELECT WordID, NeutralLanguageID, WordText, Ignored" _
            & "   FROM Words" _
            & " WHERE NeutralLanguageID = " & NeutralId _
            & "   AND WordText IN ( " & WordListString & " )" _
            & " ORDER BY WordText"
        ' The adapter's SelectCommand is replaced by this query on the shared connection before
        ' the fill.
        AdapterWords.Adapter.SelectCommand = New OleDb.OleDbCommand(Command, mConnection)
        ' Clearing first leaves Words holding only this call's matches rather than adding them to
        ' earlier rows.
        Words.Clear()
        Return AdapterWords.Adapter.Fill(Words)
    End Function


    Private Function Words_Update() As Integer Implements IGlobalDatabase.Words_Update
        Return AdapterWords.Update(Words)
    End Function


    Private Function TranslationMemory_FillByNeutralIDsAndWordList(ByVal OldNeutralId As Integer, ByVal NewNeutralId As Integer, WordIdList As Wintellect.PowerCollections.Set(Of Integer)) As Integer Implements IGlobalDatabase.TranslationMemory_FillByNeutralIDsAndWordList
        ' A fresh adapter supplies its base SELECT through SelectSqlString, and the WHERE and
        ' ORDER BY are appended to it.
        Dim ta As New GlobalDatabaseTableAdapters.TranslationMemoryTableAdapter
        Dim CommandStart As String = ta.SelectSqlString
        Dim Command As String
        Dim CommandEnd As String
        Dim First As Boolean = True
        Dim result As Integer = 0
        ' With NewNeutralId 9, OldNeutralId 1 and ids {3,7}, the tail is " WHERE NL.NeutralID = 9
        ' AND OL.NeutralID = 1 AND W.WordID IN (3,7) ORDER BY W.WordText".
        CommandEnd = " WHERE NL.NeutralID = " & NewNeutralId & " AND OL.NeutralID = " & OldNeutralId & " AND W.WordID IN ("
        For Each Id As Integer In WordIdList
            If First Then
                First = False
            Else
                CommandEnd &= ","
            End If
            CommandEnd &= Id.ToString
        Next
        CommandEnd &= ") ORDER BY W.WordText"
        Command = CommandStart & CommandEnd
        ta.Adapter.SelectCommand.CommandText = Command

        TranslationMemory.Clear()
        ta.Connection = mConnection
        ' If the fill throws, frmError shows the exception together with the SQL text and the
        ' method returns 0.
        Try
            result = ta.Adapter.Fill(TranslationMemory)
        Catch ex As Exception
            Using f As New frmError
                f.ShowError(ex, Command)
            End Using
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The interface wrappers below pass their calls on unchanged; the ones taking IGdbLanguagesRow
    ''' cast it to LanguagesRow.
    ''' </summary>
    Private Function IGlobalDatabase_AddCultureInfoToGlobalDb(ByVal NewCi As System.Globalization.CultureInfo) As IGdbLanguagesRow Implements IGlobalDatabase.AddCultureInfoToGlobalDb
        Return AddCultureInfoToGlobalDb(NewCi)
    End Function

    Private Function IGlobalDatabase_NewStringId(ByVal OriginalLanguageID As Integer) As Integer Implements IGlobalDatabase.NewStringId
        Return NewStringId(OriginalLanguageID)
    End Function

    Private Sub IGlobalDatabase_AddWordIndex(ByVal LanguageText As String, ByVal GdbNeutralId As Integer, ByVal ci As Globalization.CultureInfo, _
                                             ByVal TextID As Integer) Implements IGlobalDatabase.AddWordIndex
        AddWordIndex(LanguageText, GdbNeutralId, ci, TextID)
    End Sub

    Private Function IGlobalDatabase_RemoveString(ByVal StringID As Integer) As DialogResult Implements IGlobalDatabase.RemoveString
        Return RemoveString(StringID)
    End Function

    Private Sub IGlobalDatabase_SaveString(ByRef StringID As Integer, ByRef TextID As Integer, ByVal LangRow As IGdbLanguagesRow, ByVal NewText As String) Implements IGlobalDatabase.SaveString
        SaveString(StringID, TextID, CType(LangRow, LanguagesRow), NewText)
    End Sub

    Private Sub IGlobalDatabase_RemoveLanguage(ByVal lr As IGdbLanguagesRow) Implements IGlobalDatabase.RemoveLanguage
        RemoveLanguage(CType(lr, LanguagesRow))
    End Sub

    ''' <summary>
    ''' Returns each StringID that has at least one text, in ascending order, read directly from the
    ''' database and not from the DataSet tables.
    ''' </summary>
    Private Function GetUsedStringIDs() As List(Of Integer) Implements IGlobalDatabase.GetUsedStringIDs
        Dim IdList As New List(Of Integer)
        Dim cmd As New OleDbCommand("SELECT DISTINCT StringID FROM GeneralTexts ORDER BY StringID", mConnection)
        Dim Reader As OleDbDataReader = cmd.ExecuteReader
        While Reader.Read
            IdList.Add(CInt(Reader("StringId")))
        End While
        Reader.Close()
        Return IdList
    End Function

    ''' <summary>
    ''' Adapters created by InitGdb and bound to mConnection; until InitGdb runs they are Nothing,
    ''' and so are the Adapter* properties that return them.
    ''' </summary>
    Private mAdapterLanguages As GlobalDatabaseTableAdapters.LanguagesTableAdapter
    Private mAdapterGeneralTexts As GlobalDatabaseTableAdapters.GeneralTextsTableAdapter
    Private mAdapterGeneralTextsNeutral As GlobalDatabaseTableAdapters.GeneralTextsNeutralTableAdapter
    Private mAdapterGeneralIds As GlobalDatabaseTableAdapters.GeneralIdsTableAdapter
    Private mAdapterWords As GlobalDatabaseTableAdapters.WordsTableAdapter
    Private mAdapterWordMap As GlobalDatabaseTableAdapters.WordMapTableAdapter
    Private mAdapterGeneralAttributes As GlobalDatabaseTableAdapters.GeneralAttributesTableAdapter


    ''' <summary>
    ''' Must be called before any other data member. It binds all seven adapters to gdbnet, loads
    ''' Languages and GeneralAttributes, and returns True.
    ''' </summary>
    Public Function InitGdb(ByVal gdbnet As OleDb.OleDbConnection) As Boolean
        mConnection = gdbnet

        mAdapterLanguages = New GlobalDatabaseTableAdapters.LanguagesTableAdapter
        mAdapterLanguages.Connection = mConnection
        ' Languages is loaded up front because FindByIetfTag, FindByLanguageID and the language
        ' lookups in RemoveString search this in-memory copy.
        mAdapterLanguages.Fill(Languages)

        mAdapterGeneralTexts = New GlobalDatabaseTableAdapters.GeneralTextsTableAdapter
        mAdapterGeneralTexts.Connection = mConnection

        mAdapterGeneralTextsNeutral = New GlobalDatabaseTableAdapters.GeneralTextsNeutralTableAdapter
        mAdapterGeneralTextsNeutral.Connection = mConnection

        mAdapterGeneralIds = New GlobalDatabaseTableAdapters.GeneralIdsTableAdapter
        mAdapterGeneralIds.Connection = mConnection

        mAdapterWords = New GlobalDatabaseTableAdapters.WordsTableAdapter
        mAdapterWords.Connection = mConnection

        mAdapterWordMap = New GlobalDatabaseTableAdapters.WordMapTableAdapter
        mAdapterWordMap.Connection = mConnection

        mAdapterGeneralAttributes = New GlobalDatabaseTableAdapters.GeneralAttributesTableAdapter
        mAdapterGeneralAttributes.Connection = mConnection
        mAdapterGeneralAttributes.Fill(GeneralAttributes)

        ' Runs only after Languages has been filled, so it sees the loaded rows.
        Languages.RestoreSelected()
        Return True
    End Function


    Public ReadOnly Property AdapterLanguages() As GlobalDatabaseTableAdapters.LanguagesTableAdapter
        Get
            Return mAdapterLanguages
        End Get
    End Property

    Public ReadOnly Property AdapterGeneralTexts() As GlobalDatabaseTableAdapters.GeneralTextsTableAdapter
        Get
            Return mAdapterGeneralTexts
        End Get
    End Property

    Public ReadOnly Property AdapterGeneralTextsNeutral() As GlobalDatabaseTableAdapters.GeneralTextsNeutralTableAdapter
        Get
            Return mAdapterGeneralTextsNeutral
        End Get
    End Property

    Public ReadOnly Property AdapterGeneralIds() As GlobalDatabaseTableAdapters.GeneralIdsTableAdapter
        Get
            Return mAdapterGeneralIds
        End Get
    End Property

    Public ReadOnly Property AdapterWords() As GlobalDatabaseTableAdapters.WordsTableAdapter
        Get
            Return mAdapterWords
        End Get
    End Property


    Public ReadOnly Property AdapterWordMap() As GlobalDatabaseTableAdapters.WordMapTableAdapter
        Get
            Return mAdapterWordMap
        End Get
    End Property

    Public ReadOnly Property AdapterGeneralAttributes() As GlobalDatabaseTableAdapters.GeneralAttributesTableAdapter
        Get
            Return mAdapterGeneralAttributes
        End Get
    End Property

    ''' <summary>
    ''' Inserts a GeneralIds row for the original language and returns the largest StringID
    ''' afterwards, so it depends on the new row receiving the highest id.
    ''' </summary>
    Function NewStringId(ByVal OriginalLanguageID As Integer) As Integer
        mAdapterGeneralIds.InsertNewRecord(OriginalLanguageID)
        Return mAdapterGeneralIds.GetMaxStringID
    End Function


    ''' <summary>
    ''' Stores NewText as the text for TextID in LangRow's language. StringID and TextID are ByRef:
    ''' -1 means "none yet", and new ids are written back to the caller. Empty text deletes the
    ''' existing text.
    ''' </summary>
    Sub SaveString(ByRef StringID As Integer, ByRef TextID As Integer, ByVal LangRow As LanguagesRow, ByVal NewText As String)

        If NewText.Length = 0 Then
            If TextID <> -1 Then
                ' WordMap rows go first because WordMap has a foreign key to GeneralTexts.TextID.
                mAdapterWordMap.DeleteByTextID(TextID)
                mAdapterGeneralTexts.DeleteByTextID(TextID)
            End If
        ElseIf NewText.Length > GeneralTexts.LanguageTextColumn.MaxLength Then
            '-- Text is too long --
        Else
            ' Allocating the string id first gives the new text a GeneralIds parent row to attach
            ' to.
            If StringID = -1 Then
                StringID = NewStringId(LangRow.LanguageID) '-- new Id for new text
            End If
            Dim APosText As Integer
            Dim NewTextWithoutAccelerator As String

            ' Only the first & marks the accelerator and only that one is removed: "Sa&ve" is
            ' stored as "Save" with position 2, and text without & is stored with position -1.
            APosText = NewText.IndexOf("&"c)
            If APosText < 0 Then
                NewTextWithoutAccelerator = NewText
            Else
                NewTextWithoutAccelerator = Replace(NewText, "&", "", 1, 1)
            End If

            Dim TextTab As GeneralTextsDataTable
            ' When no row matches TextID, as for a text not yet saved, a new row is built below;
            ' otherwise the first matching row is edited.
            TextTab = mAdapterGeneralTexts.GetDataByTextID(TextID)
            Dim TextRow As GeneralTextsRow
            Dim IsNewText As Boolean
            Dim TextChanged As Boolean
            Dim TranslationCount As Integer
            Dim IdTab As GeneralIdsDataTable

            IsNewText = False
            TextChanged = True
            If TextTab.Rows.Count = 0 Then
                IdTab = mAdapterGeneralIds.GetDataByStringID(StringID)
                ' The last argument of AddGeneralTextsRow is True only when this string has no
                ' text yet in this language, so the first translation per language gets that flag.
                TranslationCount = mAdapterGeneralTexts.GetCountForStringIDAndLanguageID(LangRow.LanguageID, StringID)
                '-- Create new text in language -- 
                TextRow = TextTab.AddGeneralTextsRow(IdTab.Rows(0), LangRow, NewTextWithoutAccelerator, APosText, _
                                                 TranslationCount = 0)
                IsNewText = True
            Else
                TextRow = TextTab.Rows(0)
                ' A NULL accelerator counts as -1, so unchanged "Save" without & matches a stored
                ' row with a NULL position and nothing is written.
                If TextRow.LanguageText = NewTextWithoutAccelerator AndAlso _
                    If(TextRow.IsAcceleratorPositionNull(), -1, TextRow.AcceleratorPosition) = APosText Then
                    TextChanged = False '-- text did not change
                Else
                    TextRow.LanguageText = NewTextWithoutAccelerator
                    TextRow.AcceleratorPosition = APosText
                End If
            End If

            If TextChanged Then
                ' A -1 position is written as NULL in the database rather than stored as -1.
                If APosText < 0 Then
                    TextRow.SetAcceleratorPositionNull()
                End If
                mAdapterGeneralTexts.Update(TextRow)
                If IsNewText Then
                    ' The new row's id is read back as the largest TextID and returned through
                    ' ByRef TextID, which AddWordIndex then needs.
                    TextID = AdapterGeneralTexts.GetMaxTextID
                End If

                Dim LanguageCi As Globalization.CultureInfo
                ' A language tag that CultureInfo rejects falls back to the invariant culture, so
                ' indexing still runs.
                Try
                    LanguageCi = New Globalization.CultureInfo(LangRow.IetfLanguageTag)
                Catch ex As Exception
                    LanguageCi = Globalization.CultureInfo.InvariantCulture
                End Try

                ' The index is built from the text without the &, so "Sa&ve" is indexed as the
                ' word Save.
                AddWordIndex(NewTextWithoutAccelerator, LangRow.NeutralID, LanguageCi, TextID)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the word index for one text. Its old WordMap rows are removed, the text is split
    ''' into distinct space-separated words, and each word is mapped to a Words row, which is
    ''' created when missing.
    ''' </summary>
    Friend Sub AddWordIndex(ByVal LanguageText As String, ByVal GdbNeutralId As Integer, ByVal ci As Globalization.CultureInfo, _
                            ByVal TextID As Integer)
        Dim WordId As Integer
        ' Deleting first makes re-indexing replace the text's mapping instead of adding to it.
        mAdapterWordMap.DeleteByTextID(TextID)
        LanguageText = modGlobalDbUtil.TrimAndRemoveDoubleSpaces(LanguageText, ci)
        ' The Set removes duplicate split tokens, so "go to go" is looked up only once for go.
        Dim WordSet As New Wintellect.PowerCollections.Set(Of String)(Split(LanguageText, " "))

        For Each Word As String In WordSet
            Word = RemoveLeadingAndTrailingPunctuation(Word)
            If Word.Length > 0 Then
                ' Purely numeric tokens such as 42 or 3.5 are left out of the index.
                If Not IsNumeric(Word) Then
                    ' The table is made before it is filled, so that it holds the rows read even when
                    ' the fill throws.
                    Dim wt As New WordsDataTable
                    Try
                        mAdapterWords.FillByWord(wt, Word, GdbNeutralId)
                    Catch cx As ConstraintException
                        '-- Probably, the word or set of words existed before, but marked as ignored --
                        '-- We have now fixed this and can try again to insert the word.
                        For Each WordRow As WordsRow In wt
                            ' Rows read with a NULL Ignored value get False before the repaired
                            ' rows are written back.
                            If WordRow.IsNull(Words.IgnoredColumn.ColumnName) Then
                                WordRow.Ignored = False
                            End If
                        Next
                        EnforceConstraints = True
                        mAdapterWords.Update(wt)
                    End Try
                    If wt.Rows.Count = 0 Then
                        '-- This is a new word --
                        '-- First check, if the word is too long, to prevent an error --
                        If Word.Length > wt.WordTextColumn.MaxLength Then
                            WordId = -1
                        Else
                            Dim NewRow As WordsRow
                            NewRow = wt.AddWordsRow(GdbNeutralId, Word, False)
                            mAdapterWords.Update(NewRow)
                            ' @@IDENTITY on the same connection returns the WordID assigned by the
                            ' insert just made.
                            WordId = CType(New OleDbCommand("" _
                                & "SELECT @@IDENTITY", mConnection).ExecuteScalar, Integer)
                        End If
                    Else
                        ' For a word that already exists, the first row found supplies the id.
                        WordId = CType(wt.Rows(0), WordsRow).WordID
                    End If
                    If WordId <> -1 Then
                        mAdapterWordMap.AddMapEntry(WordId, TextID)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Trims whitespace and Unicode punctuation from both ends only: "(hello)," gives "hello",
    ''' "..." gives an empty string, and "$5" keeps its $ because Char.IsPunctuation does not cover
    ''' symbols.
    ''' </summary>
    Public Function RemoveLeadingAndTrailingPunctuation(ByVal Word As String) As String
        Dim i1 As Integer = 0
        Dim i2 As Integer = Word.Length
        While i1 < i2 AndAlso (Char.IsWhiteSpace(Word.Chars(i1)) OrElse Char.IsPunctuation(Word.Chars(i1)))
            i1 += 1
        End While
        While i1 < i2 AndAlso (Char.IsWhiteSpace(Word.Chars(i2 - 1)) OrElse Char.IsPunctuation(Word.Chars(i2 - 1)))
            i2 -= 1
        End While
        Return Word.Substring(i1, i2 - i1)
    End Function


    ''' <summary>
    ''' Asks for confirmation and then deletes a string with all its texts and word mappings. It
    ''' returns OK when it deleted, when StringID is -1, or when no GeneralIds row exists; it
    ''' returns the user's choice otherwise.
    ''' </summary>
    Public Function RemoveString(ByVal StringID As Integer) As DialogResult
        RemoveString = System.Windows.Forms.DialogResult.OK
        If StringID = -1 Then
            Exit Function
        End If

        ' The GeneralIds row is needed for the original language shown in the prompt; when it is
        ' missing, nothing is deleted.
        mAdapterGeneralIds.FillByStringID(GeneralIds, StringID)
        If GeneralIds.Count > 0 Then
            Dim IdRow As GeneralIdsRow
            Dim TextRow As GeneralTextsRow
            Dim L As LanguagesRow

            IdRow = CType(GeneralIds.Rows(0), GeneralIdsRow)
            Dim OriginalLanguageId As Integer

            ' Shown as the original language when the stored language is NULL or not found in
            ' Languages.
            Dim OrigLanguage As String = ml_string(859, "<unknown>")

            OriginalLanguageId = -1
            If Not IdRow.IsOriginalLanguageNull() Then
                OriginalLanguageId = IdRow.OriginalLanguage
                L = Languages.FindByLanguageID(OriginalLanguageId)
                If L IsNot Nothing Then
                    OrigLanguage = L.LanguageName
                End If
            End If

            Dim TextTab As GeneralTextsDataTable
            TextTab = mAdapterGeneralTexts.GetDataByStringID(StringID)
            Dim LanguageText As String = ""
            If TextTab.Count > 0 Then
                Dim Rows() As GeneralTextsRow
                ' The text shown is the preferred translation in the original language, then any
                ' text in that language, then the first text of the string.
                Rows = TextTab.Select(String.Format("LanguageID = {0} AND PreferredTranslation=1", OriginalLanguageId))
                If Rows.Length = 0 Then
                    '-- Fallback --
                    Rows = TextTab.Select(String.Format("LanguageID = {0}", OriginalLanguageId))
                End If
                If Rows.Length = 0 Then
                    TextRow = CType(TextTab.Rows(0), GeneralTextsRow)
                Else
                    TextRow = Rows(0)
                End If
                LanguageText = TextRow.LanguageText
                ' The prompt appears only when texts exist; a string with no texts keeps the
                ' default OK and is deleted without asking.
                RemoveString = clsMessage.ShowMessage( _
                    ml_string(860, "Do you really want to delete the selected text?") & vbCrLf & _
                    ml_string(861, "Original Language: ") & vbCrLf & OrigLanguage & vbCrLf & _
                    ml_string(862, "Text: ") & vbCrLf & LanguageText, _
                    MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            End If
            ' Deletes children before parents: WordMap references GeneralTexts, whose rows belong
            ' to the GeneralIds row.
            If RemoveString = System.Windows.Forms.DialogResult.OK Then
                Dim cmd As OleDbCommand
                Dim Command As String

                Command = "DELETE FROM WordMap " & _
                    "     WHERE TextID IN ( SELECT TextID FROM GeneralTexts WHERE StringID = " & StringID & " )"
                cmd = New OleDbCommand(Command, mConnection)
                cmd.ExecuteNonQuery()

                Command = "DELETE FROM GeneralTexts WHERE StringID = " & StringID
                cmd = New OleDbCommand(Command, mConnection)
                cmd.ExecuteNonQuery()

                Command = "DELETE FROM GeneralIds   WHERE StringID = " & StringID
                cmd = New OleDbCommand(Command, mConnection)
                cmd.ExecuteNonQuery()
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the Languages row for NewCi, creating and saving it when it is neither found by tag
    ''' nor by LCID.
    ''' </summary>
    Friend Function AddCultureInfoToGlobalDb(ByVal NewCi As System.Globalization.CultureInfo) As LanguagesRow
        Dim NewLanguageId As Integer
        Dim MaxLanId As Integer
        Dim MaxLanIdDb As Integer
        Dim NewNeutralId As Integer
        Dim NewIetfTag As String = NewCi.Name
        ' An empty culture name is stored under the tag xx.
        If String.IsNullOrEmpty(NewIetfTag) Then NewIetfTag = "xx"
        Dim NewLanguageName As String

        '-- It could be, that the tag is already registered --
        Dim lr As LanguagesRow = Languages.FindByIetfTag(NewIetfTag)
        ' The LCID lookup is skipped for &H1000, which cannot identify one language; all such
        ' cultures share that value.
        If lr Is Nothing AndAlso NewCi.LCID <> &H1000 Then
            '-- Perhaps, it can be found by number --
            '-- It is possible, that we can find it, if the existing language was registered after the new
            '   ModelLanguage was created.
            lr = Languages.FindByLanguageID(NewCi.LCID)
        End If
        If lr Is Nothing Then
            ' The new row's column number is the current number of languages, placing it after the
            ' existing ones.
            MaxLanId = Languages.Count
            NewLanguageName = NewCi.DisplayName
            NewLanguageId = NewCi.LCID
            ' Cultures with LCID &H1000 get ids from &H20000 upward: a database maximum of &H20005
            ' gives &H20006, and a maximum of &H500 gives &H20000.
            If NewLanguageId = &H1000 Then
                MaxLanIdDb = mAdapterLanguages.GetMaxLanguageID()
                If MaxLanIdDb >= &H20000 Then
                    NewLanguageId = MaxLanIdDb + 1
                Else
                    NewLanguageId = &H20000
                End If
                ' A neutral culture, or one whose parent is invariant or also &H1000, is its own
                ' neutral language; otherwise its parent's LCID is used.
                If NewCi.IsNeutralCulture OrElse NewCi.Parent Is Globalization.CultureInfo.InvariantCulture _
                    OrElse NewCi.Parent.LCID = &H1000 Then
                    NewNeutralId = NewLanguageId
                Else
                    NewNeutralId = NewCi.Parent.LCID
                End If
            Else
                ' Keeps the low 10 bits of the LCID, e.g. &H0407 And &H3FF gives &H07.
                NewNeutralId = NewLanguageId And &H3FF
            End If
            Log("Add language to global database, ID={0}, IetfTag={1}, Name={2}, NeutralID={3}", NewLanguageId, NewIetfTag, NewLanguageName, NewNeutralId)
            ' New languages start with font Arial at size 8, and the row is saved right away.
            lr = Languages.AddLanguagesRow(NewLanguageId, NewLanguageName, NewNeutralId, MaxLanId, "Arial", 8, NewIetfTag)
            mAdapterLanguages.Update(lr)
        End If
        Return lr
    End Function

    ''' <summary>
    ''' Removes a language's texts and word mappings and then the language itself. Strings whose
    ''' original language it was are kept with a NULL original language; Nothing is ignored.
    ''' </summary>
    Public Sub RemoveLanguage(ByVal lr As LanguagesRow)
        If lr IsNot Nothing Then
            Dim cmd As OleDbCommand
            Dim Command As String
            Command = "DELETE FROM WordMap WHERE TextID IN ( SELECT TextID FROM GeneralTexts WHERE LanguageID = " & lr.LanguageID & " )"
            cmd = New OleDbCommand(Command, mConnection)
            cmd.ExecuteNonQuery()
            Command = "DELETE FROM GeneralTexts WHERE LanguageID = " & lr.LanguageID
            cmd = New OleDbCommand(Command, mConnection)
            cmd.ExecuteNonQuery()
            Command = "UPDATE GeneralIds SET OriginalLanguage = NULL WHERE OriginalLanguage = " & lr.LanguageID
            cmd = New OleDbCommand(Command, mConnection)
            cmd.ExecuteNonQuery()
            ' Delete only marks the row; the Update that follows removes it from the database.
            lr.Delete()
            Me.mAdapterLanguages.Update(Languages)
        End If
    End Sub

    ''' <summary>
    ''' Reads DatabaseVersion from GeneralAttributes with a plain command, treats a missing row as
    ''' version 1, and applies each pending upgrade in order.
    ''' </summary>
    Private Sub CheckGlobalDatabaseVersion(ByVal gdbn As OleDb.OleDbConnection, ByRef GenerateWordIndex As Boolean)
        Dim Command As OleDbCommand
        Dim CommandString As String
        Dim DataReader As OleDbDataReader
        Dim GdbVersion As Integer

        '-- Attention: At this moment, the database cannot be accessed through the adapter because it is
        '   missing one table --
        CommandString = "SELECT * FROM GeneralAttributes WHERE Name = 'DatabaseVersion'"
        Command = New OleDbCommand(CommandString, gdbn)

        DataReader = Command.ExecuteReader
        GdbVersion = 1
        GenerateWordIndex = False
        If DataReader.HasRows Then
            DataReader.Read()
            GdbVersion = CInt(DataReader.Item("NumValue"))
        End If
        DataReader.Close()
        ' The checks are cumulative: version 1 or 2 runs both conversions, version 3 only the
        ' second. GenerateWordIndex is set True only when the word tables were just created.
        If GdbVersion < 3 Then
            ConvertGlobalDbFormat_2_to_3(gdbn)
            GenerateWordIndex = True
        End If
        If GdbVersion < 4 Then
            ConvertGlobalDbFormat_3_to_4(gdbn)
        End If
    End Sub

    ''' <summary>
    ''' Creates the Words and WordMap tables when they are missing, then records version 3; tables
    ''' that already exist are left alone.
    ''' </summary>
    Private Sub ConvertGlobalDbFormat_2_to_3(ByVal gdbn As OleDb.OleDbConnection)
        Dim Tabs As DataTable
        Dim NewCom As String

        '-- Create tables --
        '-- Words --
        Tabs = gdbn.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, "Words", "TABLE"})
        ' The schema lookup filters on table name and type TABLE, so zero rows means the table is
        ' missing.
        If Tabs.Rows.Count = 0 Then
            NewCom = "CREATE TABLE Words (" & _
                "  WordID             IDENTITY(1,1) NOT NULL," & _
                "  NeutralLanguageID  Integer NOT NULL," & _
                "  WordText           Varchar(255) WITH COMPRESSION NOT NULL," & _
                "  Ignored            Bit Default 0 NOT NULL," & _
                "  PRIMARY KEY(WordID))"
            Call New OleDb.OleDbCommand(NewCom, gdbn).ExecuteNonQuery()
            ' The index on (NeutralLanguageID, WordText) serves lookups of one word within one
            ' neutral language.
            Call New OleDb.OleDbCommand("CREATE INDEX WordIndex ON Words(NeutralLanguageID, WordText)", gdbn).ExecuteNonQuery()
        End If

        '-- WordMap --
        Tabs = gdbn.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, "WordMap", "TABLE"})
        If Tabs.Rows.Count = 0 Then
            ' WordMap is created after Words because its foreign key references Words, and it also
            ' references GeneralTexts.
            NewCom = "CREATE TABLE WordMap (" & _
                "  WordID             Integer NOT NULL," & _
                "  TextId             Integer NOT NULL," & _
                "  CONSTRAINT FK_WordMap_Words        FOREIGN KEY (WordID) REFERENCES Words(WordID)," & _
                "  CONSTRAINT FK_WordMap_GeneralTexts FOREIGN KEY (TextID) REFERENCES GeneralTexts(TextID))"
            Call New OleDb.OleDbCommand(NewCom, gdbn).ExecuteNonQuery()
            Call New OleDb.OleDbCommand("CREATE INDEX WordIDIndex ON WordMap(WordID)", gdbn).ExecuteNonQuery()
        End If

        ' SaveGdbAttribute runs on mConnection, not on gdbn, so that field must point at the same
        ' open database.
        SaveGdbAttribute("DatabaseVersion", "3", 3)

    End Sub

    ''' <summary>
    ''' Adds a unique IetfLanguageTag column to Languages when it is missing, derives a tag for each
    ''' row, and records version 4.
    ''' </summary>
    Private Sub ConvertGlobalDbFormat_3_to_4(ByVal gdbn As OleDb.OleDbConnection)
        Log("ConvertDbFormat_3_to_4")

        '-- Alter Languages --
        If gdbn.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "Languages", "IetfLanguageTag"}).Rows.Count = 0 Then
            Dim Command As OleDbCommand
            ' NOT NULL requires a default for the existing rows, so every row starts as x-ML until
            ' the loop below replaces it.
            Command = New OleDbCommand("ALTER TABLE Languages ADD IetfLanguageTag varchar(50) Default 'x-ML' NOT NULL", gdbn)
            Command.ExecuteNonQuery()

            '-- Fill LanguageTagList --
            Dim Counter As Integer = 1
            Dim CultureInfo As System.Globalization.CultureInfo
            Dim NewTag As String
            Dim LanguageId As Integer
            Dim NeutralId As Integer

            Command = New OleDbCommand("SELECT * FROM Languages", gdbn)
            Dim da As OleDbDataAdapter = New OleDbDataAdapter(Command)
            Dim cb As OleDbCommandBuilder = New OleDbCommandBuilder(da)
            Dim dt As DataTable = New DataTable
            da.Fill(dt)

            ' The tag is the LCID's culture name. If that fails, it is the neutral culture's name
            ' plus "-x-ML" and a counter, or "x-ML" and the counter, e.g. <name>-x-ML1 and then
            ' x-ML2, keeping the fallback tags distinct.
            For Each Row As DataRow In dt.Rows
                LanguageId = CInt(Row("LanguageID"))
                Try
                    CultureInfo = New System.Globalization.CultureInfo(LanguageId)
                    NewTag = CultureInfo.Name
                Catch Exc As Exception
                    NeutralId = CInt(Row("NeutralID"))
                    Try
                        CultureInfo = New System.Globalization.CultureInfo(NeutralId)
                        NewTag = CultureInfo.Name & "-x-ML" & Counter
                    Catch excOuter As Exception
                        NewTag = "x-ML" & Counter
                    End Try
                    Counter += 1
                End Try
                Row("IetfLanguageTag") = NewTag
            Next
            ' The OleDbCommandBuilder supplies the UPDATE command that da.Update needs to write
            ' the new tags.
            da.Update(dt)

            '-- Create UNIQUE index --
            Command = New OleDbCommand("CREATE UNIQUE INDEX UniqueIetfLanguageTag ON Languages(IetfLanguageTag)", gdbn)
            Command.ExecuteNonQuery()
        End If

        SaveGdbAttribute("DatabaseVersion", "4", 4)
    End Sub

    Private Sub GlobalDatabaseDoctor()
    End Sub

    ''' <summary>
    ''' Inserts or updates one GeneralAttributes row by name; single quotes in Name and StringVal
    ''' are doubled so each stays one SQL literal.
    ''' </summary>
    Private Sub SaveGdbAttribute(ByVal Name As String, ByVal StringVal As String, ByVal NumVal As Integer)
        Name = Name.Replace("'", "''")
        StringVal = StringVal.Replace("'", "''")
        Dim Command As String
        Dim cmd As OleDbCommand
        Dim Count As Integer

        Command = "SELECT Count(*) FROM GeneralAttributes WHERE Name = 'DatabaseVersion'"
        cmd = New OleDbCommand(Command, Me.mConnection)
        Count = CType(cmd.ExecuteScalar, Integer)
        ' No existing row means INSERT; otherwise the row's text and number values are
        ' overwritten.
        If Count = 0 Then
            Command = String.Format("INSERT INTO GeneralAttributes ( Name, TextValue, NumValue ) VALUES ( '{0}', '{1}', {2} )", Name, StringVal, NumVal)
        Else
            Command = String.Format("UPDATE GeneralAttributes SET TextValue='{1}', NumValue={2} WHERE Name='{0}'", Name, StringVal, NumVal)
        End If
        cmd = New OleDbCommand(Command, Me.mConnection)
        cmd.ExecuteNonQuery()

    End Sub

    <Global.System.Serializable(), _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")> _
    Partial Public Class LanguagesDataTable
        Inherits Global.System.Data.TypedTableBase(Of LanguagesRow)
        Implements IGdbLanguages

        ''' <summary>
        ''' Column objects of the typed Languages table, one per database column including the
        ''' IetfLanguageTag added by the version 4 upgrade.
        ''' </summary>
        Private columnLanguageID As Global.System.Data.DataColumn
        Private columnLanguageName As Global.System.Data.DataColumn
        Private columnNeutralID As Global.System.Data.DataColumn
        Private columnColumnNumber As Global.System.Data.DataColumn
        Private columnPreferredFont As Global.System.Data.DataColumn
        Private columnPreferredSize As Global.System.Data.DataColumn
        Private columnIetfLanguageTag As Global.System.Data.DataColumn

        ''' <summary>
        ''' Row events raised when Languages rows change or are deleted, each passing a
        ''' LanguagesRowChangeEventHandler argument.
        ''' </summary>
        Public Event LanguagesRowChanging As LanguagesRowChangeEventHandler
        Public Event LanguagesRowChanged As LanguagesRowChangeEventHandler
        Public Event LanguagesRowDeleting As LanguagesRowChangeEventHandler
        Public Event LanguagesRowDeleted As LanguagesRowChangeEventHandler

        Const RegKeyGdb As String = "Software\Solritec\GlobalDatabase"

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")> _
        Public Sub New()
            MyBase.New()
            ' The table is named Languages before InitClass builds its columns between BeginInit
            ' and EndInit.
            Me.TableName = "Languages"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub
    End Class

End Class
