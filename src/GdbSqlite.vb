Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports System.Globalization
Imports System.Windows.Forms
Imports Wintellect.PowerCollections

''' <summary>
''' The global translation database on SQLite: the IGlobalDatabase members the designer part does
''' not hold, the adapters, the creation and upgrade of the schema, and the word index. This is the
''' same logic as GdbSqlCompact on the SQLite provider, with the values in the SQL passed as
''' parameters and last_insert_rowid() where SQL Server Compact reads @@IDENTITY.
''' </summary>
Partial Public Class GdbSqlite

#Region "IGlobalDatabase implementation (forwarding to the adapters)"

    Private Function GeneralTexts_FillByStringIDAndLanguageIDAndText(StringID As Integer, LanguageID As Integer, LanguageText As String) As Integer Implements IGlobalDatabase.GeneralTexts_FillByStringIDAndLanguageIDAndText
        ' The adapter method takes the text first and the two IDs after it, the reverse of this
        ' interface member's order; the arguments are reordered here to match.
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
        ' As in the Fill variant above, the adapter wants the text before StringID and LanguageID.
        Return AdapterGeneralTexts.GetDataByStringIDAndLanguageIDAndText(LanguageText, StringID, LanguageID)
    End Function
    Private Function GeneralTexts_GetDataByNeutralIDAndText(NeutralID As Integer, LanguageText As String) As IGdbGeneralTexts Implements IGlobalDatabase.GeneralTexts_GetDataByNeutralIDAndText
        Return AdapterGeneralTexts.GetDataByNeutralIDAndText(NeutralID, LanguageText)
    End Function
    Private Function GeneralTexts_GetCountForStringIDAndLanguageID(LanguageID As Integer, StringID As Integer) As Integer Implements IGlobalDatabase.GeneralTexts_GetCountForStringIDAndLanguageID
        ' The adapter returns a nullable count, and .Value throws InvalidOperationException if it
        ' holds no value.
        Return AdapterGeneralTexts.GetCountForStringIDAndLanguageID(LanguageID, StringID).Value
    End Function
    Private Function GeneralTexts_Update(TextRow As IGdbGeneralTextsRow) As Integer Implements IGlobalDatabase.GeneralTexts_Update
        ' The row must be a GeneralTextsRow of this dataset type; any other IGdbGeneralTextsRow
        ' implementation fails the DirectCast with InvalidCastException.
        Return AdapterGeneralTexts.Update(DirectCast(TextRow, GeneralTextsRow))
    End Function
    Private Function GeneralTexts_Update(TextTab As IGdbGeneralTexts) As Integer Implements IGlobalDatabase.GeneralTexts_Update
        Return AdapterGeneralTexts.Update(DirectCast(TextTab, GeneralTextsDataTable))
    End Function
    Private Function GeneralTexts_Update() As Integer Implements IGlobalDatabase.GeneralTexts_Update
        ' Sends every pending added, changed or deleted row of the shared GeneralTexts table, not
        ' only rows changed through this class.
        Return AdapterGeneralTexts.Update(GeneralTexts)
    End Function
    Private Function GeneralTexts_GetMaxTextID() As Integer Implements IGlobalDatabase.GeneralTexts_GetMaxTextID
        ' If the adapter returns no value, .Value throws instead of returning a number.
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
    ''' The select command stays on the shared Words adapter.
    ''' </summary>
    Private Function Words_FillByNeutralIdAndWordList(NeutralId As Integer, WordList As [Set](Of String)) As Integer Implements IGlobalDatabase.Words_FillByNeutralIdAndWordList
        ' Builds one named parameter per word so that no word text is placed in the SQL itself.
        ' The names follow the parameter count, so the words {"a", "b"} give "@Word0,@Word1", and
        ' @NeutralId is added only after the loop.
        Dim slist As String = ""
        Dim cmd As New SQLiteCommand()
        For Each Word As String In WordList
            If slist.Length > 0 Then slist += ","
            Dim paramName As String = "@Word" & cmd.Parameters.Count.ToString()
            ' A Nothing entry in the set is sent as an empty string instead of a null parameter.
            cmd.Parameters.AddWithValue(paramName, If(Word, ""))
            slist += paramName
        Next
        cmd.Parameters.AddWithValue("@NeutralId", NeutralId)
        cmd.CommandText = "SELECT WordID, NeutralLanguageID, WordText, Ignored " & _
                          "  FROM Words WHERE NeutralLanguageID = @NeutralId" & _
                          "   AND WordText IN ( " & slist & " ) ORDER BY WordText"
        cmd.Connection = mConnection
        AdapterWords.Adapter.SelectCommand = cmd
        ' Fill adds to whatever the table already holds, so clearing first leaves only the rows of
        ' this query.
        Words.Clear()
        Return AdapterWords.Adapter.Fill(Words)
    End Function

    Private Function Words_Update() As Integer Implements IGlobalDatabase.Words_Update
        Return AdapterWords.Update(Words)
    End Function

    ''' <summary>
    ''' The adapter's own select, limited to the two neutral languages and to the given words,
    ''' sorted by word.
    ''' </summary>
    Private Function TranslationMemory_FillByNeutralIDsAndWordList(OldNeutralId As Integer, NewNeutralId As Integer, WordIdList As [Set](Of Integer)) As Integer Implements IGlobalDatabase.TranslationMemory_FillByNeutralIDsAndWordList
        ' A new adapter is created for each call, so its command can be rewritten without touching
        ' the select of the shared adapter.
        Dim Original As New GdbSqliteTableAdapters.TranslationMemoryTableAdapter
        Dim newSql As String = Original.SelectSqlString
        Dim cmd As SQLiteCommand = Original.Adapter.SelectCommand
        ' Clearing the generated parameters before appending the WHERE clause leaves only the ones
        ' added here.
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@NewNeutralId", NewNeutralId)
        cmd.Parameters.AddWithValue("@OldNeutralId", OldNeutralId)
        ' The aliases NL, OL and W must be defined in the adapter's SelectSqlString; this clause
        ' is appended directly after that text.
        Dim wlSql As String = " WHERE NL.NeutralID = @NewNeutralId AND OL.NeutralID = @OldNeutralId AND W.WordID IN ("
        Dim FirstWord As Boolean = True
        For Each iWordid As Integer In WordIdList
            ' Two parameters exist before the loop, so word parameters start at @W2. The IDs {5,
            ' 9} give "W.WordID IN (@W2,@W3)".
            Dim paramName As String = "@W" & cmd.Parameters.Count.ToString()
            cmd.Parameters.AddWithValue(paramName, iWordid)
            If FirstWord Then
                FirstWord = False
            Else
                wlSql += ","
            End If
            wlSql += paramName
        Next
        wlSql += ") ORDER BY W.WordText"
        ' The result is the adapter's select text followed by the WHERE and ORDER BY built above,
        ' so SelectSqlString must not contain its own WHERE clause.
        cmd.CommandText = newSql & wlSql
        TranslationMemory.Clear()
        ' The shared connection is assigned before Fill so the query runs on the same database as
        ' every other adapter.
        Original.Connection = mConnection
        Return Original.Adapter.Fill(TranslationMemory)
    End Function

    Private Function IGlobalDatabase_AddCultureInfoToGlobalDb(NewCi As CultureInfo) As IGdbLanguagesRow Implements IGlobalDatabase.AddCultureInfoToGlobalDb
        Return AddCultureInfoToGlobalDb(NewCi)
    End Function

    Private Function IGlobalDatabase_NewStringId(OriginalLanguageID As Integer) As Integer Implements IGlobalDatabase.NewStringId
        Return NewStringId(OriginalLanguageID)
    End Function

    Private Sub IGlobalDatabase_AddWordIndex(LanguageText As String, GdbNeutralId As Integer, ci As CultureInfo, TextID As Integer) Implements IGlobalDatabase.AddWordIndex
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
    ''' Every StringID that has at least one text, each once, in ascending order.
    ''' </summary>
    Private Function GetUsedStringIDs() As List(Of Integer) Implements IGlobalDatabase.GetUsedStringIDs
        Dim UsedIDs As New List(Of Integer)
        ' DISTINCT plus ORDER BY gives each StringID once, ascending, straight from the database,
        ' without filling a DataTable.
        Using cmd As New SQLiteCommand("SELECT DISTINCT StringID FROM GeneralTexts ORDER BY StringID", mConnection)
            Using dr As SQLiteDataReader = cmd.ExecuteReader()
                Do While dr.Read
                    ' The reader value is SQLite's 64-bit integer. CInt converts it and throws
                    ' OverflowException above Int32.MaxValue.
                    UsedIDs.Add(CInt(dr("StringId")))
                Loop
            End Using
        End Using
        Return UsedIDs
    End Function

