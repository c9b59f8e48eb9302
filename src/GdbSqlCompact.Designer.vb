Option Strict Off
Option Explicit On

' The typed data set of the global translation database in SQL Server Compact (.sdf): tables, rows and relations.

Partial Public Class GdbSqlCompact
    Inherits Global.System.Data.DataSet

    Private tableGeneralAttributes As GeneralAttributesDataTable
    Private tableWords As WordsDataTable
    Private tableGeneralIds As GeneralIdsDataTable
    Private tableGeneralTexts As GeneralTextsDataTable
    Private tableLanguages As LanguagesDataTable
    Private tableWordMap As WordMapDataTable
    Private tableGeneralTextsNeutral As GeneralTextsNeutralDataTable
    Private tableTranslationMemory As TranslationMemoryDataTable
    Private relationFK_GeneralIds_0_0 As Global.System.Data.DataRelation
    Private relationFK_GeneralTexts_0_0 As Global.System.Data.DataRelation
    Private relationFK_GeneralTexts_1_0 As Global.System.Data.DataRelation
    Private relationFK_WordMap_0_0 As Global.System.Data.DataRelation
    Private relationFK_WordMap_1_0 As Global.System.Data.DataRelation
    Private relationFK_GeneralIds_0_01 As Global.System.Data.DataRelation
    Private relationFK_GeneralTexts_0_01 As Global.System.Data.DataRelation

    Public Sub New()
        MyBase.New()
        Me.BeginInit()
        Me.InitClass()
        Me.EndInit()
    End Sub

    <Global.System.ComponentModel.Browsable(False),
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property GeneralAttributes() As GeneralAttributesDataTable
        Get
            Return Me.tableGeneralAttributes
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(False),
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property Words() As WordsDataTable
        Get
            Return Me.tableWords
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
    Public ReadOnly Property Languages() As LanguagesDataTable
        Get
            Return Me.tableLanguages
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(False),
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property WordMap() As WordMapDataTable
        Get
            Return Me.tableWordMap
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(False),
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property GeneralTextsNeutral() As GeneralTextsNeutralDataTable
        Get
            Return Me.tableGeneralTextsNeutral
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(False),
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property TranslationMemory() As TranslationMemoryDataTable
        Get
            Return Me.tableTranslationMemory
        End Get
    End Property

    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As GdbSqlCompact = CType(MyBase.Clone(), GdbSqlCompact)
        cln.InitVars()
        Return cln
    End Function

    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit()
        Me.InitClass()
        Me.EndInit()
    End Sub

    Friend Sub InitVars()
        Me.tableGeneralAttributes = CType(MyBase.Tables("GeneralAttributes"), GeneralAttributesDataTable)
        If (Not (Me.tableGeneralAttributes) Is Nothing) Then Me.tableGeneralAttributes.InitVars()
        Me.tableWords = CType(MyBase.Tables("Words"), WordsDataTable)
        If (Not (Me.tableWords) Is Nothing) Then Me.tableWords.InitVars()
        Me.tableGeneralIds = CType(MyBase.Tables("GeneralIds"), GeneralIdsDataTable)
        If (Not (Me.tableGeneralIds) Is Nothing) Then Me.tableGeneralIds.InitVars()
        Me.tableGeneralTexts = CType(MyBase.Tables("GeneralTexts"), GeneralTextsDataTable)
        If (Not (Me.tableGeneralTexts) Is Nothing) Then Me.tableGeneralTexts.InitVars()
        Me.tableLanguages = CType(MyBase.Tables("Languages"), LanguagesDataTable)
        If (Not (Me.tableLanguages) Is Nothing) Then Me.tableLanguages.InitVars()
        Me.tableWordMap = CType(MyBase.Tables("WordMap"), WordMapDataTable)
        If (Not (Me.tableWordMap) Is Nothing) Then Me.tableWordMap.InitVars()
        Me.tableGeneralTextsNeutral = CType(MyBase.Tables("GeneralTextsNeutral"), GeneralTextsNeutralDataTable)
        If (Not (Me.tableGeneralTextsNeutral) Is Nothing) Then Me.tableGeneralTextsNeutral.InitVars()
        Me.tableTranslationMemory = CType(MyBase.Tables("TranslationMemory"), TranslationMemoryDataTable)
        If (Not (Me.tableTranslationMemory) Is Nothing) Then Me.tableTranslationMemory.InitVars()
        Me.relationFK_GeneralIds_0_0 = Me.Relations("FK_GeneralIds_0_0")
        Me.relationFK_GeneralTexts_0_0 = Me.Relations("FK_GeneralTexts_0_0")
        Me.relationFK_GeneralTexts_1_0 = Me.Relations("FK_GeneralTexts_1_0")
        Me.relationFK_WordMap_0_0 = Me.Relations("FK_WordMap_0_0")
        Me.relationFK_WordMap_1_0 = Me.Relations("FK_WordMap_1_0")
        Me.relationFK_GeneralIds_0_01 = Me.Relations("FK_GeneralIds_0_01")
        Me.relationFK_GeneralTexts_0_01 = Me.Relations("FK_GeneralTexts_0_01")
    End Sub

    Private Sub InitClass()
        Me.DataSetName = "GdbSqlCompact"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/GdbSqlCompact.xsd"
        Me.EnforceConstraints = True
        Me.tableGeneralAttributes = New GeneralAttributesDataTable()
        MyBase.Tables.Add(Me.tableGeneralAttributes)
        Me.tableWords = New WordsDataTable()
        MyBase.Tables.Add(Me.tableWords)
        Me.tableGeneralIds = New GeneralIdsDataTable()
        MyBase.Tables.Add(Me.tableGeneralIds)
        Me.tableGeneralTexts = New GeneralTextsDataTable()
        MyBase.Tables.Add(Me.tableGeneralTexts)
        Me.tableLanguages = New LanguagesDataTable()
        MyBase.Tables.Add(Me.tableLanguages)
        Me.tableWordMap = New WordMapDataTable()
        MyBase.Tables.Add(Me.tableWordMap)
        Me.tableGeneralTextsNeutral = New GeneralTextsNeutralDataTable()
        MyBase.Tables.Add(Me.tableGeneralTextsNeutral)
        Me.tableTranslationMemory = New TranslationMemoryDataTable()
        MyBase.Tables.Add(Me.tableTranslationMemory)
        Me.relationFK_GeneralIds_0_0 = New Global.System.Data.DataRelation("FK_GeneralIds_0_0", New Global.System.Data.DataColumn() {Me.tableLanguages.LanguageIDColumn}, New Global.System.Data.DataColumn() {Me.tableGeneralIds.OriginalLanguageColumn}, False)
        Me.Relations.Add(Me.relationFK_GeneralIds_0_0)
        Me.relationFK_GeneralTexts_0_0 = New Global.System.Data.DataRelation("FK_GeneralTexts_0_0", New Global.System.Data.DataColumn() {Me.tableLanguages.LanguageIDColumn}, New Global.System.Data.DataColumn() {Me.tableGeneralTexts.LanguageIDColumn}, False)
        Me.Relations.Add(Me.relationFK_GeneralTexts_0_0)
        Me.relationFK_GeneralTexts_1_0 = New Global.System.Data.DataRelation("FK_GeneralTexts_1_0", New Global.System.Data.DataColumn() {Me.tableGeneralIds.StringIDColumn}, New Global.System.Data.DataColumn() {Me.tableGeneralTexts.StringIDColumn}, False)
        Me.Relations.Add(Me.relationFK_GeneralTexts_1_0)
        Me.relationFK_WordMap_0_0 = New Global.System.Data.DataRelation("FK_WordMap_0_0", New Global.System.Data.DataColumn() {Me.tableWords.WordIDColumn}, New Global.System.Data.DataColumn() {Me.tableWordMap.WordIDColumn}, False)
        Me.Relations.Add(Me.relationFK_WordMap_0_0)
        Me.relationFK_WordMap_1_0 = New Global.System.Data.DataRelation("FK_WordMap_1_0", New Global.System.Data.DataColumn() {Me.tableGeneralTexts.TextIDColumn}, New Global.System.Data.DataColumn() {Me.tableWordMap.TextIDColumn}, False)
        Me.Relations.Add(Me.relationFK_WordMap_1_0)
        Me.relationFK_GeneralIds_0_01 = New Global.System.Data.DataRelation("FK_GeneralIds_0_01", New Global.System.Data.DataColumn() {Me.tableGeneralTextsNeutral.LanguageIDColumn}, New Global.System.Data.DataColumn() {Me.tableGeneralIds.OriginalLanguageColumn}, False)
        Me.Relations.Add(Me.relationFK_GeneralIds_0_01)
        Me.relationFK_GeneralTexts_0_01 = New Global.System.Data.DataRelation("FK_GeneralTexts_0_01", New Global.System.Data.DataColumn() {Me.tableGeneralTextsNeutral.LanguageIDColumn}, New Global.System.Data.DataColumn() {Me.tableGeneralTexts.LanguageIDColumn}, False)
        Me.Relations.Add(Me.relationFK_GeneralTexts_0_01)
    End Sub

    Partial Public Class GeneralAttributesDataTable


        Public Event GeneralAttributesRowDeleting As GeneralAttributesRowChangeEventHandler

        Public Event GeneralAttributesRowDeleted As GeneralAttributesRowChangeEventHandler

        Public Overloads Sub AddGeneralAttributesRow(ByVal row As GeneralAttributesRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddGeneralAttributesRow(ByVal Name As String, ByVal TextValue As String, ByVal NumValue As Integer) As GeneralAttributesRow
            Dim row As GeneralAttributesRow = CType(Me.NewRow(), GeneralAttributesRow)
            Dim columnValuesArray() As Object = New Object() {Name, TextValue, NumValue}
            row.ItemArray = columnValuesArray
            Me.Rows.Add(row)
            Return row
        End Function

        Public Function FindByName(ByVal Name As String) As GeneralAttributesRow
            Return CType(Me.Rows.Find(New Object() {Name}), GeneralAttributesRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As GeneralAttributesDataTable = CType(MyBase.Clone(), GeneralAttributesDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New GeneralAttributesDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnName = MyBase.Columns("Name")
            Me.columnTextValue = MyBase.Columns("TextValue")
            Me.columnNumValue = MyBase.Columns("NumValue")
        End Sub

        Private Sub InitClass()
            Me.columnName = New Global.System.Data.DataColumn("Name", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnName)
            Me.columnTextValue = New Global.System.Data.DataColumn("TextValue", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTextValue)
            Me.columnNumValue = New Global.System.Data.DataColumn("NumValue", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumValue)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnName}, True))
            Me.columnName.AllowDBNull = False
            Me.columnName.MaxLength = 100
            Me.columnTextValue.MaxLength = 4000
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

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent GeneralAttributesRowChanged(Me, New GeneralAttributesRowChangeEvent(CType(e.Row, GeneralAttributesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent GeneralAttributesRowChanging(Me, New GeneralAttributesRowChangeEvent(CType(e.Row, GeneralAttributesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent GeneralAttributesRowDeleted(Me, New GeneralAttributesRowChangeEvent(CType(e.Row, GeneralAttributesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent GeneralAttributesRowDeleting(Me, New GeneralAttributesRowChangeEvent(CType(e.Row, GeneralAttributesRow), e.Action))
        End Sub

        Public Sub RemoveGeneralAttributesRow(ByVal row As GeneralAttributesRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class GeneralAttributesRow
        Inherits Global.System.Data.DataRow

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

        Public Function IsTextValueNull() As Boolean
            Return Me.IsNull(Me.tableGeneralAttributes.TextValueColumn)
        End Function

        Public Sub SetTextValueNull()
            Me(Me.tableGeneralAttributes.TextValueColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsNumValueNull() As Boolean
            Return Me.IsNull(Me.tableGeneralAttributes.NumValueColumn)
        End Function

        Public Sub SetNumValueNull()
            Me(Me.tableGeneralAttributes.NumValueColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    Public Delegate Sub GeneralAttributesRowChangeEventHandler(ByVal sender As Object, ByVal e As GeneralAttributesRowChangeEvent)

    Public Class GeneralAttributesRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As GeneralAttributesRow
        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As GeneralAttributesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New()
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As GeneralAttributesRow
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

    Partial Public Class WordsDataTable
        Inherits Global.System.Data.TypedTableBase(Of WordsRow)

        Private columnWordID As Global.System.Data.DataColumn
        Private columnNeutralLanguageID As Global.System.Data.DataColumn
        Private columnWordText As Global.System.Data.DataColumn
        Private columnIgnored As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New()
            Me.TableName = "Words"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then Me.CaseSensitive = table.CaseSensitive
            If (table.Locale.ToString() <> table.DataSet.Locale.ToString()) Then Me.Locale = table.Locale
            If (table.Namespace <> table.DataSet.Namespace) Then Me.Namespace = table.Namespace
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property WordIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWordID
            End Get
        End Property

        Public ReadOnly Property NeutralLanguageIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNeutralLanguageID
            End Get
        End Property

        Public ReadOnly Property WordTextColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWordText
            End Get
        End Property

        Public ReadOnly Property IgnoredColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIgnored
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As WordsRow
            Get
                Return CType(Me.Rows(index), WordsRow)
            End Get
        End Property

        Public Overloads Sub AddWordsRow(ByVal row As WordsRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddWordsRow(ByVal NeutralLanguageID As Integer, ByVal WordText As String, ByVal Ignored As Boolean) As WordsRow
            Dim row As WordsRow = CType(Me.NewRow(), WordsRow)
            Dim columnValuesArray() As Object = New Object() {Nothing, NeutralLanguageID, WordText, Ignored}
            row.ItemArray = columnValuesArray
            Me.Rows.Add(row)
            Return row
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As WordsDataTable = CType(MyBase.Clone(), WordsDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New WordsDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnWordID = MyBase.Columns("WordID")
            Me.columnNeutralLanguageID = MyBase.Columns("NeutralLanguageID")
            Me.columnWordText = MyBase.Columns("WordText")
            Me.columnIgnored = MyBase.Columns("Ignored")
        End Sub

        Private Sub InitClass()
            Me.columnWordID = New Global.System.Data.DataColumn("WordID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnWordID)
            Me.columnNeutralLanguageID = New Global.System.Data.DataColumn("NeutralLanguageID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNeutralLanguageID)
            Me.columnWordText = New Global.System.Data.DataColumn("WordText", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnWordText)
            Me.columnIgnored = New Global.System.Data.DataColumn("Ignored", GetType(Global.System.Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIgnored)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnWordID}, True))
            Me.columnWordID.AutoIncrement = True
            Me.columnWordID.AutoIncrementSeed = -1
            Me.columnWordID.AutoIncrementStep = -1
            Me.columnWordID.AllowDBNull = False
            Me.columnNeutralLanguageID.AllowDBNull = False
            Me.columnWordText.AllowDBNull = False
            Me.columnWordText.MaxLength = 255
            Me.columnIgnored.AllowDBNull = False
            Me.columnIgnored.DefaultValue = CType(False, Object)
        End Sub

        Public Function NewWordsRow() As WordsRow
            Return CType(Me.NewRow(), WordsRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New WordsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(WordsRow)
        End Function

        Public Sub RemoveWordsRow(ByVal row As WordsRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class WordsRow
        Inherits Global.System.Data.DataRow

        Private tableWords As WordsDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableWords = CType(Me.Table, WordsDataTable)
        End Sub

        Public Property WordID() As Integer Implements IGdbWordsRow.WordID
            Get
                Return CType(Me(Me.tableWords.WordIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableWords.WordIDColumn) = value
            End Set
        End Property

        Public Property NeutralLanguageID() As Integer Implements IGdbWordsRow.NeutralLanguageID
            Get
                Return CType(Me(Me.tableWords.NeutralLanguageIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableWords.NeutralLanguageIDColumn) = value
            End Set
        End Property

        Public Property WordText() As String Implements IGdbWordsRow.WordText
            Get
                Return CType(Me(Me.tableWords.WordTextColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableWords.WordTextColumn) = value
            End Set
        End Property

        Public Property Ignored() As Boolean Implements IGdbWordsRow.Ignored
            Get
                Return CType(Me(Me.tableWords.IgnoredColumn), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableWords.IgnoredColumn) = value
            End Set
        End Property
    End Class

    Partial Public Class GeneralIdsDataTable
        Inherits Global.System.Data.TypedTableBase(Of GeneralIdsRow)

        Private columnStringID As Global.System.Data.DataColumn
        Private columnOriginalLanguage As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New()
            Me.TableName = "GeneralIds"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then Me.CaseSensitive = table.CaseSensitive
            If (table.Locale.ToString() <> table.DataSet.Locale.ToString()) Then Me.Locale = table.Locale
            If (table.Namespace <> table.DataSet.Namespace) Then Me.Namespace = table.Namespace
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property StringIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnStringID
            End Get
        End Property

        Public ReadOnly Property OriginalLanguageColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOriginalLanguage
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As GeneralIdsRow
            Get
                Return CType(Me.Rows(index), GeneralIdsRow)
            End Get
        End Property

        Public Function FindByStringID(ByVal StringID As Integer) As GeneralIdsRow
            Return CType(Me.Rows.Find(New Object() {StringID}), GeneralIdsRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As GeneralIdsDataTable = CType(MyBase.Clone(), GeneralIdsDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New GeneralIdsDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnStringID = MyBase.Columns("StringID")
            Me.columnOriginalLanguage = MyBase.Columns("OriginalLanguage")
        End Sub

        Private Sub InitClass()
            Me.columnStringID = New Global.System.Data.DataColumn("StringID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStringID)
            Me.columnOriginalLanguage = New Global.System.Data.DataColumn("OriginalLanguage", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOriginalLanguage)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnStringID}, True))
            Me.columnStringID.AutoIncrement = True
            Me.columnStringID.AutoIncrementSeed = -1
            Me.columnStringID.AutoIncrementStep = -1
            Me.columnStringID.AllowDBNull = False
        End Sub

        Public Function NewGeneralIdsRow() As GeneralIdsRow
            Return CType(Me.NewRow(), GeneralIdsRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New GeneralIdsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(GeneralIdsRow)
        End Function

        Public Sub RemoveGeneralIdsRow(ByVal row As GeneralIdsRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class GeneralIdsRow
        Inherits Global.System.Data.DataRow

        Private tableGeneralIds As GeneralIdsDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableGeneralIds = CType(Me.Table, GeneralIdsDataTable)
        End Sub

        Public Property StringID() As Integer Implements IGdbGeneralIdsRow.StringID
            Get
                Return CType(Me(Me.tableGeneralIds.StringIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableGeneralIds.StringIDColumn) = value
            End Set
        End Property

        Public Property OriginalLanguage() As Integer Implements IGdbGeneralIdsRow.OriginalLanguage
            Get
                Try
                    Return CType(Me(Me.tableGeneralIds.OriginalLanguageColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'OriginalLanguage' in table 'GeneralIds' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableGeneralIds.OriginalLanguageColumn) = value
            End Set
        End Property

        Public Property LanguagesRow() As LanguagesRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("FK_GeneralIds_0_0")), LanguagesRow)
            End Get
            Set(ByVal value As LanguagesRow)
                Me.SetParentRow(value, Me.Table.ParentRelations("FK_GeneralIds_0_0"))
            End Set
        End Property

        Public Property GeneralTextsNeutralRow() As GeneralTextsNeutralRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("FK_GeneralIds_0_01")), GeneralTextsNeutralRow)
            End Get
            Set(ByVal value As GeneralTextsNeutralRow)
                Me.SetParentRow(value, Me.Table.ParentRelations("FK_GeneralIds_0_01"))
            End Set
        End Property

        Public Function IsOriginalLanguageNull() As Boolean Implements IGdbGeneralIdsRow.IsOriginalLanguageNull
            Return Me.IsNull(Me.tableGeneralIds.OriginalLanguageColumn)
        End Function

        Public Sub SetOriginalLanguageNull() Implements IGdbGeneralIdsRow.SetOriginalLanguageNull
            Me(Me.tableGeneralIds.OriginalLanguageColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    Partial Public Class GeneralTextsDataTable
        Inherits Global.System.Data.TypedTableBase(Of GeneralTextsRow)

        Private columnTextID As Global.System.Data.DataColumn
        Private columnStringID As Global.System.Data.DataColumn
        Private columnLanguageID As Global.System.Data.DataColumn
        Private columnLanguageText As Global.System.Data.DataColumn
        Private columnAcceleratorPosition As Global.System.Data.DataColumn
        Private columnPreferredTranslation As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New()
            Me.TableName = "GeneralTexts"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then Me.CaseSensitive = table.CaseSensitive
            If (table.Locale.ToString() <> table.DataSet.Locale.ToString()) Then Me.Locale = table.Locale
            If (table.Namespace <> table.DataSet.Namespace) Then Me.Namespace = table.Namespace
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property TextIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTextID
            End Get
        End Property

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

        Public ReadOnly Property AcceleratorPositionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAcceleratorPosition
            End Get
        End Property

        Public ReadOnly Property PreferredTranslationColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPreferredTranslation
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As GeneralTextsRow
            Get
                Return CType(Me.Rows(index), GeneralTextsRow)
            End Get
        End Property

        Public Overloads Sub AddGeneralTextsRow(ByVal row As GeneralTextsRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddGeneralTextsRow(ByVal parentGeneralIdsRow As GeneralIdsRow, ByVal parentLanguagesRow As LanguagesRow, ByVal LanguageText As String, ByVal AcceleratorPosition As Integer, ByVal PreferredTranslation As Boolean) As GeneralTextsRow
            Dim row As GeneralTextsRow = CType(Me.NewRow(), GeneralTextsRow)
            Dim columnValuesArray() As Object = New Object() {Nothing, Nothing, Nothing, LanguageText, AcceleratorPosition, PreferredTranslation}
            If (Not (parentGeneralIdsRow) Is Nothing) Then columnValuesArray(1) = parentGeneralIdsRow(0)
            If (Not (parentLanguagesRow) Is Nothing) Then columnValuesArray(2) = parentLanguagesRow(0)
            row.ItemArray = columnValuesArray
            Me.Rows.Add(row)
            Return row
        End Function

        Public Function FindByTextID(ByVal TextID As Integer) As GeneralTextsRow
            Return CType(Me.Rows.Find(New Object() {TextID}), GeneralTextsRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As GeneralTextsDataTable = CType(MyBase.Clone(), GeneralTextsDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New GeneralTextsDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnTextID = MyBase.Columns("TextID")
            Me.columnStringID = MyBase.Columns("StringID")
            Me.columnLanguageID = MyBase.Columns("LanguageID")
            Me.columnLanguageText = MyBase.Columns("LanguageText")
            Me.columnAcceleratorPosition = MyBase.Columns("AcceleratorPosition")
            Me.columnPreferredTranslation = MyBase.Columns("PreferredTranslation")
        End Sub

        Private Sub InitClass()
            Me.columnTextID = New Global.System.Data.DataColumn("TextID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTextID)
            Me.columnStringID = New Global.System.Data.DataColumn("StringID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStringID)
            Me.columnLanguageID = New Global.System.Data.DataColumn("LanguageID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLanguageID)
            Me.columnLanguageText = New Global.System.Data.DataColumn("LanguageText", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLanguageText)
            Me.columnAcceleratorPosition = New Global.System.Data.DataColumn("AcceleratorPosition", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAcceleratorPosition)
            Me.columnPreferredTranslation = New Global.System.Data.DataColumn("PreferredTranslation", GetType(Global.System.Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPreferredTranslation)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnTextID}, True))
            Me.columnTextID.AutoIncrement = True
            Me.columnTextID.AutoIncrementSeed = -1
            Me.columnTextID.AutoIncrementStep = -1
            Me.columnTextID.AllowDBNull = False
            Me.columnStringID.AllowDBNull = False
            Me.columnLanguageID.AllowDBNull = False
            Me.columnLanguageText.AllowDBNull = False
            Me.columnLanguageText.MaxLength = 4000
            Me.columnPreferredTranslation.AllowDBNull = False
            Me.columnPreferredTranslation.DefaultValue = CType(False, Object)
        End Sub

        Public Function NewGeneralTextsRow() As GeneralTextsRow
            Return CType(Me.NewRow(), GeneralTextsRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New GeneralTextsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(GeneralTextsRow)
        End Function

        Public Sub RemoveGeneralTextsRow(ByVal row As GeneralTextsRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class GeneralTextsRow
        Inherits Global.System.Data.DataRow

        Private tableGeneralTexts As GeneralTextsDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableGeneralTexts = CType(Me.Table, GeneralTextsDataTable)
        End Sub

        Public Property TextID() As Integer Implements IGdbGeneralTextsRow.TextID
            Get
                Return CType(Me(Me.tableGeneralTexts.TextIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableGeneralTexts.TextIDColumn) = value
            End Set
        End Property

        Public Property StringID() As Integer Implements IGdbGeneralTextsRow.StringID
            Get
                Return CType(Me(Me.tableGeneralTexts.StringIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableGeneralTexts.StringIDColumn) = value
            End Set
        End Property

        Public Property LanguageID() As Integer Implements IGdbGeneralTextsRow.LanguageID
            Get
                Return CType(Me(Me.tableGeneralTexts.LanguageIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableGeneralTexts.LanguageIDColumn) = value
            End Set
        End Property

        Public Property LanguageText() As String Implements IGdbGeneralTextsRow.LanguageText
            Get
                Return CType(Me(Me.tableGeneralTexts.LanguageTextColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableGeneralTexts.LanguageTextColumn) = value
            End Set
        End Property

        Public Property AcceleratorPosition() As Integer Implements IGdbGeneralTextsRow.AcceleratorPosition
            Get
                Try
                    Return CType(Me(Me.tableGeneralTexts.AcceleratorPositionColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'AcceleratorPosition' in table 'GeneralTexts' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableGeneralTexts.AcceleratorPositionColumn) = value
            End Set
        End Property

        Public Property PreferredTranslation() As Boolean Implements IGdbGeneralTextsRow.PreferredTranslation
            Get
                Return CType(Me(Me.tableGeneralTexts.PreferredTranslationColumn), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableGeneralTexts.PreferredTranslationColumn) = value
            End Set
        End Property

        Public Property GeneralIdsRow() As GeneralIdsRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("FK_GeneralTexts_1_0")), GeneralIdsRow)
            End Get
            Set(ByVal value As GeneralIdsRow)
                Me.SetParentRow(value, Me.Table.ParentRelations("FK_GeneralTexts_1_0"))
            End Set
        End Property

        Public Property LanguagesRow() As LanguagesRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("FK_GeneralTexts_0_0")), LanguagesRow)
            End Get
            Set(ByVal value As LanguagesRow)
                Me.SetParentRow(value, Me.Table.ParentRelations("FK_GeneralTexts_0_0"))
            End Set
        End Property

        Public Property GeneralTextsNeutralRow() As GeneralTextsNeutralRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("FK_GeneralTexts_0_01")), GeneralTextsNeutralRow)
            End Get
            Set(ByVal value As GeneralTextsNeutralRow)
                Me.SetParentRow(value, Me.Table.ParentRelations("FK_GeneralTexts_0_01"))
            End Set
        End Property

        Public Function IsAcceleratorPositionNull() As Boolean Implements IGdbGeneralTextsRow.IsAcceleratorPositionNull
            Return Me.IsNull(Me.tableGeneralTexts.AcceleratorPositionColumn)
        End Function

        Public Sub SetAcceleratorPositionNull() Implements IGdbGeneralTextsRow.SetAcceleratorPositionNull
            Me(Me.tableGeneralTexts.AcceleratorPositionColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    Partial Public Class LanguagesDataTable
        Inherits Global.System.Data.TypedTableBase(Of LanguagesRow)

        Private columnLanguageID As Global.System.Data.DataColumn
        Private columnLanguageName As Global.System.Data.DataColumn
        Private columnNeutralID As Global.System.Data.DataColumn
        Private columnColumnNumber As Global.System.Data.DataColumn
        Private columnPreferredFont As Global.System.Data.DataColumn
        Private columnPreferredSize As Global.System.Data.DataColumn
        Private columnIetfLanguageTag As Global.System.Data.DataColumn
        Private columnSelected As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New()
            Me.TableName = "Languages"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then Me.CaseSensitive = table.CaseSensitive
            If (table.Locale.ToString() <> table.DataSet.Locale.ToString()) Then Me.Locale = table.Locale
            If (table.Namespace <> table.DataSet.Namespace) Then Me.Namespace = table.Namespace
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property LanguageIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLanguageID
            End Get
        End Property

        Public ReadOnly Property LanguageNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLanguageName
            End Get
        End Property

        Public ReadOnly Property NeutralIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNeutralID
            End Get
        End Property

        Public ReadOnly Property ColumnNumberColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnColumnNumber
            End Get
        End Property

        Public ReadOnly Property PreferredFontColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPreferredFont
            End Get
        End Property

        Public ReadOnly Property PreferredSizeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPreferredSize
            End Get
        End Property

        Public ReadOnly Property IetfLanguageTagColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIetfLanguageTag
            End Get
        End Property

        Public ReadOnly Property SelectedColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSelected
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As LanguagesRow
            Get
                Return CType(Me.Rows(index), LanguagesRow)
            End Get
        End Property

        Public Overloads Sub AddLanguagesRow(ByVal row As LanguagesRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddLanguagesRow(ByVal LanguageID As Integer, ByVal LanguageName As String, ByVal NeutralID As Integer, ByVal ColumnNumber As Integer, ByVal PreferredFont As String, ByVal PreferredSize As Integer, ByVal IetfLanguageTag As String) As LanguagesRow
            Dim row As LanguagesRow = CType(Me.NewRow(), LanguagesRow)
            Dim columnValuesArray() As Object = New Object() {LanguageID, LanguageName, NeutralID, ColumnNumber, PreferredFont, PreferredSize, IetfLanguageTag, Nothing}
            row.ItemArray = columnValuesArray
            Me.Rows.Add(row)
            Return row
        End Function

        Public Function FindByLanguageID(ByVal LanguageID As Integer) As LanguagesRow
            Return CType(Me.Rows.Find(New Object() {LanguageID}), LanguagesRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As LanguagesDataTable = CType(MyBase.Clone(), LanguagesDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New LanguagesDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnLanguageID = MyBase.Columns("LanguageID")
            Me.columnLanguageName = MyBase.Columns("LanguageName")
            Me.columnNeutralID = MyBase.Columns("NeutralID")
            Me.columnColumnNumber = MyBase.Columns("ColumnNumber")
            Me.columnPreferredFont = MyBase.Columns("PreferredFont")
            Me.columnPreferredSize = MyBase.Columns("PreferredSize")
            Me.columnIetfLanguageTag = MyBase.Columns("IetfLanguageTag")
            Me.columnSelected = MyBase.Columns("Selected")
        End Sub

        Private Sub InitClass()
            Me.columnLanguageID = New Global.System.Data.DataColumn("LanguageID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLanguageID)
            Me.columnLanguageName = New Global.System.Data.DataColumn("LanguageName", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLanguageName)
            Me.columnNeutralID = New Global.System.Data.DataColumn("NeutralID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNeutralID)
            Me.columnColumnNumber = New Global.System.Data.DataColumn("ColumnNumber", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnColumnNumber)
            Me.columnPreferredFont = New Global.System.Data.DataColumn("PreferredFont", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPreferredFont)
            Me.columnPreferredSize = New Global.System.Data.DataColumn("PreferredSize", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPreferredSize)
            Me.columnIetfLanguageTag = New Global.System.Data.DataColumn("IetfLanguageTag", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIetfLanguageTag)
            Me.columnSelected = New Global.System.Data.DataColumn("Selected", GetType(Global.System.Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSelected)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnLanguageID}, True))
            Me.columnLanguageID.AllowDBNull = False
            Me.columnLanguageName.AllowDBNull = False
            Me.columnLanguageName.MaxLength = 100
            Me.columnNeutralID.AllowDBNull = False
            Me.columnPreferredFont.MaxLength = 100
            Me.columnIetfLanguageTag.AllowDBNull = False
            Me.columnIetfLanguageTag.Unique = True
            Me.columnIetfLanguageTag.MaxLength = 50
            Me.columnSelected.AllowDBNull = False
            Me.columnSelected.DefaultValue = CType(True, Object)
        End Sub

        Public Function NewLanguagesRow() As LanguagesRow
            Return CType(Me.NewRow(), LanguagesRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New LanguagesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(LanguagesRow)
        End Function

        Public Sub RemoveLanguagesRow(ByVal row As LanguagesRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class LanguagesRow
        Inherits Global.System.Data.DataRow

        Private tableLanguages As LanguagesDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableLanguages = CType(Me.Table, LanguagesDataTable)
        End Sub

        Public Property LanguageID() As Integer Implements IGdbLanguagesRow.LanguageID
            Get
                Return CType(Me(Me.tableLanguages.LanguageIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLanguages.LanguageIDColumn) = value
            End Set
        End Property

        Public Property LanguageName() As String Implements IGdbLanguagesRow.LanguageName
            Get
                Return CType(Me(Me.tableLanguages.LanguageNameColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableLanguages.LanguageNameColumn) = value
            End Set
        End Property

        Public Property NeutralID() As Integer Implements IGdbLanguagesRow.NeutralID
            Get
                Return CType(Me(Me.tableLanguages.NeutralIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLanguages.NeutralIDColumn) = value
            End Set
        End Property

        Public Property ColumnNumber() As Integer Implements IGdbLanguagesRow.ColumnNumber
            Get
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

        Public Property PreferredFont() As String Implements IGdbLanguagesRow.PreferredFont
            Get
                Try
                    Return CType(Me(Me.tableLanguages.PreferredFontColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'PreferredFont' in table 'Languages' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLanguages.PreferredFontColumn) = value
            End Set
        End Property

        Public Property PreferredSize() As Integer Implements IGdbLanguagesRow.PreferredSize
            Get
                Try
                    Return CType(Me(Me.tableLanguages.PreferredSizeColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'PreferredSize' in table 'Languages' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLanguages.PreferredSizeColumn) = value
            End Set
        End Property

        Public Property IetfLanguageTag() As String Implements IGdbLanguagesRow.IetfLanguageTag
            Get
                Return CType(Me(Me.tableLanguages.IetfLanguageTagColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableLanguages.IetfLanguageTagColumn) = value
            End Set
        End Property

        Public Property Selected() As Boolean Implements IGdbLanguagesRow.Selected
            Get
                Return CType(Me(Me.tableLanguages.SelectedColumn), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableLanguages.SelectedColumn) = value
            End Set
        End Property

        Public Function IsColumnNumberNull() As Boolean Implements IGdbLanguagesRow.IsColumnNumberNull
            Return Me.IsNull(Me.tableLanguages.ColumnNumberColumn)
        End Function

        Public Sub SetColumnNumberNull() Implements IGdbLanguagesRow.SetColumnNumberNull
            Me(Me.tableLanguages.ColumnNumberColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsPreferredFontNull() As Boolean Implements IGdbLanguagesRow.IsPreferredFontNull
            Return Me.IsNull(Me.tableLanguages.PreferredFontColumn)
        End Function

        Public Sub SetPreferredFontNull() Implements IGdbLanguagesRow.SetPreferredFontNull
            Me(Me.tableLanguages.PreferredFontColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsPreferredSizeNull() As Boolean Implements IGdbLanguagesRow.IsPreferredSizeNull
            Return Me.IsNull(Me.tableLanguages.PreferredSizeColumn)
        End Function

        Public Sub SetPreferredSizeNull() Implements IGdbLanguagesRow.SetPreferredSizeNull
            Me(Me.tableLanguages.PreferredSizeColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    Partial Public Class WordMapDataTable
        Inherits Global.System.Data.TypedTableBase(Of WordMapRow)

        Private columnWordID As Global.System.Data.DataColumn
        Private columnTextID As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New()
            Me.TableName = "WordMap"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then Me.CaseSensitive = table.CaseSensitive
            If (table.Locale.ToString() <> table.DataSet.Locale.ToString()) Then Me.Locale = table.Locale
            If (table.Namespace <> table.DataSet.Namespace) Then Me.Namespace = table.Namespace
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property WordIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWordID
            End Get
        End Property

        Public ReadOnly Property TextIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTextID
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As WordMapRow
            Get
                Return CType(Me.Rows(index), WordMapRow)
            End Get
        End Property

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As WordMapDataTable = CType(MyBase.Clone(), WordMapDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New WordMapDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnWordID = MyBase.Columns("WordID")
            Me.columnTextID = MyBase.Columns("TextID")
        End Sub

        Private Sub InitClass()
            Me.columnWordID = New Global.System.Data.DataColumn("WordID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnWordID)
            Me.columnTextID = New Global.System.Data.DataColumn("TextID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTextID)
            Me.columnWordID.AllowDBNull = False
            Me.columnTextID.AllowDBNull = False
        End Sub

        Public Function NewWordMapRow() As WordMapRow
            Return CType(Me.NewRow(), WordMapRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New WordMapRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(WordMapRow)
        End Function

        Public Sub RemoveWordMapRow(ByVal row As WordMapRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class WordMapRow
        Inherits Global.System.Data.DataRow

        Private tableWordMap As WordMapDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableWordMap = CType(Me.Table, WordMapDataTable)
        End Sub

        Public Property WordID() As Integer
            Get
                Return CType(Me(Me.tableWordMap.WordIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableWordMap.WordIDColumn) = value
            End Set
        End Property

        Public Property TextID() As Integer
            Get
                Return CType(Me(Me.tableWordMap.TextIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableWordMap.TextIDColumn) = value
            End Set
        End Property
    End Class

    Partial Public Class GeneralTextsNeutralDataTable
        Inherits Global.System.Data.TypedTableBase(Of GeneralTextsNeutralRow)

        Private columnTextID As Global.System.Data.DataColumn
        Private columnStringID As Global.System.Data.DataColumn
        Private columnLanguageID As Global.System.Data.DataColumn
        Private columnLanguageText As Global.System.Data.DataColumn
        Private columnAcceleratorPosition As Global.System.Data.DataColumn
        Private columnPreferredTranslation As Global.System.Data.DataColumn
        Private columnNeutralID As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New()
            Me.TableName = "GeneralTextsNeutral"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then Me.CaseSensitive = table.CaseSensitive
            If (table.Locale.ToString() <> table.DataSet.Locale.ToString()) Then Me.Locale = table.Locale
            If (table.Namespace <> table.DataSet.Namespace) Then Me.Namespace = table.Namespace
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property TextIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTextID
            End Get
        End Property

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

        Public ReadOnly Property AcceleratorPositionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAcceleratorPosition
            End Get
        End Property

        Public ReadOnly Property PreferredTranslationColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPreferredTranslation
            End Get
        End Property

        Public ReadOnly Property NeutralIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNeutralID
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As GeneralTextsNeutralRow
            Get
                Return CType(Me.Rows(index), GeneralTextsNeutralRow)
            End Get
        End Property

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As GeneralTextsNeutralDataTable = CType(MyBase.Clone(), GeneralTextsNeutralDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New GeneralTextsNeutralDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnTextID = MyBase.Columns("TextID")
            Me.columnStringID = MyBase.Columns("StringID")
            Me.columnLanguageID = MyBase.Columns("LanguageID")
            Me.columnLanguageText = MyBase.Columns("LanguageText")
            Me.columnAcceleratorPosition = MyBase.Columns("AcceleratorPosition")
            Me.columnPreferredTranslation = MyBase.Columns("PreferredTranslation")
            Me.columnNeutralID = MyBase.Columns("NeutralID")
        End Sub

        Private Sub InitClass()
            Me.columnTextID = New Global.System.Data.DataColumn("TextID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTextID)
            Me.columnStringID = New Global.System.Data.DataColumn("StringID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStringID)
            Me.columnLanguageID = New Global.System.Data.DataColumn("LanguageID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLanguageID)
            Me.columnLanguageText = New Global.System.Data.DataColumn("LanguageText", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLanguageText)
            Me.columnAcceleratorPosition = New Global.System.Data.DataColumn("AcceleratorPosition", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAcceleratorPosition)
            Me.columnPreferredTranslation = New Global.System.Data.DataColumn("PreferredTranslation", GetType(Global.System.Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPreferredTranslation)
            Me.columnNeutralID = New Global.System.Data.DataColumn("NeutralID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNeutralID)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnTextID}, True))
            Me.columnTextID.AllowDBNull = False
            Me.columnStringID.AllowDBNull = False
            Me.columnLanguageID.AllowDBNull = False
            Me.columnLanguageText.AllowDBNull = False
            Me.columnLanguageText.MaxLength = 4000
            Me.columnPreferredTranslation.AllowDBNull = False
            Me.columnNeutralID.AllowDBNull = False
        End Sub

        Public Function NewGeneralTextsNeutralRow() As GeneralTextsNeutralRow
            Return CType(Me.NewRow(), GeneralTextsNeutralRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New GeneralTextsNeutralRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(GeneralTextsNeutralRow)
        End Function

        Public Sub RemoveGeneralTextsNeutralRow(ByVal row As GeneralTextsNeutralRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class GeneralTextsNeutralRow
        Inherits Global.System.Data.DataRow

        Private tableGeneralTextsNeutral As GeneralTextsNeutralDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableGeneralTextsNeutral = CType(Me.Table, GeneralTextsNeutralDataTable)
        End Sub

        Public Property TextID() As Integer Implements IGdbGeneralTextsNeutralRow.TextID
            Get
                Return CType(Me(Me.tableGeneralTextsNeutral.TextIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableGeneralTextsNeutral.TextIDColumn) = value
            End Set
        End Property

        Public Property StringID() As Integer Implements IGdbGeneralTextsNeutralRow.StringID
            Get
                Return CType(Me(Me.tableGeneralTextsNeutral.StringIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableGeneralTextsNeutral.StringIDColumn) = value
            End Set
        End Property

        Public Property LanguageID() As Integer Implements IGdbGeneralTextsNeutralRow.LanguageID
            Get
                Return CType(Me(Me.tableGeneralTextsNeutral.LanguageIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableGeneralTextsNeutral.LanguageIDColumn) = value
            End Set
        End Property

        Public Property LanguageText() As String Implements IGdbGeneralTextsNeutralRow.LanguageText
            Get
                Return CType(Me(Me.tableGeneralTextsNeutral.LanguageTextColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableGeneralTextsNeutral.LanguageTextColumn) = value
            End Set
        End Property

        Public Property AcceleratorPosition() As Integer Implements IGdbGeneralTextsNeutralRow.AcceleratorPosition
            Get
                Try
                    Return CType(Me(Me.tableGeneralTextsNeutral.AcceleratorPositionColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'AcceleratorPosition' in table 'GeneralTextsNeutral' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableGeneralTextsNeutral.AcceleratorPositionColumn) = value
            End Set
        End Property

        Public Property PreferredTranslation() As Boolean Implements IGdbGeneralTextsNeutralRow.PreferredTranslation
            Get
                Return CType(Me(Me.tableGeneralTextsNeutral.PreferredTranslationColumn), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableGeneralTextsNeutral.PreferredTranslationColumn) = value
            End Set
        End Property

        Public Property NeutralID() As Integer Implements IGdbGeneralTextsNeutralRow.NeutralID
            Get
                Return CType(Me(Me.tableGeneralTextsNeutral.NeutralIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableGeneralTextsNeutral.NeutralIDColumn) = value
            End Set
        End Property

        Public Function IsAcceleratorPositionNull() As Boolean Implements IGdbGeneralTextsNeutralRow.IsAcceleratorPositionNull
            Return Me.IsNull(Me.tableGeneralTextsNeutral.AcceleratorPositionColumn)
        End Function

        Public Sub SetAcceleratorPositionNull() Implements IGdbGeneralTextsNeutralRow.SetAcceleratorPositionNull
            Me(Me.tableGeneralTextsNeutral.AcceleratorPositionColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    Partial Public Class TranslationMemoryDataTable
        Inherits Global.System.Data.TypedTableBase(Of TranslationMemoryRow)

        Private columnTextID As Global.System.Data.DataColumn
        Private columnStringID As Global.System.Data.DataColumn
        Private columnWordID As Global.System.Data.DataColumn
        Private columnWordText As Global.System.Data.DataColumn
        Private columnNewLanguageID As Global.System.Data.DataColumn
        Private columnOldLanguageID As Global.System.Data.DataColumn
        Private columnNewLanguageName As Global.System.Data.DataColumn
        Private columnOldLanguageName As Global.System.Data.DataColumn
        Private columnOriginalText As Global.System.Data.DataColumn
        Private columnTargetText As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New()
            Me.TableName = "TranslationMemory"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then Me.CaseSensitive = table.CaseSensitive
            If (table.Locale.ToString() <> table.DataSet.Locale.ToString()) Then Me.Locale = table.Locale
            If (table.Namespace <> table.DataSet.Namespace) Then Me.Namespace = table.Namespace
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property TextIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTextID
            End Get
        End Property

        Public ReadOnly Property StringIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnStringID
            End Get
        End Property

        Public ReadOnly Property WordIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWordID
            End Get
        End Property

        Public ReadOnly Property WordTextColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWordText
            End Get
        End Property

        Public ReadOnly Property NewLanguageIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNewLanguageID
            End Get
        End Property

        Public ReadOnly Property OldLanguageIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOldLanguageID
            End Get
        End Property

        Public ReadOnly Property NewLanguageNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNewLanguageName
            End Get
        End Property

        Public ReadOnly Property OldLanguageNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOldLanguageName
            End Get
        End Property

        Public ReadOnly Property OriginalTextColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOriginalText
            End Get
        End Property

        Public ReadOnly Property TargetTextColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTargetText
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As TranslationMemoryRow
            Get
                Return CType(Me.Rows(index), TranslationMemoryRow)
            End Get
        End Property

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As TranslationMemoryDataTable = CType(MyBase.Clone(), TranslationMemoryDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New TranslationMemoryDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnTextID = MyBase.Columns("TextID")
            Me.columnStringID = MyBase.Columns("StringID")
            Me.columnWordID = MyBase.Columns("WordID")
            Me.columnWordText = MyBase.Columns("WordText")
            Me.columnNewLanguageID = MyBase.Columns("NewLanguageID")
            Me.columnOldLanguageID = MyBase.Columns("OldLanguageID")
            Me.columnNewLanguageName = MyBase.Columns("NewLanguageName")
            Me.columnOldLanguageName = MyBase.Columns("OldLanguageName")
            Me.columnOriginalText = MyBase.Columns("OriginalText")
            Me.columnTargetText = MyBase.Columns("TargetText")
        End Sub

        Private Sub InitClass()
            Me.columnTextID = New Global.System.Data.DataColumn("TextID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTextID)
            Me.columnStringID = New Global.System.Data.DataColumn("StringID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStringID)
            Me.columnWordID = New Global.System.Data.DataColumn("WordID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnWordID)
            Me.columnWordText = New Global.System.Data.DataColumn("WordText", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnWordText)
            Me.columnNewLanguageID = New Global.System.Data.DataColumn("NewLanguageID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNewLanguageID)
            Me.columnOldLanguageID = New Global.System.Data.DataColumn("OldLanguageID", GetType(Global.System.Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOldLanguageID)
            Me.columnNewLanguageName = New Global.System.Data.DataColumn("NewLanguageName", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNewLanguageName)
            Me.columnOldLanguageName = New Global.System.Data.DataColumn("OldLanguageName", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOldLanguageName)
            Me.columnOriginalText = New Global.System.Data.DataColumn("OriginalText", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOriginalText)
            Me.columnTargetText = New Global.System.Data.DataColumn("TargetText", GetType(Global.System.String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTargetText)
            Me.columnTextID.AllowDBNull = False
            Me.columnStringID.AllowDBNull = False
            Me.columnWordID.AllowDBNull = False
            Me.columnWordText.AllowDBNull = False
            Me.columnWordText.MaxLength = 255
            Me.columnNewLanguageID.AllowDBNull = False
            Me.columnOldLanguageID.AllowDBNull = False
            Me.columnNewLanguageName.AllowDBNull = False
            Me.columnNewLanguageName.MaxLength = 100
            Me.columnOldLanguageName.AllowDBNull = False
            Me.columnOldLanguageName.MaxLength = 100
            Me.columnOriginalText.MaxLength = 4000
            Me.columnTargetText.MaxLength = 4000
        End Sub

        Public Function NewTranslationMemoryRow() As TranslationMemoryRow
            Return CType(Me.NewRow(), TranslationMemoryRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New TranslationMemoryRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(TranslationMemoryRow)
        End Function

        Public Sub RemoveTranslationMemoryRow(ByVal row As TranslationMemoryRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    Partial Public Class TranslationMemoryRow
        Inherits Global.System.Data.DataRow

        Private tableTranslationMemory As TranslationMemoryDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableTranslationMemory = CType(Me.Table, TranslationMemoryDataTable)
        End Sub

        Public Property TextID() As Integer
            Get
                Return CType(Me(Me.tableTranslationMemory.TextIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableTranslationMemory.TextIDColumn) = value
            End Set
        End Property

        Public Property StringID() As Integer
            Get
                Return CType(Me(Me.tableTranslationMemory.StringIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableTranslationMemory.StringIDColumn) = value
            End Set
        End Property

        Public Property WordID() As Integer
            Get
                Return CType(Me(Me.tableTranslationMemory.WordIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableTranslationMemory.WordIDColumn) = value
            End Set
        End Property

        Public Property WordText() As String
            Get
                Return CType(Me(Me.tableTranslationMemory.WordTextColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableTranslationMemory.WordTextColumn) = value
            End Set
        End Property

        Public Property NewLanguageID() As Integer
            Get
                Return CType(Me(Me.tableTranslationMemory.NewLanguageIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableTranslationMemory.NewLanguageIDColumn) = value
            End Set
        End Property

        Public Property OldLanguageID() As Integer
            Get
                Return CType(Me(Me.tableTranslationMemory.OldLanguageIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableTranslationMemory.OldLanguageIDColumn) = value
            End Set
        End Property

        Public Property NewLanguageName() As String
            Get
                Return CType(Me(Me.tableTranslationMemory.NewLanguageNameColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableTranslationMemory.NewLanguageNameColumn) = value
            End Set
        End Property

        Public Property OldLanguageName() As String
            Get
                Return CType(Me(Me.tableTranslationMemory.OldLanguageNameColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableTranslationMemory.OldLanguageNameColumn) = value
            End Set
        End Property

        Public Property OriginalText() As String
            Get
                Try
                    Return CType(Me(Me.tableTranslationMemory.OriginalTextColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'OriginalText' in table 'TranslationMemory' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableTranslationMemory.OriginalTextColumn) = value
            End Set
        End Property

        Public Property TargetText() As String
            Get
                Try
                    Return CType(Me(Me.tableTranslationMemory.TargetTextColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'TargetText' in table 'TranslationMemory' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableTranslationMemory.TargetTextColumn) = value
            End Set
        End Property

        Public Function IsOriginalTextNull() As Boolean Implements IGdbTranslationMemoryRow.IsOriginalTextNull
            Return Me.IsNull(Me.tableTranslationMemory.OriginalTextColumn)
        End Function

        Public Sub SetOriginalTextNull()
            Me(Me.tableTranslationMemory.OriginalTextColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsTargetTextNull() As Boolean Implements IGdbTranslationMemoryRow.IsTargetTextNull
            Return Me.IsNull(Me.tableTranslationMemory.TargetTextColumn)
        End Function

        Public Sub SetTargetTextNull()
            Me(Me.tableTranslationMemory.TargetTextColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    Partial Public Class LanguagesDataTable
        Implements IGdbLanguages

        Private ReadOnly Property IGdbLanguages_Count As Integer Implements IGdbLanguages.Count
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Private ReadOnly Property IGdbLanguages_Item(ByVal index As Integer) As IGdbLanguagesRow Implements IGdbLanguages.Item
            Get
                Return Me(index)
            End Get
        End Property

        Private ReadOnly Property IGdbLanguages_Rows As Global.System.Data.DataRowCollection Implements IGdbLanguages.Rows
            Get
                Return Me.Rows
            End Get
        End Property

        Private Sub IGdbLanguages_Clear() Implements IGdbLanguages.Clear
            Me.Clear()
        End Sub

        Private Function IGdbLanguages_Select(ByVal filterExpression As String) As IGdbLanguagesRow() Implements IGdbLanguages.Select
            Return CType(Me.Select(filterExpression), LanguagesRow())
        End Function

        Public Sub RestoreSelected() Implements IGdbLanguages.RestoreSelected
            GlobalDatabase.LanguagesDataTable.RestoreSelectedRows(Me)
        End Sub

        Public Sub SaveSelected() Implements IGdbLanguages.SaveSelected
            GlobalDatabase.LanguagesDataTable.SaveSelectedRows(Me)
        End Sub

        Private Function IGdbLanguages_AddLanguagesRow(ByVal LanguageID As Integer, ByVal LanguageName As String, ByVal NeutralID As Integer, ByVal ColumnNumber As Integer, ByVal PreferredFont As String, ByVal PreferredSize As Integer, ByVal IetfLanguageTag As String) As IGdbLanguagesRow Implements IGdbLanguages.AddLanguagesRow
            Return AddLanguagesRow(LanguageID, LanguageName, NeutralID, ColumnNumber, PreferredFont, PreferredSize, IetfLanguageTag)
        End Function

        Private Function IGdbLanguages_FindByLanguageID(ByVal LanguageID As Integer) As IGdbLanguagesRow Implements IGdbLanguages.FindByLanguageID
            Return FindByLanguageID(LanguageID)
        End Function

        Private Function IGdbLanguages_FindByIetfTag(ByVal IetfTag As String) As IGdbLanguagesRow Implements IGdbLanguages.FindByIetfTag
            Return FindByIetfTag(IetfTag)
        End Function

        ' The language with this IETF tag, compared without regard to case, or Nothing.
        Public Function FindByIetfTag(ByVal IetfTag As String) As LanguagesRow
            For Each Row As LanguagesRow In Me.Select()
                If String.Equals(Row.IetfLanguageTag, IetfTag, Global.System.StringComparison.OrdinalIgnoreCase) Then Return Row
            Next
            Return Nothing
        End Function
    End Class


    Partial Public Class GeneralIdsDataTable
        Implements IGdbGeneralIds

        Private ReadOnly Property IGdbGeneralIds_Count As Integer Implements IGdbGeneralIds.Count
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Private ReadOnly Property IGdbGeneralIds_Item(ByVal index As Integer) As IGdbGeneralIdsRow Implements IGdbGeneralIds.Item
            Get
                Return Me(index)
            End Get
        End Property

        Private ReadOnly Property IGdbGeneralIds_Rows As Global.System.Data.DataRowCollection Implements IGdbGeneralIds.Rows
            Get
                Return Me.Rows
            End Get
        End Property

        Private Sub IGdbGeneralIds_Clear() Implements IGdbGeneralIds.Clear
            Me.Clear()
        End Sub

        Private Function IGdbGeneralIds_Select(ByVal filterExpression As String) As IGdbGeneralIdsRow() Implements IGdbGeneralIds.Select
            Return CType(Me.Select(filterExpression), GeneralIdsRow())
        End Function

        Private Function IGdbGeneralIds_FindByStringID(ByVal StringID As Integer) As IGdbGeneralIdsRow Implements IGdbGeneralIds.FindByStringID
            Return FindByStringID(StringID)
        End Function
    End Class


    Partial Public Class GeneralTextsDataTable
        Implements IGdbGeneralTexts

        Private ReadOnly Property IGdbGeneralTexts_Count As Integer Implements IGdbGeneralTexts.Count
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Private ReadOnly Property IGdbGeneralTexts_Item(ByVal index As Integer) As IGdbGeneralTextsRow Implements IGdbGeneralTexts.Item
            Get
                Return Me(index)
            End Get
        End Property

        Private ReadOnly Property IGdbGeneralTexts_Rows As Global.System.Data.DataRowCollection Implements IGdbGeneralTexts.Rows
            Get
                Return Me.Rows
            End Get
        End Property

        Private Sub IGdbGeneralTexts_Clear() Implements IGdbGeneralTexts.Clear
            Me.Clear()
        End Sub

        Private Function IGdbGeneralTexts_Select(ByVal filterExpression As String) As IGdbGeneralTextsRow() Implements IGdbGeneralTexts.Select
            Return CType(Me.Select(filterExpression), GeneralTextsRow())
        End Function

        Private Function IGdbGeneralTexts_AddGeneralTextsRow(ByVal parentGeneralIdsRow As IGdbGeneralIdsRow, ByVal parentLanguagesRow As IGdbLanguagesRow, ByVal LanguageText As String, ByVal AcceleratorPosition As Integer, ByVal PreferredTranslation As Boolean) As IGdbGeneralTextsRow Implements IGdbGeneralTexts.AddGeneralTextsRow
            Return AddGeneralTextsRow(DirectCast(parentGeneralIdsRow, GeneralIdsRow), DirectCast(parentLanguagesRow, LanguagesRow), LanguageText, AcceleratorPosition, PreferredTranslation)
        End Function

        Private Function IGdbGeneralTexts_FindByTextID(ByVal TextID As Integer) As IGdbGeneralTextsRow Implements IGdbGeneralTexts.FindByTextID
            Return FindByTextID(TextID)
        End Function

        Private ReadOnly Property IGdbGeneralTexts_MaxTextLength As Integer Implements IGdbGeneralTexts.MaxTextLength
            Get
                Return Me.LanguageTextColumn.MaxLength
            End Get
        End Property
    End Class


    Partial Public Class GeneralTextsNeutralDataTable
        Implements IGdbGeneralTextsNeutral

        Private ReadOnly Property IGdbGeneralTextsNeutral_Count As Integer Implements IGdbGeneralTextsNeutral.Count
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Private ReadOnly Property IGdbGeneralTextsNeutral_Item(ByVal index As Integer) As IGdbGeneralTextsNeutralRow Implements IGdbGeneralTextsNeutral.Item
            Get
                Return Me(index)
            End Get
        End Property

        Private ReadOnly Property IGdbGeneralTextsNeutral_Rows As Global.System.Data.DataRowCollection Implements IGdbGeneralTextsNeutral.Rows
            Get
                Return Me.Rows
            End Get
        End Property

        Private Sub IGdbGeneralTextsNeutral_Clear() Implements IGdbGeneralTextsNeutral.Clear
            Me.Clear()
        End Sub

        Private Function IGdbGeneralTextsNeutral_Select(ByVal filterExpression As String) As IGdbGeneralTextsNeutralRow() Implements IGdbGeneralTextsNeutral.Select
            Return CType(Me.Select(filterExpression), GeneralTextsNeutralRow())
        End Function
    End Class


    Partial Public Class WordsDataTable
        Implements IGdbWords

        Private ReadOnly Property IGdbWords_Count As Integer Implements IGdbWords.Count
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Private ReadOnly Property IGdbWords_Item(ByVal index As Integer) As IGdbWordsRow Implements IGdbWords.Item
            Get
                Return Me(index)
            End Get
        End Property

        Private ReadOnly Property IGdbWords_Rows As Global.System.Data.DataRowCollection Implements IGdbWords.Rows
            Get
                Return Me.Rows
            End Get
        End Property

        Private Sub IGdbWords_Clear() Implements IGdbWords.Clear
            Me.Clear()
        End Sub

        Private Function IGdbWords_Select(ByVal filterExpression As String) As IGdbWordsRow() Implements IGdbWords.Select
            Return CType(Me.Select(filterExpression), WordsRow())
        End Function
    End Class


    Partial Public Class TranslationMemoryDataTable
        Implements IGdbTranslationMemory

        Private ReadOnly Property IGdbTranslationMemory_Count As Integer Implements IGdbTranslationMemory.Count
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Private ReadOnly Property IGdbTranslationMemory_Item(ByVal index As Integer) As IGdbTranslationMemoryRow Implements IGdbTranslationMemory.Item
            Get
                Return Me(index)
            End Get
        End Property

        Private ReadOnly Property IGdbTranslationMemory_Rows As Global.System.Data.DataRowCollection Implements IGdbTranslationMemory.Rows
            Get
                Return Me.Rows
            End Get
        End Property

        Private Sub IGdbTranslationMemory_Clear() Implements IGdbTranslationMemory.Clear
            Me.Clear()
        End Sub

        Private Function IGdbTranslationMemory_Select(ByVal filterExpression As String) As IGdbTranslationMemoryRow() Implements IGdbTranslationMemory.Select
            Return CType(Me.Select(filterExpression), TranslationMemoryRow())
        End Function
    End Class


    Partial Public Class LanguagesRow
        Implements IGdbLanguagesRow
    End Class

    Partial Public Class GeneralIdsRow
        Implements IGdbGeneralIdsRow

        Private Property IGdbGeneralIdsRow_LanguagesRow As IGdbLanguagesRow Implements IGdbGeneralIdsRow.LanguagesRow
            Get
                Return Me.LanguagesRow
            End Get
            Set(ByVal value As IGdbLanguagesRow)
                Me.LanguagesRow = DirectCast(value, LanguagesRow)
            End Set
        End Property

        Private Property IGdbGeneralIdsRow_GeneralTextsNeutralRow As IGdbGeneralTextsNeutralRow Implements IGdbGeneralIdsRow.GeneralTextsNeutralRow
            Get
                Return Me.GeneralTextsNeutralRow
            End Get
            Set(ByVal value As IGdbGeneralTextsNeutralRow)
                Me.GeneralTextsNeutralRow = DirectCast(value, GeneralTextsNeutralRow)
            End Set
        End Property
    End Class

    Partial Public Class GeneralTextsRow
        Implements IGdbGeneralTextsRow

        Private Property IGdbGeneralTextsRow_GeneralIdsRow As IGdbGeneralIdsRow Implements IGdbGeneralTextsRow.GeneralIdsRow
            Get
                Return Me.GeneralIdsRow
            End Get
            Set(ByVal value As IGdbGeneralIdsRow)
                Me.GeneralIdsRow = DirectCast(value, GeneralIdsRow)
            End Set
        End Property

        Private Property IGdbGeneralTextsRow_LanguagesRow As IGdbLanguagesRow Implements IGdbGeneralTextsRow.LanguagesRow
            Get
                Return Me.LanguagesRow
            End Get
            Set(ByVal value As IGdbLanguagesRow)
                Me.LanguagesRow = DirectCast(value, LanguagesRow)
            End Set
        End Property

        Private Property IGdbGeneralTextsRow_GeneralTextsNeutralRow As IGdbGeneralTextsNeutralRow Implements IGdbGeneralTextsRow.GeneralTextsNeutralRow
            Get
                Return Me.GeneralTextsNeutralRow
            End Get
            Set(ByVal value As IGdbGeneralTextsNeutralRow)
                Me.GeneralTextsNeutralRow = DirectCast(value, GeneralTextsNeutralRow)
            End Set
        End Property

        Private ReadOnly Property IGdbGeneralTextsRow_TextWithAccelerator As String Implements IGdbGeneralTextsRow.TextWithAccelerator
            Get
                Return modGlobalDbUtil.InsertAccelerator(LanguageText, If(IsAcceleratorPositionNull(), -1, AcceleratorPosition))
            End Get
        End Property

        Private Sub IGdbGeneralTextsRow_DeleteMe() Implements IGdbGeneralTextsRow.DeleteMe
            Me.Delete()
        End Sub
    End Class

    Partial Public Class GeneralTextsNeutralRow
        Implements IGdbGeneralTextsNeutralRow

        Private ReadOnly Property IGdbGeneralTextsNeutralRow_TextWithAccelerator As String Implements IGdbGeneralTextsNeutralRow.TextWithAccelerator
            Get
                Return modGlobalDbUtil.InsertAccelerator(LanguageText, If(IsAcceleratorPositionNull(), -1, AcceleratorPosition))
            End Get
        End Property
    End Class

    Partial Public Class WordsRow
        Implements IGdbWordsRow
    End Class

    Partial Public Class TranslationMemoryRow
        Implements IGdbTranslationMemoryRow

        Private ReadOnly Property IGdbTranslationMemoryRow_TextID As Integer Implements IGdbTranslationMemoryRow.TextID
            Get
                Return Me.TextID
            End Get
        End Property

        Private ReadOnly Property IGdbTranslationMemoryRow_StringID As Integer Implements IGdbTranslationMemoryRow.StringID
            Get
                Return Me.StringID
            End Get
        End Property

        Private ReadOnly Property IGdbTranslationMemoryRow_WordID As Integer Implements IGdbTranslationMemoryRow.WordID
            Get
                Return Me.WordID
            End Get
        End Property

        Private ReadOnly Property IGdbTranslationMemoryRow_WordText As String Implements IGdbTranslationMemoryRow.WordText
            Get
                Return Me.WordText
            End Get
        End Property

        Private ReadOnly Property IGdbTranslationMemoryRow_NewLanguageID As Integer Implements IGdbTranslationMemoryRow.NewLanguageID
            Get
                Return Me.NewLanguageID
            End Get
        End Property

        Private ReadOnly Property IGdbTranslationMemoryRow_OldLanguageID As Integer Implements IGdbTranslationMemoryRow.OldLanguageID
            Get
                Return Me.OldLanguageID
            End Get
        End Property

        Private ReadOnly Property IGdbTranslationMemoryRow_NewLanguageName As String Implements IGdbTranslationMemoryRow.NewLanguageName
            Get
                Return Me.NewLanguageName
            End Get
        End Property

        Private ReadOnly Property IGdbTranslationMemoryRow_OldLanguageName As String Implements IGdbTranslationMemoryRow.OldLanguageName
            Get
                Return Me.OldLanguageName
            End Get
        End Property

        Private ReadOnly Property IGdbTranslationMemoryRow_OriginalText As String Implements IGdbTranslationMemoryRow.OriginalText
            Get
                Return Me.OriginalText
            End Get
        End Property

        Private ReadOnly Property IGdbTranslationMemoryRow_TargetText As String Implements IGdbTranslationMemoryRow.TargetText
            Get
                Return Me.TargetText
            End Get
        End Property
    End Class


End Class
