Option Strict Off
Option Explicit On

' The toolbox pictures of component types, kept between sessions (%APPDATA%\MultiLang.Net\ToolboxBitmapCache.xml).
Partial Public Class ToolboxBitmapCache
    Inherits Global.System.Data.DataSet

    ''' <summary>
    ''' The one table of this set. InitClass creates it, and InitVars binds it again by name after
    ''' Clone, so the ToolboxBitmap property always reaches the table that belongs to this instance.
    ''' </summary>
    Private tableToolboxBitmap As ToolboxBitmapDataTable

    Public Sub New()
        MyBase.New()
        ' BeginInit and EndInit wrap the schema setup so the set builds its table and columns as
        ' one initialization.
        Me.BeginInit()
        Me.InitClass()
        Me.EndInit()
    End Sub

    <Global.System.ComponentModel.Browsable(False),
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property ToolboxBitmap() As ToolboxBitmapDataTable
        Get
            Return Me.tableToolboxBitmap
        End Get
    End Property

    ''' <summary>
    ''' MyBase.Clone copies the tables into a new ToolboxBitmapCache. The copy's field would still
    ''' be empty, so InitVars looks up the copied table by name.
    ''' </summary>
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As ToolboxBitmapCache = CType(MyBase.Clone(), ToolboxBitmapCache)
        cln.InitVars()
        Return cln
    End Function

    ''' <summary>
    ''' The DataSet base calls this to build the schema of a derived set. It does the same work as
    ''' the public constructor.
    ''' </summary>
    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit()
        Me.InitClass()
        Me.EndInit()
    End Sub

    Friend Sub InitVars()
        ' The lookup is by the name "ToolboxBitmap". If the set has no such table, the field
        ' becomes Nothing and the table's own InitVars is skipped.
        Me.tableToolboxBitmap = CType(MyBase.Tables("ToolboxBitmap"), ToolboxBitmapDataTable)
        If (Not (Me.tableToolboxBitmap) Is Nothing) Then Me.tableToolboxBitmap.InitVars()
    End Sub

    Private Sub InitClass()
        Me.DataSetName = "ToolboxBitmapCache"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/ToolboxBitmapCache.xsd"
        ' With constraints on, the non-null rule on ProgID is enforced for every row added.
        Me.EnforceConstraints = True
        Me.tableToolboxBitmap = New ToolboxBitmapDataTable()
        MyBase.Tables.Add(Me.tableToolboxBitmap)
    End Sub

    Partial Public Class ToolboxBitmapDataTable
        Inherits Global.System.Data.TypedTableBase(Of ToolboxBitmapRow)

        Private columnProgID As Global.System.Data.DataColumn
        Private columnBitmap As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New()
            Me.TableName = "ToolboxBitmap"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        ''' <summary>
        ''' Takes over the settings of another table and copies only those that differ from its
        ''' DataSet's settings. The table passed in must belong to a DataSet. No columns are created
        ''' here.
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
        ''' Deserialization restores the columns, so only the column fields have to be bound again
        ''' by name.
        ''' </summary>
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property ProgIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnProgID
            End Get
        End Property

        Public ReadOnly Property BitmapColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBitmap
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As ToolboxBitmapRow
            Get
                Return CType(Me.Rows(index), ToolboxBitmapRow)
            End Get
        End Property

        Public Overloads Sub AddToolboxBitmapRow(ByVal row As ToolboxBitmapRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' The values are set by position, so their order must match the column order from
        ''' InitClass: ProgID, then Bitmap. A Nothing ProgID is rejected when the row is added,
        ''' because that column does not allow DBNull.
        ''' </summary>
        Public Overloads Function AddToolboxBitmapRow(ByVal ProgID As String, ByVal Bitmap As Byte()) As ToolboxBitmapRow
            Dim row As ToolboxBitmapRow = CType(Me.NewRow(), ToolboxBitmapRow)
            Dim columnValuesArray() As Object = New Object() {ProgID, Bitmap}
            row.ItemArray = columnValuesArray
            Me.Rows.Add(row)
            Return row
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As ToolboxBitmapDataTable = CType(MyBase.Clone(), ToolboxBitmapDataTable)
            cln.InitVars()
            Return cln
        End Function

        ''' <summary>
        ''' The DataTable base uses this whenever it needs a new instance, such as in Clone, so
        ''' copies stay typed.
        ''' </summary>
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New ToolboxBitmapDataTable()
        End Function

        ''' <summary>
        ''' Binds the column fields by name to the columns of an existing table, as used after Clone
        ''' and deserialization.
        ''' </summary>
        Friend Sub InitVars()
            Me.columnProgID = MyBase.Columns("ProgID")
            Me.columnBitmap = MyBase.Columns("Bitmap")
        End Sub

        Private Sub InitClass()
            ' MappingType.Element writes both values as child elements when the set is saved as
            ' XML. Bitmap holds the picture's raw bytes.
            Me.columnProgID = New Global.System.Data.DataColumn("ProgID", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnProgID)
            Me.columnBitmap = New Global.System.Data.DataColumn("Bitmap", GetType(Global.System.Byte()), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBitmap)
            ' Only ProgID is required. Bitmap may stay DBNull.
            Me.columnProgID.AllowDBNull = False
        End Sub

        Public Function NewToolboxBitmapRow() As ToolboxBitmapRow
            Return CType(Me.NewRow(), ToolboxBitmapRow)
        End Function

        ''' <summary>
        ''' NewRow creates rows through this, which is why the casts to ToolboxBitmapRow in
        ''' AddToolboxBitmapRow and NewToolboxBitmapRow succeed.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New ToolboxBitmapRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(ToolboxBitmapRow)
        End Function

        Public Sub RemoveToolboxBitmapRow(ByVal row As ToolboxBitmapRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class ToolboxBitmapRow
        Inherits Global.System.Data.DataRow

        Private tableToolboxBitmap As ToolboxBitmapDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            ' Keeps the typed table so the accessors can reach its column objects directly.
            Me.tableToolboxBitmap = CType(Me.Table, ToolboxBitmapDataTable)
        End Sub

        Public Property ProgID() As String
            Get
                Return CType(Me(Me.tableToolboxBitmap.ProgIDColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableToolboxBitmap.ProgIDColumn) = value
            End Set
        End Property

        Public Property Bitmap() As Byte()
            Get
                Try
                    ' A DBNull Bitmap fails the cast and is reported as a StrongTypingException.
                    ' Call IsBitmapNull first to avoid that.
                    Return CType(Me(Me.tableToolboxBitmap.BitmapColumn), Byte())
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Bitmap' in table 'ToolboxBitmap' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Byte())
                Me(Me.tableToolboxBitmap.BitmapColumn) = value
            End Set
        End Property

        Public Function IsBitmapNull() As Boolean
            Return Me.IsNull(Me.tableToolboxBitmap.BitmapColumn)
        End Function

        Public Sub SetBitmapNull()
            ' Stores DBNull, which the Bitmap column allows, unlike ProgID.
            Me(Me.tableToolboxBitmap.BitmapColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

End Class
