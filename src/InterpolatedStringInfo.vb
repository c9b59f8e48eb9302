Imports Wintellect.PowerCollections

''' <summary>
''' One interpolated string ($"...") of a source file: where it stands and its text as written
''' between the quotes.
''' </summary>
Friend Class InterpolatedStringInfo
    Public Sub New(ByVal Text As String, ByVal StartLine As Integer, ByVal StartChar As Integer, ByVal EndLine As Integer, ByVal EndChar As Integer)
        Me.Text = Text
        Me.StartLine = StartLine
        Me.StartChar = StartChar
        Me.EndLine = EndLine
        Me.EndChar = EndChar
    End Sub

    Public ReadOnly Property Text As String
    Public ReadOnly Property StartLine As Integer
    Public ReadOnly Property StartChar As Integer
    Public ReadOnly Property EndLine As Integer
    Public ReadOnly Property EndChar As Integer
End Class

Friend Module modInterpolatedStrings
    ''' <summary>
    ''' The interpolated strings of the document, by the line they start on. Comments are passed
    ''' over; VB and C# rules follow the item's file extension.
    ''' </summary>
    Friend Function GetICDict(ByVal ViewWrapper As TextViewWrapper) As OrderedMultiDictionary(Of Integer, InterpolatedStringInfo)
        Dim Result As New OrderedMultiDictionary(Of Integer, InterpolatedStringInfo)(True)
        Dim IsVB As Boolean = ViewWrapper.ProjectItem.Name.EndsWith(".vb", StringComparison.OrdinalIgnoreCase)
        Dim Buf As New MyCodeBuffer(ViewWrapper, 1, ViewWrapper.LineCount())
        Do While Not Buf.EOF
            Dim Text As String = Nothing
            If IsVB AndAlso (Buf.Peek() = "'"c OrElse (Not Char.IsLetterOrDigit(Buf.Prev) AndAlso Buf.Prev <> "_"c AndAlso Buf.CheckFunctionName("Rem"))) Then
                Buf.GotoEndOfLine()
            ElseIf Not IsVB AndAlso Buf.GetText(2) = "//" Then
                Buf.GotoEndOfLine()
            ElseIf Not IsVB AndAlso Buf.GetText(2) = "/*" Then
                Buf.GotoEndOfComment("*/")
            ElseIf Buf.CheckString("$""") Then
                Text = If(IsVB, Buf.ExtractString(), Buf.ExtractCString())
            ElseIf Not IsVB AndAlso (Buf.CheckString("$@""") OrElse Buf.CheckString("@$""")) Then
                Text = Buf.ExtractVerbatimString()
            ElseIf Buf.CheckNextChar(""""c) Then
                If IsVB Then Buf.ExtractString() Else Buf.ExtractCString()
            ElseIf Not IsVB AndAlso Buf.CheckString("@""") Then
                Buf.ExtractVerbatimString()
            ElseIf Not IsVB AndAlso Buf.Peek() = "'"c Then
                ' A C# character literal such as '"' holds no string.
                If Not (Buf.CheckString("'\""'") OrElse Buf.CheckString("'""'")) Then Buf.Skip()
            Else
                Buf.Skip()
            End If
            If Text IsNot Nothing Then
                Result.Add(Buf.StringStartLine, New InterpolatedStringInfo(Text, Buf.StringStartLine, Buf.StringStartChar, Buf.StringEndLine, Buf.StringEndChar))
            End If
        Loop
        Return Result
    End Function
End Module
