' Keeps the translation store dataset's saved data current and guards its translation statuses.
' CheckXmlDatabaseVersion reads a version attribute and, for older data, runs a one-time
' conversion that re-reads the saved XML file and re-adds flagged translations with unescaped
' text. GenerateHash, SaveHashAttribute and CheckHashAttribute share a "StatusHash" attribute:
' when unlicensed, the hash is saved after changes and compared on check. On a mismatch, every
' GeneralTexts row with the two guarded statuses is deleted and the hash is re-saved. Typed tables
' for general string IDs and languages are defined as nested classes.
Option Strict Off
Option Explicit On

Imports System.Runtime.Serialization
Imports System.Security.Cryptography
Imports System.Xml

Partial Public Class MdbTranslationStore
    Inherits DataSet
    Implements ITranslationStore, IProjectInfo

    ''' <summary>
    ''' Runs the conversion first and only then records version 1, so an exception during conversion
    ''' leaves the version unchanged and the conversion runs again on the next check.
    ''' </summary>
    Private Sub CheckXmlDatabaseVersion()

        ' A missing attribute yields 0, so data with no version mark is treated as the oldest
        ' format and converted.
        Dim intVersion As Integer = Me.GetIntegerAttribute("XmlDatabaseVersion", 0)
        Log("Checking XML database version. Current version = " & intVersion)

        If intVersion < 1 Then
            ConvertXmlDbFormat_0_to_1()
        End If

        If intVersion < 1 Then
            SetIntegerAttribute("XmlDatabaseVersion", 1)
        End If

    End Sub

    ''' <summary>
    ''' The GeneralIds table defined here has no ContainsEscape column, so the flag is queried in
    ''' the saved file at mMdbFileName rather than in the in-memory tables. The file must already
    ''' exist on disk, or Load throws.
    ''' </summary>
    Private Sub ConvertXmlDbFormat_0_to_1()

        Dim xd As New XmlDocument()
        ' With no resolver, external references such as DTDs are not fetched while the document
        ' loads.
        xd.XmlResolver = Nothing
        xd.Load(mMdbFileName)

        Dim xn As New XmlNamespaceManager(xd.NameTable)
        ' Only the document's direct children are scanned, so namespace declarations on deeper
        ' elements are not registered.
        For Each RootNode As XmlNode In xd.ChildNodes
            ProcessNamespaces(RootNode, xn)
        Next

        ' XPath 1.0 has no default namespace, so every step uses the "def" prefix that
        ' ProcessNamespaces maps to the root's default namespace. The query keeps StringID
        ' elements of GeneralIds entries whose ContainsEscape child has the text 'true'.
        Dim listStringIDs As XmlNodeList = xd.SelectNodes("/def:MdbTranslationStore/def:GeneralIds[def:ContainsEscape='true']/def:StringID", xn)

        For Each nodeStringID As XmlNode In listStringIDs

            ' Integer.Parse throws if a StringID element holds text that is not an integer, which
            ' ends the conversion before the version is updated.
            Dim intStringId As Integer = Integer.Parse(nodeStringID.InnerText)

            ' Each translation of a flagged string is submitted again through AddTranslation with
            ' its C#-unescaped text, keeping its language tag and status. The old text and
            ' result states are not checked.
            For Each Trl As ITranslation In TranslationsForID(intStringId)
                Dim OldText As String = Nothing
                Dim AddStatus As ITranslationStore.AddTranslationStatus
                Dim OldStatus As ITranslation.enumTranslationStatus
                Dim strEscapedText As String = modEscape.UnEscape(Trl.Text, enumProgrammingLanguage.clCSharp, False)
                AddTranslation(intStringId, Trl.IetfTag, strEscapedText, Trl.Status, OldText, AddStatus, OldStatus)
            Next

        Next

    End Sub

    ''' <summary>
    ''' Registers each namespace declared on one node with the manager. Prefixed declarations
    ''' (xmlns:p) keep their prefix, and the default declaration is mapped to the prefix "def".
    ''' </summary>
    Private Sub ProcessNamespaces(ByVal RootNode As XmlNode, ByVal xn As XmlNamespaceManager)

        ' Nodes such as the XML declaration or comments return Nothing for Attributes, so they are
        ' skipped.
        If Not RootNode.Attributes Is Nothing Then
            For Each attr As XmlAttribute In RootNode.Attributes
                If attr.Prefix = "xmlns" Then
                    xn.AddNamespace(attr.LocalName, attr.Value)
                ElseIf attr.Prefix.Length = 0 AndAlso attr.LocalName = "xmlns" Then
                    ' A root with no default namespace leaves "def" unregistered, and the XPath
                    ' query in ConvertXmlDbFormat_0_to_1 depends on that prefix.
                    xn.AddNamespace("def", attr.Value)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Builds the hash only from the number of project translations with the two guarded statuses.
    ''' Translations with any other status, and the text or ID of a translation, do not affect the
    ''' result.
    ''' </summary>
    Private Function GenerateHash() As String

        Dim intCountImportedLocalization As Integer = 0
        Dim intCountOnlineTranslation As Integer = 0

        For Each trf As ITranslation In Me.ProjectTranslations
            Select Case trf.Status
                Case ITranslation.enumTranslationStatus.tsOnlineTranslation
                    intCountOnlineTranslation += 1
                Case ITranslation.enumTranslationStatus.tsImportedLocalization
                    intCountImportedLocalization += 1
            End Select
        Next

        ' Each count adds four bytes from BitConverter. For example, counts 3 and 5 give eight
        ' bytes on a little-endian machine: 03 00 00 00 05 00 00 00.
        Dim bteHashInput As New List(Of Byte)
        bteHashInput.AddRange(BitConverter.GetBytes(intCountImportedLocalization))
        bteHashInput.AddRange(BitConverter.GetBytes(intCountOnlineTranslation))

        Dim s As New SHA1Managed()

        ' SHA-1 gives 20 bytes, which Base64 encodes as 28 characters. The result is never empty,
        ' so it can't equal the "" default used by CheckHashAttribute.
        Return Convert.ToBase64String(s.ComputeHash(bteHashInput.ToArray()))

    End Function

    ''' <summary>
    ''' Writes the current hash only when unlicensed. A licensed store keeps whatever attribute
    ''' value it already has.
    ''' </summary>
    Private Sub SaveHashAttribute()
        If Not IsLicensed Then
            SetStringAttribute("StatusHash", GenerateHash())
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the hash and compares it with the stored attribute. On a mismatch it shows a
    ''' message, deletes the guarded rows, saves them and stores a fresh hash, so the next call
    ''' matches unless the counts change again.
    ''' </summary>
    Public Sub CheckHashAttribute() Implements ITranslationStore.CheckHashAttribute

        If Not IsLicensed Then
            Dim strHash As String = GenerateHash()
            ' An absent attribute returns "", which can never equal a Base64 hash, so a store with
            ' no saved hash always goes through the deletion branch.
            Dim strStoredHash As String = GetStringAttribute("StatusHash", "")

            If strHash <> strStoredHash Then
                clsMessage.ShowMessage(ml_string(1280, "Changes have been made to the translation status by editing the project database directly.") _
                                       & vbCrLf & vbCrLf & ml_string(1281, "This is not allowed in the trial version, because it can be used to circumvent the limitations in this version.") _
                                       & vbCrLf & vbCrLf & ml_string(1282, "All translations with the status ""imported localization"" or ""online translation"" will be removed."), _
                                       MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)

                ' The filter uses the numeric enum values, giving a string such as "Status=a OR
                ' Status=b". Select returns an array, so deleting rows inside the loop doesn't
                ' disturb the iteration.
                For Each del As GeneralTextsRow In CType(GeneralTexts.Select(String.Format("Status={0} OR Status={1}", CInt(ITranslation.enumTranslationStatus.tsImportedLocalization), CInt(ITranslation.enumTranslationStatus.tsOnlineTranslation))), GeneralTextsRow())
                    del.Delete()
                Next

                ' Access storage sends the pending deletions through the GeneralTexts adapter,
                ' while XML storage rewrites the file unless a bulk update is under way.
                If mStorageMode = enumStorageMode.AccessDatabase Then
                    mAdapterGeneralTexts.Update(Me)
                Else
                    InternalWriteXmlIfNotBulkUpdate()
                End If

                ' Saving the hash after deletion makes it match the new counts, which are zero for
                ' both guarded statuses.
                SaveHashAttribute()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Typed table of string IDs with an integer key and two text columns. Column fields are filled
    ''' either by InitClass (new table) or by InitVars (serialized or cloned table), and the typed
    ''' accessors and FindByStringID rely on them.
    ''' </summary>
    <System.Serializable(), _
     System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")> _
    Public Class GeneralIdsDataTable
        Inherits TypedTableBase(Of GeneralIdsRow)

        ''' <summary>
        ''' Field set by InitClass or InitVars and exposed by StringIDColumn; the same holds for the
        ''' two fields below.
        ''' </summary>
        Private columnStringID As DataColumn

        Private columnComment As DataColumn

        Private columnResourceName As DataColumn

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Public Sub New()
            MyBase.New()
            Me.TableName = "GeneralIds"
            ' BeginInit/EndInit bracket column and constraint setup so the table applies them as
            ' one initialisation.
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        ''' <summary>
        ''' Builds a table that takes its name, prefix and minimum capacity from another table. The
        ''' source table must belong to a DataSet, because its settings are compared with the
        ''' DataSet's.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Friend Sub New(ByVal table As DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            ' Case sensitivity, locale and namespace are copied only where they differ from the
            ' DataSet, so matching settings continue to follow the containing DataSet.
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        ''' <summary>
        ''' The base constructor restores columns from serialized data, and InitVars then rebinds
        ''' the column fields by name.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Public ReadOnly Property StringIDColumn() As DataColumn
            Get
                Return Me.columnStringID
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Public ReadOnly Property CommentColumn() As DataColumn
            Get
                Return Me.columnComment
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Public ReadOnly Property ResourceNameColumn() As DataColumn
            Get
                Return Me.columnResourceName
            End Get
        End Property

        ''' <summary>
        ''' Counts every entry in Rows, including rows marked deleted but not yet accepted.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0"), _
         System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' A cast of Rows(index). An index outside the row range throws from Rows.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Public Default ReadOnly Property Item(ByVal index As Integer) As GeneralIdsRow
            Get
                Return CType(Me.Rows(index), GeneralIdsRow)
            End Get
        End Property

        ''' <summary>
        ''' The four typed events are raised by the OnRow overrides after the base handlers run,
        ''' each carrying the typed row and the DataRowAction.
        ''' </summary>
        <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Public Event GeneralIdsRowChanging As GeneralIdsRowChangeEventHandler

        <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Public Event GeneralIdsRowChanged As GeneralIdsRowChangeEventHandler

        <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Public Event GeneralIdsRowDeleting As GeneralIdsRowChangeEventHandler

        <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Public Event GeneralIdsRowDeleted As GeneralIdsRowChangeEventHandler

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Public Overloads Sub AddGeneralIdsRow(ByVal row As GeneralIdsRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Creates and adds a row from comment and resource name. The key column gets the next
        ''' auto-increment value.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Public Overloads Function AddGeneralIdsRow(ByVal Comment As String, ByVal ResourceName As String) As GeneralIdsRow
            Dim rowGeneralIdsRow As GeneralIdsRow = CType(Me.NewRow, GeneralIdsRow)
            ' Nothing in the StringID slot of ItemArray leaves that column at its default, so the
            ' auto-increment value is kept.
            Dim columnValuesArray() As Object = New Object() {Nothing, Comment, ResourceName}
            rowGeneralIdsRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowGeneralIdsRow)
            Return rowGeneralIdsRow
        End Function

        ''' <summary>
        ''' Looks up by the primary key set in InitClass and returns Nothing when no row has that
        ''' ID.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Public Function FindByStringID(ByVal StringID As Integer) As GeneralIdsRow
            Return CType(Me.Rows.Find(New Object() {StringID}), GeneralIdsRow)
        End Function

        ''' <summary>
        ''' The base Clone builds the copy through CreateInstance and copies the schema. InitVars
        ''' then points the copy's fields at its own columns rather than leaving them empty.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Public Overrides Function Clone() As DataTable
            Dim cln As GeneralIdsDataTable = CType(MyBase.Clone, GeneralIdsDataTable)
            cln.InitVars()
            Return cln
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Protected Overrides Function CreateInstance() As DataTable
            Return New GeneralIdsDataTable()
        End Function

        ''' <summary>
        ''' Column names here must match those used in InitClass, or the fields stay Nothing after
        ''' deserialization or cloning.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Friend Sub InitVars()
            Me.columnStringID = Me.Columns("StringID")
            Me.columnComment = Me.Columns("Comment")
            Me.columnResourceName = Me.Columns("ResourceName")
        End Sub

        ''' <summary>
        ''' Creates the three columns, makes StringID the primary key and sets its auto-increment
        ''' and length limits.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Private Sub InitClass()
            Me.columnStringID = New DataColumn("StringID", GetType(System.Int32), Nothing, System.Data.MappingType.Element)
            Me.Columns.Add(Me.columnStringID)
            Me.columnComment = New DataColumn("Comment", GetType(System.String), Nothing, System.Data.MappingType.Element)
            Me.Columns.Add(Me.columnComment)
            Me.columnResourceName = New DataColumn("ResourceName", GetType(System.String), Nothing, System.Data.MappingType.Element)
            Me.Columns.Add(Me.columnResourceName)
            ' The final True makes this unique constraint the table's primary key, which
            ' FindByStringID depends on.
            Me.Constraints.Add(New UniqueConstraint("Constraint1", New DataColumn() {Me.columnStringID}, True))
            Me.columnStringID.AutoIncrement = True
            ' With seed -1 and step -1, rows added locally get keys -1, -2, -3 and so on, so they
            ' never coincide with zero or positive IDs.
            Me.columnStringID.AutoIncrementSeed = -1
            Me.columnStringID.AutoIncrementStep = -1
            Me.columnStringID.AllowDBNull = False
            Me.columnStringID.Unique = True
            ' Comment allows far longer text than ResourceName's 255-character limit. Values over
            ' MaxLength are rejected when set.
            Me.columnComment.MaxLength = 536870910
            Me.columnResourceName.MaxLength = 255
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Public Function NewGeneralIdsRow() As GeneralIdsRow
            Return CType(Me.NewRow, GeneralIdsRow)
        End Function

        ''' <summary>
        ''' Makes every row this table creates a GeneralIdsRow, so the CType casts in the typed
        ''' members succeed.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New GeneralIdsRow(builder)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Protected Overrides Function GetRowType() As System.Type
            Return GetType(GeneralIdsRow)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Protected Overrides Sub OnRowChanged(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent GeneralIdsRowChanged(Me, New GeneralIdsRowChangeEvent(CType(e.Row, GeneralIdsRow), e.Action))
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Protected Overrides Sub OnRowChanging(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent GeneralIdsRowChanging(Me, New GeneralIdsRowChangeEvent(CType(e.Row, GeneralIdsRow), e.Action))
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Protected Overrides Sub OnRowDeleted(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent GeneralIdsRowDeleted(Me, New GeneralIdsRowChangeEvent(CType(e.Row, GeneralIdsRow), e.Action))
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Protected Overrides Sub OnRowDeleting(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent GeneralIdsRowDeleting(Me, New GeneralIdsRowChangeEvent(CType(e.Row, GeneralIdsRow), e.Action))
        End Sub

        ''' <summary>
        ''' Removes the row from the collection immediately instead of marking it deleted, so no
        ''' deletion is left for an adapter update.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Public Sub RemoveGeneralIdsRow(ByVal row As GeneralIdsRow)
            Me.Rows.Remove(row)
        End Sub

        ''' <summary>
        ''' Describes this table for XML serialization as a complex type with a lax wildcard
        ''' sequence and two fixed attributes. The sequence allows zero or more schema elements
        ''' followed by one diffgram element. The attributes give the dataset namespace and the
        ''' table type name. The dataset's own schema is then added to the set.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")> _
        Public Shared Function GetTypedTableSchema(ByVal xs As System.Xml.Schema.XmlSchemaSet) As System.Xml.Schema.XmlSchemaComplexType
            Dim type As System.Xml.Schema.XmlSchemaComplexType = New System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As System.Xml.Schema.XmlSchemaSequence = New System.Xml.Schema.XmlSchemaSequence()
            ' A new store instance is used only to read the dataset namespace and its serializable
            ' schema.
            Dim ds As MdbTranslationStore = New MdbTranslationStore()
            Dim any1 As System.Xml.Schema.XmlSchemaAny = New System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As System.Xml.Schema.XmlSchemaAny = New System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As System.Xml.Schema.XmlSchemaAttribute = New System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As System.Xml.Schema.XmlSchemaAttribute = New System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "GeneralIdsDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
            ' When the set already holds schemas for the same target namespace, each one is
            ' written out and compared with the dataset schema before anything is added.
            If xs.Contains(dsSchema.TargetNamespace) Then
                Dim s1 As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim s2 As System.IO.MemoryStream = New System.IO.MemoryStream()
                Try
                    Dim schema As System.Xml.Schema.XmlSchema = Nothing
                    dsSchema.Write(s1)
                    Dim schemas As System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                    Do While schemas.MoveNext
                        schema = CType(schemas.Current, System.Xml.Schema.XmlSchema)
                        s2.SetLength(0)
                        schema.Write(s2)
                        ' Schemas of different serialized lengths are treated as different without
                        ' comparing bytes.
                        If (s1.Length = s2.Length) Then
                            s1.Position = 0
                            s2.Position = 0

                            ' Reads both streams in step and stops at the end of the first stream
                            ' or at the first pair of bytes that differ.
                            Do While ((s1.Position <> s1.Length) _
                                        AndAlso (s1.ReadByte = s2.ReadByte))


                            Loop
                            ' When the comparison reaches the end of the stream, the matching
                            ' schema is already present, so the type is returned without adding a
                            ' duplicate.
                            If (s1.Position = s1.Length) Then
                                Return type
                            End If
                        End If

                    Loop
                Finally
                    ' Both memory streams are closed whether the method returns early from inside
                    ' the loop or finishes the loop.
                    If (Not (s1) Is Nothing) Then
                        s1.Close()
                    End If
                    If (Not (s2) Is Nothing) Then
                        s2.Close()
                    End If
                End Try
            End If
            ' Reached when no equal schema was found for the namespace, or when the namespace was
            ' absent from the set.
            xs.Add(dsSchema)
            Return type
        End Function
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Partial Public Class LanguagesDataTable
        Inherits Global.System.Data.TypedTableBase(Of LanguagesRow)

        ''' <summary>
        ''' Column fields for the Languages table, filled in the same way as those of
        ''' GeneralIdsDataTable. The three fields below follow the same pattern.
        ''' </summary>
        Private columnLanguageID As Global.System.Data.DataColumn

        Private columnLanguageName As Global.System.Data.DataColumn

        Private columnIetfLanguageTag As Global.System.Data.DataColumn

        Private columnColumnNumber As Global.System.Data.DataColumn

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "Languages"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        ''' <summary>
        ''' Copies settings from another table as the GeneralIdsDataTable constructor does. Case
        ''' sensitivity, locale and namespace are taken over only where they differ from the source
        ''' table's DataSet.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        ''' <summary>
        ''' Restores serialized data through the base constructor and then rebinds the column fields
        ''' with InitVars.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public ReadOnly Property LanguageIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLanguageID
            End Get
        End Property

    End Class

End Class