#End Region

    ''' <summary>
    ''' Every adapter shares the one connection passed in. Languages and GeneralAttributes are
    ''' loaded here; the other tables are filled on demand. Always returns True.
    ''' </summary>
    Public Function InitGdb(gdbnet As SQLiteConnection) As Boolean
        ' The connection is kept for the hand-written commands in this class (ExecuteWithId,
        ' LastInsertRowId, GetUsedStringIDs and the word-list fills) as well as for the adapters.
        mConnection = gdbnet

        mAdapterLanguages = New GdbSqliteTableAdapters.LanguagesTableAdapter()
        mAdapterLanguages.Connection = mConnection
        ' Languages is filled at once because SaveString, AddCultureInfoToGlobalDb, RemoveString
        ' and RemoveLanguage look languages up in this in-memory table.
        mAdapterLanguages.Fill(Me.Languages)

        mAdapterGeneralTexts = New GdbSqliteTableAdapters.GeneralTextsTableAdapter()
        mAdapterGeneralTexts.Connection = mConnection

        mAdapterGeneralTextsNeutral = New GdbSqliteTableAdapters.GeneralTextsNeutralTableAdapter()
        mAdapterGeneralTextsNeutral.Connection = mConnection

        mAdapterGeneralIds = New GdbSqliteTableAdapters.GeneralIdsTableAdapter()
        mAdapterGeneralIds.Connection = mConnection

        mAdapterWords = New GdbSqliteTableAdapters.WordsTableAdapter()
        mAdapterWords.Connection = mConnection

        mAdapterWordMap = New GdbSqliteTableAdapters.WordMapTableAdapter
        mAdapterWordMap.Connection = mConnection

        mAdapterGeneralAttributes = New GdbSqliteTableAdapters.GeneralAttributesTableAdapter
        mAdapterGeneralAttributes.Connection = mConnection
        ' GeneralAttributes is the other table loaded here rather than on demand.
        mAdapterGeneralAttributes.Fill(Me.GeneralAttributes)

        ' Called only after Languages has been filled, so it works on the stored language rows.
        Languages.RestoreSelected()

        Return True
    End Function

    ''' <summary>
    ''' This and the following adapter properties return the fields set by InitGdb.
    ''' </summary>
    Public ReadOnly Property AdapterLanguages() As GdbSqliteTableAdapters.LanguagesTableAdapter
        Get
            Return mAdapterLanguages
        End Get
    End Property

    Public ReadOnly Property AdapterGeneralTexts() As GdbSqliteTableAdapters.GeneralTextsTableAdapter
        Get
            Return mAdapterGeneralTexts
        End Get
    End Property

    Public ReadOnly Property AdapterGeneralTextsNeutral() As GdbSqliteTableAdapters.GeneralTextsNeutralTableAdapter
        Get
            Return mAdapterGeneralTextsNeutral
        End Get
    End Property

    Public ReadOnly Property AdapterGeneralIds() As GdbSqliteTableAdapters.GeneralIdsTableAdapter
        Get
            Return mAdapterGeneralIds
        End Get
    End Property

    Public ReadOnly Property AdapterWords() As GdbSqliteTableAdapters.WordsTableAdapter
        Get
            Return mAdapterWords
        End Get
    End Property

    Public ReadOnly Property AdapterWordMap() As GdbSqliteTableAdapters.WordMapTableAdapter
        Get
            Return mAdapterWordMap
        End Get
    End Property

    Public ReadOnly Property AdapterGeneralAttributes() As GdbSqliteTableAdapters.GeneralAttributesTableAdapter
        Get
            Return mAdapterGeneralAttributes
        End Get
    End Property

#Region "Schema"

    ''' <summary>
    ''' The schema of version 4, as the adapters and the code use it. Language texts are limited
    ''' to 4000 characters, words to 255.
    ''' </summary>
    Private Shared ReadOnly SchemaVersion4 As String() = {
        "CREATE TABLE IF NOT EXISTS GeneralAttributes (Name NVARCHAR(100) NOT NULL PRIMARY KEY, TextValue NVARCHAR(4000) NULL, NumValue INTEGER NULL)",
        "CREATE TABLE IF NOT EXISTS Languages (LanguageID INTEGER NOT NULL PRIMARY KEY, LanguageName NVARCHAR(100) NOT NULL, NeutralID INTEGER NOT NULL, ColumnNumber INTEGER NULL, PreferredFont NVARCHAR(100) NULL, PreferredSize INTEGER NULL, IetfLanguageTag VARCHAR(50) NOT NULL)",
        "CREATE UNIQUE INDEX IF NOT EXISTS UniqueIetfLanguageTag ON Languages(IetfLanguageTag)",
        "CREATE TABLE IF NOT EXISTS GeneralIds (StringID INTEGER PRIMARY KEY AUTOINCREMENT, OriginalLanguage INTEGER NULL REFERENCES Languages(LanguageID))",
        "CREATE TABLE IF NOT EXISTS GeneralTexts (TextID INTEGER PRIMARY KEY AUTOINCREMENT, StringID INTEGER NOT NULL REFERENCES GeneralIds(StringID), LanguageID INTEGER NOT NULL REFERENCES Languages(LanguageID), LanguageText NVARCHAR(4000) NOT NULL, AcceleratorPosition INTEGER NULL, PreferredTranslation BIT NOT NULL DEFAULT 0)",
        "CREATE INDEX IF NOT EXISTS GeneralTextsStringID ON GeneralTexts(StringID, LanguageID)",
        "CREATE INDEX IF NOT EXISTS GeneralTextsLanguageText ON GeneralTexts(LanguageID, LanguageText)",
        "CREATE TABLE IF NOT EXISTS Words (WordID INTEGER PRIMARY KEY AUTOINCREMENT, NeutralLanguageID INTEGER NOT NULL, WordText VARCHAR(255) NOT NULL, Ignored BIT NOT NULL DEFAULT 0)",
        "CREATE INDEX IF NOT EXISTS WordIndex ON Words(NeutralLanguageID, WordText)",
        "CREATE TABLE IF NOT EXISTS WordMap (WordID INTEGER NOT NULL REFERENCES Words(WordID), TextID INTEGER NOT NULL REFERENCES GeneralTexts(TextID) ON DELETE CASCADE)",
        "CREATE INDEX IF NOT EXISTS WordIDIndex ON WordMap(WordID)",
        "CREATE INDEX IF NOT EXISTS WordMapTextID ON WordMap(TextID)"}

    ''' <summary>
    ''' Reads the version from GeneralAttributes. A new, empty file gets the whole schema of
    ''' version 4; a file without the word tables gets them and asks for a new word index
    ''' (GenerateWordIndex). The version is then stored as 4.
    ''' </summary>
    Private Sub CheckGlobalDatabaseVersion(ByVal gdbn As SQLiteConnection, ByRef GenerateWordIndex As Boolean)
        ' Version 0 stands for a file with no GeneralAttributes table, which is the case for a
        ' new, empty database.
        Dim GdbVersion As Integer = 0
        GenerateWordIndex = False
        If TableExists(gdbn, "GeneralAttributes") Then
            Using cmd As New SQLiteCommand("SELECT NumValue FROM GeneralAttributes WHERE Name = @Name", gdbn)
                cmd.Parameters.AddWithValue("@Name", "DatabaseVersion")
                Dim v As Object = cmd.ExecuteScalar()
                ' A database with tables but no version attribute counts as version 1.
                GdbVersion = If(v Is Nothing OrElse IsDBNull(v), 1, CInt(v))
            End Using
        End If
        Log("Checking global database version. Current version = " & GdbVersion)
        ' Version 4 or later is left untouched. Nothing is created and the stored version is not
        ' rewritten.
        If GdbVersion >= 4 Then Exit Sub
        ' The word index is requested only for an existing database (version 1 to 3) that lacks
        ' the Words table. A new file has no texts to index, so it keeps False.
        If GdbVersion > 0 AndAlso Not TableExists(gdbn, "Words") Then GenerateWordIndex = True
        ' Every statement uses IF NOT EXISTS, so on an older file only the missing tables and
        ' indexes are added and existing tables are not altered. If any statement throws, the
        ' transaction is disposed without Commit and none of the changes or the new version are
        ' kept.
        Using tr As SQLiteTransaction = gdbn.BeginTransaction()
            For Each Sql As String In SchemaVersion4
                Using cmd As New SQLiteCommand(Sql, gdbn, tr)
                    cmd.ExecuteNonQuery()
                End Using
            Next
            ' Runs inside the same transaction, so the version becomes 4 only together with the
            ' schema it describes.
            SaveGdbAttribute(gdbn, tr, "DatabaseVersion", "4", 4)
            tr.Commit()
        End Using
    End Sub

    Private Shared Function TableExists(ByVal gdbn As SQLiteConnection, ByVal TableName As String) As Boolean
        ' Only entries of type 'table' count, so an index or view of the same name does not make
        ' this return True.
        Using cmd As New SQLiteCommand("SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name = @Name", gdbn)
            cmd.Parameters.AddWithValue("@Name", TableName)
            Return CInt(cmd.ExecuteScalar()) > 0
        End Using
    End Function

    Private Shared Sub SaveGdbAttribute(ByVal gdbn As SQLiteConnection, ByVal tr As SQLiteTransaction, ByVal Name As String, ByVal StringVal As String, ByVal NumVal As Integer)
        ' Name is the primary key of GeneralAttributes, so INSERT OR REPLACE overwrites an
        ' existing attribute of that name instead of failing on the duplicate.
        Using cmd As New SQLiteCommand("INSERT OR REPLACE INTO GeneralAttributes (Name, TextValue, NumValue) VALUES (@Name, @TextValue, @NumValue)", gdbn, tr)
            cmd.Parameters.AddWithValue("@Name", Name)
            cmd.Parameters.AddWithValue("@TextValue", StringVal)
            cmd.Parameters.AddWithValue("@NumValue", NumVal)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub GlobalDatabaseDoctor()
    End Sub

