''' <summary>
''' hcLocation is 0 and hcText is 3, in declaration order.
''' </summary>
Enum enumHtmlColumns
    hcLocation
    hcTag
    hcId
    hcText
End Enum
