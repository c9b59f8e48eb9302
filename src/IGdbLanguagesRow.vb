''' <summary>
''' One language: ID, name, neutral ID, IETF tag and a Selected flag, plus a column number,
''' preferred font and preferred size, each of which may be null.
''' </summary>
Interface IGdbLanguagesRow
    Property LanguageID() As Integer
    Property LanguageName() As String
    Property NeutralID() As Integer
    Property ColumnNumber() As Integer
    Function IsColumnNumberNull() As Boolean
    Sub SetColumnNumberNull()
    Property PreferredFont() As String
    Function IsPreferredFontNull() As Boolean
    Sub SetPreferredFontNull()
    Property PreferredSize() As Integer
    Function IsPreferredSizeNull() As Boolean
    Sub SetPreferredSizeNull()
    Property IetfLanguageTag() As String

    Property Selected() As Boolean
End Interface
