' Reads a project's MultiLang ResX files into in-memory lists of string IDs, languages and
' translations, and exposes them through the ITranslationStore interface. InitForProject fills
' everything in one pass. It reads the neutral MultiLang.resx for IDs and their comments, walks
' the project tree to collect one ResxLanguage per matching culture file, then reads each culture
' file to add translations. ResxStringID, ResxLanguage and ResxTranslation are plain holders built
' during that pass, and each translation refers back to the shared ResxStringID of its ID. The
' collection fields are created only in InitForProject, so it must run before any property that
' returns them.
Imports MultiLangUtil

#Disable Warning [Shadows]
Friend Class ResxTranslationStore
    Implements ITranslationStore
#Enable Warning [Shadows]
    Private mProject As EnvDTE.Project
    ''' <summary>
    ''' String IDs keyed by number. They are filled first from the neutral file, then from any ID
    ''' that appears only in a culture file, and ProjectStringIDs returns the values.
    ''' </summary>
    Private mProjectStringIDs As Wintellect.PowerCollections.OrderedDictionary(Of Integer, IStringID)
    Private mProjectLanguages As List(Of ILanguage)
    Private mProjectTranslationList As List(Of ITranslation) 'The list of all the translations
    ''' <summary>
    ''' Holds the same translations as mProjectTranslationList, but grouped under their string ID so
    ''' that several languages share one key.
    ''' </summary>
    Private mProjectTranslations As Wintellect.PowerCollections.OrderedMultiDictionary(Of Integer, ITranslation)
    Private mBulkUpdate As Boolean
    Private mIsReadOnly As Boolean

    ''' <summary>
    ''' Captures the culture tag between "MultiLang." and ".resx", ignoring case. For
    ''' MultiLang.de-DE.resx the tag is de-DE, while the neutral MultiLang.resx does not match
    ''' because the tag needs at least one character followed by another dot.
    ''' </summary>
    Private mMultiLangResxRegEx As New System.Text.RegularExpressions.Regex("MultiLang\.(?<ietf>[^\.]+)\.ResX", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

    ''' <summary>
    ''' Replaces every collection with a new empty one, so a second call discards whatever an
    ''' earlier call loaded, then reloads from the files.
    ''' </summary>
    Public Function InitForProject(Project As EnvDTE.Project, VisStudioDTE As EnvDTE.DTE, CreateNewStore As Boolean, AdditionalInfo As String) As Boolean Implements ITranslationStore.InitForProject
        mProject = Project
        mProjectStringIDs = New Wintellect.PowerCollections.OrderedDictionary(Of Integer, IStringID)
        mProjectLanguages = New List(Of ILanguage)
        mProjectTranslationList = New List(Of ITranslation)
        mProjectTranslations = New Wintellect.PowerCollections.OrderedMultiDictionary(Of Integer, ITranslation)(False)

        ' Open main ResX file to find out which strings are present. Because of weakness of ResX file format, they can be scattered in many files but we search for entries named _W for ID W
        Dim resxDir As String = CObj(mProject).GlobalResxDirectory
        Dim resxFile As String = "MultiLang.resx"
        Dim resxPathName As String = resxDir + "\" + resxFile
        ' The type resolver obtained for the project is handed to the reader so that it can
        ' resolve types named by non-string resources in the file.
        Using resxReader As System.Resources.ResXResourceReader = New System.Resources.ResXResourceReader(resxPathName, modVisualStudioSdkUtil.GetTypeResolver(Project))
            Dim reader As System.Resources.IResourceReader = resxReader
            If reader IsNot Nothing Then
                resxReader.BasePath = resxDir
                ' With data nodes switched on, each value arrives as a ResXDataNode, which keeps
                ' the per-entry comment that a plain value would not carry.
                resxReader.UseResXDataNodes = True

                Dim iter As IDictionaryEnumerator = reader.GetEnumerator

                ' The enumeration yields every resource in the file; entries whose key does not
                ' start with an underscore are passed over.
                While iter.MoveNext
                    Dim Entry As DictionaryEntry = iter.Current
                    Dim Key As String = Entry.Key
                    If Key(0) = "_"c Then 'String entries are like _1, _2, _3, etc
                        ' The number after the underscore is the ID, so key _12 yields 12; a tail
                        ' that is not numeric makes Integer.Parse throw.
                        Dim ID As Integer = Integer.Parse(Key.Substring(1))
                        Dim resxNode As System.Resources.ResXDataNode = Entry.Value
                        If resxNode IsNot Nothing Then
                            ' In the neutral file, the entry comment becomes the string ID's
                            ' comment.
                            Dim NewStringID As New ResxStringID(ID, resxNode.Comment)
                            mProjectStringIDs.Add(ID, NewStringID)
                        End If
                    End If
                End While
            End If
            reader.Close()
        End Using

        '*** Scan the project for MultiLang resx files to generate a list of languages
        ScanProjectItemsForMultiLang(Project.ProjectItems)

        '*** Scan all ResX files to know the strings and languages
        For Each Lang In mProjectLanguages
            ' Languages come from file names anywhere in the project, but the file is read from
            ' the global ResX directory. For de-DE this is <dir>\MultiLang.de-DE.resx, and a
            ' language whose file is absent there is skipped.
            resxPathName = String.Format("{0}\MultiLang.{1}.resx", resxDir, Lang.IetfTag)
            If Not System.IO.File.Exists(resxPathName) Then Continue For
            Dim TypeResolver = modVisualStudioSdkUtil.GetTypeResolver(Project)
            Using resxReader As System.Resources.ResXResourceReader = New System.Resources.ResXResourceReader(resxPathName, TypeResolver)
                Dim reader As System.Resources.IResourceReader = resxReader
                If reader IsNot Nothing Then
                    resxReader.BasePath = resxDir
                    resxReader.UseResXDataNodes = True

                    Dim iter As IDictionaryEnumerator = reader.GetEnumerator

                    While iter.MoveNext
                        Dim Entry As DictionaryEntry = iter.Current
                        Dim Key As String = Entry.Key
                        If Key(0) = "_"c Then 'String entries are like _1, _2, _3, etc
                            Dim ID As Integer = Integer.Parse(Key.Substring(1))
                            Dim resxNode As System.Resources.ResXDataNode = Entry.Value
                            If resxNode IsNot Nothing Then
                                ' An ID that is present only in a culture file still gets a string
                                ' ID, with an empty comment, so that every translation can point
                                ' at one.
                                If Not mProjectStringIDs.ContainsKey(ID) Then
                                    Dim NewStringID As New ResxStringID(ID, "")
                                    mProjectStringIDs.Add(ID, NewStringID)
                                End If
                                ' TryCast gives Nothing for non-string values. Like empty strings,
                                ' these produce no translation, although the ID stays registered.
                                Dim Text As String = TryCast(resxNode.GetValue(TypeResolver), String)
                                If Not String.IsNullOrEmpty(Text) Then
                                    Dim comment As String = resxNode.Comment
                                    Dim status As ITranslation.enumTranslationStatus
                                    ' In culture files the entry comment holds the status as a
                                    ' number, so comment "2" gives status 2; a missing or
                                    ' non-numeric comment leaves status at zero.
                                    Integer.TryParse(comment, status)
                                    ' The translation shares the ResxStringID object stored in
                                    ' mProjectStringIDs and reads its ID through that object.
                                    Dim NewTrans As New ResxTranslation(mProjectStringIDs(ID), Text, Lang.IetfTag, status)
                                    ' Each translation goes into both the per-ID map and the flat
                                    ' list that ProjectTranslations returns.
                                    mProjectTranslations.Add(ID, NewTrans)
                                    mProjectTranslationList.Add(NewTrans)
                                End If
                            End If
                        End If
                    End While
                End If
                reader.Close()
            End Using
        Next

        Return False
    End Function
    ''' <summary>
    ''' Walks the project tree recursively. Every physical file whose name matches adds a
    ''' language, unless a language with the same tag is already listed.
    ''' </summary>
    Private Sub ScanProjectItemsForMultiLang(Pits As EnvDTE.ProjectItems)
        For Each Pit As EnvDTE.ProjectItem In Pits
            If Pit.Kind = EnvDTE.Constants.vsProjectItemKindPhysicalFile Then
                ' Only the item's own file name is matched, not its folder, so a matching file at
                ' any depth adds a language.
                Dim m = mMultiLangResxRegEx.Match(Pit.Name)
                If m.Success Then
                    Dim IetfTag = m.Groups(1).ToString
                    Try
                        ' CultureInfo throws for a tag it does not know, and the empty Catch turns
                        ' that into skipping the file.
                        Dim NewLang As New ResxLanguage(New System.Globalization.CultureInfo(IetfTag))
                        ' The comparison uses CultureInfo's normalized Name, so files tagged de-de
                        ' and de-DE count as one language.
                        If Not mProjectLanguages.Exists(Function(L) L.IetfTag = NewLang.IetfTag) Then mProjectLanguages.Add(NewLang)
                    Catch ex As Exception
                    End Try
                End If
            End If
            If Pit.ProjectItems IsNot Nothing Then ' This happens with folders
                ScanProjectItemsForMultiLang(Pit.ProjectItems)
            End If

        Next

    End Sub

    Public Function AddLanguage(IetfTag As String, LCID As Integer, Name As String, ColumnNumber As Integer) As ILanguage Implements ITranslationStore.AddLanguage
        Return Nothing
    End Function

    Public Function AddTranslation(ID As Integer, IetfTag As String, Text As String, TranslationStatus As ITranslation.enumTranslationStatus, ByRef OldText As String, ByRef Status As ITranslationStore.AddTranslationStatus, ByRef OldTranslationStatus As ITranslation.enumTranslationStatus) As ITranslation Implements ITranslationStore.AddTranslation
        Return Nothing
    End Function

    Public Sub SetTranslationStatus(Translation As ITranslation, Status As ITranslation.enumTranslationStatus) Implements ITranslationStore.SetTranslationStatus
    End Sub

    ''' <summary>
    ''' Returns the same live list as ProjectLanguages, typed as a non-generic sequence.
    ''' </summary>
    Public ReadOnly Property AllLanguages As IEnumerable Implements ITranslationStore.AllLanguages
        Get
            Return Me.mProjectLanguages
        End Get
    End Property

    Public Property BulkUpdate As Boolean _
        Implements ITranslationStore.BulkUpdate
        Get
            Return mBulkUpdate
        End Get
        Set(value As Boolean)
            mBulkUpdate = value
        End Set
    End Property

    Public Function CountForId(Id As Integer) As Integer Implements ITranslationStore.CountForId
        Return 0
    End Function

    Public Function CountForLang(IetfTag As String) As Integer Implements ITranslationStore.CountForLang
        Return 0
    End Function

    Public Function CountForNotLang(IetfTag As String) As Integer Implements ITranslationStore.CountForNotLang
        Return 0
    End Function

    Public Function CountForStatus(Status As ITranslation.enumTranslationStatus) As Integer Implements ITranslationStore.CountForStatus
        Return 0
    End Function

    Public Function CountForStatusAndNotLang(Status As ITranslation.enumTranslationStatus, IetfTag As String) As Integer Implements ITranslationStore.CountForStatusAndNotLang
        Return 0
    End Function

    Public Sub Dispose() Implements ITranslationStore.Dispose
    End Sub

    Public Function FindExistingStringId(Text As String, OriginalLangIetfTag As String) As IStringID Implements ITranslationStore.FindExistingStringId
        Return Nothing
    End Function

    Public Function FindExistingId(Text As String, OriginalLangIetfTag As String) As Integer Implements ITranslationStore.FindExistingId
        Return -1
    End Function

    Public Function GetLanguage(IetfTag As String) As ILanguage Implements ITranslationStore.GetLanguage
        Return Nothing
    End Function

    Public Function GetStringID(Id As Integer) As IStringID Implements ITranslationStore.GetStringID
        Return Nothing
    End Function

    Public ReadOnly Property IsReadOnly As Boolean Implements ITranslationStore.IsReadOnly
        Get
            Return mIsReadOnly
        End Get
    End Property
    Public Function NewStringID(Comment As String) As Integer Implements ITranslationStore.NewStringID
        Return 0
    End Function
    Public Sub NewStringID(StringID As Integer) Implements ITranslationStore.NewStringID
    End Sub
    Public Sub NewStringID(StringID As Integer, Comment As String, ResourceName As String) Implements ITranslationStore.NewStringID

    End Sub
    Public ReadOnly Property MaxStringID() As Integer Implements ITranslationStore.MaxStringID
        Get
            Return 0
        End Get
    End Property
    Public ReadOnly Property ProjectLanguages As ICollection(Of ILanguage) Implements ITranslationStore.ProjectLanguages
        Get
            Return Me.mProjectLanguages
        End Get
    End Property

    Public ReadOnly Property ProjectStringIDs As ICollection(Of IStringID) Implements ITranslationStore.ProjectStringIDs
        Get
            ' Values come out in ascending ID order, because the PowerCollections
            ' OrderedDictionary keeps its keys sorted.
            Return Me.mProjectStringIDs.Values
        End Get
    End Property

    Public ReadOnly Property ProjectTranslations As ICollection(Of ITranslation) Implements ITranslationStore.ProjectTranslations
        Get
            ' The list is in load order: culture files in language order, and entries within each
            ' file in file order.
            Return Me.mProjectTranslationList
        End Get
    End Property

    Public Function RemoveLanguage(Language As ILanguage) As Boolean Implements ITranslationStore.RemoveLanguage
        Return False
    End Function

    Public Function RemoveStringID(StringId As IStringID) As Boolean Implements ITranslationStore.RemoveStringID
        Return False
    End Function

    Public Sub SetComment(Id As Integer, Comment As String) Implements ITranslationStore.SetComment
        DirectCast(GetStringID(Id), ResxStringID).SetComment(Comment)
    End Sub

    ''' <summary>
    ''' Accepts any IStringID, but DirectCast throws for implementations other than ResxStringID.
    ''' </summary>
    Public Sub SetComment(StringID As IStringID, Comment As String) Implements ITranslationStore.SetComment
        DirectCast(StringID, ResxStringID).SetComment(Comment)
    End Sub

    Public Sub SetResourceName(Id As Integer, ResourceName As String) Implements ITranslationStore.SetResourceName
        DirectCast(GetStringID(Id), ResxStringID).SetResourceName(ResourceName)
    End Sub
    Public Sub SetResourceName(StringID As IStringID, ResourceName As String) Implements ITranslationStore.SetResourceName
        ' As with SetComment, only a ResxStringID passes the cast.
        DirectCast(StringID, ResxStringID).SetResourceName(ResourceName)
    End Sub

    Public Function RemoveTranslation(Translation As ITranslation) As Boolean Implements ITranslationStore.RemoveTranslation
        Return False
    End Function

    Public Sub StoreContents(DestinationStore As ITranslationStore) Implements ITranslationStore.StoreContents
    End Sub

    Public Function Transfer(Destination As ILanguage, Source As ILanguage) As Boolean Implements ITranslationStore.Transfer
        Return False
    End Function

    Public Sub SetColumnNumber(IetfTag As String, ColumnNumber As Integer) Implements ITranslationStore.SetColumnNumber

    End Sub

    Public Function TranslationForIDAndLang(Id As Integer, IetfTag As String) As ITranslation Implements ITranslationStore.TranslationForIDAndLang
        Return Nothing
    End Function

    Public Function TranslationsForID(Id As Integer) As ICollection(Of ITranslation) Implements ITranslationStore.TranslationsForID
        Return Nothing
    End Function

    Public Function TranslationsForLang(IetfTag As String, Optional Sort As ITranslationStore.SortTranslations = ITranslationStore.SortTranslations.stNone) As ICollection(Of ITranslation) Implements ITranslationStore.TranslationsForLang
        Return Nothing
    End Function

    Public Function TranslationsMapForID(Id As Integer) As System.Collections.Generic.Dictionary(Of String, ITranslation) Implements ITranslationStore.TranslationsMapForID
        Return Nothing
    End Function
    Public Function TranslationsMapForLang(IetfTag As String) As System.Collections.Generic.Dictionary(Of Integer, ITranslation) Implements ITranslationStore.TranslationsMapForLang
        Return Nothing
    End Function
    Public Sub CheckHashAttribute() Implements ITranslationStore.CheckHashAttribute
    End Sub
End Class
''' <summary>
''' Holds one string ID's number, comment and resource name. The number is fixed at construction,
''' while the comment and resource name change only through the Friend setters that the store calls.
''' </summary>
Friend Class ResxStringID
    Implements IStringID

    Private mID As Integer
    Private mComment As String
    Private mResourceName As String

    Public Sub New(TheID As Integer, TheComment As String)
        mID = TheID
        mComment = TheComment
        ' The resource name starts empty, because loading reads no resource names from the files.
        mResourceName = String.Empty
    End Sub
    Public ReadOnly Property Comment As String Implements IStringID.Comment
        Get
            Return mComment
        End Get
    End Property

    Public ReadOnly Property ID As Integer Implements IStringID.ID
        Get
            Return mID
        End Get
    End Property

    Public ReadOnly Property ResourceName As String Implements IStringID.ResourceName
        Get
            Return mResourceName
        End Get
    End Property

    Friend Sub SetComment(Comment As String)
        mComment = Comment
    End Sub
    Friend Sub SetResourceName(ResourceName As String)
        mResourceName = ResourceName
    End Sub

End Class
''' <summary>
''' Wraps a CultureInfo, copying its Name, LCID and DisplayName at construction. ColumnNumber reads
''' mSortKey, which is set only to zero.
''' </summary>
Friend Class ResxLanguage : Implements ILanguage
    Private mIetfTag As String
    Private mLCID As Integer
    Private mName As String
    Private mSortKey As Integer
    Private mCI As System.Globalization.CultureInfo

    Public Sub New(ci As System.Globalization.CultureInfo)
        mCI = ci
        ' CultureInfo.Name is the normalized tag that the store compares when it keeps languages
        ' unique.
        mIetfTag = ci.Name
        mLCID = ci.LCID
        mName = ci.DisplayName
        mSortKey = 0
    End Sub
    Public ReadOnly Property IetfTag As String Implements ILanguage.IetfTag
        Get
            Return mIetfTag
        End Get
    End Property
    Public ReadOnly Property LCID As Integer Implements ILanguage.LCID
        Get
            Return mLCID
        End Get
    End Property
    Public ReadOnly Property Name As String Implements ILanguage.Name
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property ColumnNumber As Integer Implements ILanguage.ColumnNumber
        Get
            Return mSortKey
        End Get
    End Property
End Class
''' <summary>
''' Holds one text in one language with its status, and is linked to its string ID object rather
''' than storing the number.
''' </summary>
Friend Class ResxTranslation
    Implements ITranslation
    Private mStringID As IStringID
    Private mIetfTag As String
    Private mText As String
    Private mStatus As ITranslation.enumTranslationStatus

    Public Sub New(StringID As IStringID, Text As String, IetfTag As String, Status As ITranslation.enumTranslationStatus)
        mStringID = StringID
        mIetfTag = IetfTag
        mText = Text
        mStatus = Status
    End Sub
    Public ReadOnly Property ID As Integer Implements ITranslation.ID
        Get
            ' Reads the ID through the shared string ID object each time it is asked.
            Return mStringID.ID
        End Get
    End Property

    Public ReadOnly Property IetfTag As String Implements ITranslation.IetfTag
        Get
            Return mIetfTag
        End Get
    End Property

    Public ReadOnly Property Status As ITranslation.enumTranslationStatus Implements ITranslation.Status
        Get
            Return mStatus
        End Get
    End Property

    Public ReadOnly Property Text As String Implements ITranslation.Text
        Get
            Return mText
        End Get
    End Property

End Class
