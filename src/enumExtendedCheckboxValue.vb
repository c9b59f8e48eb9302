''' <summary>
''' Bit values: Checked &amp;H11 is MaskEnabled &amp;H10 plus MaskSelected &amp;H1; Unchecked equals
''' MaskEnabled, and AlwaysBlank &amp;H100 lies outside both masks.
''' </summary>
Public Enum enumExtendedCheckboxValue
    Checked = &H11
    Unchecked = &H10
    AlwaysTrue = &H1
    AlwaysFalse = &H0
    AlwaysBlank = &H100
    MaskEnabled = &H10
    MaskSelected = &H1
End Enum
