Option Strict Off
Option Explicit On

' The table adapters of the project store's Access database (.mlb/.mdb), read and written through OleDb.
Namespace MdbTranslationStoreTableAdapters

    <Global.System.ComponentModel.DesignerCategoryAttribute("code"),
     Global.System.ComponentModel.ToolboxItem(True),
     Global.System.ComponentModel.DataObjectAttribute(True)>
    Partial Public Class LanguagesTableAdapter
        Inherits Global.System.ComponentModel.Component

        ''' <summary>
        ''' Created on first read of the Adapter property rather than in the constructor. WithEvents
        ''' lets a Handles clause in this partial class attach to the adapter's events.
        ''' </summary>
        Private WithEvents _adapter As Global.System.Data.OleDb.OleDbDataAdapter
        ''' <summary>
        ''' Stays Nothing until the Connection property is read, which calls InitConnection, or
        ''' until a caller assigns a connection of its own.
        ''' </summary>
        Private _connection As Global.System.Data.OleDb.OleDbConnection
        ''' <summary>
        ''' Kept here only so the getter can hand it back; the setter also copies it onto every
        ''' command, and those copies are the ones ADO.NET actually uses.
        ''' </summary>
        Private _transaction As Global.System.Data.OleDb.OleDbTransaction
        ''' <summary>
        ''' Holds one element. Index 0 is the SELECT used by Fill, so its length drives the loops in
        ''' the Connection and Transaction setters.
        ''' </summary>
        Private _commandCollection() As Global.System.Data.OleDb.OleDbCommand
        ''' <summary>
        ''' Backing field for ClearBeforeFill. It decides whether Fill empties the target table
        ''' before loading rows.
        ''' </summary>
        Private _clearBeforeFill As Boolean

        ''' <summary>
        ''' Sets ClearBeforeFill to True, so a new adapter's Fill replaces the table's rows instead
        ''' of merging into them.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.ClearBeforeFill = True
        End Sub

        ''' <summary>
        ''' Lazy accessor. Every member that touches Adapter (Fill, the Update overloads, and both
        ''' setters) builds the adapter and its three commands on first use, and later calls reuse
        ''' that same instance.
        ''' </summary>
        Protected Friend ReadOnly Property Adapter() As Global.System.Data.OleDb.OleDbDataAdapter
            Get
                If (Me._adapter Is Nothing) Then Me.InitAdapter()
                Return Me._adapter
            End Get
        End Property

        ''' <summary>
        ''' Reading gives the shared connection and creates one on demand. Assigning repoints every
        ''' command this class owns, so Fill and Update run against the new connection.
        ''' </summary>
        Friend Property Connection() As Global.System.Data.OleDb.OleDbConnection
            Get
                If (Me._connection Is Nothing) Then Me.InitConnection()
                Return Me._connection
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbConnection)
                ' The field must be set before Me.Adapter is touched on the next line. On first
                ' use, Adapter runs InitAdapter, which reads Me.Connection. With the field already
                ' set, the new commands receive value directly, and InitConnection never creates
                ' an unused connection.
                Me._connection = value
                ' Each OleDbCommand keeps its own Connection reference, so storing the new
                ' connection in the field alone would leave these commands on the old one.
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Connection = value
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Connection = value
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Connection = value
                ' Walks the command array and so also covers the SELECT command. Because Fill
                ' installs CommandCollection(0) as the adapter's SelectCommand, that one command
                ' is repointed for both uses.
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    If (Not (Me.CommandCollection(i)) Is Nothing) Then Me.CommandCollection(i).Connection = value
                Next
            End Set
        End Property

        ''' <summary>
        ''' While a local transaction is pending on the connection, OleDb refuses to run a command
        ''' whose Transaction property is not that transaction. The setter therefore enlists every
        ''' command at once, and assigning Nothing releases them all.
        ''' </summary>
        Friend Property Transaction() As Global.System.Data.OleDb.OleDbTransaction
            Get
                Return Me._transaction
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbTransaction)
                Me._transaction = value
                ' The loop reads Me.CommandCollection, which builds the SELECT command if it does
                ' not exist yet, so the enlistment also reaches a SELECT created only now.
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    Me.CommandCollection(i).Transaction = Me._transaction
                Next
                ' These three commands exist as soon as Adapter is read, because InitAdapter
                ' creates all of them. The checks only matter if other code has cleared one.
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Transaction = Me._transaction
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Transaction = Me._transaction
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Transaction = Me._transaction
            End Set
        End Property

        ''' <summary>
        ''' Lazy accessor for the command array. It is built on first read by InitCommandCollection,
        ''' which pulls in Me.Connection and may create that connection too.
        ''' </summary>
        Protected ReadOnly Property CommandCollection() As Global.System.Data.OleDb.OleDbCommand()
            Get
                If (Me._commandCollection Is Nothing) Then Me.InitCommandCollection()
                Return Me._commandCollection
            End Get
        End Property

        ''' <summary>
        ''' When True, Fill empties the DataTable first, so it holds exactly the rows returned by
        ''' the SELECT. When False, the DataAdapter merges the rows: if the table has a primary key,
        ''' matching rows are refreshed; otherwise the incoming rows are appended beside the
        ''' existing ones.
        ''' </summary>
        Public Property ClearBeforeFill() As Boolean
            Get
                Return Me._clearBeforeFill
            End Get
            Set(ByVal value As Boolean)
                Me._clearBeforeFill = value
            End Set
        End Property

        ''' <summary>
        ''' Builds the adapter's result mapping and the three change commands that Update runs. Each
        ''' change command is bound to whatever Me.Connection holds at that moment.
        ''' </summary>
        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.OleDb.OleDbDataAdapter()
            Dim tableMapping As New Global.System.Data.Common.DataTableMapping()
            ' "Table" is the name DbDataAdapter.Fill gives an unnamed first result set. This
            ' mapping routes that result into the dataset table "Languages" whenever the adapter
            ' fills or updates through mappings.
            tableMapping.SourceTable = "Table"
            tableMapping.DataSetTable = "Languages"
            ' Database and dataset column names are identical. Renaming a column on one side
            ' requires editing the matching side of this pair as well as the SQL text below.
            tableMapping.ColumnMappings.Add("LanguageID", "LanguageID")
            tableMapping.ColumnMappings.Add("LanguageName", "LanguageName")
            tableMapping.ColumnMappings.Add("IetfLanguageTag", "IetfLanguageTag")
            tableMapping.ColumnMappings.Add("ColumnNumber", "ColumnNumber")
            Me._adapter.TableMappings.Add(tableMapping)
            ' Runs once for each row in the Deleted state during Update. A deleted row has no
            ' Current version, which is why its key is read from the Original version.
            Me._adapter.DeleteCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.DeleteCommand.Connection = Me.Connection
            ' OleDb binds "?" placeholders by position, not by parameter name, so the order of
            ' Parameters.Add calls must follow the order of the placeholders in CommandText.
            Me._adapter.DeleteCommand.CommandText = "DELETE FROM Languages WHERE LanguageID = ?"
            ' The arguments are: name, type, size 0, input direction, precision and scale 0,
            ' source column, row version, no null-mapping column, and no fixed value. At Update
            ' time the value is copied from the row's Original LanguageID, the key as it was
            ' loaded or last accepted.
            Me._adapter.DeleteCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_LanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageID", Global.System.Data.DataRowVersion.Original, False, Nothing))
            Me._adapter.InsertCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.InsertCommand.Connection = Me.Connection
            ' Runs for each row in the Added state. The key is supplied by the row itself, so
            ' LanguageID must be set in the DataRow before Update.
            Me._adapter.InsertCommand.CommandText = "INSERT INTO Languages (LanguageID, LanguageName, IetfLanguageTag, ColumnNumber) VALUES (?, ?, ?, ?)"
            ' Inserts take the Current version of every column, because an added row has no
            ' Original version.
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageID", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageName", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageName", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("IetfLanguageTag", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "IetfLanguageTag", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("ColumnNumber", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "ColumnNumber", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.UpdateCommand.Connection = Me.Connection
            ' The three SET placeholders take Current values, and the WHERE placeholder takes the
            ' Original key. For example, a row loaded with LanguageID 3 and renamed in memory
            ' sends (new name, tag, column number, 3), so the row with key 3 is the one rewritten.
            Me._adapter.UpdateCommand.CommandText = "UPDATE Languages SET LanguageName = ?, IetfLanguageTag = ?, ColumnNumber = ? WHERE LanguageID = ?"
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageName", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageName", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("IetfLanguageTag", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "IetfLanguageTag", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("ColumnNumber", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "ColumnNumber", Global.System.Data.DataRowVersion.Current, False, Nothing))
            ' This fourth parameter fills the WHERE placeholder. Moving it ahead of the SET
            ' parameters would shift every value by one position, because binding is positional.
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_LanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageID", Global.System.Data.DataRowVersion.Original, False, Nothing))
        End Sub

        ''' <summary>
        ''' Runs only when Connection is read before any connection was assigned. It creates a
        ''' connection object that is not opened here.
        ''' </summary>
        Private Sub InitConnection()
            Me._connection = New Global.System.Data.OleDb.OleDbConnection()
            Me._connection.ConnectionString = ""
        End Sub

        ''' <summary>
        ''' Builds the command array. The bound 0 in OleDbCommand(0) declares an upper index of 0,
        ''' giving a one-element array.
        ''' </summary>
        Private Sub InitCommandCollection()
            Me._commandCollection = New Global.System.Data.OleDb.OleDbCommand(0) {}
            Me._commandCollection(0) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(0).Connection = Me.Connection
            ' Selects the same four columns named in the table mapping, so every returned column
            ' lands in its same-named dataset column.
            Me._commandCollection(0).CommandText = "SELECT LanguageID, LanguageName, IetfLanguageTag, ColumnNumber FROM Languages"
            Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
        End Sub

        ''' <summary>
        ''' DataObjectMethodAttribute with Fill and True marks this method as the default fill
        ''' method for design-time data-source tools.
        ''' </summary>
        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, True)>
        Public Overridable Overloads Function Fill(ByVal dataTable As MdbTranslationStore.LanguagesDataTable) As Integer
            ' Fetches the array through the property, which builds it on the first call, so Fill
            ' works on a brand-new adapter.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(0)

            ' Installs the SELECT each call. Adapter has no SelectCommand of its own, and Fill
            ' would fail without one.
            Me.Adapter.SelectCommand = cmd
            ' Clearing happens before the query runs. If the query then throws, the table has
            ' already been emptied.
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            ' Returns the number of rows added or refreshed in the table. DbDataAdapter.Fill opens
            ' the connection if it is closed and closes it again afterwards, but leaves an already
            ' open connection open.
            Return Me.Adapter.Fill(dataTable)
        End Function

        ''' <summary>
        ''' DbDataAdapter.Update sends one INSERT, UPDATE or DELETE for each Added, Modified or
        ''' Deleted row and skips Unchanged rows. It returns the count of rows it saved. If a
        ''' command affects no rows, it raises DBConcurrencyException, and on success it accepts
        ''' each row's changes.
        ''' </summary>
        Public Overridable Overloads Function Update(ByVal dataTable As MdbTranslationStore.LanguagesDataTable) As Integer
            Return Me.Adapter.Update(dataTable)
        End Function

        ''' <summary>
        ''' Updates only the dataset table named "Languages". Pending changes in the dataset's other
        ''' tables need their own adapters' Update calls.
        ''' </summary>
        Public Overridable Overloads Function Update(ByVal dataSet As MdbTranslationStore) As Integer
            Return Me.Adapter.Update(dataSet, "Languages")
        End Function

        ''' <summary>
        ''' Wraps the single row in a one-element array and uses the array overload of
        ''' DbDataAdapter.Update, so it follows the same per-row-state rules.
        ''' </summary>
        Public Overridable Overloads Function Update(ByVal dataRow As Global.System.Data.DataRow) As Integer
            Return Me.Adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function

        ''' <summary>
        ''' Each row is dispatched by its RowState. A row still Unchanged sends nothing and does not
        ''' add to the returned count.
        ''' </summary>
        Public Overridable Overloads Function Update(ByVal dataRows() As Global.System.Data.DataRow) As Integer
            Return Me.Adapter.Update(dataRows)
        End Function
    End Class

    <Global.System.ComponentModel.DesignerCategoryAttribute("code"),
     Global.System.ComponentModel.ToolboxItem(True),
     Global.System.ComponentModel.DataObjectAttribute(True)>
    Partial Public Class GeneralIdsTableAdapter
        Inherits Global.System.ComponentModel.Component

        ''' <summary>
        ''' Lazily built by InitAdapter, like the other adapters here, but with GeneralIds commands
        ''' keyed on StringID.
        ''' </summary>
        Private WithEvents _adapter As Global.System.Data.OleDb.OleDbDataAdapter
        ''' <summary>
        ''' Shared with all four commands once it is created or assigned. Repoint it through the
        ''' Connection property, not by writing this field.
        ''' </summary>
        Private _connection As Global.System.Data.OleDb.OleDbConnection
        Private _transaction As Global.System.Data.OleDb.OleDbTransaction
        ''' <summary>
        ''' Holds only the GeneralIds SELECT, at index 0.
        ''' </summary>
        Private _commandCollection() As Global.System.Data.OleDb.OleDbCommand
        Private _clearBeforeFill As Boolean

        ''' <summary>
        ''' With ClearBeforeFill True, a Fill on a table already holding GeneralIds rows starts from
        ''' empty.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.ClearBeforeFill = True
        End Sub

        Protected Friend ReadOnly Property Adapter() As Global.System.Data.OleDb.OleDbDataAdapter
            Get
                If (Me._adapter Is Nothing) Then Me.InitAdapter()
                Return Me._adapter
            End Get
        End Property

        ''' <summary>
        ''' Setting it also moves the insert, update, delete and select commands. That keeps all
        ''' GeneralIds traffic on the one connection that a transaction may belong to.
        ''' </summary>
        Friend Property Connection() As Global.System.Data.OleDb.OleDbConnection
            Get
                If (Me._connection Is Nothing) Then Me.InitConnection()
                Return Me._connection
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbConnection)
                ' Stored first so that a first-time Adapter read inside this setter builds its
                ' commands on the incoming connection.
                Me._connection = value
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Connection = value
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Connection = value
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Connection = value
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    If (Not (Me.CommandCollection(i)) Is Nothing) Then Me.CommandCollection(i).Connection = value
                Next
            End Set
        End Property

        ''' <summary>
        ''' Every GeneralIds command gets the same transaction, so a batch of inserts and updates
        ''' commits or rolls back together on that connection.
        ''' </summary>
        Friend Property Transaction() As Global.System.Data.OleDb.OleDbTransaction
            Get
                Return Me._transaction
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbTransaction)
                Me._transaction = value
                ' The loop does not check for empty array slots. It relies on
                ' InitCommandCollection having filled index 0.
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

        ''' <summary>
        ''' Maps the result set onto "GeneralIds" and prepares commands that locate rows by the
        ''' integer StringID alone.
        ''' </summary>
        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.OleDb.OleDbDataAdapter()
            Dim tableMapping As New Global.System.Data.Common.DataTableMapping()
            tableMapping.SourceTable = "Table"
            tableMapping.DataSetTable = "GeneralIds"
            tableMapping.ColumnMappings.Add("StringID", "StringID")
            tableMapping.ColumnMappings.Add("Comment", "Comment")
            tableMapping.ColumnMappings.Add("ResourceName", "ResourceName")
            Me._adapter.TableMappings.Add(tableMapping)
            Me._adapter.DeleteCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.DeleteCommand.Connection = Me.Connection
            ' Removes exactly the row whose StringID equals the deleted DataRow's Original
            ' StringID. If another process already removed it, no row is affected and Update
            ' reports a concurrency error.
            Me._adapter.DeleteCommand.CommandText = "DELETE FROM GeneralIds WHERE StringID = ?"
            Me._adapter.DeleteCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "StringID", Global.System.Data.DataRowVersion.Original, False, Nothing))
            Me._adapter.InsertCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.InsertCommand.Connection = Me.Connection
            ' The placeholders follow StringID, Comment, ResourceName, and the three
            ' Parameters.Add calls below repeat that order.
            Me._adapter.InsertCommand.CommandText = "INSERT INTO GeneralIds (StringID, Comment, ResourceName) VALUES (?, ?, ?)"
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "StringID", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Comment", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Comment", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("ResourceName", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "ResourceName", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.UpdateCommand.Connection = Me.Connection
            ' Only Comment and ResourceName are rewritten. The key's Original value selects the
            ' row, so an edited StringID in the DataRow is never sent as a new value.
            Me._adapter.UpdateCommand.CommandText = "UPDATE GeneralIds SET Comment = ?, ResourceName = ? WHERE StringID = ?"
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Comment", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Comment", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("ResourceName", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "ResourceName", Global.System.Data.DataRowVersion.Current, False, Nothing))
            ' Third parameter for the third placeholder. It uses the Original version, so the row
            ' is found by the key it had when loaded.
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "StringID", Global.System.Data.DataRowVersion.Original, False, Nothing))
        End Sub

        Private Sub InitConnection()
            Me._connection = New Global.System.Data.OleDb.OleDbConnection()
            Me._connection.ConnectionString = ""
        End Sub

        ''' <summary>
        ''' Same layout as the other adapters: a one-element array with the SELECT at index 0.
        ''' </summary>
        Private Sub InitCommandCollection()
            Me._commandCollection = New Global.System.Data.OleDb.OleDbCommand(0) {}
            Me._commandCollection(0) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(0).Connection = Me.Connection
            ' Column list matches the three column mappings added in InitAdapter.
            Me._commandCollection(0).CommandText = "SELECT StringID, Comment, ResourceName FROM GeneralIds"
            Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
        End Sub

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, True)>
        Public Overridable Overloads Function Fill(ByVal dataTable As MdbTranslationStore.GeneralIdsDataTable) As Integer
            ' Built lazily if this is the first use of the command array.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(0)

            Me.Adapter.SelectCommand = cmd
            ' Skipped when a caller sets ClearBeforeFill to False to load GeneralIds rows on top
            ' of the existing ones.
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            ' The return value counts rows loaded into the GeneralIds table, not rows in the
            ' database table.
            Return Me.Adapter.Fill(dataTable)
        End Function

        ''' <summary>
        ''' Saves the GeneralIds table's pending changes through the commands from InitAdapter. It
        ''' returns how many rows were saved.
        ''' </summary>
        Public Overridable Overloads Function Update(ByVal dataTable As MdbTranslationStore.GeneralIdsDataTable) As Integer
            Return Me.Adapter.Update(dataTable)
        End Function

        Public Overridable Overloads Function Update(ByVal dataSet As MdbTranslationStore) As Integer
            ' Passes the dataset table name. Only that table's changed rows are sent.
            Return Me.Adapter.Update(dataSet, "GeneralIds")
        End Function

        Public Overridable Overloads Function Update(ByVal dataRow As Global.System.Data.DataRow) As Integer
            ' The single-row overload still goes through the array overload of
            ' DbDataAdapter.Update.
            Return Me.Adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function

        Public Overridable Overloads Function Update(ByVal dataRows() As Global.System.Data.DataRow) As Integer
            Return Me.Adapter.Update(dataRows)
        End Function
    End Class

    <Global.System.ComponentModel.DesignerCategoryAttribute("code"),
     Global.System.ComponentModel.ToolboxItem(True),
     Global.System.ComponentModel.DataObjectAttribute(True)>
    Partial Public Class GeneralTextsTableAdapter
        Inherits Global.System.ComponentModel.Component

        ''' <summary>
        ''' Lazily built adapter for GeneralTexts, whose rows are identified by the pair StringID
        ''' and LanguageID.
        ''' </summary>
        Private WithEvents _adapter As Global.System.Data.OleDb.OleDbDataAdapter
        Private _connection As Global.System.Data.OleDb.OleDbConnection
        ''' <summary>
        ''' Mirrors the last transaction assigned. The commands themselves carry the reference
        ''' ADO.NET uses.
        ''' </summary>
        Private _transaction As Global.System.Data.OleDb.OleDbTransaction
        Private _commandCollection() As Global.System.Data.OleDb.OleDbCommand
        Private _clearBeforeFill As Boolean

        ''' <summary>
        ''' ClearBeforeFill starts True here as in the other adapters, so repeated Fill calls do not
        ''' accumulate copies.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.ClearBeforeFill = True
        End Sub

        Protected Friend ReadOnly Property Adapter() As Global.System.Data.OleDb.OleDbDataAdapter
            Get
                If (Me._adapter Is Nothing) Then Me.InitAdapter()
                Return Me._adapter
            End Get
        End Property

        ''' <summary>
        ''' Assigning a connection here moves all four GeneralTexts commands onto it in one step.
        ''' </summary>
        Friend Property Connection() As Global.System.Data.OleDb.OleDbConnection
            Get
                If (Me._connection Is Nothing) Then Me.InitConnection()
                Return Me._connection
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbConnection)
                ' Must precede the Me.Adapter reads below. Otherwise a first-time InitAdapter
                ' would fetch Me.Connection, find the field empty, and create a separate
                ' connection.
                Me._connection = value
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Connection = value
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Connection = value
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Connection = value
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    If (Not (Me.CommandCollection(i)) Is Nothing) Then Me.CommandCollection(i).Connection = value
                Next
            End Set
        End Property

        ''' <summary>
        ''' Enlists the SELECT and the three change commands. A GeneralTexts Fill or Update can then
        ''' run inside a transaction the caller opened on the shared connection.
        ''' </summary>
        Friend Property Transaction() As Global.System.Data.OleDb.OleDbTransaction
            Get
                Return Me._transaction
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbTransaction)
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

        ''' <summary>
        ''' Besides the four-column mapping, it prepares commands whose WHERE clauses need both key
        ''' columns, so one StringID can have a separate text per LanguageID.
        ''' </summary>
        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.OleDb.OleDbDataAdapter()
            Dim tableMapping As New Global.System.Data.Common.DataTableMapping()
            tableMapping.SourceTable = "Table"
            tableMapping.DataSetTable = "GeneralTexts"
            tableMapping.ColumnMappings.Add("StringID", "StringID")
            tableMapping.ColumnMappings.Add("LanguageID", "LanguageID")
            tableMapping.ColumnMappings.Add("LanguageText", "LanguageText")
            tableMapping.ColumnMappings.Add("Status", "Status")
            Me._adapter.TableMappings.Add(tableMapping)
            Me._adapter.DeleteCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.DeleteCommand.Connection = Me.Connection
            ' Two positional placeholders, filled in order by Original StringID and then Original
            ' LanguageID. Swapping the two Add calls would compare each key against the other
            ' column.
            Me._adapter.DeleteCommand.CommandText = "DELETE FROM GeneralTexts WHERE StringID = ? AND LanguageID = ?"
            Me._adapter.DeleteCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "StringID", Global.System.Data.DataRowVersion.Original, False, Nothing))
            Me._adapter.DeleteCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_LanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageID", Global.System.Data.DataRowVersion.Original, False, Nothing))
            Me._adapter.InsertCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.InsertCommand.Connection = Me.Connection
            ' The values are the two key columns, the text, and Status, in that order. All four
            ' must be set on the DataRow before Update.
            Me._adapter.InsertCommand.CommandText = "INSERT INTO GeneralTexts (StringID, LanguageID, LanguageText, Status) VALUES (?, ?, ?, ?)"
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "StringID", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageID", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageText", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageText", Global.System.Data.DataRowVersion.Current, False, Nothing))
            ' Status is sent as an unsigned one-byte integer, so values outside 0 to 255 cannot be
            ' carried by this parameter type.
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Status", Global.System.Data.OleDb.OleDbType.UnsignedTinyInt, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Status", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.UpdateCommand.Connection = Me.Connection
            ' Four placeholders: two SET values from the Current row, then two key values from the
            ' Original row. For example, StringID 10 with LanguageID 2 sends (text, status, 10,
            ' 2).
            Me._adapter.UpdateCommand.CommandText = "UPDATE GeneralTexts SET LanguageText = ?, Status = ? WHERE StringID = ? AND LanguageID = ?"
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("LanguageText", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageText", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Status", Global.System.Data.OleDb.OleDbType.UnsignedTinyInt, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Status", Global.System.Data.DataRowVersion.Current, False, Nothing))
            ' The two Original key parameters come last because their placeholders come after the
            ' SET list in the SQL text.
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "StringID", Global.System.Data.DataRowVersion.Original, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_LanguageID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "LanguageID", Global.System.Data.DataRowVersion.Original, False, Nothing))
        End Sub

        Private Sub InitConnection()
            Me._connection = New Global.System.Data.OleDb.OleDbConnection()
            Me._connection.ConnectionString = ""
        End Sub

        ''' <summary>
        ''' A single SELECT returning all four GeneralTexts columns, with no filter. Fill therefore
        ''' loads every text for every language.
        ''' </summary>
        Private Sub InitCommandCollection()
            Me._commandCollection = New Global.System.Data.OleDb.OleDbCommand(0) {}
            Me._commandCollection(0) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(0).Connection = Me.Connection
            Me._commandCollection(0).CommandText = "SELECT StringID, LanguageID, LanguageText, Status FROM GeneralTexts"
            Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
        End Sub

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, True)>
        Public Overridable Overloads Function Fill(ByVal dataTable As MdbTranslationStore.GeneralTextsDataTable) As Integer
            ' Reuses the same command object each call. Its connection and transaction are the
            ' ones last set through the properties.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(0)

            Me.Adapter.SelectCommand = cmd
            ' With the flag True, texts loaded earlier are discarded even if they had unsaved
            ' edits. Call Update first if those edits must be kept.
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            ' Counts the GeneralTexts rows added to or refreshed in the DataTable.
            Return Me.Adapter.Fill(dataTable)
        End Function

        ''' <summary>
        ''' Writes changed GeneralTexts rows. Rows with an edited key are still found by their
        ''' Original StringID and LanguageID.
        ''' </summary>
        Public Overridable Overloads Function Update(ByVal dataTable As MdbTranslationStore.GeneralTextsDataTable) As Integer
            Return Me.Adapter.Update(dataTable)
        End Function

        Public Overridable Overloads Function Update(ByVal dataSet As MdbTranslationStore) As Integer
            ' Works on the dataset's "GeneralTexts" table only.
            Return Me.Adapter.Update(dataSet, "GeneralTexts")
        End Function

        Public Overridable Overloads Function Update(ByVal dataRow As Global.System.Data.DataRow) As Integer
            ' Convenience wrapper for saving one changed row. A DBConcurrencyException still
            ' applies if the row's keys match nothing.
            Return Me.Adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function

        Public Overridable Overloads Function Update(ByVal dataRows() As Global.System.Data.DataRow) As Integer
            Return Me.Adapter.Update(dataRows)
        End Function
    End Class

    <Global.System.ComponentModel.DesignerCategoryAttribute("code"),
     Global.System.ComponentModel.ToolboxItem(True),
     Global.System.ComponentModel.DataObjectAttribute(True)>
    Partial Public Class PropertiesTableAdapter
        Inherits Global.System.ComponentModel.Component

        ''' <summary>
        ''' Lazily built adapter for Properties, whose rows are keyed by two text columns, Component
        ''' and Name.
        ''' </summary>
        Private WithEvents _adapter As Global.System.Data.OleDb.OleDbDataAdapter
        Private _connection As Global.System.Data.OleDb.OleDbConnection
        Private _transaction As Global.System.Data.OleDb.OleDbTransaction
        Private _commandCollection() As Global.System.Data.OleDb.OleDbCommand
        ''' <summary>
        ''' Read by Fill through the ClearBeforeFill property and set to True in the constructor.
        ''' </summary>
        Private _clearBeforeFill As Boolean

        Public Sub New()
            MyBase.New()
            Me.ClearBeforeFill = True
        End Sub

        Protected Friend ReadOnly Property Adapter() As Global.System.Data.OleDb.OleDbDataAdapter
            Get
                If (Me._adapter Is Nothing) Then Me.InitAdapter()
                Return Me._adapter
            End Get
        End Property

        ''' <summary>
        ''' Like the other adapters, assignment repoints every command. Getting the value creates a
        ''' connection only when none was assigned.
        ''' </summary>
        Friend Property Connection() As Global.System.Data.OleDb.OleDbConnection
            Get
                If (Me._connection Is Nothing) Then Me.InitConnection()
                Return Me._connection
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbConnection)
                ' Assigned before Me.Adapter is read, so a first-time InitAdapter binds its
                ' commands to this value.
                Me._connection = value
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Connection = value
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Connection = value
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Connection = value
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    If (Not (Me.CommandCollection(i)) Is Nothing) Then Me.CommandCollection(i).Connection = value
                Next
            End Set
        End Property

        ''' <summary>
        ''' The transaction also reaches the commands used when ContinueUpdateOnError is on. Rows
        ''' that fail then stay in the table while the others are written within the transaction.
        ''' </summary>
        Friend Property Transaction() As Global.System.Data.OleDb.OleDbTransaction
            Get
                Return Me._transaction
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbTransaction)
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

        ''' <summary>
        ''' Maps six columns and prepares commands keyed on Component plus Name, both sent as
        ''' Unicode text.
        ''' </summary>
        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.OleDb.OleDbDataAdapter()
            Dim tableMapping As New Global.System.Data.Common.DataTableMapping()
            tableMapping.SourceTable = "Table"
            tableMapping.DataSetTable = "Properties"
            tableMapping.ColumnMappings.Add("Component", "Component")
            tableMapping.ColumnMappings.Add("Name", "Name")
            tableMapping.ColumnMappings.Add("StringID", "StringID")
            tableMapping.ColumnMappings.Add("Selected", "Selected")
            tableMapping.ColumnMappings.Add("ResourceName", "ResourceName")
            tableMapping.ColumnMappings.Add("Hidden", "Hidden")
            Me._adapter.TableMappings.Add(tableMapping)
            Me._adapter.DeleteCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.DeleteCommand.Connection = Me.Connection
            ' Both key placeholders are filled from the Original version: Component first, then
            ' Name.
            Me._adapter.DeleteCommand.CommandText = "DELETE FROM Properties WHERE Component = ? AND Name = ?"
            Me._adapter.DeleteCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_Component", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Component", Global.System.Data.DataRowVersion.Original, False, Nothing))
            Me._adapter.DeleteCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_Name", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Name", Global.System.Data.DataRowVersion.Original, False, Nothing))
            Me._adapter.InsertCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.InsertCommand.Connection = Me.Connection
            ' Six placeholders in column order. Selected and Hidden are sent as Boolean, and
            ' StringID as an integer.
            Me._adapter.InsertCommand.CommandText = "INSERT INTO Properties (Component, Name, StringID, Selected, ResourceName, Hidden) VALUES (?, ?, ?, ?, ?, ?)"
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Component", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Component", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Name", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Name", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "StringID", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Selected", Global.System.Data.OleDb.OleDbType.[Boolean], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Selected", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("ResourceName", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "ResourceName", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Hidden", Global.System.Data.OleDb.OleDbType.[Boolean], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Hidden", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.UpdateCommand.Connection = Me.Connection
            ' The four SET placeholders come before the two WHERE placeholders. The six Add calls
            ' below must keep that order: StringID, Selected, ResourceName, Hidden, Component,
            ' Name.
            Me._adapter.UpdateCommand.CommandText = "UPDATE Properties SET StringID = ?, Selected = ?, ResourceName = ?, Hidden = ? WHERE Component = ? AND Name = ?"
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("StringID", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "StringID", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Selected", Global.System.Data.OleDb.OleDbType.[Boolean], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Selected", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("ResourceName", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "ResourceName", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Hidden", Global.System.Data.OleDb.OleDbType.[Boolean], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Hidden", Global.System.Data.DataRowVersion.Current, False, Nothing))
            ' The Original Component and Name locate the row, so edits to these two columns in the
            ' DataRow are not written by this command.
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_Component", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Component", Global.System.Data.DataRowVersion.Original, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_Name", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Name", Global.System.Data.DataRowVersion.Original, False, Nothing))
        End Sub

        Private Sub InitConnection()
            Me._connection = New Global.System.Data.OleDb.OleDbConnection()
            Me._connection.ConnectionString = ""
        End Sub

        ''' <summary>
        ''' Builds the one SELECT used by Fill for the Properties table.
        ''' </summary>
        Private Sub InitCommandCollection()
            Me._commandCollection = New Global.System.Data.OleDb.OleDbCommand(0) {}
            Me._commandCollection(0) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(0).Connection = Me.Connection
            ' Returns all six mapped columns for every row of Properties.
            Me._commandCollection(0).CommandText = "SELECT Component, Name, StringID, Selected, ResourceName, Hidden FROM Properties"
            Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
        End Sub

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, True)>
        Public Overridable Overloads Function Fill(ByVal dataTable As MdbTranslationStore.PropertiesDataTable) As Integer
            ' Built on first use, along with its connection binding.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(0)

            Me.Adapter.SelectCommand = cmd
            ' Clearing empties the Properties DataTable, including any rows still marked Added,
            ' Modified or Deleted.
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        ''' <summary>
        ''' Sends each changed Properties row through the matching command. It stops with an
        ''' exception at the first failing row unless ContinueUpdateOnError is True.
        ''' </summary>
        Public Overridable Overloads Function Update(ByVal dataTable As MdbTranslationStore.PropertiesDataTable) As Integer
            Return Me.Adapter.Update(dataTable)
        End Function

        Public Overridable Overloads Function Update(ByVal dataSet As MdbTranslationStore) As Integer
            ' Saves changes in the dataset's "Properties" table only.
            Return Me.Adapter.Update(dataSet, "Properties")
        End Function

        Public Overridable Overloads Function Update(ByVal dataRow As Global.System.Data.DataRow) As Integer
            ' Wraps one row so it can go through the array-based update path.
            Return Me.Adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function

        Public Overridable Overloads Function Update(ByVal dataRows() As Global.System.Data.DataRow) As Integer
            ' Rows are processed in array order. Each success is counted in the returned total.
            Return Me.Adapter.Update(dataRows)
        End Function

        ''' <summary>
        ''' Passes straight through to the DataAdapter. When True, a row whose command fails gets
        ''' its RowError set and is left unaccepted, and Update moves on to the next row instead of
        ''' throwing.
        ''' </summary>
        Public Property ContinueUpdateOnError() As Boolean
            Get
                Return Me.Adapter.ContinueUpdateOnError
            End Get
            Set(ByVal value As Boolean)
                Me.Adapter.ContinueUpdateOnError = value
            End Set
        End Property
    End Class

    <Global.System.ComponentModel.DesignerCategoryAttribute("code"),
     Global.System.ComponentModel.ToolboxItem(True),
     Global.System.ComponentModel.DataObjectAttribute(True)>
    Partial Public Class GeneralAttributesTableAdapter
        Inherits Global.System.ComponentModel.Component

        ''' <summary>
        ''' Lazily built adapter for GeneralAttributes, name/value rows keyed by the text column
        ''' Name.
        ''' </summary>
        Private WithEvents _adapter As Global.System.Data.OleDb.OleDbDataAdapter
        Private _connection As Global.System.Data.OleDb.OleDbConnection
        Private _transaction As Global.System.Data.OleDb.OleDbTransaction
        Private _commandCollection() As Global.System.Data.OleDb.OleDbCommand
        ''' <summary>
        ''' Defaults to True through the constructor.
        ''' </summary>
        Private _clearBeforeFill As Boolean

        Public Sub New()
            MyBase.New()
            Me.ClearBeforeFill = True
        End Sub

        Protected Friend ReadOnly Property Adapter() As Global.System.Data.OleDb.OleDbDataAdapter
            Get
                If (Me._adapter Is Nothing) Then Me.InitAdapter()
                Return Me._adapter
            End Get
        End Property

        ''' <summary>
        ''' Assignment moves the GeneralAttributes commands as a group. Reading the value creates a
        ''' connection only if none exists.
        ''' </summary>
        Friend Property Connection() As Global.System.Data.OleDb.OleDbConnection
            Get
                If (Me._connection Is Nothing) Then Me.InitConnection()
                Return Me._connection
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbConnection)
                ' The field is written first so the Adapter read below does not lead InitAdapter
                ' to create a second connection.
                Me._connection = value
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Connection = value
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Connection = value
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Connection = value
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    If (Not (Me.CommandCollection(i)) Is Nothing) Then Me.CommandCollection(i).Connection = value
                Next
            End Set
        End Property

        ''' <summary>
        ''' Setting Nothing detaches every GeneralAttributes command from the previous transaction.
        ''' </summary>
        Friend Property Transaction() As Global.System.Data.OleDb.OleDbTransaction
            Get
                Return Me._transaction
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbTransaction)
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

        ''' <summary>
        ''' Maps three columns and prepares commands that find a row by its Name.
        ''' </summary>
        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.OleDb.OleDbDataAdapter()
            Dim tableMapping As New Global.System.Data.Common.DataTableMapping()
            tableMapping.SourceTable = "Table"
            tableMapping.DataSetTable = "GeneralAttributes"
            tableMapping.ColumnMappings.Add("Name", "Name")
            tableMapping.ColumnMappings.Add("TextValue", "TextValue")
            tableMapping.ColumnMappings.Add("NumValue", "NumValue")
            Me._adapter.TableMappings.Add(tableMapping)
            Me._adapter.DeleteCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.DeleteCommand.Connection = Me.Connection
            ' One placeholder, filled from the deleted row's Original Name.
            Me._adapter.DeleteCommand.CommandText = "DELETE FROM GeneralAttributes WHERE Name = ?"
            Me._adapter.DeleteCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_Name", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Name", Global.System.Data.DataRowVersion.Original, False, Nothing))
            Me._adapter.InsertCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.InsertCommand.Connection = Me.Connection
            ' Name, TextValue and NumValue are inserted in that order. TextValue is Unicode text,
            ' and NumValue an integer.
            Me._adapter.InsertCommand.CommandText = "INSERT INTO GeneralAttributes (Name, TextValue, NumValue) VALUES (?, ?, ?)"
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Name", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Name", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("TextValue", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "TextValue", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("NumValue", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "NumValue", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.UpdateCommand.Connection = Me.Connection
            ' Rewrites both value columns of the row whose Original Name matches. For example, a
            ' row loaded with Name "X" sends (text, number, "X").
            Me._adapter.UpdateCommand.CommandText = "UPDATE GeneralAttributes SET TextValue = ?, NumValue = ? WHERE Name = ?"
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("TextValue", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "TextValue", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("NumValue", Global.System.Data.OleDb.OleDbType.[Integer], 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "NumValue", Global.System.Data.DataRowVersion.Current, False, Nothing))
            ' Last parameter for the WHERE placeholder. It uses the Original version.
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_Name", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "Name", Global.System.Data.DataRowVersion.Original, False, Nothing))
        End Sub

        Private Sub InitConnection()
            Me._connection = New Global.System.Data.OleDb.OleDbConnection()
            Me._connection.ConnectionString = ""
        End Sub

        ''' <summary>
        ''' Single SELECT for all rows of GeneralAttributes, stored at index 0.
        ''' </summary>
        Private Sub InitCommandCollection()
            Me._commandCollection = New Global.System.Data.OleDb.OleDbCommand(0) {}
            Me._commandCollection(0) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(0).Connection = Me.Connection
            Me._commandCollection(0).CommandText = "SELECT Name, TextValue, NumValue FROM GeneralAttributes"
            Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
        End Sub

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, True)>
        Public Overridable Overloads Function Fill(ByVal dataTable As MdbTranslationStore.GeneralAttributesDataTable) As Integer
            ' Fetched through the lazy property, so the first Fill also builds the command.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(0)

            Me.Adapter.SelectCommand = cmd
            ' Controlled by ClearBeforeFill. Setting it to False keeps rows loaded earlier in the
            ' DataTable.
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            ' The DataAdapter handles opening and closing a closed connection around the query.
            Return Me.Adapter.Fill(dataTable)
        End Function

        ''' <summary>
        ''' Saves added, edited and deleted attribute rows, and returns how many rows were saved.
        ''' </summary>
        Public Overridable Overloads Function Update(ByVal dataTable As MdbTranslationStore.GeneralAttributesDataTable) As Integer
            Return Me.Adapter.Update(dataTable)
        End Function

        Public Overridable Overloads Function Update(ByVal dataSet As MdbTranslationStore) As Integer
            ' Limits the update to the dataset table "GeneralAttributes".
            Return Me.Adapter.Update(dataSet, "GeneralAttributes")
        End Function

        Public Overridable Overloads Function Update(ByVal dataRow As Global.System.Data.DataRow) As Integer
            ' One-row form of Update, sharing the array overload's behaviour.
            Return Me.Adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function

        Public Overridable Overloads Function Update(ByVal dataRows() As Global.System.Data.DataRow) As Integer
            Return Me.Adapter.Update(dataRows)
        End Function
    End Class

    <Global.System.ComponentModel.DesignerCategoryAttribute("code"),
     Global.System.ComponentModel.ToolboxItem(True),
     Global.System.ComponentModel.DataObjectAttribute(True)>
    Partial Public Class IgnoredModulesTableAdapter
        Inherits Global.System.ComponentModel.Component

        ''' <summary>
        ''' Lazily built adapter for IgnoredModules, a one-column table whose only column is also
        ''' its key.
        ''' </summary>
        Private WithEvents _adapter As Global.System.Data.OleDb.OleDbDataAdapter
        Private _connection As Global.System.Data.OleDb.OleDbConnection
        Private _transaction As Global.System.Data.OleDb.OleDbTransaction
        Private _commandCollection() As Global.System.Data.OleDb.OleDbCommand
        ''' <summary>
        ''' Set to True by the constructor, like the other adapters.
        ''' </summary>
        Private _clearBeforeFill As Boolean

        Public Sub New()
            MyBase.New()
            Me.ClearBeforeFill = True
        End Sub

        Protected Friend ReadOnly Property Adapter() As Global.System.Data.OleDb.OleDbDataAdapter
            Get
                If (Me._adapter Is Nothing) Then Me.InitAdapter()
                Return Me._adapter
            End Get
        End Property

        ''' <summary>
        ''' Assignment updates every IgnoredModules command. It is the way to move this adapter onto
        ''' a shared connection.
        ''' </summary>
        Friend Property Connection() As Global.System.Data.OleDb.OleDbConnection
            Get
                If (Me._connection Is Nothing) Then Me.InitConnection()
                Return Me._connection
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbConnection)
                ' Stored before Me.Adapter is read, so commands built there use this connection.
                Me._connection = value
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then Me.Adapter.InsertCommand.Connection = value
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then Me.Adapter.DeleteCommand.Connection = value
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then Me.Adapter.UpdateCommand.Connection = value
                For i As Integer = 0 To Me.CommandCollection.Length - 1
                    If (Not (Me.CommandCollection(i)) Is Nothing) Then Me.CommandCollection(i).Connection = value
                Next
            End Set
        End Property

        ''' <summary>
        ''' Enlists all IgnoredModules commands in the given transaction, or in none when Nothing is
        ''' assigned.
        ''' </summary>
        Friend Property Transaction() As Global.System.Data.OleDb.OleDbTransaction
            Get
                Return Me._transaction
            End Get
            Set(ByVal value As Global.System.Data.OleDb.OleDbTransaction)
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

        ''' <summary>
        ''' Maps the single ModuleName column and prepares commands keyed on it.
        ''' </summary>
        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.OleDb.OleDbDataAdapter()
            Dim tableMapping As New Global.System.Data.Common.DataTableMapping()
            tableMapping.SourceTable = "Table"
            tableMapping.DataSetTable = "IgnoredModules"
            tableMapping.ColumnMappings.Add("ModuleName", "ModuleName")
            Me._adapter.TableMappings.Add(tableMapping)
            Me._adapter.DeleteCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.DeleteCommand.Connection = Me.Connection
            ' Deletes by the Original ModuleName. A row renamed in memory and then deleted is
            ' still removed under its stored name.
            Me._adapter.DeleteCommand.CommandText = "DELETE FROM IgnoredModules WHERE ModuleName = ?"
            Me._adapter.DeleteCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_ModuleName", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "ModuleName", Global.System.Data.DataRowVersion.Original, False, Nothing))
            Me._adapter.InsertCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.InsertCommand.Connection = Me.Connection
            ' One placeholder, filled from the Current ModuleName.
            Me._adapter.InsertCommand.CommandText = "INSERT INTO IgnoredModules (ModuleName) VALUES (?)"
            Me._adapter.InsertCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("ModuleName", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "ModuleName", Global.System.Data.DataRowVersion.Current, False, Nothing))
            Me._adapter.UpdateCommand = New Global.System.Data.OleDb.OleDbCommand()
            Me._adapter.UpdateCommand.Connection = Me.Connection
            ' Unlike the other adapters, this one writes the key column itself. A row loaded as
            ' "A" and edited to "B" sends SET ModuleName = "B" WHERE ModuleName = "A", which
            ' renames the stored entry.
            Me._adapter.UpdateCommand.CommandText = "UPDATE IgnoredModules SET ModuleName = ? WHERE ModuleName = ?"
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("ModuleName", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "ModuleName", Global.System.Data.DataRowVersion.Current, False, Nothing))
            ' The Original version fills the WHERE placeholder, so the row is found under its old
            ' name.
            Me._adapter.UpdateCommand.Parameters.Add(New Global.System.Data.OleDb.OleDbParameter("Original_ModuleName", Global.System.Data.OleDb.OleDbType.WChar, 0, Global.System.Data.ParameterDirection.Input, CType(0, Byte), CType(0, Byte), "ModuleName", Global.System.Data.DataRowVersion.Original, False, Nothing))
        End Sub

        Private Sub InitConnection()
            Me._connection = New Global.System.Data.OleDb.OleDbConnection()
            Me._connection.ConnectionString = ""
        End Sub

        ''' <summary>
        ''' Builds the one-element array holding the IgnoredModules SELECT.
        ''' </summary>
        Private Sub InitCommandCollection()
            Me._commandCollection = New Global.System.Data.OleDb.OleDbCommand(0) {}
            Me._commandCollection(0) = New Global.System.Data.OleDb.OleDbCommand()
            Me._commandCollection(0).Connection = Me.Connection
            ' Loads every ignored module name, unfiltered.
            Me._commandCollection(0).CommandText = "SELECT ModuleName FROM IgnoredModules"
            Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
        End Sub

        <Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, True)>
        Public Overridable Overloads Function Fill(ByVal dataTable As MdbTranslationStore.IgnoredModulesDataTable) As Integer
            ' Built on first use through the CommandCollection property.
            Dim cmd As Global.System.Data.OleDb.OleDbCommand = Me.CommandCollection(0)

            Me.Adapter.SelectCommand = cmd
            ' With ClearBeforeFill True, the DataTable ends up holding exactly the names now
            ' stored in the database.
            If (Me.ClearBeforeFill = True) Then dataTable.Clear()
            Return Me.Adapter.Fill(dataTable)
        End Function

        ''' <summary>
        ''' Inserts, renames or deletes names according to each row's state, and returns the number
        ''' of rows saved.
        ''' </summary>
        Public Overridable Overloads Function Update(ByVal dataTable As MdbTranslationStore.IgnoredModulesDataTable) As Integer
            Return Me.Adapter.Update(dataTable)
        End Function

        Public Overridable Overloads Function Update(ByVal dataSet As MdbTranslationStore) As Integer
            ' Saves only the dataset's "IgnoredModules" table.
            Return Me.Adapter.Update(dataSet, "IgnoredModules")
        End Function

        Public Overridable Overloads Function Update(ByVal dataRow As Global.System.Data.DataRow) As Integer
            ' Packs the row into an array for DbDataAdapter.Update.
            Return Me.Adapter.Update(New Global.System.Data.DataRow() {dataRow})
        End Function

        Public Overridable Overloads Function Update(ByVal dataRows() As Global.System.Data.DataRow) As Integer
            ' The last overload. Unchanged rows in the array are skipped and not counted.
            Return Me.Adapter.Update(dataRows)
        End Function
    End Class

End Namespace
