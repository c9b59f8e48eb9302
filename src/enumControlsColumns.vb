''' <summary>
''' Four column indexes, 0 to 3: name, class name, ID, text.
''' </summary>
Enum enumControlsColumns
    ccName
    ccClassName
    ccId
    ccText
End Enum
