''' <summary>
''' The format a project store (MdbTranslationStore) is kept in: an Access database, read and
''' written through its table adapters, or an XML file.
''' </summary>
Friend Enum enumStorageMode As Integer
    AccessDatabase = 0
    XML = 1
End Enum
