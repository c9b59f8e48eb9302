Option Strict Off
Option Explicit On

' The cached state of the HTML nodes of a project (<DataDir>\ml_temp_HtmlScan.xml): expanded or not, and the language shown.
Partial Public Class HtmlScanResultsCache
    Inherits Global.System.Data.DataSet

    ''' <summary>
    ''' Typed handle to the set's one table. InitClass creates it, and InitVars looks it up again by
    ''' the name "HtmlScanResults" after Clone, so the HtmlScanResults property returns the table
    ''' held in this instance's Tables collection.
    ''' </summary>
    Private tableHtmlScanResults As HtmlScanResultsDataTable

    ''' <summary>
    ''' Builds the schema between BeginInit and EndInit, so the table, its four columns and its
    ''' primary key are set up as one initialization step. A new cache starts with one empty table.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.BeginInit()
        Me.InitClass()
        Me.EndInit()
    End Sub

    <Global.System.ComponentModel.Browsable(False),
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property HtmlScanResults() As HtmlScanResultsDataTable
        Get
            Return Me.tableHtmlScanResults
        End Get
    End Property

    ''' <summary>
    ''' MyBase.Clone copies the schema but not the rows into a new instance. InitVars then rebinds
    ''' the table field by name, so the clone's property refers to the table the clone actually
    ''' holds.
    ''' </summary>
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As HtmlScanResultsCache = CType(MyBase.Clone(), HtmlScanResultsCache)
        cln.InitVars()
        Return cln
    End Function

    ''' <summary>
    ''' The base DataSet calls this hook when a derived set has to build its own schema. It repeats
    ''' the constructor's three steps, so both paths produce the same table and constraint.
    ''' </summary>
    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit()
        Me.InitClass()
        Me.EndInit()
    End Sub

    ''' <summary>
    ''' Rebinds the field by name after the Tables collection was filled by something other than
    ''' InitClass. If no table has that name, the lookup gives Nothing, the nested InitVars is
    ''' skipped, and HtmlScanResults returns Nothing.
    ''' </summary>
    Friend Sub InitVars()
        Me.tableHtmlScanResults = CType(MyBase.Tables("HtmlScanResults"), HtmlScanResultsDataTable)
        If (Not (Me.tableHtmlScanResults) Is Nothing) Then Me.tableHtmlScanResults.InitVars()
    End Sub

    ''' <summary>
    ''' DataSetName and Namespace become the root element name and the XML namespace when the set is
    ''' read or written as XML, so data saved under these values is tied to them.
    ''' </summary>
    Private Sub InitClass()
        Me.DataSetName = "HtmlScanResultsCache"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/HtmlScanResultsCache.xsd"
        ' With constraints enforced, a duplicate or missing NodeName is rejected by Rows.Add
        ' itself, not at some later validation step.
        Me.EnforceConstraints = True
        Me.tableHtmlScanResults = New HtmlScanResultsDataTable()
        MyBase.Tables.Add(Me.tableHtmlScanResults)
    End Sub

    Partial Public Class HtmlScanResultsDataTable
        Inherits Global.System.Data.TypedTableBase(Of HtmlScanResultsRow)

        ''' <summary>
        ''' Column objects cached by InitClass or InitVars. The typed row properties index rows
        ''' through these objects instead of looking columns up by name on each access.
        ''' </summary>
        Private columnNodeName As Global.System.Data.DataColumn
        Private columnExpanded As Global.System.Data.DataColumn
        Private columnOriginalText As Global.System.Data.DataColumn
        Private columnCurrentLanguage As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New()
            Me.TableName = "HtmlScanResults"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        ''' <summary>
        ''' Copies table-level settings from an existing table but creates no columns. table.DataSet
        ''' is read, so the table passed in must belong to a DataSet.
        ''' </summary>
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            ' A setting is copied only when it differs from the owning set's. For example,
            ' CaseSensitive True in a set with False is copied; if both are False, nothing is
            ' assigned and the table keeps following the set.
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then Me.CaseSensitive = table.CaseSensitive
            If (table.Locale.ToString() <> table.DataSet.Locale.ToString()) Then Me.Locale = table.Locale
            If (table.Namespace <> table.DataSet.Namespace) Then Me.Namespace = table.Namespace
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        ''' <summary>
        ''' Deserialization creates the columns through the base constructor, not through InitClass.
        ''' InitVars must therefore bind the column fields by name, or every typed accessor would go
        ''' through Nothing.
        ''' </summary>
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property NodeNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNodeName
            End Get
        End Property

        Public ReadOnly Property ExpandedColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnExpanded
            End Get
        End Property

        Public ReadOnly Property OriginalTextColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOriginalText
            End Get
        End Property

        Public ReadOnly Property CurrentLanguageColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCurrentLanguage
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' Indexes Rows by position and casts to the typed row. The cast holds because
        ''' NewRowFromBuilder builds this table's rows as HtmlScanResultsRow.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As HtmlScanResultsRow
            Get
                Return CType(Me.Rows(index), HtmlScanResultsRow)
            End Get
        End Property

        Public Overloads Sub AddHtmlScanResultsRow(ByVal row As HtmlScanResultsRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' The values array must follow the column order set in InitClass: NodeName, Expanded,
        ''' OriginalText, CurrentLanguage. Rows.Add checks the key, so a second row named "body"
        ''' fails with a constraint error and the first row stays.
        ''' </summary>
        Public Overloads Function AddHtmlScanResultsRow(ByVal NodeName As String, ByVal Expanded As Boolean, ByVal OriginalText As String, ByVal CurrentLanguage As String) As HtmlScanResultsRow
            Dim row As HtmlScanResultsRow = CType(Me.NewRow(), HtmlScanResultsRow)
            Dim columnValuesArray() As Object = New Object() {NodeName, Expanded, OriginalText, CurrentLanguage}
            row.ItemArray = columnValuesArray
            Me.Rows.Add(row)
            Return row
        End Function

        ''' <summary>
        ''' Looks the row up by primary key and returns Nothing when nothing matches. InitClass
        ''' never sets CaseSensitive, so it follows the DataSet default of False, and "Body" finds
        ''' the row stored as "body".
        ''' </summary>
        Public Function FindByNodeName(ByVal NodeName As String) As HtmlScanResultsRow
            Return CType(Me.Rows.Find(New Object() {NodeName}), HtmlScanResultsRow)
        End Function

        ''' <summary>
        ''' Same rebinding as the set's Clone. The column fields are read again by name from the
        ''' clone's own Columns collection.
        ''' </summary>
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As HtmlScanResultsDataTable = CType(MyBase.Clone(), HtmlScanResultsDataTable)
            cln.InitVars()
            Return cln
        End Function

        ''' <summary>
        ''' The base class calls this when it needs an empty instance, for example while cloning, so
        ''' copies stay HtmlScanResultsDataTable rather than plain DataTable.
        ''' </summary>
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New HtmlScanResultsDataTable()
        End Function

        ''' <summary>
        ''' Binds the fields to columns that already exist, by name. A missing column leaves its
        ''' field Nothing.
        ''' </summary>
        Friend Sub InitVars()
            Me.columnNodeName = MyBase.Columns("NodeName")
            Me.columnExpanded = MyBase.Columns("Expanded")
            Me.columnOriginalText = MyBase.Columns("OriginalText")
            Me.columnCurrentLanguage = MyBase.Columns("CurrentLanguage")
        End Sub

        ''' <summary>
        ''' Creates four element-mapped columns in the order the Add overload relies on, then makes
        ''' NodeName the key.
        ''' </summary>
        Private Sub InitClass()
            Me.columnNodeName = New Global.System.Data.DataColumn("NodeName", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNodeName)
            Me.columnExpanded = New Global.System.Data.DataColumn("Expanded", GetType(Global.System.Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnExpanded)
            Me.columnOriginalText = New Global.System.Data.DataColumn("OriginalText", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOriginalText)
            Me.columnCurrentLanguage = New Global.System.Data.DataColumn("CurrentLanguage", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCurrentLanguage)
            ' The True argument makes this unique constraint the table's primary key, which
            ' Rows.Find in FindByNodeName requires.
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnNodeName}, True))
            ' NodeName is the only column that refuses DBNull. The other three stay nullable,
            ' which is why their getters catch InvalidCastException.
            Me.columnNodeName.AllowDBNull = False
        End Sub

        Public Function NewHtmlScanResultsRow() As HtmlScanResultsRow
            Return CType(Me.NewRow(), HtmlScanResultsRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New HtmlScanResultsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(HtmlScanResultsRow)
        End Function

        Public Sub RemoveHtmlScanResultsRow(ByVal row As HtmlScanResultsRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class HtmlScanResultsRow
        Inherits Global.System.Data.DataRow

        ''' <summary>
        ''' The owning table, cast once in the constructor, so every property reaches its column
        ''' object without a lookup.
        ''' </summary>
        Private tableHtmlScanResults As HtmlScanResultsDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            ' The cast assumes the builder came from an HtmlScanResultsDataTable, as it does in
            ' NewRowFromBuilder.
            Me.tableHtmlScanResults = CType(Me.Table, HtmlScanResultsDataTable)
        End Sub

        Public Property NodeName() As String
            Get
                ' There is no DBNull guard here because the column refuses DBNull, so a row held
                ' in the table has a string in this column.
                Return CType(Me(Me.tableHtmlScanResults.NodeNameColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableHtmlScanResults.NodeNameColumn) = value
            End Set
        End Property

        Public Property Expanded() As Boolean
            Get
                Try
                    ' A DBNull value makes the cast throw InvalidCastException, which is rethrown
                    ' as StrongTypingException naming the column. Call IsExpandedNull first when
                    ' the value may be missing.
                    Return CType(Me(Me.tableHtmlScanResults.ExpandedColumn), Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Expanded' in table 'HtmlScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableHtmlScanResults.ExpandedColumn) = value
            End Set
        End Property

        Public Property OriginalText() As String
            Get
                Try
                    Return CType(Me(Me.tableHtmlScanResults.OriginalTextColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'OriginalText' in table 'HtmlScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableHtmlScanResults.OriginalTextColumn) = value
            End Set
        End Property

        Public Property CurrentLanguage() As String
            Get
                Try
                    Return CType(Me(Me.tableHtmlScanResults.CurrentLanguageColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'CurrentLanguage' in table 'HtmlScanResults' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableHtmlScanResults.CurrentLanguageColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' Tests for DBNull without casting. This is the non-throwing check to use before reading
        ''' Expanded.
        ''' </summary>
        Public Function IsExpandedNull() As Boolean
            Return Me.IsNull(Me.tableHtmlScanResults.ExpandedColumn)
        End Function

        ''' <summary>
        ''' Writes DBNull directly, since the Boolean setter can store only True or False.
        ''' </summary>
        Public Sub SetExpandedNull()
            Me(Me.tableHtmlScanResults.ExpandedColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsOriginalTextNull() As Boolean
            Return Me.IsNull(Me.tableHtmlScanResults.OriginalTextColumn)
        End Function

        Public Sub SetOriginalTextNull()
            Me(Me.tableHtmlScanResults.OriginalTextColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsCurrentLanguageNull() As Boolean
            Return Me.IsNull(Me.tableHtmlScanResults.CurrentLanguageColumn)
        End Function

        Public Sub SetCurrentLanguageNull()
            Me(Me.tableHtmlScanResults.CurrentLanguageColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

End Class
