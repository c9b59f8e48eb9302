''' <summary>
''' Four action kinds, numbered 0 to 3 in declared order.
''' </summary>
Public Enum enumActionType
    atOpenDesignerForPit
    atSetDesignerLanguage
    atSaveConditional
    atIncrementProgress
End Enum
