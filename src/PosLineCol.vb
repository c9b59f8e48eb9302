''' <summary>
''' A position in a text buffer: the offset from the start of the buffer together with the
''' 1-based line and column it stands at. A value type, so an unset position reads as offset 0.
''' </summary>
Public Structure PosLineCol
    Public Property AbsoluteOffset As Integer
    Public Property Line As Integer
    Public Property Column As Integer

    Public Sub New(ByVal AbsoluteOffset As Integer, ByVal Line As Integer, ByVal Column As Integer)
        Me.AbsoluteOffset = AbsoluteOffset
        Me.Line = Line
        Me.Column = Column
    End Sub

    ''' <summary>The same position moved Count characters to the right on its line (left if negative).</summary>
    Public Function ShiftRight(ByVal Count As Integer) As PosLineCol
        Return New PosLineCol(AbsoluteOffset + Count, Line, Column + Count)
    End Function
End Structure
