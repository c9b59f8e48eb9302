''' <summary>
''' One text with its text, string, language and neutral IDs, an accelerator position that may be
''' null, a preferred flag, and a read-only TextWithAccelerator.
''' </summary>
Interface IGdbGeneralTextsNeutralRow
    Property TextID() As Integer
    Property StringID() As Integer
    Property LanguageID() As Integer
    Property LanguageText() As String
    Property AcceleratorPosition() As Integer
    Function IsAcceleratorPositionNull() As Boolean
    Sub SetAcceleratorPositionNull()
    Property PreferredTranslation() As Boolean
    Property NeutralID() As Integer

    ReadOnly Property TextWithAccelerator() As String
End Interface
