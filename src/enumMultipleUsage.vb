''' <summary>
''' Five multiple-usage choices, numbered 0 to 4, with muCancel last.
''' </summary>
Enum enumMultipleUsage
    muSingleUse
    muEverywhere
    muHereOnly
    muSelectedLocations
    muCancel
End Enum