#End Region

    ''' <summary>
    ''' Inserts a GeneralIds row for the given original language and returns its StringID.
    ''' </summary>
    Public Function NewStringId(OriginalLanguageID As Integer) As Integer
        ' The adapter's connection is mConnection (set in InitGdb), which is the connection
        ' LastInsertRowId asks. The two calls must follow each other with no other insert on that
        ' connection in between.
        mAdapterGeneralIds.InsertNewRecord(OriginalLanguageID)
        Return LastInsertRowId()
    End Function

    Private Function LastInsertRowId() As Integer
        ' StringID is declared INTEGER PRIMARY KEY, so it is the rowid, and last_insert_rowid()
        ' returns the StringID just created. CInt throws OverflowException if the rowid exceeds
        ' Int32.MaxValue.
        Using cmd As New SQLiteCommand("SELECT last_insert_rowid()", mConnection)
            Return CInt(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Saves a text: an empty text removes the stored one, a new one is added (preferred when it
    ''' is the first for its string and language), a changed one is updated; then its word index is
    ''' rebuilt. StringID and TextID -1 mean "not stored yet" and come back set.
    ''' </summary>
    Public Sub SaveString(ByRef StringID As Integer, ByRef TextID As Integer, LangRow As LanguagesRow, NewText As String)

        ' An empty text deletes the stored one. StringID and TextID come back unchanged, and with
        ' TextID -1 nothing is done.
        If NewText.Length = 0 Then
            If TextID <> -1 Then
                ' The WordMap rows are removed before their text, so none is left referring to a
                ' deleted TextID.
                mAdapterWordMap.DeleteByTextID(TextID)
                mAdapterGeneralTexts.DeleteByTextID(TextID)
            End If

        ElseIf NewText.Length > GeneralTexts.LanguageTextColumn.MaxLength Then
            ' unable to save the text
        Else
            ' A new string takes the language of its first text as its original language.
            If StringID = -1 Then StringID = NewStringId(LangRow.LanguageID)

            ' Only the first "&" is removed; its index is the accelerator position.
            Dim AcceleratorPos As Integer = NewText.IndexOf("&"c)
            Dim NewTextNoAcc As String
            If AcceleratorPos < 0 Then
                NewTextNoAcc = NewText
            Else
                ' Count 1 removes only the first "&". "Save &As" gives "Save As" with position 5,
                ' and "A&&B" gives "A&B" with position 1.
                NewTextNoAcc = Replace(NewText, "&", "", 1, 1)
            End If

            ' With TextID -1 this is expected to return no row, which leads to the insert branch.
            Dim GdbTranslation As GeneralTextsDataTable = mAdapterGeneralTexts.GetDataByTextID(TextID)

            Dim FoundTextRow As GeneralTextsRow
            Dim NewInsert As Boolean = False
            Dim UpdateRequired As Boolean = True

            If GdbTranslation.Rows.Count = 0 Then
                ' Precondition: StringID must have a GeneralIds row, because the new text row is
                ' bound to GdbIds.Rows(0).
                Dim GdbIds = mAdapterGeneralIds.GetDataByStringID(StringID)
                Dim ExistingTextsForLanguage As Integer = mAdapterGeneralTexts.GetCountForStringIDAndLanguageID(LangRow.LanguageID, StringID).Value
                ' The last argument makes the text preferred only when its string has no text yet
                ' in this language.
                FoundTextRow = GdbTranslation.AddGeneralTextsRow(GdbIds.Rows(0), LangRow, NewTextNoAcc, AcceleratorPos, ExistingTextsForLanguage = 0)
                NewInsert = True
            Else
                FoundTextRow = GdbTranslation.Rows(0)
                ' A stored null accelerator is compared as -1, the value IndexOf gives for a text
                ' without "&". An unchanged text and position skip both the write and the
                ' re-indexing.
                If FoundTextRow.LanguageText = NewTextNoAcc AndAlso _
                    If(FoundTextRow.IsAcceleratorPositionNull(), -1, FoundTextRow.AcceleratorPosition) = AcceleratorPos Then
                    UpdateRequired = False
                Else
                    FoundTextRow.LanguageText = NewTextNoAcc
                    FoundTextRow.AcceleratorPosition = AcceleratorPos
                End If
            End If

            If UpdateRequired Then
                ' A new row or a changed row may hold -1 here; it is turned into null, so -1 is
                ' never written to AcceleratorPosition.
                If AcceleratorPos < 0 Then
                    FoundTextRow.SetAcceleratorPositionNull()
                End If
                mAdapterGeneralTexts.Update(FoundTextRow)

                If NewInsert Then
                    ' The insert command reads the new row back, so the row holds its TextID.
                    TextID = FoundTextRow.TextID
                End If

                Dim ci As CultureInfo
                Try
                    ' An IETF tag that CultureInfo rejects leaves ci as Nothing, and indexing
                    ' still runs with Nothing as the culture.
                    ci = New CultureInfo(LangRow.IetfLanguageTag)
                Catch ex As Exception
                    ci = Nothing
                End Try

                ' Words are indexed under the neutral language, so texts of all cultures sharing a
                ' NeutralID share their Words rows.
                AddWordIndex(NewTextNoAcc, LangRow.NeutralID, ci, TextID)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds a language for the culture, unless one with its tag (or, for cultures with an LCID of
    ''' their own, its LCID) is there already, and returns its row.
    ''' </summary>
    Friend Function AddCultureInfoToGlobalDb(NewCi As CultureInfo) As LanguagesRow
        Dim FoundLangRow As LanguagesRow
        Dim LanguageID As Integer
        Dim NeutralLanguageID As Integer
        Dim IetfLanguageTag As String = NewCi.Name
        ' The invariant culture has an empty Name, so it is stored under the tag "xx".
        If String.IsNullOrEmpty(IetfLanguageTag) Then IetfLanguageTag = "xx"

        FoundLangRow = Languages.FindByIetfTag(IetfLanguageTag)
        ' &H1000 is the LCID reported for cultures without one of their own, so the LCID lookup is
        ' tried only for cultures that have a real one.
        If FoundLangRow Is Nothing AndAlso NewCi.LCID <> &H1000 Then
            FoundLangRow = Languages.FindByLanguageID(NewCi.LCID)
        End If

        If FoundLangRow Is Nothing Then
            ' The current count places the new language after all the others.
            Dim DisplayOrder As Integer = Languages.Count
            Dim LanguageName As String = NewCi.DisplayName
            LanguageID = NewCi.LCID

            If LanguageID = &H1000 Then
                Dim MaxLangId As Integer = mAdapterLanguages.GetMaxLanguageID().GetValueOrDefault()
                ' Own IDs start at &H20000 and count up from the highest ID in use. An empty table
                ' gives 0 from GetValueOrDefault and so &H20000; a highest ID of &H20003 gives
                ' &H20004; a highest ID of &H0407 gives &H20000.
                If MaxLangId >= &H20000 Then
                    LanguageID = MaxLangId + 1
                Else
                    LanguageID = &H20000
                End If
                ' A culture with no usable parent LCID is its own neutral language. Otherwise the
                ' parent's LCID is used, which can itself be &H1000 only when this test is false.
                If (NewCi.IsNeutralCulture OrElse NewCi.Parent Is CultureInfo.InvariantCulture OrElse NewCi.Parent.LCID = &H1000) Then
                    NeutralLanguageID = LanguageID
                Else
                    NeutralLanguageID = NewCi.Parent.LCID
                End If
            Else
                ' The low 10 bits of an LCID are the primary language, shared by all its cultures.
                NeutralLanguageID = LanguageID And &H3FF
            End If

            Log("Add language to global database, ID={0}, IetfTag={1}, Name={2}, NeutralID={3}", LanguageID, IetfLanguageTag, LanguageName, NeutralLanguageID)
            ' New languages get Arial at size 8 as their preferred font; the row is written
            ' straight away by the next line.
            FoundLangRow = Languages.AddLanguagesRow(LanguageID, LanguageName, NeutralLanguageID, DisplayOrder, "Arial", 8, IetfLanguageTag)
            mAdapterLanguages.Update(FoundLangRow)
        End If

        Return FoundLangRow
    End Function

    ''' <summary>
    ''' Indexes one text under a neutral language: each distinct word, stripped of punctuation at
    ''' its ends and not a number, gets a Words row (once per neutral language) and a WordMap entry.
    ''' Indexing the same TextID again replaces its earlier entries.
    ''' </summary>
    Friend Sub AddWordIndex(LanguageText As String, GdbNeutralId As Integer, ci As CultureInfo, TextID As Integer)
        Dim WordID As Integer

        ' Clearing the text's old entries first is what lets a re-indexed text replace, rather
        ' than add to, its earlier words.
        mAdapterWordMap.DeleteByTextID(TextID)

        LanguageText = modGlobalDbUtil.TrimAndRemoveDoubleSpaces(LanguageText, ci)

        ' The set removes exact repeats only. It compares with the default string comparer, so
        ' "The" and "the" stay separate, and "end" and "end." are distinct until stripped.
        Dim WordList As New [Set](Of String)(Split(LanguageText, " "))

        For Each iWord As String In WordList
            ' A word that strips to the same text as an earlier one finds the Words row created
            ' for that one on its lookup.
            iWord = RemoveLeadingAndTrailingPunctuation(iWord)

            ' Words that are empty after stripping (such as "--") and words IsNumeric accepts
            ' (such as "42") are not indexed.
            If iWord.Length > 0 AndAlso Not IsNumeric(iWord) Then
                Dim GdbWords As WordsDataTable = mAdapterWords.GetDataByWord(iWord, GdbNeutralId)

                If GdbWords.Rows.Count = 0 Then
                    ' A new word longer than the WordText column (255) gets no Words row and is
                    ' left out of the map.
                    If iWord.Length > GdbWords.WordTextColumn.MaxLength Then
                        WordID = -1
                    Else
                        Dim NewRow As WordsRow = GdbWords.AddWordsRow(GdbNeutralId, iWord, False)
                        ' Like the text row in SaveString, the new row is expected to hold its
                        ' generated WordID after Update.
                        mAdapterWords.Update(NewRow)
                        WordID = NewRow.WordID
                    End If
                Else
                    WordID = DirectCast(GdbWords.Rows(0), WordsRow).WordID
                End If

                If WordID <> -1 Then
                    mAdapterWordMap.AddMapEntry(WordID, TextID)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Trims whitespace and punctuation from both ends: ",(hello)!" gives "hello".
    ''' </summary>
    Function RemoveLeadingAndTrailingPunctuation(Word As String) As String
        ' iStart and iEnd bound the kept part as a half-open range [iStart, iEnd).
        Dim iStart As Integer = 0
        Dim iEnd As Integer = Word.Length

        While iStart < iEnd AndAlso (Char.IsWhiteSpace(Word(iStart)) OrElse Char.IsPunctuation(Word(iStart)))
            iStart += 1
        End While

        ' The iStart < iEnd guard stops both loops from crossing. An all-punctuation word such as
        ' "..." ends with iStart = iEnd and yields "".
        While iStart < iEnd AndAlso (Char.IsWhiteSpace(Word(iEnd - 1)) OrElse Char.IsPunctuation(Word(iEnd - 1)))
            iEnd -= 1
        End While

        ' Only the ends are trimmed. Inner characters such as the apostrophe in "don't" stay, and
        ' symbols that are not punctuation, such as "$", are kept.
        Return Word.Substring(iStart, iEnd - iStart)
    End Function

    ''' <summary>
    ''' Asks the user and then removes the string with all its texts and their word map entries.
    ''' Returns OK without asking when StringID is -1, not there, or has no texts.
    ''' </summary>
    Function RemoveString(StringID As Integer) As DialogResult
        Dim Result As DialogResult = DialogResult.OK

        ' -1 marks a string that was never stored, so there is nothing to delete.
        If StringID = -1 Then
            Return Result
        End If

        mAdapterGeneralIds.FillByStringID(GeneralIds, StringID)
        ' A StringID with no GeneralIds row keeps the default OK result and nothing is deleted.
        If GeneralIds.Count > 0 Then
            Dim gdbid As GeneralIdsRow = GeneralIds.Rows(0)

            Dim origLangID As Integer = -1
            ' Used in the message when the original language is null or no longer in Languages.
            Dim origLangName As String = ml_string(859, "<unknown>")
            If Not gdbid.IsOriginalLanguageNull Then
                origLangID = gdbid.OriginalLanguage
                Dim LanRow As LanguagesRow = Languages.FindByLanguageID(origLangID)
                If LanRow IsNot Nothing Then
                    origLangName = LanRow.LanguageName
                End If
            End If

            Dim gtd = mAdapterGeneralTexts.GetDataByStringID(StringID)
            If gtd.Count > 0 Then
                Dim GdbTrans As GeneralTextsRow
                ' The text shown is the preferred text in the original language, else any text in
                ' it, else the first text. With origLangID -1 both filters match nothing and the
                ' first row is used.
                Dim gtr() As GeneralTextsRow = gtd.Select($"LanguageID = {origLangID} AND PreferredTranslation=1")
                If gtr.Length = 0 Then
                    gtr = gtd.Select($"LanguageID = {origLangID}")
                End If
                If gtr.Length = 0 Then
                    GdbTrans = gtd.Rows(0)
                Else
                    GdbTrans = gtr(0)
                End If

                ' The user is asked only when the string has texts; a string without texts is
                ' deleted without a prompt.
                Result = clsMessage.ShowMessage(ml_string(860, "Do you really want to delete the selected text?") & vbCrLf _
                                & ml_string(861, "Original Language: ") & vbCrLf & origLangName & vbCrLf _
                                & ml_string(862, "Text: ") & vbCrLf & GdbTrans.LanguageText,
                                 MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            End If

            If Result = DialogResult.OK Then
                ' Deletion runs from the referring table to the referred one: WordMap refers to
                ' GeneralTexts and GeneralTexts refers to GeneralIds.
                ExecuteWithId("DELETE FROM WordMap WHERE TextID IN ( SELECT TextID FROM GeneralTexts WHERE StringID = @Id )", StringID)
                ExecuteWithId("DELETE FROM GeneralTexts WHERE StringID = @Id", StringID)
                ExecuteWithId("DELETE FROM GeneralIds WHERE StringID = @Id", StringID)
            End If
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Removes the language with all its texts and their word map entries. Strings that started
    ''' in it are kept with an unknown original language; Words rows are kept (they belong to the
    ''' neutral language).
    ''' </summary>
    Sub RemoveLanguage(lr As LanguagesRow)
        ' Nothing is passed for no selection and is ignored.
        If lr Is Nothing Then
            Exit Sub
        End If
        ' The word map entries are removed while their texts still exist, because the subquery
        ' finds them through GeneralTexts.
        ExecuteWithId("DELETE FROM WordMap WHERE TextID IN ( SELECT TextID FROM GeneralTexts WHERE LanguageID = @Id )", lr.LanguageID)
        ExecuteWithId("DELETE FROM GeneralTexts WHERE LanguageID = @Id", lr.LanguageID)
        ' Clearing the references leaves no GeneralIds row pointing at the removed LanguageID.
        ExecuteWithId("UPDATE GeneralIds SET OriginalLanguage = NULL WHERE OriginalLanguage = @Id", lr.LanguageID)
        ' Delete only marks the row. The following Update sends it, together with any other
        ' pending changes in Languages.
        lr.Delete()
        mAdapterLanguages.Update(Languages)
    End Sub

    Private Function ExecuteWithId(ByVal Sql As String, ByVal Id As Integer) As Integer
        ' The callers here ignore the affected row count that this returns.
        Using cmd As New SQLiteCommand(Sql, mConnection)
            cmd.Parameters.AddWithValue("@Id", Id)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

End Class
