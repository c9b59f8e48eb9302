''' <summary>
''' Which string IDs of one translation store are in use: the store, the projects that share it,
''' and one flag per string ID (index 0 to the store's MaxStringID).
''' </summary>
Friend Class UsedIDsInStore
    Friend TransStore As ITranslationStore
    Friend ProjectList As List(Of clsProject)
    Friend UsedIDs() As Boolean
End Class
