' Repairs and upgrades a translation store that is a DataSet backed either by an Access database
' over OLE DB or by an XML file. FixConstraints works on the loaded tables: it deletes rows with
' duplicate keys, creates missing Languages and GeneralIds parents for orphan texts, saves the
' changes, and then switches constraint enforcement on. CheckDatabaseVersion works directly on
' mPdbAdoNetConnection, which must be open. It first makes sure GeneralTexts has a unique
' constraint, then reads the stored version, runs in ascending order each conversion step whose
' target is above it, and finally records version 25. Most steps check the schema first, so
' running them on a database that is already converted changes nothing.
Option Explicit On

Imports System.Globalization


Partial Public Class MdbTranslationStore
    Inherits DataSet
    Implements ITranslationStore, IProjectInfo


    ''' <summary>
    ''' Adapters for GeneralIds, Languages and GeneralTexts, used by FixConstraints to write repairs
    ''' back in Access mode. ConvertDbFormat_18_to_19 replaces mAdapterGeneralTexts with a new
    ''' adapter bound to mPdbAdoNetConnection.
    ''' </summary>
    Private mAdapterGeneralIDs As MdbTranslationStoreTableAdapters.GeneralIdsTableAdapter
    Private mAdapterLanguages As MdbTranslationStoreTableAdapters.LanguagesTableAdapter
    Private mAdapterGeneralTexts As MdbTranslationStoreTableAdapters.GeneralTextsTableAdapter


    ''' <summary>
    ''' For each table the first row with a given key is kept and later rows are marked Deleted.
    ''' Each loop walks the array returned by Select(), so deleting rows does not disturb the
    ''' enumeration. The GeneralTexts pass must run before the Properties pass, because it can add
    ''' GeneralIds rows that Properties.StringID values then resolve to.
    ''' </summary>
    Private Sub FixConstraints()

        ' Despite its name, this list holds the keys already kept. A row is deleted only when its
        ' key has been seen before.
        Dim RemovedList As New List(Of Integer)

        'Look for duplicate languages and remove them
        For Each L As LanguagesRow In Languages.Select
            ' Example: LanguageIDs 5, 7, 5 in that order keep the first two rows and delete the
            ' third.
            If RemovedList.Contains(L.LanguageID) Then
                L.Delete()
            Else
                RemovedList.Add(L.LanguageID)
            End If
        Next L
        ' The list is emptied before it is reused for StringIDs; otherwise a StringID equal to an
        ' earlier LanguageID would wrongly count as a duplicate.
        RemovedList.Clear()

        'Check GeneralIds table for duplicate StringId's
        For Each G As GeneralIdsRow In GeneralIds.Select
            If RemovedList.Contains(G.StringID) Then
                G.Delete()
            Else
                RemovedList.Add(G.StringID)
            End If
        Next
        RemovedList = Nothing

        'Remove duplicates from GeneralTexts
        Dim RemovedStringList As New SortedList(Of Integer, List(Of Integer))  '<LanguageID(Integer), List<StringID>>
        ' Reading a null StringID or LanguageID through the typed row throws, so such rows are
        ' deleted. The value -1 marks that case; a row whose stored id really is -1 is skipped the
        ' same way and gets no further checks.
        For Each G As GeneralTextsRow In GeneralTexts.Select
            Dim StringId As Integer = -1, LanguageId As Integer = -1
            Try
                StringId = G.StringID
            Catch ex As Exception
                G.Delete()
                StringId = -1
            End Try
            If StringId <> -1 Then
                Try
                    LanguageId = G.LanguageID
                Catch ex As Exception
                    G.Delete()
                    LanguageId = -1
                End Try
                If LanguageId <> -1 Then
                    ' An orphan text gets a Languages row built from CultureInfo, with the current
                    ' row count as the fourth value. If the id is not a culture .NET recognises,
                    ' the constructor throws and a placeholder row with an "x-" tag is added
                    ' instead.
                    If Languages.FindByLanguageID(LanguageId) Is Nothing Then
                        'Add this language
                        Try
                            Dim li As New CultureInfo(LanguageId)
                            Languages.AddLanguagesRow(LanguageId, li.DisplayName, li.Name, Languages.Count)
                        Catch ex As Exception
                            'Add a dummy non-standard language
                            Languages.AddLanguagesRow(LanguageId, "Unknown language", "x-" & LanguageId, Languages.Count)
                        End Try
                    End If
                    ' The row adder takes two strings, so it is given empty ones; StringID is then
                    ' set to the orphan's id, and Comment and ResourceName are set to null.
                    If GeneralIds.FindByStringID(StringId) Is Nothing Then
                        'Must also create the string id for this GeneralTexts record
                        With GeneralIds.AddGeneralIdsRow("", "")
                            .StringID = StringId
                            .SetCommentNull()
                            .SetResourceNameNull()
                        End With
                    End If
                    ' Maps each LanguageID to the StringIDs already kept for it, so duplicates are
                    ' detected per pair. Example: texts (10,5), (10,7), (10,5) as (StringID,
                    ' LanguageID) keep the first two and delete the third.
                    If Not RemovedStringList.ContainsKey(LanguageId) Then
                        RemovedStringList.Add(LanguageId, New List(Of Integer))
                    End If
                    Dim LanguageIdList As List(Of Integer) = RemovedStringList(LanguageId)
                    If LanguageIdList.Contains(StringId) Then
                        G.Delete()
                    Else
                        LanguageIdList.Add(StringId)
                    End If
                    LanguageIdList = Nothing
                End If
            End If
        Next

        'Check Properties table for duplicate component & name pairs
        Dim RemovedStringList2 As New SortedList(Of String, List(Of String))  '<ComponentName(String), List<Name>>
        ' Properties rows are unique per Component plus Name. For each kept row, a StringID that
        ' points at no GeneralIds row is set to null, so the reference cannot break a constraint.
        For Each P As PropertiesRow In Properties.Select
            If Not RemovedStringList2.ContainsKey(P.Component) Then
                RemovedStringList2.Add(P.Component, New List(Of String))
            End If
            Dim NamesList As List(Of String) = RemovedStringList2(P.Component)
            If NamesList.Contains(P.Name) Then
                P.Delete()
            Else
                NamesList.Add(P.Name)
                If Not P.IsStringIDNull AndAlso GeneralIds.FindByStringID(P.StringID) Is Nothing Then P.SetStringIDNull()
            End If
            NamesList = Nothing
        Next

        'Check GeneralAttributes for duplicate attributes
        Dim RemovedList2 As New List(Of String)
        ' GeneralAttributes rows are unique by Name alone.
        For Each GA As GeneralAttributesRow In GeneralAttributes.Select
            If RemovedList2.Contains(GA.Name) Then
                GA.Delete()
            Else
                RemovedList2.Add(GA.Name)
            End If
        Next

        'Save repaired tables
        If HasChanges() Then
            ' The parent tables are written before GeneralTexts, so ids and languages added above
            ' exist before the texts that use them. Properties and GeneralAttributes are saved
            ' with short-lived adapters on the same connection, and only when those tables have
            ' changes.
            If mStorageMode = enumStorageMode.AccessDatabase Then
                mAdapterGeneralIDs.Update(Me)
                mAdapterLanguages.Update(Me)
                mAdapterGeneralTexts.Update(Me)
                If Properties.GetChanges IsNot Nothing Then
                    Using A As New MdbTranslationStoreTableAdapters.PropertiesTableAdapter
                        A.Connection = mPdbAdoNetConnection
                        A.Update(Properties)
                    End Using
                End If
                If GeneralAttributes.GetChanges IsNot Nothing Then
                    Using A As New MdbTranslationStoreTableAdapters.GeneralAttributesTableAdapter
                        A.Connection = mPdbAdoNetConnection
                        A.Update(GeneralAttributes)
                    End Using
                End If
            Else
                ' In any other storage mode the whole repaired DataSet is written out by
                ' InternalWriteXml.
                InternalWriteXml()
            End If
        End If

        ' Setting EnforceConstraints to True re-checks every constraint and throws if a violation
        ' remains. The exception is logged rather than passed on, so loading continues.
        Try
            Me.EnforceConstraints = True

        Catch ex As Exception
            'Write a log file entry to make error analysis possible should all
            'foregoing problem repair attempts be ineffective.
            Log("FAILED TO ENFORCE CONSTRAINTS IN FixConstraints()")
        End Try

    End Sub

    ''' <summary>
    ''' Must run with mPdbAdoNetConnection open. The unique-constraint check comes first, so it runs
    ''' on every call, even when the version is current.
    ''' </summary>
    Private Sub CheckDatabaseVersion()
        'Check database version
        CheckFor_UniqueLanguageString_Constraint()

        ' Stays 0 when there is no DatabaseVersion row, so every conversion step runs.
        Dim CurDbVersion As Integer = 0
        Dim S As String = "SELECT NumValue FROM GeneralAttributes WHERE NAME='DatabaseVersion'"
        Dim OleDbCommand1 As New OleDb.OleDbCommand(S, mPdbAdoNetConnection)
        Dim OleDbDataReader1 As System.Data.OleDb.OleDbDataReader
        OleDbDataReader1 = OleDbCommand1.ExecuteReader()
        If OleDbDataReader1.HasRows Then
            OleDbDataReader1.Read()
            CurDbVersion = CInt(OleDbDataReader1.Item("NumValue"))
        End If
        ' HasRows is read before Close, while the reader is still usable.
        Dim HasVersionRow As Boolean = OleDbDataReader1.HasRows
        OleDbDataReader1.Close()

        Log("Checking database version. Current version = " & CurDbVersion.ToString)

        ' Each step runs when the stored version is below its target, and the order is fixed.
        ' Example: version 18 skips everything through 17_to_18 and runs 18_to_19, 19_to_20,
        ' 20_to_21, 21_to_22, 23_to_24 and 24_to_25. Both 13_to_14 and 14_to_15 are guarded by "<
        ' 15", so a version-14 database runs 13_to_14 again; its DROP TABLE calls ignore errors.
        ' 9_to_10 reads Properties.ResourceName, so 6_to_7 must run before it.
        If CurDbVersion < 4 Then ConvertDbFormat_3_to_4()
        If CurDbVersion < 7 Then ConvertDbFormat_6_to_7()
        If CurDbVersion < 8 Then ConvertDbFormat_7_to_8()
        If CurDbVersion < 10 Then ConvertDbFormat_9_to_10()
        If CurDbVersion < 13 Then ConvertDbFormat_12_to_13()
        If CurDbVersion < 15 Then ConvertDbFormat_13_to_14()
        If CurDbVersion < 15 Then ConvertDbFormat_14_to_15()
        If CurDbVersion < 16 Then ConvertDbFormat_15_to_16()
        If CurDbVersion < 17 Then ConvertDbFormat_16_to_17()
        If CurDbVersion < 18 Then ConvertDbFormat_17_to_18()
        If CurDbVersion < 19 Then ConvertDbFormat_18_to_19()
        If CurDbVersion < 20 Then ConvertDbFormat_19_to_20()
        If CurDbVersion < 21 Then ConvertDbFormat_20_to_21()
        If CurDbVersion < 22 Then ConvertDbFormat_21_to_22()
        If CurDbVersion < 24 Then ConvertDbFormat_23_to_24()
        If CurDbVersion < 25 Then ConvertDbFormat_24_to_25()

        ' The version written after conversion. A new step needs a higher number here and its own
        ' guarded call above.
        Dim NewDbVersion As Integer = 25
        ' HasVersionRow tells whether a DatabaseVersion row already exists, so the update and insert
        ' cases never both apply. TextValue stores the same number as text.
        If HasVersionRow Then
            ' {0} appears twice, so the same number goes into both NumValue and TextValue.
            S = String.Format("UPDATE GeneralAttributes SET NumValue={0}, TextValue='{0}' WHERE NAME='DatabaseVersion'", NewDbVersion)
        Else
            S = String.Format("INSERT INTO GeneralAttributes ( Name, TextValue, NumValue ) Values ( 'DatabaseVersion', '{0}', {0} )", NewDbVersion)
        End If
        Dim OleDbCommand2 As New OleDb.OleDbCommand(S, mPdbAdoNetConnection)
        OleDbCommand2.ExecuteNonQuery()

    End Sub

#Region " Check for new constraints "

    ''' <summary>
    ''' Looks up any UNIQUE constraint on GeneralTexts. In the Table_Constraints restriction array,
    ''' position 5 is the table name and position 6 is the constraint type. Any unique constraint on
    ''' that table counts as present, not only UniqueLanguageString.
    ''' </summary>
    Private Sub CheckFor_UniqueLanguageString_Constraint()
        Dim ConstraintExists As Boolean = False
        Dim dt As DataTable = Me.mPdbAdoNetConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Table_Constraints, New Object() {Nothing, Nothing, Nothing, Nothing, Nothing, "GeneralTexts", "UNIQUE"})

        'Check for existing constraints
        If dt.Rows.Count > 0 Then
            ConstraintExists = True
        End If
        dt.Dispose()

        If ConstraintExists Then Exit Sub

        'First correct any duplicate entries in database
        '(If there is a problem here, just exit and this function will be called
        'again and again until the problem is solved)
        Dim cmd1 As OleDb.OleDbCommand
        ' Lists each (StringID, LanguageID) pair that has more than one GeneralTexts row.
        cmd1 = New OleDb.OleDbCommand("   SELECT StringID, " & _
                                      "                      LanguageID, " & _
                                      "                     Count(*) As CNT " & _
                                      "           FROM GeneralTexts " & _
                                      "          GROUP BY LanguageID, Stringid " & _
                                      "     HAVING COUNT(*) > 1 " & _
                                      "          ORDER BY COUNT(*) DESC " & _
                                      "        ", mPdbAdoNetConnection)

        Dim StringId As Integer
        Dim LanguageId As Integer
        Dim r2 As OleDb.OleDbDataReader = cmd1.ExecuteReader

        Do While r2.Read
            StringId = CInt(r2.Item("StringID"))
            LanguageId = CInt(r2.Item("LanguageID"))
            ' The ids are Integers, so concatenating them yields plain numeric SQL literals.
            cmd1 = New OleDb.OleDbCommand("SELECT * FROM GeneralTexts WHERE StringID = " & StringId & " AND LanguageID = " & LanguageId, mPdbAdoNetConnection)
            Dim da2 As New OleDb.OleDbDataAdapter(cmd1)
            Dim dt2 As New DataTable
            da2.Fill(dt2)

            If dt2.Rows.Count > 1 Then
                ' The first copy is kept in memory, every copy is deleted, and the kept row is
                ' inserted again. Only its non-null columns are named, so omitted columns take
                ' their defaults or stay null. OLE DB binds "?" placeholders by position, so the
                ' parameters are added in the same order as ColNames. Example: StringID 10,
                ' LanguageID 5, some text and a null Status give INSERT INTO GeneralTexts
                ' ([StringID], [LanguageID], [LanguageText]) VALUES (?, ?, ?).
                Dim Kept As DataRow = dt2.Rows(0)
                cmd1 = New OleDb.OleDbCommand("DELETE FROM GeneralTexts WHERE StringID = ? AND LanguageID = ?", mPdbAdoNetConnection)
                cmd1.Parameters.AddWithValue("@StringID", StringId)
                cmd1.Parameters.AddWithValue("@LanguageID", LanguageId)
                cmd1.ExecuteNonQuery()
                Dim ColNames As New List(Of String)
                Dim Marks As New List(Of String)
                cmd1 = New OleDb.OleDbCommand("", mPdbAdoNetConnection)
                For Each c As DataColumn In dt2.Columns
                    If Not IsDBNull(Kept(c)) Then
                        ColNames.Add("[" & c.ColumnName & "]")
                        Marks.Add("?")
                        cmd1.Parameters.AddWithValue("@p" & ColNames.Count.ToString, Kept(c))
                    End If
                Next
                cmd1.CommandText = "INSERT INTO GeneralTexts (" & String.Join(", ", ColNames.ToArray) & ") VALUES (" & String.Join(", ", Marks.ToArray) & ")"
                cmd1.ExecuteNonQuery()
            End If
        Loop
        r2.Close()
        r2 = Nothing
        cmd1.Dispose()
        cmd1 = Nothing

        'Then add the unique constraint
        cmd1 = New OleDb.OleDbCommand("ALTER TABLE GeneralTexts ADD Constraint UniqueLanguageString UNIQUE ( StringID, LanguageID )", mPdbAdoNetConnection)
        cmd1.ExecuteNonQuery()

    End Sub

