Option Strict Off
Option Explicit On

Imports System.Data.SqlServerCe
Imports System.Text.RegularExpressions

''' <summary>
''' The connection of the SQL Server Compact global database and the IGlobalDatabase members that hand on to
''' its tables and adapters.
''' </summary>
Partial Public Class GdbSqlCompact

    Private mConnectionString As String = ""

    Private ReadOnly Property GeneralIds1 As IGdbGeneralIds Implements IGlobalDatabase.GeneralIds
        Get
            Return Me.GeneralIds
        End Get
    End Property

    Private ReadOnly Property GeneralTexts1 As IGdbGeneralTexts Implements IGlobalDatabase.GeneralTexts
        Get
            Return Me.GeneralTexts
        End Get
    End Property

    Private ReadOnly Property GeneralTextsNeutral1 As IGdbGeneralTextsNeutral Implements IGlobalDatabase.GeneralTextsNeutral
        Get
            Return Me.GeneralTextsNeutral
        End Get
    End Property

    Private ReadOnly Property Languages1 As IGdbLanguages Implements IGlobalDatabase.Languages
        Get
            Return Me.Languages
        End Get
    End Property

    Private ReadOnly Property Words1 As IGdbWords Implements IGlobalDatabase.Words
        Get
            Return Me.Words
        End Get
    End Property

    Private ReadOnly Property TranslationMemory1 As IGdbTranslationMemory Implements IGlobalDatabase.TranslationMemory
        Get
            Return Me.TranslationMemory
        End Get
    End Property

    ''' <summary>
    ''' Opens the database, brings its schema up to date, loads the languages and, when the word
    ''' tables were just made, lets the user build the word index.
    ''' </summary>
    Private Sub IGlobalDatabase_Open(ConnectionString As String) Implements IGlobalDatabase.Open
        mConnectionString = ConnectionString
        Dim sMaskedConnectionString As String = Regex.Replace(mConnectionString, "pwd=.*?(?:;|$)", "pwd=XXXX;", RegexOptions.IgnoreCase)
        sMaskedConnectionString = Regex.Replace(sMaskedConnectionString, "Password=.*?(?:;|$)", "Password=XXXX;", RegexOptions.IgnoreCase)
        Log("Opening GDB with connection string {0}", sMaskedConnectionString)
        mConnection = New SqlCeConnection(mConnectionString)
        mConnection.Open()
        If mConnection.State = ConnectionState.Open Then
            Log("GDB open (SqlCeConnection)")
            Dim GenerateWordIndex As Boolean = False
            CheckGlobalDatabaseVersion(mConnection, GenerateWordIndex)
            GlobalDatabaseDoctor()
            InitGdb(mConnection)
            If GenerateWordIndex Then
                Using Frm As New frmMakeWordIndex()
                    Frm.ShowDialog(modGlobal.controlToolWindow)
                End Using
            End If
        Else
            mConnection.Dispose()
            mConnection = Nothing
        End If
    End Sub

    Private Sub IGlobalDatabase_Close() Implements IGlobalDatabase.Close
        If mConnection IsNot Nothing Then
            If mConnection.State <> ConnectionState.Closed Then mConnection.Close()
            mConnection.Dispose()
            mConnection = Nothing
        End If
    End Sub

    Private ReadOnly Property State As ConnectionState Implements IGlobalDatabase.State
        Get
            If mConnection Is Nothing Then Return ConnectionState.Closed
            Return mConnection.State
        End Get
    End Property

    Private ReadOnly Property ConnectionString As String Implements IGlobalDatabase.ConnectionString
        Get
            Return mConnectionString
        End Get
    End Property

    Private Function GeneralIds_Fill() As Integer Implements IGlobalDatabase.GeneralIds_Fill
        Return AdapterGeneralIds.Fill(GeneralIds)
    End Function

