Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports MultiLangUtil.DataAccess
Imports MultiLangUtil.ML
Imports Wintellect.PowerCollections

Partial Public Class GdbSqlCompact
    Inherits Global.System.Data.DataSet
    Implements IGlobalDatabase

#Region "IGlobalDatabase implementation (most just forward to the internal calls or sub objects)"

    Private Function GeneralIds_FillByStringID(StringID As Integer) As Integer Implements IGlobalDatabase.GeneralIds_FillByStringID
        Return AdapterGeneralIds.FillByStringID(GeneralIds, StringID)
    End Function

    Private Function GeneralIds_GetDataByStringID(StringID As Integer) As IGdbGeneralIds Implements IGlobalDatabase.GeneralIds_GetDataByStringID
        Return AdapterGeneralIds.GetDataByStringID(StringID)
    End Function

    Private Function Languages_Fill() As Integer Implements IGlobalDatabase.Languages_Fill
        Return AdapterLanguages.Fill(Languages)
    End Function

    Private Function Languages_Update(LangRow As IGdbLanguagesRow) As Integer Implements IGlobalDatabase.Languages_Update
        ' DirectCast only accepts a LanguagesRow of this dataset type; a row from another
        ' IGdbLanguagesRow implementation raises InvalidCastException.
        Return AdapterLanguages.Update(DirectCast(LangRow, LanguagesRow))
    End Function

    Private Function GeneralTexts_Fill() As Integer Implements IGlobalDatabase.GeneralTexts_Fill
        Return AdapterGeneralTexts.Fill(GeneralTexts)
    End Function
    Private Function GeneralTexts_FillByLanguageIDAndText(LanguageID As Integer, LanguageText As String) As Integer Implements IGlobalDatabase.GeneralTexts_FillByLanguageIDAndText
        Return AdapterGeneralTexts.FillByLanguageIDAndText(GeneralTexts, LanguageID, LanguageText)
    End Function
    Private Function GeneralTexts_FillByStringIDAndLanguageID(StringID As Integer, LanguageID As Integer) As Integer Implements IGlobalDatabase.GeneralTexts_FillByStringIDAndLanguageID
        Return AdapterGeneralTexts.FillByStringIDAndLanguageID(GeneralTexts, StringID, LanguageID)
    End Function
    Private Function GeneralTexts_FillByStringIDAndLanguageIDAndText(StringID As Integer, LanguageID As Integer, LanguageText As String) As Integer Implements IGlobalDatabase.GeneralTexts_FillByStringIDAndLanguageIDAndText
        ' The adapter takes the text first, unlike the interface, which takes it last.
        Return AdapterGeneralTexts.FillByStringIDAndLanguageIDAndText(GeneralTexts, LanguageText, StringID, LanguageID)
    End Function
    Private Function GeneralTexts_FillByLanguageIDPreferredOnlyOrdered(LanguageID As Integer) As Integer Implements IGlobalDatabase.GeneralTexts_FillByLanguageIDPreferredOnlyOrdered
        Return AdapterGeneralTexts.FillByLanguageIDPreferredOnlyOrdered(GeneralTexts, LanguageID)
    End Function
    Private Function GeneralTexts_FillByNeutralIDAndText(NeutralID As Integer, LanguageText As String) As Integer Implements IGlobalDatabase.GeneralTexts_FillByNeutralIDAndText
        Return AdapterGeneralTexts.FillByNeutralIDAndText(GeneralTexts, NeutralID, LanguageText)
    End Function
    Private Function GeneralTexts_FillByStringID(StringID As Integer) As Integer Implements IGlobalDatabase.GeneralTexts_FillByStringID
        Return AdapterGeneralTexts.FillByStringID(GeneralTexts, StringID)
    End Function
    Private Function GeneralTexts_FillByLanguageID(LanguageID As Integer) As Integer Implements IGlobalDatabase.GeneralTexts_FillByLanguageID
        Return AdapterGeneralTexts.FillByLanguageID(GeneralTexts, LanguageID)
    End Function
    Private Function GeneralTexts_FillByStringIDOrdered(StringID As Integer) As Integer Implements IGlobalDatabase.GeneralTexts_FillByStringIDOrdered
        Return AdapterGeneralTexts.FillByStringIDOrdered(GeneralTexts, StringID)
    End Function
    Private Function GeneralTexts_FillByTextID(TextID As Integer) As Integer Implements IGlobalDatabase.GeneralTexts_FillByTextID
        Return AdapterGeneralTexts.FillByTextID(GeneralTexts, TextID)
    End Function
    Private Function GeneralTexts_GetDataByStringIDAndLanguageIDAndText(StringID As Integer, LanguageID As Integer, LanguageText As String) As IGdbGeneralTexts Implements IGlobalDatabase.GeneralTexts_GetDataByStringIDAndLanguageIDAndText
        ' Same parameter reordering as the fill above: text first.
        Return AdapterGeneralTexts.GetDataByStringIDAndLanguageIDAndText(LanguageText, StringID, LanguageID)
    End Function
    Private Function GeneralTexts_GetDataByNeutralIDAndText(NeutralID As Integer, LanguageText As String) As IGdbGeneralTexts Implements IGlobalDatabase.GeneralTexts_GetDataByNeutralIDAndText
        Return AdapterGeneralTexts.GetDataByNeutralIDAndText(NeutralID, LanguageText)
    End Function
    Private Function GeneralTexts_GetCountForStringIDAndLanguageID(LanguageID As Integer, StringID As Integer) As Integer Implements IGlobalDatabase.GeneralTexts_GetCountForStringIDAndLanguageID
        Return AdapterGeneralTexts.GetCountForStringIDAndLanguageID(LanguageID, StringID).Value
    End Function
    Private Function GeneralTexts_Update(TextRow As IGdbGeneralTextsRow) As Integer Implements IGlobalDatabase.GeneralTexts_Update
        Return AdapterGeneralTexts.Update(DirectCast(TextRow, GeneralTextsRow))
    End Function
    Private Function GeneralTexts_Update(TextTab As IGdbGeneralTexts) As Integer Implements IGlobalDatabase.GeneralTexts_Update
        Return AdapterGeneralTexts.Update(DirectCast(TextTab, GeneralTextsDataTable))
    End Function
    Private Function GeneralTexts_Update() As Integer Implements IGlobalDatabase.GeneralTexts_Update
        Return AdapterGeneralTexts.Update(GeneralTexts)
    End Function
    Private Function GeneralTexts_GetMaxTextID() As Integer Implements IGlobalDatabase.GeneralTexts_GetMaxTextID
        Return AdapterGeneralTexts.GetMaxTextID().Value
    End Function

    Private Function GeneralTextsNeutral_FillByStringID(StringID As Integer) As Integer Implements IGlobalDatabase.GeneralTextsNeutral_FillByStringID
        Return AdapterGeneralTextsNeutral.FillByStringID(GeneralTextsNeutral, StringID)
    End Function
    Private Function GeneralTextsNeutral_FillByStringIDPreferredOnly(StringID As Integer) As Integer Implements IGlobalDatabase.GeneralTextsNeutral_FillByStringIDPreferredOnly
        Return AdapterGeneralTextsNeutral.FillByStringIDPreferredOnly(GeneralTextsNeutral, StringID)
    End Function
    Private Function GeneralTextsNeutral_FillByNeutralIDAndText(NeutralID As Integer, LanguageText As String) As Integer Implements IGlobalDatabase.GeneralTextsNeutral_FillByNeutralIDAndText
        Return AdapterGeneralTextsNeutral.FillByNeutralIDAndText(GeneralTextsNeutral, NeutralID, LanguageText)
    End Function

    ''' <summary>
    ''' Fills Words with the rows of one neutral language whose text is in WordList, sorted by text.
    ''' It replaces the select command of the shared AdapterWords adapter, so any later Fill through
    ''' AdapterWords.Adapter runs this lookup again.
    ''' </summary>
    Private Function Words_FillByNeutralIdAndWordList(NeutralId As Integer, WordList As Wintellect.PowerCollections.Set(Of String)) As Integer Implements IGlobalDatabase.Words_FillByNeutralIdAndWordList
        Dim slist As String = ""
        Dim cmd As New System.Data.SqlServerCe.SqlCeCommand()
        For Each Word As String In WordList
            If slist.Length > 0 Then slist += ","

            ' Each word is passed as its own parameter
            Dim paramName As String = "@Word" & cmd.Parameters.Count.ToString()
            cmd.Parameters.AddWithValue(paramName, If(Word, ""))

            slist += paramName
        Next

        Dim sqlText As String

        sqlText = "SELECT WordID, NeutralLanguageID, WordText, Ignored " & _
                "  FROM Words WHERE NeutralLanguageID = " & NeutralId & _
                "   AND WordText IN ( " & slist & " ) ORDER BY WordText"

        cmd.CommandText = sqlText
        cmd.Connection = mConnection
        ' This command stays on the adapter after this call. It is not put back.
        AdapterWords.Adapter.SelectCommand = cmd

        ' Fill adds to the rows already in the table, so clearing first leaves only this lookup's
        ' result.
        Words.Clear()
        Return AdapterWords.Adapter.Fill(Words)
    End Function

    Private Function Words_Update() As Integer Implements IGlobalDatabase.Words_Update
        Return AdapterWords.Update(Words)
    End Function

    ''' <summary>
    ''' Builds the select from the adapter's own SelectSqlString plus a WHERE clause. For new 9, old
    ''' 7 and ids {12, 40}, the tail is " WHERE NL.NeutralID = 9 AND OL.NeutralID = 7 AND W.WordID
    ''' IN (12,40) ORDER BY W.WordText".
    ''' </summary>
    Private Function TranslationMemory_FillByNeutralIDsAndWordList(OldNeutralId As Integer, NewNeutralId As Integer, WordIdList As Wintellect.PowerCollections.Set(Of Integer)) As Integer Implements IGlobalDatabase.TranslationMemory_FillByNeutralIDsAndWordList
        Dim Original As New GdbSqlCompactTableAdapters.TranslationMemoryTableAdapter
        Dim newSql As String = Original.SelectSqlString
        Dim wlSql As String
        Dim FirstWord As Boolean = True


        ' The appended text starts with WHERE and ends with ORDER BY, so SelectSqlString has to
        ' end where a WHERE clause may follow.
        wlSql = " " & _
                "WHERE NL.NeutralID = " & NewNeutralId & " AND OL.NeutralID = " & OldNeutralId & " AND W.WordID IN ("
        For Each iWordid As Integer In WordIdList
            If FirstWord Then
                FirstWord = False
            Else
                wlSql += ","
            End If
            wlSql += iWordid.ToString()
        Next
        wlSql += ") ORDER BY W.WordText"

        Original.Adapter.SelectCommand.CommandText = newSql & wlSql
        TranslationMemory.Clear()
        ' A fresh adapter is made on each call, so it has to be given the shared connection before
        ' Fill.
        Original.Connection = mConnection

        Return Original.Adapter.Fill(TranslationMemory)
    End Function

    Private Function IGlobalDatabase_AddCultureInfoToGlobalDb(NewCi As Globalization.CultureInfo) As IGdbLanguagesRow Implements IGlobalDatabase.AddCultureInfoToGlobalDb
        Return AddCultureInfoToGlobalDb(NewCi)
    End Function

    Private Function IGlobalDatabase_NewStringId(OriginalLanguageID As Integer) As Integer Implements IGlobalDatabase.NewStringId
        Return NewStringId(OriginalLanguageID)
    End Function

    Private Sub IGlobalDatabase_AddWordIndex(LanguageText As String, GdbNeutralId As Integer, ci As Globalization.CultureInfo, TextID As Integer) Implements IGlobalDatabase.AddWordIndex
        AddWordIndex(LanguageText, GdbNeutralId, ci, TextID)
    End Sub

    Private Function IGlobalDatabase_RemoveString(StringID As Integer) As DialogResult Implements IGlobalDatabase.RemoveString
        Return RemoveString(StringID)
    End Function
    Private Sub IGlobalDatabase_SaveString(ByRef StringID As Integer, ByRef TextID As Integer, LangRow As IGdbLanguagesRow, NewText As String) Implements IGlobalDatabase.SaveString
        SaveString(StringID, TextID, DirectCast(LangRow, LanguagesRow), NewText)
    End Sub
    Private Sub IGlobalDatabase_RemoveLanguage(lr As IGdbLanguagesRow) Implements IGlobalDatabase.RemoveLanguage
        RemoveLanguage(DirectCast(lr, LanguagesRow))
    End Sub

    ''' <summary>
    ''' Returns every StringID that has at least one GeneralTexts row, each once, in ascending
    ''' order. IDs that only exist in GeneralIds are not included.
    ''' </summary>
    Private Function GetUsedStringIDs() As List(Of Integer) Implements IGlobalDatabase.GetUsedStringIDs
        Dim UsedIDs As New List(Of Integer)
        Using cmd As New System.Data.SqlServerCe.SqlCeCommand("SELECT DISTINCT StringID FROM GeneralTexts ORDER BY StringID", mConnection)
            Using dr As System.Data.SqlServerCe.SqlCeDataReader = cmd.ExecuteReader()
                Do While dr.Read
                    UsedIDs.Add(CInt(dr("StringId")))
                Loop
            End Using
        End Using
        Return UsedIDs
    End Function

