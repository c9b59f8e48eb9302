''' <summary>
''' One string ID with an original language that may be null, linked to a language row and a
''' neutral-text row.
''' </summary>
Interface IGdbGeneralIdsRow
    Property StringID() As Integer
    Property OriginalLanguage() As Integer
    Function IsOriginalLanguageNull() As Boolean
    Sub SetOriginalLanguageNull()
    Property LanguagesRow() As IGdbLanguagesRow
    Property GeneralTextsNeutralRow() As IGdbGeneralTextsNeutralRow

End Interface
