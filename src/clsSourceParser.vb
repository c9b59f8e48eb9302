' Scans one language's source buffer and collects its string literals and resource references as
' SubStringInfo records, each with positions and hide flags. It also adds or removes the
' hide-marker comment on an editor line. Parse first stores the buffer, attribute map, code info
' and project in fields. It then builds a clsNamedResources resolver, either fresh or from the
' file's cached alias and using lists, and hands off to a per-language scanner. Every scanner
' clears the shared mSubStrings list, walks the buffer, and at each line end stamps line and block
' hide flags on that line's records. QuickSetHidden and QuickSetHiddenAspScript read fields left
' by the last Parse, so a Parse must come before them.
Imports EnvDTE
Imports System.Text.RegularExpressions
Imports Wintellect.PowerCollections

''' <summary>
''' Holds the state of the most recent scan in fields. The result list, the hide state and the last
''' comment position are all overwritten by each Parse.
''' </summary>
Friend Class clsSourceParser
    ''' <summary>
    ''' Buffer from the latest Parse. CheckOpeningBracket and CheckClosingBracket read from it, and
    ''' QuickSetHidden takes its LineNumber as the line to edit.
    ''' </summary>
    Private mCodeBuf As MyCodeBuffer
    ''' <summary>
    ''' Code attributes grouped by line number. NewBasicString uses it to tell whether a literal
    ''' sits inside an attribute's argument list. When it is Nothing, no attribute handling takes
    ''' place.
    ''' </summary>
    Private mAttributeMap As OrderedMultiDictionary(Of Integer, CodeAttribute)
    ''' <summary>
    ''' Per-class code information. Only ParseCs reads it, to find localizer fields when the project
    ''' is marked AspNetCore.
    ''' </summary>
    Private mCodeInfo As clsFileCodeInfo = Nothing
    ''' <summary>
    ''' Result list. It is created once in the constructor and cleared at the start of each scanner,
    ''' so the Item and SubStrings properties always expose the latest scan.
    ''' </summary>
    Private mSubStrings As List(Of SubStringInfo) = Nothing
    Private mParserLanguage As enumProgrammingLanguage
    ''' <summary>
    ''' Index in mSubStrings of the first record on the current line. It gives each record its
    ''' IndexOnLine and bounds the range that the end-of-line pass updates.
    ''' </summary>
    Private mFirstSubStringOnLine As Integer
    ''' <summary>
    ''' After a scan, true when the last line processed carried the single-line hide marker.
    ''' QuickSetHidden compares the requested state against it and does nothing when they already
    ''' match.
    ''' </summary>
    Private mIsHidden As Boolean
    ''' <summary>
    ''' Set whenever a line comment is met during a scan and reset at the start of each scanner.
    ''' </summary>
    Private mHasComment As Boolean
    ''' <summary>
    ''' Line and column where the last line comment started. QuickSetHidden begins its marker
    ''' removal at this point.
    ''' </summary>
    Private mCommentStartLine As Integer
    Private mCommentStartChar As Integer

    ''' <summary>
    ''' The bare marker plus its VB and C-style comment forms. The MlHideString setter rebuilds both
    ''' prefixed forms so the three always agree.
    ''' </summary>
    Private mMlHideString As String = "MLHIDE"
    Private mMlHideStringVB As String = "'MLHIDE"
    Private mMlHideStringC As String = "//MLHIDE"

    ''' <summary>
    ''' Bracket nesting counters. ParseCpp resets both, and the two bracket helpers adjust
    ''' mBracketDepth for every language. ParseCs, ParseVB and ParseJavascript never reset them.
    ''' </summary>
    Private mBracketDepth As Integer
    Private mCurlyBracketDepth As Integer

    ''' <summary>
    ''' Project set by Parse. It supplies the namespace resource map, the AspNetCore and
    ''' TypeResolver settings, and the namespace for named resources, and it receives the
    ''' UsesJavaScript flag.
    ''' </summary>
    Private mMLProject As MultiLang.clsProject = Nothing
    ''' <summary>
    ''' File whose AliasMap and UsingList cache the resolver's lists between scans. It may be
    ''' Nothing.
    ''' </summary>
    Private mFile As clsFile = Nothing

    ''' <summary>
    ''' Named-resource resolver rebuilt on every Parse. The Imports, using and namespace handlers
    ''' add entries to its AliasMap and UsingList while scanning.
    ''' </summary>
    Private mNamedRes As clsNamedResources

    'Class initialize
    Public Sub New(ByVal ProgLanguage As enumProgrammingLanguage, ByVal HideString As String)
        'Call base constructor
        MyBase.New()
        ' The list is built once here and reused. Later scans clear it rather than replace it.
        mSubStrings = New List(Of SubStringInfo)
        mParserLanguage = ProgLanguage
        ' Assigns through the property rather than the field, so the VB and C-style marker forms
        ' are derived from HideString as well.
        MlHideString = HideString
    End Sub

    'To set programming language
    Public Property ParserLanguage() As enumProgrammingLanguage
        Get
            Return mParserLanguage
        End Get
        Set(ByVal Value As enumProgrammingLanguage)
            ' Changing the language between Parse and QuickSetHidden changes which marker form is
            ' inserted or removed.
            mParserLanguage = Value
        End Set
    End Property

    'Retrieving substrings
    Default Public ReadOnly Property Item(ByVal Index As Integer) As SubStringInfo
        Get
            ' Reads from the last scan's list. An index outside 0 to Count-1 throws
            ' ArgumentOutOfRangeException.
            Return mSubStrings(Index)
        End Get
    End Property

    'To get SubStrings List
    Public ReadOnly Property SubStrings() As List(Of SubStringInfo)
        Get
            ' Returns the field's own list. A caller holding it sees the contents change when the
            ' next scan clears and refills it.
            Return mSubStrings
        End Get
    End Property

    ''' <summary>
    ''' Can be set from outside. Doing so changes whether the next QuickSetHidden call treats the
    ''' line as already in the requested state.
    ''' </summary>
    Public Property IsHidden() As Boolean
        Get
            Return mIsHidden
        End Get
        Set(ByVal Value As Boolean)
            mIsHidden = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting "MLHIDE" yields "'MLHIDE" for VB and "//MLHIDE" for C-style languages. The scanners
    ''' search for the bare string, so both comment forms are found.
    ''' </summary>
    Public Property MlHideString() As String
        Get
            Return mMlHideString
        End Get
        Set(ByVal Value As String)
            mMlHideString = Value
            mMlHideStringVB = "'" & mMlHideString
            mMlHideStringC = "//" & mMlHideString
        End Set
    End Property

    'Call the relevant parsing function
    Public Function Parse(ByVal CodeBuf As MyCodeBuffer, ByVal MLProject As clsProject, ByVal cf As clsFile, ByVal FullScan As Boolean, Optional ByVal AttributeMap As OrderedMultiDictionary(Of Integer, CodeAttribute) = Nothing, Optional ByVal CodeInfo As clsFileCodeInfo = Nothing) As Integer
        ' These fields are stored before anything else because NewBasicString and the bracket
        ' helpers read them during the scan, not the CodeBuf parameter.
        mCodeBuf = CodeBuf
        mAttributeMap = AttributeMap
        mCodeInfo = CodeInfo
        mMLProject = MLProject

        ' VB and VbHtml pass True to the resolver and every other language passes False.
        Dim VbHeader As Boolean = False

        Select Case mParserLanguage
            Case enumProgrammingLanguage.clVisualBasic, enumProgrammingLanguage.clVbHtml
                VbHeader = True
        End Select

        mFile = cf
        ' With no file there is nothing to cache, so the resolver always starts empty.
        If mFile Is Nothing Then
            mNamedRes = New clsNamedResources(MLProject, VbHeader)
        Else
            ' A full scan, or a file missing either cached list, rebuilds the resolver. The file
            ' then receives the resolver's AliasMap and UsingList, so a later scan that is not
            ' full can reuse them.
            If FullScan OrElse mFile.AliasMap Is Nothing OrElse mFile.UsingList Is Nothing Then
                mNamedRes = New clsNamedResources(MLProject, VbHeader)
                mFile.AliasMap = mNamedRes.AliasMap
                mFile.UsingList = mNamedRes.UsingList
            Else
                ' Reuses the file's cached alias and using lists with the project's namespace
                ' resource map, so Imports or using lines need not be rescanned.
                mNamedRes = New clsNamedResources(MLProject.NamespaceResourceMap, mFile.AliasMap, mFile.UsingList)
            End If
        End If

        ' Only VB, C#, C++ and JavaScript are scanned. Any other language, J# for example, falls
        ' through and the function returns the Integer default of 0.
        Select Case mParserLanguage
            Case enumProgrammingLanguage.clVisualBasic
                Return ParseVB(CodeBuf)
            Case enumProgrammingLanguage.clCSharp
                Return ParseCs(CodeBuf)
            Case enumProgrammingLanguage.clCpp
                Return ParseCpp(CodeBuf)
            Case enumProgrammingLanguage.clJavascript
                Return ParseJavascript(CodeBuf)
            Case enumProgrammingLanguage.clVbHtml
                ' The Html variants return 0 without calling a scanner. mSubStrings therefore
                ' still holds whatever the previous scan left.
                Return 0
            Case enumProgrammingLanguage.clCsHtml
                Return 0
        End Select


    End Function

    'To show and hide 'MLHIDE' string comment
    Public Sub QuickSetHidden(ByVal NewHidden As Boolean, ByVal ViewWrapper As TextViewWrapper)

        'Parameter valiabale 
        Dim EndOfStringPoint As EditPoint
        Dim CommentPoint As EditPoint
        'EditPoints Dimension
        Dim TextDoc As TextDocument

        ' The document that edit points are created on. Every edit goes through ViewWrapper's
        ' Insert, Delete and ReplacePattern.
        TextDoc = ViewWrapper.TextDoc
        'Check if the line is new hidden
        If NewHidden = mIsHidden Then Exit Sub

        'Settings EndOfString variable with corresponding editpoints
        EndOfStringPoint = TextDoc.CreateEditPoint()
        ' Targets the line number reported by the buffer from the last Parse, at column 1.
        ' EndOfLine then moves the point past the line's last character.
        EndOfStringPoint.MoveToLineAndOffset(mCodeBuf.LineNumber, 1)
        EndOfStringPoint.EndOfLine()

        ' Hiding trims trailing spaces that lie beyond column 69, puts in one separating space,
        ' then pads until the offset passes 70. For example, a line whose end offset is 41 gets
        ' spaces until the offset reaches 71, and the marker is inserted there. A longer line that
        ' ends in text at offset 81 gets one space, and the marker goes at 82.
        If NewHidden Then
            'Truncate the line after column 69

            Do While EndOfStringPoint.LineCharOffset > 69
                'Move EndOfString text until within 70 columns
                EndOfStringPoint.CharLeft()
                ' GetText(1) reads the character just stepped over. A space there is deleted,
                ' which shortens the line and leaves the point in place for the next test.
                If EndOfStringPoint.GetText(1) = " " Then
                    ViewWrapper.Delete(EndOfStringPoint, 1)
                Else
                    ' Steps back over the visible character so the point again sits just after the
                    ' last non-space text.
                    EndOfStringPoint.CharRight()
                    'Exit moving EndOfString if it is an alphanumeric character
                    Exit Do
                End If
            Loop
            ' There is always at least one space between the code and the marker, even when the
            ' line already extends past column 70.
            ViewWrapper.Insert(EndOfStringPoint, " ")

            ' The loop ends only because each insert advances the point, raising LineCharOffset by
            ' one per space.
            Do While EndOfStringPoint.LineCharOffset <= 70
                'Push EndOfString text forward until after column 70
                ViewWrapper.Insert(EndOfStringPoint, " ")
            Loop

            'Inserting 'MLHIDE' string comment to the line
            Select Case mParserLanguage
                ' For J#, the padding has already been added but no marker is written.
                Case enumProgrammingLanguage.clVisualJSharp
                    Exit Sub
                Case enumProgrammingLanguage.clVisualBasic
                    ViewWrapper.Insert(EndOfStringPoint, mMlHideStringVB)
                Case enumProgrammingLanguage.clCSharp, enumProgrammingLanguage.clCpp, enumProgrammingLanguage.clJavascript
                    ViewWrapper.Insert(EndOfStringPoint, mMlHideStringC)
            End Select

        Else 'NewHidden = false
            'Removing 'MLHIDE' string comment from the line

            'Setting CommentStart EditPoint
            CommentPoint = TextDoc.CreateEditPoint()
            ' Removal starts at the line comment position recorded by the last scan and ends at
            ' the line end.
            CommentPoint.MoveToLineAndOffset(mCommentStartLine, mCommentStartChar)

            '' Deleting 'MLHIDE' comment
            Select Case mParserLanguage
                Case enumProgrammingLanguage.clVisualBasic
                    ' The prefixed form is removed first, then the bare marker. Doing it in the
                    ' reverse order would leave a stray comment sign where "'MLHIDE" used to be.
                    ViewWrapper.ReplacePattern(CommentPoint, EndOfStringPoint, mMlHideStringVB, "", 0)
                    'for old comment format
                    ViewWrapper.ReplacePattern(CommentPoint, EndOfStringPoint, mMlHideString, "", 0)
                Case enumProgrammingLanguage.clCSharp, enumProgrammingLanguage.clCpp, enumProgrammingLanguage.clJavascript
                    ' Same two-step removal for C-style languages: "//MLHIDE" first, then any bare
                    ' marker that remains.
                    ViewWrapper.ReplacePattern(CommentPoint, EndOfStringPoint, mMlHideStringC, "", 0)
                    'for old comment format
                    ViewWrapper.ReplacePattern(CommentPoint, EndOfStringPoint, mMlHideString, "", 0)
            End Select

            'Trimming the back of the code line after deleting of 'MLHIDE' comment string
            Do Until EndOfStringPoint.AtStartOfLine
                EndOfStringPoint.CharLeft()
                ' After CharLeft, GetText(1) is the character just passed. A non-space ends the
                ' trim with the point sitting before it, which is harmless because nothing more is
                ' edited.
                If EndOfStringPoint.GetText(1) = " " Then
                    ViewWrapper.Delete(EndOfStringPoint, 1)
                Else
                    Exit Do
                End If
            Loop
        End If

    End Sub

    'To show and hide 'MLHIDE' string comment in ASP embedded code
    Public Sub QuickSetHiddenAspScript(ByVal NewHidden As Boolean, ByVal ViewWrapper As TextViewWrapper, ByVal epEOL As EditPoint, ByVal ScriptLanguage As enumProgrammingLanguage)

        'Parameter valiabale 
        Dim CommentPoint As EditPoint
        'EditPoints Dimension
        Dim TextDoc As TextDocument

        ' Only used to create the comment start point when the marker is being removed.
        TextDoc = ViewWrapper.TextDoc
        'Check if the line is new hidden
        If NewHidden = mIsHidden Then Exit Sub

        If NewHidden Then
            'Truncate the line after column 69

            Do While epEOL.LineCharOffset > 69
                'Move EndOfString text until within 70 columns
                If epEOL.GetText(-1) = " " Then
                    ViewWrapper.Delete(epEOL, -1)
                Else
                    'Exit moving EndOfString if it is an alphanumeric character
                    Exit Do
                End If
            Loop
            ' Guarantees one separating space, then pads until the offset passes 70, as in
            ' QuickSetHidden. The caller's epEOL ends up after the inserted marker.
            ViewWrapper.Insert(epEOL, " ")
            Do While epEOL.LineCharOffset <= 70
                'Push EndOfString text forward until after column 70
                ViewWrapper.Insert(epEOL, " ")
            Loop

            'Inserting 'MLHIDE' string comment to the line
            Select Case ScriptLanguage
                ' As in QuickSetHidden, J# gets padding but no marker.
                Case enumProgrammingLanguage.clVisualJSharp
                    Exit Sub
                Case enumProgrammingLanguage.clVisualBasic
                    ViewWrapper.Insert(epEOL, mMlHideStringVB)
                Case enumProgrammingLanguage.clCSharp, enumProgrammingLanguage.clCpp, enumProgrammingLanguage.clJavascript
                    ViewWrapper.Insert(epEOL, mMlHideStringC)
            End Select

        Else 'NewHidden = false
            'Removing 'MLHIDE' string comment from the line

            'Setting CommentStart EditPoint
            CommentPoint = TextDoc.CreateEditPoint()
            ' Removal begins at the comment position recorded by the last scan, not at a position
            ' derived from epEOL.
            CommentPoint.MoveToLineAndOffset(mCommentStartLine, mCommentStartChar)

            '' Deleting 'MLHIDE' comment
            Select Case mParserLanguage
                Case enumProgrammingLanguage.clVisualBasic
                    ' Removes the prefixed marker and then any bare marker, between the recorded
                    ' comment start and the caller's line end.
                    ViewWrapper.ReplacePattern(CommentPoint, epEOL, mMlHideStringVB, "", 0)
                    'for old comment format
                    ViewWrapper.ReplacePattern(CommentPoint, epEOL, mMlHideString, "", 0)
                Case enumProgrammingLanguage.clCSharp, enumProgrammingLanguage.clCpp, enumProgrammingLanguage.clJavascript
                    ViewWrapper.ReplacePattern(CommentPoint, epEOL, mMlHideStringC, "", 0)
                    'for old comment format
                    ViewWrapper.ReplacePattern(CommentPoint, epEOL, mMlHideString, "", 0)
            End Select

            'Trimming the back of the code line after deleting of 'MLHIDE' comment string
            Do Until epEOL.AtStartOfLine
                If epEOL.GetText(-1) = " " Then
                    ViewWrapper.Delete(epEOL, -1)
                Else
                    Exit Do
                End If
            Loop
        End If

    End Sub

    ''' <summary>
    ''' Scans C++ source. It collects ML_STRING(id, "text") calls, which may carry an S or L prefix
    ''' or a _T macro, along with S"..." and L"..." literals, _T("...") macros, plain literals, and
    ''' double-bracketed (("...")) literals flagged as hidden. Debug.WriteLine lines, preprocessor
    ''' lines and comments are skipped, and hide markers in line comments set the flags for each
    ''' line.
    ''' </summary>
    Private Function ParseCpp(ByVal CodeBuf As MyCodeBuffer) As Integer
        mSubStrings.Clear()
        mFirstSubStringOnLine = 0
        mIsHidden = False
        mHasComment = False

        ' Only the C++ scanner resets the bracket counters, and only it changes them outside the
        ' bracket helpers.
        mBracketDepth = 0
        mCurlyBracketDepth = 0

        ' IncludedCodeCurrent marks the current line as carrying the single-line marker.
        ' HandleComments is the block state latched by MLHIDEON and MLHIDEOFF.
        ' HandleCommentsCurrent is the block state applied to the current line.
        Dim IncludedCodeCurrent As Boolean
        Dim HandleComments As Boolean
        Dim HandleCommentsCurrent As Boolean


        IncludedCodeCurrent = False
        HandleComments = False
        HandleCommentsCurrent = False


        ' Each pass looks at one character and consumes a token, a string, a comment or at least
        ' one character. The start positions are captured first so a record's outer span covers
        ' the whole construct.
        Do While Not CodeBuf.EOF
            Dim StartLine As Integer = CodeBuf.LineNumber
            Dim StartChar As Integer = CodeBuf.LineOffset
            Dim StartBufferOffset As Integer = CodeBuf.BufferOffset

            Dim FirstChar As Char = CodeBuf.Peek()
            If Char.IsWhiteSpace(FirstChar) Then
                CodeBuf.SkipWhiteSpace()
            ElseIf Char.IsLetterOrDigit(FirstChar) Then
                ' A keyword is matched only at a line start or after a non-alphanumeric character,
                ' so "xML_STRING" in the middle of an identifier is never taken as a call.
                If CodeBuf.LineOffset = 0 OrElse Not Char.IsLetterOrDigit(CodeBuf.Prev) Then
                    ' The rest of a Debug.WriteLine line is skipped, so any literals on it are
                    ' never collected.
                    If CodeBuf.CheckFunctionName("Debug.WriteLine") Then
                        CodeBuf.GotoEndOfLine()
                    ElseIf CodeBuf.CheckFunctionName("ML_STRING") Then
                        ' StringID stays -1 only when no opening bracket follows. Otherwise the
                        ' integer read from the buffer replaces it.
                        Dim StringID As Integer = -1

                        If CheckOpeningBracket() Then
                            CodeBuf.SkipWhiteSpace()
                            StringID = CodeBuf.ExtractInteger()
                            CodeBuf.SkipWhiteSpace()
                            If CodeBuf.CheckNextChar(","c) Then
                                CodeBuf.SkipWhiteSpace()
                                ' The S and L prefix checks and the _T check run in order after
                                ' the comma. Each flag is copied onto the record. For
                                ' ML_STRING(12, _T("Hello")), StringID is 12 and
                                ' IsUnderscoreTMacro is True.
                                Dim IsSLiteral As Boolean = CodeBuf.CheckNextChar("S"c)
                                Dim IsLLiteral As Boolean = CodeBuf.CheckNextChar("L"c)
                                Dim IsUnderscoreTMacro As Boolean = CodeBuf.CheckFunctionName("_T")
                                If IsUnderscoreTMacro Then
                                    ' The _T macro brings its own bracket. It is consumed here and
                                    ' counted in mBracketDepth, and the matching closing bracket
                                    ' is consumed after the string.
                                    CheckOpeningBracket()
                                    CodeBuf.SkipWhiteSpace()
                                End If

                                If CodeBuf.CheckNextChar(""""c) Then
                                    Dim strText As String = CodeBuf.ExtractCString()
                                    CodeBuf.SkipWhiteSpace()
                                    If IsUnderscoreTMacro Then
                                        CheckClosingBracket()
                                        CodeBuf.SkipWhiteSpace()
                                    End If
                                    ' A record is made only when the call's closing bracket
                                    ' follows. Otherwise nothing is added and scanning resumes
                                    ' wherever the buffer stopped.
                                    If CheckClosingBracket() Then
                                        ' The outer substring runs from the start of the ML_STRING
                                        ' word to just past ')'. The inner positions come from the
                                        ' buffer's string start and end.
                                        Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                                        Dim SS As New SubStringInfo(strText, CodeBuf.StringStartLine, CodeBuf.StringStartChar, CodeBuf.StringEndLine, CodeBuf.StringEndChar, mParserLanguage, """"c)
                                        SS.StringID = StringID
                                        SS.IsSLiteral = IsSLiteral
                                        SS.IsLLiteral = IsLLiteral
                                        SS.IsUnderscoreTMacro = IsUnderscoreTMacro
                                        SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                                        ' IndexOnLine is the record's position among this line's
                                        ' records. If earlier lines produced 5 records and this
                                        ' line already has 2, the count is 7,
                                        ' mFirstSubStringOnLine is 5, and the index is 2.
                                        SS.IndexOnLine = mSubStrings.Count - mFirstSubStringOnLine
                                        SS.StartOfStatement = CodeBuf.LineNumber
                                        SS.EndOfStatement = CodeBuf.LineNumber
                                        mSubStrings.Add(SS)
                                    End If
                                End If
                            End If
                        End If
                    ElseIf CodeBuf.CheckFunctionName("extern") Then
                        ' Consumes the "C" after extern so it is not picked up as a string
                        ' literal.
                        If CodeBuf.CheckString("""C""") Then
                            CodeBuf.SkipWhiteSpace()

                        End If

                    ElseIf FirstChar = "S"c OrElse FirstChar = "L"c Then
                        Dim Prefix As String = CodeBuf.GetText(2)
                        Select Case Prefix
                            Case "S""", "L"""
                                CodeBuf.SkipN(2)
                                Dim strText As String = CodeBuf.ExtractCString()
                                ' Empty prefixed literals produce no record.
                                If Not String.IsNullOrEmpty(strText) Then
                                    Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                                    Dim SS As New SubStringInfo(strText, CodeBuf.StringStartLine, CodeBuf.StringStartChar, CodeBuf.StringEndLine, CodeBuf.StringEndChar, mParserLanguage, """"c)
                                    If Prefix = "S""" Then
                                        SS.IsSLiteral = True
                                    Else
                                        SS.IsLLiteral = True
                                    End If
                                    SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                                    SS.IndexOnLine = mSubStrings.Count - mFirstSubStringOnLine
                                    SS.StartOfStatement = CodeBuf.LineNumber
                                    SS.EndOfStatement = CodeBuf.LineNumber
                                    mSubStrings.Add(SS)
                                End If
                            ' Identifiers that merely start with S or L are skipped as ordinary
                            ' words.
                            Case Else
                                CodeBuf.SkipAlNum()
                                CodeBuf.SkipWhiteSpace()
                        End Select
                    Else
                        CodeBuf.SkipAlNum()
                        CodeBuf.SkipWhiteSpace()
                    End If
                Else
                    CodeBuf.SkipAlNum()
                    CodeBuf.SkipWhiteSpace()
                End If
            Else
                Select Case FirstChar
                    ' Plain literal: the opening quote is skipped, the text extracted, and
                    ' NewBasicString builds and adds the record.
                    Case """"c
                        CodeBuf.Skip()
                        Dim strText As String = CodeBuf.ExtractCString()
                        NewBasicString(strText, CodeBuf)
                    Case "'"c
                        ' A quote character literal is passed over so its quote is not read as the
                        ' start of a string. Any other apostrophe is stepped over one character at
                        ' a time.
                        If CodeBuf.CheckString("'\""'") OrElse CodeBuf.CheckString("'""'") Then
                            'skip so as not to mistake " for start of string
                        Else
                            CodeBuf.Skip()
                        End If
                    ' Preprocessor lines are skipped whole, so strings in #include or #define
                    ' lines are never collected.
                    Case "#"c
                        CodeBuf.GotoEndOfLine()
                    Case "/"c
                        Select Case CodeBuf.GetText(2)
                            Case "//"
                                ' The returned index tells which marker appears on the line: 0 for
                                ' MLHIDEON, 1 for MLHIDEOFF, 2 for the single-line marker.
                                ' MLHIDEON applies to its own line at once. MLHIDEOFF clears only
                                ' the latch, so its own line stays in the block. The longer ON and
                                ' OFF markers are passed ahead of the plain marker they contain.
                                Select Case CodeBuf.IsOneOfTheseStringsOnLine("MLHIDEON", "MLHIDEOFF", mMlHideString)
                                    Case 0
                                        HandleComments = True
                                        HandleCommentsCurrent = True
                                    Case 1
                                        HandleComments = False
                                    Case 2
                                        IncludedCodeCurrent = True
                                    Case Else
                                        IncludedCodeCurrent = False
                                End Select

                                ' Records where this comment starts, for QuickSetHidden's later
                                ' removal of the marker.
                                mHasComment = True
                                mCommentStartLine = CodeBuf.LineNumber
                                mCommentStartChar = CodeBuf.LineOffset
                                CodeBuf.GotoEndOfLine()
                            Case "/*"
                                CodeBuf.GotoEndOfComment("*/")
                            Case Else
                                CodeBuf.Skip()
                                CodeBuf.SkipWhiteSpace()
                        End Select
                    Case "_"c
                        ' Each Exit Select abandons the _T form without a record when any part is
                        ' missing or the text is empty. A bracket already counted by
                        ' CheckOpeningBracket stays counted.
                        If CodeBuf.CheckFunctionName("_T") Then
                            With CodeBuf
                                If Not CheckOpeningBracket() Then Exit Select
                                .SkipWhiteSpace()
                                If Not .CheckNextChar(""""c) Then Exit Select
                                Dim strText As String = .ExtractCString()
                                .SkipWhiteSpace()
                                If Not CheckClosingBracket() Then Exit Select
                                If String.IsNullOrEmpty(strText) Then Exit Select
                                Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                                Dim SS As New SubStringInfo(strText, CodeBuf.StringStartLine, CodeBuf.StringStartChar, CodeBuf.StringEndLine, CodeBuf.StringEndChar, mParserLanguage, """"c)
                                SS.IsUnderscoreTMacro = True
                                SS.IndexOnLine = mSubStrings.Count - mFirstSubStringOnLine
                                SS.StartOfStatement = CodeBuf.LineNumber
                                SS.EndOfStatement = CodeBuf.LineNumber
                                SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                                mSubStrings.Add(SS)
                            End With
                        Else
                            CodeBuf.Skip()
                            CodeBuf.SkipWhiteSpace()
                        End If

                    ' Plain brackets adjust the depth counters, and each is stepped over as one
                    ' character.
                    Case ")"c
                        mBracketDepth -= 1
                        CodeBuf.Skip()
                    Case "{"c
                        mCurlyBracketDepth += 1
                        CodeBuf.Skip()
                    Case "}"c
                        mCurlyBracketDepth -= 1
                        CodeBuf.Skip()
                    Case "("c
                        ' The (("...")) form marks a literal as hidden. When "))" does not follow,
                        ' the two opening brackets already consumed are added to the depth
                        ' instead.
                        If CodeBuf.CheckString("((""") Then
                            Dim strText As String = CodeBuf.ExtractCString()
                            Dim SS As SubStringInfo = NewBasicString(strText, CodeBuf)
                            If CodeBuf.CheckString("))") Then
                                With CodeBuf
                                    ' SS is Nothing for an empty literal or for one that
                                    ' NewBasicString discarded. In that case there is no record to
                                    ' mark.
                                    If SS Is Nothing Then Exit Select
                                    SS.IsHiddenString = True
                                    Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                                    ' For a hidden string, the outer span is widened to cover both
                                    ' pairs of brackets.
                                    SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                                End With
                            Else
                                mBracketDepth += 2
                            End If
                        Else
                            mBracketDepth += 1
                            CodeBuf.Skip()
                        End If
                    Case Else
                        CodeBuf.Skip()
                        CodeBuf.SkipWhiteSpace()
                End Select
            End If


            ' End-of-line pass. Every record added on this line receives the line and block flags.
            ' For example, records on a line with the single-line marker get IsHiddenLine True.
            ' Records on the MLHIDEON line, on the lines after it, and on the MLHIDEOFF line
            ' itself get IsHiddenBlock True.
            If CodeBuf.EOL Then
                'at end of line, fill in flags IsHiddenString, IsHiddenLine, IsHiddenBlock
                For index As Integer = mFirstSubStringOnLine To mSubStrings.Count - 1
                    mSubStrings(index).IsHiddenLine = IncludedCodeCurrent
                    mSubStrings(index).IsHiddenBlock = HandleCommentsCurrent
                Next

                ' Steps over the line break so the next pass starts on the new line.
                CodeBuf.Skip()
                ' mIsHidden ends up reflecting the last line processed, and IncludedCodeCurrent is
                ' cleared because the single-line marker never carries over. HandleCommentsCurrent
                ' takes up the latched block state for the next line.
                mIsHidden = IncludedCodeCurrent
                IncludedCodeCurrent = False
                HandleCommentsCurrent = HandleComments
                mFirstSubStringOnLine = mSubStrings.Count
            End If
        Loop

        ' The count of records found. It equals SubStrings.Count until the next scan.
        Return mSubStrings.Count

    End Function

    ''' <summary>
    ''' Scans C# source. On top of the C++-style handling it reads verbatim @"..." and interpolated
    ''' $"..." literals, ml.ml_string calls, ml.GetString resource lookups, using aliases,
    ''' namespaces, identifiers that resolve to named resources, and ASP.NET Core localizer
    ''' indexers. CodeLine tracks the line where the current statement began.
    ''' </summary>
    Private Function ParseCs(ByVal CodeBuf As MyCodeBuffer) As Integer
        mSubStrings.Clear()
        mFirstSubStringOnLine = 0
        mIsHidden = False
        mHasComment = False

        Dim IncludedCodeCurrent As Boolean
        Dim HandleComments As Boolean
        Dim HandleCommentsCurrent As Boolean

        IncludedCodeCurrent = False
        HandleComments = False
        HandleCommentsCurrent = False

        ' CodeLine starts at the buffer's first line and moves to the new line at each line end.
        ' Records therefore get StartOfStatement set to the line being scanned.
        Dim CodeLine As Integer = CodeBuf.LineNumber

        Do While Not CodeBuf.EOF
            Dim StartLine As Integer = CodeBuf.LineNumber
            Dim StartChar As Integer = CodeBuf.LineOffset
            Dim StartBufferOffset As Integer = CodeBuf.BufferOffset

            Dim FirstChar As Char = CodeBuf.Peek()
            If Char.IsWhiteSpace(FirstChar) Then
                CodeBuf.SkipWhiteSpace()
            ElseIf IsLetterOrDigitOrUnderscore(FirstChar) Then
                ' Here an identifier may start with an underscore, so _name is taken as a whole
                ' word rather than split at the underscore.
                If CodeBuf.LineOffset = 0 OrElse Not IsLetterOrDigitOrUnderscore(CodeBuf.Prev) Then
                    If CodeBuf.CheckFunctionName("Debug.WriteLine") Then
                        CodeBuf.GotoEndOfLine()
                    ElseIf CodeBuf.CheckFunctionName("ml.ml_string") Then
                        Dim StringID As Integer = -1

                        If CheckOpeningBracket() Then
                            CodeBuf.SkipWhiteSpace()
                            StringID = CodeBuf.ExtractInteger()
                            CodeBuf.SkipWhiteSpace()
                            If CodeBuf.CheckNextChar(","c) Then
                                CodeBuf.SkipWhiteSpace()
                                ' An @ after the comma means a verbatim literal, which needs the
                                ' verbatim extractor because escapes and doubled quotes differ.
                                Dim IsVerbatim As Boolean = CodeBuf.CheckNextChar("@"c)
                                If CodeBuf.CheckNextChar(""""c) Then
                                    Dim strText As String
                                    If IsVerbatim Then
                                        strText = CodeBuf.ExtractVerbatimString()
                                    Else
                                        strText = CodeBuf.ExtractCString()
                                    End If
                                    CodeBuf.SkipWhiteSpace()
                                    If CheckClosingBracket() Then
                                        Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                                        Dim SS As New SubStringInfo(strText, CodeBuf.StringStartLine, CodeBuf.StringStartChar, CodeBuf.StringEndLine, CodeBuf.StringEndChar, mParserLanguage, """"c)
                                        SS.StringID = StringID
                                        SS.IsVerbatim = IsVerbatim
                                        SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                                        SS.IndexOnLine = mSubStrings.Count - mFirstSubStringOnLine
                                        SS.StartOfStatement = CodeLine
                                        SS.EndOfStatement = CodeLine
                                        mSubStrings.Add(SS)
                                    End If
                                End If
                            End If
                        End If
                    ElseIf CodeBuf.CheckFunctionName("ml.GetString") Then
                        If CheckOpeningBracket() Then
                            CodeBuf.SkipWhiteSpace()
                            If CodeBuf.CheckNextChar(""""c) Then
                                Dim strText As String = CodeBuf.ExtractCString()
                                ' Slash separators become dots before the lookup. For example,
                                ' "Errors/NotFound" is looked up as "Errors.NotFound".
                                strText = strText.Replace("/"c, "."c)
                                CodeBuf.SkipWhiteSpace()
                                ' The ":strings" key of the namespace map holds the string
                                ' resources. A record is made only when the closing bracket
                                ' follows, the key exists and the name is found.
                                If CheckClosingBracket() AndAlso mNamedRes.NamespaceResMap.ContainsKey(":strings") Then
                                    Dim StringResMap As Dictionary(Of String, clsResourceString) = mNamedRes.NamespaceResMap(":strings")
                                    If StringResMap.ContainsKey(strText) Then
                                        Dim RS As clsResourceString = StringResMap(strText)
                                        Log("Detected {0} = ""{1}""", strText, RS.Text)
                                        Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                                        ' The text comes from the resource, not from the source,
                                        ' so both inner positions are set to the call's start.
                                        ' Only the outer span covers the call itself.
                                        Dim SS As New SubStringInfo(RS.Text, StartLine, StartChar, StartLine, StartChar, mParserLanguage, """"c)
                                        SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                                        SS.IsNamedResource = True
                                        SS.NamedResource = RS
                                        SS.IndexOnLine = mSubStrings.Count - mFirstSubStringOnLine
                                        SS.StartOfStatement = CodeLine
                                        SS.EndOfStatement = CodeLine
                                        mSubStrings.Add(SS)
                                    End If
                                End If
                            End If
                        End If
                    ElseIf CodeBuf.CheckFunctionName("using") Then
                        ' For "using X = A.B", the alias X is mapped to A.B when some resource
                        ' namespace equals A.B or starts with "A.B.". For "using A.B", A.B is
                        ' added to the using list under the same test.
                        Dim id1 As String = Nothing
                        Dim id2 As String = Nothing
                        Dim idtest As String = Nothing
                        id1 = CodeBuf.ExtractAlphaNumericDotToken()
                        CodeBuf.SkipWhiteSpace()
                        If CodeBuf.CheckNextChar("="c) Then
                            CodeBuf.SkipWhiteSpace()
                            id2 = CodeBuf.ExtractAlphaNumericDotToken()
                            idtest = id2 & "."
                            For Each key As String In mNamedRes.NamespaceResMap.Keys
                                ' The trailing dot in idtest stops "A.Bc" from matching A.B. One
                                ' matching key is enough, so the search stops there.
                                If key = id2 OrElse key.StartsWith(idtest) Then
                                    mNamedRes.AliasMap.Add(id1, id2)
                                    Exit For
                                End If
                            Next
                        Else
                            idtest = id1 & "."
                            For Each key As String In mNamedRes.NamespaceResMap.Keys
                                If key = id1 OrElse key.StartsWith(idtest) Then
                                    mNamedRes.UsingList.Add(id1)
                                    Exit For
                                End If
                            Next
                        End If
                    ElseIf CodeBuf.CheckFunctionName("namespace") Then
                        ' Declared namespace names always join the using list, without checking
                        ' the resource map.
                        mNamedRes.UsingList.Add(CodeBuf.ExtractAlphaNumericDotToken())

                    Else
                        ' Any other word is read as a token and offered to the resolver along with
                        ' the buffer. A match becomes a named-resource record whose inner
                        ' positions are both set to the token's start.
                        Dim Token As String = CodeBuf.ExtractAlphaNumericToken()
                        Dim NamedResource As clsResourceString = mNamedRes.CheckForNamedResource(Token, CodeBuf)
                        If NamedResource IsNot Nothing Then
                            Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                            Dim SS As New SubStringInfo(NamedResource.Text, StartLine, StartChar, StartLine, StartChar, mParserLanguage, """"c)
                            SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                            SS.IsNamedResource = True
                            SS.NamedResource = NamedResource
                            SS.IndexOnLine = mSubStrings.Count - mFirstSubStringOnLine
                            SS.StartOfStatement = CodeLine
                            SS.EndOfStatement = CodeLine
                            mSubStrings.Add(SS)
                        End If


                        ' Only applies to AspNetCore projects with code information. The token
                        ' must be a localizer of the class that contains this line and be followed
                        ' by ["key"]. For _localizer["Hello"], LocalizerKey is "Hello", and the
                        ' text comes from the class's resource set or is "Hello" itself.
                        If mMLProject.AspNetCore AndAlso mCodeInfo IsNot Nothing Then
                            Dim cis As clsFileCodeInfo.ClassInfo = mCodeInfo.GetClass(StartLine)
                            If cis IsNot Nothing AndAlso cis.Localizers.Contains(Token) Then
                                CodeBuf.SkipWhiteSpace()
                                If CodeBuf.CheckNextChar("["c) Then
                                    CodeBuf.SkipWhiteSpace()
                                    If CodeBuf.CheckNextChar(""""c) Then
                                        Dim strText As String = CodeBuf.ExtractCString()
                                        CodeBuf.SkipWhiteSpace()
                                        ' The closing bracket is consumed if present, but the
                                        ' record is made whether or not it is there.
                                        CodeBuf.CheckNextChar("]"c)
                                        cis.CheckOpenResourceSet(mMLProject)
                                        Dim RS As String = cis.GetStringFromResourceSet(strText)
                                        ' When the resource set has no entry, the key itself is
                                        ' used as the displayed text.
                                        If RS Is Nothing Then RS = strText
                                        Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                                        Dim SS As New SubStringInfo(RS, StartLine, StartChar, StartLine, StartChar, mParserLanguage, """"c)
                                        SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                                        SS.IsLocalizer = True
                                        SS.LocalizerKey = strText
                                        SS.IndexOnLine = mSubStrings.Count - mFirstSubStringOnLine
                                        SS.StartOfStatement = CodeLine
                                        SS.EndOfStatement = CodeLine
                                        mSubStrings.Add(SS)
                                    End If
                                End If
                            End If

                        End If


                        ' Whatever branch ran above, the whitespace after the token is consumed
                        ' before the next pass.
                        CodeBuf.SkipWhiteSpace()
                    End If
                Else
                    ' The character continues an identifier that is already being read, so the
                    ' rest of the word is skipped.
                    CodeBuf.SkipAlNum()
                    CodeBuf.SkipWhiteSpace()
                End If
            Else
                Select Case FirstChar
                    Case """"c
                        CodeBuf.Skip()
                        Dim strText As String = CodeBuf.ExtractCString()
                        NewBasicString(strText, CodeBuf)
                    Case "'"c
                        If CodeBuf.CheckString("'\""'") OrElse CodeBuf.CheckString("'""'") Then
                            'skip so as not to mistake " for start of string
                        Else
                            CodeBuf.Skip()
                        End If
                    ' The verbatim form "@\"" is consumed here and then extracted. Empty verbatim
                    ' text gives no record. Verbatim records are built directly, without
                    ' NewBasicString's attribute checks.
                    Case "@"c
                        If CodeBuf.CheckString("@""") Then
                            Dim strText As String = CodeBuf.ExtractVerbatimString()
                            If String.IsNullOrEmpty(strText) Then Exit Select
                            Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                            Dim SS As New SubStringInfo(strText, CodeBuf.StringStartLine, CodeBuf.StringStartChar, CodeBuf.StringEndLine, CodeBuf.StringEndChar, mParserLanguage, """"c)
                            SS.IsVerbatim = True
                            SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                            SS.IndexOnLine = mSubStrings.Count - mFirstSubStringOnLine
                            SS.StartOfStatement = CodeLine
                            SS.EndOfStatement = CodeLine
                            mSubStrings.Add(SS)
                        Else
                            CodeBuf.Skip()
                        End If
                    ' The interpolated form uses the ordinary extractor after "$\"" is consumed.
                    ' The record goes through NewBasicString and is flagged afterwards, and only
                    ' if it was kept.
                    Case "$"c
                        If CodeBuf.CheckString("$""") Then
                            Dim strText As String = CodeBuf.ExtractCString()
                            Dim SS As SubStringInfo = NewBasicString(strText, CodeBuf)
                            If SS Is Nothing Then Exit Select
                            SS.IsInterpolatedString = True
                        Else
                            CodeBuf.Skip()
                        End If
                    ' Directive lines such as #region or #if are skipped whole.
                    Case "#"c
                        CodeBuf.GotoEndOfLine()
                    Case "/"c
                        Select Case CodeBuf.GetText(2)
                            Case "//"
                                Select Case CodeBuf.IsOneOfTheseStringsOnLine("MLHIDEON", "MLHIDEOFF", mMlHideString)
                                    Case 0
                                        HandleComments = True
                                        HandleCommentsCurrent = True
                                    Case 1
                                        HandleComments = False
                                    Case 2
                                        IncludedCodeCurrent = True
                                    Case Else
                                        IncludedCodeCurrent = False
                                End Select
                                mHasComment = True
                                mCommentStartLine = CodeBuf.LineNumber
                                mCommentStartChar = CodeBuf.LineOffset
                                CodeBuf.GotoEndOfLine()
                            Case "/*"
                                CodeBuf.GotoEndOfComment("*/")
                            Case Else
                                CodeBuf.Skip()
                                CodeBuf.SkipWhiteSpace()
                        End Select
                    ' Hidden literals come in two forms: (("...")) goes through NewBasicString,
                    ' while ((@"...")) is built directly as a verbatim record. Either one is
                    ' flagged hidden, with its outer span widened, only when "))" follows.
                    Case "("c
                        If CodeBuf.CheckString("((""") Then
                            Dim strText As String = CodeBuf.ExtractCString()
                            Dim SS As SubStringInfo = NewBasicString(strText, CodeBuf)
                            If CodeBuf.CheckString("))") AndAlso SS IsNot Nothing Then
                                SS.IsHiddenString = True
                                Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                                SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                            End If
                        ElseIf CodeBuf.CheckString("((@""") Then
                            Dim strText As String = CodeBuf.ExtractVerbatimString()
                            If String.IsNullOrEmpty(strText) Then Exit Select
                            Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                            Dim SS As New SubStringInfo(strText, CodeBuf.StringStartLine, CodeBuf.StringStartChar, CodeBuf.StringEndLine, CodeBuf.StringEndChar, mParserLanguage, """"c)
                            SS.IsVerbatim = True
                            SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                            SS.IndexOnLine = mSubStrings.Count - mFirstSubStringOnLine
                            SS.StartOfStatement = CodeLine
                            SS.EndOfStatement = CodeLine
                            mSubStrings.Add(SS)
                            If CodeBuf.CheckString("))") AndAlso SS IsNot Nothing Then
                                SS.IsHiddenString = True
                                SubString = CodeBuf.GetSubString(StartBufferOffset)
                                SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                            End If
                        Else
                            ' A lone bracket is stepped over without touching the depth counters
                            ' in this scanner.
                            CodeBuf.Skip()
                        End If

                    Case Else
                        CodeBuf.Skip()
                        CodeBuf.SkipWhiteSpace()
                End Select
            End If


            ' Besides the hide flags, each record on the line is given a statement span from
            ' CodeLine to the current line number.
            If CodeBuf.EOL Then
                'at end of line, fill in flags IsHiddenString, IsHiddenLine, IsHiddenBlock
                For index As Integer = mFirstSubStringOnLine To mSubStrings.Count - 1
                    mSubStrings(index).IsHiddenLine = IncludedCodeCurrent
                    mSubStrings(index).IsHiddenBlock = HandleCommentsCurrent
                    mSubStrings(index).StartOfStatement = CodeLine
                    mSubStrings(index).EndOfStatement = CodeBuf.LineNumber
                Next

                CodeBuf.Skip()
                mIsHidden = IncludedCodeCurrent
                IncludedCodeCurrent = False
                HandleCommentsCurrent = HandleComments
                mFirstSubStringOnLine = mSubStrings.Count
                ' The line break has just been skipped, so LineNumber is the next line, which
                ' becomes the start of the next statement.
                CodeLine = CodeBuf.LineNumber
            End If
        Loop

        Return mSubStrings.Count

    End Function

    ''' <summary>
    ''' Scans VB source. It skips Rem, Debug.WriteLine and Const lines, collects ml_string(id,
    ''' "text") calls, ml.GetString lookups, plain, interpolated and double-bracketed literals, and
    ''' records Imports aliases and named-resource identifiers. Character literals such as "x"c are
    ''' skipped. Statement ends are decided by the buffer's EOLVB check.
    ''' </summary>
    Private Function ParseVB(ByVal CodeBuf As MyCodeBuffer) As Integer
        mSubStrings.Clear()
        mFirstSubStringOnLine = 0
        mIsHidden = False
        mHasComment = False

        Dim IncludedCodeCurrent As Boolean
        Dim HandleComments As Boolean
        Dim HandleCommentsCurrent As Boolean

        IncludedCodeCurrent = False
        HandleComments = False
        HandleCommentsCurrent = False

        Dim CodeLine As Integer = CodeBuf.LineNumber

        Do While Not CodeBuf.EOF
            Dim StartLine As Integer = CodeBuf.LineNumber
            Dim StartChar As Integer = CodeBuf.LineOffset
            Dim StartBufferOffset As Integer = CodeBuf.BufferOffset

            Dim FirstChar As Char = CodeBuf.Peek()
            If Char.IsWhiteSpace(FirstChar) Then
                CodeBuf.SkipWhiteSpace()
            ElseIf IsLetterOrDigitOrUnderscore(FirstChar) Then
                If CodeBuf.LineOffset = 0 OrElse Not IsLetterOrDigitOrUnderscore(CodeBuf.Prev) Then
                    ' Rem comments and Debug.WriteLine lines are skipped by the VB line skipper,
                    ' so strings on them are never collected.
                    If CodeBuf.CheckFunctionName("Rem") Then
                        CodeBuf.GotoEndOfLineVB()
                    ElseIf CodeBuf.CheckFunctionName("Debug.WriteLine") Then
                        CodeBuf.GotoEndOfLineVB()
                    ElseIf CodeBuf.CheckFunctionName("Const") Then
                        CodeBuf.GotoEndOfLineVB()
                    ElseIf CodeBuf.CheckFunctionName("ml_string") Then
                        Dim StringID As Integer = -1

                        If CheckOpeningBracket() Then
                            CodeBuf.SkipWhiteSpace()
                            StringID = CodeBuf.ExtractInteger()
                            CodeBuf.SkipWhiteSpace()
                            If CodeBuf.CheckNextChar(","c) Then
                                CodeBuf.SkipWhiteSpace()
                                If CodeBuf.CheckNextChar(""""c) Then
                                    ' VB literals go through the VB extractor, which reads the VB
                                    ' form of the string rather than C-style escapes.
                                    Dim strText As String = CodeBuf.ExtractString()
                                    CodeBuf.SkipWhiteSpace()
                                    If CheckClosingBracket() Then
                                        Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                                        Dim SS As New SubStringInfo(strText, CodeBuf.StringStartLine, CodeBuf.StringStartChar, CodeBuf.StringEndLine, CodeBuf.StringEndChar, mParserLanguage, """"c)
                                        SS.StringID = StringID
                                        SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                                        SS.IndexOnLine = mSubStrings.Count - mFirstSubStringOnLine
                                        SS.StartOfStatement = CodeLine
                                        SS.EndOfStatement = CodeLine
                                        mSubStrings.Add(SS)
                                    End If
                                End If
                            End If
                        End If
                    ElseIf CodeBuf.CheckFunctionName("ml.GetString") Then
                        ' Same resource lookup as in ParseCs, but the name is read with the VB
                        ' extractor before slashes become dots.
                        If CheckOpeningBracket() Then
                            CodeBuf.SkipWhiteSpace()
                            If CodeBuf.CheckNextChar(""""c) Then
                                Dim strText As String = CodeBuf.ExtractString()
                                strText = strText.Replace("/"c, "."c)
                                CodeBuf.SkipWhiteSpace()
                                If CheckClosingBracket() AndAlso mNamedRes.NamespaceResMap.ContainsKey(":strings") Then
                                    Dim StringResMap As Dictionary(Of String, clsResourceString) = mNamedRes.NamespaceResMap(":strings")
                                    If StringResMap.ContainsKey(strText) Then
                                        Dim RS As clsResourceString = StringResMap(strText)
                                        Log("Detected {0} = ""{1}""", strText, RS.Text)
                                        Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                                        Dim SS As New SubStringInfo(RS.Text, StartLine, StartChar, StartLine, StartChar, mParserLanguage, """"c)
                                        SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                                        SS.IsNamedResource = True
                                        SS.NamedResource = RS
                                        SS.IndexOnLine = mSubStrings.Count - mFirstSubStringOnLine
                                        SS.StartOfStatement = CodeLine
                                        SS.EndOfStatement = CodeLine
                                        mSubStrings.Add(SS)
                                    End If
                                End If
                            End If
                        End If
                    ElseIf CodeBuf.CheckFunctionName("Imports") Then
                        Dim id1 As String = Nothing
                        Dim id2 As String = Nothing
                        Dim idtest As String = Nothing
                        id1 = CodeBuf.ExtractAlphaNumericDotToken()
                        CodeBuf.SkipWhiteSpace()
                        If CodeBuf.CheckNextChar("="c) Then
                            CodeBuf.SkipWhiteSpace()
                            id2 = CodeBuf.ExtractAlphaNumericDotToken()
                            idtest = id2 & "."
                            For Each key As String In mNamedRes.NamespaceResMap.Keys
                                If key = id2 OrElse key.StartsWith(idtest) Then
                                    mNamedRes.AliasMap.Add(id1, id2)
                                    Exit For
                                End If
                            Next
                        Else
                            idtest = id1 & "."
                            For Each key As String In mNamedRes.NamespaceResMap.Keys
                                If key = id1 OrElse key.StartsWith(idtest) Then
                                    mNamedRes.UsingList.Add(id1)
                                    Exit For
                                End If
                            Next
                        End If
                    ElseIf CodeBuf.CheckFunctionName("namespace") Then
                        mNamedRes.UsingList.Add(CodeBuf.ExtractAlphaNumericDotToken())
                    Else
                        ' A token that names a resource becomes a named-resource record. Unlike
                        ' ParseCs, there is no localizer check here.
                        Dim Token As String = CodeBuf.ExtractAlphaNumericToken()
                        Dim NamedResource As clsResourceString = mNamedRes.CheckForNamedResource(Token, CodeBuf)
                        If NamedResource IsNot Nothing Then
                            Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                            Dim SS As New SubStringInfo(NamedResource.Text, StartLine, StartChar, StartLine, StartChar, mParserLanguage, """"c)
                            SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                            SS.IsNamedResource = True
                            SS.NamedResource = NamedResource
                            SS.IndexOnLine = mSubStrings.Count - mFirstSubStringOnLine
                            SS.StartOfStatement = CodeLine
                            SS.EndOfStatement = CodeLine
                            mSubStrings.Add(SS)
                        End If
                        CodeBuf.SkipWhiteSpace()
                    End If
                Else
                    CodeBuf.SkipAlNum()
                    CodeBuf.SkipWhiteSpace()
                End If
            Else
                Select Case FirstChar
                    Case """"c
                        CodeBuf.Skip()
                        ' A literal followed by c or C is a character literal, such as "A"c, and
                        ' produces no record.
                        Dim strText As String = CodeBuf.ExtractString()
                        If Char.ToUpper(CodeBuf.Peek()) = "C"c Then
                            'skip: probably """"C - we don't handle chars yet
                        Else
                            NewBasicString(strText, CodeBuf)
                        End If
                    Case "$"c
                        ' The interpolated form "$\"" is consumed and then the text extracted. The
                        ' record is flagged only if NewBasicString kept it.
                        If CodeBuf.CheckString("$""") Then
                            Dim strText As String = CodeBuf.ExtractString()
                            Dim SS As SubStringInfo = NewBasicString(strText, CodeBuf)
                            If SS Is Nothing Then Exit Select
                            SS.IsInterpolatedString = True
                        Else
                            CodeBuf.Skip()
                        End If
                    ' In VB an apostrophe always starts a comment. Its hide markers are handled,
                    ' its start is recorded, and the rest of the line is skipped.
                    Case "'"c
                        Select Case CodeBuf.IsOneOfTheseStringsOnLine("MLHIDEON", "MLHIDEOFF", mMlHideString)
                            Case 0
                                HandleComments = True
                                HandleCommentsCurrent = True
                            Case 1
                                HandleComments = False
                            Case 2
                                IncludedCodeCurrent = True
                            Case Else
                                IncludedCodeCurrent = False
                        End Select
                        mHasComment = True
                        mCommentStartLine = CodeBuf.LineNumber
                        mCommentStartChar = CodeBuf.LineOffset
                        CodeBuf.GotoEndOfLineVB()
                    Case "#"c
                        ' A # at a word start is a directive such as #If or #Region and its line
                        ' is skipped. After an identifier character, as in a type suffix, only the
                        ' # itself is stepped over.
                        If CodeBuf.LineOffset = 0 OrElse Not IsLetterOrDigitOrUnderscore(CodeBuf.Prev) Then
                            CodeBuf.GotoEndOfLineVB()
                        Else
                            CodeBuf.Skip()
                        End If

                    Case "("c
                        If CodeBuf.CheckString("((""") Then
                            Dim strText As String = CodeBuf.ExtractString()
                            ' Inside (("...")), a trailing c means a character literal, so no
                            ' record is made.
                            If Char.ToUpper(CodeBuf.Peek()) = "C"c Then
                                'skip: probably a character literal
                            Else
                                Dim SS As SubStringInfo = NewBasicString(strText, CodeBuf)
                                If CodeBuf.CheckString("))") AndAlso SS IsNot Nothing Then
                                    SS.IsHiddenString = True
                                    Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                                    SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                                End If
                            End If
                        Else
                            CodeBuf.Skip()
                        End If
                    Case Else
                        CodeBuf.Skip()
                End Select
            End If


            ' Flags and statement spans are stamped only when EOLVB also holds. Otherwise the line
            ' break is skipped and the following line's records join the same statement, sharing
            ' its flags and StartOfStatement.
            If CodeBuf.EOL Then
                If CodeBuf.EOLVB Then
                    'at end of line, fill in flags IsHiddenString, IsHiddenLine, IsHiddenBlock
                    For index As Integer = mFirstSubStringOnLine To mSubStrings.Count - 1
                        mSubStrings(index).IsHiddenLine = IncludedCodeCurrent
                        mSubStrings(index).IsHiddenBlock = HandleCommentsCurrent
                        mSubStrings(index).StartOfStatement = CodeLine
                        mSubStrings(index).EndOfStatement = CodeBuf.LineNumber
                    Next

                    mIsHidden = IncludedCodeCurrent
                    IncludedCodeCurrent = False
                    HandleCommentsCurrent = HandleComments
                    mFirstSubStringOnLine = mSubStrings.Count
                    ' The line break is skipped only after this, so the next statement begins on
                    ' the following line number.
                    CodeLine = CodeBuf.LineNumber + 1
                End If
                CodeBuf.Skip()
            End If
        Loop

        Return mSubStrings.Count

    End Function

    ''' <summary>
    ''' Scans JavaScript. It collects double- and single-quoted literals, their hidden (("...")) and
    ''' (('...')) forms, and ml_j1_string and ml_j2_string calls inside &lt;%= %&gt; tags, which
    ''' carry a string ID. Identifiers are skipped and no named resources are looked up.
    ''' </summary>
    Private Function ParseJavascript(ByVal CodeBuf As MyCodeBuffer) As Integer
        mSubStrings.Clear()
        mFirstSubStringOnLine = 0
        mIsHidden = False
        mHasComment = False

        Dim IncludedCodeCurrent As Boolean
        Dim HandleComments As Boolean
        Dim HandleCommentsCurrent As Boolean


        IncludedCodeCurrent = False
        HandleComments = False
        HandleCommentsCurrent = False


        Do While Not CodeBuf.EOF
            Dim StartLine As Integer = CodeBuf.LineNumber
            Dim StartChar As Integer = CodeBuf.LineOffset
            Dim StartBufferOffset As Integer = CodeBuf.BufferOffset

            Dim FirstChar As Char = CodeBuf.Peek()
            If Char.IsWhiteSpace(FirstChar) Then
                CodeBuf.SkipWhiteSpace()
            ElseIf Char.IsLetterOrDigit(FirstChar) Then
                ' Both branches skip the word, so identifiers never produce records in JavaScript.
                If CodeBuf.LineOffset = 0 OrElse Not Char.IsLetterOrDigit(CodeBuf.Prev) Then

                    CodeBuf.SkipAlNum()
                    CodeBuf.SkipWhiteSpace()
                Else
                    CodeBuf.SkipAlNum()
                    CodeBuf.SkipWhiteSpace()
                End If
            Else
                Select Case FirstChar
                    Case """"c
                        CodeBuf.Skip()
                        Dim strText As String = CodeBuf.ExtractJavaScriptString(""""c)
                        NewBasicString(strText, CodeBuf)
                    Case "'"c
                        CodeBuf.Skip()
                        Dim strText As String = CodeBuf.ExtractJavaScriptString("'"c)
                        ' Single-quoted records are given the apostrophe as their quote character
                        ' so that rewrites keep the same quotes.
                        NewBasicString(strText, CodeBuf, "'"c)
                    Case "/"c
                        Select Case CodeBuf.GetText(2)
                            Case "//"
                                Select Case CodeBuf.IsOneOfTheseStringsOnLine("MLHIDEON", "MLHIDEOFF", mMlHideString)
                                    Case 0
                                        HandleComments = True
                                        HandleCommentsCurrent = True
                                    Case 1
                                        HandleComments = False
                                    Case 2
                                        IncludedCodeCurrent = True
                                    Case Else
                                        IncludedCodeCurrent = False
                                End Select

                                mHasComment = True
                                mCommentStartLine = CodeBuf.LineNumber
                                mCommentStartChar = CodeBuf.LineOffset
                                CodeBuf.GotoEndOfLine()
                            Case "/*"
                                CodeBuf.GotoEndOfComment("*/")
                            Case Else
                                CodeBuf.Skip()
                                CodeBuf.SkipWhiteSpace()
                        End Select
                    Case "("c
                        If CodeBuf.CheckString("((""") Then
                            Dim strText As String = CodeBuf.ExtractJavaScriptString(""""c)
                            Dim SS As SubStringInfo = NewBasicString(strText, CodeBuf)
                            If CodeBuf.CheckString("))") AndAlso SS IsNot Nothing Then
                                SS.IsHiddenString = True
                                Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                                SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                            End If
                        ElseIf CodeBuf.CheckString("((" & "'") Then
                            Dim strText As String = CodeBuf.ExtractJavaScriptString("'"c)
                            Dim SS As SubStringInfo = NewBasicString(strText, CodeBuf, "'"c)
                            If CodeBuf.CheckString("))") AndAlso SS IsNot Nothing Then
                                SS.IsHiddenString = True
                                Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                                SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                            End If
                        Else
                            CodeBuf.Skip()
                        End If
                    Case "<"c
                        ' Matches an embedded tag at the current position, such as <%=
                        ' ml_j1_string(42, "Hi") %>. In that case id is "42", text is "Hi" and
                        ' func is ml_j1_string. IgnorePatternWhitespace makes the padding and the
                        ' (?#...) comments inert. Doubled quotes are allowed inside the text.
                        Dim reDecl As New Regex("^                                              " &
                                                "(?# Start of string)<%                                             " &
                                                "(?# Start of ASP tag)\s*                                            " &
                                                "(?# Optional white space)=                                              " &
                                                "(?# equals sign)\s*                                            " &
                                                "(?# Optional white space)(MultiLang\.ml\.)?                             " &
                                                "(?# Optional C# syntax Namespace.Classname)(?<func>ml_j1_string|ml_j2_string)             " &
                                                "(?# Function name)\s*                                            " &
                                                "(?# Optional white space)\(                                             " &
                                                "(?# Opening bracket)\s*                                            " &
                                                "(?# Optional white space)(?<id>[0-9]*)                                  " &
                                                "(?# String ID)\s*                                            " &
                                                "(?# Optional white space),                                              " &
                                                "(?# Comma)\s*                                            " &
                                                "(?# Optional white space)""(?<text>(?:[^""]|"""")*)""                   " &
                                                "(?# String)\s*                                            " &
                                                "(?# Optional white space)\)*                                            " &
                                                "(?# Closing bracket)\s*                                            " &
                                                "(?# Optional white space)%>                                             " &
                                                "(?# End of ASP tag)",
                                                RegexOptions.IgnoreCase Or RegexOptions.IgnorePatternWhitespace)

                        Dim ReMatch As Match = CodeBuf.MatchRegEx(reDecl)
                        ' Without a match, only the '<' is stepped over.
                        If ReMatch.Success Then
                            Dim gpID As Group = ReMatch.Groups("id")
                            Dim gpText As Group = ReMatch.Groups("text")
                            Dim gpFunc As Group = ReMatch.Groups("func")
                            ' The id group allows zero digits. An empty id makes Integer.Parse
                            ' throw FormatException, and nothing here catches it.
                            Dim StringID As Integer = Integer.Parse(gpID.Value)
                            Dim TextString As String = gpText.Value
                            Dim FuncString As String = gpFunc.Value
                            Dim BufferOffset0 As Integer = CodeBuf.BufferOffset

                            ' The buffer is moved to the text group's start and end to read their
                            ' line and column. It is then moved to the original offset plus the
                            ' match length, just past "%>".
                            CodeBuf.SkipToBufferOffset(gpText.Index)
                            Dim LineStart As Integer = CodeBuf.LineNumber
                            Dim CharStart As Integer = CodeBuf.LineOffset

                            CodeBuf.SkipToBufferOffset(gpText.Index + gpText.Length)
                            Dim LineEnd As Integer = CodeBuf.LineNumber
                            Dim CharEnd As Integer = CodeBuf.LineOffset

                            CodeBuf.SkipToBufferOffset(BufferOffset0 + ReMatch.Length)

                            ' ml_j1_string yields an apostrophe and anything else yields a double
                            ' quote. The match ignores case but this comparison does not, so
                            ' ML_J1_STRING gets a double quote.
                            Dim QuoteChar As Char = If(FuncString = "ml_j1_string", "'"c, """"c)

                            Dim SubString As String = CodeBuf.GetSubString(StartBufferOffset)
                            ' The inner span is the text inside the quotes, and the statement span
                            ' runs from the text's first line to its last.
                            Dim SS As New SubStringInfo(TextString, LineStart, CharStart, LineEnd, CharEnd, mParserLanguage, QuoteChar)
                            SS.StringID = StringID
                            SS.SetOuterPosStartEnd2(StartLine, StartChar, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                            SS.IndexOnLine = mSubStrings.Count - mFirstSubStringOnLine
                            SS.StartOfStatement = LineStart
                            SS.EndOfStatement = LineEnd
                            mSubStrings.Add(SS)
                            ' A successful match marks the project as using JavaScript.
                            mMLProject.UsesJavaScript = True

                        Else
                            CodeBuf.Skip()
                            CodeBuf.SkipWhiteSpace()
                        End If
                    Case Else
                        CodeBuf.Skip()
                        CodeBuf.SkipWhiteSpace()
                End Select
            End If


            ' Same end-of-line pass as in ParseCpp. There is no statement tracking beyond what
            ' each record already carries.
            If CodeBuf.EOL Then
                'at end of line, fill in flags IsHiddenString, IsHiddenLine, IsHiddenBlock
                For index As Integer = mFirstSubStringOnLine To mSubStrings.Count - 1
                    mSubStrings(index).IsHiddenLine = IncludedCodeCurrent
                    mSubStrings(index).IsHiddenBlock = HandleCommentsCurrent
                Next

                CodeBuf.Skip()
                mIsHidden = IncludedCodeCurrent
                IncludedCodeCurrent = False
                HandleCommentsCurrent = HandleComments
                mFirstSubStringOnLine = mSubStrings.Count
            End If
        Loop

        Return mSubStrings.Count

    End Function


    ''' <summary>
    ''' Builds a record for an ordinary literal at the buffer's last string position, or returns
    ''' Nothing. An empty text gives no record. When the literal starts inside a code attribute on
    ''' its line, attribute details are added. ml_ and ma_ attributes, Display and validation
    ''' attributes can set an ID or a named resource, or drop the string. The record is added to
    ''' mSubStrings only when it is kept, and the return value says which happened.
    ''' </summary>
    Private Function NewBasicString(ByVal strText As String, ByVal CodeBuf As MyCodeBuffer, Optional ByVal QuoteChar As Char = """"c) As SubStringInfo
        Dim SS As SubStringInfo = Nothing

        If Not String.IsNullOrEmpty(strText) Then
            Dim DoIgnoreThisString As Boolean = False

            ' Inner positions come from the string the buffer just extracted. Callers must call
            ' this right after extraction.
            SS = New SubStringInfo(strText, CodeBuf.StringStartLine, CodeBuf.StringStartChar, CodeBuf.StringEndLine, CodeBuf.StringEndChar, mParserLanguage, QuoteChar)

            SS.IndexOnLine = mSubStrings.Count - mFirstSubStringOnLine
            ' The statement span starts as the current line only. ParseCs and ParseVB widen it at
            ' the line end.
            SS.StartOfStatement = CodeBuf.LineNumber
            SS.EndOfStatement = CodeBuf.LineNumber

            ' Attributes are looked up by the line the string starts on.
            If mAttributeMap IsNot Nothing AndAlso mAttributeMap.Keys.Contains(CodeBuf.StringStartLine) Then
                For Each attr As CodeAttribute In mAttributeMap(CodeBuf.StringStartLine)
                    ' The string must start strictly inside the attribute's span. An attribute
                    ' starting at column 5 and ending at 40 encloses a string starting at column
                    ' 12.
                    If attr.StartPoint.LineCharOffset < CodeBuf.StringStartChar AndAlso attr.EndPoint.LineCharOffset > CodeBuf.StringStartChar Then
                        SS.IsAttribute = True
                        SS.AttribPosLine = CodeBuf.StringStartLine
                        SS.AttribPosChar = attr.StartPoint.LineCharOffset
                        SS.AttribName = attr.Name
                        SS.Attrib = attr
                        ' FullName can throw, so the short name is used when it cannot be read.
                        Try
                            SS.AttribFullName = attr.FullName
                        Catch expk As Exception
                            SS.AttribFullName = SS.AttribName
                        End Try
                        ' For an attribute named with ml_, the integer argument before the string
                        ' becomes the StringID, and the outer span is widened back to that
                        ' integer. For ml_Description(7, "Text") the ID is 7.
                        If attr.Name.ToLower.StartsWith("ml_") Then
                            Dim SID As Integer = -1, ln As Integer = 0, lo As Integer = 0, bo As Integer = 0
                            If CodeBuf.GetPrecedingIntegerParameter(SID, ln, lo, bo) Then
                                SS.StringID = SID
                                Dim SubString As String = CodeBuf.GetSubString(bo)
                                SS.SetOuterPosStartEnd2(ln, lo, CodeBuf.LineNumber, CodeBuf.LineOffset, SubString)
                            End If
                        End If
                        ' For an attribute named with ma_, the literal text is looked up as a
                        ' named resource in the project's namespace for named resources.
                        If attr.Name.ToLower.StartsWith("ma_") Then
                            Dim ns As String = mMLProject.NamespaceForNamedResources
                            Dim text As String = strText
                            Dim nr As clsResourceString = mNamedRes.CheckForNamedResource(ns, text)
                            If nr IsNot Nothing Then
                                SS.IsNamedResource = True
                                SS.NamedResource = nr
                            End If
                        End If

                        ' For Display, a ResourceType argument such as typeof(Resources.Strings)
                        ' or GetType(Resources.Strings) supplies the type name. The literal is
                        ' then looked up as a resource name within that type.
                        If (String.Equals(attr.Name, "Display", StringComparison.OrdinalIgnoreCase) OrElse
                            String.Equals(attr.Name, "DisplayAttribute", StringComparison.OrdinalIgnoreCase)) Then
                            SS.IsDisplayAttribute = True

                            Try
                                Dim foundResourceTypeAttrib As Boolean = False
                                Dim ResourceTypeAttrib As String = String.Empty
                                For Each ce As EnvDTE.CodeElement In attr.Children
                                    If ce.Name = "ResourceType" Then
                                        foundResourceTypeAttrib = True
                                        ResourceTypeAttrib = ce.Value
                                        Exit For
                                    End If
                                Next

                                ' The regex takes the type name between the brackets. Without a
                                ' typeof or GetType form, no lookup is made.
                                If foundResourceTypeAttrib Then
                                    Dim rre As New Regex("(typeof|GetType)\s*\(\s*(?<typename>\S*)\s*\)")
                                    Dim rma As Match = rre.Match(ResourceTypeAttrib)
                                    If rma.Success Then
                                        Dim rrTypeName As String = rma.Groups("typename").Value
                                        Dim nr As clsResourceString = mNamedRes.CheckForNamedResource(rrTypeName, strText)
                                        If nr IsNot Nothing Then
                                            SS.IsNamedResource = True
                                            SS.NamedResource = nr
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                'ignore it
                            End Try

                            ' Whether or not enumerating the children throws, the method leaves
                            ' the attribute loop here. For a Display attribute, no other attribute
                            ' on the line is examined and the type checks below do not run.
                            Try
                                For Each ce As EnvDTE.CodeElement In attr.Children
                                    'do nothing
                                Next
                                Exit For
                            Catch ex As Exception
                                'ignore it
                                Exit For
                            End Try


                        End If

                        ' Resolves the attribute's type in turn by its plain name, the project's
                        ' TypeResolver, the DataAnnotations assembly, and the assembly of
                        ' ValidationAttribute. It stops at the first lookup that succeeds.
                        Try
                            If attr.FullName IsNot Nothing Then
                                Dim tAttr As Type = Type.GetType(attr.FullName)
                                If tAttr Is Nothing AndAlso mMLProject.TypeResolver IsNot Nothing Then
                                    tAttr = mMLProject.TypeResolver.GetType(attr.FullName)
                                End If
                                If tAttr Is Nothing Then
                                    tAttr = Type.GetType(attr.FullName & ",System.ComponentModel.DataAnnotations")
                                End If
                                If tAttr Is Nothing Then
                                    tAttr = GetType(System.ComponentModel.DataAnnotations.ValidationAttribute).Assembly.GetType(attr.FullName)
                                End If
                                If tAttr IsNot Nothing Then
                                    ' A sealed type fills in all fields as usual, but the record
                                    ' is then discarded at the end rather than added.
                                    DoIgnoreThisString = tAttr.IsSealed  'instead of an "IgnoreAnnotations" property, use "Sealed" classes
                                    ' For validation attributes, the children give the
                                    ' ErrorMessage value, the resource name and the resource type,
                                    ' and reveal which argument encloses the string.
                                    If tAttr.IsSubclassOf(GetType(System.ComponentModel.DataAnnotations.ValidationAttribute)) Then
                                        SS.IsValidationAttribute = True
                                        Dim ErrorMessage As String = String.Empty
                                        Dim AttribErrorMessageResourceName As String = String.Empty
                                        Dim AttribErrorMessageResourceType As String = String.Empty
                                        Dim CurrentAttribute As String = String.Empty

                                        For Each ce As EnvDTE.CodeElement In attr.Children
                                            If String.Equals(ce.Name, "ErrorMessage", StringComparison.OrdinalIgnoreCase) Then
                                                ErrorMessage = ce.Value
                                            ElseIf String.Equals(ce.Name, "ErrorMessageResourceName", StringComparison.OrdinalIgnoreCase) Then
                                                AttribErrorMessageResourceName = ce.Value
                                                ' Strips the first and last characters, the quotes.
                                                ' "\"Required\"" becomes Required. A value shorter
                                                ' than two characters throws, and the catch below
                                                ' ends the attribute loop.
                                                AttribErrorMessageResourceName = AttribErrorMessageResourceName.Substring(1, AttribErrorMessageResourceName.Length - 2)
                                            ElseIf String.Equals(ce.Name, "ErrorMessageResourceType", StringComparison.OrdinalIgnoreCase) Then
                                                AttribErrorMessageResourceType = ce.Value
                                            End If
                                            If ce.StartPoint.LineCharOffset < CodeBuf.StringStartChar AndAlso ce.EndPoint.LineCharOffset > CodeBuf.StringStartChar Then
                                                CurrentAttribute = ce.Name
                                            End If
                                        Next

                                        ' Only a string in the ErrorMessage argument is kept. Its
                                        ' named resource comes from the resource type and name,
                                        ' when both are present and the type is written in typeof
                                        ' or GetType form. A string in any other argument sets SS
                                        ' to Nothing and is not added.
                                        If String.Equals(CurrentAttribute, "ErrorMessage", StringComparison.OrdinalIgnoreCase) Then
                                            If HasContent(AttribErrorMessageResourceName) AndAlso HasContent(AttribErrorMessageResourceType) Then
                                                Dim rre As New Regex("(typeof|GetType)\s*\(\s*(?<typename>\S*)\s*\)")
                                                Dim rma As Match = rre.Match(AttribErrorMessageResourceType)

                                                If rma.Success Then
                                                    Dim rrTypeName As String = rma.Groups("typename").Value
                                                    Dim nr As clsResourceString = mNamedRes.CheckForNamedResource(rrTypeName, AttribErrorMessageResourceName)
                                                    If nr IsNot Nothing Then
                                                        SS.IsNamedResource = True
                                                        SS.NamedResource = nr
                                                    End If
                                                End If
                                            End If
                                        Else
                                            SS = Nothing
                                        End If
                                    End If
                                End If
                            End If
                            ' Processing stops after the first enclosing attribute, and any
                            ' exception also ends the loop, keeping the record as built so far.
                            ' Attributes that do not enclose the string are passed over.
                            Exit For
                        Catch ex As Exception
                            Exit For
                        End Try
                    End If
                Next
            End If

            ' Adds the record unless it was dropped as sealed or invalid. A dropped record is
            ' returned as Nothing, so callers' follow-up flags do not touch it.
            If Not DoIgnoreThisString AndAlso SS IsNot Nothing Then mSubStrings.Add(SS) Else SS = Nothing
        End If

        Return SS
    End Function


    ''' <summary>
    ''' Consumes a '(' if it is next and counts it in mBracketDepth. It reads mCodeBuf, which Parse
    ''' set to the same buffer the scanner walks.
    ''' </summary>
    Private Function CheckOpeningBracket() As Boolean
        Dim IsOpeningBracket As Boolean = mCodeBuf.CheckNextChar("("c)
        If IsOpeningBracket Then
            mBracketDepth += 1
        End If
        Return IsOpeningBracket
    End Function

    ''' <summary>
    ''' Consumes a ')' if it is next and lowers mBracketDepth. Returning False leaves the buffer
    ''' where it was, so callers make no record.
    ''' </summary>
    Private Function CheckClosingBracket() As Boolean
        Dim IsClosingBracket As Boolean = mCodeBuf.CheckNextChar(")"c)
        If IsClosingBracket Then
            mBracketDepth -= 1
        End If
        Return IsClosingBracket
    End Function


End Class
