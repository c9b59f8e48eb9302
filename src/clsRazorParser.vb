' Parses one Razor view with the Razor template engine, walks the parse tree in document order,
' and turns HTML text runs, C# string literals, view-localizer indexer calls and named-resource
' references into child nodes under the view's component node in the project source tree.
' ScanRazorSingleComponent resets all per-scan fields, opens the view's resx resource set, and
' then drives ScanBlock, ScanSpan, the Code and Markup scanners and AddNode. Markup state such as
' tag depth, quote flags and pending text is kept in fields, so it carries across span boundaries.
' Every node also gets a row in the project's source scan results table. The resource set stays
' open until the next scan or Dispose.
Imports System.Globalization
Imports System.IO
Imports System.Resources
Imports System.Web.Razor
Imports System.Web.Razor.Parser.SyntaxTree
Imports System.Web.Razor.Text
Imports System.Web.Razor.Tokenizer
Imports System.Web.Razor.Tokenizer.Symbols

Friend Class clsRazorParser
    Implements IDisposable

    ''' <summary>
    ''' Count of open angle brackets outside quotes; text is only gathered while it is zero.
    ''' </summary>
    Private mAngleBracketDepth As Integer
    ''' <summary>
    ''' Quote flags toggle only inside a tag, so a '&lt;' or '&gt;' within an attribute value does
    ''' not change the tag depth.
    ''' </summary>
    Private mInSingleQuotes As Boolean
    Private mInDoubleQuotes As Boolean
    Private mModelLine As Boolean
    Private mMLProject As clsProject
    Private mRazorNode As clsRazorNode
    ''' <summary>
    ''' Position in mRazorNode.Nodes of the next existing child that AddNode may reuse; children
    ''' from here on are removed once a mismatch is found or the scan ends.
    ''' </summary>
    Private mNextIndex As Integer
    Private mCompInternalName As String
    Private mCompRelativeName As String
    Private mLocalizer As String
    Private mResSet As ResourceSet
    Private mResSetChecked As Boolean = False
    Private mRelativeName As String
    ''' <summary>
    ''' Relative path without extension and with backslashes turned into dots, used as a class name
    ''' for string ids and as the first resx file name tried.
    ''' </summary>
    Private mPseudoClassNameRelative As String
    Private mPseudoClassNameFull As String
    ''' <summary>
    ''' Start of the pending HTML text run in mText.
    ''' </summary>
    Private mStart As SourceLocation
    ''' <summary>
    ''' End of the pending text, placed at the first whitespace after it, so trailing whitespace
    ''' stays outside the node's range; it counts only while mEndValid is True.
    ''' </summary>
    Private mEnd As SourceLocation
    Private mEndValid As Boolean
    Private mText As String
    ''' <summary>
    ''' Whitespace after the pending text, held back and appended only if more text follows.
    ''' </summary>
    Private mTrailingText As String
    Private mNamedRes As clsNamedResources

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Releases the resource set opened for the last scanned view.
        CloseResourceSet()
    End Sub

    ''' <summary>
    ''' Rebuilds the child nodes of one Razor file and returns its component node; ProgressSteps is
    ''' the number of progress bar steps spread over the top-level parse children.
    ''' </summary>
    Public Function ScanRazorSingleComponent(cf As clsFile, ProgressSteps As Integer, MLProject As clsProject) As clsLanguageGridRow
        mMLProject = MLProject

        mCompInternalName = cf.InternalName
        mCompRelativeName = cf.RelativePath
        ' When the project item reports being open for the given identifier, it is saved before
        ' the file is read from disk below.
        If cf.Pit.IsOpen("{7651A703-06E5-11D1-8EBD-00A0C90F26EA}") Then
            SaveProjectItem(cf.Pit)
        End If

        Log("Scan razor file {0}", mCompInternalName)

        ' Old cached scan rows for this module are removed before AddNode appends new ones; single
        ' quotes are doubled for the DataTable filter syntax, so a'b becomes a''b.
        If AddInSettings.CacheAdditionalInformation Then
            Dim tblSSR As SourceScanResultsCache.SourceScanResultsDataTable = MLProject.GetSourceScanResults()
            Dim rowsSSR() As SourceScanResultsCache.SourceScanResultsRow = tblSSR.Select("ModuleName = '" & mCompInternalName.Replace("'", "''") & "'")
            For Each rowSSR In rowsSSR
                tblSSR.Rows.Remove(rowSSR)
            Next
        End If

        ' Example: Views\Home\Index.cshtml becomes Views\Home\Index, then Views.Home.Index, and
        ' with root namespace App the full name is App.Views.Home.Index.
        mRelativeName = Path.ChangeExtension(cf.RelativePath, Nothing)
        mPseudoClassNameRelative = mRelativeName.Replace("\"c, "."c)
        mPseudoClassNameFull = String.Format("{0}.{1}", mMLProject.RootNamespace, mPseudoClassNameRelative)
        mNamedRes = New clsNamedResources(MLProject, True)
        ' The localizer name is cleared so that one from a previously scanned view is not used; it
        ' is set again only if this view has a matching "@inject".
        mLocalizer = Nothing
        cf.RazorLocalizer = Nothing

        OpenResourceSet()

        Dim ext As String = cf.DotExtension
        Dim host As RazorEngineHost = Nothing

        ' The language is chosen by a case-insensitive extension match.
        If String.Compare(ext, ".cshtml", True) = 0 Then
            host = New RazorEngineHost(New CSharpRazorCodeLanguage())
        ElseIf String.Compare(ext, ".vbhtml", True) = 0 Then
            host = New RazorEngineHost(New VBRazorCodeLanguage())
        End If

        Dim engine As RazorTemplateEngine = New RazorTemplateEngine(host)

        Dim res As ParserResults = Nothing
        Using reader = GetStreamReader(cf.FullPath)
            res = engine.ParseTemplate(reader)
        End Using

        If res Is Nothing Then
            Log("RazorTemplateEngine.ParseTemplate() returns null")
            Return mRazorNode
        End If

        If res.Success Then
            Log("RazorTemplateEngine.ParseTemplate() returns Success = True")
        Else
            Log("RazorTemplateEngine.ParseTemplate() returns Success = False")
        End If
        ' Parser errors are only reported; scanning goes on with whatever tree the engine
        ' returned.
        If res.ParserErrors.Count > 0 Then
            LogWithOutputPane("Parser errors in {0}", cf.InternalName)
            For Each re In res.ParserErrors
                LogWithOutputPane(re.ToString)
            Next
        End If

        ' An existing node for this path is reused so its children can be matched in order; a node
        ' of another class is removed from its parent and replaced by a new clsRazorNode.
        Dim lgr As clsLanguageGridRow = FindComponentInSourceTreeByRelativeName(MLProject, mCompRelativeName)
        mRazorNode = TryCast(lgr, clsRazorNode)
        If lgr IsNot Nothing AndAlso mRazorNode Is Nothing Then lgr.Parent.Nodes.Remove(lgr)
        mNextIndex = 0

        If mRazorNode IsNot Nothing Then
            mRazorNode.IsHidden = False
        Else
            mRazorNode = New clsRazorNode(enumNodeType.ntComponent, MLProject, _
                mCompRelativeName, mCompInternalName, cf)
            SetComponentNodeImageControls(mRazorNode, "System.Web.Mvc.ViewPage")
            InsertNodeAlphabetically(MLProject.RootNodeSource.Nodes, mRazorNode)
        End If

        mRazorNode.ClassName = mPseudoClassNameFull

        ' All markup state is reset so text from a previous file cannot leak into this scan.
        mAngleBracketDepth = 0
        mInSingleQuotes = False
        mInDoubleQuotes = False
        mText = String.Empty
        mTrailingText = String.Empty
        mStart = res.Document.Start
        mEnd = mStart
        mEndValid = False
        mModelLine = False
        ScanBlock(res.Document, ProgressSteps, 0)

        ' Children past the last one matched or added by AddNode belong to content no longer in
        ' the file, so they are removed from the end backwards.
        If mNextIndex < mRazorNode.Nodes.Count Then
            For i As Integer = mRazorNode.Nodes.Count - 1 To mNextIndex Step -1
                mRazorNode.Nodes.RemoveAt(i)
            Next
        End If

        MarkRequiredResourcesAspNetCore(MLProject, mRazorNode, mPseudoClassNameFull)

        cf.RazorLocalizer = mLocalizer

        Return mRazorNode
    End Function

    ''' <summary>
    ''' Visits the parse tree depth-first in source order, so AddNode sees the nodes in document
    ''' order. Only the top-level call passes ProgressSteps; nested blocks pass 0. Example: with 4
    ''' children and 20 steps, the bar moves to the initial value plus 5, 10, 15 and 20.
    ''' </summary>
    Private Sub ScanBlock(b As Block, ProgressSteps As Integer, Depth As Integer)
        Dim progressInitial As Integer = ProgressInternal
        Dim childCount As Integer = b.Children.Count
        Dim nodeCount As Integer = 0
        For Each n In b.Children
            If n.IsBlock Then
                Dim childBlock As Block = TryCast(n, Block)
                If childBlock IsNot Nothing Then ScanBlock(childBlock, 0, Depth + 1)
            Else
                Dim childSpan As Span = TryCast(n, Span)
                If childSpan IsNot Nothing Then ScanSpan(childSpan, Depth + 1)
            End If
            nodeCount += 1
            If ProgressSteps > 0 Then
                ' A block with no children never enters the loop, so childCount is never zero
                ' here.
                Dim x As Double = CDbl(nodeCount * ProgressSteps) / CDbl(childCount)
                SetProgressBar(progressInitial + CInt(x))
            End If
        Next
    End Sub

    Private Sub ScanSpan(s As Span, Depth As Integer)
        ' Any code or other non-markup span ends the pending HTML text at its start, so text
        ' broken up by code becomes separate nodes.
        If s.Kind <> SpanKind.Markup Then
            EndOfHtmlText(s.Start)
        End If

        Select Case s.Kind
            Case SpanKind.Code
                ScanSpan_Code(s, Depth + 1)
            Case SpanKind.Markup
                ScanSpan_Markup(s, Depth + 1)
        End Select

    End Sub

    ''' <summary>
    ''' Symbols are consumed with the peek helpers, which treat index i as the last consumed symbol;
    ''' advancing i inside the For loop makes the loop skip the symbols already read.
    ''' </summary>
    Private Sub ScanSpan_Code(s As Span, Depth As Integer)
        Dim ct As Integer = s.Symbols.Count

        For i As Integer = 0 To ct - 1
            Dim t As ISymbol = s.Symbols(i)
            Dim tt As CSharpSymbolType = GetCSharpSymbolType(t)
            Dim startLocation As SourceLocation = s.Start + t.Start

            ' Each string literal becomes a disabled code-string node whose range runs up to the
            ' start of the next symbol, or to the literal's own end when it is the last symbol.
            If tt = CSharpSymbolType.StringLiteral Then
                ' String literal - add string literal node
                Dim sg As SourceLocation
                If i + 1 < ct Then
                    sg = s.Start + s.Symbols(i + 1).Start
                Else
                    sg = startLocation + New SourceLocation(t.Content.Count, 0, t.Content.Count)
                End If

                Dim doubleQuotes As Boolean = False
                ' A literal wrapped as (("text")) gets a range two characters wider on each side
                ' so it covers the parentheses. Example: a literal at column 10 whose range ends
                ' at column 17 gets the range 8 to 19.
                If i - 2 >= 0 AndAlso _
                        i + 2 < ct AndAlso _
                        GetCSharpSymbolType(s.Symbols(i - 2)) = CSharpSymbolType.LeftParenthesis AndAlso _
                        GetCSharpSymbolType(s.Symbols(i - 1)) = CSharpSymbolType.LeftParenthesis AndAlso _
                        GetCSharpSymbolType(s.Symbols(i + 1)) = CSharpSymbolType.RightParenthesis AndAlso _
                        GetCSharpSymbolType(s.Symbols(i + 2)) = CSharpSymbolType.RightParenthesis Then
                    doubleQuotes = True
                    startLocation = New SourceLocation(startLocation.AbsoluteIndex - 2, startLocation.LineIndex, startLocation.CharacterIndex - 2)
                    sg = New SourceLocation(sg.AbsoluteIndex + 2, sg.LineIndex, sg.CharacterIndex + 2)
                End If
                Dim outerPos As String = String.Format("String Literal ({0},{1})", startLocation.LineIndex, startLocation.CharacterIndex)
                ' The first and last characters, the quotes, are stripped.
                Dim t4Raw As String = t.Content.Substring(1, t.Content.Count - 2)
                Dim ssrRow As SourceScanResultsCache.SourceScanResultsRow = Nothing
                AddNode(enumNodeType.ntRazorCodeStringDisabled, outerPos, t4Raw, String.Empty, startLocation, sg, doubleQuotes, ssrRow)

            ElseIf tt = CSharpSymbolType.Identifier Then
                ' Identifier
                '   - Check for "@model" at start of line
                '   - Check for named resource
                '   - Check for call to resource method
                If String.Compare(t.Content, "model", True) = 0 Then
                    ' The model type that follows is skipped in markup up to the next newline; see
                    ' ScanSpan_Markup.
                    mModelLine = True
                ElseIf String.Compare(t.Content, "inject", True) = 0 Then
                    ' "@inject Type Name": the type and name are read from the span that follows
                    ' the directive. Starting j at 0 makes the first peek look at that span's
                    ' second symbol. Name is kept only when the type name ends with
                    ' IViewLocalizer, ignoring case.
                    Dim localizerInterface As String = Nothing
                    Dim localizerName As String = Nothing
                    Dim n As Span = s.Next
                    Dim j As Integer = 0
                    SkipWhitespace(n, j)
                    If PeekSymbolType(n, j) = CSharpSymbolType.Identifier Then
                        localizerInterface = GetDottedSymbol(n, j)
                        SkipWhitespace(n, j)
                        If PeekSymbolType(n, j) = CSharpSymbolType.Identifier Then
                            localizerName = GetDottedSymbol(n, j)
                            If localizerInterface.EndsWith("IViewLocalizer", True, CultureInfo.InvariantCulture) Then
                                mLocalizer = localizerName
                            End If
                        End If
                    End If
                ElseIf String.Compare(t.Content, mLocalizer, True) = 0 Then
                    ' This branch runs only once a localizer name is known: while mLocalizer is
                    ' Nothing, String.Compare treats it as less than any string, so it never
                    ' matches. It matches Localizer["key"]; on any other shape, i stays where the
                    ' matching stopped.
                    Dim iSave As Integer = i
                    SkipWhitespace(s, i)
                    If PeekSymbolType(s, i) = CSharpSymbolType.LeftBracket Then
                        i += 1
                        SkipWhitespace(s, i)
                        If PeekSymbolType(s, i) = CSharpSymbolType.StringLiteral Then
                            i += 1
                            t = s.Symbols(i)
                            SkipWhitespace(s, i)
                            If PeekSymbolType(s, i) = CSharpSymbolType.RightBracket Then
                                i += 1
                                ' Only a literal longer than its two quotes is used. Example: "Hi"
                                ' with its quotes gives the key Hi.
                                If t.Content.Count > 2 Then
                                    Dim lcv = t.Content.Substring(1, t.Content.Count - 2)
                                    Dim replacementString As String = lcv
                                    If mResSet IsNot Nothing Then
                                        Try
                                            ' The resx text replaces the key when present; a
                                            ' missing entry returns Nothing and falls back to the
                                            ' key, and a non-string entry throws
                                            ' InvalidOperationException, which also keeps the key.
                                            replacementString = If(mResSet.GetString(lcv), lcv)
                                        Catch ex As InvalidOperationException
                                        End Try
                                    End If
                                    Dim sg As SourceLocation
                                    ' Here i points at the closing bracket, so the range ends at
                                    ' the next symbol or one character past the bracket.
                                    If i + 1 < ct Then
                                        sg = s.Start + s.Symbols(i + 1).Start
                                    Else
                                        sg = s.Start + s.Symbols(i).Start + New SourceLocation(1, 0, 1)
                                    End If
                                    Dim outerPos As String = String.Format("Localizer ({0},{1})", startLocation.LineIndex, startLocation.CharacterIndex)
                                    Dim newNodeType As enumNodeType = enumNodeType.ntRazorCodeLocalizerEnabled
                                    Dim newOuterStart As SourceLocation = startLocation
                                    ' When the indexer fills the whole span between an '@'
                                    ' transition and markup, it is an inline HTML expression. The
                                    ' node becomes an HTML node and its start moves back one
                                    ' character to include '@'; for example column 5 becomes 4.
                                    If iSave = 0 AndAlso i = ct - 1 AndAlso
                                            s.Previous.Kind = SpanKind.Transition AndAlso
                                            s.Next.Kind = SpanKind.Markup Then
                                        newNodeType = enumNodeType.ntRazorHtmlLocalizerEnabled
                                        newOuterStart = New SourceLocation(startLocation.AbsoluteIndex - 1, startLocation.LineIndex, startLocation.CharacterIndex - 1)
                                    End If
                                    Dim ssrRow As SourceScanResultsCache.SourceScanResultsRow = Nothing
                                    Dim aNode As clsRazorNode = AddNode(newNodeType, outerPos, replacementString, lcv, newOuterStart, sg, False, ssrRow)
                                    ' The string id is keyed by the view's full pseudo class name
                                    ' and the key. The scan row from AddNode gets the same id,
                                    ' because AddNode leaves it null.
                                    aNode.StringId = GetOrCreateStringIdForProperty(mMLProject, mPseudoClassNameFull, lcv, lcv, replacementString)
                                    ssrRow.StringID = aNode.StringId
                                End If
                            End If
                        End If
                    End If
                Else
                    CheckForNamedResource(s, i)
                End If

            ElseIf tt = CSharpSymbolType.Keyword Then
                ' Keyword
                '   - Check for "@using" at start of line
                If String.Compare(t.Content, "using", True) = 0 OrElse String.Compare(t.Content, "imports", True) = 0 Then
                    ' "using X" records X only when some namespace in NamespaceResMap equals X or
                    ' starts with "X."; "using A = B" maps the alias A to B under the same test on
                    ' B.
                    Dim i1 As String = Nothing
                    Dim i2 As String = Nothing
                    Dim i3 As String = Nothing
                    SkipWhitespace(s, i)
                    If PeekSymbolType(s, i) = CSharpSymbolType.Identifier Then
                        i1 = GetDottedSymbol(s, i)
                        SkipWhitespace(s, i)
                        If PeekSymbolType(s, i) = CSharpSymbolType.Assign Then
                            i += 1
                            SkipWhitespace(s, i)
                            If PeekSymbolType(s, i) = CSharpSymbolType.Identifier Then
                                i2 = GetDottedSymbol(s, i)
                                i3 = i2 & "."
                                ' Exit For keeps each using or alias from being added more than
                                ' once per directive.
                                For Each k In mNamedRes.NamespaceResMap.Keys
                                    If k = i2 OrElse k.StartsWith(i3) Then
                                        mNamedRes.AliasMap.Add(i1, i2)
                                        Exit For
                                    End If
                                Next
                            End If
                        Else
                            i3 = i1 & "."
                            For Each k In mNamedRes.NamespaceResMap.Keys
                                If k = i1 OrElse k.StartsWith(i3) Then
                                    mNamedRes.UsingList.Add(i1)
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Collects text outside tags into mText, with mStart and mEnd as its range. Example: for
    ''' "&lt;p&gt;Hello world &lt;/p&gt;", '&lt;' opens a tag, '&gt;' closes it, "Hello" starts the
    ''' text, the space is held as trailing text, "world" appends it, and the next '&lt;' makes
    ''' EndOfHtmlText emit "Hello world", ending at the trailing space.
    ''' </summary>
    Private Sub ScanSpan_Markup(s As Span, Depth As Integer)
        For Each t In s.Symbols
            Dim startLocation As SourceLocation = s.Start + t.Start
            Dim hs As HtmlSymbol = TryCast(t, HtmlSymbol)
            If hs IsNot Nothing Then
                ' HTML symbol
                Select Case hs.Type
                    Case HtmlSymbolType.OpenAngle
                        If mInDoubleQuotes OrElse mInSingleQuotes Then Continue For
                        ' Opening a tag at top level first emits any pending text.
                        If mAngleBracketDepth = 0 Then
                            EndOfHtmlText(startLocation)
                        End If
                        mAngleBracketDepth += 1
                        Continue For
                    Case HtmlSymbolType.CloseAngle
                        If mInDoubleQuotes OrElse mInSingleQuotes Then Continue For
                        mAngleBracketDepth -= 1
                        ' Leaving the outermost tag discards any text gathered, since text inside
                        ' tags is never collected.
                        If mAngleBracketDepth <> 0 Then Continue For
                        mText = String.Empty
                        mTrailingText = String.Empty
                        Continue For
                    Case Else
                        ' Check for quotes
                        If mAngleBracketDepth > 0 Then
                            Select Case hs.Type
                                Case HtmlSymbolType.DoubleQuote
                                    mInDoubleQuotes = Not mInDoubleQuotes
                                Case HtmlSymbolType.SingleQuote
                                    mInSingleQuotes = Not mInSingleQuotes
                            End Select
                        End If
                End Select

                ' Whitespace-only and empty symbols are ignored until text has started; after
                ' that, whitespace is held as trailing text.
                If mAngleBracketDepth <> 0 OrElse Not HasContent(t.Content) Then Continue For
                If IsNullOrEmpty(mText) Then
                    ' A new text run never starts on the "@model" line; the flag is cleared by the
                    ' first newline seen while no text is pending.
                    If mModelLine Then
                        If hs.Type = HtmlSymbolType.NewLine Then
                            mModelLine = False
                        End If
                    ElseIf hs.Type <> HtmlSymbolType.WhiteSpace AndAlso _
                            hs.Type <> HtmlSymbolType.NewLine AndAlso _
                            t.Content.Trim.Length <> 0 Then
                        mStart = startLocation
                        mEndValid = False
                        mText = t.Content
                        mTrailingText = String.Empty
                    End If
                Else
                    If hs.Type = HtmlSymbolType.WhiteSpace OrElse hs.Type = HtmlSymbolType.NewLine Then
                        ' Only the first whitespace after text sets mEnd, so a run of spaces and
                        ' newlines ends the range where the run begins.
                        If Not mEndValid Then mEnd = startLocation
                        mEndValid = True
                        mTrailingText &= t.Content
                    Else
                        ' Held-back whitespace is part of the text when more text follows it.
                        If mEndValid Then
                            mText &= mTrailingText
                            mTrailingText = String.Empty
                            mEndValid = False
                        End If
                        mText &= t.Content
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Emits the pending text as a disabled HTML-string node, but only at top level and only when
    ''' text is present. When no trailing whitespace set mEnd, the range ends at CurrentLocation.
    ''' </summary>
    Private Sub EndOfHtmlText(CurrentLocation As SourceLocation)
        If mAngleBracketDepth = 0 AndAlso HasContent(mText) Then
            If Not mEndValid Then mEnd = CurrentLocation
            Dim outerPos As String = String.Format("HTML Text ({0},{1})", mStart.LineIndex, mStart.CharacterIndex)
            Dim ssrRow As SourceScanResultsCache.SourceScanResultsRow = Nothing
            AddNode(enumNodeType.ntRazorHtmlStringDisabled, outerPos, mText, String.Empty, mStart, mEnd, False, ssrRow)
            mText = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Maps a VB Razor symbol kind to the closest C# kind; date literals count as string literals,
    ''' and both '&amp;' and '+' map to Plus.
    ''' </summary>
    Private Function VBSymbolToCSharpSymbol(vbst As VBSymbolType) As CSharpSymbolType
        Select Case vbst
            Case VBSymbolType.Unknown
                VBSymbolToCSharpSymbol = CSharpSymbolType.Unknown
            Case VBSymbolType.WhiteSpace
                VBSymbolToCSharpSymbol = CSharpSymbolType.WhiteSpace
            Case VBSymbolType.NewLine
                VBSymbolToCSharpSymbol = CSharpSymbolType.NewLine
            Case VBSymbolType.Comment
                VBSymbolToCSharpSymbol = CSharpSymbolType.Comment
            Case VBSymbolType.Identifier
                VBSymbolToCSharpSymbol = CSharpSymbolType.Identifier
            Case VBSymbolType.Keyword
                VBSymbolToCSharpSymbol = CSharpSymbolType.Keyword
            Case VBSymbolType.IntegerLiteral
                VBSymbolToCSharpSymbol = CSharpSymbolType.IntegerLiteral
            Case VBSymbolType.FloatingPointLiteral
                VBSymbolToCSharpSymbol = CSharpSymbolType.RealLiteral
            Case VBSymbolType.StringLiteral
                VBSymbolToCSharpSymbol = CSharpSymbolType.StringLiteral
            Case VBSymbolType.CharacterLiteral
                VBSymbolToCSharpSymbol = CSharpSymbolType.CharacterLiteral
            Case VBSymbolType.DateLiteral
                VBSymbolToCSharpSymbol = CSharpSymbolType.StringLiteral
            Case VBSymbolType.RightBrace
                VBSymbolToCSharpSymbol = CSharpSymbolType.RightBrace
            Case VBSymbolType.LeftBrace
                VBSymbolToCSharpSymbol = CSharpSymbolType.LeftBrace
            Case VBSymbolType.LeftParenthesis
                VBSymbolToCSharpSymbol = CSharpSymbolType.LeftParenthesis
            Case VBSymbolType.RightParenthesis
                VBSymbolToCSharpSymbol = CSharpSymbolType.RightParenthesis
            Case VBSymbolType.Hash
                VBSymbolToCSharpSymbol = CSharpSymbolType.Hash
            Case VBSymbolType.Comma
                VBSymbolToCSharpSymbol = CSharpSymbolType.Comma
            Case VBSymbolType.Dot
                VBSymbolToCSharpSymbol = CSharpSymbolType.Dot
            Case VBSymbolType.Colon
                VBSymbolToCSharpSymbol = CSharpSymbolType.Colon
            Case VBSymbolType.Concatenation
                VBSymbolToCSharpSymbol = CSharpSymbolType.Plus
            Case VBSymbolType.QuestionMark
                VBSymbolToCSharpSymbol = CSharpSymbolType.QuestionMark
            Case VBSymbolType.Subtract
                VBSymbolToCSharpSymbol = CSharpSymbolType.Minus
            Case VBSymbolType.Add
                VBSymbolToCSharpSymbol = CSharpSymbolType.Plus
            Case VBSymbolType.LessThan
                VBSymbolToCSharpSymbol = CSharpSymbolType.LessThan
            Case VBSymbolType.GreaterThan
                VBSymbolToCSharpSymbol = CSharpSymbolType.GreaterThan
            Case VBSymbolType.Equal
                VBSymbolToCSharpSymbol = CSharpSymbolType.Assign
            Case VBSymbolType.RightBracket
                VBSymbolToCSharpSymbol = CSharpSymbolType.RightBracket
            Case VBSymbolType.LeftBracket
                VBSymbolToCSharpSymbol = CSharpSymbolType.LeftBracket
            Case VBSymbolType.Transition
                VBSymbolToCSharpSymbol = CSharpSymbolType.Transition
            Case VBSymbolType.RazorCommentTransition
                VBSymbolToCSharpSymbol = CSharpSymbolType.RazorCommentTransition
            Case VBSymbolType.RazorCommentStar
                VBSymbolToCSharpSymbol = CSharpSymbolType.RazorCommentStar
            Case VBSymbolType.RazorComment
                VBSymbolToCSharpSymbol = CSharpSymbolType.RazorComment
            Case Else
                VBSymbolToCSharpSymbol = CSharpSymbolType.Unknown
        End Select
    End Function

    ''' <summary>
    ''' Only plain text and whitespace have C# counterparts; every other HTML kind maps to Unknown.
    ''' </summary>
    Private Function HtmlSymbolToCSharpSymbol(htst As HtmlSymbolType) As CSharpSymbolType
        Select Case htst
            Case HtmlSymbolType.Text
                HtmlSymbolToCSharpSymbol = CSharpSymbolType.Identifier
            Case HtmlSymbolType.WhiteSpace
                HtmlSymbolToCSharpSymbol = CSharpSymbolType.WhiteSpace
            Case Else
                HtmlSymbolToCSharpSymbol = CSharpSymbolType.Unknown
        End Select
    End Function

    ''' <summary>
    ''' Returns the type of the symbol after index i, or Unknown past the end, so the callers'
    ''' chains of checks stop at the span's end.
    ''' </summary>
    Private Function PeekSymbolType(s As Span, i As Integer) As CSharpSymbolType
        If i + 1 < s.Symbols.Count Then
            PeekSymbolType = GetCSharpSymbolType(s.Symbols(i + 1))
        Else
            PeekSymbolType = CSharpSymbolType.Unknown
        End If

    End Function

    ''' <summary>
    ''' Leaves i on the last whitespace symbol, so the next peek sees the first non-whitespace one.
    ''' </summary>
    Private Sub SkipWhitespace(s As Span, ByRef i As Integer)
        While PeekSymbolType(s, i) = CSharpSymbolType.WhiteSpace
            i += 1
        End While
    End Sub

    ''' <summary>
    ''' Reads Identifier(.Identifier)* after index i and leaves i on its last symbol. Example: after
    ''' "using", with symbols System . Web, it returns "System.Web". An identifier ending in ';' is
    ''' added without the ';' and ends the read with i not moved past it.
    ''' </summary>
    Private Function GetDottedSymbol(s As Span, ByRef i As Integer) As String
        Dim c As Integer = s.Symbols.Count
        Dim result As String = String.Empty
        Dim inDots As Boolean = False

        While i + 1 < c
            Dim t As ISymbol = s.Symbols(i + 1)
            Dim tt As CSharpSymbolType = GetCSharpSymbolType(t)
            If inDots AndAlso tt = CSharpSymbolType.Dot Then
                i += 1
                inDots = False
                result &= "."
            ElseIf Not inDots AndAlso tt = CSharpSymbolType.Identifier Then
                If t.Content.EndsWith(";") Then
                    Dim s3 As String = t.Content.Substring(0, t.Content.Length - 1)
                    result &= s3
                    Exit While
                End If
                i += 1
                inDots = True
                result &= t.Content
            Else
                Exit While
            End If
        End While

        Return result
    End Function

    ''' <summary>
    ''' First tries the identifier alone as a resource name; if that fails, it walks the dotted
    ''' chain that follows. The first part is resolved through AliasMap, and each member is checked
    ''' against the qualifier built so far. Example: for Res.Strings.Hi it checks Res, then Strings
    ''' with the qualifier Res, then Hi with Res.Strings. The chain is consumed through i even when
    ''' nothing matches.
    ''' </summary>
    Private Sub CheckForNamedResource(s As Span, ByRef i As Integer)
        Dim iSave As Integer = i
        Dim c As Integer = s.Symbols.Count
        Dim t As ISymbol = s.Symbols(i)
        Dim startLocation As SourceLocation = s.Start + t.Start
        Dim endLocation As SourceLocation
        endLocation = Nothing
        Dim namedResource As clsResourceString = mNamedRes.CheckForNamedResource(Nothing, t.Content)
        If namedResource IsNot Nothing Then
            ' The range ends at the end of the matched identifier.
            endLocation = s.Start + t.Start + New SourceLocation(t.Content.Count, 0, t.Content.Count)
        Else

            Dim identifierTooFar As String = t.Content
            Dim allowDot As Boolean = True

            If mNamedRes.AliasMap.ContainsKey(identifierTooFar) Then
                identifierTooFar = mNamedRes.AliasMap(identifierTooFar)
            End If

            While i + 1 < c
                Dim t2 As ISymbol = s.Symbols(i + 1)
                Dim tt As CSharpSymbolType = GetCSharpSymbolType(t2)
                If allowDot AndAlso tt = CSharpSymbolType.Dot Then
                    i += 1
                    allowDot = False
                ElseIf Not allowDot AndAlso tt = CSharpSymbolType.Identifier Then
                    i += 1
                    allowDot = True
                    namedResource = mNamedRes.CheckForNamedResource(identifierTooFar, t2.Content)
                    If namedResource IsNot Nothing Then
                        endLocation = s.Start + t2.Start + New SourceLocation(t2.Content.Count, 0, t2.Content.Count)
                        Exit While
                    End If
                    identifierTooFar &= "." & t2.Content
                Else
                    Exit While
                End If
            End While
        End If

        If namedResource IsNot Nothing Then
            Dim newNodeType As enumNodeType = enumNodeType.ntRazorCodeStringEnabled
            Dim newOuterStart As SourceLocation = startLocation
            ' As with the localizer, an identifier that fills the span between '@' and markup
            ' becomes an HTML node starting one character earlier to include '@'.
            If iSave = 0 AndAlso i = c - 1 AndAlso
                    s.Previous.Kind = SpanKind.Transition AndAlso
                    s.Next.Kind = SpanKind.Markup Then
                newNodeType = enumNodeType.ntRazorHtmlStringEnabled
                newOuterStart = New SourceLocation(startLocation.AbsoluteIndex - 1, startLocation.LineIndex, startLocation.CharacterIndex - 1)
            End If
            AddNamedResourceNode(namedResource, newNodeType, newOuterStart, endLocation)
        End If

    End Sub

    Private Sub AddNamedResourceNode(NamedResource As clsResourceString, NewNodeType As enumNodeType, _
            OuterPos As SourceLocation, OuterEnd As SourceLocation)
        Dim nodeOuterPosition As String = String.Empty
        If NewNodeType = enumNodeType.ntRazorHtmlStringEnabled Then
            nodeOuterPosition = String.Format("HTML Text ({0},{1})", OuterPos.LineIndex, OuterPos.CharacterIndex)
        Else
            nodeOuterPosition = String.Format("String Literal ({0},{1})", OuterPos.LineIndex, OuterPos.CharacterIndex)
        End If
        Dim ssrRow As SourceScanResultsCache.SourceScanResultsRow = Nothing
        Dim Node As clsRazorNode = AddNode(NewNodeType, nodeOuterPosition, NamedResource.Text, NamedResource.ResourceName, OuterPos, OuterEnd, False, ssrRow)
        ' The string id is keyed by the resx file name and resource name.
        Node.StringId = GetOrCreateStringIdForProperty(mMLProject, NamedResource.ResourceFile.FileName, NamedResource.ResourceName, NamedResource.ResourceName, NamedResource.Text)
        ssrRow.StringID = Node.StringId
    End Sub

    ''' <summary>
    ''' Matches the node against the existing child at mNextIndex. Enabled types must have the same
    ''' resource name and other types the same original text. A match is reused and given fresh
    ''' positions; a mismatch removes that child and all later ones, and a new node is appended.
    ''' Either way a scan results row is returned through ssrRow with its StringID null.
    ''' </summary>
    Private Function AddNode(NewNodeType As enumNodeType, NodeName As String, Text As String, ResourceName As String, OuterPos As SourceLocation, OuterEnd As SourceLocation, IsHiddenString As Boolean, ByRef ssrRow As SourceScanResultsCache.SourceScanResultsRow) As clsRazorNode
        AddNode = Nothing
        If mNextIndex < mRazorNode.Nodes.Count Then
            Dim origNode As clsRazorNode = TryCast(mRazorNode.Nodes(mNextIndex), clsRazorNode)
            If origNode IsNot Nothing AndAlso origNode.NodeType = NewNodeType Then
                If IsEnabled(NewNodeType) Then
                    If origNode.FullName = ResourceName Then
                        AddNode = origNode
                    End If
                ElseIf origNode.OriginalText = Text Then
                    AddNode = origNode
                End If
            End If
            If AddNode IsNot Nothing Then
                AddNode.Name = NodeName
                AddNode.SetPositions(OuterPos, OuterEnd)
                AddNode.IsHiddenString = IsHiddenString
            Else
                For i As Integer = mRazorNode.Nodes.Count - 1 To mNextIndex Step -1
                    mRazorNode.Nodes.RemoveAt(i)
                Next
            End If
        End If

        If AddNode Is Nothing Then
            AddNode = New clsRazorNode(NewNodeType, mMLProject, NodeName, mCompInternalName, Text, OuterPos, OuterEnd, mRazorNode.File)
            mRazorNode.Nodes.Add(AddNode)
            AddNode.IsHidden = False
            AddNode.IsHiddenString = IsHiddenString
            AddNode.IsHiddenBlock = False
            AddNode.StringId = -1
            AddNode.IsVerbatim = False
            AddNode.FullName = ResourceName
            AddNode.ClassName = mPseudoClassNameFull
            ' The sort key is the absolute offset padded to six digits, so offset 42 gives 000042.
            AddNode.SortKey = String.Format("{0:000000}", OuterPos.AbsoluteIndex)
        End If

        mNextIndex += 1

        Dim rowId As Integer = mMLProject.NextSourceScanID()
        ssrRow = mMLProject.SourceScanResults.AddSourceScanResultsRow( _
            rowId, _
            mCompInternalName, _
            OuterPos.LineIndex, _
            OuterPos.CharacterIndex, _
            -1, _
            Text, _
            AddNode.IsHidden, _
            -1, _
            OuterPos.LineIndex, _
            OuterPos.LineIndex, _
            False, _
            False, _
            AddNode.Name, _
            -1, _
            AddNode.FullName, _
            AddNode.IsHiddenString, _
            False, _
            mPseudoClassNameFull, _
            False)
        AddNode.SourceScanID = rowId
        ssrRow.SetStringIDNull()
    End Function

    ''' <summary>
    ''' Looks for the view's resx file in the project's ASP.NET Core resource folder, first as the
    ''' dotted name such as Views.Home.Index.resx and then as the folder path Views\Home\Index.resx.
    ''' With neither file present, or on a read error, mResSet stays Nothing and localizer keys are
    ''' used as their own text.
    ''' </summary>
    Private Sub OpenResourceSet()
        CloseResourceSet()
        mResSetChecked = True

        Dim resxDir As String = Path.Combine(mMLProject.BaseDirectory, mMLProject.AspNetCoreResourceDirectory)
        Dim resxPath As String
        Dim resxPath1 As String = Path.Combine(resxDir, mPseudoClassNameRelative) & ".resx"
        Dim resxPath2 As String = Path.Combine(resxDir, mRelativeName) & ".resx"

        If File.Exists(resxPath1) Then
            resxPath = resxPath1
        ElseIf File.Exists(resxPath2) Then
            resxPath = resxPath2
        Else
            resxPath = Nothing
        End If

        If Not HasContent(resxPath) Then
            ' It's OK - this page doesn't have any resources
            Return
        End If

        Using reader As New ResXResourceReader(resxPath, mMLProject.TypeResolver)
            If reader IsNot Nothing Then
                ' BasePath lets file references inside the resx be resolved relative to the resx
                ' folder.
                reader.BasePath = Path.GetDirectoryName(resxPath)
                Try
                    mResSet = New ResourceSet(reader)
                    Log("Resx file opened: {0}", resxPath)
                Catch ex As Exception
                    mResSet = Nothing
                    Log("Exception reading resx file: {0}", resxPath)
                    Log(ex.GetType.ToString)
                    Log(ex.Message)
                    Log(ex.StackTrace)
                End Try
            Else
                Log("Failed to open resx file: {0}", resxPath)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Called both by Dispose and at the start of each OpenResourceSet, so at most one resource set
    ''' is held.
    ''' </summary>
    Private Sub CloseResourceSet()
        If mResSet IsNot Nothing Then
            mResSet.Dispose()
            mResSet = Nothing
        End If
        mResSetChecked = False
    End Sub

    ''' <summary>
    ''' The C# kind of a Razor symbol; Unknown for a symbol of the markup.
    ''' </summary>
    Private Shared Function GetCSharpSymbolType(ByVal Symbol As ISymbol) As CSharpSymbolType
        ' VB and HTML symbols are not CSharpSymbol instances, so they map to Unknown here.
        Dim CsSymbol As CSharpSymbol = TryCast(Symbol, CSharpSymbol)
        If CsSymbol Is Nothing Then Return CSharpSymbolType.Unknown
        Return CsSymbol.Type
    End Function

End Class
