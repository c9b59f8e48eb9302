' Stands in for Visual Studio's text points (EnvDTE.TextPoint, EditPoint, VirtualPoint) and the
' editor selection (EnvDTE.TextSelection) over a TextBuffer. Lines and character offsets are
' 1-based as Visual Studio gives them; a line break counts as one character. A point keeps its
' place while the buffer is edited before it. Find patterns with vsFindOptionsRegularExpression
' are .NET regular expressions (^ and $ match at line starts and ends).
Imports System.Text.RegularExpressions

Public Class TextPointStandIn
    Implements EnvDTE.EditPoint, EnvDTE.VirtualPoint

    Public ReadOnly Buffer As TextBuffer
    ''' <summary>0-based offset into the buffer's text.</summary>
    Public Pos As Integer

    Public Sub New(buffer As TextBuffer, pos As Integer)
        Me.Buffer = buffer
        Me.Pos = Math.Max(0, Math.Min(pos, buffer.Length))
        buffer.Track(Me)
    End Sub

    ''' <summary>Offset of a point given as a TextPoint of the same buffer.</summary>
    Friend Function PosOf(point As Object) As Integer
        Dim P As TextPointStandIn = TryCast(point, TextPointStandIn)
        If P IsNot Nothing Then Return P.Pos
        Dim TP As EnvDTE.TextPoint = CType(point, EnvDTE.TextPoint)
        Return Buffer.OffsetOf(TP.Line, TP.LineCharOffset)
    End Function

    ''' <summary>The other end of a PointOrCount argument: a point, or a count of characters.</summary>
    Friend Function OtherEnd(pointOrCount As Object) As Integer
        If TypeOf pointOrCount Is EnvDTE.TextPoint Then Return PosOf(pointOrCount)
        Return Math.Max(0, Math.Min(Buffer.Length, Pos + CInt(pointOrCount)))
    End Function

    Private Function Clamp(p As Integer) As Integer
        Return Math.Max(0, Math.Min(p, Buffer.Length))
    End Function

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.EditPoint.DTE, EnvDTE.TextPoint.DTE, EnvDTE.VirtualPoint.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    Public ReadOnly Property Parent As EnvDTE.TextDocument Implements EnvDTE.EditPoint.Parent, EnvDTE.TextPoint.Parent, EnvDTE.VirtualPoint.Parent
        Get
            Return Buffer.TextDocument
        End Get
    End Property
    Public ReadOnly Property Line As Integer Implements EnvDTE.EditPoint.Line, EnvDTE.TextPoint.Line, EnvDTE.VirtualPoint.Line
        Get
            Return Buffer.LineOf(Pos)
        End Get
    End Property
    Public ReadOnly Property LineCharOffset As Integer Implements EnvDTE.EditPoint.LineCharOffset, EnvDTE.TextPoint.LineCharOffset, EnvDTE.VirtualPoint.LineCharOffset
        Get
            Return Pos - Buffer.LineStart(Line) + 1
        End Get
    End Property
    Public ReadOnly Property AbsoluteCharOffset As Integer Implements EnvDTE.EditPoint.AbsoluteCharOffset, EnvDTE.TextPoint.AbsoluteCharOffset, EnvDTE.VirtualPoint.AbsoluteCharOffset
        Get
            Return Pos + 1
        End Get
    End Property
    ''' <summary>
    ''' DisplayColumn is just LineCharOffset here, so a tab counts as one column. Visual Studio
    ''' expands tabs to the editor's tab size when it gives the display column.
    ''' </summary>
    Public ReadOnly Property DisplayColumn As Integer Implements EnvDTE.EditPoint.DisplayColumn, EnvDTE.TextPoint.DisplayColumn, EnvDTE.VirtualPoint.DisplayColumn
        Get
            Return LineCharOffset
        End Get
    End Property
    ''' <summary>
    ''' This stub has no virtual space: VirtualCharOffset and VirtualDisplayColumn both equal
    ''' LineCharOffset. In Visual Studio they can lie past the end of the line when the caret sits
    ''' in virtual space.
    ''' </summary>
    Public ReadOnly Property VirtualCharOffset As Integer Implements EnvDTE.VirtualPoint.VirtualCharOffset
        Get
            Return LineCharOffset
        End Get
    End Property
    Public ReadOnly Property VirtualDisplayColumn As Integer Implements EnvDTE.VirtualPoint.VirtualDisplayColumn
        Get
            Return LineCharOffset
        End Get
    End Property
    Public ReadOnly Property AtEndOfDocument As Boolean Implements EnvDTE.EditPoint.AtEndOfDocument, EnvDTE.TextPoint.AtEndOfDocument, EnvDTE.VirtualPoint.AtEndOfDocument
        Get
            Return Pos >= Buffer.Length
        End Get
    End Property
    Public ReadOnly Property AtStartOfDocument As Boolean Implements EnvDTE.EditPoint.AtStartOfDocument, EnvDTE.TextPoint.AtStartOfDocument, EnvDTE.VirtualPoint.AtStartOfDocument
        Get
            Return Pos = 0
        End Get
    End Property
    Public ReadOnly Property AtEndOfLine As Boolean Implements EnvDTE.EditPoint.AtEndOfLine, EnvDTE.TextPoint.AtEndOfLine, EnvDTE.VirtualPoint.AtEndOfLine
        Get
            Return LineCharOffset > Buffer.LineLength(Line)
        End Get
    End Property
    Public ReadOnly Property AtStartOfLine As Boolean Implements EnvDTE.EditPoint.AtStartOfLine, EnvDTE.TextPoint.AtStartOfLine, EnvDTE.VirtualPoint.AtStartOfLine
        Get
            Return Pos = Buffer.LineStart(Line)
        End Get
    End Property
    Public ReadOnly Property LineLength As Integer Implements EnvDTE.EditPoint.LineLength, EnvDTE.TextPoint.LineLength, EnvDTE.VirtualPoint.LineLength
        Get
            Return Buffer.LineLength(Line)
        End Get
    End Property

    Public Function EqualTo(ByVal [Point] As EnvDTE.TextPoint) As Boolean Implements EnvDTE.EditPoint.EqualTo, EnvDTE.TextPoint.EqualTo, EnvDTE.VirtualPoint.EqualTo
        Return Pos = PosOf(Point)
    End Function
    Public Function LessThan(ByVal [Point] As EnvDTE.TextPoint) As Boolean Implements EnvDTE.EditPoint.LessThan, EnvDTE.TextPoint.LessThan, EnvDTE.VirtualPoint.LessThan
        Return Pos < PosOf(Point)
    End Function
    Public Function GreaterThan(ByVal [Point] As EnvDTE.TextPoint) As Boolean Implements EnvDTE.EditPoint.GreaterThan, EnvDTE.TextPoint.GreaterThan, EnvDTE.VirtualPoint.GreaterThan
        Return Pos > PosOf(Point)
    End Function
    ''' <summary>
    ''' TryToShow scrolls nothing, ignores How and PointOrCount, and always returns True. Visual
    ''' Studio moves the view so that the point shows and reports whether it could.
    ''' </summary>
    Public Function TryToShow(Optional ByVal [How] As EnvDTE.vsPaneShowHow = EnvDTE.vsPaneShowHow.vsPaneShowCentered, Optional ByVal [PointOrCount] As Object = Nothing) As Boolean Implements EnvDTE.EditPoint.TryToShow, EnvDTE.TextPoint.TryToShow, EnvDTE.VirtualPoint.TryToShow
        Return True
    End Function
    Public Function CreateEditPoint() As EnvDTE.EditPoint Implements EnvDTE.EditPoint.CreateEditPoint, EnvDTE.TextPoint.CreateEditPoint, EnvDTE.VirtualPoint.CreateEditPoint
        Return New TextPointStandIn(Buffer, Pos)
    End Function

    Public Sub CharLeft(Optional ByVal [Count] As Integer = 1) Implements EnvDTE.EditPoint.CharLeft
        Pos = Clamp(Pos - Count)
    End Sub
    Public Sub CharRight(Optional ByVal [Count] As Integer = 1) Implements EnvDTE.EditPoint.CharRight
        Pos = Clamp(Pos + Count)
    End Sub
    Public Sub EndOfLine() Implements EnvDTE.EditPoint.EndOfLine
        Dim L As Integer = Line
        Pos = Buffer.LineStart(L) + Buffer.LineLength(L)
    End Sub
    Public Sub StartOfLine() Implements EnvDTE.EditPoint.StartOfLine
        Pos = Buffer.LineStart(Line)
    End Sub
    Public Sub EndOfDocument() Implements EnvDTE.EditPoint.EndOfDocument
        Pos = Buffer.Length
    End Sub
    Public Sub StartOfDocument() Implements EnvDTE.EditPoint.StartOfDocument
        Pos = 0
    End Sub
    Public Sub LineUp(Optional ByVal [Count] As Integer = 1) Implements EnvDTE.EditPoint.LineUp
        Pos = Buffer.OffsetOf(Math.Max(1, Line - Count), LineCharOffset)
    End Sub
    Public Sub LineDown(Optional ByVal [Count] As Integer = 1) Implements EnvDTE.EditPoint.LineDown
        Pos = Buffer.OffsetOf(Math.Min(Buffer.LineCount, Line + Count), LineCharOffset)
    End Sub
    Public Sub MoveToPoint(ByVal [Point] As EnvDTE.TextPoint) Implements EnvDTE.EditPoint.MoveToPoint
        Pos = Clamp(PosOf(Point))
    End Sub
    Public Sub MoveToLineAndOffset(ByVal [Line] As Integer, ByVal [Offset] As Integer) Implements EnvDTE.EditPoint.MoveToLineAndOffset
        If Line < 1 OrElse Line > Buffer.LineCount OrElse Offset < 1 Then Throw New ArgumentException("Line or offset out of range")
        Pos = Buffer.OffsetOf(Line, Offset)
    End Sub
    Public Sub MoveToAbsoluteOffset(ByVal [Offset] As Integer) Implements EnvDTE.EditPoint.MoveToAbsoluteOffset
        Pos = Clamp(Offset - 1)
    End Sub

    Public Sub Insert(ByVal [Text] As String) Implements EnvDTE.EditPoint.Insert
        Buffer.Replace(Pos, Pos, Text, Me)
    End Sub
    Public Function GetText(ByVal [PointOrCount] As Object) As String Implements EnvDTE.EditPoint.GetText
        Return Buffer.GetText(Pos, OtherEnd(PointOrCount))
    End Function
    Public Function GetLines(ByVal [Start] As Integer, ByVal [ExclusiveEnd] As Integer) As String Implements EnvDTE.EditPoint.GetLines
        Dim A As Integer = Buffer.LineStart(Start)
        Dim B As Integer = Buffer.LineStart(ExclusiveEnd - 1) + Buffer.LineLength(ExclusiveEnd - 1)
        Return Buffer.GetText(A, B)
    End Function
    Public Sub Delete(ByVal [PointOrCount] As Object) Implements EnvDTE.EditPoint.Delete
        Buffer.Replace(Pos, OtherEnd(PointOrCount), "")
    End Sub
    ''' <summary>
    ''' Flags is ignored here, and the text goes in exactly as given. In Visual Studio these
    ''' vsEPReplaceTextOptions can keep markers, normalize new lines, convert tabs and spaces or
    ''' autoformat the result.
    ''' </summary>
    Public Sub ReplaceText(ByVal [PointOrCount] As Object, ByVal [Text] As String, ByVal [Flags] As Integer) Implements EnvDTE.EditPoint.ReplaceText
        Buffer.Replace(Pos, OtherEnd(PointOrCount), Text)
    End Sub

    ''' <summary>Indents the lines from this point's line to Point's line by Count levels of four spaces.</summary>
    Public Sub Indent(Optional ByVal [Point] As EnvDTE.TextPoint = Nothing, Optional ByVal [Count] As Integer = 1) Implements EnvDTE.EditPoint.Indent
        ' Each level is always four spaces here. Visual Studio takes the indent size, and the
        ' choice of tabs or spaces, from the editor's settings for the language.
        Dim L1 As Integer = Line
        Dim L2 As Integer = If(Point Is Nothing, L1, Buffer.LineOf(PosOf(Point)))
        For L As Integer = Math.Max(L1, L2) To Math.Min(L1, L2) Step -1
            Dim S As Integer = Buffer.LineStart(L)
            Buffer.Replace(S, S, New String(" "c, 4 * Count), If(Pos = S, Me, Nothing))
        Next
    End Sub
    ''' <summary>Formatting is left as it is (the text stays valid).</summary>
    Public Sub SmartFormat(ByVal [Point] As EnvDTE.TextPoint) Implements EnvDTE.EditPoint.SmartFormat
    End Sub

#Region "Find and replace"

    ''' <summary>The regular expression for a find pattern and vsFindOptions.</summary>
    Friend Shared Function MakeRegex(pattern As String, options As Integer) As Regex
        Dim RO As RegexOptions = RegexOptions.Multiline
        If (options And EnvDTE.vsFindOptions.vsFindOptionsMatchCase) = 0 Then RO = RO Or RegexOptions.IgnoreCase
        If (options And EnvDTE.vsFindOptions.vsFindOptionsBackwards) <> 0 Then RO = RO Or RegexOptions.RightToLeft
        Dim P As String
        ' Only the regular-expression flag changes how the pattern is read. vsFindOptionsWildcards
        ' is not checked, so a wildcard pattern is matched as plain text, where Visual Studio
        ' would expand its wildcards.
        If (options And EnvDTE.vsFindOptions.vsFindOptionsRegularExpression) <> 0 Then
            P = pattern.Replace("\r\n", "\n")
        Else
            P = Regex.Escape(pattern.Replace(vbCrLf, vbLf))
        End If
        If (options And EnvDTE.vsFindOptions.vsFindOptionsMatchWholeWord) <> 0 Then P = "\b(?:" & P & ")\b"
        Return New Regex(P, RO)
    End Function

    ''' <summary>
    ''' Tags is never filled in this stub. In Visual Studio, a regular expression with tagged
    ''' subexpressions returns their ranges through Tags.
    ''' </summary>
    Public Function FindPattern(ByVal [Pattern] As String, Optional ByVal [vsFindOptionsValue] As Integer = 0, Optional ByRef [EndPoint] As EnvDTE.EditPoint = Nothing, Optional ByRef [Tags] As EnvDTE.TextRanges = Nothing) As Boolean Implements EnvDTE.EditPoint.FindPattern
        Dim R As Regex = MakeRegex(Pattern, vsFindOptionsValue)
        Dim From As Integer = If((vsFindOptionsValue And EnvDTE.vsFindOptions.vsFindOptionsFromStart) <> 0, 0, Pos)
        Dim M As Match = R.Match(Buffer.Text, From)
        If Not M.Success Then Return False
        Pos = M.Index
        If EndPoint Is Nothing Then
            EndPoint = New TextPointStandIn(Buffer, M.Index + M.Length)
        Else
            EndPoint.MoveToAbsoluteOffset(M.Index + M.Length + 1)
        End If
        Return True
    End Function

    ''' <summary>Replaces every match between this point and Point; True when something was replaced.</summary>
    Public Function ReplacePattern(ByVal [Point] As EnvDTE.TextPoint, ByVal [Pattern] As String, ByVal [Replace] As String, Optional ByVal [vsFindOptionsValue] As Integer = 0, Optional ByRef [Tags] As EnvDTE.TextRanges = Nothing) As Boolean Implements EnvDTE.EditPoint.ReplacePattern
        ' Tags is left untouched here as well, unlike Visual Studio, which can hand back the
        ' tagged subexpression ranges of the matches.
        Return ReplaceAll(Buffer, Math.Min(Pos, PosOf(Point)), Math.Max(Pos, PosOf(Point)), Pattern, Replace, vsFindOptionsValue)
    End Function

    Friend Shared Function ReplaceAll(buffer As TextBuffer, a As Integer, b As Integer, pattern As String, replacement As String, options As Integer) As Boolean
        Dim R As Regex = MakeRegex(pattern, options And Not EnvDTE.vsFindOptions.vsFindOptionsBackwards)
        Dim IsRegex As Boolean = (options And EnvDTE.vsFindOptions.vsFindOptionsRegularExpression) <> 0
        Dim Matches As New List(Of Match)
        For Each M As Match In R.Matches(buffer.Text.Substring(0, b), a)
            Matches.Add(M)
        Next
        For i As Integer = Matches.Count - 1 To 0 Step -1
            Dim M As Match = Matches(i)
            Dim NewText As String = If(IsRegex, M.Result(replacement), replacement)
            buffer.Replace(M.Index, M.Index + M.Length, NewText)
        Next
        Return Matches.Count > 0
    End Function

#End Region

    ' Members the package does not call:
    Public Sub WordLeft(Optional ByVal [Count] As Integer = 1) Implements EnvDTE.EditPoint.WordLeft
        ' This member and all later ones in this class, CodeElement included, throw
        ' NotImplementedException. Visual Studio carries out the action or returns the value.
        Throw New NotImplementedException()
    End Sub
    Public Sub WordRight(Optional ByVal [Count] As Integer = 1) Implements EnvDTE.EditPoint.WordRight
        Throw New NotImplementedException()
    End Sub
    Public Sub SetBookmark() Implements EnvDTE.EditPoint.SetBookmark
        Throw New NotImplementedException()
    End Sub
    Public Sub ClearBookmark() Implements EnvDTE.EditPoint.ClearBookmark
        Throw New NotImplementedException()
    End Sub
    Public Function NextBookmark() As Boolean Implements EnvDTE.EditPoint.NextBookmark
        Throw New NotImplementedException()
    End Function
    Public Function PreviousBookmark() As Boolean Implements EnvDTE.EditPoint.PreviousBookmark
        Throw New NotImplementedException()
    End Function
    Public Sub PadToColumn(ByVal [Column] As Integer) Implements EnvDTE.EditPoint.PadToColumn
        Throw New NotImplementedException()
    End Sub
    Public Sub InsertFromFile(ByVal [File] As String) Implements EnvDTE.EditPoint.InsertFromFile
        Throw New NotImplementedException()
    End Sub
    Public Sub Copy(ByVal [PointOrCount] As Object, Optional ByVal [Append] As Boolean = False) Implements EnvDTE.EditPoint.Copy
        Throw New NotImplementedException()
    End Sub
    Public Sub Cut(ByVal [PointOrCount] As Object, Optional ByVal [Append] As Boolean = False) Implements EnvDTE.EditPoint.Cut
        Throw New NotImplementedException()
    End Sub
    Public Sub Paste() Implements EnvDTE.EditPoint.Paste
        Throw New NotImplementedException()
    End Sub
    Public Function [ReadOnly](ByVal [PointOrCount] As Object) As Boolean Implements EnvDTE.EditPoint.ReadOnly
        Throw New NotImplementedException()
    End Function
    Public Sub Unindent(Optional ByVal [Point] As EnvDTE.TextPoint = Nothing, Optional ByVal [Count] As Integer = 1) Implements EnvDTE.EditPoint.Unindent
        Throw New NotImplementedException()
    End Sub
    Public Sub OutlineSection(ByVal [PointOrCount] As Object) Implements EnvDTE.EditPoint.OutlineSection
        Throw New NotImplementedException()
    End Sub
    Public Sub ChangeCase(ByVal [PointOrCount] As Object, ByVal [How] As EnvDTE.vsCaseOptions) Implements EnvDTE.EditPoint.ChangeCase
        Throw New NotImplementedException()
    End Sub
    Public Sub DeleteWhitespace(Optional ByVal [Direction] As EnvDTE.vsWhitespaceOptions = EnvDTE.vsWhitespaceOptions.vsWhitespaceOptionsHorizontal) Implements EnvDTE.EditPoint.DeleteWhitespace
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property CodeElement(ByVal [Scope] As EnvDTE.vsCMElement) As EnvDTE.CodeElement Implements EnvDTE.EditPoint.CodeElement, EnvDTE.TextPoint.CodeElement, EnvDTE.VirtualPoint.CodeElement
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

Public Class TextSelectionStandIn
    Implements EnvDTE.TextSelection

    Private ReadOnly Buffer As TextBuffer
    Private ReadOnly Anchor As TextPointStandIn
    Private ReadOnly Active As TextPointStandIn

    Public Sub New(buffer As TextBuffer)
        Me.Buffer = buffer
        Anchor = buffer.PointAt(0)
        Active = buffer.PointAt(0)
    End Sub

    Private Sub MoveActive(pos As Integer, extend As Boolean)
        Active.Pos = Math.Max(0, Math.Min(pos, Buffer.Length))
        If Not extend Then Anchor.Pos = Active.Pos
    End Sub

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.TextSelection.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    Public ReadOnly Property Parent As EnvDTE.TextDocument Implements EnvDTE.TextSelection.Parent
        Get
            Return Buffer.TextDocument
        End Get
    End Property
    Public ReadOnly Property AnchorPoint As EnvDTE.VirtualPoint Implements EnvDTE.TextSelection.AnchorPoint
        Get
            Return Anchor
        End Get
    End Property
    Public ReadOnly Property ActivePoint As EnvDTE.VirtualPoint Implements EnvDTE.TextSelection.ActivePoint
        Get
            Return Active
        End Get
    End Property
    Public ReadOnly Property TopPoint As EnvDTE.VirtualPoint Implements EnvDTE.TextSelection.TopPoint
        Get
            Return If(Anchor.Pos <= Active.Pos, Anchor, Active)
        End Get
    End Property
    Public ReadOnly Property BottomPoint As EnvDTE.VirtualPoint Implements EnvDTE.TextSelection.BottomPoint
        Get
            Return If(Anchor.Pos <= Active.Pos, Active, Anchor)
        End Get
    End Property
    Public ReadOnly Property IsEmpty As Boolean Implements EnvDTE.TextSelection.IsEmpty
        Get
            Return Anchor.Pos = Active.Pos
        End Get
    End Property
    Public ReadOnly Property CurrentLine As Integer Implements EnvDTE.TextSelection.CurrentLine
        Get
            Return Active.Line
        End Get
    End Property
    Public ReadOnly Property CurrentColumn As Integer Implements EnvDTE.TextSelection.CurrentColumn
        Get
            Return Active.LineCharOffset
        End Get
    End Property
    ''' <summary>The selected text; setting it replaces the selection and leaves the caret after it.</summary>
    Public Property Text As String Implements EnvDTE.TextSelection.Text
        Get
            Return Buffer.GetText(Anchor.Pos, Active.Pos)
        End Get
        Set(value As String)
            Buffer.Replace(Anchor.Pos, Active.Pos, value, Active)
            Anchor.Pos = Active.Pos
        End Set
    End Property

    Public Sub CharLeft(Optional ByVal [Extend] As Boolean = False, Optional ByVal [Count] As Integer = 1) Implements EnvDTE.TextSelection.CharLeft
        MoveActive(Active.Pos - Count, Extend)
    End Sub
    Public Sub CharRight(Optional ByVal [Extend] As Boolean = False, Optional ByVal [Count] As Integer = 1) Implements EnvDTE.TextSelection.CharRight
        MoveActive(Active.Pos + Count, Extend)
    End Sub
    Public Sub MoveToPoint(ByVal [Point] As EnvDTE.TextPoint, Optional ByVal [Extend] As Boolean = False) Implements EnvDTE.TextSelection.MoveToPoint
        MoveActive(Active.PosOf(Point), Extend)
    End Sub
    Public Sub MoveToLineAndOffset(ByVal [Line] As Integer, ByVal [Offset] As Integer, Optional ByVal [Extend] As Boolean = False) Implements EnvDTE.TextSelection.MoveToLineAndOffset
        MoveActive(Buffer.OffsetOf(Line, Offset), Extend)
    End Sub
    Public Sub MoveToAbsoluteOffset(ByVal [Offset] As Integer, Optional ByVal [Extend] As Boolean = False) Implements EnvDTE.TextSelection.MoveToAbsoluteOffset
        MoveActive(Offset - 1, Extend)
    End Sub
    Public Sub StartOfDocument(Optional ByVal [Extend] As Boolean = False) Implements EnvDTE.TextSelection.StartOfDocument
        MoveActive(0, Extend)
    End Sub
    Public Sub EndOfDocument(Optional ByVal [Extend] As Boolean = False) Implements EnvDTE.TextSelection.EndOfDocument
        MoveActive(Buffer.Length, Extend)
    End Sub
    Public Sub GotoLine(ByVal [Line] As Integer, Optional ByVal [Select] As Boolean = False) Implements EnvDTE.TextSelection.GotoLine
        MoveActive(Buffer.LineStart(Line), False)
        If [Select] Then MoveActive(Buffer.LineStart(Line) + Buffer.LineLength(Line), True)
    End Sub
    Public Sub Collapse() Implements EnvDTE.TextSelection.Collapse
        Anchor.Pos = Active.Pos
    End Sub
    Public Sub SelectAll() Implements EnvDTE.TextSelection.SelectAll
        Anchor.Pos = 0
        Active.Pos = Buffer.Length
    End Sub
    ''' <summary>
    ''' vsInsertFlagsCollapseToEndValue is ignored: the text always replaces the selection and the
    ''' caret ends after it. Visual Studio honours the vsInsertFlags, for example collapsing to the
    ''' start or keeping the new text selected.
    ''' </summary>
    Public Sub Insert(ByVal [Text] As String, Optional ByVal [vsInsertFlagsCollapseToEndValue] As Integer = 1) Implements EnvDTE.TextSelection.Insert
        Me.Text = Text
    End Sub

    ' Members the package does not call:
    Public Sub ChangeCase(ByVal [How] As EnvDTE.vsCaseOptions) Implements EnvDTE.TextSelection.ChangeCase
        ' As with the edit point, each member from here to the end of the class throws
        ' NotImplementedException, where Visual Studio's selection would carry out the action or
        ' return the value.
        Throw New NotImplementedException()
    End Sub
    Public Sub ClearBookmark() Implements EnvDTE.TextSelection.ClearBookmark
        Throw New NotImplementedException()
    End Sub
    Public Sub OutlineSection() Implements EnvDTE.TextSelection.OutlineSection
        Throw New NotImplementedException()
    End Sub
    Public Sub Copy() Implements EnvDTE.TextSelection.Copy
        Throw New NotImplementedException()
    End Sub
    Public Sub Cut() Implements EnvDTE.TextSelection.Cut
        Throw New NotImplementedException()
    End Sub
    Public Sub Paste() Implements EnvDTE.TextSelection.Paste
        Throw New NotImplementedException()
    End Sub
    Public Sub Delete(Optional ByVal [Count] As Integer = 1) Implements EnvDTE.TextSelection.Delete
        Throw New NotImplementedException()
    End Sub
    Public Sub DeleteLeft(Optional ByVal [Count] As Integer = 1) Implements EnvDTE.TextSelection.DeleteLeft
        Throw New NotImplementedException()
    End Sub
    Public Sub DeleteWhitespace(Optional ByVal [Direction] As EnvDTE.vsWhitespaceOptions = EnvDTE.vsWhitespaceOptions.vsWhitespaceOptionsHorizontal) Implements EnvDTE.TextSelection.DeleteWhitespace
        Throw New NotImplementedException()
    End Sub
    Public Sub EndOfLine(Optional ByVal [Extend] As Boolean = False) Implements EnvDTE.TextSelection.EndOfLine
        Throw New NotImplementedException()
    End Sub
    Public Sub StartOfLine(Optional ByVal [Where] As EnvDTE.vsStartOfLineOptions = EnvDTE.vsStartOfLineOptions.vsStartOfLineOptionsFirstColumn, Optional ByVal [Extend] As Boolean = False) Implements EnvDTE.TextSelection.StartOfLine
        Throw New NotImplementedException()
    End Sub
    Public Function FindPattern(ByVal [Pattern] As String, ByVal [vsFindOptionsValue] As Integer, ByRef [Tags] As EnvDTE.TextRanges) As Boolean Implements EnvDTE.TextSelection.FindPattern
        Throw New NotImplementedException()
    End Function
    Public Function ReplacePattern(ByVal [Pattern] As String, ByVal [Replace] As String, ByVal [vsFindOptionsValue] As Integer, ByRef [Tags] As EnvDTE.TextRanges) As Boolean Implements EnvDTE.TextSelection.ReplacePattern
        Throw New NotImplementedException()
    End Function
    Public Function FindText(ByVal [Pattern] As String, Optional ByVal [vsFindOptionsValue] As Integer = 0) As Boolean Implements EnvDTE.TextSelection.FindText
        Throw New NotImplementedException()
    End Function
    Public Function ReplaceText(ByVal [Pattern] As String, ByVal [Replace] As String, Optional ByVal [vsFindOptionsValue] As Integer = 0) As Boolean Implements EnvDTE.TextSelection.ReplaceText
        Throw New NotImplementedException()
    End Function
    Public Sub Indent(Optional ByVal [Count] As Integer = 1) Implements EnvDTE.TextSelection.Indent
        Throw New NotImplementedException()
    End Sub
    Public Sub Unindent(Optional ByVal [Count] As Integer = 1) Implements EnvDTE.TextSelection.Unindent
        Throw New NotImplementedException()
    End Sub
    Public Sub InsertFromFile(ByVal [File] As String) Implements EnvDTE.TextSelection.InsertFromFile
        Throw New NotImplementedException()
    End Sub
    Public Sub LineDown(Optional ByVal [Extend] As Boolean = False, Optional ByVal [Count] As Integer = 1) Implements EnvDTE.TextSelection.LineDown
        Throw New NotImplementedException()
    End Sub
    Public Sub LineUp(Optional ByVal [Extend] As Boolean = False, Optional ByVal [Count] As Integer = 1) Implements EnvDTE.TextSelection.LineUp
        Throw New NotImplementedException()
    End Sub
    Public Sub NewLine(Optional ByVal [Count] As Integer = 1) Implements EnvDTE.TextSelection.NewLine
        Throw New NotImplementedException()
    End Sub
    Public Sub SetBookmark() Implements EnvDTE.TextSelection.SetBookmark
        Throw New NotImplementedException()
    End Sub
    Public Function NextBookmark() As Boolean Implements EnvDTE.TextSelection.NextBookmark
        Throw New NotImplementedException()
    End Function
    Public Function PreviousBookmark() As Boolean Implements EnvDTE.TextSelection.PreviousBookmark
        Throw New NotImplementedException()
    End Function
    Public Sub PadToColumn(ByVal [Column] As Integer) Implements EnvDTE.TextSelection.PadToColumn
        Throw New NotImplementedException()
    End Sub
    Public Sub SmartFormat() Implements EnvDTE.TextSelection.SmartFormat
        Throw New NotImplementedException()
    End Sub
    Public Sub SelectLine() Implements EnvDTE.TextSelection.SelectLine
        Throw New NotImplementedException()
    End Sub
    Public Sub SwapAnchor() Implements EnvDTE.TextSelection.SwapAnchor
        Throw New NotImplementedException()
    End Sub
    Public Sub Tabify() Implements EnvDTE.TextSelection.Tabify
        Throw New NotImplementedException()
    End Sub
    Public Sub Untabify() Implements EnvDTE.TextSelection.Untabify
        Throw New NotImplementedException()
    End Sub
    Public Sub WordLeft(Optional ByVal [Extend] As Boolean = False, Optional ByVal [Count] As Integer = 1) Implements EnvDTE.TextSelection.WordLeft
        Throw New NotImplementedException()
    End Sub
    Public Sub WordRight(Optional ByVal [Extend] As Boolean = False, Optional ByVal [Count] As Integer = 1) Implements EnvDTE.TextSelection.WordRight
        Throw New NotImplementedException()
    End Sub
    Public Sub Backspace(Optional ByVal [Count] As Integer = 1) Implements EnvDTE.TextSelection.Backspace
        Throw New NotImplementedException()
    End Sub
    Public Sub Cancel() Implements EnvDTE.TextSelection.Cancel
        Throw New NotImplementedException()
    End Sub
    Public Sub DestructiveInsert(ByVal [Text] As String) Implements EnvDTE.TextSelection.DestructiveInsert
        Throw New NotImplementedException()
    End Sub
    Public Sub MoveTo(ByVal [Line] As Integer, ByVal [Column] As Integer, Optional ByVal [Extend] As Boolean = False) Implements EnvDTE.TextSelection.MoveTo
        Throw New NotImplementedException()
    End Sub
    Public Sub MoveToDisplayColumn(ByVal [Line] As Integer, ByVal [Column] As Integer, Optional ByVal [Extend] As Boolean = False) Implements EnvDTE.TextSelection.MoveToDisplayColumn
        Throw New NotImplementedException()
    End Sub
    Public Sub PageUp(Optional ByVal [Extend] As Boolean = False, Optional ByVal [Count] As Integer = 1) Implements EnvDTE.TextSelection.PageUp
        Throw New NotImplementedException()
    End Sub
    Public Sub PageDown(Optional ByVal [Extend] As Boolean = False, Optional ByVal [Count] As Integer = 1) Implements EnvDTE.TextSelection.PageDown
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property AnchorColumn As Integer Implements EnvDTE.TextSelection.AnchorColumn
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property BottomLine As Integer Implements EnvDTE.TextSelection.BottomLine
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property IsActiveEndGreater As Boolean Implements EnvDTE.TextSelection.IsActiveEndGreater
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property TopLine As Integer Implements EnvDTE.TextSelection.TopLine
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property TextPane As EnvDTE.TextPane Implements EnvDTE.TextSelection.TextPane
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Mode As EnvDTE.vsSelectionMode Implements EnvDTE.TextSelection.Mode
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As EnvDTE.vsSelectionMode)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property TextRanges As EnvDTE.TextRanges Implements EnvDTE.TextSelection.TextRanges
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class
