Option Strict Off
Option Explicit On

' The typed data set part of the project translation store: tables, columns, keys and relations.
Partial Public Class MdbTranslationStore
    Inherits Global.System.Data.DataSet

    ''' <summary>
    ''' Typed handles to the six tables. InitClass sets them and InitVars reads them again by name,
    ''' and each table property returns one of them.
    ''' </summary>
    Private tableLanguages As LanguagesDataTable
    Private tableGeneralIds As GeneralIdsDataTable
    Private tableGeneralTexts As GeneralTextsDataTable
    Private tableProperties As PropertiesDataTable
    Private tableGeneralAttributes As GeneralAttributesDataTable
    Private tableIgnoredModules As IgnoredModulesDataTable
    ''' <summary>
    ''' The three relations join GeneralIds and Languages to their child tables. The typed rows look
    ''' these relations up by name through ChildRelations and ParentRelations, not through these
    ''' fields.
    ''' </summary>
    Private relationFK_GeneralIds_GeneralTexts As Global.System.Data.DataRelation
    Private relationFK_Languages_GeneralTexts As Global.System.Data.DataRelation
    Private relationFK_GeneralIds_Properties As Global.System.Data.DataRelation

    ''' <summary>
    ''' Builds the whole schema between BeginInit and EndInit: six tables with their keys, then
    ''' three foreign keys with their delete and update rules.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.BeginInit()
        Me.InitClass()
        Me.EndInit()
    End Sub

    ''' <summary>
    ''' Returns the cached field. Browsable(False) hides the property from property grids, and
    ''' Content visibility tells the designer to serialize the table's contents rather than the
    ''' reference.
    ''' </summary>
    <Global.System.ComponentModel.Browsable(False),
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property Languages() As LanguagesDataTable
        Get
            Return Me.tableLanguages
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(False),
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property GeneralIds() As GeneralIdsDataTable
        Get
            Return Me.tableGeneralIds
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(False),
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property GeneralTexts() As GeneralTextsDataTable
        Get
            Return Me.tableGeneralTexts
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(False),
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property Properties() As PropertiesDataTable
        Get
            Return Me.tableProperties
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(False),
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property GeneralAttributes() As GeneralAttributesDataTable
        Get
            Return Me.tableGeneralAttributes
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(False),
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property IgnoredModules() As IgnoredModulesDataTable
        Get
            Return Me.tableIgnoredModules
        End Get
    End Property

    ''' <summary>
    ''' MyBase.Clone copies the tables, constraints and relations but not the rows. InitVars then
    ''' rebinds all nine fields by name to the clone's own objects, so no property of the clone
    ''' refers to the source set.
    ''' </summary>
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As MdbTranslationStore = CType(MyBase.Clone(), MdbTranslationStore)
        cln.InitVars()
        Return cln
    End Function

    ''' <summary>
    ''' The base DataSet calls this hook when the derived set must build its own schema. It repeats
    ''' the constructor's steps, so both paths end with the same tables, constraints and relations.
    ''' </summary>
    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit()
        Me.InitClass()
        Me.EndInit()
    End Sub

    ''' <summary>
    ''' Each lookup is by name. A table that is absent gives Nothing and its own InitVars is
    ''' skipped, and an absent relation leaves its field Nothing as well.
    ''' </summary>
    Friend Sub InitVars()
        Me.tableLanguages = CType(MyBase.Tables("Languages"), LanguagesDataTable)
        If (Not (Me.tableLanguages) Is Nothing) Then Me.tableLanguages.InitVars()
        Me.tableGeneralIds = CType(MyBase.Tables("GeneralIds"), GeneralIdsDataTable)
        If (Not (Me.tableGeneralIds) Is Nothing) Then Me.tableGeneralIds.InitVars()
        Me.tableGeneralTexts = CType(MyBase.Tables("GeneralTexts"), GeneralTextsDataTable)
        If (Not (Me.tableGeneralTexts) Is Nothing) Then Me.tableGeneralTexts.InitVars()
        Me.tableProperties = CType(MyBase.Tables("Properties"), PropertiesDataTable)
        If (Not (Me.tableProperties) Is Nothing) Then Me.tableProperties.InitVars()
        Me.tableGeneralAttributes = CType(MyBase.Tables("GeneralAttributes"), GeneralAttributesDataTable)
        If (Not (Me.tableGeneralAttributes) Is Nothing) Then Me.tableGeneralAttributes.InitVars()
        Me.tableIgnoredModules = CType(MyBase.Tables("IgnoredModules"), IgnoredModulesDataTable)
        If (Not (Me.tableIgnoredModules) Is Nothing) Then Me.tableIgnoredModules.InitVars()
        Me.relationFK_GeneralIds_GeneralTexts = Me.Relations("FK_GeneralIds_GeneralTexts")
        Me.relationFK_Languages_GeneralTexts = Me.Relations("FK_Languages_GeneralTexts")
        Me.relationFK_GeneralIds_Properties = Me.Relations("FK_GeneralIds_Properties")
    End Sub

    ''' <summary>
    ''' The tables are added before any constraint or relation, because a foreign key and a
    ''' DataRelation can only join columns of tables that are already in the same set.
    ''' </summary>
    Private Sub InitClass()
        Me.DataSetName = "MdbTranslationStore"
        Me.Prefix = ""
        ' Written as the XML namespace of the set when it is read or written as XML, together with
        ' DataSetName as the root element name.
        Me.Namespace = "http://tempuri.org/MdbTranslationStore.xsd"
        ' Enforced constraints make Rows.Add and value changes check keys, uniqueness and foreign
        ' keys at once, raising an exception instead of storing inconsistent rows.
        Me.EnforceConstraints = True
        Me.tableLanguages = New LanguagesDataTable()
        MyBase.Tables.Add(Me.tableLanguages)
        Me.tableGeneralIds = New GeneralIdsDataTable()
        MyBase.Tables.Add(Me.tableGeneralIds)
        Me.tableGeneralTexts = New GeneralTextsDataTable()
        MyBase.Tables.Add(Me.tableGeneralTexts)
        Me.tableProperties = New PropertiesDataTable()
        MyBase.Tables.Add(Me.tableProperties)
        Me.tableGeneralAttributes = New GeneralAttributesDataTable()
        MyBase.Tables.Add(Me.tableGeneralAttributes)
        Me.tableIgnoredModules = New IgnoredModulesDataTable()
        MyBase.Tables.Add(Me.tableIgnoredModules)
        ' Each GeneralTexts.StringID must match an existing GeneralIds.StringID. The constraint is
        ' added to the child table, GeneralTexts, where a foreign key belongs.
        Dim fkcFK_GeneralIds_GeneralTexts As New Global.System.Data.ForeignKeyConstraint("FK_GeneralIds_GeneralTexts", New Global.System.Data.DataColumn() {Me.tableGeneralIds.StringIDColumn}, New Global.System.Data.DataColumn() {Me.tableGeneralTexts.StringIDColumn})
        Me.tableGeneralTexts.Constraints.Add(fkcFK_GeneralIds_GeneralTexts)
        ' With AcceptRejectRule None, AcceptChanges or RejectChanges on a GeneralIds row is not
        ' passed on to its text rows. Each table's pending changes are settled separately.
        fkcFK_GeneralIds_GeneralTexts.AcceptRejectRule = Global.System.Data.AcceptRejectRule.None
        ' Cascade delete: for StringID 7 with texts in languages 1 and 2, deleting GeneralIds row
        ' 7 also deletes the GeneralTexts rows (7,1) and (7,2).
        fkcFK_GeneralIds_GeneralTexts.DeleteRule = Global.System.Data.Rule.Cascade
        ' Cascade update: changing a GeneralIds.StringID from 7 to 9 rewrites StringID in each of
        ' its text rows, so their keys become (9,1) and (9,2).
        fkcFK_GeneralIds_GeneralTexts.UpdateRule = Global.System.Data.Rule.Cascade
        ' The relation is created with createConstraints False because the constraint with its own
        ' rules was added just above. The relation then serves navigation only:
        ' GetGeneralTextsRows and the GeneralIdsRow property.
        Me.relationFK_GeneralIds_GeneralTexts = New Global.System.Data.DataRelation("FK_GeneralIds_GeneralTexts", New Global.System.Data.DataColumn() {Me.tableGeneralIds.StringIDColumn}, New Global.System.Data.DataColumn() {Me.tableGeneralTexts.StringIDColumn}, False)
        Me.Relations.Add(Me.relationFK_GeneralIds_GeneralTexts)
        ' The second parent of GeneralTexts: each text's LanguageID must exist in Languages, so a
        ' text row needs both a string and a language.
        Dim fkcFK_Languages_GeneralTexts As New Global.System.Data.ForeignKeyConstraint("FK_Languages_GeneralTexts", New Global.System.Data.DataColumn() {Me.tableLanguages.LanguageIDColumn}, New Global.System.Data.DataColumn() {Me.tableGeneralTexts.LanguageIDColumn})
        Me.tableGeneralTexts.Constraints.Add(fkcFK_Languages_GeneralTexts)
        fkcFK_Languages_GeneralTexts.AcceptRejectRule = Global.System.Data.AcceptRejectRule.None
        ' Deleting a language deletes every text written in it, across all string IDs, and
        ' changing a LanguageID is copied into those texts.
        fkcFK_Languages_GeneralTexts.DeleteRule = Global.System.Data.Rule.Cascade
        fkcFK_Languages_GeneralTexts.UpdateRule = Global.System.Data.Rule.Cascade
        Me.relationFK_Languages_GeneralTexts = New Global.System.Data.DataRelation("FK_Languages_GeneralTexts", New Global.System.Data.DataColumn() {Me.tableLanguages.LanguageIDColumn}, New Global.System.Data.DataColumn() {Me.tableGeneralTexts.LanguageIDColumn}, False)
        Me.Relations.Add(Me.relationFK_Languages_GeneralTexts)
        ' Properties.StringID points at GeneralIds. Unlike a text, a property row may have no
        ' string, because its StringID column allows DBNull.
        Dim fkcFK_GeneralIds_Properties As New Global.System.Data.ForeignKeyConstraint("FK_GeneralIds_Properties", New Global.System.Data.DataColumn() {Me.tableGeneralIds.StringIDColumn}, New Global.System.Data.DataColumn() {Me.tableProperties.StringIDColumn})
        Me.tableProperties.Constraints.Add(fkcFK_GeneralIds_Properties)
        fkcFK_GeneralIds_Properties.AcceptRejectRule = Global.System.Data.AcceptRejectRule.None
        ' SetNull instead of Cascade: deleting GeneralIds row 7 keeps its property rows but sets
        ' their StringID to DBNull. After that, IsStringIDNull returns True, and reading StringID
        ' throws StrongTypingException.
        fkcFK_GeneralIds_Properties.DeleteRule = Global.System.Data.Rule.SetNull
        fkcFK_GeneralIds_Properties.UpdateRule = Global.System.Data.Rule.Cascade
        ' Like the other two relations, this one adds no constraint of its own and is found by
        ' name in PropertiesRow.GeneralIdsRow and GeneralIdsRow.GetPropertiesRows.
        Me.relationFK_GeneralIds_Properties = New Global.System.Data.DataRelation("FK_GeneralIds_Properties", New Global.System.Data.DataColumn() {Me.tableGeneralIds.StringIDColumn}, New Global.System.Data.DataColumn() {Me.tableProperties.StringIDColumn}, False)
        Me.Relations.Add(Me.relationFK_GeneralIds_Properties)
    End Sub

    Partial Public Class LanguagesDataTable


        Public ReadOnly Property LanguageNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLanguageName
            End Get
        End Property

        Public ReadOnly Property IetfLanguageTagColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIetfLanguageTag
            End Get
        End Property

        Public ReadOnly Property ColumnNumberColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnColumnNumber
            End Get
        End Property

        ''' <summary>
        ''' The number of rows in the Rows collection, deleted-but-unaccepted rows included.
        ''' Browsable(False) keeps it out of property grids.
        ''' </summary>
        <Global.System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' Positional access with a cast to LanguagesRow, which holds because NewRowFromBuilder
        ''' creates LanguagesRow instances.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As LanguagesRow
            Get
                Return CType(Me.Rows(index), LanguagesRow)
            End Get
        End Property

        Public Overloads Sub AddLanguagesRow(ByVal row As LanguagesRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Array order follows InitClass: LanguageID, LanguageName, IetfLanguageTag, ColumnNumber.
        ''' Rows.Add rejects a LanguageID already present and a tag already used, so adding a second
        ''' "de-DE" fails, as does "de-de" with the set's default case-insensitive comparison.
        ''' </summary>
        Public Overloads Function AddLanguagesRow(ByVal LanguageID As Integer, ByVal LanguageName As String, ByVal IetfLanguageTag As String, ByVal ColumnNumber As Integer) As LanguagesRow
            Dim row As LanguagesRow = CType(Me.NewRow(), LanguagesRow)
            Dim columnValuesArray() As Object = New Object() {LanguageID, LanguageName, IetfLanguageTag, ColumnNumber}
            row.ItemArray = columnValuesArray
            Me.Rows.Add(row)
            Return row
        End Function

        ''' <summary>
        ''' Searches the primary key, LanguageID, and returns Nothing when no language has that ID.
        ''' </summary>
        Public Function FindByLanguageID(ByVal LanguageID As Integer) As LanguagesRow
            Return CType(Me.Rows.Find(New Object() {LanguageID}), LanguagesRow)
        End Function

        ''' <summary>
        ''' The column fields are rebound by name to the clone's own columns after MyBase.Clone
        ''' copies the schema.
        ''' </summary>
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As LanguagesDataTable = CType(MyBase.Clone(), LanguagesDataTable)
            cln.InitVars()
            Return cln
        End Function

        ''' <summary>
        ''' Lets the base class create empty instances of this typed table, for example when
        ''' cloning.
        ''' </summary>
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New LanguagesDataTable()
        End Function

        ''' <summary>
        ''' Reads the four column fields from Columns by name. A name that is absent leaves its
        ''' field Nothing.
        ''' </summary>
        Friend Sub InitVars()
            Me.columnLanguageID = MyBase.Columns("LanguageID")
            Me.columnLanguageName = MyBase.Columns("LanguageName")
            Me.columnIetfLanguageTag = MyBase.Columns("IetfLanguageTag")
            Me.columnColumnNumber = MyBase.Columns("ColumnNumber")
        End Sub

        ''' <summary>
        ''' The columns are created in this order, and the Add overload's values array depends on
        ''' it. LanguageID comes first, which AddGeneralTextsRow relies on when it reads item 0 of a
        ''' LanguagesRow.
        ''' </summary>
        Private Sub InitClass()
            Me.columnLanguageID = New Global.System.Data.DataColumn("LanguageID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLanguageID)
            Me.columnLanguageName = New Global.System.Data.DataColumn("LanguageName", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLanguageName)
            Me.columnIetfLanguageTag = New Global.System.Data.DataColumn("IetfLanguageTag", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIetfLanguageTag)
            Me.columnColumnNumber = New Global.System.Data.DataColumn("ColumnNumber", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnColumnNumber)
            ' True makes LanguageID the primary key, which FindByLanguageID and the foreign key
            ' from GeneralTexts both use.
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnLanguageID}, True))
            Me.columnLanguageID.AllowDBNull = False
            ' A LanguageName longer than 255 characters is rejected on assignment.
            Me.columnLanguageName.MaxLength = 255
            ' The tag is required and unique across languages, and is at most 50 characters long.
            ' Unlike LanguageName, it never holds DBNull in a stored row.
            Me.columnIetfLanguageTag.AllowDBNull = False
            Me.columnIetfLanguageTag.Unique = True
            Me.columnIetfLanguageTag.MaxLength = 50
        End Sub

        ''' <summary>
        ''' Returns a detached row filled with column defaults. Key and uniqueness checks happen
        ''' only when it is passed to AddLanguagesRow.
        ''' </summary>
        Public Function NewLanguagesRow() As LanguagesRow
            Return CType(Me.NewRow(), LanguagesRow)
        End Function

        ''' <summary>
        ''' The base calls this for each new row, which is how every row of this table becomes a
        ''' LanguagesRow.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New LanguagesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(LanguagesRow)
        End Function

        ''' <summary>
        ''' Rows.Remove deletes the row and takes it out of the table. Through the cascade rule, the
        ''' GeneralTexts rows in this language go with it.
        ''' </summary>
        Public Sub RemoveLanguagesRow(ByVal row As LanguagesRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class LanguagesRow
        Inherits Global.System.Data.DataRow

        ''' <summary>
        ''' The owning typed table, cast once so the properties reach its column objects directly.
        ''' </summary>
        Private tableLanguages As LanguagesDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableLanguages = CType(Me.Table, LanguagesDataTable)
        End Sub

        ''' <summary>
        ''' LanguageID refuses DBNull, so the getter has no InvalidCastException guard.
        ''' </summary>
        Public Property LanguageID() As Integer
            Get
                Return CType(Me(Me.tableLanguages.LanguageIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLanguages.LanguageIDColumn) = value
            End Set
        End Property

        Public Property LanguageName() As String
            Get
                Try
                    ' The name may be DBNull. The failed cast is rethrown as
                    ' StrongTypingException, so check IsLanguageNameNull first.
                    Return CType(Me(Me.tableLanguages.LanguageNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LanguageName' in table 'Languages' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLanguages.LanguageNameColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' The column refuses DBNull, so a stored row always has a tag and this getter has no
        ''' guard.
        ''' </summary>
        Public Property IetfLanguageTag() As String
            Get
                Return CType(Me(Me.tableLanguages.IetfLanguageTagColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableLanguages.IetfLanguageTagColumn) = value
            End Set
        End Property

        Public Property ColumnNumber() As Integer
            Get
                ' ColumnNumber is nullable even though the Add overload always supplies it. Test
                ' IsColumnNumberNull before reading rows that may come from elsewhere.
                Try
                    Return CType(Me(Me.tableLanguages.ColumnNumberColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ColumnNumber' in table 'Languages' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLanguages.ColumnNumberColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' Tests the name for DBNull without a cast, so it cannot throw StrongTypingException.
        ''' </summary>
        Public Function IsLanguageNameNull() As Boolean
            Return Me.IsNull(Me.tableLanguages.LanguageNameColumn)
        End Function

        Public Sub SetLanguageNameNull()
            Me(Me.tableLanguages.LanguageNameColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' The safe check before reading ColumnNumber. SetColumnNumberNull below produces the state
        ''' it detects.
        ''' </summary>
        Public Function IsColumnNumberNull() As Boolean
            Return Me.IsNull(Me.tableLanguages.ColumnNumberColumn)
        End Function

        Public Sub SetColumnNumberNull()
            Me(Me.tableLanguages.ColumnNumberColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' Returns the texts in this language through the relation named FK_Languages_GeneralTexts.
        ''' If the table has no child relation of that name, the result is an empty array, because
        ''' GeneralTextsRow(-1) declares zero elements.
        ''' </summary>
        Public Function GetGeneralTextsRows() As GeneralTextsRow()
            If (Me.Table.ChildRelations("FK_Languages_GeneralTexts") Is Nothing) Then
                Return New GeneralTextsRow(-1) {}
            Else
                Return CType(MyBase.GetChildRows(Me.Table.ChildRelations("FK_Languages_GeneralTexts")), GeneralTextsRow())
            End If
        End Function
    End Class

    Partial Public Class GeneralIdsRow
        Inherits Global.System.Data.DataRow

        ''' <summary>
        ''' The owning GeneralIds table, cast in the constructor and used by every property to find
        ''' its column object.
        ''' </summary>
        Private tableGeneralIds As GeneralIdsDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableGeneralIds = CType(Me.Table, GeneralIdsDataTable)
        End Sub

        ''' <summary>
        ''' StringID has no DBNull guard. It is the key that GeneralTexts and Properties refer to,
        ''' so changing it cascades into both child tables.
        ''' </summary>
        Public Property StringID() As Integer
            Get
                Return CType(Me(Me.tableGeneralIds.StringIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableGeneralIds.StringIDColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' The comment is optional, and reading a DBNull value raises StrongTypingException instead
        ''' of returning Nothing.
        ''' </summary>
        Public Property Comment() As String
            Get
                Try
                    Return CType(Me(Me.tableGeneralIds.CommentColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Comment' in table 'GeneralIds' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableGeneralIds.CommentColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' Optional like Comment. Test IsResourceNameNull before reading when a string may lack a
        ''' resource name.
        ''' </summary>
        Public Property ResourceName() As String
            Get
                Try
                    Return CType(Me(Me.tableGeneralIds.ResourceNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ResourceName' in table 'GeneralIds' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableGeneralIds.ResourceNameColumn) = value
            End Set
        End Property

        Public Function IsCommentNull() As Boolean
            Return Me.IsNull(Me.tableGeneralIds.CommentColumn)
        End Function

        Public Sub SetCommentNull()
            Me(Me.tableGeneralIds.CommentColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsResourceNameNull() As Boolean
            Return Me.IsNull(Me.tableGeneralIds.ResourceNameColumn)
        End Function

        Public Sub SetResourceNameNull()
            Me(Me.tableGeneralIds.ResourceNameColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' All translations of this string. There is at most one per language, because the
        ''' GeneralTexts key is the pair (StringID, LanguageID).
        ''' </summary>
        Public Function GetGeneralTextsRows() As GeneralTextsRow()
            If (Me.Table.ChildRelations("FK_GeneralIds_GeneralTexts") Is Nothing) Then
                Return New GeneralTextsRow(-1) {}
            Else
                Return CType(MyBase.GetChildRows(Me.Table.ChildRelations("FK_GeneralIds_GeneralTexts")), GeneralTextsRow())
            End If
        End Function

        ''' <summary>
        ''' The property rows that use this string. When this row is deleted, they stay in
        ''' Properties with StringID set to DBNull and no longer appear here.
        ''' </summary>
        Public Function GetPropertiesRows() As PropertiesRow()
            If (Me.Table.ChildRelations("FK_GeneralIds_Properties") Is Nothing) Then
                Return New PropertiesRow(-1) {}
            Else
                Return CType(MyBase.GetChildRows(Me.Table.ChildRelations("FK_GeneralIds_Properties")), PropertiesRow())
            End If
        End Function
    End Class

    ''' <summary>
    ''' Handler signature for change events on GeneralIds rows, taking the event data class below.
    ''' </summary>
    Public Delegate Sub GeneralIdsRowChangeEventHandler(ByVal sender As Object, ByVal e As GeneralIdsRowChangeEvent)

    ''' <summary>
    ''' Carries the changed GeneralIds row and its DataRowAction, such as Add, Change or Delete.
    ''' Both values are fixed by the constructor and exposed read-only.
    ''' </summary>
    Public Class GeneralIdsRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As GeneralIdsRow
        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As GeneralIdsRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New()
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As GeneralIdsRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    Partial Public Class GeneralTextsDataTable
        Inherits Global.System.Data.TypedTableBase(Of GeneralTextsRow)

        ''' <summary>
        ''' GeneralTexts columns. StringID and LanguageID form the key and point at the two parent
        ''' tables, LanguageText holds the translation, and Status is a Byte.
        ''' </summary>
        Private columnStringID As Global.System.Data.DataColumn
        Private columnLanguageID As Global.System.Data.DataColumn
        Private columnLanguageText As Global.System.Data.DataColumn
        Private columnStatus As Global.System.Data.DataColumn

        ''' <summary>
        ''' The TableName is set before InitClass, so the name FK lookups and the set's InitVars
        ''' search for is in place when the schema is built.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.TableName = "GeneralTexts"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        ''' <summary>
        ''' Copies table-wide settings from an existing table without creating columns. The source
        ''' must belong to a DataSet, since its DataSet's settings are read.
        ''' </summary>
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            ' A setting is copied only when it differs from the set's. For instance, a Locale of
            ' de-DE in an en-US set is assigned explicitly, while an equal one stays inherited.
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then Me.CaseSensitive = table.CaseSensitive
            If (table.Locale.ToString() <> table.DataSet.Locale.ToString()) Then Me.Locale = table.Locale
            If (table.Namespace <> table.DataSet.Namespace) Then Me.Namespace = table.Namespace
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        ''' <summary>
        ''' The base constructor restores the columns from the serialized data, and InitVars then
        ''' binds the typed column fields to them by name.
        ''' </summary>
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property StringIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnStringID
            End Get
        End Property

        Public ReadOnly Property LanguageIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLanguageID
            End Get
        End Property

        Public ReadOnly Property LanguageTextColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLanguageText
            End Get
        End Property

        Public ReadOnly Property StatusColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnStatus
            End Get
        End Property

        ''' <summary>
        ''' The row count of this table only, regardless of how many texts a given string has.
        ''' </summary>
        <Global.System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' Positional indexer over Rows. An index outside 0 to Count - 1 fails inside the
        ''' DataRowCollection.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As GeneralTextsRow
            Get
                Return CType(Me.Rows(index), GeneralTextsRow)
            End Get
        End Property

        ''' <summary>
        ''' Adds a row built with NewGeneralTextsRow. All three constraints are checked at this
        ''' point.
        ''' </summary>
        Public Overloads Sub AddGeneralTextsRow(ByVal row As GeneralTextsRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Takes the parent rows instead of raw IDs and copies their keys into StringID and
        ''' LanguageID, so the text is tied to rows that already exist.
        ''' </summary>
        Public Overloads Function AddGeneralTextsRow(ByVal parentGeneralIdsRow As GeneralIdsRow, ByVal parentLanguagesRow As LanguagesRow, ByVal LanguageText As String, ByVal Status As Byte) As GeneralTextsRow
            Dim row As GeneralTextsRow = CType(Me.NewRow(), GeneralTextsRow)
            ' The key slots start as Nothing, which leaves those columns at the values NewRow gave
            ' them until a parent fills them in.
            Dim columnValuesArray() As Object = New Object() {Nothing, Nothing, LanguageText, Status}
            ' Item 0 is the parent's first column. For Languages that is LanguageID, per its
            ' InitClass, and its value is taken as this text's key part.
            If (Not (parentGeneralIdsRow) Is Nothing) Then columnValuesArray(0) = parentGeneralIdsRow(0)
            If (Not (parentLanguagesRow) Is Nothing) Then columnValuesArray(1) = parentLanguagesRow(0)
            row.ItemArray = columnValuesArray
            ' Rows.Add checks that both parents exist, that neither key column is DBNull and that
            ' the (StringID, LanguageID) pair is new.
            Me.Rows.Add(row)
            Return row
        End Function

        ''' <summary>
        ''' The arguments follow the key's column order. FindByStringIDLanguageID(7, 2) returns
        ''' string 7's language-2 text, or Nothing if none exists.
        ''' </summary>
        Public Function FindByStringIDLanguageID(ByVal StringID As Integer, ByVal LanguageID As Integer) As GeneralTextsRow
            Return CType(Me.Rows.Find(New Object() {StringID, LanguageID}), GeneralTextsRow)
        End Function

        ''' <summary>
        ''' Rebinds the four column fields by name to the clone's own columns.
        ''' </summary>
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As GeneralTextsDataTable = CType(MyBase.Clone(), GeneralTextsDataTable)
            cln.InitVars()
            Return cln
        End Function

        ''' <summary>
        ''' Gives the base class an empty GeneralTextsDataTable when it needs a new instance of this
        ''' type.
        ''' </summary>
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New GeneralTextsDataTable()
        End Function

        ''' <summary>
        ''' Binds the column fields by name. This is also used after deserialization and cloning.
        ''' </summary>
        Friend Sub InitVars()
            Me.columnStringID = MyBase.Columns("StringID")
            Me.columnLanguageID = MyBase.Columns("LanguageID")
            Me.columnLanguageText = MyBase.Columns("LanguageText")
            Me.columnStatus = MyBase.Columns("Status")
        End Sub

        ''' <summary>
        ''' Creates the four columns in the order the Add overload fills them, then the composite
        ''' key and the column limits.
        ''' </summary>
        Private Sub InitClass()
            Me.columnStringID = New Global.System.Data.DataColumn("StringID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStringID)
            Me.columnLanguageID = New Global.System.Data.DataColumn("LanguageID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLanguageID)
            Me.columnLanguageText = New Global.System.Data.DataColumn("LanguageText", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLanguageText)
            Me.columnStatus = New Global.System.Data.DataColumn("Status", GetType(Global.System.Byte), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStatus)
            ' A composite primary key: (7,1) and (7,2) may coexist, but a second (7,1) is
            ' rejected. The column order here fixes the argument order of
            ' FindByStringIDLanguageID.
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnStringID, Me.columnLanguageID}, True))
            Me.columnStringID.AllowDBNull = False
            Me.columnLanguageID.AllowDBNull = False
            ' The length limit for LanguageText. A longer string is rejected when it is assigned.
            Me.columnLanguageText.MaxLength = 536870910
            ' New rows get Status 0, so IsStatusNull stays False until SetStatusNull stores
            ' DBNull.
            Me.columnStatus.DefaultValue = CType(0, Object)
        End Sub

        ''' <summary>
        ''' A detached row with Status 0 and the other columns DBNull. StringID and LanguageID must
        ''' be set before it can be added.
        ''' </summary>
        Public Function NewGeneralTextsRow() As GeneralTextsRow
            Return CType(Me.NewRow(), GeneralTextsRow)
        End Function

        ''' <summary>
        ''' Every row of this table is created here as a GeneralTextsRow, which the casts in Item
        ''' and the Find method rely on.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New GeneralTextsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(GeneralTextsRow)
        End Function

        ''' <summary>
        ''' Removes one translation. Its parent string and language are not affected, since the
        ''' cascade rules only run from parent to child.
        ''' </summary>
        Public Sub RemoveGeneralTextsRow(ByVal row As GeneralTextsRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class GeneralTextsRow
        Inherits Global.System.Data.DataRow

        ''' <summary>
        ''' The owning table, cast once in the constructor, which the column-based properties below
        ''' use.
        ''' </summary>
        Private tableGeneralTexts As GeneralTextsDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableGeneralTexts = CType(Me.Table, GeneralTextsDataTable)
        End Sub

        ''' <summary>
        ''' Part of the key and the link to GeneralIds, so assigning a value with no matching
        ''' GeneralIds row is rejected by the foreign key.
        ''' </summary>
        Public Property StringID() As Integer
            Get
                Return CType(Me(Me.tableGeneralTexts.StringIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableGeneralTexts.StringIDColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' The other half of the key. The new value must exist in Languages and must not repeat an
        ''' existing (StringID, LanguageID) pair.
        ''' </summary>
        Public Property LanguageID() As Integer
            Get
                Return CType(Me(Me.tableGeneralTexts.LanguageIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableGeneralTexts.LanguageIDColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' The translation may be DBNull. The cast failure is rethrown as StrongTypingException, so
        ''' check IsLanguageTextNull first.
        ''' </summary>
        Public Property LanguageText() As String
            Get
                Try
                    Return CType(Me(Me.tableGeneralTexts.LanguageTextColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LanguageText' in table 'GeneralTexts' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableGeneralTexts.LanguageTextColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' Reading a DBNull status throws StrongTypingException. Rows created by NewGeneralTextsRow
        ''' start at 0 instead.
        ''' </summary>
        Public Property Status() As Byte
            Get
                Try
                    Return CType(Me(Me.tableGeneralTexts.StatusColumn), Byte)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Status' in table 'GeneralTexts' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Byte)
                Me(Me.tableGeneralTexts.StatusColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' Follows FK_GeneralIds_GeneralTexts. The getter returns the GeneralIds row whose StringID
        ''' matches, or Nothing, and the setter copies the parent's key into StringID.
        ''' </summary>
        Public Property GeneralIdsRow() As GeneralIdsRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("FK_GeneralIds_GeneralTexts")), GeneralIdsRow)
            End Get
            Set(ByVal value As GeneralIdsRow)
                Me.SetParentRow(value, Me.Table.ParentRelations("FK_GeneralIds_GeneralTexts"))
            End Set
        End Property

        ''' <summary>
        ''' The same navigation through FK_Languages_GeneralTexts, giving the language this text is
        ''' written in.
        ''' </summary>
        Public Property LanguagesRow() As LanguagesRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("FK_Languages_GeneralTexts")), LanguagesRow)
            End Get
            Set(ByVal value As LanguagesRow)
                Me.SetParentRow(value, Me.Table.ParentRelations("FK_Languages_GeneralTexts"))
            End Set
        End Property

        ''' <summary>
        ''' Checks for DBNull without casting, so it can be called before reading LanguageText.
        ''' </summary>
        Public Function IsLanguageTextNull() As Boolean
            Return Me.IsNull(Me.tableGeneralTexts.LanguageTextColumn)
        End Function

        Public Sub SetLanguageTextNull()
            Me(Me.tableGeneralTexts.LanguageTextColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' Returns True only after SetStatusNull or when DBNull was loaded, because new rows
        ''' default to 0.
        ''' </summary>
        Public Function IsStatusNull() As Boolean
            Return Me.IsNull(Me.tableGeneralTexts.StatusColumn)
        End Function

        Public Sub SetStatusNull()
            Me(Me.tableGeneralTexts.StatusColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    Partial Public Class PropertiesDataTable
        Inherits Global.System.Data.TypedTableBase(Of PropertiesRow)

        ''' <summary>
        ''' Component and Name form the key. StringID links a property to a GeneralIds string, and
        ''' Selected, Hidden and Detected are Boolean flags whose defaults are set in InitClass.
        ''' </summary>
        Private columnComponent As Global.System.Data.DataColumn
        Private columnName As Global.System.Data.DataColumn
        Private columnStringID As Global.System.Data.DataColumn
        Private columnSelected As Global.System.Data.DataColumn
        Private columnResourceName As Global.System.Data.DataColumn
        Private columnHidden As Global.System.Data.DataColumn
        Private columnDetected As Global.System.Data.DataColumn

        ''' <summary>
        ''' Names the table Properties and builds its columns, key and defaults in one
        ''' initialization step.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.TableName = "Properties"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        ''' <summary>
        ''' Copies CaseSensitive, Locale and Namespace only when they differ from the owning set's,
        ''' then the prefix and minimum capacity. The source table must belong to a DataSet.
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
        ''' The columns come from the serialized data, not from InitClass, so InitVars must bind the
        ''' seven fields by name here.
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

        Public ReadOnly Property NameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnName
            End Get
        End Property

        Public ReadOnly Property StringIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnStringID
            End Get
        End Property

        Public ReadOnly Property SelectedColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSelected
            End Get
        End Property

        Public ReadOnly Property ResourceNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnResourceName
            End Get
        End Property

        Public ReadOnly Property HiddenColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnHidden
            End Get
        End Property

        Public ReadOnly Property DetectedColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDetected
            End Get
        End Property

        ''' <summary>
        ''' Counts the property rows in this table, including those whose StringID is DBNull.
        ''' </summary>
        <Global.System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' Positional access cast to PropertiesRow, the type NewRowFromBuilder gives every row
        ''' here.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As PropertiesRow
            Get
                Return CType(Me.Rows(index), PropertiesRow)
            End Get
        End Property

        Public Overloads Sub AddPropertiesRow(ByVal row As PropertiesRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' The values array follows InitClass order: Component, Name, StringID, Selected,
        ''' ResourceName, Hidden, Detected. Detected has no parameter, so its Nothing slot keeps the
        ''' default False from NewRow.
        ''' </summary>
        Public Overloads Function AddPropertiesRow(ByVal Component As String, ByVal Name As String, ByVal parentGeneralIdsRow As GeneralIdsRow, ByVal Selected As Boolean, ByVal ResourceName As String, ByVal Hidden As Boolean) As PropertiesRow
            Dim row As PropertiesRow = CType(Me.NewRow(), PropertiesRow)
            Dim columnValuesArray() As Object = New Object() {Component, Name, Nothing, Selected, ResourceName, Hidden, Nothing}
            ' Without a parent the StringID slot stays Nothing and the column keeps DBNull, which
            ' this column allows, so the row is added unlinked.
            If (Not (parentGeneralIdsRow) Is Nothing) Then columnValuesArray(2) = parentGeneralIdsRow(0)
            row.ItemArray = columnValuesArray
            Me.Rows.Add(row)
            Return row
        End Function

        ''' <summary>
        ''' Searches the (Component, Name) key in that order and returns Nothing when no row
        ''' matches. With the default case-insensitive comparison, "Form1" and "form1" count as the
        ''' same component.
        ''' </summary>
        Public Function FindByComponentName(ByVal Component As String, ByVal Name As String) As PropertiesRow
            Return CType(Me.Rows.Find(New Object() {Component, Name}), PropertiesRow)
        End Function

        ''' <summary>
        ''' Rebinds all seven column fields to the clone's own columns.
        ''' </summary>
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As PropertiesDataTable = CType(MyBase.Clone(), PropertiesDataTable)
            cln.InitVars()
            Return cln
        End Function

        ''' <summary>
        ''' Lets the base class create empty PropertiesDataTable instances, for example when
        ''' cloning.
        ''' </summary>
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New PropertiesDataTable()
        End Function

        ''' <summary>
        ''' Looks the seven columns up by name, leaving Nothing for any that are absent.
        ''' </summary>
        Friend Sub InitVars()
            Me.columnComponent = MyBase.Columns("Component")
            Me.columnName = MyBase.Columns("Name")
            Me.columnStringID = MyBase.Columns("StringID")
            Me.columnSelected = MyBase.Columns("Selected")
            Me.columnResourceName = MyBase.Columns("ResourceName")
            Me.columnHidden = MyBase.Columns("Hidden")
            Me.columnDetected = MyBase.Columns("Detected")
        End Sub

        ''' <summary>
        ''' Creates seven columns in the order the Add overload uses, then the key, limits and
        ''' defaults.
        ''' </summary>
        Private Sub InitClass()
            Me.columnComponent = New Global.System.Data.DataColumn("Component", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnComponent)
            Me.columnName = New Global.System.Data.DataColumn("Name", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnName)
            Me.columnStringID = New Global.System.Data.DataColumn("StringID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStringID)
            Me.columnSelected = New Global.System.Data.DataColumn("Selected", GetType(Global.System.Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSelected)
            Me.columnResourceName = New Global.System.Data.DataColumn("ResourceName", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnResourceName)
            Me.columnHidden = New Global.System.Data.DataColumn("Hidden", GetType(Global.System.Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnHidden)
            Me.columnDetected = New Global.System.Data.DataColumn("Detected", GetType(Global.System.Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDetected)
            ' Composite primary key: one row per component and property name, so a second
            ' (Component, Name) pair is rejected on add.
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnComponent, Me.columnName}, True))
            ' Both key parts are required and limited to 255 characters each. ResourceName shares
            ' that limit but may be DBNull.
            Me.columnComponent.AllowDBNull = False
            Me.columnComponent.MaxLength = 255
            Me.columnName.AllowDBNull = False
            Me.columnName.MaxLength = 255
            ' Defaults for rows from NewPropertiesRow: Selected True, Hidden False, Detected
            ' False. The Add overload overrides the first two with its arguments.
            Me.columnSelected.DefaultValue = CType(True, Object)
            Me.columnResourceName.MaxLength = 255
            Me.columnHidden.DefaultValue = CType(False, Object)
            Me.columnDetected.DefaultValue = CType(False, Object)
        End Sub

        ''' <summary>
        ''' The returned row is detached and has the defaults above. Component and Name must be set
        ''' before it is added.
        ''' </summary>
        Public Function NewPropertiesRow() As PropertiesRow
            Return CType(Me.NewRow(), PropertiesRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New PropertiesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(PropertiesRow)
        End Function

        ''' <summary>
        ''' Removes the property row only. Its GeneralIds string stays, since the foreign key runs
        ''' from GeneralIds to Properties.
        ''' </summary>
        Public Sub RemovePropertiesRow(ByVal row As PropertiesRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class PropertiesRow
        Inherits Global.System.Data.DataRow

        ''' <summary>
        ''' The owning Properties table, cast once for the typed accessors.
        ''' </summary>
        Private tableProperties As PropertiesDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableProperties = CType(Me.Table, PropertiesDataTable)
        End Sub

        ''' <summary>
        ''' Part of the key, so there is no DBNull guard. A new value must not collide with another
        ''' row's (Component, Name).
        ''' </summary>
        Public Property Component() As String
            Get
                Return CType(Me(Me.tableProperties.ComponentColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableProperties.ComponentColumn) = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return CType(Me(Me.tableProperties.NameColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableProperties.NameColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' StringID becomes DBNull when the string is deleted, through the SetNull rule, or when no
        ''' parent was given. Reading it then throws StrongTypingException.
        ''' </summary>
        Public Property StringID() As Integer
            Get
                Try
                    Return CType(Me(Me.tableProperties.StringIDColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'StringID' in table 'Properties' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableProperties.StringIDColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' This Boolean may be DBNull even though new rows default to True, so guard the read with
        ''' IsSelectedNull when the row may come from loaded data.
        ''' </summary>
        Public Property Selected() As Boolean
            Get
                Try
                    Return CType(Me(Me.tableProperties.SelectedColumn), Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Selected' in table 'Properties' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableProperties.SelectedColumn) = value
            End Set
        End Property

        Public Property ResourceName() As String
            Get
                Try
                    Return CType(Me(Me.tableProperties.ResourceNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ResourceName' in table 'Properties' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableProperties.ResourceNameColumn) = value
            End Set
        End Property

        Public Property Hidden() As Boolean
            Get
                Try
                    Return CType(Me(Me.tableProperties.HiddenColumn), Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Hidden' in table 'Properties' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableProperties.HiddenColumn) = value
            End Set
        End Property

        Public Property Detected() As Boolean
            Get
                Try
                    Return CType(Me(Me.tableProperties.DetectedColumn), Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Detected' in table 'Properties' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableProperties.DetectedColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' Follows FK_GeneralIds_Properties. Nothing is returned when StringID is DBNull or matches
        ''' no string, and setting a row copies its key into StringID.
        ''' </summary>
        Public Property GeneralIdsRow() As GeneralIdsRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("FK_GeneralIds_Properties")), GeneralIdsRow)
            End Get
            Set(ByVal value As GeneralIdsRow)
                Me.SetParentRow(value, Me.Table.ParentRelations("FK_GeneralIds_Properties"))
            End Set
        End Property

        ''' <summary>
        ''' True for unlinked properties, including those whose string was deleted. Check this
        ''' before reading StringID.
        ''' </summary>
        Public Function IsStringIDNull() As Boolean
            Return Me.IsNull(Me.tableProperties.StringIDColumn)
        End Function

        ''' <summary>
        ''' Unlinks the property from its string by hand, giving the same state the SetNull delete
        ''' rule leaves.
        ''' </summary>
        Public Sub SetStringIDNull()
            Me(Me.tableProperties.StringIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSelectedNull() As Boolean
            Return Me.IsNull(Me.tableProperties.SelectedColumn)
        End Function

        Public Sub SetSelectedNull()
            Me(Me.tableProperties.SelectedColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsResourceNameNull() As Boolean
            Return Me.IsNull(Me.tableProperties.ResourceNameColumn)
        End Function

        Public Sub SetResourceNameNull()
            Me(Me.tableProperties.ResourceNameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsHiddenNull() As Boolean
            Return Me.IsNull(Me.tableProperties.HiddenColumn)
        End Function

        Public Sub SetHiddenNull()
            Me(Me.tableProperties.HiddenColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDetectedNull() As Boolean
            Return Me.IsNull(Me.tableProperties.DetectedColumn)
        End Function

        Public Sub SetDetectedNull()
            Me(Me.tableProperties.DetectedColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    Partial Public Class GeneralAttributesDataTable
        Inherits Global.System.Data.TypedTableBase(Of GeneralAttributesRow)

        ''' <summary>
        ''' Named settings: each Name, the key, carries an optional text value and an optional
        ''' number.
        ''' </summary>
        Private columnName As Global.System.Data.DataColumn
        Private columnTextValue As Global.System.Data.DataColumn
        Private columnNumValue As Global.System.Data.DataColumn

        ''' <summary>
        ''' Names the table and builds its three columns and key in one initialization step.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.TableName = "GeneralAttributes"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        ''' <summary>
        ''' Copies only the settings that differ from the owning set's, plus prefix and capacity.
        ''' The source table must be in a DataSet.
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
        ''' Deserialization restores the columns, and InitVars then binds the three fields to them.
        ''' </summary>
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property NameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnName
            End Get
        End Property

        Public ReadOnly Property TextValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTextValue
            End Get
        End Property

        Public ReadOnly Property NumValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumValue
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As GeneralAttributesRow
            Get
                Return CType(Me.Rows(index), GeneralAttributesRow)
            End Get
        End Property

        Public Overloads Sub AddGeneralAttributesRow(ByVal row As GeneralAttributesRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' The values are stored in column order: Name, TextValue, NumValue. Adding a name that
        ''' already exists fails on the key.
        ''' </summary>
        Public Overloads Function AddGeneralAttributesRow(ByVal Name As String, ByVal TextValue As String, ByVal NumValue As Integer) As GeneralAttributesRow
            Dim row As GeneralAttributesRow = CType(Me.NewRow(), GeneralAttributesRow)
            Dim columnValuesArray() As Object = New Object() {Name, TextValue, NumValue}
            row.ItemArray = columnValuesArray
            Me.Rows.Add(row)
            Return row
        End Function

        ''' <summary>
        ''' Returns the setting with this name, or Nothing. With the set's default case-insensitive
        ''' comparison, "Version" also finds "version".
        ''' </summary>
        Public Function FindByName(ByVal Name As String) As GeneralAttributesRow
            Return CType(Me.Rows.Find(New Object() {Name}), GeneralAttributesRow)
        End Function

        ''' <summary>
        ''' The clone's three column fields are rebound to its own columns.
        ''' </summary>
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As GeneralAttributesDataTable = CType(MyBase.Clone(), GeneralAttributesDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New GeneralAttributesDataTable()
        End Function

        ''' <summary>
        ''' Binds the three column fields by name.
        ''' </summary>
        Friend Sub InitVars()
            Me.columnName = MyBase.Columns("Name")
            Me.columnTextValue = MyBase.Columns("TextValue")
            Me.columnNumValue = MyBase.Columns("NumValue")
        End Sub

        ''' <summary>
        ''' Creates Name, TextValue and NumValue, then makes Name the key.
        ''' </summary>
        Private Sub InitClass()
            Me.columnName = New Global.System.Data.DataColumn("Name", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnName)
            Me.columnTextValue = New Global.System.Data.DataColumn("TextValue", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTextValue)
            Me.columnNumValue = New Global.System.Data.DataColumn("NumValue", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumValue)
            ' Name is the primary key, required, and at most 255 characters long, so each setting
            ' appears once.
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnName}, True))
            Me.columnName.AllowDBNull = False
            Me.columnName.MaxLength = 255
            ' TextValue has the same length limit as LanguageText and may be DBNull.
            Me.columnTextValue.MaxLength = 536870910
        End Sub

        Public Function NewGeneralAttributesRow() As GeneralAttributesRow
            Return CType(Me.NewRow(), GeneralAttributesRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New GeneralAttributesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(GeneralAttributesRow)
        End Function

        Public Sub RemoveGeneralAttributesRow(ByVal row As GeneralAttributesRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class GeneralAttributesRow
        Inherits Global.System.Data.DataRow

        ''' <summary>
        ''' The owning table, cast once so the accessors use its column objects.
        ''' </summary>
        Private tableGeneralAttributes As GeneralAttributesDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableGeneralAttributes = CType(Me.Table, GeneralAttributesDataTable)
        End Sub

        Public Property Name() As String
            Get
                Return CType(Me(Me.tableGeneralAttributes.NameColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableGeneralAttributes.NameColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' TextValue is optional. Reading DBNull throws StrongTypingException, so test
        ''' IsTextValueNull first.
        ''' </summary>
        Public Property TextValue() As String
            Get
                Try
                    Return CType(Me(Me.tableGeneralAttributes.TextValueColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'TextValue' in table 'GeneralAttributes' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableGeneralAttributes.TextValueColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' NumValue is nullable too. A setting may carry only text, and reading its missing number
        ''' throws.
        ''' </summary>
        Public Property NumValue() As Integer
            Get
                Try
                    Return CType(Me(Me.tableGeneralAttributes.NumValueColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'NumValue' in table 'GeneralAttributes' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableGeneralAttributes.NumValueColumn) = value
            End Set
        End Property

        ''' <summary>
        ''' The non-throwing test for a missing text value.
        ''' </summary>
        Public Function IsTextValueNull() As Boolean
            Return Me.IsNull(Me.tableGeneralAttributes.TextValueColumn)
        End Function

        Public Sub SetTextValueNull()
            Me(Me.tableGeneralAttributes.TextValueColumn) = Global.System.Convert.DBNull
        End Sub

        ''' <summary>
        ''' The non-throwing test for a missing number.
        ''' </summary>
        Public Function IsNumValueNull() As Boolean
            Return Me.IsNull(Me.tableGeneralAttributes.NumValueColumn)
        End Function

        Public Sub SetNumValueNull()
            Me(Me.tableGeneralAttributes.NumValueColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    Partial Public Class IgnoredModulesDataTable
        Inherits Global.System.Data.TypedTableBase(Of IgnoredModulesRow)

        ''' <summary>
        ''' The only column. The table acts as a set of module names keyed by ModuleName.
        ''' </summary>
        Private columnModuleName As Global.System.Data.DataColumn

        ''' <summary>
        ''' Names the table IgnoredModules and builds its single keyed column.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.TableName = "IgnoredModules"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        ''' <summary>
        ''' Copies the differing table settings from an existing table in a DataSet. No columns are
        ''' created.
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
        ''' InitVars binds the module name column after the base constructor restores it.
        ''' </summary>
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property ModuleNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnModuleName
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As IgnoredModulesRow
            Get
                Return CType(Me.Rows(index), IgnoredModulesRow)
            End Get
        End Property

        Public Overloads Sub AddIgnoredModulesRow(ByVal row As IgnoredModulesRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Adding a name that is already listed fails on the key, including a name that differs
        ''' only in letter case under the default comparison.
        ''' </summary>
        Public Overloads Function AddIgnoredModulesRow(ByVal ModuleName As String) As IgnoredModulesRow
            Dim row As IgnoredModulesRow = CType(Me.NewRow(), IgnoredModulesRow)
            Dim columnValuesArray() As Object = New Object() {ModuleName}
            row.ItemArray = columnValuesArray
            Me.Rows.Add(row)
            Return row
        End Function

        ''' <summary>
        ''' Returns Nothing when the module is not listed, which makes this a membership test.
        ''' "Module1" also matches "module1" unless CaseSensitive is set.
        ''' </summary>
        Public Function FindByModuleName(ByVal ModuleName As String) As IgnoredModulesRow
            Return CType(Me.Rows.Find(New Object() {ModuleName}), IgnoredModulesRow)
        End Function

        ''' <summary>
        ''' The clone's column field is rebound to its own ModuleName column.
        ''' </summary>
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As IgnoredModulesDataTable = CType(MyBase.Clone(), IgnoredModulesDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New IgnoredModulesDataTable()
        End Function

        ''' <summary>
        ''' Binds the single column field by name.
        ''' </summary>
        Friend Sub InitVars()
            Me.columnModuleName = MyBase.Columns("ModuleName")
        End Sub

        ''' <summary>
        ''' One required column of at most 255 characters, which is also the primary key.
        ''' </summary>
        Private Sub InitClass()
            Me.columnModuleName = New Global.System.Data.DataColumn("ModuleName", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnModuleName)
            ' True makes ModuleName the primary key, which FindByModuleName searches.
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnModuleName}, True))
            Me.columnModuleName.AllowDBNull = False
            Me.columnModuleName.MaxLength = 255
        End Sub

        Public Function NewIgnoredModulesRow() As IgnoredModulesRow
            Return CType(Me.NewRow(), IgnoredModulesRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New IgnoredModulesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(IgnoredModulesRow)
        End Function

        ''' <summary>
        ''' Removes one module name. No other table refers to this one, so nothing cascades.
        ''' </summary>
        Public Sub RemoveIgnoredModulesRow(ByVal row As IgnoredModulesRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class IgnoredModulesRow
        Inherits Global.System.Data.DataRow

        ''' <summary>
        ''' The owning table, cast once in the constructor.
        ''' </summary>
        Private tableIgnoredModules As IgnoredModulesDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableIgnoredModules = CType(Me.Table, IgnoredModulesDataTable)
        End Sub

        Public Property ModuleName() As String
            Get
                ' The column refuses DBNull, so the getter returns the name without a guard.
                Return CType(Me(Me.tableIgnoredModules.ModuleNameColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableIgnoredModules.ModuleNameColumn) = value
            End Set
        End Property
    End Class

End Class
