Option Strict Off
Option Explicit On

Imports System.Globalization

''' <summary>
''' The ITranslationStore part of the project store, and the IProjectInfo members the other parts
''' lack. Languages, string IDs and translations live in the typed tables; every change is written
''' to the XML file, or through the table adapters to the Access database, unless a bulk update is
''' running, in which case it is written when the bulk update ends.
''' </summary>
Partial Public Class MdbTranslationStore

#Region "Rows seen through the store interfaces"

    Partial Public Class LanguagesRow
        Implements ILanguage

        ''' <summary>
        ''' LanguagesRow is handed out as ILanguage through these private explicit members. Unlike
        ''' Name and ColumnNumber, the tag is read without a null check, so every language row is
        ''' expected to carry one.
        ''' </summary>
        Private ReadOnly Property ILanguage_IetfTag As String Implements ILanguage.IetfTag
            Get
                Return IetfLanguageTag
            End Get
        End Property

        ''' <summary>
        ''' LCID is the row's LanguageID. TS_AddLanguage may set this to a number at or above
        ''' &amp;H20000 instead of the culture's own LCID, so it is not a culture identifier in
        ''' every case.
        ''' </summary>
        Private ReadOnly Property ILanguage_LCID As Integer Implements ILanguage.LCID
            Get
                Return LanguageID
            End Get
        End Property

        Private ReadOnly Property ILanguage_Name As String Implements ILanguage.Name
            Get
                ' A NULL name reads as an empty string, and TS_StoreContents passes that empty
                ' string on to the destination's AddLanguage.
                Return If(IsLanguageNameNull(), "", LanguageName)
            End Get
        End Property

        Private ReadOnly Property ILanguage_ColumnNumber As Integer Implements ILanguage.ColumnNumber
            Get
                ' A NULL column number reads as 0.
                Return If(IsColumnNumberNull(), 0, ColumnNumber)
            End Get
        End Property
    End Class

    Partial Public Class GeneralIdsRow
        Implements IStringID

        Private ReadOnly Property IStringID_ID As Integer Implements IStringID.ID
            Get
                Return StringID
            End Get
        End Property

        Private ReadOnly Property IStringID_Comment As String Implements IStringID.Comment
            Get
                ' A NULL comment reads as "". TS_SetComment stores "" as text rather than NULL, so
                ' a copy made through TS_StoreContents into an existing ID of this kind of store
                ' keeps an empty comment where the source had NULL.
                Return If(IsCommentNull(), "", Comment)
            End Get
        End Property

        Private ReadOnly Property IStringID_ResourceName As String Implements IStringID.ResourceName
            Get
                ' A NULL resource name reads as "", and TS_SetResourceName turns "" back into
                ' NULL, so copying keeps it NULL.
                Return If(IsResourceNameNull(), "", ResourceName)
            End Get
        End Property
    End Class

    Partial Public Class GeneralTextsRow
        Implements ITranslation

        Private ReadOnly Property ITranslation_ID As Integer Implements ITranslation.ID
            Get
                Return StringID
            End Get
        End Property

        Private ReadOnly Property ITranslation_IetfTag As String Implements ITranslation.IetfTag
            Get
                ' The tag comes from the parent language row, reached through the relation, not
                ' from a column of this row. It therefore follows that language's current tag.
                Return LanguagesRow.IetfLanguageTag
            End Get
        End Property

        Private ReadOnly Property ITranslation_Text As String Implements ITranslation.Text
            Get
                Return If(IsLanguageTextNull(), "", LanguageText)
            End Get
        End Property

        Private ReadOnly Property ITranslation_Status As ITranslation.enumTranslationStatus Implements ITranslation.Status
            Get
                ' A NULL status reads as tsUnknown. Otherwise the stored byte is cast to the enum
                ' as it is, without a range check.
                Return If(IsStatusNull(), ITranslation.enumTranslationStatus.tsUnknown, CType(Status, ITranslation.enumTranslationStatus))
            End Get
        End Property
    End Class

    Partial Public Class PropertiesRow
        Implements IControlProperty

        Private ReadOnly Property IControlProperty_Component As String Implements IControlProperty.Component
            Get
                Return Component
            End Get
        End Property

        Private ReadOnly Property IControlProperty_Name As String Implements IControlProperty.Name
            Get
                Return Name
            End Get
        End Property

        Private ReadOnly Property IControlProperty_StringID As Integer Implements IControlProperty.StringID
            Get
                ' A NULL string ID reads as -1, the same value TS_FindExistingId returns when
                ' nothing matches. PI_StoreContents passes this value on to the destination's
                ' AddProperty.
                Return If(IsStringIDNull(), -1, StringID)
            End Get
        End Property

        Private ReadOnly Property IControlProperty_Selected As Boolean Implements IControlProperty.Selected
            Get
                ' A NULL Selected reads as False.
                Return Not IsSelectedNull() AndAlso Selected
            End Get
        End Property

        Private ReadOnly Property IControlProperty_ResourceName As String Implements IControlProperty.ResourceName
            Get
                Return If(IsResourceNameNull(), "", ResourceName)
            End Get
        End Property

        Private ReadOnly Property IControlProperty_Hidden As Boolean Implements IControlProperty.Hidden
            Get
                ' A NULL Hidden reads as False.
                Return Not IsHiddenNull() AndAlso Hidden
            End Get
        End Property
    End Class

