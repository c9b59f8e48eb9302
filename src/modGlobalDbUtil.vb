Imports VB = Microsoft.VisualBasic
Imports System.Web.HttpUtility
Imports System.IO
Imports System.Globalization
Imports Microsoft.VisualStudio.Shell.Interop
''' <summary>
''' Opens the shared global database connection held in gdb according to the configured connection
''' mode, and provides two string helpers used for captions. OpenGlobalDatabaseConnection first
''' validates the selected mode's file name or connection string and builds a connection string. It
''' then keeps gdb if its connection string is unchanged, or closes it and opens a new provider
''' object for the mode. Every failure shows a message and leaves gdb as Nothing, so callers test
''' gdb rather than catch exceptions. TrimAndRemoveDoubleSpaces normalizes text for comparison, and
''' InsertAccelerator adds an ampersand accelerator marker at a given position.
''' </summary>
Module modGlobalDbUtil

    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     Connect to the global database
    ''' </summary>
    '''--------------------------------------------------------------------------
    Friend Sub OpenGlobalDatabaseConnection()
        ' Any exception, including one from creating a provider or from Open, is caught at the
        ' bottom, which clears gdb and shows an error form, so nothing propagates to the caller.
        Try
            Dim ConnectionString As String = Nothing
            Dim AccessFilename As String
            ' CanProceed stays False unless the selected mode's input passes validation; a mode
            ' matching no Case also leaves it False and so reaches the branch that closes and
            ' clears gdb.
            Dim CanProceed As Boolean = False

            Select Case AddInSettings.GlobalDBConnectionMode


                Case clsAddInSettings.enumGbdConnectionMode.Access

                    Log("modGlobalDbUtil.OpenGlobalDatabaseConnection - Access Database")
                    AccessFilename = AddInSettings.GlobalDBAccessFileName

                    ' An empty name is rejected before File.Exists so the user gets a specific
                    ' message; both rejection paths leave CanProceed False and ConnectionString
                    ' Nothing.
                    If AccessFilename.Length = 0 Then
                        ' No filename specified.
                        clsMessage.ShowMessage(ml_string(955, "Cannot open global database.") & vbNewLine & ml_string(958, "Database is configured to use an Access database (.mdb) file.") & vbNewLine & ml_string(959, "The filename is empty."), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                    ElseIf System.IO.File.Exists(AccessFilename) Then
                        CanProceed = True
                        ConnectionString = MakeAccessConnectionString(AccessFilename)

                    Else
                        ' File does not exist.
                        clsMessage.ShowMessage(ml_string(955, "Cannot open global database.") & vbNewLine & ml_string(960, "Database is configured to use the Access database file:") & vbNewLine & AccessFilename & vbNewLine & ml_string(961, "The file does not exist."), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    End If


                Case clsAddInSettings.enumGbdConnectionMode.ConnectionString

                    Log("modGlobalDbUtil.OpenGlobalDatabaseConnection - Connection String")
                    ConnectionString = AddInSettings.GlobalDBConnectString

                    ' Only emptiness is checked here; a malformed string is detected later, when
                    ' Open does not leave the connection in the Open state.
                    If ConnectionString.Length > 0 Then
                        CanProceed = True
                    Else
                        ' Empty connection string.
                        clsMessage.ShowMessage(ml_string(955, "Cannot open global database.") & vbNewLine & ml_string(956, "Database is configured to use a connection string.") & vbNewLine & ml_string(957, "The connection string is empty."), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    End If


                Case clsAddInSettings.enumGbdConnectionMode.SQLServerCompact
                    Log("modGlobalDbUtil.OpenGlobalDatabaseConnection - SQL Server Compact")
                    ' The AccessFilename variable is reused here for the SQL Server Compact file
                    ' path.
                    AccessFilename = AddInSettings.GlobalDBSQLCompactFileName

                    If AccessFilename.Length = 0 Then
                        ' No filename specified.
                        clsMessage.ShowMessage(ml_string(955, "Cannot open global database.") & vbNewLine & ml_string(1250, "Database is configured to use an SQL Server Compact file (.sdf).") & vbNewLine & ml_string(959, "The filename is empty."), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                    ElseIf System.IO.File.Exists(AccessFilename) Then
                        CanProceed = True
                        ConnectionString = MakeSQLCompactConnectionString(AccessFilename)

                    Else
                        ' File does not exist.
                        clsMessage.ShowMessage(ml_string(955, "Cannot open global database.") & vbNewLine & ml_string(1249, "Database is configured to use the SQL Server Compact file:") & vbNewLine & AccessFilename & vbNewLine & ml_string(961, "The file does not exist."), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    End If

                Case clsAddInSettings.enumGbdConnectionMode.SQLite
                    Log("modGlobalDbUtil.OpenGlobalDatabaseConnection - SQLite")
                    ' The same variable now holds the SQLite file path, validated exactly as in
                    ' the two file-based modes above.
                    AccessFilename = AddInSettings.GlobalDBSQLiteFileName

                    If AccessFilename.Length = 0 Then
                        ' No filename specified.
                        clsMessage.ShowMessage(ml_string(955, "Cannot open global database.") & vbNewLine & ml_string(3701, "Database is configured to use an SQLite file (.sdf).") & vbNewLine & ml_string(959, "The filename is empty."), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                    ElseIf System.IO.File.Exists(AccessFilename) Then
                        CanProceed = True
                        ConnectionString = MakeSQLiteConnectionString(AccessFilename)

                    Else
                        ' File does not exist.
                        clsMessage.ShowMessage(ml_string(955, "Cannot open global database.") & vbNewLine & ml_string(3702, "Database is configured to use the SQLite file:") & vbNewLine & AccessFilename & vbNewLine & ml_string(961, "The file does not exist."), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    End If

            End Select

            If CanProceed Then

                ' Close database if it is open with different connectionstring
                If (Not gdb Is Nothing AndAlso gdb.ConnectionString <> ConnectionString) Then
                    gdb.Close()
                    gdb = Nothing
                End If


                If (gdb Is Nothing) Then

                    ' The mode is read from settings again to pick the provider. Access and
                    ' ConnectionString share GlobalDatabase, while the other two modes have their
                    ' own classes. Every branch assigns gdb and opens it with the same connection
                    ' string built above.
                    Select Case AddInSettings.GlobalDBConnectionMode

                        Case clsAddInSettings.enumGbdConnectionMode.Access, clsAddInSettings.enumGbdConnectionMode.ConnectionString
                            Log("modGlobalDbUtil.OpenGlobalDatabaseConnection - before new GlobalDatabase")
                            gdb = New GlobalDatabase()
                            Log("modGlobalDbUtil.OpenGlobalDatabaseConnection - before GlobalDatabase.Open")
                            gdb.Open(ConnectionString)
                            Log("modGlobalDbUtil.OpenGlobalDatabaseConnection - after GlobalDatabase.Open")

                        Case clsAddInSettings.enumGbdConnectionMode.SQLServerCompact
                            Log("modGlobalDbUtil.OpenGlobalDatabaseConnection - before new GdbSqlCompact")
                            gdb = New GdbSqlCompact()
                            Log("modGlobalDbUtil.OpenGlobalDatabaseConnection - before GdbSqlCompact.Open")
                            gdb.Open(ConnectionString)
                            Log("modGlobalDbUtil.OpenGlobalDatabaseConnection - after GdbSqlCompact.Open")

                        Case clsAddInSettings.enumGbdConnectionMode.SQLite
                            Log("modGlobalDbUtil.OpenGlobalDatabaseConnection - before new GdbSqlite")
                            gdb = New GdbSqlite()
                            Log("modGlobalDbUtil.OpenGlobalDatabaseConnection - before GdbSqlite.Open")
                            gdb.Open(ConnectionString)
                            Log("modGlobalDbUtil.OpenGlobalDatabaseConnection - after GdbSqlite.Open")


                    End Select

                End If


                ' Success is judged by State rather than by Open returning normally, so a kept
                ' connection that is no longer open also counts as a failure and gets dropped.
                If (Not gdb Is Nothing AndAlso gdb.State = ConnectionState.Open) Then
                    ' Success.

                Else
                    ' Error.
                    gdb = Nothing
                    ' The failure message repeats the configured file or string and the connection
                    ' string actually used, so the user can see which part of the settings to
                    ' correct.
                    Select Case AddInSettings.GlobalDBConnectionMode

                        Case clsAddInSettings.enumGbdConnectionMode.Access
                            clsMessage.ShowMessage(ml_string(962, "Failed to open global database.") & vbNewLine & ml_string(960, "Database is configured to use the Access database file:") & vbNewLine & AddInSettings.GlobalDBAccessFileName & vbNewLine & ml_string(964, "The connection string used was:") & vbNewLine & ConnectionString, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                        Case clsAddInSettings.enumGbdConnectionMode.ConnectionString
                            clsMessage.ShowMessage(ml_string(962, "Failed to open global database.") & vbNewLine & ml_string(963, "Database is configured to use the connection string:") & vbNewLine & ConnectionString, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                        Case clsAddInSettings.enumGbdConnectionMode.SQLServerCompact
                            clsMessage.ShowMessage(ml_string(962, "Failed to open global database.") & vbNewLine & ml_string(1249, "Database is configured to use the SQL Server Compact file:") & vbNewLine & AddInSettings.GlobalDBSQLCompactFileName & vbNewLine & ml_string(964, "The connection string used was:") & vbNewLine & ConnectionString, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                        Case clsAddInSettings.enumGbdConnectionMode.SQLite
                            clsMessage.ShowMessage(ml_string(962, "Failed to open global database.") & vbNewLine & ml_string(3702, "Database is configured to use the SQLite file:") & vbNewLine & AddInSettings.GlobalDBSQLiteFileName & vbNewLine & ml_string(964, "The connection string used was:") & vbNewLine & ConnectionString, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                    End Select
                End If


            Else

                ' Invalid settings also tear down any earlier connection, so gdb never keeps
                ' pointing at a database from previous settings after validation fails.
                If (Not gdb Is Nothing) Then
                    gdb.Close()
                End If
                gdb = Nothing

            End If

        Catch ex As Exception
            ' Clearing gdb before showing the error form keeps the rule that a failed open leaves
            ' no half-built connection behind.
            gdb = Nothing
            Dim frm As frmError = New frmError
            frm.ShowError(ex, "Unhandled error")

        End Try
    End Sub 'OpenGlobalDatabaseConnection

    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     Makes lookupable strings
    ''' </summary>
    ''' <param name="Text">The text.</param>
    ''' <param name="ci">The culture info.</param>
    ''' <returns>The normalized text.</returns>
    '''--------------------------------------------------------------------------
    Friend Function TrimAndRemoveDoubleSpaces(ByVal Text As String, ci As CultureInfo) As String
        ' Without a culture the current culture's lowercasing is used; passing one makes results
        ' independent of the user's locale.
        If (ci Is Nothing) Then
            Text = Text.ToLower()
        Else
            Text = Text.ToLower(ci)

        End If

        ' Removing every ampersand lets a caption with an accelerator marker match its plain form:
        ' "&Open  File" is lowered to "&open  file", becomes "open  file", and the loop below
        ' makes it "open file".
        Text = Text.Replace("&", "")
        ' The CR+LF pair is replaced before the lone CR and LF, so each line break first becomes
        ' one space; the loop below collapses any runs that remain.
        Text = Text.Replace(vbNewLine, " ")
        Text = Text.Replace(vbCr, " ")
        Text = Text.Replace(vbLf, " ")
        Text = Text.Replace(vbTab, " ")
        Text = Text.Trim()

        Dim LastLen As Integer
        Dim Len As Integer
        Len = Text.Length
        ' Each pass replaces non-overlapping pairs of spaces, so long runs need several passes,
        ' and the loop stops on the first pass that does not shorten the text. Five spaces become
        ' three, then two, then one; the fourth pass leaves the length unchanged and ends the
        ' loop.
        Do
            LastLen = Len
            Text = Text.Replace("  ", " ")
            Len = Text.Length
        Loop Until (Len >= LastLen)

        Return Text

    End Function 'TrimAndRemoveDoubleSpaces


    ''' <summary>
    ''' Out-of-range positions return the string unchanged, including AccPos equal to the length, so
    ''' no trailing marker is ever added. Valid positions put "&amp;" before the character at
    ''' AccPos: ("Open", 0) gives "&amp;Open" and ("Open", 2) gives "Op&amp;en".
    ''' </summary>
    Friend Function InsertAccelerator(ByVal BaseString As String, ByVal AccPos As Integer) As String
        Dim NewString As String

        If (AccPos < 0) Then
            NewString = BaseString
        ElseIf (AccPos >= BaseString.Length) Then
            NewString = BaseString
        Else
            NewString = BaseString.Substring(0, AccPos) & "&" & BaseString.Substring(AccPos)
        End If

        Return NewString
    End Function

End Module 'modGlobalDbUtil
