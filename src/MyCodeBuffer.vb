Imports EnvDTE
Imports System.Text.RegularExpressions

''' <summary>
''' The text that clsSourceParser scans, with a cursor. Lines and offsets are counted from 1 as in
''' EnvDTE, starting at the line and column the text was taken from, so positions found here can be
''' used with edit points. A line break (CR, LF or CR LF) is one step of the cursor. The Check...
''' functions consume what they match and leave the cursor alone otherwise. The Extract...String
''' functions are called with the opening quote already consumed; they record the text's span in
''' StringStart/StringEnd (the end is the position of the closing quote) and leave the cursor
''' behind the closing quote.
''' </summary>
Friend Class MyCodeBuffer
    Private mText As String
    Private mPos As Integer = 0
    Private mFirstLine As Integer
    Private mFirstColumn As Integer
    ' Buffer offsets at which the lines start; element 0 is 0.
    Private mLineStarts As New List(Of Integer)
    ' Line (index into mLineStarts) whose end lies in a VB comment, see GotoEndOfLineVB.
    Private mCommentLineIndex As Integer = -1

    Private mStringStartLine As Integer
    Private mStringStartChar As Integer
    Private mStringEndLine As Integer
    Private mStringEndChar As Integer

#Region "Constructors"
    ''' <summary>
    ''' Text taken from a document at Line and Column.
    ''' </summary>
    Public Sub New(ByVal Text As String, ByVal Line As Integer, ByVal Column As Integer)
        Init(Text, Line, Column)
    End Sub

    ''' <summary>
    ''' The lines StartLine to EndLine (inclusive) of the document.
    ''' </summary>
    Public Sub New(ByVal ViewWrapper As TextViewWrapper, ByVal StartLine As Integer, ByVal EndLine As Integer)
        Me.New(ViewWrapper.StartEditPoint, StartLine, EndLine)
    End Sub

    ''' <summary>
    ''' The lines StartLine to EndLine (inclusive) of the document ep belongs to.
    ''' </summary>
    Public Sub New(ByVal ep As EditPoint, ByVal StartLine As Integer, ByVal EndLine As Integer)
        Dim p1 As EditPoint = ep.CreateEditPoint()
        p1.MoveToLineAndOffset(StartLine, 1)
        Dim p2 As EditPoint = ep.CreateEditPoint()
        p2.MoveToLineAndOffset(EndLine, 1)
        p2.EndOfLine()
        Init(p1.GetText(p2), StartLine, 1)
    End Sub

    ''' <summary>
    ''' The whole text of a file: from its open document, else from disk.
    ''' </summary>
    Public Sub New(ByVal cf As clsFile)
        Init(GetFullText(cf), 1, 1)
    End Sub

    Private Sub Init(ByVal Text As String, ByVal Line As Integer, ByVal Column As Integer)
        If Text Is Nothing Then Text = ""
        mText = Text
        mFirstLine = Line
        mFirstColumn = Column
        mLineStarts.Add(0)
        Dim i As Integer = 0
        Do While i < mText.Length
            Dim c As Char = mText(i)
            If c = ControlChars.Cr AndAlso i + 1 < mText.Length AndAlso mText(i + 1) = ControlChars.Lf Then
                i += 2
                mLineStarts.Add(i)
            ElseIf c = ControlChars.Cr OrElse c = ControlChars.Lf Then
                i += 1
                mLineStarts.Add(i)
            Else
                i += 1
            End If
        Loop
    End Sub
#End Region

#Region "Position"
    Private Function LineIndexOf(ByVal Offset As Integer) As Integer
        Dim lo As Integer = 0, hi As Integer = mLineStarts.Count - 1
        Do While lo < hi
            Dim mid As Integer = (lo + hi + 1) \ 2
            If mLineStarts(mid) <= Offset Then lo = mid Else hi = mid - 1
        Loop
        Return lo
    End Function

    Private Function LineOf(ByVal Offset As Integer) As Integer
        Return mFirstLine + LineIndexOf(Offset)
    End Function

    Private Function ColumnOf(ByVal Offset As Integer) As Integer
        Dim idx As Integer = LineIndexOf(Offset)
        Return Offset - mLineStarts(idx) + If(idx = 0, mFirstColumn, 1)
    End Function

    Public ReadOnly Property LineNumber() As Integer
        Get
            Return LineOf(mPos)
        End Get
    End Property

    Public ReadOnly Property LineOffset() As Integer
        Get
            Return ColumnOf(mPos)
        End Get
    End Property

    Public ReadOnly Property BufferOffset() As Integer
        Get
            Return mPos
        End Get
    End Property

    Public ReadOnly Property StringStartLine() As Integer
        Get
            Return mStringStartLine
        End Get
    End Property

    Public ReadOnly Property StringStartChar() As Integer
        Get
            Return mStringStartChar
        End Get
    End Property

    Public ReadOnly Property StringEndLine() As Integer
        Get
            Return mStringEndLine
        End Get
    End Property

    Public ReadOnly Property StringEndChar() As Integer
        Get
            Return mStringEndChar
        End Get
    End Property

    Public ReadOnly Property EOF() As Boolean
        Get
            Return mPos >= mText.Length
        End Get
    End Property

    ''' <summary>
    ''' At a line break or at the end of the text.
    ''' </summary>
    Public ReadOnly Property EOL() As Boolean
        Get
            Return EOF OrElse IsLineBreak(mText(mPos))
        End Get
    End Property

    ''' <summary>
    ''' At the end of a VB line that is not continued by " _" (a comment's end never continues).
    ''' </summary>
    Public ReadOnly Property EOLVB() As Boolean
        Get
            If Not EOL Then Return False
            If EOF Then Return True
            Dim idx As Integer = LineIndexOf(mPos)
            If idx = mCommentLineIndex Then Return True
            Dim LineText As String = mText.Substring(mLineStarts(idx), mPos - mLineStarts(idx)).TrimEnd()
            If LineText = "_" Then Return False
            Return Not (LineText.EndsWith("_") AndAlso Char.IsWhiteSpace(LineText(LineText.Length - 2)))
        End Get
    End Property

    Private Shared Function IsLineBreak(ByVal c As Char) As Boolean
        Return c = ControlChars.Cr OrElse c = ControlChars.Lf
    End Function

    Private Shared Function IsIdentifierChar(ByVal c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c
    End Function
#End Region

#Region "Moving"
    ''' <summary>
    ''' The character at the cursor, or ChrW(0) at the end.
    ''' </summary>
    Public Function Peek() As Char
        If EOF Then Return ChrW(0)
        Return mText(mPos)
    End Function

    ''' <summary>
    ''' The character before the cursor, or ChrW(0) at the start.
    ''' </summary>
    Public Function Prev() As Char
        If mPos = 0 Then Return ChrW(0)
        Return mText(mPos - 1)
    End Function

    ''' <summary>
    ''' One character; a CR LF pair counts as one.
    ''' </summary>
    Public Sub Skip()
        If EOF Then Exit Sub
        If mText(mPos) = ControlChars.Cr AndAlso mPos + 1 < mText.Length AndAlso mText(mPos + 1) = ControlChars.Lf Then
            mPos += 2
        Else
            mPos += 1
        End If
    End Sub

    Public Sub SkipN(ByVal Count As Integer)
        For i As Integer = 1 To Count
            Skip()
        Next
    End Sub

    ''' <summary>
    ''' Blanks and tabs up to the end of the line; the line break itself stays.
    ''' </summary>
    Public Sub SkipWhiteSpace()
        Do While Not EOF AndAlso Char.IsWhiteSpace(mText(mPos)) AndAlso Not IsLineBreak(mText(mPos))
            mPos += 1
        Loop
    End Sub

    ''' <summary>
    ''' Letters, digits and underscores.
    ''' </summary>
    Public Sub SkipAlNum()
        Do While Not EOF AndAlso IsIdentifierChar(mText(mPos))
            mPos += 1
        Loop
    End Sub

    Public Sub SkipToBufferOffset(ByVal Offset As Integer)
        mPos = Math.Max(0, Math.Min(Offset, mText.Length))
    End Sub

    ''' <summary>
    ''' To the line break (not consumed) or the end.
    ''' </summary>
    Public Sub GotoEndOfLine()
        Do While Not EOL
            mPos += 1
        Loop
    End Sub

    ''' <summary>
    ''' To the end of the VB statement: lines continued with " _" are passed over. Called at a '
    ''' comment, only the rest of this line is passed over.
    ''' </summary>
    Public Sub GotoEndOfLineVB()
        If Peek() = "'"c Then
            GotoEndOfLine()
            mCommentLineIndex = LineIndexOf(mPos)
            Exit Sub
        End If
        GotoEndOfLine()
        Do While Not EOF AndAlso Not EOLVB
            Skip()
            GotoEndOfLine()
        Loop
    End Sub

    ''' <summary>
    ''' Behind the next EndOfComment (the cursor is at the comment's opening), or to the end.
    ''' </summary>
    Public Sub GotoEndOfComment(ByVal EndOfComment As String)
        Dim idx As Integer = mText.IndexOf(EndOfComment, Math.Min(mPos + 2, mText.Length), StringComparison.Ordinal)
        If idx < 0 Then
            mPos = mText.Length
        Else
            mPos = idx + EndOfComment.Length
        End If
    End Sub
#End Region

#Region "Reading"
    ''' <summary>
    ''' The next Count characters (fewer at the end), without moving.
    ''' </summary>
    Public Function GetText(ByVal Count As Integer) As String
        Return mText.Substring(mPos, Math.Min(Count, mText.Length - mPos))
    End Function

    ''' <summary>
    ''' The text from buffer offset StartOffset to the cursor.
    ''' </summary>
    Public Function GetSubString(ByVal StartOffset As Integer) As String
        Return mText.Substring(StartOffset, mPos - StartOffset)
    End Function

    Public Function CheckNextChar(ByVal c As Char) As Boolean
        If Not EOF AndAlso mText(mPos) = c Then
            mPos += 1
            Return True
        End If
        Return False
    End Function

    Public Function CheckString(ByVal s As String) As Boolean
        If mPos + s.Length <= mText.Length AndAlso String.CompareOrdinal(mText, mPos, s, 0, s.Length) = 0 Then
            mPos += s.Length
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' A keyword or function name (any case) that is not the start of a longer identifier; it is
    ''' consumed with the blanks after it.
    ''' </summary>
    Public Function CheckFunctionName(ByVal Name As String) As Boolean
        If mPos + Name.Length > mText.Length Then Return False
        If String.Compare(mText, mPos, Name, 0, Name.Length, StringComparison.OrdinalIgnoreCase) <> 0 Then Return False
        Dim After As Integer = mPos + Name.Length
        If After < mText.Length AndAlso IsIdentifierChar(mText(After)) Then Return False
        mPos = After
        SkipWhiteSpace()
        Return True
    End Function

    ''' <summary>
    ''' The index (0 to 2) of the first of the strings that stands between the cursor and the end
    ''' of the line, else -1.
    ''' </summary>
    Public Function IsOneOfTheseStringsOnLine(ByVal s0 As String, ByVal s1 As String, ByVal s2 As String) As Integer
        Dim LineEnd As Integer = mPos
        Do While LineEnd < mText.Length AndAlso Not IsLineBreak(mText(LineEnd))
            LineEnd += 1
        Loop
        Dim Rest As String = mText.Substring(mPos, LineEnd - mPos)
        Dim Candidates() As String = {s0, s1, s2}
        For i As Integer = 0 To 2
            If Not String.IsNullOrEmpty(Candidates(i)) AndAlso Rest.IndexOf(Candidates(i), StringComparison.Ordinal) >= 0 Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Function ContainsTextInLeft(ByVal Text As String, ByVal Length As Integer) As Boolean
        Return mText.IndexOf(Text, 0, Math.Min(Length, mText.Length), StringComparison.Ordinal) >= 0
    End Function

    ''' <summary>
    ''' Matches Regex at the cursor (a ^ in it anchors there); group indexes are buffer offsets.
    ''' The cursor does not move.
    ''' </summary>
    Public Function MatchRegEx(ByVal Regex As Regex) As Match
        Return Regex.Match(mText, mPos, mText.Length - mPos)
    End Function

    ''' <summary>
    ''' An optional minus sign and digits; -1 when there are none.
    ''' </summary>
    Public Function ExtractInteger() As Integer
        Dim Start As Integer = mPos
        If Peek() = "-"c Then mPos += 1
        Dim DigitsStart As Integer = mPos
        Do While Not EOF AndAlso Char.IsDigit(mText(mPos))
            mPos += 1
        Loop
        If mPos = DigitsStart Then
            mPos = Start
            Return -1
        End If
        Return Integer.Parse(mText.Substring(Start, mPos - Start), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' An identifier (letters, digits, underscores) after optional blanks.
    ''' </summary>
    Public Function ExtractAlphaNumericToken() As String
        SkipWhiteSpace()
        Dim Start As Integer = mPos
        SkipAlNum()
        Return mText.Substring(Start, mPos - Start)
    End Function

    ''' <summary>
    ''' A dotted name such as a namespace, after optional blanks.
    ''' </summary>
    Public Function ExtractAlphaNumericDotToken() As String
        SkipWhiteSpace()
        Dim Start As Integer = mPos
        Do While Not EOF AndAlso (IsIdentifierChar(mText(mPos)) OrElse mText(mPos) = "."c)
            mPos += 1
        Loop
        Return mText.Substring(Start, mPos - Start)
    End Function

    ''' <summary>
    ''' Finds an ml_ attribute's string ID written before the literal just extracted, as in
    ''' ml_Description(12, "text"): the integer, its line, column and buffer offset.
    ''' </summary>
    Public Function GetPrecedingIntegerParameter(ByRef StringID As Integer, ByRef Line As Integer, ByRef LineOffset As Integer, ByRef Offset As Integer) As Boolean
        ' The opening quote is one before the text's start.
        Dim i As Integer = OffsetOf(mStringStartLine, mStringStartChar) - 2
        Do While i >= 0 AndAlso Char.IsWhiteSpace(mText(i))
            i -= 1
        Loop
        If i < 0 OrElse mText(i) <> ","c Then Return False
        i -= 1
        Do While i >= 0 AndAlso Char.IsWhiteSpace(mText(i))
            i -= 1
        Loop
        Dim EndDigits As Integer = i + 1
        Do While i >= 0 AndAlso Char.IsDigit(mText(i))
            i -= 1
        Loop
        If i >= 0 AndAlso mText(i) = "-"c Then i -= 1
        Dim Start As Integer = i + 1
        If Start >= EndDigits OrElse Not Integer.TryParse(mText.Substring(Start, EndDigits - Start), StringID) Then Return False
        Line = LineOf(Start)
        LineOffset = ColumnOf(Start)
        Offset = Start
        Return True
    End Function

    Private Function OffsetOf(ByVal Line As Integer, ByVal Column As Integer) As Integer
        Dim idx As Integer = Line - mFirstLine
        Return mLineStarts(idx) + Column - If(idx = 0, mFirstColumn, 1)
    End Function
#End Region

#Region "Strings"
    Private Sub MarkStringStart()
        mStringStartLine = LineNumber
        mStringStartChar = LineOffset
    End Sub

    Private Function FinishString(ByVal Start As Integer, ByVal Closed As Boolean) As String
        mStringEndLine = LineNumber
        mStringEndChar = LineOffset
        Dim Text As String = mText.Substring(Start, mPos - Start)
        If Closed Then mPos += 1
        Return Text
    End Function

    ''' <summary>
    ''' True when the literal whose opening quote was just consumed carries a $ prefix ($", $@"
    ''' or @$").
    ''' </summary>
    Private Function IsInterpolated() As Boolean
        Dim q As Integer = mPos - 1
        If q >= 1 AndAlso mText(q - 1) = "$"c Then Return True
        If q >= 2 AndAlso mText(q - 1) = "@"c AndAlso mText(q - 2) = "$"c Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Passes over an interpolation hole {...} from its opening brace to behind the closing one;
    ''' strings inside it may hold braces and quotes.
    ''' </summary>
    Private Sub SkipInterpolationHole(ByVal VBStrings As Boolean)
        Dim Depth As Integer = 0
        Do While Not EOF
            Dim c As Char = mText(mPos)
            If c = "{"c Then
                Depth += 1
                mPos += 1
            ElseIf c = "}"c Then
                Depth -= 1
                mPos += 1
                If Depth = 0 Then Exit Do
            ElseIf c = """"c Then
                mPos += 1
                If VBStrings Then SkipVBString() Else SkipCString()
            ElseIf IsLineBreak(c) AndAlso Not VBStrings Then
                Exit Do
            Else
                mPos += 1
            End If
        Loop
    End Sub

    Private Sub SkipCString()
        Dim Interpolated As Boolean = IsInterpolated()
        Do While Not EOL
            Dim c As Char = mText(mPos)
            If c = "\"c Then
                mPos += 2
            ElseIf c = """"c Then
                mPos += 1
                Exit Do
            ElseIf Interpolated AndAlso c = "{"c Then
                If GetText(2) = "{{" Then mPos += 2 Else SkipInterpolationHole(False)
            Else
                mPos += 1
            End If
        Loop
        mPos = Math.Min(mPos, mText.Length)
    End Sub

    Private Sub SkipVBString()
        Dim Interpolated As Boolean = IsInterpolated()
        Do While Not EOL
            Dim c As Char = mText(mPos)
            If c = """"c Then
                If GetText(2) = """""" Then
                    mPos += 2
                Else
                    mPos += 1
                    Exit Do
                End If
            ElseIf Interpolated AndAlso c = "{"c Then
                If GetText(2) = "{{" Then mPos += 2 Else SkipInterpolationHole(True)
            Else
                mPos += 1
            End If
        Loop
    End Sub

    ''' <summary>
    ''' A C, C++ or C# literal: backslash escapes stay as written; it ends at the closing quote or
    ''' at the end of the line. In an interpolated literal the holes {...} are passed over whole.
    ''' </summary>
    Public Function ExtractCString() As String
        MarkStringStart()
        Dim Start As Integer = mPos
        Dim Interpolated As Boolean = IsInterpolated()
        Do While Not EOL
            Dim c As Char = mText(mPos)
            If c = "\"c Then
                mPos = Math.Min(mPos + 2, mText.Length)
                If IsLineBreak(mText(mPos - 1)) Then mPos -= 1
            ElseIf c = """"c Then
                Return FinishString(Start, True)
            ElseIf Interpolated AndAlso c = "{"c Then
                If GetText(2) = "{{" Then mPos += 2 Else SkipInterpolationHole(False)
            Else
                mPos += 1
            End If
        Loop
        Return FinishString(Start, False)
    End Function

    ''' <summary>
    ''' A VB literal: "" stands for a quote and stays as written. In an interpolated literal the
    ''' holes {...} are passed over whole.
    ''' </summary>
    Public Function ExtractString() As String
        MarkStringStart()
        Dim Start As Integer = mPos
        Dim Interpolated As Boolean = IsInterpolated()
        Do While Not EOL
            Dim c As Char = mText(mPos)
            If c = """"c Then
                If GetText(2) = """""" Then
                    mPos += 2
                Else
                    Return FinishString(Start, True)
                End If
            ElseIf Interpolated AndAlso c = "{"c Then
                If GetText(2) = "{{" Then mPos += 2 Else SkipInterpolationHole(True)
            Else
                mPos += 1
            End If
        Loop
        Return FinishString(Start, False)
    End Function

    ''' <summary>
    ''' A C# verbatim literal @"...": "" stands for a quote, line breaks belong to the text.
    ''' </summary>
    Public Function ExtractVerbatimString() As String
        MarkStringStart()
        Dim Start As Integer = mPos
        Dim Interpolated As Boolean = IsInterpolated()
        Do While Not EOF
            Dim c As Char = mText(mPos)
            If c = """"c Then
                If GetText(2) = """""" Then
                    mPos += 2
                Else
                    Return FinishString(Start, True)
                End If
            ElseIf Interpolated AndAlso c = "{"c Then
                If GetText(2) = "{{" Then mPos += 2 Else SkipInterpolationHole(False)
            Else
                mPos += 1
            End If
        Loop
        Return FinishString(Start, False)
    End Function

    ''' <summary>
    ''' A JavaScript literal delimited by QuoteChar (" or '), with backslash escapes.
    ''' </summary>
    Public Function ExtractJavaScriptString(ByVal QuoteChar As Char) As String
        MarkStringStart()
        Dim Start As Integer = mPos
        Do While Not EOL
            Dim c As Char = mText(mPos)
            If c = "\"c Then
                mPos = Math.Min(mPos + 2, mText.Length)
                If IsLineBreak(mText(mPos - 1)) Then mPos -= 1
            ElseIf c = QuoteChar Then
                Return FinishString(Start, True)
            Else
                mPos += 1
            End If
        Loop
        Return FinishString(Start, False)
    End Function
#End Region
End Class