#End Region

#Region "ITranslationStore implementation"

    ''' <summary>
    ''' Runs the shared initialisation first, then loads the translation tables. In Access mode the
    ''' three translation adapters are kept in fields because SaveTranslationsIfNotBulkUpdate uses
    ''' them later to write changes. The properties adapter is only needed for the fill here.
    ''' </summary>
    Protected Function InitForTranslationStore(ByVal Project As EnvDTE.Project, _
                                             ByVal VisStudioDTE As EnvDTE.DTE, _
                                             ByVal CreateNewStore As Boolean, _
                                             ByVal AdditionalInfo As String) As Boolean _
                                         Implements ITranslationStore.InitForProject
        Try
            Dim result As Boolean = CommonInitForProject(Project, VisStudioDTE, CreateNewStore, AdditionalInfo)
            ' A failed shared initialisation returns False at once, without showing an error form.
            If Not result Then Return False
            If mStorageMode = enumStorageMode.AccessDatabase Then
                'fill the tables the translation store works on; they stay linked to the database
                mAdapterLanguages = New MdbTranslationStoreTableAdapters.LanguagesTableAdapter
                ' Each adapter is given the shared connection before Fill, so all tables are read
                ' from the same open database.
                mAdapterLanguages.Connection = mPdbAdoNetConnection
                mAdapterLanguages.Fill(Languages)
                mAdapterGeneralIDs = New MdbTranslationStoreTableAdapters.GeneralIdsTableAdapter
                mAdapterGeneralIDs.Connection = mPdbAdoNetConnection
                mAdapterGeneralIDs.Fill(GeneralIds)
                mAdapterGeneralTexts = New MdbTranslationStoreTableAdapters.GeneralTextsTableAdapter
                mAdapterGeneralTexts.Connection = mPdbAdoNetConnection
                mAdapterGeneralTexts.Fill(GeneralTexts)
                Using A As New MdbTranslationStoreTableAdapters.PropertiesTableAdapter
                    A.Connection = mPdbAdoNetConnection
                    A.Fill(Properties)
                End Using
            Else
                ' No adapters are created in XML mode, so SaveTranslationsIfNotBulkUpdate must
                ' take its XML branch for such a store.
                CheckXmlDatabaseVersion()
            End If
            ' This runs after the tables are filled, because it counts the GeneralTexts rows.
            SaveHashIfNoTranslations()
            Return True
        Catch theError As Exception
            ' Any exception is shown in frmError and turned into False, so callers learn of a
            ' failure only through the return value.
            Using FormToShow As New frmError()
                FormToShow.ShowError(theError, "Error initialising translation store")
            End Using
            Return False
        End Try
    End Function

    Private ReadOnly Property TS_ProjectStringIDs As ICollection(Of IStringID) Implements ITranslationStore.ProjectStringIDs
        Get
            ' A new list is built on each call, so callers may change it without touching the
            ' table. Its items are the live rows, and Select() with no filter leaves out rows
            ' marked deleted.
            Dim Result As New List(Of IStringID)
            For Each Row As GeneralIdsRow In GeneralIds.Select()
                Result.Add(Row)
            Next
            Return Result
        End Get
    End Property

    Private ReadOnly Property TS_ProjectLanguages As ICollection(Of ILanguage) Implements ITranslationStore.ProjectLanguages
        Get
            Dim Result As New List(Of ILanguage)
            For Each Row As LanguagesRow In Languages.Select()
                Result.Add(Row)
            Next
            Return Result
        End Get
    End Property

    Private ReadOnly Property TS_AllLanguages As IEnumerable Implements ITranslationStore.AllLanguages
        Get
            ' AllLanguages gives only the project's languages, the same list as ProjectLanguages.
            Return TS_ProjectLanguages
        End Get
    End Property

    Private ReadOnly Property ProjectTranslations As ICollection(Of ITranslation) Implements ITranslationStore.ProjectTranslations
        Get
            Return TranslationList(GeneralTexts.Select())
        End Get
    End Property

    ''' <summary>
    ''' Setting True defers every save. Setting False writes all changes at once, and it also saves
    ''' when the flag was already False. This flag is separate from the IProjectInfo one.
    ''' </summary>
    Private Property TS_BulkUpdate As Boolean Implements ITranslationStore.BulkUpdate
        Get
            Return mBulkUpdateTS
        End Get
        Set(value As Boolean)
            mBulkUpdateTS = value
            If Not value Then SaveTranslationsIfNotBulkUpdate()
        End Set
    End Property

    ''' <summary>
    ''' One flag answers for both interfaces, so a read-only database is read-only for translations
    ''' and project info alike.
    ''' </summary>
    Private ReadOnly Property IsReadOnly As Boolean Implements ITranslationStore.IsReadOnly, IProjectInfo.IsReadOnly
        Get
            Return mPdbReadOnly
        End Get
    End Property

    Private ReadOnly Property TS_MaxStringID As Integer Implements ITranslationStore.MaxStringID
        Get
            ' Starts at 0, so an empty table gives 0. Rows marked deleted are not counted, since
            ' Select() skips them.
            Dim MaxID As Integer = 0
            For Each Row As GeneralIdsRow In GeneralIds.Select()
                If Row.StringID > MaxID Then MaxID = Row.StringID
            Next
            Return MaxID
        End Get
    End Property

    Private Sub TS_StoreContents(ByVal DestinationStore As ITranslationStore) Implements ITranslationStore.StoreContents
        ' The destination's bulk state is saved, turned on for the copy, and restored at the end.
        ' This gives one write at the end, and an outer bulk update that was already running stays
        ' active.
        Dim WasBulkUpdate As Boolean = DestinationStore.BulkUpdate
        DestinationStore.BulkUpdate = True
        ' Languages and IDs are copied before translations. AddTranslation would create missing
        ' ones itself, but only with its own LCID, name and column number.
        For Each L As ILanguage In TS_ProjectLanguages
            ' A language the destination already has is left as it is: its name and column number
            ' are not copied.
            If DestinationStore.GetLanguage(L.IetfTag) Is Nothing Then
                DestinationStore.AddLanguage(L.IetfTag, L.LCID, L.Name, L.ColumnNumber)
            End If
        Next
        For Each S As IStringID In TS_ProjectStringIDs
            If DestinationStore.GetStringID(S.ID) Is Nothing Then
                DestinationStore.NewStringID(S.ID, S.Comment, S.ResourceName)
            Else
                ' Existing IDs get this store's comment and resource name, overwriting what the
                ' destination had.
                DestinationStore.SetComment(S.ID, S.Comment)
                DestinationStore.SetResourceName(S.ID, S.ResourceName)
            End If
        Next
        For Each Tr As ITranslation In ProjectTranslations
            Dim OldText As String = Nothing
            Dim AddStatus As ITranslationStore.AddTranslationStatus
            Dim OldStatus As ITranslation.enumTranslationStatus
            ' OldText, AddStatus and OldStatus are required by the signature but not used after
            ' the call.
            Dim Copy As ITranslation = DestinationStore.AddTranslation(Tr.ID, Tr.IetfTag, Tr.Text, Tr.Status, OldText, AddStatus, OldStatus)
            ' AddTranslation leaves the old status in place when the text is identical, so the
            ' status is copied separately. Copy is Nothing when the destination is read-only.
            If Copy IsNot Nothing AndAlso Copy.Status <> Tr.Status Then
                DestinationStore.SetTranslationStatus(Copy, Tr.Status)
            End If
        Next
        DestinationStore.BulkUpdate = WasBulkUpdate
    End Sub

    Private Function TS_GetLanguage(ByVal IetfTag As String) As ILanguage Implements ITranslationStore.GetLanguage
        Return FindLanguageRow(IetfTag)
    End Function

    Private Function TS_AddLanguage(ByVal IetfTag As String, ByVal LCID As Integer, ByVal Name As String, ByVal ColumnNumber As Integer) As ILanguage Implements ITranslationStore.AddLanguage
        ' A tag the store already knows returns the existing row, ignoring the LCID, name and
        ' column number passed in.
        Dim LRow As LanguagesRow = FindLanguageRow(IetfTag)
        If LRow IsNot Nothing Then Return LRow
        'Cultures without an LCID of their own, and IDs taken already, get an ID above all others
        Dim LanguageID As Integer = LCID
        If LanguageID <= 0 OrElse LanguageID = &H1000 OrElse Languages.FindByLanguageID(LanguageID) IsNot Nothing Then
            LanguageID = &H20000
            ' The loop only ever raises LanguageID, so the result is one above the highest ID at
            ' or above &H20000, whatever the row order. For example, with rows 1033, &H20000 and
            ' &H20001 and LCID 1033 already taken, the loop gives &H20002.
            For Each Row As LanguagesRow In Languages.Select()
                If Row.LanguageID >= LanguageID Then LanguageID = Row.LanguageID + 1
            Next
        End If
        ' The row is added in memory; the save that follows writes it unless a bulk update is
        ' running.
        LRow = Languages.AddLanguagesRow(LanguageID, Name, IetfTag, ColumnNumber)
        SaveTranslationsIfNotBulkUpdate()
        Return LRow
    End Function

    Private Function TS_RemoveLanguage(ByVal Language As ILanguage) As Boolean Implements ITranslationStore.RemoveLanguage
        ' The lookup goes by tag, so any ILanguage with a matching tag removes this store's row,
        ' not only rows of this store.
        Dim LRow As LanguagesRow = FindLanguageRow(Language.IetfTag)
        If LRow Is Nothing Then Return False
        'The relation deletes the translations of this language with it
        LRow.Delete()
        SaveTranslationsIfNotBulkUpdate()
        Return True
    End Function

    ''' <summary>
    ''' Copies the translations of Source to Destination for every string ID that has none in
    ''' Destination yet.
    ''' </summary>
    Private Function TS_Transfer(ByVal Destination As ILanguage, ByVal Source As ILanguage) As Boolean Implements ITranslationStore.Transfer
        Dim DestRow As LanguagesRow = FindLanguageRow(Destination.IetfTag)
        Dim SourceRow As LanguagesRow = FindLanguageRow(Source.IetfTag)
        ' Returns False when either language is unknown; nothing is copied in that case.
        If DestRow Is Nothing OrElse SourceRow Is Nothing Then Return False
        For Each TRow As GeneralTextsRow In SourceRow.GetGeneralTextsRows()
            ' Translations the destination already has are kept, so this never overwrites; source
            ' rows marked deleted are skipped.
            If TRow.RowState <> DataRowState.Deleted AndAlso GeneralTexts.FindByStringIDLanguageID(TRow.StringID, DestRow.LanguageID) Is Nothing Then
                ' A NULL source status is copied as 0.
                GeneralTexts.AddGeneralTextsRow(TRow.GeneralIdsRow, DestRow, TRow.LanguageText, If(TRow.IsStatusNull, CByte(0), TRow.Status))
            End If
        Next
        SaveTranslationsIfNotBulkUpdate()
        ' Returns True even when no translation was copied.
        Return True
    End Function

    Private Sub TS_SetColumnNumber(ByVal IetfTag As String, ByVal ColumnNumber As Integer) Implements ITranslationStore.SetColumnNumber
        Dim LRow As LanguagesRow = FindLanguageRow(IetfTag)
        ' An unknown tag is ignored without notice.
        If LRow Is Nothing Then Exit Sub
        LRow.ColumnNumber = ColumnNumber
        SaveTranslationsIfNotBulkUpdate()
    End Sub

    Private Function TS_NewStringID(ByVal Comment As String) As Integer Implements ITranslationStore.NewStringID
        ' The new row's number is whatever StringID the table gives it on adding. Unlike the
        ' overload below, the comment is stored even when it is empty.
        Dim IdRow As GeneralIdsRow = GeneralIds.AddGeneralIdsRow(Comment, Nothing)
        SaveTranslationsIfNotBulkUpdate()
        Return IdRow.StringID
    End Function

    Private Sub TS_NewStringID(ByVal StringID As Integer) Implements ITranslationStore.NewStringID
        TS_NewStringID(StringID, Nothing, Nothing)
    End Sub

    Private Sub TS_NewStringID(ByVal StringID As Integer, ByVal Comment As String, ByVal ResourceName As String) Implements ITranslationStore.NewStringID
        ' An ID that already exists is left unchanged, and its comment and resource name are not
        ' applied. This is why TS_StoreContents calls SetComment and SetResourceName for existing
        ' IDs.
        If GeneralIds.FindByStringID(StringID) IsNot Nothing Then Exit Sub
        Dim IdRow As GeneralIdsRow = GeneralIds.NewGeneralIdsRow()
        IdRow.StringID = StringID
        ' Empty values stay NULL. This matters for resource names, which are unique, so two empty
        ' names would collide.
        If Not String.IsNullOrEmpty(Comment) Then IdRow.Comment = Comment
        If Not String.IsNullOrEmpty(ResourceName) Then IdRow.ResourceName = ResourceName
        GeneralIds.AddGeneralIdsRow(IdRow)
        SaveTranslationsIfNotBulkUpdate()
    End Sub

    Private Function TS_RemoveStringID(ByVal StringId As IStringID) As Boolean Implements ITranslationStore.RemoveStringID
        Dim IdRow As GeneralIdsRow = GeneralIds.FindByStringID(StringId.ID)
        ' Returns False for an unknown ID.
        If IdRow Is Nothing Then Return False
        'The relations delete the translations and clear the properties that use this ID
        IdRow.Delete()
        ' The deletion is only marked in the table; the save writes it to the XML file or the
        ' database.
        SaveTranslationsIfNotBulkUpdate()
        Return True
    End Function

    Private Function TS_GetStringID(ByVal Id As Integer) As IStringID Implements ITranslationStore.GetStringID
        ' Returns Nothing for an unknown ID.
        Return GeneralIds.FindByStringID(Id)
    End Function

    Private Sub TS_SetComment(ByVal Id As Integer, ByVal Comment As String) Implements ITranslationStore.SetComment
        Dim IdRow As GeneralIdsRow = GeneralIds.FindByStringID(Id)
        If IdRow Is Nothing Then Exit Sub
        ' Only Nothing clears the comment to NULL; an empty string is stored as empty text, unlike
        ' in TS_SetResourceName.
        If Comment Is Nothing Then
            IdRow.SetCommentNull()
        Else
            IdRow.Comment = Comment
        End If
        SaveTranslationsIfNotBulkUpdate()
    End Sub

    Private Sub TS_SetComment(ByVal StringID As IStringID, ByVal Comment As String) Implements ITranslationStore.SetComment
        TS_SetComment(StringID.ID, Comment)
    End Sub

    Private Sub TS_SetResourceName(ByVal Id As Integer, ByVal ResourceName As String) Implements ITranslationStore.SetResourceName
        Dim IdRow As GeneralIdsRow = GeneralIds.FindByStringID(Id)
        If IdRow Is Nothing Then Exit Sub
        'Resource names are unique, so an empty one is stored as NULL
        If String.IsNullOrEmpty(ResourceName) Then
            IdRow.SetResourceNameNull()
        Else
            IdRow.ResourceName = ResourceName
        End If
        SaveTranslationsIfNotBulkUpdate()
    End Sub

    Private Sub TS_SetResourceName(ByVal StringID As IStringID, ByVal ResourceName As String) Implements ITranslationStore.SetResourceName
        TS_SetResourceName(StringID.ID, ResourceName)
    End Sub

    ''' <summary>
    ''' Stores Text for string ID and language. A new text is added, a different text replaces the
    ''' old one together with its status, and an identical text changes nothing. A read-only store
    ''' cancels. A language or string ID the store does not know yet is added first.
    ''' </summary>
    Private Function AddTranslation(ByVal ID As Integer, _
                                       ByVal IetfTag As String, _
                                       ByVal Text As String, _
                                       ByVal TranslationStatus As ITranslation.enumTranslationStatus, _
                                       ByRef OldText As String, _
                                       ByRef Status As ITranslationStore.AddTranslationStatus, _
                                       ByRef OldTranslationStatus As ITranslation.enumTranslationStatus) As ITranslation _
                                   Implements ITranslationStore.AddTranslation
        ' The ByRef outputs are reset first, so every exit, including the read-only cancel, leaves
        ' them defined.
        OldText = Nothing
        OldTranslationStatus = ITranslation.enumTranslationStatus.tsUnknown
        ' This check comes before any lookup, so a read-only store gains no language or ID rows
        ' either.
        If mPdbReadOnly Then
            Log("Not storing translation in read only project database")
            Status = ITranslationStore.AddTranslationStatus.Cancelled
            Return Nothing
        End If
        Dim LRow As LanguagesRow = FindLanguageRow(IetfTag)
        If LRow Is Nothing Then
            ' These are the fallback values when the tag is not a culture CultureInfo knows; the
            ' constructor then throws an ArgumentException, which is swallowed.
            Dim LCID As Integer = &H1000
            Dim Name As String = IetfTag
            Try
                Dim ci As New CultureInfo(IetfTag)
                LCID = ci.LCID
                Name = ci.DisplayName
            Catch ex As ArgumentException
            End Try
            ' The new language's column number is the current count of languages, so with three
            ' languages the new one gets 3. TS_AddLanguage saves on its own, so outside a bulk
            ' update the language is written before the translation.
            LRow = CType(TS_AddLanguage(IetfTag, LCID, Name, Languages.Select().Length), LanguagesRow)
        End If
        Dim IdRow As GeneralIdsRow = GeneralIds.FindByStringID(ID)
        If IdRow Is Nothing Then
            ' This overload returns nothing, so the new row is looked up again afterwards.
            TS_NewStringID(ID)
            IdRow = GeneralIds.FindByStringID(ID)
        End If
        Dim TRow As GeneralTextsRow = GeneralTexts.FindByStringIDLanguageID(ID, LRow.LanguageID)
        If TRow Is Nothing Then
            TRow = GeneralTexts.AddGeneralTextsRow(IdRow, LRow, Text, CByte(TranslationStatus))
            Status = ITranslationStore.AddTranslationStatus.NewTranslation
        Else
            Dim OldTranslation As ITranslation = TRow
            OldText = OldTranslation.Text
            OldTranslationStatus = OldTranslation.Status
            ' The comparison is ordinal and case-sensitive, so "Save" against "save" counts as a
            ' modified text. An identical text returns without saving and keeps the old status,
            ' even when TranslationStatus differs.
            If String.Equals(OldText, Text, StringComparison.Ordinal) Then
                Status = ITranslationStore.AddTranslationStatus.IdenticalText
                Return TRow
            End If
            TRow.LanguageText = Text
            TRow.Status = CByte(TranslationStatus)
            Status = ITranslationStore.AddTranslationStatus.ModifiedText
        End If
        SaveTranslationsIfNotBulkUpdate()
        Return TRow
    End Function

    Private Sub TS_SetTranslationStatus(ByVal Translation As ITranslation, ByVal Status As ITranslation.enumTranslationStatus) Implements ITranslationStore.SetTranslationStatus
        ' DirectCast accepts Nothing but throws for an ITranslation that is not a GeneralTextsRow.
        ' Deleted or detached rows are ignored, so a translation removed earlier is not revived.
        Dim TRow As GeneralTextsRow = DirectCast(Translation, GeneralTextsRow)
        If TRow Is Nothing OrElse TRow.RowState = DataRowState.Deleted OrElse TRow.RowState = DataRowState.Detached Then Exit Sub
        TRow.Status = CByte(Status)
        SaveTranslationsIfNotBulkUpdate()
    End Sub

    Private Function TS_RemoveTranslation(ByVal Translation As ITranslation) As Boolean Implements ITranslationStore.RemoveTranslation
        Dim TRow As GeneralTextsRow = DirectCast(Translation, GeneralTextsRow)
        ' Deleted or detached rows return False, so removing the same translation twice reports
        ' False the second time.
        If TRow Is Nothing OrElse TRow.RowState = DataRowState.Deleted OrElse TRow.RowState = DataRowState.Detached Then Return False
        TRow.Delete()
        SaveTranslationsIfNotBulkUpdate()
        Return True
    End Function

    Private Function TranslationsForID(ByVal Id As Integer) As ICollection(Of ITranslation) Implements ITranslationStore.TranslationsForID
        ' The number is formatted with the invariant culture, so the filter reads, for example,
        ' "StringID = 1234" whatever the current culture.
        Return TranslationList(GeneralTexts.Select("StringID = " & Id.ToString(CultureInfo.InvariantCulture)))
    End Function

    Private Function TS_TranslationsForLang(ByVal IetfTag As String, Optional ByVal Sort As ITranslationStore.SortTranslations = ITranslationStore.SortTranslations.stNone) As ICollection(Of ITranslation) Implements ITranslationStore.TranslationsForLang
        Dim LRow As LanguagesRow = FindLanguageRow(IetfTag)
        ' An unknown language gives an empty list, not Nothing.
        If LRow Is Nothing Then Return New List(Of ITranslation)
        ' Only stStringIDAscending sorts; any other value leaves the rows in table order.
        Dim SortOrder As String = If(Sort = ITranslationStore.SortTranslations.stStringIDAscending, "StringID ASC", "")
        Return TranslationList(GeneralTexts.Select("LanguageID = " & LRow.LanguageID.ToString(CultureInfo.InvariantCulture), SortOrder))
    End Function

    Private Function TS_TranslationsMapForID(ByVal Id As Integer) As Dictionary(Of String, ITranslation) Implements ITranslationStore.TranslationsMapForID
        ' Keys are compared case-insensitively, so "en-us" finds the entry for "en-US".
        Dim Map As New Dictionary(Of String, ITranslation)(StringComparer.OrdinalIgnoreCase)
        For Each Tr As ITranslation In TranslationsForID(Id)
            Map(Tr.IetfTag) = Tr
        Next
        Return Map
    End Function

    Private Function TS_TranslationsMapForLang(ByVal IetfTag As String) As Dictionary(Of Integer, ITranslation) Implements ITranslationStore.TranslationsMapForLang
        ' Keys are string IDs; each ID has at most one translation per language, found by
        ' FindByStringIDLanguageID.
        Dim Map As New Dictionary(Of Integer, ITranslation)
        For Each Tr As ITranslation In TS_TranslationsForLang(IetfTag)
            Map(Tr.ID) = Tr
        Next
        Return Map
    End Function

    Private Function TS_TranslationForIDAndLang(ByVal Id As Integer, ByVal IetfTag As String) As ITranslation Implements ITranslationStore.TranslationForIDAndLang
        Dim LRow As LanguagesRow = FindLanguageRow(IetfTag)
        ' An unknown language gives Nothing, just as a missing translation does.
        If LRow Is Nothing Then Return Nothing
        Return GeneralTexts.FindByStringIDLanguageID(Id, LRow.LanguageID)
    End Function

    ''' <summary>
    ''' The string ID with the lowest number whose text in the original language is exactly Text.
    ''' </summary>
    Private Function TS_FindExistingStringId(ByVal Text As String, ByVal OriginalLangIetfTag As String) As IStringID Implements ITranslationStore.FindExistingStringId
        Dim LRow As LanguagesRow = FindLanguageRow(OriginalLangIetfTag)
        ' A Nothing text returns Nothing instead of matching NULL texts.
        If LRow Is Nothing OrElse Text Is Nothing Then Return Nothing
        ' Sorting by StringID ascending is what makes the first match the lowest ID; rows with a
        ' NULL text are skipped.
        For Each TRow As GeneralTextsRow In GeneralTexts.Select("LanguageID = " & LRow.LanguageID.ToString(CultureInfo.InvariantCulture), "StringID ASC")
            If Not TRow.IsLanguageTextNull AndAlso String.Equals(TRow.LanguageText, Text, StringComparison.Ordinal) Then
                Return TRow.GeneralIdsRow
            End If
        Next
        Return Nothing
    End Function

    Private Function TS_FindExistingId(ByVal Text As String, ByVal OriginalLangIetfTag As String) As Integer Implements ITranslationStore.FindExistingId
        Dim S As IStringID = TS_FindExistingStringId(Text, OriginalLangIetfTag)
        ' -1 means no string ID has this text.
        Return If(S Is Nothing, -1, S.ID)
    End Function

    Private Function TS_CountForLang(ByVal IetfTag As String) As Integer Implements ITranslationStore.CountForLang
        Return TS_TranslationsForLang(IetfTag).Count
    End Function

    Private Function TS_CountForNotLang(ByVal IetfTag As String) As Integer Implements ITranslationStore.CountForNotLang
        ' This is the total minus the count for the language, so an unknown tag gives the total.
        Return GeneralTexts.Select().Length - TS_CountForLang(IetfTag)
    End Function

    Private Function TS_CountForId(ByVal Id As Integer) As Integer Implements ITranslationStore.CountForId
        Return TranslationsForID(Id).Count
    End Function

    Private Function TS_CountForStatus(ByVal Status As ITranslation.enumTranslationStatus) As Integer Implements ITranslationStore.CountForStatus
        ' The filter compares the stored byte, so rows with a NULL status are not matched, even
        ' though ITranslation.Status reads them as tsUnknown. TS_CountForStatusAndNotLang goes
        ' through the interface and does count them.
        Return GeneralTexts.Select("Status = " & CInt(Status).ToString(CultureInfo.InvariantCulture)).Length
    End Function

    Private Function TS_CountForStatusAndNotLang(ByVal Status As ITranslation.enumTranslationStatus, ByVal IetfTag As String) As Integer Implements ITranslationStore.CountForStatusAndNotLang
        Dim Count As Integer = 0
        For Each Tr As ITranslation In ProjectTranslations
            ' The tag is compared case-insensitively, as FindLanguageRow compares it.
            If Tr.Status = Status AndAlso Not String.Equals(Tr.IetfTag, IetfTag, StringComparison.OrdinalIgnoreCase) Then Count += 1
        Next
        Return Count
    End Function

    Private Sub TS_Dispose() Implements ITranslationStore.Dispose
        ' The connection is closed and released before Dispose, and then set to Nothing so a
        ' second call skips it.
        If mPdbAdoNetConnection IsNot Nothing Then
            mPdbAdoNetConnection.Close()
            mPdbAdoNetConnection.Dispose()
            mPdbAdoNetConnection = Nothing
        End If
        Dispose()
    End Sub

    ''' <summary>
    ''' A store without translations gets its status hash when it opens: the trial's
    ''' CheckHashAttribute takes a store without one for a store edited directly.
    ''' </summary>
    Protected Sub SaveHashIfNoTranslations()
        ' The hash is saved only when both hold: there are no translations, and there is no
        ' StatusHash attribute yet.
        If GeneralTexts.Select().Length = 0 AndAlso GeneralAttributes.FindByName("StatusHash") Is Nothing Then
            SaveHashAttribute()
        End If
    End Sub

    ''' <summary>
    ''' Lets a store kept in another engine (PdbSqlCompact) work on these tables once it has
    ''' loaded them: changes are then saved through InternalWriteXml, which it overrides.
    ''' </summary>
    Protected Sub InitFromLoadedTables(ByVal FileName As String, ByVal ReadOnlyFile As Boolean)
        ' XML mode makes SaveTranslationsIfNotBulkUpdate call InternalWriteXmlIfNotBulkUpdate, so
        ' no adapters are needed. Setting mInitialised enables saving.
        mMdbFileName = FileName
        mStorageMode = enumStorageMode.XML
        mPdbReadOnly = ReadOnlyFile
        mInitialised = True
    End Sub

    Protected ReadOnly Property Initialised As Boolean
        Get
            Return mInitialised
        End Get
    End Property

    ''' <summary>
    ''' This is a linear scan of the current rows with a case-insensitive tag comparison; Nothing
    ''' returns Nothing without a scan.
    ''' </summary>
    Private Function FindLanguageRow(ByVal IetfTag As String) As LanguagesRow
        If IetfTag Is Nothing Then Return Nothing
        For Each Row As LanguagesRow In Languages.Select()
            If String.Equals(Row.IetfLanguageTag, IetfTag, StringComparison.OrdinalIgnoreCase) Then Return Row
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Every row passed in must be a GeneralTextsRow, since the loop casts each one.
    ''' </summary>
    Private Shared Function TranslationList(ByVal Rows() As DataRow) As List(Of ITranslation)
        Dim Result As New List(Of ITranslation)(Rows.Length)
        For Each Row As GeneralTextsRow In Rows
            Result.Add(Row)
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Writes languages, string IDs and translations, together with the status hash, to the XML
    ''' file or through the adapters to the database.
    ''' </summary>
    Private Sub SaveTranslationsIfNotBulkUpdate()
        ' Saves are skipped while a bulk update runs and before initialisation, so rows loaded
        ' during setup are not written back.
        If mBulkUpdateTS OrElse Not mInitialised Then Exit Sub
        If mPdbReadOnly Then
            Log("Not storing translations in read only project database")
            Exit Sub
        End If
        ' The hash is saved before the data is written.
        SaveHashAttribute()
        If mStorageMode = enumStorageMode.AccessDatabase Then
            ' IDs and languages are written before the texts that refer to them.
            mAdapterGeneralIDs.Update(Me)
            mAdapterLanguages.Update(Me)
            mAdapterGeneralTexts.Update(Me)
        Else
            InternalWriteXmlIfNotBulkUpdate()
        End If
    End Sub

