Option Strict Off
Option Explicit On

' The cached results of the last source code scan of a project (<DataDir>\ml_temp_SourceScan.xml): one row per string found.
Partial Public Class SourceScanResultsCache
    Inherits Global.System.Data.DataSet

    ''' <summary>
    ''' Holds the one table of this dataset. InitClass creates it at construction, and InitVars
    ''' points it again at whatever table named "SourceScanResults" the dataset holds, so after a
    ''' clone or a load it refers to this instance's own table and not to another's.
    ''' </summary>
    Private tableSourceScanResults As SourceScanResultsDataTable

    ''' <summary>
    ''' The schema is built between BeginInit and EndInit, so the dataset goes through the table and
    ''' constraint setup in InitClass as one ISupportInitialize initialization rather than step by
    ''' step.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.BeginInit()
        Me.InitClass()
        Me.EndInit()
    End Sub

    ''' <summary>
    ''' Browsable(False) hides the table from property grids, and
    ''' DesignerSerializationVisibility.Content makes a designer serialize the table's contents
    ''' rather than the reference. The getter hands back the cached field, which is Nothing if
    ''' InitVars found no table named "SourceScanResults".
    ''' </summary>
    <Global.System.ComponentModel.Browsable(False),
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property SourceScanResults() As SourceScanResultsDataTable
        Get
            Return Me.tableSourceScanResults
        End Get
    End Property

    ''' <summary>
    ''' MyBase.Clone copies the structure into a new SourceScanResultsCache. InitVars then binds the
    ''' clone's typed field to the clone's own "SourceScanResults" table, so that SourceScanResults
    ''' on the copy does not reach into the original's table.
    ''' </summary>
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As SourceScanResultsCache = CType(MyBase.Clone(), SourceScanResultsCache)
        cln.InitVars()
        Return cln
    End Function

    ''' <summary>
    ''' The base DataSet calls this hook to set up a derived dataset. It repeats the constructor's
    ''' steps, so a dataset set up this way gets the same table, namespace and key constraint.
    ''' </summary>
    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit()
        Me.InitClass()
        Me.EndInit()
    End Sub

    ''' <summary>
    ''' Looks the table up by name, so the name given in the table's parameterless constructor must
    ''' stay "SourceScanResults". If no such table exists, the field becomes Nothing and the
    ''' table-level InitVars is skipped instead of failing.
    ''' </summary>
    Friend Sub InitVars()
        Me.tableSourceScanResults = CType(MyBase.Tables("SourceScanResults"), SourceScanResultsDataTable)
        If (Not (Me.tableSourceScanResults) Is Nothing) Then Me.tableSourceScanResults.InitVars()
    End Sub

    ''' <summary>
    ''' DataSetName and Namespace are what appear as the root element and namespace when the cache
    ''' is written with WriteXml, so a file saved earlier reads back only while they stay the same.
    ''' With EnforceConstraints True, the unique key on SourceScanID is checked on every add and
    ''' load, and a duplicate ID raises a ConstraintException.
    ''' </summary>
    Private Sub InitClass()
        Me.DataSetName = "SourceScanResultsCache"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/SourceScanResultsCache.xsd"
        Me.EnforceConstraints = True
        Me.tableSourceScanResults = New SourceScanResultsDataTable()
        MyBase.Tables.Add(Me.tableSourceScanResults)
    End Sub

    Partial Public Class SourceScanResultsDataTable
        Inherits Global.System.Data.TypedTableBase(Of SourceScanResultsRow)

        ''' <summary>
        ''' One cached DataColumn per column, so the row properties skip a name lookup. Each is
        ''' created in InitClass and found again by name in InitVars, so renaming a column means
        ''' changing both places and the row property that reads it.
        ''' </summary>
        Private columnSourceScanID As Global.System.Data.DataColumn
        Private columnModuleName As Global.System.Data.DataColumn
        Private columnLineNumber As Global.System.Data.DataColumn
        Private columnColumnNumber As Global.System.Data.DataColumn
        Private columnStringID As Global.System.Data.DataColumn
        Private columnOriginalText As Global.System.Data.DataColumn
        Private columnIsHidden As Global.System.Data.DataColumn
        Private columnIndexOnLine As Global.System.Data.DataColumn
        Private columnStartOfStatement As Global.System.Data.DataColumn
        Private columnEndOfStatement As Global.System.Data.DataColumn
        Private columnIsVerbatim As Global.System.Data.DataColumn
        Private columnIsHiddenBlock As Global.System.Data.DataColumn
        Private columnCodeElement As Global.System.Data.DataColumn
        Private columnRelativeLineNumber As Global.System.Data.DataColumn
        Private columnNamedResource As Global.System.Data.DataColumn
        Private columnIsHiddenString As Global.System.Data.DataColumn
        Private columnIsInterpolatedString As Global.System.Data.DataColumn
        Private columnClassName As Global.System.Data.DataColumn
        Private columnIsController As Global.System.Data.DataColumn

        ''' <summary>
        ''' The table name set here is the key that the dataset's InitVars uses to find this table
        ''' again. InitClass then adds the 19 columns and the primary key.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.TableName = "SourceScanResults"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        ''' <summary>
        ''' Copies the name, prefix and capacity of an existing table. It copies CaseSensitive,
        ''' Locale and Namespace only where they differ from the owning dataset's values, and it
        ''' reads table.DataSet, so the source table must belong to a dataset. InitClass is not
        ''' called, so no columns are added and the column fields stay Nothing until InitVars runs.
        ''' </summary>
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then Me.CaseSensitive = table.CaseSensitive
            If (table.Locale.ToString() <> table.DataSet.Locale.ToString()) Then Me.Locale = table.Locale
            If (table.Namespace <> table.DataSet.Namespace) Then Me.Namespace = table.Namespace
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        ''' <summary>
        ''' The base constructor rebuilds the table, its columns and its rows from the serialized
        ''' data. InitVars then binds the column fields to those restored columns by name.
        ''' </summary>
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        ''' <summary>
        ''' Like every column accessor below, this returns the cached DataColumn. It can be Nothing
        ''' if InitVars ran on a table that lacks a column of that name, because the Columns indexer
        ''' yields Nothing for an unknown name.
        ''' </summary>
        Public ReadOnly Property SourceScanIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSourceScanID
            End Get
        End Property

        Public ReadOnly Property ModuleNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnModuleName
            End Get
        End Property

        Public ReadOnly Property LineNumberColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLineNumber
            End Get
        End Property

        Public ReadOnly Property ColumnNumberColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnColumnNumber
            End Get
        End Property

        Public ReadOnly Property StringIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnStringID
            End Get
        End Property

        Public ReadOnly Property OriginalTextColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOriginalText
            End Get
        End Property

        Public ReadOnly Property IsHiddenColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIsHidden
            End Get
        End Property

        Public ReadOnly Property IndexOnLineColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIndexOnLine
            End Get
        End Property

        Public ReadOnly Property StartOfStatementColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnStartOfStatement
            End Get
        End Property

        Public ReadOnly Property EndOfStatementColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnEndOfStatement
            End Get
        End Property

        Public ReadOnly Property IsVerbatimColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIsVerbatim
            End Get
        End Property

        Public ReadOnly Property IsHiddenBlockColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIsHiddenBlock
            End Get
        End Property

        Public ReadOnly Property CodeElementColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCodeElement
            End Get
        End Property

        Public ReadOnly Property RelativeLineNumberColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnRelativeLineNumber
            End Get
        End Property

        Public ReadOnly Property NamedResourceColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNamedResource
            End Get
        End Property

        Public ReadOnly Property IsHiddenStringColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIsHiddenString
            End Get
        End Property

        Public ReadOnly Property IsInterpolatedStringColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIsInterpolatedString
            End Get
        End Property

        Public ReadOnly Property ClassNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnClassName
            End Get
        End Property

        Public ReadOnly Property IsControllerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIsController
            End Get
        End Property

        ''' <summary>
        ''' Hidden from property grids. It is the same as Rows.Count and includes rows marked
        ''' Deleted that have not been accepted yet.
        ''' </summary>
        <Global.System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' The cast cannot fail for rows this table made, because NewRowFromBuilder builds every
        ''' one of them as a SourceScanResultsRow. An index outside 0 to Count - 1 throws from the
        ''' Rows collection.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As SourceScanResultsRow
            Get
                Return CType(Me.Rows(index), SourceScanResultsRow)
            End Get
        End Property

        ''' <summary>
        ''' The row must come from NewSourceScanResultsRow on this table and must not be attached
        ''' yet. Adding it runs the SourceScanID key check, so a missing or duplicate ID throws.
        ''' </summary>
        Public Overloads Sub AddSourceScanResultsRow(ByVal row As SourceScanResultsRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' ItemArray assigns by position, so the array order must match the column order in
        ''' InitClass: for example, StringID is the fifth entry (index 4) and IsController the
        ''' nineteenth (index 18). Every column gets a value, so none of the Is...Null checks report
        ''' true for a row added this way, unless a Nothing string is stored as DBNull. A
        ''' SourceScanID that is already in the table makes Rows.Add throw a ConstraintException,
        ''' and no row is added.
        ''' </summary>
        Public Overloads Function AddSourceScanResultsRow(ByVal SourceScanID As Integer, ByVal ModuleName As String, ByVal LineNumber As Integer, ByVal ColumnNumber As Integer, ByVal StringID As Integer, ByVal OriginalText As String, ByVal IsHidden As Boolean, ByVal IndexOnLine As Integer, ByVal StartOfStatement As Integer, ByVal EndOfStatement As Integer, ByVal IsVerbatim As Boolean, ByVal IsHiddenBlock As Boolean, ByVal CodeElement As String, ByVal RelativeLineNumber As Integer, ByVal NamedResource As String, ByVal IsHiddenString As Boolean, ByVal IsInterpolatedString As Boolean, ByVal ClassName As String, ByVal IsController As Boolean) As SourceScanResultsRow
            Dim row As SourceScanResultsRow = CType(Me.NewRow(), SourceScanResultsRow)
            Dim columnValuesArray() As Object = New Object() {SourceScanID, ModuleName, LineNumber, ColumnNumber, StringID, OriginalText, IsHidden, IndexOnLine, StartOfStatement, EndOfStatement, IsVerbatim, IsHiddenBlock, CodeElement, RelativeLineNumber, NamedResource, IsHiddenString, IsInterpolatedString, ClassName, IsController}
            row.ItemArray = columnValuesArray
            Me.Rows.Add(row)
            Return row
        End Function

        ''' <summary>
        ''' Rows.Find works only because InitClass makes SourceScanID the primary key. It returns
        ''' Nothing when no row has that ID; FindBySourceScanID(7), for example, gives the row whose
        ''' key is 7 or Nothing.
        ''' </summary>
        Public Function FindBySourceScanID(ByVal SourceScanID As Integer) As SourceScanResultsRow
            Return CType(Me.Rows.Find(New Object() {SourceScanID}), SourceScanResultsRow)
        End Function

        ''' <summary>
        ''' MyBase.Clone copies the columns and constraints without the rows. InitVars then binds
        ''' the copy's column fields to the copy's own columns, so its typed accessors do not point
        ''' at the original table's columns.
        ''' </summary>
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As SourceScanResultsDataTable = CType(MyBase.Clone(), SourceScanResultsDataTable)
            cln.InitVars()
            Return cln
        End Function

        ''' <summary>
        ''' The base class calls this when it needs a fresh table of the same kind, as Clone does.
        ''' Returning the typed table is what lets the cast in Clone succeed.
        ''' </summary>
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New SourceScanResultsDataTable()
        End Function

        ''' <summary>
        ''' Each lookup is by column name and must match the names used in InitClass exactly. A name
        ''' that is not found leaves its field Nothing, and the row property that reads it then
        ''' fails.
        ''' </summary>
        Friend Sub InitVars()
            Me.columnSourceScanID = MyBase.Columns("SourceScanID")
            Me.columnModuleName = MyBase.Columns("ModuleName")
            Me.columnLineNumber = MyBase.Columns("LineNumber")
            Me.columnColumnNumber = MyBase.Columns("ColumnNumber")
            Me.columnStringID = MyBase.Columns("StringID")
            Me.columnOriginalText = MyBase.Columns("OriginalText")
            Me.columnIsHidden = MyBase.Columns("IsHidden")
            Me.columnIndexOnLine = MyBase.Columns("IndexOnLine")
            Me.columnStartOfStatement = MyBase.Columns("StartOfStatement")
            Me.columnEndOfStatement = MyBase.Columns("EndOfStatement")
            Me.columnIsVerbatim = MyBase.Columns("IsVerbatim")
            Me.columnIsHiddenBlock = MyBase.Columns("IsHiddenBlock")
            Me.columnCodeElement = MyBase.Columns("CodeElement")
            Me.columnRelativeLineNumber = MyBase.Columns("RelativeLineNumber")
            Me.columnNamedResource = MyBase.Columns("NamedResource")
            Me.columnIsHiddenString = MyBase.Columns("IsHiddenString")
            Me.columnIsInterpolatedString = MyBase.Columns("IsInterpolatedString")
            Me.columnClassName = MyBase.Columns("ClassName")
            Me.columnIsController = MyBase.Columns("IsController")
        End Sub

        ''' <summary>
        ''' The order in which the columns are added here sets their ItemArray positions, which
        ''' AddSourceScanResultsRow relies on. MappingType.Element makes WriteXml write each value
        ''' as a child element of its row.
        ''' </summary>
        Private Sub InitClass()
            Me.columnSourceScanID = New Global.System.Data.DataColumn("SourceScanID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSourceScanID)
            Me.columnModuleName = New Global.System.Data.DataColumn("ModuleName", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnModuleName)
            Me.columnLineNumber = New Global.System.Data.DataColumn("LineNumber", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLineNumber)
            Me.columnColumnNumber = New Global.System.Data.DataColumn("ColumnNumber", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnColumnNumber)
            Me.columnStringID = New Global.System.Data.DataColumn("StringID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStringID)
            Me.columnOriginalText = New Global.System.Data.DataColumn("OriginalText", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOriginalText)
            Me.columnIsHidden = New Global.System.Data.DataColumn("IsHidden", GetType(Global.System.Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIsHidden)
            Me.columnIndexOnLine = New Global.System.Data.DataColumn("IndexOnLine", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIndexOnLine)
            Me.columnStartOfStatement = New Global.System.Data.DataColumn("StartOfStatement", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStartOfStatement)
            Me.columnEndOfStatement = New Global.System.Data.DataColumn("EndOfStatement", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEndOfStatement)
            Me.columnIsVerbatim = New Global.System.Data.DataColumn("IsVerbatim", GetType(Global.System.Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIsVerbatim)
            Me.columnIsHiddenBlock = New Global.System.Data.DataColumn("IsHiddenBlock", GetType(Global.System.Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIsHiddenBlock)
            Me.columnCodeElement = New Global.System.Data.DataColumn("CodeElement", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCodeElement)
            Me.columnRelativeLineNumber = New Global.System.Data.DataColumn("RelativeLineNumber", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnRelativeLineNumber)
            Me.columnNamedResource = New Global.System.Data.DataColumn("NamedResource", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNamedResource)
            Me.columnIsHiddenString = New Global.System.Data.DataColumn("IsHiddenString", GetType(Global.System.Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIsHiddenString)
            Me.columnIsInterpolatedString = New Global.System.Data.DataColumn("IsInterpolatedString", GetType(Global.System.Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIsInterpolatedString)
            Me.columnClassName = New Global.System.Data.DataColumn("ClassName", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnClassName)
            Me.columnIsController = New Global.System.Data.DataColumn("IsController", GetType(Global.System.Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIsController)
            ' The final True makes this unique constraint the table's primary key, which gives
            ' Rows.Find its key and rejects two rows with the same SourceScanID.
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnSourceScanID}, True))
            ' Only the key column rejects DBNull. Every other column accepts it, which is why the
            ' typed getters of the row class guard their casts and why each of those columns has
            ' an Is...Null and a Set...Null pair.
            Me.columnSourceScanID.AllowDBNull = False
        End Sub

        ''' <summary>
        ''' Returns a detached row with this table's schema and no values set. It becomes part of
        ''' Rows only once it is passed to AddSourceScanResultsRow, and it needs a SourceScanID
        ''' before that add can succeed.
        ''' </summary>
        Public Function NewSourceScanResultsRow() As SourceScanResultsRow
            Return CType(Me.NewRow(), SourceScanResultsRow)
        End Function

        ''' <summary>
        ''' Every row this table creates through NewRow comes from here, so the casts in Item,
        ''' FindBySourceScanID and NewSourceScanResultsRow hold.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New SourceScanResultsRow(builder)
        End Function

        ''' <summary>
        ''' Tells the base table which row type it holds, so the arrays of rows it builds are of
        ''' this type.
        ''' </summary>
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(SourceScanResultsRow)
        End Function

        ''' <summary>
        ''' Rows.Remove takes the row out of the table at once instead of marking it Deleted as
        ''' row.Delete would, so nothing is left to reject back.
        ''' </summary>
        Public Sub RemoveSourceScanResultsRow(ByVal row As SourceScanResultsRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class SourceScanResultsRow
        Inherits Global.System.Data.DataRow

        ''' <summary>
        ''' The owning table, cached when the row is built, so each property can reach its
        ''' DataColumn without looking it up by name.
        ''' </summary>
        Private tableSourceScanResults As SourceScanResultsDataTable

        ''' <summary>
        ''' Only the table's NewRowFromBuilder calls this, so every SourceScanResultsRow belongs to
        ''' a SourceScanResultsDataTable and the cast cannot fail.
        ''' </summary>
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableSourceScanResults = CType(Me.Table, SourceScanResultsDataTable)
        End Sub

        Public Property SourceScanID() As Integer
            Get
                ' Unlike the other getters this one has no guard, since the key column rejects
                ' DBNull for rows in the table. On a detached row whose ID was never set, the cast
                ' of DBNull throws a plain InvalidCastException.
                Return CType(Me(Me.tableSourceScanResults.SourceScanIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableSourceScanResults.SourceScanIDColumn) = value
            End Set
        End Property

        Public Property ModuleName() As String
            Get
                ' Casting DBNull to String throws InvalidCastException. The catch turns that into
                ' a StrongTypingException that names the column, so callers should test
                ' IsModuleNameNull before reading.
                Try
                    Return CType(Me(Me.tableSourceScanResults.ModuleNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ModuleName' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableSourceScanResults.ModuleNameColumn) = value
            End Set
        End Property

        Public Property LineNumber() As Integer
            Get
                ' The same guard holds for the Integer columns: a row whose LineNumber is DBNull
                ' throws a StrongTypingException on read rather than returning 0.
                Try
                    Return CType(Me(Me.tableSourceScanResults.LineNumberColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LineNumber' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableSourceScanResults.LineNumberColumn) = value
            End Set
        End Property

        Public Property ColumnNumber() As Integer
            Get
                Try
                    Return CType(Me(Me.tableSourceScanResults.ColumnNumberColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ColumnNumber' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableSourceScanResults.ColumnNumberColumn) = value
            End Set
        End Property

        Public Property StringID() As Integer
            Get
                ' StringID allows DBNull as well, so a scan result with no string ID assigned can
                ' be stored; read IsStringIDNull first to tell that case apart from a real ID.
                Try
                    Return CType(Me(Me.tableSourceScanResults.StringIDColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'StringID' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableSourceScanResults.StringIDColumn) = value
            End Set
        End Property

        Public Property OriginalText() As String
            Get
                Try
                    Return CType(Me(Me.tableSourceScanResults.OriginalTextColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'OriginalText' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableSourceScanResults.OriginalTextColumn) = value
            End Set
        End Property

        Public Property IsHidden() As Boolean
            Get
                Try
                    ' The Boolean columns have no default value either, so a row built with
                    ' NewSourceScanResultsRow and added without setting IsHidden throws here
                    ' rather than reading False.
                    Return CType(Me(Me.tableSourceScanResults.IsHiddenColumn), Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'IsHidden' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableSourceScanResults.IsHiddenColumn) = value
            End Set
        End Property

        Public Property IndexOnLine() As Integer
            Get
                Try
                    Return CType(Me(Me.tableSourceScanResults.IndexOnLineColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'IndexOnLine' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableSourceScanResults.IndexOnLineColumn) = value
            End Set
        End Property

        Public Property StartOfStatement() As Integer
            Get
                Try
                    ' StartOfStatement and EndOfStatement below are separate nullable Integer
                    ' columns, and nothing in this table checks that one is not greater than the
                    ' other.
                    Return CType(Me(Me.tableSourceScanResults.StartOfStatementColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'StartOfStatement' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableSourceScanResults.StartOfStatementColumn) = value
            End Set
        End Property

        Public Property EndOfStatement() As Integer
            Get
                Try
                    Return CType(Me(Me.tableSourceScanResults.EndOfStatementColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'EndOfStatement' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableSourceScanResults.EndOfStatementColumn) = value
            End Set
        End Property

        Public Property IsVerbatim() As Boolean
            Get
                Try
                    Return CType(Me(Me.tableSourceScanResults.IsVerbatimColumn), Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'IsVerbatim' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableSourceScanResults.IsVerbatimColumn) = value
            End Set
        End Property

        Public Property IsHiddenBlock() As Boolean
            Get
                Try
                    Return CType(Me(Me.tableSourceScanResults.IsHiddenBlockColumn), Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'IsHiddenBlock' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableSourceScanResults.IsHiddenBlockColumn) = value
            End Set
        End Property

        Public Property CodeElement() As String
            Get
                Try
                    Return CType(Me(Me.tableSourceScanResults.CodeElementColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'CodeElement' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableSourceScanResults.CodeElementColumn) = value
            End Set
        End Property

        Public Property RelativeLineNumber() As Integer
            Get
                Try
                    ' RelativeLineNumber is stored independently of LineNumber, and neither is
                    ' derived from the other here; each must be set on its own.
                    Return CType(Me(Me.tableSourceScanResults.RelativeLineNumberColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'RelativeLineNumber' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableSourceScanResults.RelativeLineNumberColumn) = value
            End Set
        End Property

        Public Property NamedResource() As String
            Get
                Try
                    ' NamedResource is a String column that may be DBNull, so the guard applies
                    ' here as for the other text columns.
                    Return CType(Me(Me.tableSourceScanResults.NamedResourceColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'NamedResource' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableSourceScanResults.NamedResourceColumn) = value
            End Set
        End Property

        Public Property IsHiddenString() As Boolean
            Get
                Try
                    Return CType(Me(Me.tableSourceScanResults.IsHiddenStringColumn), Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'IsHiddenString' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableSourceScanResults.IsHiddenStringColumn) = value
            End Set
        End Property

        Public Property IsInterpolatedString() As Boolean
            Get
                Try
                    Return CType(Me(Me.tableSourceScanResults.IsInterpolatedStringColumn), Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'IsInterpolatedString' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableSourceScanResults.IsInterpolatedStringColumn) = value
            End Set
        End Property

        Public Property ClassName() As String
            Get
                Try
                    Return CType(Me(Me.tableSourceScanResults.ClassNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ClassName' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableSourceScanResults.ClassNameColumn) = value
            End Set
        End Property

        Public Property IsController() As Boolean
            Get
                Try
                    ' IsController is the last column, so its position in ItemArray (index 18)
                    ' must stay last unless AddSourceScanResultsRow's array is reordered with it.
                    Return CType(Me(Me.tableSourceScanResults.IsControllerColumn), Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'IsController' in table 'SourceScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableSourceScanResults.IsControllerColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' Every Is...Null function from here on asks DataRow.IsNull for the cached column. It is
        ''' the way to read a nullable column without the StrongTypingException the typed getter
        ''' would throw.
        ''' </summary>
        Public Function IsModuleNameNull() As Boolean
            Return Me.IsNull(Me.tableSourceScanResults.ModuleNameColumn)
        End Function

        Public Sub SetModuleNameNull()
            ' Every Set...Null method from here on stores DBNull.Value, which the column accepts
            ' because only SourceScanID rejects nulls. That is also why SourceScanID has no such
            ' pair.
            Me(Me.tableSourceScanResults.ModuleNameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsLineNumberNull() As Boolean
            Return Me.IsNull(Me.tableSourceScanResults.LineNumberColumn)
        End Function

        Public Sub SetLineNumberNull()
            Me(Me.tableSourceScanResults.LineNumberColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsColumnNumberNull() As Boolean
            Return Me.IsNull(Me.tableSourceScanResults.ColumnNumberColumn)
        End Function

        Public Sub SetColumnNumberNull()
            Me(Me.tableSourceScanResults.ColumnNumberColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsStringIDNull() As Boolean
            ' After SetStringIDNull, this returns True and the StringID getter throws until a
            ' number is stored again.
            Return Me.IsNull(Me.tableSourceScanResults.StringIDColumn)
        End Function

        Public Sub SetStringIDNull()
            Me(Me.tableSourceScanResults.StringIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsOriginalTextNull() As Boolean
            Return Me.IsNull(Me.tableSourceScanResults.OriginalTextColumn)
        End Function

        Public Sub SetOriginalTextNull()
            Me(Me.tableSourceScanResults.OriginalTextColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsIsHiddenNull() As Boolean
            Return Me.IsNull(Me.tableSourceScanResults.IsHiddenColumn)
        End Function

        Public Sub SetIsHiddenNull()
            ' A Boolean column set to DBNull is neither True nor False to the typed getter, which
            ' throws, so callers that treat a missing flag as False must check this first.
            Me(Me.tableSourceScanResults.IsHiddenColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsIndexOnLineNull() As Boolean
            Return Me.IsNull(Me.tableSourceScanResults.IndexOnLineColumn)
        End Function

        Public Sub SetIndexOnLineNull()
            Me(Me.tableSourceScanResults.IndexOnLineColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsStartOfStatementNull() As Boolean
            Return Me.IsNull(Me.tableSourceScanResults.StartOfStatementColumn)
        End Function

        Public Sub SetStartOfStatementNull()
            Me(Me.tableSourceScanResults.StartOfStatementColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsEndOfStatementNull() As Boolean
            Return Me.IsNull(Me.tableSourceScanResults.EndOfStatementColumn)
        End Function

        Public Sub SetEndOfStatementNull()
            Me(Me.tableSourceScanResults.EndOfStatementColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsIsVerbatimNull() As Boolean
            Return Me.IsNull(Me.tableSourceScanResults.IsVerbatimColumn)
        End Function

        Public Sub SetIsVerbatimNull()
            Me(Me.tableSourceScanResults.IsVerbatimColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsIsHiddenBlockNull() As Boolean
            Return Me.IsNull(Me.tableSourceScanResults.IsHiddenBlockColumn)
        End Function

        Public Sub SetIsHiddenBlockNull()
            Me(Me.tableSourceScanResults.IsHiddenBlockColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsCodeElementNull() As Boolean
            Return Me.IsNull(Me.tableSourceScanResults.CodeElementColumn)
        End Function

        Public Sub SetCodeElementNull()
            Me(Me.tableSourceScanResults.CodeElementColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsRelativeLineNumberNull() As Boolean
            Return Me.IsNull(Me.tableSourceScanResults.RelativeLineNumberColumn)
        End Function

        Public Sub SetRelativeLineNumberNull()
            Me(Me.tableSourceScanResults.RelativeLineNumberColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsNamedResourceNull() As Boolean
            Return Me.IsNull(Me.tableSourceScanResults.NamedResourceColumn)
        End Function

        Public Sub SetNamedResourceNull()
            Me(Me.tableSourceScanResults.NamedResourceColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsIsHiddenStringNull() As Boolean
            Return Me.IsNull(Me.tableSourceScanResults.IsHiddenStringColumn)
        End Function

        Public Sub SetIsHiddenStringNull()
            Me(Me.tableSourceScanResults.IsHiddenStringColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsIsInterpolatedStringNull() As Boolean
            Return Me.IsNull(Me.tableSourceScanResults.IsInterpolatedStringColumn)
        End Function

        Public Sub SetIsInterpolatedStringNull()
            Me(Me.tableSourceScanResults.IsInterpolatedStringColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsClassNameNull() As Boolean
            Return Me.IsNull(Me.tableSourceScanResults.ClassNameColumn)
        End Function

        Public Sub SetClassNameNull()
            Me(Me.tableSourceScanResults.ClassNameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsIsControllerNull() As Boolean
            Return Me.IsNull(Me.tableSourceScanResults.IsControllerColumn)
        End Function

        ''' <summary>
        ''' Last of the null pairs. A row whose columns are all cleared this way still keeps its
        ''' SourceScanID, since the key column has no such setter and rejects DBNull.
        ''' </summary>
        Public Sub SetIsControllerNull()
            Me(Me.tableSourceScanResults.IsControllerColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

End Class
