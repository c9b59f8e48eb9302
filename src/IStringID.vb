''' <summary>
''' A string ID number with its comment and resource name, all read-only.
''' </summary>
Interface IStringID
    ReadOnly Property ID() As Integer
    ReadOnly Property Comment() As String
    ReadOnly Property ResourceName() As String
End Interface