#End Region

#Region "IProjectInfo members"

    ''' <summary>
    ''' Ending this bulk update writes properties, attributes and ignored modules. Unlike
    ''' SaveTranslationsIfNotBulkUpdate, no read-only check happens here.
    ''' </summary>
    Private Property PI_BulkUpdate As Boolean Implements IProjectInfo.BulkUpdate
        Get
            Return mBulkUpdatePI
        End Get
        Set(value As Boolean)
            mBulkUpdatePI = value
            ' Starting a bulk update, or ending one before initialisation, writes nothing.
            If value OrElse Not mInitialised Then Exit Property
            If mStorageMode = enumStorageMode.AccessDatabase Then
                SaveProperties()
                ' These adapters are made for this write only and disposed after it.
                Using A As New MdbTranslationStoreTableAdapters.GeneralAttributesTableAdapter
                    A.Connection = mPdbAdoNetConnection
                    A.Update(GeneralAttributes)
                End Using
                Using A As New MdbTranslationStoreTableAdapters.IgnoredModulesTableAdapter
                    A.Connection = mPdbAdoNetConnection
                    A.Update(IgnoredModules)
                End Using
            Else
                InternalWriteXmlIfNotBulkUpdate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copies the control properties, the attributes and the ignored modules to another store.
    ''' Attributes keep their kind: a number with its own text is copied as an integer, True/False
    ''' as a Boolean, anything else as text.
    ''' </summary>
    Private Sub PI_StoreContents(ByVal DestinationStore As IProjectInfo) Implements IProjectInfo.StoreContents
        Dim WasBulkUpdate As Boolean = DestinationStore.BulkUpdate
        DestinationStore.BulkUpdate = True
        ' Each PropertiesRow is used through IControlProperty, so NULL values arrive as -1, "" or
        ' False.
        For Each P As IControlProperty In Properties.Select()
            DestinationStore.AddProperty(P.Component, P.Name, P.StringID, P.Selected, P.ResourceName, P.Hidden)
        Next
        For Each A As GeneralAttributesRow In GeneralAttributes.Select()
            Dim Text As String = If(A.IsTextValueNull, "", A.TextValue)
            ' A NULL number means a plain text attribute.
            If A.IsNumValueNull Then
                DestinationStore.SetStringAttribute(A.Name, Text)
            ElseIf Text = A.NumValue.ToString() Then
                DestinationStore.SetIntegerAttribute(A.Name, A.NumValue)
            ElseIf Text = "True" OrElse Text = "False" Then
                DestinationStore.SetBooleanAttribute(A.Name, A.NumValue <> 0)
            Else
                DestinationStore.SetStringAttribute(A.Name, Text)
            End If
        Next
        For Each M As IgnoredModulesRow In IgnoredModules.Select()
            ' Every ignored module is passed on as ignored.
            DestinationStore.IgnoreModule(M.ModuleName, True)
        Next
        ' Restoring the earlier state writes everything now, unless the destination was already in
        ' a bulk update.
        DestinationStore.BulkUpdate = WasBulkUpdate
    End Sub

#End Region

End Class
