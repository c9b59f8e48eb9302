' Enumerable table of text rows, each holding one text of a string ID in one language, found by
' position, Select filter or TextID, with a read-only MaxTextLength.
Imports System.Collections

Interface IGdbGeneralTexts
    Inherits IEnumerable

    ReadOnly Property Count() As Integer
    Default ReadOnly Property Item(ByVal index As Integer) As IGdbGeneralTextsRow
    ReadOnly Property Rows() As Data.DataRowCollection
    Sub Clear()
    Function [Select](ByVal filterExpression As String) As IGdbGeneralTextsRow()
    ''' <summary>
    ''' The new row takes parent string-ID and language rows rather than raw IDs, plus the text, its
    ''' accelerator position and a preferred flag.
    ''' </summary>
    Function AddGeneralTextsRow(ByVal parentGeneralIdsRow As IGdbGeneralIdsRow, ByVal parentLanguagesRow As IGdbLanguagesRow, ByVal LanguageText As String, ByVal AcceleratorPosition As Integer, ByVal PreferredTranslation As Boolean) As IGdbGeneralTextsRow

    Function FindByTextID(ByVal TextID As Integer) As IGdbGeneralTextsRow

    ReadOnly Property MaxTextLength() As Integer

End Interface
