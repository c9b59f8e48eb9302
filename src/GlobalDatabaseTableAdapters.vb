Option Strict Off
Option Explicit On

' The table adapters of the global translation database in Access, through OleDb.

Namespace GlobalDatabaseTableAdapters

    <Global.System.ComponentModel.DesignerCategoryAttribute("code"),
     Global.System.ComponentModel.ToolboxItem(True),
     Global.System.ComponentModel.DataObjectAttribute(True)>
    Partial Public Class LanguagesTableAdapter
        Inherits Global.System.ComponentModel.Component

        ''' <summary>
        ''' Built on first use of Adapter by InitAdapter. It holds the column mapping and the
        ''' delete, insert and update commands that the Update overloads use. Fill swaps the select
        ''' command in on each call.
        ''' </summary>
        Private WithEvents _adapter As Global.System.Data.OleDb.OleDbDataAdapter
        ''' <summary>
        ''' InitConnection creates this on the first read of Connection, and every command in this
        ''' class is bound to it when built. Replacing it through the Connection setter rebinds
        ''' existing commands; assigning the field directly would not.
        ''' </summary>
        Private _connection As Global.System.Data.OleDb.OleDbConnection
        ''' <summary>
        ''' Only stored here; the Transaction setter copies it onto every query and write command.
        ''' </summary>
        Private _transaction As Global.System.Data.OleDb.OleDbTransaction
        ''' <summary>
        ''' Index 0 lists every language in display order; index 1 reads the highest LanguageID.
        ''' </summary>
        Private _commandCollection() As Global.System.Data.OleDb.OleDbCommand
        ''' <summary>
        ''' Read by Fill to decide whether the target table is cleared first.
        ''' </summary>
        Private _clearBeforeFill As Boolean

        Public Sub New()
            MyBase.New()
            ' By default each Fill replaces the table's rows rather than appending to them.
            Me.ClearBeforeFill = True
        End Sub

        Protected Friend ReadOnly Property Adapter() As Global.System.Data.OleDb.OleDbDataAdapter
            Get
                ' Lazy creation means the delete, insert and update commands are only built once
                ' something reads Adapter.
                If (Me._adapter Is Nothing) Then Me.InitAdapter()
                Return Me._adapter
            End Get
        End Property

        Friend Property Connection() As Global.System.Data.OleDb.OleDbConnection
            Get
                ' The first read creates the connection, so InitAdapter and InitCommandCollection
                ' can bind their commands to it.
                If (Me._connection Is Nothing) Then Me.InitConnection()
                Return Me._connection
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbConnection)
                ' The field is set first because reading Adapter or CommandCollection below may
                ' build those objects for the first time. Their Init methods read Connection, so
                ' commands built now already get the new value, and the lines after this just
                ' repoint any that existed before.
                Me._connection = value
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Connection = value
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Connection = value
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Connection = value
                ' Runs i from 0 to Length minus 1. With the two commands built here, that is i = 0
                ' and i = 1.
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    If (Not (Me.CommandCollection(i)) Is Nothing) Then Me.CommandCollection(i).Connection = value
                Next
            End Set
        End Property

        Friend Property Transaction() As Global.System.Data.OleDb.OleDbTransaction
            Get
                Return Me._transaction
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbTransaction)
                ' OleDb refuses to run a command on a connection that has a pending local
                ' transaction unless the command carries it. So the value is pushed to every query
                ' here and to the adapter's write commands below.
                Me._transaction = value
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    ' Reading CommandCollection builds the queries if needed, so they hold the
                    ' transaction even before the first Fill.
                    Me.CommandCollection(i).Transaction = Me._transaction
                Next
                ' Setting the transaction on the write commands makes Update run inside the same
                ' transaction as the queries.
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Transaction = Me._transaction
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Transaction = Me._transaction
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Transaction = Me._transaction
            End Set
        End Property

        Protected ReadOnly Property CommandCollection() As Global.System.Data.OleDb.OleDbCommand()
            Get
                If (Me._commandCollection Is Nothing) Then Me.InitCommandCollection()
                Return Me._commandCollection
            End Get
        End Property

        ''' <summary>
        ''' Controls only the Fill method; GetMaxLanguageID and the Update overloads ignore it.
        ''' </summary>
        Public Property ClearBeforeFill() As Boolean
            Get
                Return Me._clearBeforeFill
            End Get
            Set(ByVal value As Boolean)
                Me._clearBeforeFill = value
            End Set
        End Property

        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.OleDb.OleDbDataAdapter()
            Dim tableMapping As New Global.System.Data.Common.DataTableMapping()
            ' The result set arrives as "Table" and is mapped onto the Languages data table. The
            ' names in the data set match the database column names one to one.
            tableMapping.SourceTable = "Table"
            tableMapping.DataSetTable = "Languages"
            tableMapping.ColumnMappings.Add("LanguageID", "LanguageID")
            tableMapping.ColumnMappings.Add("LanguageName", "LanguageName")
            tableMapping.ColumnMappings.Add("NeutralID", "NeutralID")
            tableMapping.ColumnMappings.Add("ColumnNumber", "ColumnNumber")
            tableMapping.ColumnMappings.Add("PreferredFont", "PreferredFont")
            tableMapping.ColumnMappings.Add("PreferredSize", "PreferredSize")
            tableMapping.ColumnMappings.Add("IetfLanguageTag", "IetfLanguageTag")
            Me._adapter.TableMappings.Add(tableMapping)
            ' The adapter runs this for each row whose RowState is Deleted when Update is called.
            Me._adapter.DeleteCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.DeleteCommand.Connection = Me.Connection
            Me._adapter.DeleteCommand.CommandText = "DELETE FROM Languages WHERE LanguageID = ?"
            ' The key is read from the row's Original version. A row whose LanguageID was edited
            ' in memory is still deleted by the value it was loaded with. OleDb binds ? markers by
            ' position, so parameter order must match marker order; the names are only labels.
            Me._adapter.DeleteCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_LanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageID", Global.System.Data.DataRowVersion.Original, False, Nothing))
            Me._adapter.InsertCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.InsertCommand.Connection = Me.Connection
            ' The row's own LanguageID is written, so the stored key is whatever the new row
            ' holds. GetMaxLanguageID returns the current highest value.
            Me._adapter.InsertCommand.CommandText = "INSERT INTO Languages (LanguageID, LanguageName, NeutralID, ColumnNumber, PreferredFont, PreferredSize, IetfLanguageTag) VALUES (?, ?, ?, ?, ?, ?, ?)"
            ' The seven parameters follow the column order of the INSERT. Each reads the Current
            ' version of its source column, with Integer for numbers and WChar for text.
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageID", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageName", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageName", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("NeutralID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "NeutralID", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("ColumnNumber", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "ColumnNumber", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("PreferredFont", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "PreferredFont", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("PreferredSize", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "PreferredSize", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("IetfLanguageTag", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "IetfLanguageTag", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.UpdateCommand.Connection = Me.Connection
            ' LanguageID is not in the SET list. Changing it in a row therefore never reaches the
            ' database, and the WHERE still finds the row by its original key. Only the key is
            ' compared, so the other six columns in the database are overwritten with the row's
            ' current values.
            Me._adapter.UpdateCommand.CommandText = "UPDATE Languages SET LanguageName = ?, NeutralID = ?, ColumnNumber = ?, PreferredFont = ?, PreferredSize = ?, IetfLanguageTag = ? WHERE LanguageID = ?"
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageName", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageName", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("NeutralID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "NeutralID", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("ColumnNumber", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "ColumnNumber", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("PreferredFont", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "PreferredFont", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("PreferredSize", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "PreferredSize", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("IetfLanguageTag", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "IetfLanguageTag", Global.System.Data.DataRowVersion.Current, False, Nothing))
            ' This parameter is added last because its ? is the last marker in the SQL.
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_LanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageID", Global.System.Data.DataRowVersion.Original, False, Nothing))
        End Sub

        Private Sub InitConnection()
            Me._connection = New Global.System.Data.OleDb.OleDbConnection()
            ' Every command in the class is bound to this object unless the Connection setter
            ' later supplies another one.
            Me._connection.ConnectionString = ""
        End Sub

        Private Sub InitCommandCollection()
            ' Upper bound 1 gives two commands, at indices 0 and 1.
            Me._commandCollection = New Global.System.Data.OleDb.OleDbCommand(1) {}
            Me._commandCollection(0) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(0).Connection = Me.Connection
            ' Rows are sorted by ColumnNumber, with LanguageID breaking ties, so languages that
            ' share a ColumnNumber always load in the same order.
            Me._commandCollection(0).CommandText = "SELECT LanguageID, LanguageName, NeutralID, ColumnNumber, PreferredFont, PreferredSize, IetfLanguageTag FROM Languages ORDER BY ColumnNumber, LanguageID"
            Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(1) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(1).Connection = Me.Connection
            ' On an empty Languages table, MAX yields NULL. GetMaxLanguageID turns that into an
            ' empty Nullable.
            Me._commandCollection(1).CommandText = "SELECT MAX(LanguageID) FROM Languages"
            Me._commandCollection(1).CommandType = Global.System.Data.CommandType.Text
        End Sub

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, True)>
        Public Overridable Overloads Function Fill(ByVal dataTable As GlobalDatabase.LanguagesDataTable) As Integer
            ' Fill uses the unfiltered, ordered query, which takes no parameters.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(0)

            ' The adapter has no fixed select command; each fill method installs its own query
            ' just before filling.
            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            ' The adapter opens a closed connection for the query, restores it afterwards, and
            ' returns the number of rows it loaded.
            Return Me.Adapter.Fill(dataTable)
        End Function

        Public Overridable Overloads Function GetMaxLanguageID() As Global.System.Nullable(Of Integer)
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(1)

            ' The state is saved so the Finally block can restore it. A connection the caller
            ' opened stays open after the call; one opened here is closed again.
            Dim previousConnectionState As Global.System.Data.ConnectionState = cmd.Connection.State
            ' ConnectionState is a flags enum, so the Open bit is tested rather than compared for
            ' equality. A state such as Open Or Fetching still counts as open and is not reopened.
            If ((cmd.Connection.State And Global.System.Data.ConnectionState.Open) <> Global.System.Data.ConnectionState.Open) Then cmd.Connection.Open()
            Dim returnValue As Object
            Try
                ' ExecuteScalar returns the first column of the first row, or Nothing when the
                ' query returns no rows.
                returnValue = cmd.ExecuteScalar()
            Finally
                ' Closing only when the connection started out Closed lets a caller hold one
                ' connection open across several calls, for example within a transaction.
                If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then cmd.Connection.Close()
            End Try
            ' Both Nothing and DBNull become a Nullable without a value. Example: an empty
            ' Languages table gives DBNull, so HasValue is False; a highest LanguageID of 12 gives
            ' a Nullable holding 12.
            If ((returnValue Is Nothing) OrElse (returnValue.GetType() Is GetType(Global.System.DBNull))) Then
                Return New Global.System.Nullable(Of Integer)()
            Else
                Return New Global.System.Nullable(Of Integer)(CType(returnValue, Integer))
            End If
        End Function

        ''' <summary>
        ''' The adapter sends each Added row through InsertCommand, each Modified row through
        ''' UpdateCommand and each Deleted row through DeleteCommand. Unchanged rows are skipped. It
        ''' returns the number of rows written, and an update or delete that affects no row raises
        ''' DBConcurrencyException.
        ''' </summary>
        Public Overridable Overloads Function Update(ByVal dataTable As GlobalDatabase.LanguagesDataTable) As Integer
            Return Me.Adapter.Update(dataTable)
        End Function

        Public Overridable Overloads Function Update(ByVal dataSet As GlobalDatabase) As Integer
            ' Only the data table named Languages inside the data set is written; other tables in
            ' it are left alone.
            Return Me.Adapter.Update(dataSet, "Languages")
        End Function

        Public Overridable Overloads Function Update(ByVal dataRow As Global.System.Data.DataRow) As Integer
            ' A single row is wrapped in a one-element array so the array overload of the adapter
            ' handles it. The row's RowState chooses which command runs.
            Return Me.Adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function

        Public Overridable Overloads Function Update(ByVal dataRows() As Global.System.Data.DataRow) As Integer
            ' The parameters read columns such as LanguageName and NeutralID from each row, so
            ' every row passed must have the Languages columns.
            Return Me.Adapter.Update(dataRows)
        End Function
    End Class

    <Global.System.ComponentModel.DesignerCategoryAttribute("code"),
     Global.System.ComponentModel.ToolboxItem(True),
     Global.System.ComponentModel.DataObjectAttribute(True)>
    Partial Public Class GeneralTextsTableAdapter
        Inherits Global.System.ComponentModel.Component

        ''' <summary>
        ''' Built lazily by InitAdapter. It carries the mapping and the write commands used by the
        ''' Update overloads; each fill method sets its select command.
        ''' </summary>
        Private WithEvents _adapter As Global.System.Data.OleDb.OleDbDataAdapter
        ''' <summary>
        ''' Created by InitConnection on first read. All thirteen queries and the three write
        ''' commands are bound to this one connection.
        ''' </summary>
        Private _connection As Global.System.Data.OleDb.OleDbConnection
        ''' <summary>
        ''' Copied onto every command by the Transaction setter; nothing else in the class reads it.
        ''' </summary>
        Private _transaction As Global.System.Data.OleDb.OleDbTransaction
        ''' <summary>
        ''' Thirteen commands: index 0 reads all rows, indices 1 to 10 filter or count, index 11
        ''' reads the highest TextID, and index 12 deletes by TextID.
        ''' </summary>
        Private _commandCollection() As Global.System.Data.OleDb.OleDbCommand
        ''' <summary>
        ''' Consulted by the fill methods; the GetData methods always start from a new table and
        ''' ignore it.
        ''' </summary>
        Private _clearBeforeFill As Boolean

        Public Sub New()
            MyBase.New()
            ' Each fill method clears the target table first unless a caller turns this off.
            Me.ClearBeforeFill = True
        End Sub

        Protected Friend ReadOnly Property Adapter() As Global.System.Data.OleDb.OleDbDataAdapter
            Get
                ' Nothing is built until the first read, so an adapter that only runs scalar
                ' queries never creates its write commands.
                If (Me._adapter Is Nothing) Then Me.InitAdapter()
                Return Me._adapter
            End Get
        End Property

        Friend Property Connection() As Global.System.Data.OleDb.OleDbConnection
            Get
                ' The first read creates the connection, so commands built afterwards have
                ' something to bind to.
                If (Me._connection Is Nothing) Then Me.InitConnection()
                Return Me._connection
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbConnection)
                ' The field is assigned before Adapter and CommandCollection are read. Reading
                ' them can trigger InitAdapter or InitCommandCollection, which take Me.Connection,
                ' so freshly built commands already use the new value.
                Me._connection = value
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Connection = value
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Connection = value
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Connection = value
                ' Repoints all thirteen queries, indices 0 through 12, to the new connection.
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    If (Not (Me.CommandCollection(i)) Is Nothing) Then Me.CommandCollection(i).Connection = value
                Next
            End Set
        End Property

        Friend Property Transaction() As Global.System.Data.OleDb.OleDbTransaction
            Get
                Return Me._transaction
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbTransaction)
                ' Each command used while the transaction is pending has to carry it under OleDb.
                ' So all thirteen queries and the three write commands receive the same value
                ' here.
                Me._transaction = value
                ' Reading CommandCollection builds the queries first if needed, so none can miss
                ' the transaction.
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    Me.CommandCollection(i).Transaction = Me._transaction
                Next
                ' The write commands get the transaction too, so Update and the direct queries
                ' commit or roll back together.
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Transaction = Me._transaction
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Transaction = Me._transaction
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Transaction = Me._transaction
            End Set
        End Property

        Protected ReadOnly Property CommandCollection() As Global.System.Data.OleDb.OleDbCommand()
            Get
                If (Me._commandCollection Is Nothing) Then Me.InitCommandCollection()
                Return Me._commandCollection
            End Get
        End Property

        ''' <summary>
        ''' With this False, repeated fill calls add rows to the same table. For example,
        ''' FillByStringID for two StringIDs leaves the texts of both strings in it.
        ''' </summary>
        Public Property ClearBeforeFill() As Boolean
            Get
                Return Me._clearBeforeFill
            End Get
            Set(ByVal value As Boolean)
                Me._clearBeforeFill = value
            End Set
        End Property

        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.OleDb.OleDbDataAdapter()
            Dim tableMapping As New Global.System.Data.Common.DataTableMapping()
            tableMapping.SourceTable = "Table"
            ' Maps the "Table" result set onto the GeneralTexts data table, column for column
            ' under the same names.
            tableMapping.DataSetTable = "GeneralTexts"
            tableMapping.ColumnMappings.Add("TextID", "TextID")
            tableMapping.ColumnMappings.Add("StringID", "StringID")
            tableMapping.ColumnMappings.Add("LanguageID", "LanguageID")
            tableMapping.ColumnMappings.Add("LanguageText", "LanguageText")
            tableMapping.ColumnMappings.Add("AcceleratorPosition", "AcceleratorPosition")
            tableMapping.ColumnMappings.Add("PreferredTranslation", "PreferredTranslation")
            Me._adapter.TableMappings.Add(tableMapping)
            Me._adapter.DeleteCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.DeleteCommand.Connection = Me.Connection
            ' Runs for Deleted rows during Update and removes the database row by the row's
            ' original TextID.
            Me._adapter.DeleteCommand.CommandText = "DELETE FROM GeneralTexts WHERE TextID = ?"
            ' The Original version is used so that a TextID edited in memory still deletes the row
            ' that was loaded.
            Me._adapter.DeleteCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_TextID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "TextID", Global.System.Data.DataRowVersion.Original, False, Nothing))
            Me._adapter.InsertCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.InsertCommand.Connection = Me.Connection
            ' TextID is not among the inserted columns, so its value is left for the database to
            ' supply. GetMaxTextID can read the highest one afterwards.
            Me._adapter.InsertCommand.CommandText = "INSERT INTO GeneralTexts (StringID, LanguageID, LanguageText, AcceleratorPosition, PreferredTranslation) VALUES (?, ?, ?, ?, ?)"
            ' Five parameters in the order of the VALUES markers, each read from the Current
            ' version of the same-named column.
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "StringID", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageID", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageText", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageText", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("AcceleratorPosition", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "AcceleratorPosition", Global.System.Data.DataRowVersion.Current, False, Nothing))
            ' PreferredTranslation is sent as an OleDb Boolean.
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("PreferredTranslation", Global.System.Data.OleDb.OleDbType.[Boolean], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "PreferredTranslation", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.UpdateCommand.Connection = Me.Connection
            ' StringID and LanguageID are in the SET list, so an update can move a text to another
            ' string or language. TextID appears only in the WHERE clause and is never changed.
            Me._adapter.UpdateCommand.CommandText = "UPDATE GeneralTexts SET StringID = ?, LanguageID = ?, LanguageText = ?, AcceleratorPosition = ?, PreferredTranslation = ? WHERE TextID = ?"
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "StringID", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageID", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageText", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageText", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("AcceleratorPosition", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "AcceleratorPosition", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("PreferredTranslation", Global.System.Data.OleDb.OleDbType.[Boolean], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "PreferredTranslation", Global.System.Data.DataRowVersion.Current, False, Nothing))
            ' The key parameter is last to match the final ? in the statement. It uses the row's
            ' Original TextID.
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_TextID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "TextID", Global.System.Data.DataRowVersion.Original, False, Nothing))
        End Sub

        Private Sub InitConnection()
            Me._connection = New Global.System.Data.OleDb.OleDbConnection()
            ' This is the connection every command of the class uses until the Connection setter
            ' replaces it.
            Me._connection.ConnectionString = ""
        End Sub

        Private Sub InitCommandCollection()
            ' Upper bound 12 gives thirteen elements, indices 0 to 12, one per query or statement
            ' below.
            Me._commandCollection = New Global.System.Data.OleDb.OleDbCommand(12) {}
            Me._commandCollection(0) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(0).Connection = Me.Connection
            ' No ORDER BY, so row order is whatever the database returns.
            Me._commandCollection(0).CommandText = "SELECT TextID, StringID, LanguageID, LanguageText, AcceleratorPosition, PreferredTranslation FROM GeneralTexts"
            Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(1) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(1).Connection = Me.Connection
            ' Exact match on both language and text. The empty source column means the value comes
            ' from code, not from a DataRow.
            Me._commandCollection(1).CommandText = "SELECT TextID, StringID, LanguageID, LanguageText, AcceleratorPosition, PreferredTranslation FROM GeneralTexts WHERE LanguageID = ? AND LanguageText = ?"
            Me._commandCollection(1).CommandType = Global.System.Data.CommandType.Text
            ' Parameters are bound by position: LanguageID fills the first ?, LanguageText the
            ' second.
            Me._commandCollection(1).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(1).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageText", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(2) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(2).Connection = Me.Connection
            ' Selects the texts of one string in one language. More than one row can come back
            ' when that pair holds several texts.
            Me._commandCollection(2).CommandText = "SELECT TextID, StringID, LanguageID, LanguageText, AcceleratorPosition, PreferredTranslation FROM GeneralTexts WHERE StringID = ? AND LanguageID = ?"
            Me._commandCollection(2).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(2).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(2).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(3) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(3).Connection = Me.Connection
            ' Adds an exact text match to the string and language filter.
            ' FillByStringIDAndLanguageIDAndText and GetDataByStringIDAndLanguageIDAndText both
            ' use this query.
            Me._commandCollection(3).CommandText = "SELECT TextID, StringID, LanguageID, LanguageText, AcceleratorPosition, PreferredTranslation FROM GeneralTexts WHERE StringID = ? AND LanguageID = ? AND LanguageText = ?"
            Me._commandCollection(3).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(3).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(3).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(3).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageText", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(4) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(4).Connection = Me.Connection
            ' Keeps only rows of one language whose PreferredTranslation compares equal to 1,
            ' sorted by LanguageText.
            Me._commandCollection(4).CommandText = "SELECT TextID, StringID, LanguageID, LanguageText, AcceleratorPosition, PreferredTranslation FROM GeneralTexts WHERE LanguageID = ? AND PreferredTranslation = 1 ORDER BY LanguageText"
            Me._commandCollection(4).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(4).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(5) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(5).Connection = Me.Connection
            ' Joins to Languages to filter on the language's NeutralID. LIKE is used on the text,
            ' so any wildcard characters in the value the caller passes act as a pattern; without
            ' them it behaves as an exact match.
            Me._commandCollection(5).CommandText = "SELECT T.TextID, T.StringID, T.LanguageID, T.LanguageText, T.AcceleratorPosition, T.PreferredTranslation FROM GeneralTexts T INNER JOIN Languages L ON T.LanguageID = L.LanguageID WHERE L.NeutralID = ? AND T.LanguageText LIKE ?"
            Me._commandCollection(5).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(5).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("NeutralID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(5).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageText", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(6) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(6).Connection = Me.Connection
            ' All texts sharing one StringID, across every language, in no set order.
            Me._commandCollection(6).CommandText = "SELECT TextID, StringID, LanguageID, LanguageText, AcceleratorPosition, PreferredTranslation FROM GeneralTexts WHERE StringID = ?"
            Me._commandCollection(6).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(6).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(7) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(7).Connection = Me.Connection
            ' All texts of one language, unsorted.
            Me._commandCollection(7).CommandText = "SELECT TextID, StringID, LanguageID, LanguageText, AcceleratorPosition, PreferredTranslation FROM GeneralTexts WHERE LanguageID = ?"
            Me._commandCollection(7).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(7).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(8) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(8).Connection = Me.Connection
            ' Groups the texts of one string by LanguageID. Within a language, rows are sorted by
            ' PreferredTranslation descending, then by TextID, so ties fall to the lower TextID.
            Me._commandCollection(8).CommandText = "SELECT TextID, StringID, LanguageID, LanguageText, AcceleratorPosition, PreferredTranslation FROM GeneralTexts WHERE StringID = ? ORDER BY LanguageID, PreferredTranslation DESC, TextID"
            Me._commandCollection(8).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(8).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(9) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(9).Connection = Me.Connection
            ' Selects by TextID alone.
            Me._commandCollection(9).CommandText = "SELECT TextID, StringID, LanguageID, LanguageText, AcceleratorPosition, PreferredTranslation FROM GeneralTexts WHERE TextID = ?"
            Me._commandCollection(9).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(9).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("TextID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(10) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(10).Connection = Me.Connection
            ' The marker order is LanguageID then StringID, the reverse of the method name that
            ' uses this query.
            Me._commandCollection(10).CommandText = "SELECT COUNT(*) FROM GeneralTexts WHERE LanguageID = ? AND StringID = ?"
            Me._commandCollection(10).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(10).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(10).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(11) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(11).Connection = Me.Connection
            ' On an empty table, MAX returns NULL, which GetMaxTextID reports as an empty
            ' Nullable.
            Me._commandCollection(11).CommandText = "SELECT MAX(TextID) FROM GeneralTexts"
            Me._commandCollection(11).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(12) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(12).Connection = Me.Connection
            ' Runs the same DELETE as the adapter's DeleteCommand, but with a plain value and at
            ' once, not from a DataRow during Update.
            Me._commandCollection(12).CommandText = "DELETE FROM GeneralTexts WHERE TextID = ?"
            Me._commandCollection(12).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(12).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("TextID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
        End Sub

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, True)>
        Public Overridable Overloads Function Fill(ByVal dataTable As GlobalDatabase.GeneralTextsDataTable) As Integer
            ' Index 0 is the unfiltered query, so no parameter values are set.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(0)

            ' Swapping the select command in per call lets one adapter serve all eleven
            ' row-returning queries.
            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, False)>
        Public Overridable Overloads Function FillByLanguageIDAndText(ByVal dataTable As GlobalDatabase.GeneralTextsDataTable, ByVal LanguageID As Integer, ByVal LanguageText As String) As Integer
            ' Parameter values are written onto the shared command object and stay there until the
            ' next call sets them again.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(1)
            cmd.Parameters(0).Value = CType(LanguageID, Object)
            ' Filters by language and exact text, which finds rows whose text already exists in
            ' that language.
            cmd.Parameters(1).Value = CType(LanguageText, Object)
            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, False)>
        Public Overridable Overloads Function FillByStringIDAndLanguageID(ByVal dataTable As GlobalDatabase.GeneralTextsDataTable, ByVal StringID As Integer, ByVal LanguageID As Integer) As Integer
            ' StringID goes to the first marker and LanguageID to the second, matching the WHERE
            ' clause.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(2)
            cmd.Parameters(0).Value = CType(StringID, Object)
            cmd.Parameters(1).Value = CType(LanguageID, Object)
            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, False)>
        Public Overridable Overloads Function FillByStringIDAndLanguageIDAndText(ByVal dataTable As GlobalDatabase.GeneralTextsDataTable, ByVal StringID As Integer, ByVal LanguageID As Integer, ByVal LanguageText As String) As Integer
            ' Shares its command with GetDataByStringIDAndLanguageIDAndText; both set all three
            ' values, so neither sees the other's leftovers.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(3)
            cmd.Parameters(0).Value = CType(StringID, Object)
            cmd.Parameters(1).Value = CType(LanguageID, Object)
            cmd.Parameters(2).Value = CType(LanguageText, Object)
            Me.Adapter.SelectCommand = cmd
            ' If ClearBeforeFill is False and the table already holds rows, the new rows are added
            ' alongside them.
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        ''' <summary>
        ''' Same query as FillByStringIDAndLanguageIDAndText, but always into a new table, so
        ''' ClearBeforeFill plays no part.
        ''' </summary>
        Public Overridable Overloads Function GetDataByStringIDAndLanguageIDAndText(ByVal StringID As Integer, ByVal LanguageID As Integer, ByVal LanguageText As String) As GlobalDatabase.GeneralTextsDataTable
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(3)
            cmd.Parameters(0).Value = CType(StringID, Object)
            cmd.Parameters(1).Value = CType(LanguageID, Object)
            cmd.Parameters(2).Value = CType(LanguageText, Object)
            Me.Adapter.SelectCommand = cmd
            Dim dataTable As New GlobalDatabase.GeneralTextsDataTable()
            ' Fill's row count is discarded; the caller reads Count on the returned table instead.
            Me.Adapter.Fill(dataTable)
            Return dataTable
        End Function

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, False)>
        Public Overridable Overloads Function FillByLanguageIDPreferredOnlyOrdered(ByVal dataTable As GlobalDatabase.GeneralTextsDataTable, ByVal LanguageID As Integer) As Integer
            ' Only the LanguageID marker is bound; the PreferredTranslation filter is fixed in the
            ' SQL.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(4)
            cmd.Parameters(0).Value = CType(LanguageID, Object)
            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, False)>
        Public Overridable Overloads Function FillByNeutralIDAndText(ByVal dataTable As GlobalDatabase.GeneralTextsDataTable, ByVal NeutralID As Integer, ByVal LanguageText As String) As Integer
            ' The text is passed unchanged to a LIKE comparison, so the caller decides whether it
            ' contains wildcards.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(5)
            cmd.Parameters(0).Value = CType(NeutralID, Object)
            cmd.Parameters(1).Value = CType(LanguageText, Object)
            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        ''' <summary>
        ''' Uses the same LIKE query as FillByNeutralIDAndText and returns a new table.
        ''' </summary>
        Public Overridable Overloads Function GetDataByNeutralIDAndText(ByVal NeutralID As Integer, ByVal LanguageText As String) As GlobalDatabase.GeneralTextsDataTable
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(5)
            cmd.Parameters(0).Value = CType(NeutralID, Object)
            cmd.Parameters(1).Value = CType(LanguageText, Object)
            Me.Adapter.SelectCommand = cmd
            Dim dataTable As New GlobalDatabase.GeneralTextsDataTable()
            Me.Adapter.Fill(dataTable)
            Return dataTable
        End Function

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, False)>
        Public Overridable Overloads Function FillByStringID(ByVal dataTable As GlobalDatabase.GeneralTextsDataTable, ByVal StringID As Integer) As Integer
            ' Unsorted; FillByStringIDOrdered returns the same rows in a defined order.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(6)
            cmd.Parameters(0).Value = CType(StringID, Object)
            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        ''' <summary>
        ''' Returns every text of the string in a new table, which is empty when the StringID has no
        ''' texts.
        ''' </summary>
        Public Overridable Overloads Function GetDataByStringID(ByVal StringID As Integer) As GlobalDatabase.GeneralTextsDataTable
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(6)
            cmd.Parameters(0).Value = CType(StringID, Object)
            Me.Adapter.SelectCommand = cmd
            Dim dataTable As New GlobalDatabase.GeneralTextsDataTable()
            Me.Adapter.Fill(dataTable)
            Return dataTable
        End Function

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, False)>
        Public Overridable Overloads Function FillByLanguageID(ByVal dataTable As GlobalDatabase.GeneralTextsDataTable, ByVal LanguageID As Integer) As Integer
            ' Loads every text of one language, which can be a large part of the table.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(7)
            cmd.Parameters(0).Value = CType(LanguageID, Object)
            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, False)>
        Public Overridable Overloads Function FillByStringIDOrdered(ByVal dataTable As GlobalDatabase.GeneralTextsDataTable, ByVal StringID As Integer) As Integer
            ' Same rows as FillByStringID, but sorted by language, then by preference descending,
            ' then by TextID.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(8)
            cmd.Parameters(0).Value = CType(StringID, Object)
            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, False)>
        Public Overridable Overloads Function FillByTextID(ByVal dataTable As GlobalDatabase.GeneralTextsDataTable, ByVal TextID As Integer) As Integer
            ' Selects by TextID; ClearBeforeFill decides whether earlier rows stay in the table.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(9)
            cmd.Parameters(0).Value = CType(TextID, Object)
            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        ''' <summary>
        ''' Returns a new table, which is empty when no row has this TextID.
        ''' </summary>
        Public Overridable Overloads Function GetDataByTextID(ByVal TextID As Integer) As GlobalDatabase.GeneralTextsDataTable
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(9)
            cmd.Parameters(0).Value = CType(TextID, Object)
            Me.Adapter.SelectCommand = cmd
            Dim dataTable As New GlobalDatabase.GeneralTextsDataTable()
            Me.Adapter.Fill(dataTable)
            Return dataTable
        End Function

        ''' <summary>
        ''' Arguments are bound by position, so LanguageID must come first and StringID second,
        ''' exactly as the method's own parameter list orders them.
        ''' </summary>
        Public Overridable Overloads Function GetCountForStringIDAndLanguageID(ByVal LanguageID As Integer, ByVal StringID As Integer) As Global.System.Nullable(Of Integer)
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(10)
            cmd.Parameters(0).Value = CType(LanguageID, Object)
            cmd.Parameters(1).Value = CType(StringID, Object)
            ' The connection's state is saved before it may be opened, so the Finally block can
            ' return it to that state.
            Dim previousConnectionState As Global.System.Data.ConnectionState = cmd.Connection.State
            If ((cmd.Connection.State And Global.System.Data.ConnectionState.Open) <> Global.System.Data.ConnectionState.Open) Then cmd.Connection.Open()
            Dim returnValue As Object
            Try
                ' COUNT(*) always yields one row, so a pair with no texts returns 0, not Nothing
                ' or DBNull.
                returnValue = cmd.ExecuteScalar()
            Finally
                If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then cmd.Connection.Close()
            End Try
            ' Because of the COUNT, the empty-Nullable branch is reached only if ExecuteScalar
            ' itself returns Nothing or DBNull.
            If ((returnValue Is Nothing) OrElse (returnValue.GetType() Is GetType(Global.System.DBNull))) Then
                Return New Global.System.Nullable(Of Integer)()
            Else
                Return New Global.System.Nullable(Of Integer)(CType(returnValue, Integer))
            End If
        End Function

        ''' <summary>
        ''' Reads the highest TextID without loading any rows.
        ''' </summary>
        Public Overridable Overloads Function GetMaxTextID() As Global.System.Nullable(Of Integer)
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(11)

            Dim previousConnectionState As Global.System.Data.ConnectionState = cmd.Connection.State
            ' A connection already open, for instance during a caller's transaction, is used as is
            ' and left open.
            If ((cmd.Connection.State And Global.System.Data.ConnectionState.Open) <> Global.System.Data.ConnectionState.Open) Then cmd.Connection.Open()
            Dim returnValue As Object
            Try
                returnValue = cmd.ExecuteScalar()
            Finally
                If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then cmd.Connection.Close()
            End Try
            ' Example: an empty GeneralTexts table gives DBNull and so a Nullable without a value;
            ' a top TextID of 57 gives 57.
            If ((returnValue Is Nothing) OrElse (returnValue.GetType() Is GetType(Global.System.DBNull))) Then
                Return New Global.System.Nullable(Of Integer)()
            Else
                Return New Global.System.Nullable(Of Integer)(CType(returnValue, Integer))
            End If
        End Function

        ''' <summary>
        ''' Deletes in the database at once, bypassing any loaded DataTable. A row already loaded
        ''' with this TextID stays in memory and is not marked Deleted. Returns the number of rows
        ''' removed, 0 when none matched.
        ''' </summary>
        Public Overridable Function DeleteByTextID(ByVal TextID As Integer) As Integer
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(12)
            cmd.Parameters(0).Value = CType(TextID, Object)
            Dim previousConnectionState As Global.System.Data.ConnectionState = cmd.Connection.State
            If ((cmd.Connection.State And Global.System.Data.ConnectionState.Open) <> Global.System.Data.ConnectionState.Open) Then cmd.Connection.Open()
            Try
                ' ExecuteNonQuery's count is returned from inside the Try, and the Finally block
                ' still restores the connection state before the value reaches the caller.
                Return cmd.ExecuteNonQuery()
            Finally
                If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then cmd.Connection.Close()
            End Try
        End Function

        ''' <summary>
        ''' Added, Modified and Deleted rows go to the INSERT, UPDATE and DELETE above. An update or
        ''' delete that touches no row makes the adapter raise DBConcurrencyException.
        ''' </summary>
        Public Overridable Overloads Function Update(ByVal dataTable As GlobalDatabase.GeneralTextsDataTable) As Integer
            Return Me.Adapter.Update(dataTable)
        End Function

        Public Overridable Overloads Function Update(ByVal dataSet As GlobalDatabase) As Integer
            ' Only the data table named GeneralTexts in the data set is written.
            Return Me.Adapter.Update(dataSet, "GeneralTexts")
        End Function

        Public Overridable Overloads Function Update(ByVal dataRow As Global.System.Data.DataRow) As Integer
            ' A single row is wrapped in an array; its RowState chooses insert, update or delete.
            Return Me.Adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function

        Public Overridable Overloads Function Update(ByVal dataRows() As Global.System.Data.DataRow) As Integer
            ' Every row passed needs the GeneralTexts columns, since the parameters read StringID,
            ' LanguageID, LanguageText, AcceleratorPosition, PreferredTranslation and TextID by
            ' name.
            Return Me.Adapter.Update(dataRows)
        End Function
    End Class

    <Global.System.ComponentModel.DesignerCategoryAttribute("code"),
     Global.System.ComponentModel.ToolboxItem(True),
     Global.System.ComponentModel.DataObjectAttribute(True)>
    Partial Public Class GeneralTextsNeutralTableAdapter
        Inherits Global.System.ComponentModel.Component

        ''' <summary>
        ''' InitAdapter gives this adapter only a table mapping and no insert, update or delete
        ''' commands, and the class has no Update method. The adapter is used for reading.
        ''' </summary>
        Private WithEvents _adapter As Global.System.Data.OleDb.OleDbDataAdapter
        ''' <summary>
        ''' Created on first read of Connection. The three joined queries all bind to it.
        ''' </summary>
        Private _connection As Global.System.Data.OleDb.OleDbConnection
        ''' <summary>
        ''' Stored for the Transaction setter, which hands it to every query.
        ''' </summary>
        Private _transaction As Global.System.Data.OleDb.OleDbTransaction
        ''' <summary>
        ''' Three queries, each joining GeneralTexts to Languages to add the language's NeutralID.
        ''' </summary>
        Private _commandCollection() As Global.System.Data.OleDb.OleDbCommand
        ''' <summary>
        ''' Read by the three fill methods to decide whether to clear the target table.
        ''' </summary>
        Private _clearBeforeFill As Boolean

        Public Sub New()
            MyBase.New()
            ' Each fill replaces the table's rows unless a caller turns this off.
            Me.ClearBeforeFill = True
        End Sub

        Protected Friend ReadOnly Property Adapter() As Global.System.Data.OleDb.OleDbDataAdapter
            Get
                ' The mapping is added the first time Adapter is read.
                If (Me._adapter Is Nothing) Then Me.InitAdapter()
                Return Me._adapter
            End Get
        End Property

        Friend Property Connection() As Global.System.Data.OleDb.OleDbConnection
            Get
                ' Creates the connection object on the first read so the queries can bind to it.
                If (Me._connection Is Nothing) Then Me.InitConnection()
                Return Me._connection
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbConnection)
                ' Assigned before the command collection is read. InitCommandCollection may run
                ' during the loop below and reads Connection, so its new commands pick up this
                ' value.
                Me._connection = value
                ' InitAdapter sets no write commands, so these checks only act if other code has
                ' assigned them.
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Connection = value
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Connection = value
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Connection = value
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    If (Not (Me.CommandCollection(i)) Is Nothing) Then Me.CommandCollection(i).Connection = value
                Next
            End Set
        End Property

        ''' <summary>
        ''' The transaction is copied to every query below, as OleDb requires while a local
        ''' transaction is pending on the connection.
        ''' </summary>
        Friend Property Transaction() As Global.System.Data.OleDb.OleDbTransaction
            Get
                Return Me._transaction
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbTransaction)
                Me._transaction = value
                ' Covers all three queries, indices 0 to 2.
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    Me.CommandCollection(i).Transaction = Me._transaction
                Next
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Transaction = Me._transaction
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Transaction = Me._transaction
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Transaction = Me._transaction
            End Set
        End Property

        Protected ReadOnly Property CommandCollection() As Global.System.Data.OleDb.OleDbCommand()
            Get
                If (Me._commandCollection Is Nothing) Then Me.InitCommandCollection()
                Return Me._commandCollection
            End Get
        End Property

        Public Property ClearBeforeFill() As Boolean
            Get
                Return Me._clearBeforeFill
            End Get
            Set(ByVal value As Boolean)
                Me._clearBeforeFill = value
            End Set
        End Property

        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.OleDb.OleDbDataAdapter()
            Dim tableMapping As New Global.System.Data.Common.DataTableMapping()
            tableMapping.SourceTable = "Table"
            ' Maps the result onto the GeneralTextsNeutral data table, which carries the six text
            ' columns plus NeutralID.
            tableMapping.DataSetTable = "GeneralTextsNeutral"
            tableMapping.ColumnMappings.Add("TextID", "TextID")
            tableMapping.ColumnMappings.Add("StringID", "StringID")
            tableMapping.ColumnMappings.Add("LanguageID", "LanguageID")
            tableMapping.ColumnMappings.Add("LanguageText", "LanguageText")
            tableMapping.ColumnMappings.Add("AcceleratorPosition", "AcceleratorPosition")
            tableMapping.ColumnMappings.Add("PreferredTranslation", "PreferredTranslation")
            ' NeutralID comes from the joined Languages row, not from GeneralTexts.
            tableMapping.ColumnMappings.Add("NeutralID", "NeutralID")
            Me._adapter.TableMappings.Add(tableMapping)
        End Sub

        Private Sub InitConnection()
            Me._connection = New Global.System.Data.OleDb.OleDbConnection()
            ' All three queries run on this connection unless the setter swaps it.
            Me._connection.ConnectionString = ""
        End Sub

        Private Sub InitCommandCollection()
            ' Upper bound 2 gives three queries.
            Me._commandCollection = New Global.System.Data.OleDb.OleDbCommand(2) {}
            Me._commandCollection(0) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(0).Connection = Me.Connection
            ' Every text of one string, with the NeutralID of its language. The inner join drops
            ' texts whose LanguageID has no Languages row.
            Me._commandCollection(0).CommandText = "SELECT T.TextID, T.StringID, T.LanguageID, T.LanguageText, T.AcceleratorPosition, T.PreferredTranslation, L.NeutralID FROM GeneralTexts T INNER JOIN Languages L ON T.LanguageID = L.LanguageID WHERE T.StringID = ?"
            Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(0).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(1) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(1).Connection = Me.Connection
            ' Same join and string filter, keeping only rows whose PreferredTranslation compares
            ' equal to 1.
            Me._commandCollection(1).CommandText = "SELECT T.TextID, T.StringID, T.LanguageID, T.LanguageText, T.AcceleratorPosition, T.PreferredTranslation, L.NeutralID FROM GeneralTexts T INNER JOIN Languages L ON T.LanguageID = L.LanguageID WHERE T.StringID = ? AND T.PreferredTranslation = 1"
            Me._commandCollection(1).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(1).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(2) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(2).Connection = Me.Connection
            ' Compares the text with =, unlike GeneralTexts' FillByNeutralIDAndText, which uses
            ' LIKE. Wildcard characters here are matched literally.
            Me._commandCollection(2).CommandText = "SELECT T.TextID, T.StringID, T.LanguageID, T.LanguageText, T.AcceleratorPosition, T.PreferredTranslation, L.NeutralID FROM GeneralTexts T INNER JOIN Languages L ON T.LanguageID = L.LanguageID WHERE L.NeutralID = ? AND T.LanguageText = ?"
            Me._commandCollection(2).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(2).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("NeutralID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(2).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageText", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
        End Sub

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, True)>
        Public Overridable Overloads Function FillByStringID(ByVal dataTable As GlobalDatabase.GeneralTextsNeutralDataTable, ByVal StringID As Integer) As Integer
            ' This is the default fill method for the table, and it still needs a StringID; the
            ' class has no unfiltered query.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(0)
            cmd.Parameters(0).Value = CType(StringID, Object)
            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, False)>
        Public Overridable Overloads Function FillByStringIDPreferredOnly(ByVal dataTable As GlobalDatabase.GeneralTextsNeutralDataTable, ByVal StringID As Integer) As Integer
            ' Same as FillByStringID, narrowed to preferred translations.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(1)
            cmd.Parameters(0).Value = CType(StringID, Object)
            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, False)>
        Public Overridable Overloads Function FillByNeutralIDAndText(ByVal dataTable As GlobalDatabase.GeneralTextsNeutralDataTable, ByVal NeutralID As Integer, ByVal LanguageText As String) As Integer
            ' NeutralID is bound to the first marker and the text to the second, matching the
            ' WHERE clause order.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(2)
            cmd.Parameters(0).Value = CType(NeutralID, Object)
            cmd.Parameters(1).Value = CType(LanguageText, Object)
            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            ' Returns the number of rows loaded, 0 when no text in a language with that NeutralID
            ' equals the given text.
            Return Me.Adapter.Fill(dataTable)
        End Function
    End Class

    <Global.System.ComponentModel.DesignerCategoryAttribute("code"),
     Global.System.ComponentModel.ToolboxItem(True),
     Global.System.ComponentModel.DataObjectAttribute(True)>
    Partial Public Class GeneralIdsTableAdapter
        Inherits Global.System.ComponentModel.Component

        ''' <summary>
        ''' Built lazily with the mapping and the write commands that back the Update overloads.
        ''' </summary>
        Private WithEvents _adapter As Global.System.Data.OleDb.OleDbDataAdapter
        ''' <summary>
        ''' Created by InitConnection on first read; the four queries and three write commands are
        ''' bound to it.
        ''' </summary>
        Private _connection As Global.System.Data.OleDb.OleDbConnection
        ''' <summary>
        ''' Passed to every command by the Transaction setter.
        ''' </summary>
        Private _transaction As Global.System.Data.OleDb.OleDbTransaction
        ''' <summary>
        ''' Four commands: all rows, one string by StringID, a direct insert, and the highest
        ''' StringID.
        ''' </summary>
        Private _commandCollection() As Global.System.Data.OleDb.OleDbCommand
        ''' <summary>
        ''' Used by the two fill methods only.
        ''' </summary>
        Private _clearBeforeFill As Boolean

        Public Sub New()
            MyBase.New()
            ' Fill and FillByStringID replace the table's rows unless this is turned off.
            Me.ClearBeforeFill = True
        End Sub

        Protected Friend ReadOnly Property Adapter() As Global.System.Data.OleDb.OleDbDataAdapter
            Get
                ' InitAdapter runs once, on the first read.
                If (Me._adapter Is Nothing) Then Me.InitAdapter()
                Return Me._adapter
            End Get
        End Property

        Friend Property Connection() As Global.System.Data.OleDb.OleDbConnection
            Get
                ' The first read creates the connection that the command initializers bind to.
                If (Me._connection Is Nothing) Then Me.InitConnection()
                Return Me._connection
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbConnection)
                ' Set before Adapter and CommandCollection are read, so commands they build during
                ' this setter bind to the new connection.
                Me._connection = value
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Connection = value
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Connection = value
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Connection = value
                ' Rebinds all four queries, indices 0 to 3.
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    If (Not (Me.CommandCollection(i)) Is Nothing) Then Me.CommandCollection(i).Connection = value
                Next
            End Set
        End Property

        Friend Property Transaction() As Global.System.Data.OleDb.OleDbTransaction
            Get
                Return Me._transaction
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbTransaction)
                ' Every query and write command gets the transaction so that InsertNewRecord,
                ' GetMaxStringID and Update can share one transaction.
                Me._transaction = value
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    Me.CommandCollection(i).Transaction = Me._transaction
                Next
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Transaction = Me._transaction
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Transaction = Me._transaction
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Transaction = Me._transaction
            End Set
        End Property

        Protected ReadOnly Property CommandCollection() As Global.System.Data.OleDb.OleDbCommand()
            Get
                If (Me._commandCollection Is Nothing) Then Me.InitCommandCollection()
                Return Me._commandCollection
            End Get
        End Property

        Public Property ClearBeforeFill() As Boolean
            Get
                Return Me._clearBeforeFill
            End Get
            Set(ByVal value As Boolean)
                Me._clearBeforeFill = value
            End Set
        End Property

        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.OleDb.OleDbDataAdapter()
            Dim tableMapping As New Global.System.Data.Common.DataTableMapping()
            tableMapping.SourceTable = "Table"
            ' Maps the result set onto the GeneralIds data table with unchanged column names.
            tableMapping.DataSetTable = "GeneralIds"
            tableMapping.ColumnMappings.Add("StringID", "StringID")
            tableMapping.ColumnMappings.Add("OriginalLanguage", "OriginalLanguage")
            Me._adapter.TableMappings.Add(tableMapping)
            Me._adapter.DeleteCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.DeleteCommand.Connection = Me.Connection
            ' Used by Update for Deleted rows, matched on the row's original StringID.
            Me._adapter.DeleteCommand.CommandText = "DELETE FROM GeneralIds WHERE StringID = ?"
            Me._adapter.DeleteCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "StringID", Global.System.Data.DataRowVersion.Original, False, Nothing))
            Me._adapter.InsertCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.InsertCommand.Connection = Me.Connection
            ' Only OriginalLanguage is inserted; StringID is left for the database to supply.
            Me._adapter.InsertCommand.CommandText = "INSERT INTO GeneralIds (OriginalLanguage) VALUES (?)"
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("OriginalLanguage", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "OriginalLanguage", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.UpdateCommand.Connection = Me.Connection
            ' Only OriginalLanguage can change; StringID is used solely to find the row.
            Me._adapter.UpdateCommand.CommandText = "UPDATE GeneralIds SET OriginalLanguage = ? WHERE StringID = ?"
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("OriginalLanguage", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "OriginalLanguage", Global.System.Data.DataRowVersion.Current, False, Nothing))
            ' Takes the Original version of StringID and comes last to match the final marker.
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "StringID", Global.System.Data.DataRowVersion.Original, False, Nothing))
        End Sub

        Private Sub InitConnection()
            Me._connection = New Global.System.Data.OleDb.OleDbConnection()
            ' This connection serves every command unless the Connection setter replaces it.
            Me._connection.ConnectionString = ""
        End Sub

        Private Sub InitCommandCollection()
            ' Upper bound 3 gives four commands, indices 0 to 3.
            Me._commandCollection = New Global.System.Data.OleDb.OleDbCommand(3) {}
            Me._commandCollection(0) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(0).Connection = Me.Connection
            ' Unfiltered and unsorted.
            Me._commandCollection(0).CommandText = "SELECT StringID, OriginalLanguage FROM GeneralIds"
            Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(1) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(1).Connection = Me.Connection
            ' Selects by StringID.
            Me._commandCollection(1).CommandText = "SELECT StringID, OriginalLanguage FROM GeneralIds WHERE StringID = ?"
            Me._commandCollection(1).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(1).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(2) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(2).Connection = Me.Connection
            ' Same statement as the adapter's InsertCommand, but run directly by InsertNewRecord
            ' with a value instead of a DataRow.
            Me._commandCollection(2).CommandText = "INSERT INTO GeneralIds (OriginalLanguage) VALUES (?)"
            Me._commandCollection(2).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(2).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("OriginalLanguage", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(3) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(3).Connection = Me.Connection
            ' MAX over an empty table yields NULL, which GetMaxStringID reports as an empty
            ' Nullable.
            Me._commandCollection(3).CommandText = "SELECT MAX(StringID) FROM GeneralIds"
            Me._commandCollection(3).CommandType = Global.System.Data.CommandType.Text
        End Sub

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, True)>
        Public Overridable Overloads Function Fill(ByVal dataTable As GlobalDatabase.GeneralIdsDataTable) As Integer
            ' Loads every row through the parameterless query.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(0)

            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, False)>
        Public Overridable Overloads Function FillByStringID(ByVal dataTable As GlobalDatabase.GeneralIdsDataTable, ByVal StringID As Integer) As Integer
            ' Binds the StringID before installing the query as the select command.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(1)
            cmd.Parameters(0).Value = CType(StringID, Object)
            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        Public Overridable Overloads Function GetDataByStringID(ByVal StringID As Integer) As GlobalDatabase.GeneralIdsDataTable
            ' Same query as FillByStringID, but always into a new table.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(1)
            cmd.Parameters(0).Value = CType(StringID, Object)
            Me.Adapter.SelectCommand = cmd
            Dim dataTable As New GlobalDatabase.GeneralIdsDataTable()
            Me.Adapter.Fill(dataTable)
            Return dataTable
        End Function

        ''' <summary>
        ''' Returns the number of rows inserted, 1 on success, not the new StringID. GetMaxStringID
        ''' afterwards reads the highest StringID stored.
        ''' </summary>
        Public Overridable Function InsertNewRecord(ByVal OriginalLanguage As Integer) As Integer
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(2)
            cmd.Parameters(0).Value = CType(OriginalLanguage, Object)
            ' The state is recorded so a connection opened here is closed again while one opened
            ' by the caller stays open.
            Dim previousConnectionState As Global.System.Data.ConnectionState = cmd.Connection.State
            If ((cmd.Connection.State And Global.System.Data.ConnectionState.Open) <> Global.System.Data.ConnectionState.Open) Then cmd.Connection.Open()
            Try
                ' The insert runs at once and does not add a row to any loaded GeneralIds table.
                Return cmd.ExecuteNonQuery()
            Finally
                If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then cmd.Connection.Close()
            End Try
        End Function

        ''' <summary>
        ''' Reads the highest StringID as a scalar without filling a table.
        ''' </summary>
        Public Overridable Overloads Function GetMaxStringID() As Global.System.Nullable(Of Integer)
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(3)

            Dim previousConnectionState As Global.System.Data.ConnectionState = cmd.Connection.State
            ' Opens the connection only if its Open bit is not set.
            If ((cmd.Connection.State And Global.System.Data.ConnectionState.Open) <> Global.System.Data.ConnectionState.Open) Then cmd.Connection.Open()
            Dim returnValue As Object
            Try
                returnValue = cmd.ExecuteScalar()
            Finally
                If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then cmd.Connection.Close()
            End Try
            ' Example: no rows gives DBNull and an empty Nullable; a top StringID of 240 gives
            ' 240.
            If ((returnValue Is Nothing) OrElse (returnValue.GetType() Is GetType(Global.System.DBNull))) Then
                Return New Global.System.Nullable(Of Integer)()
            Else
                Return New Global.System.Nullable(Of Integer)(CType(returnValue, Integer))
            End If
        End Function

        ''' <summary>
        ''' Sends each changed row through the insert, update or delete above and returns how many
        ''' were written.
        ''' </summary>
        Public Overridable Overloads Function Update(ByVal dataTable As GlobalDatabase.GeneralIdsDataTable) As Integer
            Return Me.Adapter.Update(dataTable)
        End Function

        Public Overridable Overloads Function Update(ByVal dataSet As GlobalDatabase) As Integer
            ' Writes only the data table named GeneralIds within the data set.
            Return Me.Adapter.Update(dataSet, "GeneralIds")
        End Function

        Public Overridable Overloads Function Update(ByVal dataRow As Global.System.Data.DataRow) As Integer
            ' The single row is wrapped in an array; its RowState picks the command.
            Return Me.Adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function

        Public Overridable Overloads Function Update(ByVal dataRows() As Global.System.Data.DataRow) As Integer
            ' Each row must carry the StringID and OriginalLanguage columns that the parameters
            ' read.
            Return Me.Adapter.Update(dataRows)
        End Function
    End Class

    <Global.System.ComponentModel.DesignerCategoryAttribute("code"),
     Global.System.ComponentModel.ToolboxItem(True),
     Global.System.ComponentModel.DataObjectAttribute(True)>
    Partial Public Class WordsTableAdapter
        Inherits Global.System.ComponentModel.Component

        ''' <summary>
        ''' Built on first use with the mapping and the write commands for Words.
        ''' </summary>
        Private WithEvents _adapter As Global.System.Data.OleDb.OleDbDataAdapter
        ''' <summary>
        ''' Created by InitConnection on the first read of Connection.
        ''' </summary>
        Private _connection As Global.System.Data.OleDb.OleDbConnection
        ''' <summary>
        ''' Copied to every command by the Transaction setter.
        ''' </summary>
        Private _transaction As Global.System.Data.OleDb.OleDbTransaction
        ''' <summary>
        ''' Two queries: all words, and a lookup by text and neutral language.
        ''' </summary>
        Private _commandCollection() As Global.System.Data.OleDb.OleDbCommand
        ''' <summary>
        ''' Read by Fill and FillByWord.
        ''' </summary>
        Private _clearBeforeFill As Boolean

        Public Sub New()
            MyBase.New()
            ' Both fill methods clear the table first unless this is changed.
            Me.ClearBeforeFill = True
        End Sub

        Protected Friend ReadOnly Property Adapter() As Global.System.Data.OleDb.OleDbDataAdapter
            Get
                ' The write commands exist only after this first read.
                If (Me._adapter Is Nothing) Then Me.InitAdapter()
                Return Me._adapter
            End Get
        End Property

        Friend Property Connection() As Global.System.Data.OleDb.OleDbConnection
            Get
                ' The first read creates the connection used by both queries and the write
                ' commands.
                If (Me._connection Is Nothing) Then Me.InitConnection()
                Return Me._connection
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbConnection)
                ' Assigned first, so commands built when Adapter or CommandCollection is first
                ' read during this setter already use it.
                Me._connection = value
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Connection = value
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Connection = value
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Connection = value
                ' Rebinds both queries to the new connection.
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    If (Not (Me.CommandCollection(i)) Is Nothing) Then Me.CommandCollection(i).Connection = value
                Next
            End Set
        End Property

        Friend Property Transaction() As Global.System.Data.OleDb.OleDbTransaction
            Get
                Return Me._transaction
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbTransaction)
                ' Hands the transaction to both queries and the three write commands, so lookups
                ' and Update run in the same transaction.
                Me._transaction = value
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    Me.CommandCollection(i).Transaction = Me._transaction
                Next
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Transaction = Me._transaction
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Transaction = Me._transaction
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Transaction = Me._transaction
            End Set
        End Property

        Protected ReadOnly Property CommandCollection() As Global.System.Data.OleDb.OleDbCommand()
            Get
                If (Me._commandCollection Is Nothing) Then Me.InitCommandCollection()
                Return Me._commandCollection
            End Get
        End Property

        Public Property ClearBeforeFill() As Boolean
            Get
                Return Me._clearBeforeFill
            End Get
            Set(ByVal value As Boolean)
                Me._clearBeforeFill = value
            End Set
        End Property

        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.OleDb.OleDbDataAdapter()
            Dim tableMapping As New Global.System.Data.Common.DataTableMapping()
            tableMapping.SourceTable = "Table"
            ' Maps the result set onto the Words data table, with the four columns keeping their
            ' names.
            tableMapping.DataSetTable = "Words"
            tableMapping.ColumnMappings.Add("WordID", "WordID")
            tableMapping.ColumnMappings.Add("NeutralLanguageID", "NeutralLanguageID")
            tableMapping.ColumnMappings.Add("WordText", "WordText")
            tableMapping.ColumnMappings.Add("Ignored", "Ignored")
            Me._adapter.TableMappings.Add(tableMapping)
            Me._adapter.DeleteCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.DeleteCommand.Connection = Me.Connection
            ' Removes a Deleted row by its original WordID when Update runs.
            Me._adapter.DeleteCommand.CommandText = "DELETE FROM Words WHERE WordID = ?"
            Me._adapter.DeleteCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_WordID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "WordID", Global.System.Data.DataRowVersion.Original, False, Nothing))
            Me._adapter.InsertCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.InsertCommand.Connection = Me.Connection
            ' WordID is left out of the insert, so its value is left for the database to supply.
            Me._adapter.InsertCommand.CommandText = "INSERT INTO Words (NeutralLanguageID, WordText, Ignored) VALUES (?, ?, ?)"
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("NeutralLanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "NeutralLanguageID", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("WordText", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "WordText", Global.System.Data.DataRowVersion.Current, False, Nothing))
            ' Ignored is sent as an OleDb Boolean.
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Ignored", Global.System.Data.OleDb.OleDbType.[Boolean], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Ignored", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.UpdateCommand.Connection = Me.Connection
            ' WordText, NeutralLanguageID and Ignored are overwritten with the row's current
            ' values. The row is found by its original WordID.
            Me._adapter.UpdateCommand.CommandText = "UPDATE Words SET NeutralLanguageID = ?, WordText = ?, Ignored = ? WHERE WordID = ?"
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("NeutralLanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "NeutralLanguageID", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("WordText", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "WordText", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Ignored", Global.System.Data.OleDb.OleDbType.[Boolean], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Ignored", Global.System.Data.DataRowVersion.Current, False, Nothing))
            ' Last parameter, matching the WHERE marker. It reads the Original WordID.
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_WordID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "WordID", Global.System.Data.DataRowVersion.Original, False, Nothing))
        End Sub

        Private Sub InitConnection()
            Me._connection = New Global.System.Data.OleDb.OleDbConnection()
            ' Both queries and the write commands run on this connection unless the setter
            ' replaces it.
            Me._connection.ConnectionString = ""
        End Sub

        Private Sub InitCommandCollection()
            ' Upper bound 1 gives two queries.
            Me._commandCollection = New Global.System.Data.OleDb.OleDbCommand(1) {}
            Me._commandCollection(0) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(0).Connection = Me.Connection
            ' Every word, in no set order.
            Me._commandCollection(0).CommandText = "SELECT WordID, NeutralLanguageID, WordText, Ignored FROM Words"
            Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(1) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(1).Connection = Me.Connection
            ' Exact match on the word text within one neutral language. The same text under
            ' another NeutralLanguageID is a separate row.
            Me._commandCollection(1).CommandText = "SELECT WordID, NeutralLanguageID, WordText, Ignored FROM Words WHERE WordText = ? AND NeutralLanguageID = ?"
            Me._commandCollection(1).CommandType = Global.System.Data.CommandType.Text
            ' WordText binds to the first marker and NeutralLanguageID to the second, in the order
            ' the WHERE clause names them.
            Me._commandCollection(1).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("WordText", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(1).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("NeutralLanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
        End Sub

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, True)>
        Public Overridable Overloads Function Fill(ByVal dataTable As GlobalDatabase.WordsDataTable) As Integer
            ' Index 0 takes no parameters.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(0)

            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, False)>
        Public Overridable Overloads Function FillByWord(ByVal dataTable As GlobalDatabase.WordsDataTable, ByVal WordText As String, ByVal NeutralLanguageID As Integer) As Integer
            ' Word text comes first, matching the marker order of the query.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(1)
            cmd.Parameters(0).Value = CType(WordText, Object)
            cmd.Parameters(1).Value = CType(NeutralLanguageID, Object)
            Me.Adapter.SelectCommand = cmd
            ' With ClearBeforeFill on, the table holds only the matches for this word afterwards.
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        ''' <summary>
        ''' Same lookup into a new table, so the caller can check Count to see whether the word is
        ''' stored.
        ''' </summary>
        Public Overridable Overloads Function GetDataByWord(ByVal WordText As String, ByVal NeutralLanguageID As Integer) As GlobalDatabase.WordsDataTable
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(1)
            cmd.Parameters(0).Value = CType(WordText, Object)
            cmd.Parameters(1).Value = CType(NeutralLanguageID, Object)
            Me.Adapter.SelectCommand = cmd
            Dim dataTable As New GlobalDatabase.WordsDataTable()
            Me.Adapter.Fill(dataTable)
            Return dataTable
        End Function

        Public Overridable Overloads Function Update(ByVal dataTable As GlobalDatabase.WordsDataTable) As Integer
            ' Added, Modified and Deleted rows go to the insert, update and delete commands; the
            ' return value counts rows written.
            Return Me.Adapter.Update(dataTable)
        End Function

        Public Overridable Overloads Function Update(ByVal dataSet As GlobalDatabase) As Integer
            ' Only the data table named Words in the data set is written.
            Return Me.Adapter.Update(dataSet, "Words")
        End Function

        Public Overridable Overloads Function Update(ByVal dataRow As Global.System.Data.DataRow) As Integer
            ' The row is wrapped in a one-element array; its RowState picks the command.
            Return Me.Adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function

        Public Overridable Overloads Function Update(ByVal dataRows() As Global.System.Data.DataRow) As Integer
            ' Each row must have the Words columns, because the parameters read them by name.
            Return Me.Adapter.Update(dataRows)
        End Function
    End Class

    <Global.System.ComponentModel.DesignerCategoryAttribute("code"),
     Global.System.ComponentModel.ToolboxItem(True),
     Global.System.ComponentModel.DataObjectAttribute(True)>
    Partial Public Class WordMapTableAdapter
        Inherits Global.System.ComponentModel.Component

        ''' <summary>
        ''' InitAdapter gives this adapter only a mapping. Links are added and removed through
        ''' AddMapEntry and DeleteByTextID, which run their SQL directly.
        ''' </summary>
        Private WithEvents _adapter As Global.System.Data.OleDb.OleDbDataAdapter
        ''' <summary>
        ''' Created on the first read of Connection; all three commands are bound to it.
        ''' </summary>
        Private _connection As Global.System.Data.OleDb.OleDbConnection
        ''' <summary>
        ''' Copied onto the three commands by the Transaction setter.
        ''' </summary>
        Private _transaction As Global.System.Data.OleDb.OleDbTransaction
        ''' <summary>
        ''' Index 0 reads all links, index 1 deletes by TextID, and index 2 inserts one link.
        ''' </summary>
        Private _commandCollection() As Global.System.Data.OleDb.OleDbCommand
        ''' <summary>
        ''' Read by Fill only.
        ''' </summary>
        Private _clearBeforeFill As Boolean

        Public Sub New()
            MyBase.New()
            ' Fill replaces the table's rows unless this is turned off.
            Me.ClearBeforeFill = True
        End Sub

        Protected Friend ReadOnly Property Adapter() As Global.System.Data.OleDb.OleDbDataAdapter
            Get
                ' Built once, on the first read.
                If (Me._adapter Is Nothing) Then Me.InitAdapter()
                Return Me._adapter
            End Get
        End Property

        Friend Property Connection() As Global.System.Data.OleDb.OleDbConnection
            Get
                ' The first read creates the connection the commands bind to.
                If (Me._connection Is Nothing) Then Me.InitConnection()
                Return Me._connection
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbConnection)
                ' Set before CommandCollection is read, so commands built during the loop bind to
                ' the new connection.
                Me._connection = value
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Connection = value
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Connection = value
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Connection = value
                ' Rebinds the query, the delete and the insert.
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    If (Not (Me.CommandCollection(i)) Is Nothing) Then Me.CommandCollection(i).Connection = value
                Next
            End Set
        End Property

        Friend Property Transaction() As Global.System.Data.OleDb.OleDbTransaction
            Get
                Return Me._transaction
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbTransaction)
                ' The delete and insert run directly, so the transaction must be on them for both
                ' to take part in it.
                Me._transaction = value
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    Me.CommandCollection(i).Transaction = Me._transaction
                Next
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Transaction = Me._transaction
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Transaction = Me._transaction
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Transaction = Me._transaction
            End Set
        End Property

        Protected ReadOnly Property CommandCollection() As Global.System.Data.OleDb.OleDbCommand()
            Get
                If (Me._commandCollection Is Nothing) Then Me.InitCommandCollection()
                Return Me._commandCollection
            End Get
        End Property

        Public Property ClearBeforeFill() As Boolean
            Get
                Return Me._clearBeforeFill
            End Get
            Set(ByVal value As Boolean)
                Me._clearBeforeFill = value
            End Set
        End Property

        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.OleDb.OleDbDataAdapter()
            Dim tableMapping As New Global.System.Data.Common.DataTableMapping()
            tableMapping.SourceTable = "Table"
            ' Maps the two-column result onto the WordMap data table.
            tableMapping.DataSetTable = "WordMap"
            tableMapping.ColumnMappings.Add("WordID", "WordID")
            tableMapping.ColumnMappings.Add("TextID", "TextID")
            Me._adapter.TableMappings.Add(tableMapping)
        End Sub

        Private Sub InitConnection()
            Me._connection = New Global.System.Data.OleDb.OleDbConnection()
            ' All three commands use this connection until the setter replaces it.
            Me._connection.ConnectionString = ""
        End Sub

        Private Sub InitCommandCollection()
            ' Upper bound 2 gives three commands.
            Me._commandCollection = New Global.System.Data.OleDb.OleDbCommand(2) {}
            Me._commandCollection(0) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(0).Connection = Me.Connection
            ' Every link between words and texts, unsorted.
            Me._commandCollection(0).CommandText = "SELECT WordID, TextID FROM WordMap"
            Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(1) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(1).Connection = Me.Connection
            ' Removes every link of one text in one statement.
            Me._commandCollection(1).CommandText = "DELETE FROM WordMap WHERE TextID = ?"
            Me._commandCollection(1).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(1).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("TextID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(2) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(2).Connection = Me.Connection
            ' Adds one link. WordID binds to the first marker and TextID to the second.
            Me._commandCollection(2).CommandText = "INSERT INTO WordMap (WordID, TextID) VALUES (?, ?)"
            Me._commandCollection(2).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(2).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("WordID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._commandCollection(2).Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("TextID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "", Global.System.Data.DataRowVersion.Current, False, Nothing))
        End Sub

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, True)>
        Public Overridable Overloads Function Fill(ByVal dataTable As GlobalDatabase.WordMapDataTable) As Integer
            ' Loads every link through the parameterless query.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(0)

            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        ''' <summary>
        ''' Removes all WordMap rows for the text and returns how many went. For example, a text
        ''' linked to 4 words returns 4, and an unknown TextID returns 0.
        ''' </summary>
        Public Overridable Function DeleteByTextID(ByVal TextID As Integer) As Integer
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(1)
            ' The value is set on the shared command and stays there until the next call.
            cmd.Parameters(0).Value = CType(TextID, Object)
            Dim previousConnectionState As Global.System.Data.ConnectionState = cmd.Connection.State
            If ((cmd.Connection.State And Global.System.Data.ConnectionState.Open) <> Global.System.Data.ConnectionState.Open) Then cmd.Connection.Open()
            Try
                Return cmd.ExecuteNonQuery()
            Finally
                ' The connection is closed only if it was closed before the call, so a caller's
                ' open connection or transaction survives.
                If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then cmd.Connection.Close()
            End Try
        End Function

        ''' <summary>
        ''' Inserts one link and returns the rows affected. The code does not check for an existing
        ''' pair, so adding the same pair twice sends two inserts, and the database decides whether
        ''' the second one succeeds.
        ''' </summary>
        Public Overridable Function AddMapEntry(ByVal WordID As Integer, ByVal TextID As Integer) As Integer
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(2)
            cmd.Parameters(0).Value = CType(WordID, Object)
            cmd.Parameters(1).Value = CType(TextID, Object)
            ' The state is saved before opening, so the Finally block can restore it.
            Dim previousConnectionState As Global.System.Data.ConnectionState = cmd.Connection.State
            If ((cmd.Connection.State And Global.System.Data.ConnectionState.Open) <> Global.System.Data.ConnectionState.Open) Then cmd.Connection.Open()
            Try
                Return cmd.ExecuteNonQuery()
            Finally
                ' Closing only a connection opened here lets a caller batch several AddMapEntry
                ' calls on one open connection.
                If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then cmd.Connection.Close()
            End Try
        End Function
    End Class

    <Global.System.ComponentModel.DesignerCategoryAttribute("code"),
     Global.System.ComponentModel.ToolboxItem(True),
     Global.System.ComponentModel.DataObjectAttribute(True)>
    Partial Public Class GeneralAttributesTableAdapter
        Inherits Global.System.ComponentModel.Component

        ''' <summary>
        ''' Built lazily with the mapping and the write commands for GeneralAttributes, which is
        ''' keyed by the text column Name.
        ''' </summary>
        Private WithEvents _adapter As Global.System.Data.OleDb.OleDbDataAdapter
        ''' <summary>
        ''' Created by InitConnection on first read and shared by the query and the write commands.
        ''' </summary>
        Private _connection As Global.System.Data.OleDb.OleDbConnection
        ''' <summary>
        ''' Copied onto the query and the three write commands by the Transaction setter.
        ''' </summary>
        Private _transaction As Global.System.Data.OleDb.OleDbTransaction
        ''' <summary>
        ''' Holds a single query that reads every attribute.
        ''' </summary>
        Private _commandCollection() As Global.System.Data.OleDb.OleDbCommand
        ''' <summary>
        ''' Read by Fill to decide whether the table is cleared first.
        ''' </summary>
        Private _clearBeforeFill As Boolean

        Public Sub New()
            MyBase.New()
            ' Fill replaces the table's rows unless this is turned off.
            Me.ClearBeforeFill = True
        End Sub

        Protected Friend ReadOnly Property Adapter() As Global.System.Data.OleDb.OleDbDataAdapter
            Get
                ' The write commands are created on this first read.
                If (Me._adapter Is Nothing) Then Me.InitAdapter()
                Return Me._adapter
            End Get
        End Property

        Friend Property Connection() As Global.System.Data.OleDb.OleDbConnection
            Get
                ' The first read creates the connection object.
                If (Me._connection Is Nothing) Then Me.InitConnection()
                Return Me._connection
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbConnection)
                ' Assigned first, so commands built during the reads of Adapter and
                ' CommandCollection below already use it.
                Me._connection = value
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Connection = value
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Connection = value
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Connection = value
                ' Only one query exists, so the loop runs once.
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    If (Not (Me.CommandCollection(i)) Is Nothing) Then Me.CommandCollection(i).Connection = value
                Next
            End Set
        End Property

        Friend Property Transaction() As Global.System.Data.OleDb.OleDbTransaction
            Get
                Return Me._transaction
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbTransaction)
                ' Passes the transaction to the query and the write commands so that reads and
                ' Update share it.
                Me._transaction = value
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    Me.CommandCollection(i).Transaction = Me._transaction
                Next
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Transaction = Me._transaction
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Transaction = Me._transaction
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Transaction = Me._transaction
            End Set
        End Property

        Protected ReadOnly Property CommandCollection() As Global.System.Data.OleDb.OleDbCommand()
            Get
                If (Me._commandCollection Is Nothing) Then Me.InitCommandCollection()
                Return Me._commandCollection
            End Get
        End Property

        Public Property ClearBeforeFill() As Boolean
            Get
                Return Me._clearBeforeFill
            End Get
            Set(ByVal value As Boolean)
                Me._clearBeforeFill = value
            End Set
        End Property

        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.OleDb.OleDbDataAdapter()
            Dim tableMapping As New Global.System.Data.Common.DataTableMapping()
            tableMapping.SourceTable = "Table"
            ' Maps the result set onto the GeneralAttributes data table under the same column
            ' names.
            tableMapping.DataSetTable = "GeneralAttributes"
            tableMapping.ColumnMappings.Add("Name", "Name")
            tableMapping.ColumnMappings.Add("TextValue", "TextValue")
            tableMapping.ColumnMappings.Add("NumValue", "NumValue")
            Me._adapter.TableMappings.Add(tableMapping)
            Me._adapter.DeleteCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.DeleteCommand.Connection = Me.Connection
            ' Deletes by the row's original Name, a text key sent as WChar.
            Me._adapter.DeleteCommand.CommandText = "DELETE FROM GeneralAttributes WHERE Name = ?"
            Me._adapter.DeleteCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_Name", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Name", Global.System.Data.DataRowVersion.Original, False, Nothing))
            Me._adapter.InsertCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.InsertCommand.Connection = Me.Connection
            ' Name is inserted from the row, so the key is whatever the new row holds.
            Me._adapter.InsertCommand.CommandText = "INSERT INTO GeneralAttributes (Name, TextValue, NumValue) VALUES (?, ?, ?)"
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Name", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Name", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("TextValue", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "TextValue", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("NumValue", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "NumValue", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.UpdateCommand.Connection = Me.Connection
            ' Name is not in the SET list. Renaming an attribute in a row therefore has no effect
            ' in the database, and the WHERE clause still finds it by its original Name.
            Me._adapter.UpdateCommand.CommandText = "UPDATE GeneralAttributes SET TextValue = ?, NumValue = ? WHERE Name = ?"
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("TextValue", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "TextValue", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("NumValue", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "NumValue", Global.System.Data.DataRowVersion.Current, False, Nothing))
            ' The original Name binds to the last marker, after TextValue and NumValue.
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_Name", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Name", Global.System.Data.DataRowVersion.Original, False, Nothing))
        End Sub

        Private Sub InitConnection()
            Me._connection = New Global.System.Data.OleDb.OleDbConnection()
            ' The query and the write commands run on this connection until the setter replaces
            ' it.
            Me._connection.ConnectionString = ""
        End Sub

        Private Sub InitCommandCollection()
            ' Upper bound 0 gives one command.
            Me._commandCollection = New Global.System.Data.OleDb.OleDbCommand(0) {}
            Me._commandCollection(0) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(0).Connection = Me.Connection
            ' Every attribute row with its text and numeric value, in no set order.
            Me._commandCollection(0).CommandText = "SELECT Name, TextValue, NumValue FROM GeneralAttributes"
            Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
        End Sub

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, True)>
        Public Overridable Overloads Function Fill(ByVal dataTable As GlobalDatabase.GeneralAttributesDataTable) As Integer
            ' The only query, with no parameters.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(0)

            Me.Adapter.SelectCommand = cmd
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            ' Returns the number of rows loaded into the table.
            Return Me.Adapter.Fill(dataTable)
        End Function

        Public Overridable Overloads Function Update(ByVal dataTable As GlobalDatabase.GeneralAttributesDataTable) As Integer
            ' Added, Modified and Deleted rows go to the insert, update and delete above;
            ' Unchanged rows are skipped.
            Return Me.Adapter.Update(dataTable)
        End Function

        Public Overridable Overloads Function Update(ByVal dataSet As GlobalDatabase) As Integer
            ' Only the data table named GeneralAttributes in the data set is written.
            Return Me.Adapter.Update(dataSet, "GeneralAttributes")
        End Function

        Public Overridable Overloads Function Update(ByVal dataRow As Global.System.Data.DataRow) As Integer
            ' The one row is wrapped in an array, and its RowState picks the command.
            Return Me.Adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function

        Public Overridable Overloads Function Update(ByVal dataRows() As Global.System.Data.DataRow) As Integer
            ' Each row must have Name, TextValue and NumValue, since the parameters read those
            ' columns.
            Return Me.Adapter.Update(dataRows)
        End Function
    End Class

End Namespace
