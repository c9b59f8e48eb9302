''' <summary>
''' Read-only record of one property of a component: its name, string ID, resource name, and
''' selected and hidden flags; IProjectInfo's setters change it.
''' </summary>
Interface IControlProperty
    ReadOnly Property Component() As String
    ReadOnly Property Name() As String
    ReadOnly Property StringID() As Integer
    ReadOnly Property Selected() As Boolean
    ReadOnly Property ResourceName() As String
    ReadOnly Property Hidden() As Boolean
End Interface
