Option Strict Off
Option Explicit On

Imports System.Data.SqlServerCe

''' <summary>
''' The project store in an SQL Server Compact database ({Project}_ml.sdf or _ml.mlsdf): the same
''' tables and behaviour as the XML store, read from the database when the project opens and
''' written back to it whenever the XML store would write its file.
''' </summary>
Friend Class PdbSqlCompact
    Inherits MdbTranslationStore
    Implements ITranslationStore, IProjectInfo

    ''' <summary>
    ''' The tables of the database with their columns, in the order they are read and written
    ''' (parents before children).
    ''' </summary>
    Private Shared ReadOnly TableDefinitions As String()() = {
        New String() {"Languages", "LanguageID int NOT NULL PRIMARY KEY, LanguageName nvarchar(255) NULL, IetfLanguageTag nvarchar(50) NOT NULL, ColumnNumber int NULL", "LanguageID, LanguageName, IetfLanguageTag, ColumnNumber"},
        New String() {"GeneralIds", "StringID int NOT NULL PRIMARY KEY, Comment ntext NULL, ResourceName nvarchar(255) NULL", "StringID, Comment, ResourceName"},
        New String() {"GeneralTexts", "StringID int NOT NULL, LanguageID int NOT NULL, LanguageText ntext NULL, Status tinyint NOT NULL DEFAULT 0, PRIMARY KEY (StringID, LanguageID)", "StringID, LanguageID, LanguageText, Status"},
        New String() {"Properties", "Component nvarchar(255) NOT NULL, Name nvarchar(255) NOT NULL, StringID int NULL, Selected bit NOT NULL DEFAULT 1, ResourceName nvarchar(255) NULL, Hidden bit NOT NULL DEFAULT 0, PRIMARY KEY (Component, Name)", "Component, Name, StringID, Selected, ResourceName, Hidden"},
        New String() {"GeneralAttributes", "Name nvarchar(255) NOT NULL PRIMARY KEY, TextValue ntext NULL, NumValue int NULL", "Name, TextValue, NumValue"},
        New String() {"IgnoredModules", "ModuleName nvarchar(255) NOT NULL PRIMARY KEY", "ModuleName"}}

    ''' <summary>
    ''' Set once by OpenDatabase; each save in InternalWriteXml opens a new connection with it, so
    ''' the read-only or read-write choice made at open time also applies when writing.
    ''' </summary>
    Private mConnectionString As String

    ''' <summary>
    ''' The IProjectInfo route turns on BulkUpdate and then shares OpenDatabase with the
    ''' ITranslationStore route. AdditionalInfo is the path of the database file.
    ''' </summary>
    Private Function InitForProjectInfo(ByVal Project As EnvDTE.Project, _
                                        ByVal VisStudioDTE As EnvDTE.DTE, _
                                        ByVal CreateNewStore As Boolean, _
                                        ByVal AdditionalInfo As String) As Boolean Implements IProjectInfo.InitForProject
        Dim Info As IProjectInfo = Me
        Info.BulkUpdate = True
        Return OpenDatabase(Project, AdditionalInfo)
    End Function

    Private Function InitForProject(ByVal Project As EnvDTE.Project, _
                                    ByVal VisStudioDTE As EnvDTE.DTE, _
                                    ByVal CreateNewStore As Boolean, _
                                    ByVal AdditionalInfo As String) As Boolean Implements ITranslationStore.InitForProject
        Return OpenDatabase(Project, AdditionalInfo)
    End Function

    ''' <summary>
    ''' Creates the database when it is missing (and adds it to the project), makes the tables it
    ''' lacks and reads all of them. The second call, through the other interface, finds it read.
    ''' </summary>
    Private Function OpenDatabase(ByVal Project As EnvDTE.Project, ByVal FileName As String) As Boolean
        ' Whichever interface opens the store first loads it; a later call through the other
        ' interface returns here without reading the database again.
        If Initialised Then Return True
        Try
            ' A missing database starts as an empty file so that CheckOutFile and GetAttributes
            ' have a file to act on. IsNew later decides whether the file is added to the project.
            Dim IsNew As Boolean = Not IO.File.Exists(FileName)
            If IsNew Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FileName))
                IO.File.WriteAllBytes(FileName, New Byte() {})
            End If
            CheckOutFile(FileName)
            ' The attribute is read after the checkout. It picks the connection string and whether
            ' missing tables may be created.
            Dim ReadOnlyFile As Boolean = CBool(IO.File.GetAttributes(FileName) And IO.FileAttributes.ReadOnly)
            mConnectionString = If(ReadOnlyFile, MakeReadOnlySQLCompactConnectionString(FileName), MakeSQLCompactConnectionString(FileName))
            Using Connection As New SqlCeConnection(mConnectionString)
                Connection.Open()
                For Each Definition As String() In TableDefinitions
                    ' Rows go into the in-memory DataTable of the same name. The SELECT names its
                    ' columns from Definition(2), so extra database columns are not loaded.
                    Dim Table As DataTable = Tables(Definition(0))
                    If Not ReadOnlyFile AndAlso Not TableExists(Connection, Definition(0)) Then
                        Using cmd As New SqlCeCommand("CREATE TABLE " & Definition(0) & " (" & Definition(1) & ")", Connection)
                            cmd.ExecuteNonQuery()
                        End Using
                    End If
                    Using Adapter As New SqlCeDataAdapter("SELECT " & Definition(2) & " FROM " & Definition(0), Connection)
                        Adapter.Fill(Table)
                    End Using
                Next
            End Using
            ' Marks every loaded row as unchanged, so the rows just read do not count as edits.
            AcceptChanges()
            GeneralIds.StringIDColumn.AutoIncrementStep = 1
            ' New StringIDs continue after the highest loaded ID. For example, a maximum of 41
            ' gives a seed of 42, and an empty table starts at 1.
            GeneralIds.StringIDColumn.AutoIncrementSeed = If(GeneralIds.Rows.Count = 0, 1, CLng(GeneralIds.Compute("Max(StringID)", String.Empty)) + 1)
            InitFromLoadedTables(FileName, ReadOnlyFile)
            SaveHashIfNoTranslations()
            ' Only a file created by this call is added to the project, so reopening an existing
            ' database does not add it a second time.
            If IsNew AndAlso Project IsNot Nothing Then
                Log("Adding file to project: " & FileName)
                Project.ProjectItems.AddFromFile(FileName)
            End If
            Return True
        Catch ex As Exception
            ' Any failure while creating, checking out, reading or initialising is shown to the
            ' user and reported as False.
            Using FormToShow As New frmError()
                FormToShow.ShowError(ex, "Error opening SQL Server Compact project database")
            End Using
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Existence is probed by running a query. Only a DbException counts as a missing table; other
    ''' exceptions reach the caller.
    ''' </summary>
    Private Shared Function TableExists(ByVal Connection As SqlCeConnection, ByVal TableName As String) As Boolean
        Try
            Using cmd As New SqlCeCommand("SELECT COUNT(*) FROM " & TableName, Connection)
                cmd.ExecuteScalar()
            End Using
            Return True
        Catch ex As System.Data.Common.DbException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes every table to the database in one transaction: its rows there are replaced by the
    ''' rows in memory.
    ''' </summary>
    Protected Overrides Sub InternalWriteXml()
        Try
            Using Connection As New SqlCeConnection(mConnectionString)
                Connection.Open()
                Using Transaction As SqlCeTransaction = Connection.BeginTransaction()
                    ' Tables are emptied in reverse definition order, so children go before
                    ' parents. The inserts that follow run parents first.
                    For i As Integer = TableDefinitions.Length - 1 To 0 Step -1
                        Using cmd As New SqlCeCommand("DELETE FROM " & TableDefinitions(i)(0), Connection, Transaction)
                            cmd.ExecuteNonQuery()
                        End Using
                    Next
                    For Each Definition As String() In TableDefinitions
                        ' The split depends on Definition(2) separating names with exactly ", ".
                        ' For IgnoredModules this builds "INSERT INTO IgnoredModules (ModuleName)
                        ' VALUES (@ModuleName)".
                        Dim Columns As String() = Definition(2).Split(New String() {", "}, StringSplitOptions.None)
                        Using cmd As New SqlCeCommand("INSERT INTO " & Definition(0) & " (" & Definition(2) & ") VALUES (@" & String.Join(", @", Columns) & ")", Connection, Transaction)
                            ' Select() with no filter returns the current rows, so rows deleted in
                            ' memory are not read here and are not written.
                            For Each Row As DataRow In Tables(Definition(0)).Select()
                                ' One command serves every row of the table; its parameters are
                                ' rebuilt for each row.
                                cmd.Parameters.Clear()
                                For Each Column As String In Columns
                                    cmd.Parameters.AddWithValue("@" & Column, Row(Column))
                                Next
                                cmd.ExecuteNonQuery()
                            Next
                        End Using
                    Next
                    ' The commit comes only after every delete and insert has run. An exception
                    ' before this point leaves the transaction uncommitted when it is disposed, so
                    ' the database keeps its previous contents.
                    Transaction.Commit()
                End Using
            End Using
        Catch oops As Exception
            ' A save error is shown to the user and is not passed on to the caller.
            Dim FormToShow As New frmError()
            FormToShow.ShowError(oops, "Error saving SQL Server Compact project database")
        End Try
    End Sub

End Class