#End Region

#Region " Convert database formats "

    ''' <summary>
    ''' In the Columns restriction array, position 2 is the table name and position 3 is the column
    ''' name. An empty result means the column is missing. The default of 1 fills existing rows,
    ''' which a NOT NULL column requires.
    ''' </summary>
    Private Sub ConvertDbFormat_3_to_4()

        Dim dt As DataTable = Me.mPdbAdoNetConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "Properties", "Selected"})
        If dt.Rows.Count = 0 Then
            Dim cmd As New OleDb.OleDbCommand("ALTER TABLE Properties ADD COLUMN Selected BIT DEFAULT 1 NOT NULL", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()
            cmd.Connection = Nothing
            cmd.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Adds a nullable ResourceName column to Properties if it is absent.
    ''' </summary>
    Private Sub ConvertDbFormat_6_to_7()

        Log("ConvertDbFormat_6_to_7")

        Dim dt As DataTable = Me.mPdbAdoNetConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "Properties", "ResourceName"})
        If dt.Rows.Count = 0 Then
            Dim cmd As New OleDb.OleDbCommand("ALTER TABLE Properties ADD COLUMN ResourceName varchar(255) NULL", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()
            cmd.Connection = Nothing
            cmd.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Adds Hidden as NOT NULL with default 0, so existing rows read as not hidden.
    ''' </summary>
    Private Sub ConvertDbFormat_7_to_8()

        Log("ConvertDbFormat_7_to_8")

        Dim dt As DataTable = Me.mPdbAdoNetConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "Properties", "Hidden"})
        If dt.Rows.Count = 0 Then
            Dim cmd As New OleDb.OleDbCommand("ALTER TABLE Properties ADD COLUMN Hidden BIT DEFAULT 0 NOT NULL", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()
            cmd.Connection = Nothing
            cmd.Dispose()
        End If

    End Sub

    Private Sub ConvertDbFormat_9_to_10()

        Log("ConvertDbFormat_9_to_10")

        Dim dt As DataTable = Me.mPdbAdoNetConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "Properties", "Name"})
        ' The column is widened to 255 by rebuilding it through a temporary column: copy out, drop
        ' the old index (errors ignored in case it is absent), drop and re-add the column, copy
        ' back, then recreate a non-unique index. Rows(0) requires the Name column to exist. The
        ' comparison relies on late binding, because Item returns Object.
        If dt.Rows(0).Item("CHARACTER_MAXIMUM_LENGTH") < 255 Then

            Dim cmd As New OleDb.OleDbCommand("ALTER TABLE Properties ADD COLUMN TempName varchar(255) NULL", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()

            cmd = New OleDb.OleDbCommand("UPDATE Properties SET TempName = Name", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()

            Try
                cmd = New OleDb.OleDbCommand("DROP INDEX Name ON Properties", mPdbAdoNetConnection)
                cmd.ExecuteNonQuery()
            Catch
            End Try

            cmd = New OleDb.OleDbCommand("ALTER TABLE Properties DROP COLUMN Name", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()

            cmd = New OleDb.OleDbCommand("ALTER TABLE Properties ADD COLUMN Name varchar(255) NULL", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()

            cmd = New OleDb.OleDbCommand("UPDATE Properties SET Name = TempName", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()

            cmd = New OleDb.OleDbCommand("ALTER TABLE Properties DROP COLUMN TempName", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()

            cmd = New OleDb.OleDbCommand("CREATE INDEX Name ON Properties(Name)", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()

        End If

        dt = Me.mPdbAdoNetConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "Properties", "ResourceName"})
        ' ResourceName is rebuilt the same way, without an index. It relies on
        ' ConvertDbFormat_6_to_7 having created the column.
        If dt.Rows(0).Item("CHARACTER_MAXIMUM_LENGTH") < 255 Then

            Dim cmd As New OleDb.OleDbCommand("ALTER TABLE Properties ADD COLUMN TempResourceName varchar(255) NULL", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()

            cmd = New OleDb.OleDbCommand("UPDATE Properties SET TempResourceName = ResourceName", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()

            cmd = New OleDb.OleDbCommand("ALTER TABLE Properties DROP COLUMN ResourceName", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()

            cmd = New OleDb.OleDbCommand("ALTER TABLE Properties ADD COLUMN ResourceName varchar(255) NULL", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()

            cmd = New OleDb.OleDbCommand("UPDATE Properties SET ResourceName = TempResourceName", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()

            cmd = New OleDb.OleDbCommand("ALTER TABLE Properties DROP COLUMN TempResourceName", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()

        End If

    End Sub

    Private Sub ConvertDbFormat_12_to_13()

        Log("ConvertDbFormat_12_to_13")

        ' The 'x-ML' default fills the new NOT NULL column for existing rows. The loop then gives
        ' each language its culture name, or a numbered private tag (x-ML1, x-ML2, ...) when the
        ' id is not a recognised culture, so that the unique index below can be built.
        Dim dt As DataTable = Me.mPdbAdoNetConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "Languages", "IetfLanguageTag"})
        If dt.Rows.Count = 0 Then

            Dim cmd As New OleDb.OleDbCommand("ALTER TABLE Languages ADD COLUMN IetfLanguageTag varchar(50) Default 'x-ML' NOT NULL", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()
            Dim NewIetf As String
            Dim NewIdCounter As Integer = 1
            Dim lid As Integer
            cmd = New OleDb.OleDbCommand("SELECT * FROM Languages", mPdbAdoNetConnection)
            Dim da As New OleDb.OleDbDataAdapter(cmd)
            Dim dt1 As New DataTable
            da.Fill(dt1)
            For Each dr As DataRow In dt1.Rows
                lid = CInt(dr.Item("LanguageID"))
                Try
                    NewIetf = New CultureInfo(lid).Name
                Catch ex As Exception
                    NewIetf = "x-ML" & NewIdCounter.ToString
                    NewIdCounter += 1
                End Try
                ' Single quotes are doubled because the tag is written into the SQL as a literal.
                cmd = New OleDb.OleDbCommand(String.Format("UPDATE Languages SET IetfLanguageTag = '{0}' WHERE LanguageID = {1}", NewIetf.Replace("'", "''"), lid), mPdbAdoNetConnection)
                cmd.ExecuteNonQuery()
            Next

            cmd = New OleDb.OleDbCommand("CREATE UNIQUE INDEX UniqueIetfLanguageTag ON Languages(IetfLanguageTag)", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()

        End If

    End Sub

    ''' <summary>
    ''' Each DROP TABLE has its own Try, so a table that is already missing does not stop the others
    ''' from being dropped.
    ''' </summary>
    Private Sub ConvertDbFormat_13_to_14()
        Log("ConvertDbFormat_13_to_14")
        Try
            Dim cmd0 As New OleDb.OleDbCommand("DROP TABLE SourceScanResults", mPdbAdoNetConnection)
            cmd0.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        Try
            Dim cmd1 As New OleDb.OleDbCommand("DROP TABLE ControlsScanResults", mPdbAdoNetConnection)
            cmd1.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        Try
            Dim cmd3 As New OleDb.OleDbCommand("DROP TABLE ToolboxBitmapCache", mPdbAdoNetConnection)
            cmd3.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        Try
            Dim cmd4 As New OleDb.OleDbCommand("DROP TABLE ComponentInfoCache", mPdbAdoNetConnection)
            cmd4.ExecuteNonQuery()
        Catch ex As Exception
        End Try

    End Sub
    Private Sub ConvertDbFormat_14_to_15()

        Log("ConvertDbFormat_14_to_15")

        ' Adds a nullable MEMO Comment column if it is absent. The two column drops that follow
        ' ignore errors, so a column that is already gone is not a problem.
        Dim dt As DataTable = Me.mPdbAdoNetConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "GeneralIds", "Comment"})
        If dt.Rows.Count = 0 Then
            Dim cmd0 As New OleDb.OleDbCommand("ALTER TABLE GeneralIds ADD COLUMN Comment MEMO NULL", mPdbAdoNetConnection)
            cmd0.ExecuteNonQuery()
        End If

        Try
            Dim cmd1 As New OleDb.OleDbCommand("ALTER TABLE GeneralIDs DROP COLUMN SourceCodeString", mPdbAdoNetConnection)
            cmd1.ExecuteNonQuery()
        Catch
        End Try
        Try
            Dim cmd3 As New OleDb.OleDbCommand("ALTER TABLE GeneralIDs DROP COLUMN DontTranslate", mPdbAdoNetConnection)
            cmd3.ExecuteNonQuery()
        Catch
        End Try

    End Sub

    Private Sub ConvertDbFormat_15_to_16()

        Log("ConvertDbFormat_15_to_16")

        ' Adds ResourceName to GeneralIds as a 255-character column with a UNIQUE constraint, but
        ' only if it is absent.
        Dim dt As DataTable = Me.mPdbAdoNetConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "GeneralIds", "ResourceName"})
        If dt.Rows.Count = 0 Then
            Dim cmd As New OleDb.OleDbCommand("ALTER TABLE GeneralIDs ADD COLUMN ResourceName Text(255) UNIQUE", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()
            cmd.Connection = Nothing
            cmd.Dispose()
        End If

    End Sub

    Private Sub ConvertDbFormat_16_to_17()

        Log("ConvertDbFormat_16_to_17")

        Dim dt As DataTable = Me.mPdbAdoNetConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "GeneralIds", "ContainsLineBreak"})
        ' This test is the reverse of the add steps: the column is dropped only when the schema
        ' query finds it.
        If dt.Rows.Count > 0 Then
            'Delete ContainsLineBreak field from GeneralIDs
            Dim cmd As New OleDb.OleDbCommand("ALTER TABLE GeneralIDs DROP COLUMN ContainsLineBreak", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()
            cmd.Connection = Nothing
            cmd.Dispose()
        End If

    End Sub

    Private Sub ConvertDbFormat_17_to_18()

        Log("ConvertDbFormat_17_to_18")

        ' Status is added as NOT NULL with default 0, so existing texts get status 0.
        Dim dt As DataTable = Me.mPdbAdoNetConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "GeneralTexts", "Status"})
        If dt.Rows.Count = 0 Then
            'Add Status field to GeneralTexts
            Dim cmd As New OleDb.OleDbCommand("ALTER TABLE GeneralTexts ADD COLUMN Status TINYINT DEFAULT 0 NOT NULL", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()
            cmd.Connection = Nothing
            cmd.Dispose()
        End If

    End Sub

    Private Sub ConvertDbFormat_18_to_19()

        Log("ConvertDbFormat_18_to_19")

        Dim dt As DataTable = Me.mPdbAdoNetConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "GeneralIds", "ContainsEscape"})
        ' The ContainsEscape column itself marks that this step is still pending. Texts are
        ' unescaped and saved before the column is dropped, so if the save fails the column
        ' remains and the step runs again on the next check.
        If dt.Rows.Count > 0 Then
            'Load all GeneralTexts that have ContainsEscape on the associated GeneralId
            Dim cmd1 As New OleDb.OleDbCommand("SELECT * FROM GeneralTexts WHERE StringID IN ( SELECT StringID FROM GeneralIDs WHERE ContainsEscape <> 0 )", mPdbAdoNetConnection)
            Dim da As New OleDb.OleDbDataAdapter(cmd1)
            Dim dt2 As New GeneralTextsDataTable
            da.Fill(dt2)

            'Unescape language text
            For Each dr As GeneralTextsRow In dt2.Rows
                ' Unescapes using the clCSharp rules. Any row with a null Status is given 0 before
                ' saving.
                dr.LanguageText = UnEscape(dr.LanguageText, enumProgrammingLanguage.clCSharp, False)
                If dr.IsStatusNull Then dr.Status = 0
            Next

            'Save modified GeneralTexts rows to database
            mAdapterGeneralTexts = New MdbTranslationStoreTableAdapters.GeneralTextsTableAdapter
            mAdapterGeneralTexts.Connection = mPdbAdoNetConnection
            mAdapterGeneralTexts.Update(dt2)

            'Delete ContainsEscape field from GeneralIDs
            Dim cmd As New OleDb.OleDbCommand("ALTER TABLE GeneralIDs DROP COLUMN ContainsEscape", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()
            cmd.Connection = Nothing
            cmd.Dispose()
        End If

    End Sub

    Private Sub ConvertDbFormat_19_to_20()
        Log("ConvertDbFormat_19_to_20")
        ' Drops AddedByUser from GeneralIDs only when the schema query finds it.
        Dim dt As DataTable = Me.mPdbAdoNetConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "GeneralIds", "AddedByUser"})
        If dt.Rows.Count > 0 Then
            'Delete AddedByUser field from GeneralIDs
            Dim cmd As New OleDb.OleDbCommand("ALTER TABLE GeneralIDs DROP COLUMN AddedByUser", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()
            cmd.Connection = Nothing
            cmd.Dispose()
        End If

    End Sub

    Private Sub ConvertDbFormat_20_to_21()
        Log("ConvertDbFormat_20_to_21")

        ' In the Tables restriction array, position 2 is the table name and position 3 is the
        ' table type. ModuleName is required and unique.
        Dim dt As DataTable = Me.mPdbAdoNetConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, "IgnoredModules", "TABLE"})
        If dt.Rows.Count = 0 Then
            'Add IgnoredModules table
            Dim cmd As New OleDb.OleDbCommand("CREATE TABLE IgnoredModules ( ModuleName TEXT(255) NOT NULL UNIQUE )", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()
        End If

    End Sub

    Private Sub ConvertDbFormat_21_to_22()

        Log("ConvertDbFormat_21_to_22")

        'Update Languages table, assign IETF Language names to previous ".Net culture Ids" 

        'First make sure sure that all languages have a valid IETF language tag and that all 
        'recognized .Net cultureids are linked to the correct IETF language tag
        Dim NewIetf As String
        Dim NewIdCounter As Integer = 1
        Dim lid As Integer
        Dim cmd As New OleDb.OleDbCommand("SELECT * FROM Languages", mPdbAdoNetConnection)
        Dim da As New OleDb.OleDbDataAdapter(cmd)
        Dim dt1 As New DataTable
        da.Fill(dt1)
        ' Only languages whose IetfLanguageTag is null get a new tag, built the same way as in
        ' ConvertDbFormat_12_to_13 with the counter starting at 1 again.
        For Each dr As DataRow In dt1.Rows
            If IsDBNull(dr.Item("IetfLanguageTag")) Then
                lid = CInt(dr.Item("LanguageID"))
                Try
                    NewIetf = New CultureInfo(lid).Name
                Catch ex As Exception
                    NewIetf = "x-ML" & NewIdCounter.ToString
                    NewIdCounter += 1
                End Try
                cmd = New OleDb.OleDbCommand(String.Format("UPDATE Languages SET IetfLanguageTag = '{0}' WHERE LanguageID = {1}", NewIetf.Replace("'", "''"), lid), mPdbAdoNetConnection)
                cmd.ExecuteNonQuery()
            End If
        Next

        'Check for index on IetfLanguageTag
        Dim dt As DataTable = Me.mPdbAdoNetConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Constraint_Column_Usage, New Object() {Nothing, Nothing, "Languages", "IetfLanguageTag", Nothing, Nothing, "UniqueIetfLanguageTag"})
        If dt.Rows.Count = 0 Then
            'Create unique index on IetfLanguageTag
            cmd = New OleDb.OleDbCommand("CREATE UNIQUE INDEX UniqueIetfLanguageTag ON Languages(IetfLanguageTag)", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()
        End If

    End Sub

    Private Sub ConvertDbFormat_23_to_24()

        Log("ConvertDbFormat_23_to_24")
        Dim dt As DataTable = Me.mPdbAdoNetConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "Languages", "ColumnNumber"})
        If dt.Rows.Count = 0 Then

            'Add ColumnNumber Column
            Dim cmd As New OleDb.OleDbCommand("ALTER TABLE Languages ADD COLUMN ColumnNumber INTEGER", mPdbAdoNetConnection)
            cmd.ExecuteNonQuery()
            cmd.Connection = Nothing
            cmd.Dispose()

        End If

    End Sub

    Private Sub ConvertDbFormat_24_to_25()

        Log("ConvertDbFormat_24_to_25")

        Dim cmd As OleDb.OleDbCommand

        ' This step has no schema check; it runs every time the stored version is below 25 and
        ' sets Component to a 255-character text column.
        cmd = New OleDb.OleDbCommand("ALTER TABLE Properties ALTER COLUMN Component Text(255)", mPdbAdoNetConnection)
        cmd.ExecuteNonQuery()
        cmd.Connection = Nothing
        cmd.Dispose()
        cmd = Nothing

    End Sub

#End Region

End Class
