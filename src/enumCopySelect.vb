''' <summary>
''' Five copy choices, numbered 0 to 4 in declared order.
''' </summary>
Enum enumCopySelect
    ctCurrentText
    ctSelectedLang
    ctResources
    ctAllLanguages
    ctCopyToPreview
End Enum
