''' <summary>
''' Three behaviours, 0 to 2, from ShowDialogForAnyStatus to
''' MultipleUsageOnlyIfNoPreviousTranslation.
''' </summary>
Enum enumMultipleUsageBehaviour
    ShowDialogForAnyStatus
    MultipleUsageAlwaysForGlobalOrOnline
    MultipleUsageOnlyIfNoPreviousTranslation
End Enum
