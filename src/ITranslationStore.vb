' Contract for a project's translation store: string IDs with comments and resource names,
' languages keyed by IETF tag, and translations that join an ID with a tag. InitForProject takes
' the Visual Studio project and DTE, and StoreContents writes into another store of the same type.
' Translations are read as collections or dictionaries by ID, by tag or by both, and
' AddTranslation reports through ByRef outputs how a write compared with the text already held.
' Count methods summarise the store by language, ID and status.
Imports System.Collections.Generic

Interface ITranslationStore

#Region "Properties"

#Region " ProjectStringIDs "

    ''' <summary>
    ''' The three Project collections are typed, while AllLanguages is only a non-generic
    ''' IEnumerable.
    ''' </summary>
    ReadOnly Property ProjectStringIDs() As ICollection(Of IStringID)

#End Region

#Region " ProjectLanguages "

    ReadOnly Property ProjectLanguages() As ICollection(Of ILanguage)

#End Region

#Region " ProjectTranslations "

    ReadOnly Property ProjectTranslations() As ICollection(Of ITranslation)

#End Region

#Region " AllLanguages "

    ReadOnly Property AllLanguages() As System.Collections.IEnumerable

#End Region

#Region " BulkUpdate "

    ''' <summary>
    ''' BulkUpdate is the only settable property here; IProjectInfo declares one of the same name.
    ''' </summary>
    Property BulkUpdate() As Boolean

#End Region

#Region " IsReadOnly "

    ''' <summary>
    ''' True when the store's file cannot be written; nothing is then stored.
    ''' </summary>
    ReadOnly Property IsReadOnly() As Boolean

#End Region

#Region " MaxStringID "

    ''' <summary>
    ''' MaxStringID is read-only and an Integer, so new IDs can be compared against it.
    ''' </summary>
    ReadOnly Property MaxStringID() As Integer

#End Region

#End Region

#Region "Methods"

#Region " InitForProject "

    ''' <summary>
    ''' Takes the same parameters as IProjectInfo.InitForProject, with the EnvDTE types spelled out
    ''' in full instead of imported.
    ''' </summary>
    Function InitForProject(ByVal Project As EnvDTE.Project, _
                            ByVal VisStudioDTE As EnvDTE.DTE, _
                            ByVal CreateNewStore As Boolean, _
                            ByVal AdditionalInfo As String) As Boolean

#End Region

#Region " StoreContents "

    Sub StoreContents(ByVal DestinationStore As ITranslationStore)

#End Region

#Region " CheckHashAttribute "

    Sub CheckHashAttribute()

#End Region

#Region " GetLanguage "

    ''' <summary>
    ''' Languages are looked up by IETF tag, and each comes back as an ILanguage.
    ''' </summary>
    Function GetLanguage(ByVal IetfTag As String) As ILanguage

#End Region

#Region " AddLanguage "

    ''' <summary>
    ''' Takes the IETF tag, an LCID, a name and a column number; SetColumnNumber later changes that
    ''' column by tag alone.
    ''' </summary>
    Function AddLanguage(ByVal IetfTag As String, ByVal LCID As Integer, ByVal Name As String, ByVal ColumnNumber As Integer) As ILanguage

#End Region

#Region " RemoveLanguage "

    Function RemoveLanguage(ByVal Language As ILanguage) As Boolean

#End Region

#Region " Transfer "

    ''' <summary>
    ''' Destination comes before Source in the argument list, so swapped arguments still compile.
    ''' </summary>
    Function Transfer(ByVal Destination As ILanguage, ByVal Source As ILanguage) As Boolean

#End Region

#Region " SetColumnNumber "

    Sub SetColumnNumber(ByVal IetfTag As String, ByVal ColumnNumber As Integer)

#End Region

#Region " NewStringID "

    ''' <summary>
    ''' One overload takes a comment and returns the new ID; the other two take an ID the caller
    ''' already has, either alone or with a comment and resource name.
    ''' </summary>
    Function NewStringID(ByVal Comment As String) As Integer
    Sub NewStringID(ByVal StringID As Integer)
    Sub NewStringID(ByVal StringID As Integer, ByVal Comment As String, ByVal ResourceName As String)

#End Region

#Region " RemoveStringID "

    ''' <summary>
    ''' Takes an IStringID object, whereas GetStringID takes the plain Integer.
    ''' </summary>
    Function RemoveStringID(ByVal StringId As IStringID) As Boolean

#End Region

#Region " GetStringID "

    Function GetStringID(ByVal Id As Integer) As IStringID

#End Region

