' Stand-in for System.Data.SqlServerCe.SqlCeCommand (SQL Server Compact). It hands on to an SQLite
' command; "@@IDENTITY" in the SQL becomes SQLite's "last_insert_rowid()".
Imports System.Text.RegularExpressions

Namespace System.Data.SqlServerCe

    Public NotInheritable Class SqlCeCommand
        Inherits DbCommand

        Friend ReadOnly Inner As New SQLiteCommand()
        Private mCommandText As String = ""
        Private mConnection As SqlCeConnection
        Private mTransaction As SqlCeTransaction
        Private ReadOnly mParameters As New SqlCeParameterCollection()

        Public Sub New()
        End Sub

        Public Sub New(commandText As String)
            Me.CommandText = commandText
        End Sub

        Public Sub New(commandText As String, connection As SqlCeConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        Public Sub New(commandText As String, connection As SqlCeConnection, transaction As SqlCeTransaction)
            Me.New(commandText, connection)
            Me.Transaction = transaction
        End Sub

        ''' <summary>The SQL as given; SQLite runs it with @@IDENTITY replaced.</summary>
        Public Overrides Property CommandText As String
            Get
                Return mCommandText
            End Get
            Set(value As String)
                mCommandText = If(value, "")
                ' The swap is plain text matching that ignores case, so it also changes @@IDENTITY
                ' inside string literals, where SQL Server Compact would see ordinary text; the \b
                ' leaves longer names such as @@IDENTITYX as they are.
                Inner.CommandText = Regex.Replace(mCommandText, "@@IDENTITY\b", "last_insert_rowid()", RegexOptions.IgnoreCase)
            End Set
        End Property

        Public Overrides Property CommandTimeout As Integer
            Get
                Return Inner.CommandTimeout
            End Get
            Set(value As Integer)
                Inner.CommandTimeout = value
            End Set
        End Property

        ''' <summary>
        ''' SQL Server Compact also accepts CommandType.TableDirect; this stub only passes the value
        ''' on to the SQLite command and adds no table-direct handling of its own.
        ''' </summary>
        Public Overrides Property CommandType As CommandType
            Get
                Return Inner.CommandType
            End Get
            Set(value As CommandType)
                Inner.CommandType = value
            End Set
        End Property

        Public Shadows Property Connection As SqlCeConnection
            Get
                Return mConnection
            End Get
            Set(value As SqlCeConnection)
                mConnection = value
                Inner.Connection = If(value Is Nothing, Nothing, value.Inner)
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return mConnection
            End Get
            Set(value As DbConnection)
                Connection = DirectCast(value, SqlCeConnection)
            End Set
        End Property

        Public Shadows Property Transaction As SqlCeTransaction
            Get
                Return mTransaction
            End Get
            Set(value As SqlCeTransaction)
                mTransaction = value
                Inner.Transaction = If(value Is Nothing, Nothing, value.Inner)
            End Set
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return mTransaction
            End Get
            Set(value As DbTransaction)
                Transaction = DirectCast(value, SqlCeTransaction)
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As SqlCeParameterCollection
            Get
                Return mParameters
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return mParameters
            End Get
        End Property

        Public Overrides Property DesignTimeVisible As Boolean

        Public Overrides Property UpdatedRowSource As UpdateRowSource
            Get
                Return Inner.UpdatedRowSource
            End Get
            Set(value As UpdateRowSource)
                Inner.UpdatedRowSource = value
            End Set
        End Property

        Public Shadows Function CreateParameter() As SqlCeParameter
            Return New SqlCeParameter()
        End Function

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return CreateParameter()
        End Function

        ''' <summary>Hands the parameters, as they are now, to the SQLite command.</summary>
        Private Sub PassParameters()
            Inner.Parameters.Clear()
            For Each p As SqlCeParameter In mParameters
                Inner.Parameters.Add(p.Inner)
            Next
        End Sub

        Public Overrides Function ExecuteNonQuery() As Integer
            PassParameters()
            Return Inner.ExecuteNonQuery()
        End Function

        Public Overrides Function ExecuteScalar() As Object
            PassParameters()
            Return Inner.ExecuteScalar()
        End Function

        Public Shadows Function ExecuteReader() As SqlCeDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(behavior As CommandBehavior) As SqlCeDataReader
            PassParameters()
            Return New SqlCeDataReader(Inner.ExecuteReader(behavior))
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return ExecuteReader(behavior)
        End Function

        Public Overrides Sub Prepare()
            PassParameters()
            Inner.Prepare()
        End Sub

        Public Overrides Sub Cancel()
            Inner.Cancel()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
