''' <summary>
''' One language text of a string ID, with a nullable accelerator position and a preferred flag; it
''' links to its string-ID, language and neutral-text rows, exposes TextWithAccelerator, and removes
''' itself through DeleteMe.
''' </summary>
Interface IGdbGeneralTextsRow
    Property TextID() As Integer
    Property StringID() As Integer
    Property LanguageID() As Integer
    Property LanguageText() As String
    Property AcceleratorPosition() As Integer
    Function IsAcceleratorPositionNull() As Boolean
    Sub SetAcceleratorPositionNull()
    Property PreferredTranslation() As Boolean
    Property GeneralIdsRow() As IGdbGeneralIdsRow
    Property LanguagesRow() As IGdbLanguagesRow
    Property GeneralTextsNeutralRow() As IGdbGeneralTextsNeutralRow

    ReadOnly Property TextWithAccelerator() As String
    Sub DeleteMe()
End Interface
