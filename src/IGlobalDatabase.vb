' Contract for a database of languages, string IDs, texts, neutral texts, words and
' translation-memory rows, each exposed as a typed table property. The Fill methods return an
' Integer and take, in order, the columns named after "By", while the GetData methods return a
' table object instead. Changes go back through the Update methods for languages, texts and words.
' Higher-level members add languages from a CultureInfo, create string IDs, index the words of a
' text, and save or remove strings and languages. The Imports bring in ADO.NET, the SQL Server and
' SQL Server CE clients, Windows Forms for DialogResult, and PowerCollections for the Set
' parameters.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SqlServerCe
Imports System.Globalization
Imports System.Windows.Forms

Imports Wintellect.PowerCollections

Interface IGlobalDatabase

#Region " Properties "

    ReadOnly Property Languages() As IGdbLanguages
    ReadOnly Property GeneralIds() As IGdbGeneralIds
    ReadOnly Property GeneralTexts() As IGdbGeneralTexts
    ReadOnly Property Words() As IGdbWords
    ReadOnly Property GeneralTextsNeutral() As IGdbGeneralTextsNeutral
    ReadOnly Property TranslationMemory() As IGdbTranslationMemory

#End Region

#Region " Methods "

    ''' <summary>
    ''' State returns the System.Data ConnectionState, so callers can tell Open from Closed before
    ''' calling the Fill methods.
    ''' </summary>
    Sub Open(ByVal ConnectionString As String)
    Sub Close()

    ReadOnly Property State() As ConnectionState
    ReadOnly Property ConnectionString() As String

#Region " GeneralIds "

    Function GeneralIds_Fill() As Integer
    Function GeneralIds_FillByStringID(ByVal StringID As Integer) As Integer
    ''' <summary>
    ''' Returns the rows as an IGdbGeneralIds object, whereas the two Fill methods above return an
    ''' Integer.
    ''' </summary>
    Function GeneralIds_GetDataByStringID(ByVal StringID As Integer) As IGdbGeneralIds

#End Region

#Region " Languages "

    Function Languages_Fill() As Integer
    ''' <summary>
    ''' Takes a single language row; GeneralTexts_Update, by contrast, offers overloads for a row, a
    ''' table or no argument.
    ''' </summary>
    Function Languages_Update(ByVal LanguagesRow As IGdbLanguagesRow) As Integer

#End Region

