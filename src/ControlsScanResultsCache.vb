Option Strict Off
Option Explicit On

' The cached results of the last forms and controls scan of a project (<DataDir>\ml_temp_ControlsScan.xml), and which components were selected.
Partial Public Class ControlsScanResultsCache
    Inherits Global.System.Data.DataSet

    ''' <summary>
    ''' Typed handles to the two tables held in MyBase.Tables. InitClass sets them when the schema
    ''' is built, and InitVars sets them again by name, so the typed properties below stay in step
    ''' with the Tables collection.
    ''' </summary>
    Private tableControlsScanResults As ControlsScanResultsDataTable
    Private tableSelectedComponents As SelectedComponentsDataTable

    ''' <summary>
    ''' Builds the whole schema inside BeginInit/EndInit, so both tables and their key constraints
    ''' exist as soon as the set is constructed and before any rows are added or XML is read into
    ''' it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.BeginInit()
        Me.InitClass()
        Me.EndInit()
    End Sub

    ''' <summary>
    ''' Browsable(False) hides the table from property grids, while the Content setting makes
    ''' designers serialize the table's contents rather than the reference to it.
    ''' </summary>
    <Global.System.ComponentModel.Browsable(False),
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property ControlsScanResults() As ControlsScanResultsDataTable
        Get
            ' Returns the field rather than looking the name up in Tables, so it reflects whatever
            ' InitClass or the last InitVars assigned.
            Return Me.tableControlsScanResults
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(False),
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property SelectedComponents() As SelectedComponentsDataTable
        Get
            Return Me.tableSelectedComponents
        End Get
    End Property

    ''' <summary>
    ''' The base clone copies the structure into a new instance of this type. InitVars then points
    ''' the clone's table and column fields at the tables now in its own Tables collection, looked
    ''' up by name, so ControlsScanResults and SelectedComponents on the clone refer to the clone's
    ''' tables and not to stale ones.
    ''' </summary>
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As ControlsScanResultsCache = CType(MyBase.Clone(), ControlsScanResultsCache)
        cln.InitVars()
        Return cln
    End Function

    ''' <summary>
    ''' The base DataSet calls this when a derived set needs its schema built. It repeats the
    ''' constructor's steps so that both tables exist on this path as well.
    ''' </summary>
    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit()
        Me.InitClass()
        Me.EndInit()
    End Sub

    ''' <summary>
    ''' Looks each table up by name. If the Tables collection has no table of that name, the field
    ''' becomes Nothing and the null check skips rebinding its columns, so a partly filled set does
    ''' not throw here.
    ''' </summary>
    Friend Sub InitVars()
        ' The cast expects the table under this name to be a ControlsScanResultsDataTable; a plain
        ' DataTable with the same name would make CType throw.
        Me.tableControlsScanResults = CType(MyBase.Tables("ControlsScanResults"), ControlsScanResultsDataTable)
        If (Not (Me.tableControlsScanResults) Is Nothing) Then Me.tableControlsScanResults.InitVars()
        Me.tableSelectedComponents = CType(MyBase.Tables("SelectedComponents"), SelectedComponentsDataTable)
        If (Not (Me.tableSelectedComponents) Is Nothing) Then Me.tableSelectedComponents.InitVars()
    End Sub

    ''' <summary>
    ''' Meant for a set that has no tables yet. Running it a second time would add another table
    ''' with a name already in Tables, which Tables.Add rejects.
    ''' </summary>
    Private Sub InitClass()
        Me.DataSetName = "ControlsScanResultsCache"
        Me.Prefix = ""
        ' WriteXml and ReadXml use this set name and namespace for the root element and the rows.
        ' A cache file read back must carry the same namespace for its rows to land in these
        ' tables.
        Me.Namespace = "http://tempuri.org/ControlsScanResultsCache.xsd"
        ' With constraints enforced, adding a row whose key matches an existing row throws a
        ' ConstraintException at once rather than at a later check.
        Me.EnforceConstraints = True
        Me.tableControlsScanResults = New ControlsScanResultsDataTable()
        MyBase.Tables.Add(Me.tableControlsScanResults)
        Me.tableSelectedComponents = New SelectedComponentsDataTable()
        MyBase.Tables.Add(Me.tableSelectedComponents)
    End Sub

    Partial Public Class ControlsScanResultsDataTable
        Inherits Global.System.Data.TypedTableBase(Of ControlsScanResultsRow)

        ''' <summary>
        ''' Column handles that every typed row property reads through. They are assigned in
        ''' InitClass, or in InitVars for a cloned or deserialized table, and stay Nothing until one
        ''' of those runs.
        ''' </summary>
        Private columnControlsScanID As Global.System.Data.DataColumn
        Private columnComponent As Global.System.Data.DataColumn
        Private columnFullName As Global.System.Data.DataColumn
        Private columnShortName As Global.System.Data.DataColumn
        Private columnControlType As Global.System.Data.DataColumn
        Private columnProgID As Global.System.Data.DataColumn
        Private columnOriginalText As Global.System.Data.DataColumn
        Private columnSortKey As Global.System.Data.DataColumn
        Private columnNodeType As Global.System.Data.DataColumn
        Private columnExpanded As Global.System.Data.DataColumn
        Private columnItemLevel As Global.System.Data.DataColumn
        Private columnArrayIndexOrCount As Global.System.Data.DataColumn
        Private columnCompilerName As Global.System.Data.DataColumn

        ''' <summary>
        ''' Sets the name that the set's InitVars looks up, then builds the thirteen columns and the
        ''' key constraint.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.TableName = "ControlsScanResults"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        ''' <summary>
        ''' Copies table-level settings from another table without building any columns.
        ''' CaseSensitive, Locale and Namespace are copied only where the source differs from its
        ''' own DataSet, so otherwise this table follows whichever set it joins. The source must
        ''' belong to a DataSet, because table.DataSet is read.
        ''' </summary>
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then Me.CaseSensitive = table.CaseSensitive
            ' Compares the two locales by their culture names through ToString, not by reference.
            If (table.Locale.ToString() <> table.DataSet.Locale.ToString()) Then Me.Locale = table.Locale
            If (table.Namespace <> table.DataSet.Namespace) Then Me.Namespace = table.Namespace
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        ''' <summary>
        ''' The base restores the table from the serialized data. InitVars then binds the column
        ''' fields by name, because InitClass does not run on this path.
        ''' </summary>
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property ControlsScanIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnControlsScanID
            End Get
        End Property

        Public ReadOnly Property ComponentColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnComponent
            End Get
        End Property

        Public ReadOnly Property FullNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFullName
            End Get
        End Property

        Public ReadOnly Property ShortNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnShortName
            End Get
        End Property

        Public ReadOnly Property ControlTypeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnControlType
            End Get
        End Property

        Public ReadOnly Property ProgIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnProgID
            End Get
        End Property

        Public ReadOnly Property OriginalTextColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOriginalText
            End Get
        End Property

        Public ReadOnly Property SortKeyColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSortKey
            End Get
        End Property

        Public ReadOnly Property NodeTypeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNodeType
            End Get
        End Property

        Public ReadOnly Property ExpandedColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnExpanded
            End Get
        End Property

        Public ReadOnly Property ItemLevelColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnItemLevel
            End Get
        End Property

        Public ReadOnly Property ArrayIndexOrCountColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnArrayIndexOrCount
            End Get
        End Property

        Public ReadOnly Property CompilerNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCompilerName
            End Get
        End Property

        ''' <summary>
        ''' Counts every entry in Rows, which includes rows marked Deleted but not yet accepted.
        ''' </summary>
        <Global.System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' Indexes Rows directly, so an index below 0, or at or above Count, throws from the base
        ''' collection.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As ControlsScanResultsRow
            Get
                Return CType(Me.Rows(index), ControlsScanResultsRow)
            End Get
        End Property

        ''' <summary>
        ''' Adds a row made by NewControlsScanResultsRow. Rows.Add throws if the row already belongs
        ''' to a table or breaks the key constraint.
        ''' </summary>
        Public Overloads Sub AddControlsScanResultsRow(ByVal row As ControlsScanResultsRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' The values go into ItemArray by position, so the argument order must match the column
        ''' order set in InitClass. For example, AddControlsScanResultsRow(3, ...) stores 3 in
        ''' ControlsScanID, and a second call with 3 fails the unique key.
        ''' </summary>
        Public Overloads Function AddControlsScanResultsRow(ByVal ControlsScanID As Integer, ByVal Component As String, ByVal FullName As String, ByVal ShortName As String, ByVal ControlType As String, ByVal ProgID As String, ByVal OriginalText As String, ByVal SortKey As String, ByVal NodeType As Integer, ByVal Expanded As Boolean, ByVal ItemLevel As Integer, ByVal ArrayIndexOrCount As Integer, ByVal CompilerName As String) As ControlsScanResultsRow
            Dim row As ControlsScanResultsRow = CType(Me.NewRow(), ControlsScanResultsRow)
            Dim columnValuesArray() As Object = New Object() {ControlsScanID, Component, FullName, ShortName, ControlType, ProgID, OriginalText, SortKey, NodeType, Expanded, ItemLevel, ArrayIndexOrCount, CompilerName}
            row.ItemArray = columnValuesArray
            Me.Rows.Add(row)
            Return row
        End Function

        ''' <summary>
        ''' Rows.Find searches the primary key, which InitClass makes ControlsScanID. It returns
        ''' Nothing when no row has that ID.
        ''' </summary>
        Public Function FindByControlsScanID(ByVal ControlsScanID As Integer) As ControlsScanResultsRow
            Return CType(Me.Rows.Find(New Object() {ControlsScanID}), ControlsScanResultsRow)
        End Function

        ''' <summary>
        ''' Works like the set's Clone: the base copies the structure, and InitVars then rebinds the
        ''' copy's column fields by name.
        ''' </summary>
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As ControlsScanResultsDataTable = CType(MyBase.Clone(), ControlsScanResultsDataTable)
            cln.InitVars()
            Return cln
        End Function

        ''' <summary>
        ''' The base calls this when it needs a fresh table of the same type, so clones and copies
        ''' keep the typed row and column members.
        ''' </summary>
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New ControlsScanResultsDataTable()
        End Function

        ''' <summary>
        ''' The names must match the ones given in InitClass exactly. A column missing from the
        ''' table leaves its field Nothing, and the matching row property then throws.
        ''' </summary>
        Friend Sub InitVars()
            Me.columnControlsScanID = MyBase.Columns("ControlsScanID")
            Me.columnComponent = MyBase.Columns("Component")
            Me.columnFullName = MyBase.Columns("FullName")
            Me.columnShortName = MyBase.Columns("ShortName")
            Me.columnControlType = MyBase.Columns("ControlType")
            Me.columnProgID = MyBase.Columns("ProgID")
            Me.columnOriginalText = MyBase.Columns("OriginalText")
            Me.columnSortKey = MyBase.Columns("SortKey")
            Me.columnNodeType = MyBase.Columns("NodeType")
            Me.columnExpanded = MyBase.Columns("Expanded")
            Me.columnItemLevel = MyBase.Columns("ItemLevel")
            Me.columnArrayIndexOrCount = MyBase.Columns("ArrayIndexOrCount")
            Me.columnCompilerName = MyBase.Columns("CompilerName")
        End Sub

        ''' <summary>
        ''' The order in which columns are created fixes the ItemArray positions used by
        ''' AddControlsScanResultsRow: ControlsScanID is at 0, Component at 1, and so on through
        ''' CompilerName at 12.
        ''' </summary>
        Private Sub InitClass()
            Me.columnControlsScanID = New Global.System.Data.DataColumn("ControlsScanID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnControlsScanID)
            Me.columnComponent = New Global.System.Data.DataColumn("Component", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnComponent)
            Me.columnFullName = New Global.System.Data.DataColumn("FullName", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFullName)
            Me.columnShortName = New Global.System.Data.DataColumn("ShortName", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnShortName)
            Me.columnControlType = New Global.System.Data.DataColumn("ControlType", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnControlType)
            Me.columnProgID = New Global.System.Data.DataColumn("ProgID", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnProgID)
            Me.columnOriginalText = New Global.System.Data.DataColumn("OriginalText", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOriginalText)
            Me.columnSortKey = New Global.System.Data.DataColumn("SortKey", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSortKey)
            Me.columnNodeType = New Global.System.Data.DataColumn("NodeType", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNodeType)
            Me.columnExpanded = New Global.System.Data.DataColumn("Expanded", GetType(Global.System.Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnExpanded)
            Me.columnItemLevel = New Global.System.Data.DataColumn("ItemLevel", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnItemLevel)
            Me.columnArrayIndexOrCount = New Global.System.Data.DataColumn("ArrayIndexOrCount", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnArrayIndexOrCount)
            Me.columnCompilerName = New Global.System.Data.DataColumn("CompilerName", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCompilerName)
            ' The final True makes this unique constraint the table's primary key, which
            ' FindByControlsScanID searches. The other twelve columns stay nullable and have no
            ' uniqueness rule.
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnControlsScanID}, True))
            Me.columnControlsScanID.AllowDBNull = False
        End Sub

        ''' <summary>
        ''' Returns a detached row with this table's schema. Its fields hold DBNull until they are
        ''' set, and the row joins the table only through AddControlsScanResultsRow(row), which
        ''' throws if ControlsScanID is still null.
        ''' </summary>
        Public Function NewControlsScanResultsRow() As ControlsScanResultsRow
            Return CType(Me.NewRow(), ControlsScanResultsRow)
        End Function

        ''' <summary>
        ''' NewRow calls this, which is why the casts in NewControlsScanResultsRow and in the Item
        ''' property succeed.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New ControlsScanResultsRow(builder)
        End Function

        ''' <summary>
        ''' Tells the base which row class this table produces; the base uses it when it builds
        ''' arrays of rows.
        ''' </summary>
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(ControlsScanResultsRow)
        End Function

        ''' <summary>
        ''' Rows.Remove drops the row from the table outright instead of leaving it marked Deleted,
        ''' so later change tracking sees no trace of it.
        ''' </summary>
        Public Sub RemoveControlsScanResultsRow(ByVal row As ControlsScanResultsRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class ControlsScanResultsRow
        Inherits Global.System.Data.DataRow

        ''' <summary>
        ''' Taken from the builder's table when the row is constructed, so each property reaches its
        ''' column without a lookup. A row therefore stays bound to the table that created it.
        ''' </summary>
        Private tableControlsScanResults As ControlsScanResultsDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableControlsScanResults = CType(Me.Table, ControlsScanResultsDataTable)
        End Sub

        ''' <summary>
        ''' Has no Try block because a row in the table cannot hold DBNull here. On a new detached
        ''' row that has not been set yet, however, the cast of DBNull to Integer still throws
        ''' InvalidCastException.
        ''' </summary>
        Public Property ControlsScanID() As Integer
            Get
                Return CType(Me(Me.tableControlsScanResults.ControlsScanIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableControlsScanResults.ControlsScanIDColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' DBNull cannot be cast to String, so the getter turns the InvalidCastException into a
        ''' StrongTypingException. Callers should test IsComponentNull first. Every nullable column
        ''' below follows the same pattern.
        ''' </summary>
        Public Property Component() As String
            Get
                Try
                    Return CType(Me(Me.tableControlsScanResults.ComponentColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Component' in table 'ControlsScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableControlsScanResults.ComponentColumn) = value
            End Set
        End Property

        Public Property FullName() As String
            Get
                Try
                    Return CType(Me(Me.tableControlsScanResults.FullNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FullName' in table 'ControlsScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableControlsScanResults.FullNameColumn) = value
            End Set
        End Property

        Public Property ShortName() As String
            Get
                Try
                    Return CType(Me(Me.tableControlsScanResults.ShortNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ShortName' in table 'ControlsScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableControlsScanResults.ShortNameColumn) = value
            End Set
        End Property

        Public Property ControlType() As String
            Get
                Try
                    Return CType(Me(Me.tableControlsScanResults.ControlTypeColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ControlType' in table 'ControlsScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableControlsScanResults.ControlTypeColumn) = value
            End Set
        End Property

        Public Property ProgID() As String
            Get
                Try
                    Return CType(Me(Me.tableControlsScanResults.ProgIDColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ProgID' in table 'ControlsScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableControlsScanResults.ProgIDColumn) = value
            End Set
        End Property

        Public Property OriginalText() As String
            Get
                Try
                    Return CType(Me(Me.tableControlsScanResults.OriginalTextColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'OriginalText' in table 'ControlsScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableControlsScanResults.OriginalTextColumn) = value
            End Set
        End Property

        Public Property SortKey() As String
            Get
                Try
                    Return CType(Me(Me.tableControlsScanResults.SortKeyColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SortKey' in table 'ControlsScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableControlsScanResults.SortKeyColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' NodeType is an Integer column with no default. Reading it while it holds DBNull throws
        ''' StrongTypingException, just as the string columns do, instead of giving zero.
        ''' </summary>
        Public Property NodeType() As Integer
            Get
                Try
                    Return CType(Me(Me.tableControlsScanResults.NodeTypeColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'NodeType' in table 'ControlsScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableControlsScanResults.NodeTypeColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' Expanded has no default either, so for a row added without it this getter throws rather
        ''' than returning False.
        ''' </summary>
        Public Property Expanded() As Boolean
            Get
                Try
                    Return CType(Me(Me.tableControlsScanResults.ExpandedColumn), Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Expanded' in table 'ControlsScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableControlsScanResults.ExpandedColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' ItemLevel has the same behaviour: an unset value throws on read, so IsItemLevelNull is
        ''' the way to find out whether it was filled.
        ''' </summary>
        Public Property ItemLevel() As Integer
            Get
                Try
                    Return CType(Me(Me.tableControlsScanResults.ItemLevelColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ItemLevel' in table 'ControlsScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableControlsScanResults.ItemLevelColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' ArrayIndexOrCount is read the same way and throws when it holds DBNull.
        ''' </summary>
        Public Property ArrayIndexOrCount() As Integer
            Get
                Try
                    Return CType(Me(Me.tableControlsScanResults.ArrayIndexOrCountColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ArrayIndexOrCount' in table 'ControlsScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableControlsScanResults.ArrayIndexOrCountColumn) = value
            End Set
        End Property

        Public Property CompilerName() As String
            Get
                Try
                    Return CType(Me(Me.tableControlsScanResults.CompilerNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'CompilerName' in table 'ControlsScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableControlsScanResults.CompilerNameColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' Call this before reading Component; it is the only way to find a DBNull value without an
        ''' exception.
        ''' </summary>
        Public Function IsComponentNull() As Boolean
            Return Me.IsNull(Me.tableControlsScanResults.ComponentColumn)
        End Function

        ''' <summary>
        ''' Writes DBNull.Value, which IsComponentNull tests for, and from then on reading Component
        ''' throws.
        ''' </summary>
        Public Sub SetComponentNull()
            Me(Me.tableControlsScanResults.ComponentColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFullNameNull() As Boolean
            Return Me.IsNull(Me.tableControlsScanResults.FullNameColumn)
        End Function

        Public Sub SetFullNameNull()
            Me(Me.tableControlsScanResults.FullNameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsShortNameNull() As Boolean
            Return Me.IsNull(Me.tableControlsScanResults.ShortNameColumn)
        End Function

        Public Sub SetShortNameNull()
            Me(Me.tableControlsScanResults.ShortNameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsControlTypeNull() As Boolean
            Return Me.IsNull(Me.tableControlsScanResults.ControlTypeColumn)
        End Function

        Public Sub SetControlTypeNull()
            Me(Me.tableControlsScanResults.ControlTypeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsProgIDNull() As Boolean
            Return Me.IsNull(Me.tableControlsScanResults.ProgIDColumn)
        End Function

        Public Sub SetProgIDNull()
            Me(Me.tableControlsScanResults.ProgIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsOriginalTextNull() As Boolean
            Return Me.IsNull(Me.tableControlsScanResults.OriginalTextColumn)
        End Function

        Public Sub SetOriginalTextNull()
            Me(Me.tableControlsScanResults.OriginalTextColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSortKeyNull() As Boolean
            Return Me.IsNull(Me.tableControlsScanResults.SortKeyColumn)
        End Function

        Public Sub SetSortKeyNull()
            Me(Me.tableControlsScanResults.SortKeyColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsNodeTypeNull() As Boolean
            Return Me.IsNull(Me.tableControlsScanResults.NodeTypeColumn)
        End Function

        Public Sub SetNodeTypeNull()
            Me(Me.tableControlsScanResults.NodeTypeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsExpandedNull() As Boolean
            Return Me.IsNull(Me.tableControlsScanResults.ExpandedColumn)
        End Function

        Public Sub SetExpandedNull()
            Me(Me.tableControlsScanResults.ExpandedColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsItemLevelNull() As Boolean
            Return Me.IsNull(Me.tableControlsScanResults.ItemLevelColumn)
        End Function

        Public Sub SetItemLevelNull()
            Me(Me.tableControlsScanResults.ItemLevelColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsArrayIndexOrCountNull() As Boolean
            Return Me.IsNull(Me.tableControlsScanResults.ArrayIndexOrCountColumn)
        End Function

        Public Sub SetArrayIndexOrCountNull()
            Me(Me.tableControlsScanResults.ArrayIndexOrCountColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' Like the other IsXxxNull checks, this reads the stored value through IsNull without
        ''' casting, so it never throws for DBNull.
        ''' </summary>
        Public Function IsCompilerNameNull() As Boolean
            Return Me.IsNull(Me.tableControlsScanResults.CompilerNameColumn)
        End Function

        Public Sub SetCompilerNameNull()
            Me(Me.tableControlsScanResults.CompilerNameColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    Partial Public Class SelectedComponentsDataTable
        Inherits Global.System.Data.TypedTableBase(Of SelectedComponentsRow)

        ''' <summary>
        ''' Component is the key column and IsSelected the flag stored for it. Both handles are
        ''' filled by InitClass or InitVars.
        ''' </summary>
        Private columnComponent As Global.System.Data.DataColumn
        Private columnIsSelected As Global.System.Data.DataColumn

        ''' <summary>
        ''' Builds the two columns and the key on a table named SelectedComponents, the name the
        ''' set's InitVars looks up.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.TableName = "SelectedComponents"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        ''' <summary>
        ''' Works like the copy constructor of the other table: it copies the settings that differ
        ''' from the source's DataSet and creates no columns.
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
        ''' InitClass does not run when the table is deserialized, so InitVars binds the two column
        ''' fields by name.
        ''' </summary>
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property ComponentColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnComponent
            End Get
        End Property

        Public ReadOnly Property IsSelectedColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIsSelected
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As SelectedComponentsRow
            Get
                Return CType(Me.Rows(index), SelectedComponentsRow)
            End Get
        End Property

        Public Overloads Sub AddSelectedComponentsRow(ByVal row As SelectedComponentsRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Values are placed by position, with Component first and IsSelected second. Adding a
        ''' Component that is already present fails the key, so to change the selection of an
        ''' existing component, set IsSelected on the row that FindByComponent returns.
        ''' </summary>
        Public Overloads Function AddSelectedComponentsRow(ByVal Component As String, ByVal IsSelected As Boolean) As SelectedComponentsRow
            Dim row As SelectedComponentsRow = CType(Me.NewRow(), SelectedComponentsRow)
            Dim columnValuesArray() As Object = New Object() {Component, IsSelected}
            row.ItemArray = columnValuesArray
            Me.Rows.Add(row)
            Return row
        End Function

        ''' <summary>
        ''' Searches the primary key Component and returns Nothing when the name is absent. Matching
        ''' follows the table's CaseSensitive setting, which in a DataSet defaults to False, so a
        ''' name with different casing finds the same row.
        ''' </summary>
        Public Function FindByComponent(ByVal Component As String) As SelectedComponentsRow
            Return CType(Me.Rows.Find(New Object() {Component}), SelectedComponentsRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As SelectedComponentsDataTable = CType(MyBase.Clone(), SelectedComponentsDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New SelectedComponentsDataTable()
        End Function

        ''' <summary>
        ''' The names must match the ones in InitClass; a missing column leaves its field Nothing.
        ''' </summary>
        Friend Sub InitVars()
            Me.columnComponent = MyBase.Columns("Component")
            Me.columnIsSelected = MyBase.Columns("IsSelected")
        End Sub

        Private Sub InitClass()
            Me.columnComponent = New Global.System.Data.DataColumn("Component", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnComponent)
            Me.columnIsSelected = New Global.System.Data.DataColumn("IsSelected", GetType(Global.System.Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIsSelected)
            ' Makes Component the primary key, so each component name appears at most once.
            ' IsSelected has no rule and may hold DBNull.
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnComponent}, True))
            Me.columnComponent.AllowDBNull = False
        End Sub

        Public Function NewSelectedComponentsRow() As SelectedComponentsRow
            Return CType(Me.NewRow(), SelectedComponentsRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New SelectedComponentsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(SelectedComponentsRow)
        End Function

        Public Sub RemoveSelectedComponentsRow(ByVal row As SelectedComponentsRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class SelectedComponentsRow
        Inherits Global.System.Data.DataRow

        Private tableSelectedComponents As SelectedComponentsDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableSelectedComponents = CType(Me.Table, SelectedComponentsDataTable)
        End Sub

        ''' <summary>
        ''' Has no Try block because AllowDBNull is False for Component, so a row in the table
        ''' always holds a string here.
        ''' </summary>
        Public Property Component() As String
            Get
                Return CType(Me(Me.tableSelectedComponents.ComponentColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableSelectedComponents.ComponentColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' IsSelected is nullable, so a row added without it throws here. IsIsSelectedNull is how
        ''' to tell an unset value from False.
        ''' </summary>
        Public Property IsSelected() As Boolean
            Get
                Try
                    Return CType(Me(Me.tableSelectedComponents.IsSelectedColumn), Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'IsSelected' in table 'SelectedComponents' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableSelectedComponents.IsSelectedColumn) = value
            End Set
        End Property

        Public Function IsIsSelectedNull() As Boolean
            Return Me.IsNull(Me.tableSelectedComponents.IsSelectedColumn)
        End Function

        ''' <summary>
        ''' After this call IsIsSelectedNull returns True and reading IsSelected throws.
        ''' </summary>
        Public Sub SetIsSelectedNull()
            Me(Me.tableSelectedComponents.IsSelectedColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

End Class
