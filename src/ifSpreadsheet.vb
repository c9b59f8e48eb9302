' Defines the contract for spreadsheet import and export back ends that work on Open XML
' WorkbookPart and WorksheetPart objects. Implementers report progress through three events and
' expose a name and two Boolean flags. Each language-list getter returns the same list type that
' the matching import method takes as LanguageList.
Imports DocumentFormat.OpenXml.Packaging
Interface ifSpreadsheet

    ReadOnly Property MultipleWorksheet As Boolean
    ReadOnly Property MultipleProject As Boolean

    Event ProgressText(Text As String)
    Event ProgressInit(Value As Integer, Max As Integer)
    Event ProgressValue(Value As Integer)

    ReadOnly Property Name As String

    'Subs for Excel , XML
    Function CheckWorksheetFormat(Book As WorkbookPart, ByVal Sheet As WorksheetPart) As Boolean
    Function GetLanguagesFromWorksheet(MLProject As clsProject, Book As WorkbookPart, Sheet As WorksheetPart) As List(Of clsImportLangListItem)
    ''' <summary>
    ''' LangAdded and OrigIDsForProject are ByRef so the implementation can hand results back. The
    ''' multi-dictionary lets one string key map to several integer IDs.
    ''' </summary>
    Sub ImportFromWorksheet(MLProject As clsProject, Book As WorkbookPart, Sheet As WorksheetPart, UpdateStatusOfAllTexts As Boolean, UseEscapeSequences As Boolean, LanguageList As List(Of clsImportLangListItem), ByRef LangAdded As Boolean, ByRef OrigIDsForProject As Wintellect.PowerCollections.OrderedMultiDictionary(Of String, Integer))
    Function ExportToWorksheet(MLProject As clsProject, DestinationFile As String, WorksheetName As String, UseResourceFallback As Boolean, OnlySelectedStatus As Boolean, UseBackgroundColour As Boolean, UseEscapeSequences As Boolean, ExportNonSelectedTexts As Boolean) As Boolean
    ''' <summary>
    ''' Writes into a worksheet part the caller already holds and returns nothing, whereas
    ''' ExportToWorksheet takes a file name and returns a Boolean.
    ''' </summary>
    Sub ExportToOpenWorkbook(MLProject As clsProject, ByVal ExlSheet As WorksheetPart, UseResourceFallback As Boolean, OnlySelectedStatus As Boolean, UseBackgroundColour As Boolean, UseEscapeSequences As Boolean)

    'Subs for Excel only
    Function CheckWorkbookFormat(ByVal Book As WorkbookPart, ByVal Sheet As WorksheetPart) As Boolean
    Function GetLanguagesFromWorkbook(MLProject As clsProject, Book As WorkbookPart) As List(Of clsImportLangListItem)
    Sub ImportFromWorkbook(MLProject As clsProject, Book As WorkbookPart, UpdateStatusOfAllTexts As Boolean, UseEscapeSequences As Boolean, LanguageList As List(Of clsImportLangListItem), ByRef LangAdded As Boolean, ByRef OrigIDsForProject As Wintellect.PowerCollections.OrderedMultiDictionary(Of String, Integer))

End Interface