#Region " GeneralTexts "

    Function GeneralTexts_Fill() As Integer
    Function GeneralTexts_FillByLanguageIDAndText(ByVal LanguageID As Integer, ByVal LanguageText As String) As Integer
    ''' <summary>
    ''' The parameters follow the order in the method name: StringID first, then LanguageID, then
    ''' the text where one is taken.
    ''' </summary>
    Function GeneralTexts_FillByStringIDAndLanguageID(ByVal StringID As Integer, ByVal LanguageID As Integer) As Integer
    Function GeneralTexts_FillByStringIDAndLanguageIDAndText(ByVal StringID As Integer, ByVal LanguageID As Integer, ByVal LanguageText As String) As Integer
    Function GeneralTexts_FillByLanguageIDPreferredOnlyOrdered(ByVal LanguageID As Integer) As Integer
    Function GeneralTexts_FillByNeutralIDAndText(ByVal NeutralID As Integer, ByVal LanguageText As String) As Integer
    Function GeneralTexts_FillByStringID(ByVal StringID As Integer) As Integer
    Function GeneralTexts_FillByLanguageID(ByVal LanguageID As Integer) As Integer
    Function GeneralTexts_FillByStringIDOrdered(ByVal StringID As Integer) As Integer
    Function GeneralTexts_FillByTextID(ByVal TextID As Integer) As Integer

    ''' <summary>
    ''' These GetData counterparts of two Fill methods return an IGdbGeneralTexts rather than an
    ''' Integer.
    ''' </summary>
    Function GeneralTexts_GetDataByStringIDAndLanguageIDAndText(ByVal StringID As Integer, ByVal LanguageID As Integer, ByVal LanguageText As String) As IGdbGeneralTexts
    Function GeneralTexts_GetDataByNeutralIDAndText(ByVal NeutralID As Integer, ByVal LanguageText As String) As IGdbGeneralTexts

    ''' <summary>
    ''' The argument order is LanguageID then StringID, the reverse of the order in the method name,
    ''' so swapped Integers compile without any error.
    ''' </summary>
    Function GeneralTexts_GetCountForStringIDAndLanguageID(ByVal LanguageID As Integer, ByVal StringID As Integer) As Integer

    ''' <summary>
    ''' Update comes in three overloads: one row, a whole table, or no argument at all.
    ''' </summary>
    Function GeneralTexts_Update(ByVal TextRow As IGdbGeneralTextsRow) As Integer
    Function GeneralTexts_Update(ByVal TextTab As IGdbGeneralTexts) As Integer
    Function GeneralTexts_Update() As Integer
    Function GeneralTexts_GetMaxTextID() As Integer

#End Region

#Region " GeneralTextsNeutral "

    ''' <summary>
    ''' Neutral texts can only be filled here, by StringID, by StringID with preferred texts only,
    ''' or by NeutralID plus text; there is no Update for them.
    ''' </summary>
    Function GeneralTextsNeutral_FillByStringID(ByVal StringID As Integer) As Integer
    Function GeneralTextsNeutral_FillByStringIDPreferredOnly(ByVal StringID As Integer) As Integer
    Function GeneralTextsNeutral_FillByNeutralIDAndText(ByVal NeutralID As Integer, ByVal LanguageText As String) As Integer

#End Region

#Region " Words "

    ''' <summary>
    ''' WordList is a PowerCollections Set, so each word string appears at most once in the request.
    ''' </summary>
    Function Words_FillByNeutralIdAndWordList(ByVal NeutralId As Integer, ByVal WordList As [Set](Of String)) As Integer
    Function Words_Update() As Integer

#End Region

#Region " TranslationMemory "

    ''' <summary>
    ''' Takes the old neutral ID first and the new one second, plus a Set of distinct word IDs,
    ''' matching the Old and New language fields of IGdbTranslationMemoryRow.
    ''' </summary>
    Function TranslationMemory_FillByNeutralIDsAndWordList(ByVal OldNeutralId As Integer, ByVal NewNeutralId As Integer, ByVal WordIdList As [Set](Of Integer)) As Integer

#End Region

#Region " Other Functions "

    ''' <summary>
    ''' Takes a .NET CultureInfo and returns an IGdbLanguagesRow.
    ''' </summary>
    Function AddCultureInfoToGlobalDb(ByVal NewCi As System.Globalization.CultureInfo) As IGdbLanguagesRow
    ''' <summary>
    ''' The argument matches the OriginalLanguage field of IGdbGeneralIdsRow, and the new ID comes
    ''' back as an Integer.
    ''' </summary>
    Function NewStringId(ByVal OriginalLanguageID As Integer) As Integer

    ''' <summary>
    ''' Takes both a neutral ID and a CultureInfo, alongside the TextID that
    ''' IGdbTranslationMemoryRow later reports with each word.
    ''' </summary>
    Sub AddWordIndex(ByVal LanguageText As String, ByVal GdbNeutralId As Integer, ByVal ci As CultureInfo, ByVal TextID As Integer)

    ''' <summary>
    ''' Returns a Windows Forms DialogResult rather than a Boolean.
    ''' </summary>
    Function RemoveString(ByVal StringID As Integer) As DialogResult
    ''' <summary>
    ''' StringID and TextID are ByRef, so the implementation can hand new values back in the
    ''' caller's variables; pass variables, not constants, to receive them.
    ''' </summary>
    Sub SaveString(ByRef StringID As Integer, ByRef TextID As Integer, ByVal LangRow As IGdbLanguagesRow, ByVal NewText As String)
    Sub RemoveLanguage(ByVal lr As IGdbLanguagesRow)
    ''' <summary>
    ''' The IDs come back as a List(Of Integer).
    ''' </summary>
    Function GetUsedStringIDs() As List(Of Integer)

#End Region

#End Region

End Interface
