' Stand-in for System.Data.SqlServerCe.SqlCeConnection (SQL Server Compact). It hands on to an
' SQLite connection: the .sdf file named by "Data Source" is an SQLite database file here.
' A database password cannot be applied (the SQLite library has no encryption) and is dropped;
' "Mode=Read..." opens the file read-only.
Namespace System.Data.SqlServerCe

    Public NotInheritable Class SqlCeConnection
        Inherits DbConnection

        Friend ReadOnly Inner As New SQLiteConnection()
        Private mConnectionString As String = ""

        Public Sub New()
            AddHandler Inner.StateChange, Sub(sender, e) OnStateChange(e)
        End Sub

        Public Sub New(connectionString As String)
            Me.New()
            Me.ConnectionString = connectionString
        End Sub

        ''' <summary>The SQL Server Compact connection string; the SQLite one is made from it.</summary>
        Public Overrides Property ConnectionString As String
            Get
                Return mConnectionString
            End Get
            Set(value As String)
                mConnectionString = If(value, "")
                Inner.ConnectionString = ToSqliteConnectionString(mConnectionString)
            End Set
        End Property

        Private Shared Function ToSqliteConnectionString(sqlCe As String) As String
            Dim source As New DbConnectionStringBuilder() With {.ConnectionString = sqlCe}
            Dim target As New SQLiteConnectionStringBuilder()
            For Each key As String In source.Keys
                Dim value = Convert.ToString(source(key), Globalization.CultureInfo.InvariantCulture)
                ' Only the data source and mode keywords carry over; any other keyword, such as a
                ' maximum database size or temp path, is dropped without an error, while SQL
                ' Server Compact would apply it.
                Select Case key.ToLowerInvariant().Replace("ssce:", "")
                    Case "data source", "datasource"
                        target.DataSource = value
                    Case "mode", "file mode"
                        ' "Read Only" sets SQLite's read-only flag, while "Read Write",
                        ' "Exclusive" and "Shared Read" leave the file writable, so the exclusive
                        ' and shared locking that SQL Server Compact gives is not enforced here.
                        If value.Trim().StartsWith("read", StringComparison.OrdinalIgnoreCase) AndAlso value.IndexOf("write", StringComparison.OrdinalIgnoreCase) < 0 Then
                            target.ReadOnly = True
                        End If
                End Select
            Next
            Return target.ConnectionString
        End Function

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Inner.FileName
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Overrides Sub Open()
            Inner.Open()
        End Sub

        Public Overrides Sub Close()
            Inner.Close()
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New NotSupportedException("A SQL Server Compact connection has one database: its file.")
        End Sub

        Public Shadows Function BeginTransaction() As SqlCeTransaction
            Return DirectCast(BeginDbTransaction(IsolationLevel.Unspecified), SqlCeTransaction)
        End Function

        Public Shadows Function BeginTransaction(isolationLevel As IsolationLevel) As SqlCeTransaction
            Return DirectCast(BeginDbTransaction(isolationLevel), SqlCeTransaction)
        End Function

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            ' SQL Server Compact starts an Unspecified transaction at ReadCommitted, but here
            ' Unspecified calls SQLite's BeginTransaction with no level, so SQLite's default level
            ' applies.
            Dim tx = If(isolationLevel = IsolationLevel.Unspecified, Inner.BeginTransaction(), Inner.BeginTransaction(isolationLevel))
            Return New SqlCeTransaction(Me, tx)
        End Function

        Public Shadows Function CreateCommand() As SqlCeCommand
            Return New SqlCeCommand() With {.Connection = Me}
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return CreateCommand()
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>Stand-in for SqlCeTransaction: an SQLite transaction on the wrapped connection.</summary>
    Public NotInheritable Class SqlCeTransaction
        Inherits DbTransaction

        Private ReadOnly mConnection As SqlCeConnection
        Friend ReadOnly Inner As SQLiteTransaction

        Friend Sub New(connection As SqlCeConnection, inner As SQLiteTransaction)
            mConnection = connection
            Me.Inner = inner
        End Sub

        Public Shadows ReadOnly Property Connection As SqlCeConnection
            Get
                Return mConnection
            End Get
        End Property

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return mConnection
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return Inner.IsolationLevel
            End Get
        End Property

        Public Overrides Sub Commit()
            Inner.Commit()
        End Sub

        Public Overrides Sub Rollback()
            Inner.Rollback()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