#Region "Schema"

    ''' <summary>
    ''' The schema of version 4. The .sdf file is kept by the SQL Server Compact provider of this
    ''' machine, which stores it in SQLite, so the key columns are INTEGER PRIMARY KEY columns that
    ''' number new rows themselves.
    ''' </summary>
    Private Shared ReadOnly SchemaVersion4 As String() = {
        "CREATE TABLE GeneralAttributes (Name nvarchar(100) NOT NULL PRIMARY KEY, TextValue nvarchar(4000) NULL, NumValue int NULL)",
        "CREATE TABLE Languages (LanguageID int NOT NULL PRIMARY KEY, LanguageName nvarchar(100) NOT NULL, NeutralID int NOT NULL, ColumnNumber int NULL, PreferredFont nvarchar(100) NULL, PreferredSize int NULL, IetfLanguageTag nvarchar(50) NOT NULL)",
        "CREATE UNIQUE INDEX UniqueIetfLanguageTag ON Languages(IetfLanguageTag)",
        "CREATE TABLE GeneralIds (StringID INTEGER PRIMARY KEY, OriginalLanguage int NULL)",
        "CREATE TABLE GeneralTexts (TextID INTEGER PRIMARY KEY, StringID int NOT NULL, LanguageID int NOT NULL, LanguageText nvarchar(4000) NOT NULL, AcceleratorPosition int NULL, PreferredTranslation bit NOT NULL DEFAULT 0)",
        "CREATE INDEX GeneralTextsStringID ON GeneralTexts(StringID, LanguageID)",
        "CREATE TABLE Words (WordID INTEGER PRIMARY KEY, NeutralLanguageID int NOT NULL, WordText nvarchar(255) NOT NULL, Ignored bit NOT NULL DEFAULT 0)",
        "CREATE INDEX WordIndex ON Words(NeutralLanguageID, WordText)",
        "CREATE TABLE WordMap (WordID int NOT NULL, TextID int NOT NULL)",
        "CREATE INDEX WordIDIndex ON WordMap(WordID)"}

    ''' <summary>
    ''' A new, empty file gets the whole schema and version 4. An older file without the word
    ''' tables gets them and asks for a new word index (GenerateWordIndex).
    ''' </summary>
    Private Sub CheckGlobalDatabaseVersion(ByVal gdbn As SqlCeConnection, ByRef GenerateWordIndex As Boolean)
        GenerateWordIndex = False
        Dim GdbVersion As Integer = 0
        If TableExists(gdbn, "GeneralAttributes") Then
            Using cmd As New SqlCeCommand("SELECT NumValue FROM GeneralAttributes WHERE Name = @Name", gdbn)
                cmd.Parameters.AddWithValue("@Name", "DatabaseVersion")
                Dim v As Object = cmd.ExecuteScalar()
                GdbVersion = If(v Is Nothing OrElse IsDBNull(v), 1, CInt(v))
            End Using
        End If
        Log("Checking global database version. Current version = " & GdbVersion)
        If GdbVersion >= 4 Then Exit Sub
        ' Each index is made together with its table, so tables that are there keep theirs.
        Dim Created As New List(Of String)
        For Each Sql As String In SchemaVersion4
            Dim Words As String() = Sql.Split(" "c, "("c)
            Dim TableName As String = If(Words(1) = "TABLE", Words(2), Words(Array.IndexOf(Words, "ON") + 1))
            If Words(1) = "TABLE" AndAlso Not TableExists(gdbn, TableName) Then
                Created.Add(TableName)
                If TableName = "Words" AndAlso GdbVersion > 0 Then GenerateWordIndex = True
            End If
            If Created.Contains(TableName) Then
                Using cmd As New SqlCeCommand(Sql, gdbn)
                    cmd.ExecuteNonQuery()
                End Using
            End If
        Next
        Using cmd As New SqlCeCommand(If(GdbVersion = 0, "INSERT INTO GeneralAttributes (NumValue, TextValue, Name) VALUES (@NumValue, @TextValue, @Name)", "UPDATE GeneralAttributes SET NumValue = @NumValue, TextValue = @TextValue WHERE Name = @Name"), gdbn)
            cmd.Parameters.AddWithValue("@NumValue", 4)
            cmd.Parameters.AddWithValue("@TextValue", "4")
            cmd.Parameters.AddWithValue("@Name", "DatabaseVersion")
            If cmd.ExecuteNonQuery() = 0 Then
                cmd.CommandText = "INSERT INTO GeneralAttributes (NumValue, TextValue, Name) VALUES (@NumValue, @TextValue, @Name)"
                cmd.ExecuteNonQuery()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Whether the table can be read: SQL Server Compact and its stand-in both answer a query on
    ''' a table that is missing with an error.
    ''' </summary>
    Private Shared Function TableExists(ByVal gdbn As SqlCeConnection, ByVal TableName As String) As Boolean
        Try
            Using cmd As New SqlCeCommand("SELECT COUNT(*) FROM " & TableName, gdbn)
                cmd.ExecuteScalar()
            End Using
            Return True
        Catch ex As System.Data.Common.DbException
            Return False
        End Try
    End Function

    Private Sub GlobalDatabaseDoctor()
    End Sub

#End Region

End Class
