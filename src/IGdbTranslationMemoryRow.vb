''' <summary>
''' Read-only pairing of one word with a text and string ID, naming an old and a new language by ID
''' and by name; the original and target texts may each be null.
''' </summary>
Interface IGdbTranslationMemoryRow

    ReadOnly Property TextID() As Integer
    ReadOnly Property StringID() As Integer
    ReadOnly Property WordID() As Integer
    ReadOnly Property WordText() As String
    ReadOnly Property NewLanguageID() As Integer
    ReadOnly Property OldLanguageID() As Integer
    ReadOnly Property NewLanguageName() As String
    ReadOnly Property OldLanguageName() As String
    ReadOnly Property OriginalText() As String
    Function IsOriginalTextNull() As Boolean
    ReadOnly Property TargetText() As String
    Function IsTargetTextNull() As Boolean
End Interface
