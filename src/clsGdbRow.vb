''' <summary>
''' One row of the global database window: a string ID and its text in each shown language (one
''' cell per IETF tag, holding the preferred text when the language has several).
''' </summary>
Friend Class clsGdbRow

    Private ReadOnly mCells As New Dictionary(Of String, clsGdbCell)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal StringID As Integer)
        Me.StringID = StringID
    End Sub

    Public Property StringID As Integer

    ''' <summary>
    ''' Puts a text of the language into the row. The first text fills the cell; a later one
    ''' replaces it only when it is the preferred translation.
    ''' </summary>
    Public Sub AddTranslation(ByVal IetfTag As String, ByVal Text As String, ByVal Preferred As Boolean, ByVal TextID As Integer)
        Dim Cell As clsGdbCell = Nothing
        If Not mCells.TryGetValue(IetfTag, Cell) Then
            mCells.Add(IetfTag, New clsGdbCell(Text, TextID))
        ElseIf Preferred Then
            Cell.Translation = Text
            Cell.PreferredTextId = TextID
        End If
    End Sub

    ''' <summary>
    ''' The cell of the language, or Nothing when the row has no text in it.
    ''' </summary>
    Public Function Cell(ByVal IetfTag As String) As clsGdbCell
        Dim Result As clsGdbCell = Nothing
        mCells.TryGetValue(IetfTag, Result)
        Return Result
    End Function

    ''' <summary>
    ''' The text in the language, or Nothing when the row has none.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal IetfTag As String) As String
        Get
            Dim C As clsGdbCell = Cell(IetfTag)
            Return If(C Is Nothing, Nothing, C.Translation)
        End Get
    End Property

    Public Sub RemoveIetfTag(ByVal IetfTag As String)
        mCells.Remove(IetfTag)
    End Sub

    Public Sub RemoveAllTexts()
        mCells.Clear()
    End Sub

    ''' <summary>
    ''' True when no language of the row holds a text that is not empty.
    ''' </summary>
    Public ReadOnly Property AllTextsEmpty As Boolean
        Get
            For Each C As clsGdbCell In mCells.Values
                If Not String.IsNullOrEmpty(C.Translation) Then Return False
            Next
            Return True
        End Get
    End Property

End Class

''' <summary>
''' The text of one language in a clsGdbRow and the TextID it is stored under.
''' </summary>
Friend Class clsGdbCell

    Public Sub New(ByVal Translation As String, ByVal PreferredTextId As Integer)
        Me.Translation = Translation
        Me.PreferredTextId = PreferredTextId
    End Sub

    Public Property Translation As String
    Public Property PreferredTextId As Integer

End Class
