''' <summary>
''' Four filter actions, 0 to 3: hide, show, select, deselect.
''' </summary>
Enum enumFilterAction
    faHide
    faShow
    faSelect
    faDeselect
End Enum
