' Records a named function span by first and last line, comparable by name, and groups per project
' item a set of such spans with an integer-keyed string map.
Imports Wintellect.PowerCollections


Friend Class BlockedFunction
    Implements IComparable
    Public Name As String
    Public FirstLine As Integer
    Public LastLine As Integer

    Sub New(ByVal NameParam As String, ByVal FirstLineParam As Integer, ByVal LastLineParam As Integer)
        Me.Name = NameParam
        Me.FirstLine = FirstLineParam
        Me.LastLine = LastLineParam
    End Sub

    ''' <summary>
    ''' Orders by Name alone; line ranges are ignored, and a non-BlockedFunction argument makes
    ''' DirectCast throw.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

        Dim Item2 As BlockedFunction = DirectCast(obj, BlockedFunction)
        ' using the CompareTo method of string class
        Return Me.Name.CompareTo(Item2.Name)
    End Function

End Class

    Friend Class FunctionsInProjectItem
        Public Blocked As New [Set](Of BlockedFunction)

        Public Functions As New Wintellect.PowerCollections.OrderedDictionary(Of Integer, String)

    End Class