#End Region


    ' Primary Db connection.  All the table adapters derive from it.
    Private mConnection As System.Data.SqlServerCe.SqlCeConnection

    Private mAdapterLanguages As GdbSqlCompactTableAdapters.LanguagesTableAdapter
    Private mAdapterGeneralTexts As GdbSqlCompactTableAdapters.GeneralTextsTableAdapter
    Private mAdapterGeneralTextsNeutral As GdbSqlCompactTableAdapters.GeneralTextsNeutralTableAdapter
    Private mAdapterGeneralIds As GdbSqlCompactTableAdapters.GeneralIdsTableAdapter
    Private mAdapterWords As GdbSqlCompactTableAdapters.WordsTableAdapter
    Private mAdapterWordMap As GdbSqlCompactTableAdapters.WordMapTableAdapter
    Private mAdapterGeneralAttributes As GdbSqlCompactTableAdapters.GeneralAttributesTableAdapter

    ''' <summary>
    ''' Every adapter shares the one connection passed in. Only Languages and GeneralAttributes are
    ''' loaded here; the other tables are filled on demand. Always returns True.
    ''' </summary>
    Public Function InitGdb(gdbnet As System.Data.SqlServerCe.SqlCeConnection) As Boolean
        mConnection = gdbnet

        mAdapterLanguages = New GdbSqlCompactTableAdapters.LanguagesTableAdapter()
        mAdapterLanguages.Connection = mConnection
        mAdapterLanguages.Fill(Me.Languages)

        mAdapterGeneralTexts = New GdbSqlCompactTableAdapters.GeneralTextsTableAdapter()
        mAdapterGeneralTexts.Connection = mConnection

        mAdapterGeneralTextsNeutral = New GdbSqlCompactTableAdapters.GeneralTextsNeutralTableAdapter()
        mAdapterGeneralTextsNeutral.Connection = mConnection

        mAdapterGeneralIds = New GdbSqlCompactTableAdapters.GeneralIdsTableAdapter()
        mAdapterGeneralIds.Connection = mConnection

        mAdapterWords = New GdbSqlCompactTableAdapters.WordsTableAdapter()
        mAdapterWords.Connection = mConnection

        mAdapterWordMap = New GdbSqlCompactTableAdapters.WordMapTableAdapter
        mAdapterWordMap.Connection = mConnection

        mAdapterGeneralAttributes = New GdbSqlCompactTableAdapters.GeneralAttributesTableAdapter
        mAdapterGeneralAttributes.Connection = mConnection
        mAdapterGeneralAttributes.Fill(Me.GeneralAttributes)

        ' Runs after Languages.Fill so it works on the loaded rows.
        Languages.RestoreSelected()

        Return True
    End Function

    Public ReadOnly Property AdapterLanguages() As GdbSqlCompactTableAdapters.LanguagesTableAdapter
        Get
            Return mAdapterLanguages
        End Get
    End Property

    Public ReadOnly Property AdapterGeneralTexts() As GdbSqlCompactTableAdapters.GeneralTextsTableAdapter
        Get
            Return mAdapterGeneralTexts
        End Get
    End Property

    Public ReadOnly Property AdapterGeneralTextsNeutral() As GdbSqlCompactTableAdapters.GeneralTextsNeutralTableAdapter
        Get
            Return mAdapterGeneralTextsNeutral
        End Get
    End Property

    Public ReadOnly Property AdapterGeneralIds() As GdbSqlCompactTableAdapters.GeneralIdsTableAdapter
        Get
            Return mAdapterGeneralIds
        End Get
    End Property

    Public ReadOnly Property AdapterWords() As GdbSqlCompactTableAdapters.WordsTableAdapter
        Get
            Return mAdapterWords
        End Get
    End Property

    Public ReadOnly Property AdapterWordMap() As GdbSqlCompactTableAdapters.WordMapTableAdapter
        Get
            Return mAdapterWordMap
        End Get
    End Property

    Public ReadOnly Property AdapterGeneralAttributes() As GdbSqlCompactTableAdapters.GeneralAttributesTableAdapter
        Get
            Return mAdapterGeneralAttributes
        End Get
    End Property

    ''' <summary>
    ''' Inserts a GeneralIds row for the given original language and returns the largest StringID
    ''' afterwards. That is the new row's ID only while IDs keep growing and no other insert runs
    ''' between the two calls.
    ''' </summary>
    Public Function NewStringId(OriginalLanguageID As Integer) As Integer

        ' Get Maximum StringID from GeneralIDs table
        ' NOTE - Since neither Table Adapter exposed a "New ID" value, I use the
        '        approach seen below. SqlCe supports @@identity aka "SELECT IDENTITY".
        '        SQL BOL Books: "SELECT @@IDENTITY returns the last inserted identity
        '        value (StringID) in the same scope. A scope is a module (stored
        '        procedure, trigger, function, or batch). Therefore, if two statements
        '        are in the same stored procedure, function, or batch, they are in the
        '        same scope."
        '
        mAdapterGeneralIds.InsertNewRecord(OriginalLanguageID)

        Return mAdapterGeneralIds.GetMaxStringID().Value
    End Function

    ''' <summary>
    ''' Save a string to the database.  Creates a record if needed.
    ''' Changes an existing change if needed.
    ''' </summary>
    ''' <param name="StringID"> – if -1, create record and set StringID.  Otherwise, update existing</param>
    ''' <param name="TextID">if -1 create record, set TextID, otherwise update existing using this TextID</param>
    ''' <param name="LangRow">Row object for language record</param>
    ''' <param name="NewText">Current contents of text box in same format as already in database</param>
    Public Sub SaveString(ByRef StringID As Integer, ByRef TextID As Integer, LangRow As LanguagesRow, NewText As String)

        ' Optimization 1, 2, and 3 are now part of the SaveString logic. We call SaveString
        ' knowing that the df.text <> ds.dictionary for the given language.

        If NewText.Length = 0 Then
            ' An empty text removes the stored translation. WordMap rows go first because they
            ' refer to the text by TextID. StringID and its GeneralIds row are kept.
            If TextID <> -1 Then
                ' delete any ID record and all supporting GeneralTexts and WordMap records
                mAdapterWordMap.DeleteByTextID(TextID)
                mAdapterGeneralTexts.DeleteByTextID(TextID)
            End If

        ElseIf NewText.Length > GeneralTexts.LanguageTextColumn.MaxLength Then
            ' unable to save the text
        Else
            ' 1) Add / Update string to datastore
            If StringID = -1 Then StringID = NewStringId(LangRow.LanguageID)

            ' Change accelerator position
            Dim AcceleratorPos As Integer
            ' Only the first "&" is removed. Its index in the full text equals the index of the
            ' marked letter in the stripped text. "&File" gives "File" and 0; "Save &As" gives
            ' "Save As" and 5.
            AcceleratorPos = NewText.IndexOf("&"c)
            Dim NewTextNoAcc As String
            If AcceleratorPos < 0 Then
                NewTextNoAcc = NewText
            Else
                NewTextNoAcc = Replace(NewText, "&", "", 1, 1)
            End If

            Dim GdbTranslation As GeneralTextsDataTable
            ' A TextID of -1, or one no longer in the table, returns no rows and leads to an
            ' insert.
            GdbTranslation = mAdapterGeneralTexts.GetDataByTextID(TextID)

            Dim FoundTextRow As GeneralTextsRow
            Dim NewInsert As Boolean = False
            Dim UpdateRequired As Boolean = True

            If GdbTranslation.Rows.Count = 0 Then
                ' StringID must already have a GeneralIds row, because Rows(0) is used without a
                ' check.
                Dim GdbIds = mAdapterGeneralIds.GetDataByStringID(StringID)

                ' add a new row
                ' If the only entry for this language / stringid combination, then we're the preferred translation
                Dim ExistingTextsForLanguage As Integer = mAdapterGeneralTexts.GetCountForStringIDAndLanguageID(LangRow.LanguageID, StringID).Value
                FoundTextRow = GdbTranslation.AddGeneralTextsRow(GdbIds.Rows(0), LangRow, NewTextNoAcc, AcceleratorPos, ExistingTextsForLanguage = 0)

                NewInsert = True
            Else
                FoundTextRow = GdbTranslation.Rows(0)
                ' Update existing item only if it has changed
                If FoundTextRow.LanguageText = NewTextNoAcc AndAlso _
                    If(FoundTextRow.IsAcceleratorPositionNull(), -1, FoundTextRow.AcceleratorPosition) = AcceleratorPos Then
                    UpdateRequired = False
                Else
                    ' Leave PreferredTranslation alone for a change
                    FoundTextRow.LanguageText = NewTextNoAcc
                    FoundTextRow.AcceleratorPosition = AcceleratorPos
                End If
            End If ' GdbTranslation.Rows.Count = 0

            If UpdateRequired Then
                ' Make sure we store a DB NULL and avoid storing -1
                If AcceleratorPos < 0 Then
                    ' Without an "&" the position is -1, which is stored as NULL instead.
                    FoundTextRow.SetAcceleratorPositionNull()
                End If
                mAdapterGeneralTexts.Update(FoundTextRow)

                If NewInsert Then
                    ' Get the text ID for the row just added
                    ' - Same issue as StringID. Use "SELECT @@IDENTITY", although
                    '   there is supposedly a method to do this. Current version of
                    '   SqlCe drivers do not support BOL entry "SELECT SCOPE_IDENTITY()"
                    TextID = AdapterGeneralTexts.GetMaxTextID().Value
                End If

                Dim ci As Globalization.CultureInfo
                Try
                    ' An unknown or malformed tag leaves ci as Nothing. The text is still indexed
                    ' with that Nothing culture.
                    ci = New Globalization.CultureInfo(LangRow.IetfLanguageTag)
                Catch ex As Exception
                    ci = Nothing
                End Try


                ' Extract and add words to the GlobalDb directly associated with the Neutral
                ' Language. Use the neutral langauge ID since the most effective search
                ' ignores specific culture types.
                AddWordIndex(NewTextNoAcc, LangRow.NeutralID, ci, TextID)

            End If  ' UpdateRequired

        End If  ' len(thisText.text)=0

    End Sub

    ' add a language to the global database
    Friend Function AddCultureInfoToGlobalDb(NewCi As Globalization.CultureInfo) As LanguagesRow
        Dim FoundLangRow As LanguagesRow

        Dim LanguageID As Integer
        Dim NeutralLanguageID As Integer
        Dim DisplayOrder As Integer
        Dim LanguageName As String
        Dim IetfLanguageTag As String

        ' Clean up requested language tag (ci vs ic fix)
        IetfLanguageTag = NewCi.Name
        ' The invariant culture has an empty Name, so it is stored and looked up under the tag
        ' "xx".
        If String.IsNullOrEmpty(IetfLanguageTag) Then IetfLanguageTag = "xx"

        ' See if new language is already present in the global database
        FoundLangRow = Languages.FindByIetfTag(IetfLanguageTag)
        If FoundLangRow Is Nothing Then
            ' if not found, check to see if LCID preferred code page mapping already exists
            If NewCi.LCID <> &H1000 Then
                FoundLangRow = Languages.FindByLanguageID(NewCi.LCID)
            End If
        End If

        If FoundLangRow Is Nothing Then
            ' New language row insert

            ' Gather initial values
            DisplayOrder = Languages.Count
            LanguageName = NewCi.DisplayName
            LanguageID = NewCi.LCID

            If LanguageID = &H1000 Then
                ' Don't know the true language ID for KLC unique generated cultures.
                ' Force a LanguageID beyond all other values in the database
                Dim MaxLangId As Integer = mAdapterLanguages.GetMaxLanguageID().Value
                ' Cultures without their own LCID get IDs from &H20000 upward. With a maximum of
                ' &H20003 the next is &H20004; with a maximum of &H0409 it is &H20000.
                If MaxLangId >= &H20000 Then
                    LanguageID = MaxLangId + 1
                Else
                    LanguageID = &H20000
                End If
                ' A neutral culture, or one whose parent is invariant or also has no LCID, is its
                ' own neutral. Otherwise the parent's LCID is used.
                If (NewCi.IsNeutralCulture OrElse NewCi.Parent Is Globalization.CultureInfo.InvariantCulture OrElse NewCi.Parent.LCID = &H1000) Then
                    ' Custom neutral is its own neutral. This will put it below all other neutral languages of the same name not
                    ' because they are specific because they are neutral.
                    NeutralLanguageID = LanguageID
                Else
                    NeutralLanguageID = NewCi.Parent.LCID
                End If
            Else
                ' The low 10 bits of an LCID are the primary language. &H0409 and &H0809 both give
                ' &H09, so both share one word index.
                NeutralLanguageID = LanguageID And &H3FF
            End If

            ' New language detected that does not already exist in the global database
            Log("Add language to global database, ID={0}, IetfTag={1}, Name={2}, NeutralID={3}", LanguageID, IetfLanguageTag, LanguageName, NeutralLanguageID)

            ' The new row gets a fixed default font and size.
            FoundLangRow = Languages.AddLanguagesRow(LanguageID, LanguageName, NeutralLanguageID, DisplayOrder, "Arial", 8, IetfLanguageTag)
            ' Written to the database at once, so the caller gets a row that is already saved.
            mAdapterLanguages.Update(FoundLangRow)
        End If

        Return FoundLangRow
    End Function

    ' inner guts of AddWordIndexToGlobal so that this works across both a stringID
    '  move (below) and on a create
    Friend Sub AddWordIndex(LanguageText As String, GdbNeutralId As Integer, ci As Globalization.CultureInfo, TextID As Integer)
        ' Re-indexes one text under a neutral language ID. Calling it again for the same TextID
        ' replaces the earlier index instead of adding to it.
        Dim WordID As Integer

        ' Always delete the map table first.  This simplifies the update process
        mAdapterWordMap.DeleteByTextID(TextID)

        LanguageText = modGlobalDbUtil.TrimAndRemoveDoubleSpaces(LanguageText, ci)

        ' build a unique word list in the indicated language

        ' Build a list of unique words and throw away numbers and empty words
        Dim WordList As New [Set](Of String)(Split(LanguageText, " "))

        For Each iWord As String In WordList
            ' Trim out leading and trailing punctuation before checking if length is still adequate
            iWord = RemoveLeadingAndTrailingPunctuation(iWord)

            ' Skip any strings that are empty after removing leading and trailing punctuation
            ' Also skip IsNumeric since it is considered numeric if it is a number regardless o type.  We consider it to be
            ' formatting "words" of varying length
            If iWord.Length > 0 AndAlso Not IsNumeric(iWord) Then
                Dim GdbWords As WordsDataTable

                ' get the word row
                GdbWords = mAdapterWords.GetDataByWord(iWord, GdbNeutralId)

                ' if not present, add word to word list
                If GdbWords.Rows.Count = 0 Then
                    ' cannot store strings of words that are too long
                    ' Eventually these need to be translated differently anyway (training)
                    If iWord.Length > GdbWords.WordTextColumn.MaxLength Then
                        ' A word longer than the column gets no Words row and no map entry.
                        WordID = -1
                    Else
                        Dim NewRow As WordsRow
                        NewRow = GdbWords.AddWordsRow(GdbNeutralId, iWord, False)
                        mAdapterWords.Update(NewRow)

                        ' Get the ID for the row just added
                        WordID = New System.Data.SqlServerCe.SqlCeCommand("SELECT @@IDENTITY", mConnection).ExecuteScalar()

                    End If
                Else
                    ' We found the row in the existing table
                    WordID = DirectCast(GdbWords.Rows(0), WordsRow).WordID
                End If

                If WordID <> -1 Then
                    ' add word to word map (or reconfirm in the case of an existing string)
                    ' I wish all the insert commands returned the inserted row ID
                    mAdapterWordMap.AddMapEntry(WordID, TextID)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Trims whitespace and punctuation from both ends only. ",(hello)!" gives "hello" and "don't"
    ''' stays as it is. A word made only of punctuation gives "".
    ''' </summary>
    Function RemoveLeadingAndTrailingPunctuation(Word As String) As String
        Dim iStart As Integer
        Dim iEnd As Integer

        iStart = 0
        iEnd = Word.Length

        While iStart < iEnd AndAlso (Char.IsWhiteSpace(Word(iStart)) OrElse Char.IsPunctuation(Word(iStart)))
            iStart += 1
        End While

        While iStart < iEnd AndAlso (Char.IsWhiteSpace(Word(iEnd - 1)) OrElse Char.IsPunctuation(Word(iEnd - 1)))
            iEnd -= 1
        End While

        Return Word.Substring(iStart, iEnd - iStart)
    End Function

    ''' <summary>
    ''' Returns OK without asking when StringID is -1 or has no GeneralIds row; in the second case
    ''' nothing is deleted. If the string has no texts, the rows are deleted without a prompt.
    ''' </summary>
    Function RemoveString(StringID As Integer) As DialogResult
        Dim Result As DialogResult = DialogResult.OK

        If StringID = -1 Then
            Return Result
        End If

        ' Get the gdbid entry
        mAdapterGeneralIds.FillByStringID(GeneralIds, StringID)
        If GeneralIds.Count > 0 Then
            Dim gdbid As GeneralIdsRow
            gdbid = GeneralIds.Rows(0)

            'confirm the string should be deleted
            Dim origLangID As Integer = -1
            Dim origLangName As String = ml_string(859, "<unknown>")
            If Not gdbid.IsOriginalLanguageNull Then
                origLangID = gdbid.OriginalLanguage
                Dim LanRow As LanguagesRow
                LanRow = Languages.FindByLanguageID(origLangID)
                If LanRow IsNot Nothing Then
                    origLangName = LanRow.LanguageName
                End If
            End If

            ' load the translations
            Dim gtd = mAdapterGeneralTexts.GetDataByStringID(StringID)
            If gtd.Count > 0 Then
                Dim GdbTrans As GeneralTextsRow

                ' find the original language text in question
                Dim gtr() As GeneralTextsRow = gtd.Select($"LanguageID = {origLangID} AND PreferredTranslation=1")
                If gtr.Length = 0 Then
                    gtr = gtd.Select($"LanguageID = {origLangID}")
                End If
                If gtr.Length = 0 Then
                    GdbTrans = gtd.Rows(0)
                Else
                    GdbTrans = gtr(0)
                End If

                ' confirm the text to the user
                Dim origLangText As String
                origLangText = GdbTrans.LanguageText

                ' ask to remove it from the gdb
                Result = clsMessage.ShowMessage(ml_string(860, "Do you really want to delete the selected text?") & vbCrLf _
                                & ml_string(861, "Original Language: ") & vbCrLf & origLangName & vbCrLf _
                                & ml_string(862, "Text: ") & vbCrLf & origLangText,
                                 MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

            End If ' load the translations

            ' Cancel leaves the database untouched, and the caller receives the user's choice.
            If Result = DialogResult.OK Then
                ' WordMap is cleared first because its subquery finds TextIDs through
                ' GeneralTexts, and those rows are deleted next. GeneralIds goes last.
                Dim sql1 As New System.Data.SqlServerCe.SqlCeCommand("DELETE FROM WordMap      WHERE TextID IN ( SELECT TextID FROM GeneralTexts WHERE StringID = " & StringID & " )", mConnection)
                sql1.ExecuteNonQuery()

                Dim sql2 As New System.Data.SqlServerCe.SqlCeCommand("DELETE FROM GeneralTexts WHERE StringID = " & StringID, mConnection)
                sql2.ExecuteNonQuery()

                Dim sql3 As New System.Data.SqlServerCe.SqlCeCommand("DELETE FROM GeneralIds   WHERE StringID = " & StringID, mConnection)
                sql3.ExecuteNonQuery()
            End If
        End If ' load the gdb id

        Return Result
    End Function

    ''' <summary>
    ''' Removes all texts of the language and their map entries. Strings stay, and Words rows stay
    ''' because they are keyed by neutral ID.
    ''' </summary>
    Sub RemoveLanguage(lr As LanguagesRow)
        If lr Is Nothing Then
            ' Nothing to remove
            Exit Sub
        End If

        ' Must run before the GeneralTexts delete, because the subquery finds the TextIDs through
        ' it.
        Dim sql1 As New System.Data.SqlServerCe.SqlCeCommand("DELETE FROM WordMap WHERE TextID IN ( SELECT TextID FROM GeneralTexts WHERE LanguageID = " & lr.LanguageID & " )", mConnection)
        sql1.ExecuteNonQuery()

        Dim sql2 As New System.Data.SqlServerCe.SqlCeCommand("DELETE FROM GeneralTexts WHERE LanguageID = " & lr.LanguageID, mConnection)
        sql2.ExecuteNonQuery()

        ' Strings that started in this language are kept, with the original language set to
        ' unknown.
        Dim sql5 As New System.Data.SqlServerCe.SqlCeCommand("UPDATE GeneralIds SET OriginalLanguage = NULL WHERE OriginalLanguage = " & lr.LanguageID, mConnection)
        sql5.ExecuteNonQuery()

        ' The row is only marked deleted. The Update that follows removes it from the database.
        lr.Delete()
        mAdapterLanguages.Update(Languages)

    End Sub

    <Global.System.Serializable(), _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")> _
    Public Partial Class GeneralAttributesDataTable
        Inherits Global.System.Data.TypedTableBase(Of GeneralAttributesRow)

        Private columnName As Global.System.Data.DataColumn

        Private columnTextValue As Global.System.Data.DataColumn

        Private columnNumValue As Global.System.Data.DataColumn

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")> _
        Public Sub New()
            MyBase.New()
            Me.TableName = "GeneralAttributes"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")> _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            ' Case sensitivity, locale and namespace are copied only when they differ from the
            ' dataset's, so matching values keep following the dataset.
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString() <> table.DataSet.Locale.ToString()) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")> _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")> _
        Public ReadOnly Property NameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnName
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")> _
        Public ReadOnly Property TextValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTextValue
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")> _
        Public ReadOnly Property NumValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumValue
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"), _
         Global.System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")> _
        Default Public ReadOnly Property Item(ByVal index As Integer) As GeneralAttributesRow
            Get
                Return CType(Me.Rows(index), GeneralAttributesRow)
            End Get
        End Property

        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")> _
        Public Event GeneralAttributesRowChanging As GeneralAttributesRowChangeEventHandler

        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")> _
        Public Event GeneralAttributesRowChanged As GeneralAttributesRowChangeEventHandler

    End Class
End Class