#Region " SetComment "

    ''' <summary>
    ''' SetComment and SetResourceName each have an Integer-ID overload and an IStringID overload.
    ''' </summary>
    Sub SetComment(ByVal Id As Integer, ByVal Comment As String)
    Sub SetComment(ByVal StringID As IStringID, ByVal Comment As String)

#End Region

#Region " SetResourceName "

    Sub SetResourceName(ByVal Id As Integer, ByVal ResourceName As String)
    Sub SetResourceName(ByVal StringID As IStringID, ByVal ResourceName As String)

#End Region

#Region " AddTranslation "

    ''' <summary>
    ''' Outcome written back by AddTranslation: NewTranslation 0, ModifiedText 1, IdenticalText 2,
    ''' Cancelled 3.
    ''' </summary>
    Enum AddTranslationStatus
        NewTranslation
        ModifiedText
        IdenticalText
        Cancelled
    End Enum

    ''' <summary>
    ''' Besides returning the ITranslation, it fills three ByRef outputs, the previous text, an
    ''' AddTranslationStatus outcome and the previous translation status, so callers pass variables
    ''' to receive them.
    ''' </summary>
    Function AddTranslation(ByVal ID As Integer, _
                            ByVal IetfTag As String, _
                            ByVal Text As String, _
                            ByVal TranslationStatus As ITranslation.enumTranslationStatus, _
                            ByRef OldText As String, _
                            ByRef Status As AddTranslationStatus, _
                            ByRef OldTranslationStatus As ITranslation.enumTranslationStatus) As ITranslation

#End Region

#Region " SetTranslationStatus "

    ''' <summary>
    ''' Takes the translation object, not an ID and tag, together with the new status.
    ''' </summary>
    Sub SetTranslationStatus(ByVal Translation As ITranslation, ByVal Status As ITranslation.enumTranslationStatus)

#End Region

#Region " RemoveTranslation "

    Function RemoveTranslation(ByVal Translation As ITranslation) As Boolean

#End Region

#Region " TranslationsForID "

    ''' <summary>
    ''' Returns a collection for one ID; TranslationsForLang does the same for one tag.
    ''' </summary>
    Function TranslationsForID(ByVal Id As Integer) As ICollection(Of ITranslation)

#End Region

#Region " TranslationsForLang "

    ''' <summary>
    ''' stNone is 0 and is the default of the optional Sort parameter, while stStringIDAscending is
    ''' 1.
    ''' </summary>
    Enum SortTranslations
        stNone
        stStringIDAscending
    End Enum

    Function TranslationsForLang(ByVal IetfTag As String, Optional ByVal Sort As SortTranslations = SortTranslations.stNone) As ICollection(Of ITranslation)

#End Region

#Region " TranslationsMapForID "

    ''' <summary>
    ''' The map versions return dictionaries keyed by String for one ID and by Integer for one
    ''' language.
    ''' </summary>
    Function TranslationsMapForID(ByVal Id As Integer) As Dictionary(Of String, ITranslation)

#End Region

#Region " TranslationsMapForLang "

    Function TranslationsMapForLang(ByVal IetfTag As String) As Dictionary(Of Integer, ITranslation)

#End Region

#Region " TranslationForIDAndLang "

    ''' <summary>
    ''' Takes both an ID and a tag and returns a single ITranslation.
    ''' </summary>
    Function TranslationForIDAndLang(ByVal Id As Integer, ByVal IetfTag As String) As ITranslation

#End Region

#Region " FindExistingStringId "

    ''' <summary>
    ''' Both take a text and an original-language tag; one returns an IStringID, the other an
    ''' Integer.
    ''' </summary>
    Function FindExistingStringId(ByVal Text As String, ByVal OriginalLangIetfTag As String) As IStringID

#End Region

#Region " FindExistingId "

    Function FindExistingId(ByVal Text As String, ByVal OriginalLangIetfTag As String) As Integer

#End Region

#Region " Counts "

    ''' <summary>
    ''' Counts come by tag, by ID, by status, or by status combined with a tag, and each one returns
    ''' an Integer.
    ''' </summary>
    Function CountForLang(ByVal IetfTag As String) As Integer
    Function CountForNotLang(ByVal IetfTag As String) As Integer
    Function CountForId(ByVal Id As Integer) As Integer
    Function CountForStatus(ByVal Status As ITranslation.enumTranslationStatus) As Integer
    Function CountForStatusAndNotLang(ByVal Status As ITranslation.enumTranslationStatus, ByVal IetfTag As String) As Integer

#End Region

#Region " Dispose "

    ''' <summary>
    ''' Dispose is a plain Sub, not inherited from IDisposable, so a Using block cannot take an
    ''' ITranslationStore.
    ''' </summary>
    Sub Dispose()

#End Region

#End Region

End Interface
