''' <summary>
''' Text matching modes: full string 0, partial string 1, starts-with 2.
''' </summary>
Enum enumMatchMode
    FullString
    PartialString
    StartsWith
End Enum
