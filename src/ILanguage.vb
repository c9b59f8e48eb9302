''' <summary>
''' Read-only contract for a language's IETF tag, LCID, name and column number.
''' </summary>
Interface ILanguage
    ReadOnly Property IetfTag() As String
    ReadOnly Property LCID() As Integer
    Overloads ReadOnly Property Name() As String
    ReadOnly Property ColumnNumber() As Integer
End Interface
