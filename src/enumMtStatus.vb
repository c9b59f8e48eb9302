''' <summary>
''' Five status values, 0 to 4, from check required to option not selected.
''' </summary>
Enum enumMtStatus
    mtCheckRequired
    mtCheckInProgress
    mtNotAvailable
    mtAvailable
    mtOptionNotSelected
End Enum
