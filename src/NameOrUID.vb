''' <summary>
''' Choice between Name, value 0, and UID, value 1.
''' </summary>
Public Enum NameOrUID
    Name
    UID
End Enum
