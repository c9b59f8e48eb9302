Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Text.RegularExpressions

''' <summary>
''' The connection of the Access global database and the IGlobalDatabase members that hand on to
''' its tables and adapters.
''' </summary>
Partial Public Class GlobalDatabase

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
        ' Mono has no OleDb: its constructor throws, and the finalizer of that half-made connection
        ' throws again on the finalizer thread, which ends the program. So none is made there.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then Throw New NotImplementedException("OleDb is not implemented.")
        mConnection = New OleDbConnection(mConnectionString)
        mConnection.Open()
        If mConnection.State = ConnectionState.Open Then
            Log("GDB open (OleDbConnection)")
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

    Partial Public Class LanguagesDataTable

        ''' <summary>
        ''' Which languages the user shows is kept per user in the registry, one value per IETF
        ''' tag (1 shown, 0 hidden), for all three kinds of global database.
        ''' </summary>
        Friend Shared Sub SaveSelectedRows(ByVal Rows As IEnumerable)
            Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(RegKeyGdb)
                For Each lr As IGdbLanguagesRow In Rows
                    Key.SetValue(lr.IetfLanguageTag, If(lr.Selected, 1, 0), Microsoft.Win32.RegistryValueKind.DWord)
                Next
            End Using
        End Sub

        ''' <summary>
        ''' A language with no stored value is shown. Rows that were unchanged stay unchanged, so
        ''' the flag, which is no column of the database, is never written to it.
        ''' </summary>
        Friend Shared Sub RestoreSelectedRows(ByVal Rows As IEnumerable)
            Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegKeyGdb)
                For Each lr As IGdbLanguagesRow In Rows
                    Dim Row As DataRow = DirectCast(lr, DataRow)
                    Dim WasUnchanged As Boolean = (Row.RowState = DataRowState.Unchanged)
                    lr.Selected = (Key Is Nothing) OrElse CInt(Key.GetValue(lr.IetfLanguageTag, 1)) <> 0
                    If WasUnchanged Then Row.AcceptChanges()
                Next
            End Using
        End Sub

    End Class

End Class
