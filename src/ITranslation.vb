''' <summary>
''' Read-only translation: an ID, an IETF tag, the text, and a status from the nested enum, whose
''' values run from tsUnknown (0) to tsOutOfDate (7).
''' </summary>
Interface ITranslation
    ReadOnly Property ID() As Integer
    ReadOnly Property IetfTag() As String
    ReadOnly Property Text() As String
    ReadOnly Property Status() As enumTranslationStatus

    Enum enumTranslationStatus
        tsUnknown
        tsOriginalText
        tsEdited
        tsGlobalDatabase
        tsExcelImport
        tsOnlineTranslation
        tsImportedLocalization
        tsOutOfDate
    End Enum

End Interface
