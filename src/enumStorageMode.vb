''' <summary>
''' The format a project store (MdbTranslationStore) is kept in: an Access database, read and
''' written through its table adapters, or an XML file. Adapters and ModeMdb are the names some
''' parts of the store use for the Access database.
''' </summary>
Friend Enum enumStorageMode As Integer
    AccessDatabase = 0
    XML = 1
    Adapters = AccessDatabase
    ModeMdb = AccessDatabase
End Enum
