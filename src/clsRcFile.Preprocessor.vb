' Preprocessing for a resource script (RC file): adding a dialog resource, mapping the file's
' LANGUAGE and #if/#endif structure, filtering dialog controls by style, and carrying TEXTINCLUDE
' 3 lines across languages. InsertDialogResource reads the backup made by RenameFileToBackup and
' writes a fresh copy at mFullPath, placing the new dialog in the section of the project's
' original language. DetectConditionalCompilation rebuilds mBlockList and mInsertionPoint on every
' call, giving each block a culture and recording the last block of each RESOURCE_DLL section per
' culture name. PreProcessTextInclude3 must fill mFromTextInclude3 before ExportTextInclude3
' writes it out with per-language include paths, and both use FindIncludeFile to locate headers
' through the VC project's include directories.
Option Explicit On
Option Strict Off
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Globalization

Partial Friend Class clsRcFile

    ''' <summary>
    ''' Copies the backup line by line to mFullPath. Just before the first DIALOG or DIALOGEX header
    ''' found outside any BEGIN/END block, inside a LANGUAGE section whose culture name equals the
    ''' project's original IETF tag, it writes DialogResource followed by a blank line. If no such
    ''' header exists, the dialog is appended at the end of the file, with a blank line on each
    ''' side.
    ''' </summary>
    Private Sub InsertDialogResource(DialogResource As String)

        Dim LCID As Integer

        Dim BackupFileName As String = Nothing

        ' Nothing is read or written unless the backup step reports success and supplies the
        ' backup path through BackupFileName.
        If RenameFileToBackup(mFullPath, BackupFileName) Then

            Dim sr As StreamReader
            Dim sw As StreamWriter


            Try
                ' Encoding.Default is used only when detection finds no byte order mark, so UTF-8
                ' and UTF-16 files with a BOM are still read correctly.
                sr = New StreamReader(BackupFileName, System.Text.Encoding.Default, True) 'detectEncoding:=True
            Catch ex As Exception
                clsMessage.ShowMessage(String.Format(MLString.ml_string(1417, "Failed to open (backup) file{0}{2}{0}in order to update the resource file{0}{1}"), vbCrLf, mFullPath, BackupFileName), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                sr = Nothing
            End Try
            Try
                ' False truncates any existing file, and the output is always written as UTF-16
                ' (Encoding.Unicode), whatever the input encoding was.
                sw = New StreamWriter(mFullPath, False, System.Text.Encoding.Unicode)
            Catch ex As Exception
                Log("Failed to open output file {0}", mFullPath)
                clsMessage.ShowMessage(String.Format(MLString.ml_string(1416, "Failed to open resource file {0}{1}{0}in order to update the resources"), vbCrLf, mFullPath), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                sw = Nothing
            End Try

            ' Both streams must be open. A failure in either skips the copy, but the cleanup below
            ' still closes whichever stream did open.
            If sr IsNot Nothing AndAlso sw IsNot Nothing Then

                Dim mc As MatchCollection

                Dim InputLine As String

                Dim InsertionPointFound As Boolean = False
                Dim LanguageCulture As CultureInfo = Nothing
                Dim OriginalIetfTag As String = Nothing
                Dim LanguageLevel As Integer = 0
                Dim InInsertionPointLevel As Boolean = False

                ' Holds the culture name that LANGUAGE sections are compared against. It is read
                ' once because it does not change during the copy.
                OriginalIetfTag = mMLProject.OriginalIetfTag

                Do

                    InputLine = sr.ReadLine()
                    If InputLine IsNot Nothing Then

                        ' Once the dialog has been written, the remaining lines are copied without
                        ' being tokenized.
                        If Not InsertionPointFound Then


                            mc = RegExTokens.Matches(InputLine)

                            If mc.Count > 0 Then

                                ' The first token is compared case-sensitively here, unlike
                                ' DetectConditionalCompilation, which upper-cases it.
                                Select Case mc(0).Value

                                    Case "LANGUAGE"

                                        If mc.Count >= 3 Then

                                            ' The second and third tokens are the language and
                                            ' sublanguage symbols, for example LANG_FRENCH and
                                            ' SUBLANG_FRENCH. They are turned into an LCID and a
                                            ' CultureInfo.
                                            LcidAndCultureForLangSubLang(mc(1).Value, mc(2).Value, LCID, LanguageCulture)

                                            ' The flag stays set until the next LANGUAGE
                                            ' statement, so every dialog header up to then is a
                                            ' possible insertion point.
                                            InInsertionPointLevel = (LanguageCulture.Name = OriginalIetfTag)


                                        End If

                                    Case "BEGIN", "{"
                                        ' LanguageLevel counts BEGIN/{ nesting, so DIALOG text
                                        ' that appears inside a resource body is never taken as a
                                        ' resource header.
                                        LanguageLevel += 1


                                    Case "END", "}"

                                        ' Depth is kept at zero or above, so an unmatched END
                                        ' cannot make later headers look nested.
                                        If LanguageLevel > 0 Then
                                            LanguageLevel -= 1
                                        End If

                                    Case Else


                                        ' A resource header has the form "ID TYPE ...". For
                                        ' example, "IDD_ABOUT DIALOGEX 0, 0, 170, 62" gives mc(1)
                                        ' = "DIALOGEX".
                                        If mc.Count >= 2 Then

                                            Select Case mc(1).Value
                                                Case "DIALOG", "DIALOGEX"
                                                    If LanguageLevel = 0 Then


                                                        If InInsertionPointLevel Then
                                                            ' The new dialog is written before the current input
                                                            ' line is echoed below, so it comes ahead of the
                                                            ' first existing dialog of that language.
                                                            sw.WriteLine(DialogResource)
                                                            sw.WriteLine()
                                                            InsertionPointFound = True
                                                        End If

                                                    End If
                                            End Select 'case DIALOG, DIALOGEX

                                        End If 'Dialog tag dialog item (token count > 1)


                                End Select 'Major token in dialog item
                            End If ' in a multiLanguage dialog item
                        End If 'InsertionPointFound
                        ' Every input line, including the header that triggered the insertion, is
                        ' copied unchanged.
                        sw.WriteLine(InputLine)
                    End If

                Loop Until InputLine Is Nothing

                ' Fallback when no dialog of the original language was found before end of file.
                If Not InsertionPointFound Then
                    sw.WriteLine()
                    sw.WriteLine(DialogResource)
                    sw.WriteLine()
                End If

            End If
            ' The writer is closed first so its buffer is flushed to mFullPath. Both streams are
            ' released even when the copy was skipped.
            If sw IsNot Nothing Then
                sw.Close()
                sw.Dispose()
                sw = Nothing
            End If

            If sr IsNot Nothing Then
                sr.Close()
                sr.Dispose()
                sr = Nothing
            End If

        End If


    End Sub


    ''' <summary>
    ''' Find #if/#ifdef/#else/#endif/#elif conditional compilation directives
    ''' </summary>
    ''' <param name="FileName"></param>
    ''' <remarks></remarks>
    Private Sub DetectConditionalCompilation(ByVal FileName As String)

        ' Splits on runs of whitespace. It is used both to separate a keyword from the rest of the
        ' line and to split argument lists.
        Dim prog As New Regex("\s+") ' Program to parse lines of the RC file

        Dim sr As StreamReader

        Dim InputLine As String

        Dim InputTokens() As String, Value As String

        Dim LanguageNLS As Integer
        Dim LanguageCulture As CultureInfo = Nothing

        ' The three-letter language tag from a pending RESOURCE_DLL #if. An empty tag together
        ' with level -1 means no such section is open.
        Dim ResDllTag As String = ""
        Dim ResDllTagLevel As Integer = -1
        Dim LineNumber As Integer = 0

        ' Kind of the most recently appended block. It decides whether comment and content lines
        ' start a new block or extend the current one.
        Dim CurType As BlockType = BlockType.None

        ' Current #if nesting depth. Each block is stored with this level, and an #endif block
        ' gets the level of the #if it closes.
        Dim HashifLevel As Integer = 0
        ' BEGIN/END depth inside a resource body. It is used to tell when a DIALOG/MENU-style body
        ' ends.
        Dim InBeginEndBlock As Integer = 0

        ' True from a DIALOG, MENU, ACCELERATORS, RCDATA or TOOLBAR header at depth zero until its
        ' body closes. LANGUAGE lines inside such a body are ignored.
        Dim InContentsBlock As Boolean = False
        ' Set inside an #ifdef APSTUDIO_INVOKED section. While it is set, no insertion point is
        ' recorded for a closing RESOURCE_DLL #endif.
        Dim ApstudioInvoked As Boolean = False
        Dim ApstudioInvokedLevel As Integer = -1

        SaveFileIfOpen(FileName)

        ' Both collections are replaced on every call, so results from a previous scan never mix
        ' with this one.
        mBlockList = New List(Of BlockInfo)
        mInsertionPoint = New Dictionary(Of String, Integer)

        Try
            sr = New StreamReader(FileName, System.Text.Encoding.Default, True) 'detectEncoding:=True
        Catch ex As Exception
            Log("Failed to open file {0}", FileName)
            sr = Nothing
        End Try
        If sr IsNot Nothing Then

            Do

                InputLine = sr.ReadLine()
                LineNumber += 1

                ' Empty and blank lines are skipped but still counted, so each block's Line value
                ' is the file's 1-based line number.
                If InputLine IsNot Nothing AndAlso InputLine.Length > 0 Then
                    Dim TrimmedLine As String = InputLine.TrimStart()
                    If TrimmedLine.Length > 0 Then

                        ' Split with a count of 2 keeps the keyword and the rest of the line. For
                        ' example, "LANGUAGE LANG_FRENCH, SUBLANG_FRENCH" gives "LANGUAGE" and
                        ' "LANG_FRENCH, SUBLANG_FRENCH".
                        InputTokens = prog.Split(TrimmedLine, 2)
                        If InputTokens IsNot Nothing AndAlso _
                                        InputTokens.Length > 0 AndAlso _
                                        InputTokens(0).Length > 0 Then

                            Select Case InputTokens(0).ToUpper() 'token

                                Case "LANGUAGE"

                                    If InContentsBlock Then
                                        Log("DetectConditionalCompilation ignoring LANGUAGE statement in resource definition")
                                    Else

                                        If InputTokens.Length > 1 Then
                                            Value = InputTokens(1)
                                            ' Commas become spaces before splitting, so
                                            ' "LANG_FRENCH, SUBLANG_FRENCH" yields the two symbols
                                            ' "LANG_FRENCH" and "SUBLANG_FRENCH".
                                            Value = Value.Replace(",", " ")
                                            InputTokens = prog.Split(Value)
                                            If InputTokens IsNot Nothing AndAlso InputTokens.Length > 0 Then

                                                LcidAndCultureForLangSubLang(InputTokens(0), InputTokens(1), LanguageNLS, LanguageCulture)

                                                CurType = BlockType.Language

                                                ' The Language block is stored at the current #if
                                                ' level. The matching #endif looks for it by that
                                                ' level.
                                                mBlockList.Add(New BlockInfo(BlockType.Language, LineNumber, LanguageCulture, HashifLevel, InputLine))

                                                ' A LANGUAGE statement for a different language ends
                                                ' a pending RESOURCE_DLL section. For example, with
                                                ' a pending tag "FRA", LANG_GERMAN gives "DEU", so
                                                ' the tag is cleared.
                                                If ResDllTag.Length > 0 AndAlso LanguageCulture.ThreeLetterWindowsLanguageName <> ResDllTag Then ' end of a #if (!=, null) RESOURCE_DLL statement
                                                    ResDllTag = ""
                                                    ResDllTagLevel = -1
                                                End If

                                            End If

                                        End If

                                    End If

                                Case "#IF", "#IFDEF", "#IFNDEF"

                                    CurType = BlockType.HashIf
                                    HashifLevel += 1

                                    ' The level is stored so that only the #endif at that same
                                    ' depth clears the APSTUDIO_INVOKED flag.
                                    If InputTokens.Length > 1 AndAlso InputTokens(1) = "APSTUDIO_INVOKED" Then
                                        ApstudioInvoked = True
                                        ApstudioInvokedLevel = HashifLevel
                                    Else

                                        Dim mc As Match
                                        ' When the line matches the RESOURCE_DLL pattern, its
                                        ' "tag" group and the new depth mark a section whose
                                        ' closing #endif records an insertion point.
                                        mc = RegExResDll.Match(InputLine)
                                        If mc.Success Then
                                            ResDllTag = mc.Groups("tag").Value
                                            ResDllTagLevel = HashifLevel
                                        End If

                                    End If

                                    ' #if blocks carry no culture. The culture is filled in only
                                    ' on the Language block found when the #endif arrives.
                                    mBlockList.Add(New BlockInfo(BlockType.HashIf, LineNumber, Nothing, HashifLevel, InputLine))


                                Case "#ENDIF"


                                    ' Starts from the culture of the latest LANGUAGE statement. It
                                    ' becomes Nothing if any block walked back over carries a
                                    ' different culture.
                                    Dim CurrentCulture As CultureInfo = LanguageCulture ' LCID

                                    ' Walks backward through blocks still inside the closing #if.
                                    ' It stops at the first block with a lower level, or at the
                                    ' Language block of this level, or of the pending RESOURCE_DLL
                                    ' level.
                                    For i As Integer = mBlockList.Count - 1 To 0 Step -1

                                        If mBlockList(i).Level < HashifLevel Then
                                            'no Language tag between #if and #endif
                                            Exit For
                                        End If
                                        ' The #endif of an AFX_RESOURCE_DLL or AFX_TARG_ section also takes a LANGUAGE
                                        ' statement in a nested #ifdef _WIN32, as in older files and in the blocks
                                        ' ExportRcStringsCommon appends.
                                        If mBlockList(i).Type = BlockType.Language AndAlso _
                                            (mBlockList(i).Level = HashifLevel OrElse HashifLevel = ResDllTagLevel) Then

                                            'a Language tag between #if and #endif was found
                                            mBlockList(i).ci = CurrentCulture

                                            ' When the Language block's own line text names
                                            ' AFX_RESOURCE_DLL or AFX_TARG_, the current culture
                                            ' is dropped, so the blocks that follow get no
                                            ' culture.
                                            If mBlockList(i).LineText.Contains("AFX_RESOURCE_DLL") OrElse mBlockList(i).LineText.Contains("AFX_TARG_") Then

                                                LanguageCulture = Nothing ' LCID ignores contents of this conditional compilation block

                                            End If

                                            ' Closing the RESOURCE_DLL section clears the tag.
                                            ' Outside APSTUDIO_INVOKED, it records as insertion
                                            ' point the index of the last block before this
                                            ' #endif, keyed by culture name. A later section for
                                            ' the same culture replaces the earlier entry.
                                            If HashifLevel = ResDllTagLevel AndAlso CurrentCulture IsNot Nothing Then
                                                ResDllTag = ""
                                                ResDllTagLevel = -1
                                                If ApstudioInvoked = False Then
                                                    mInsertionPoint.Item(CurrentCulture.Name) = mBlockList.Count - 1
                                                End If
                                            End If
                                            ' Leaving the APSTUDIO_INVOKED section lets later
                                            ' RESOURCE_DLL sections record insertion points again.
                                            If HashifLevel = ApstudioInvokedLevel Then
                                                ApstudioInvoked = False
                                                ApstudioInvokedLevel = -1
                                            End If

                                            'Found matching #if (def) for #endif, check for consecutive comments 
                                            'before the #If
                                            If i > 0 AndAlso mBlockList(i - 1).Type = BlockType.CommentsOnly Then
                                                ' A comment block directly before the #if gets the
                                                ' same culture, so it travels with the conditional
                                                ' section it introduces.
                                                mBlockList(i - 1).ci = CurrentCulture
                                            End If


                                            Exit For

                                        ElseIf CurrentCulture IsNot Nothing AndAlso mBlockList(i).ci IsNot CurrentCulture Then
                                            ' an #endif precedes the level of CurrentCulture
                                            CurrentCulture = Nothing
                                        End If

                                    Next

                                    ' The #endif block is added before the level drops, so it
                                    ' carries the same level as its #if and the culture worked out
                                    ' above, or Nothing.
                                    CurType = BlockType.HashEndIf
                                    mBlockList.Add(New BlockInfo(BlockType.HashEndIf, LineNumber, CurrentCulture, HashifLevel, InputLine))
                                    HashifLevel -= 1

                                Case Else

                                    If InputTokens(0).StartsWith("//") Then
                                        If (CurType <> BlockType.HashEndIf OrElse LineNumber > mBlockList(mBlockList.Count - 1).Line + 1) AndAlso CurType <> BlockType.CommentsOnly Then
                                            CurType = BlockType.CommentsOnly
                                            mBlockList.Add(New BlockInfo(BlockType.CommentsOnly, LineNumber, LanguageCulture, HashifLevel, InputLine))
                                        End If

                                    Else

                                        ' At the first non-comment line after a comment run, the
                                        ' comment block joins the content. It is removed if
                                        ' content came just before it; otherwise it is retyped as
                                        ' Content, so leading comments stay with what they
                                        ' describe.
                                        If CurType = BlockType.CommentsOnly Then
                                            CurType = BlockType.Content
                                            If mBlockList.Count > 1 AndAlso mBlockList(mBlockList.Count - 2).Type = BlockType.Content Then
                                                mBlockList.RemoveAt(mBlockList.Count - 1)

                                            Else
                                                mBlockList(mBlockList.Count - 1).Type = BlockType.Content
                                            End If
                                        ElseIf CurType <> BlockType.Content Then
                                            ' must be a link
                                            CurType = BlockType.Content

                                            ' Starts a content block after any #if, #endif or
                                            ' Language block. Lines that follow extend it until
                                            ' the block kind changes.
                                            mBlockList.Add(New BlockInfo(BlockType.Content, LineNumber, LanguageCulture, HashifLevel, InputLine))
                                        End If

                                        Select Case InputTokens(0).ToUpper()

                                            Case "BEGIN", "{"
                                                InBeginEndBlock += 1

                                            Case "END", "}"
                                                If InBeginEndBlock > 0 Then
                                                    InBeginEndBlock -= 1

                                                    ' Returning to depth zero ends the resource body, so
                                                    ' LANGUAGE statements are honoured again.
                                                    If InBeginEndBlock = 0 Then
                                                        InContentsBlock = False
                                                    End If
                                                End If

                                            Case Else

                                                ' The second word of a line names the resource type.
                                                ' For example, "IDD_MAIN DIALOGEX 0, 0, 200, 100"
                                                ' gives "DIALOGEX", which opens a contents block
                                                ' when at depth zero.
                                                If InputTokens.Length > 1 Then

                                                    ' search for content block types
                                                    InputTokens = prog.Split(InputTokens(1))

                                                    Select Case InputTokens(0)

                                                        Case "DIALOG", "DIALOGEX", "MENU", "MENUEX", "ACCELERATORS", "RCDATA", "TOOLBAR"
                                                            If InBeginEndBlock = 0 Then
                                                                InContentsBlock = True
                                                            End If

                                                    End Select

                                                End If

                                        End Select

                                    End If


                            End Select
                        End If
                    End If
                End If

            Loop Until InputLine Is Nothing

        End If
        If sr IsNot Nothing Then
            sr.Close()
            sr.Dispose()
            sr = Nothing
        End If


    End Sub

    ''' <summary>
    ''' Reading variant used while parsing a dialog body, with ByRef arguments so the caller sees
    ''' the joined text, the advanced line count and the new tokens. A statement with fewer than 3
    ''' tokens is joined once with the next line. A CONTROL statement keeps pulling lines until it
    ''' has at least 5 comma-separated arguments, then it is judged by its style. Any other
    ''' statement is kept (True) only if it has 3 or more tokens.
    ''' </summary>
    Private Function HandleDialogControl(ByRef mats As MatchCollection, _
                                            ByRef LineNumber As Integer, _
                                                ByRef InputLine As String, _
                                                    sr As StreamReader) As Boolean

        If mats.Count < 3 Then
            ' read next line
            InputLine = InputLine & vbCrLf & sr.ReadLine()
            LineNumber += 1
            ' The joined text is retokenized so the checks below see the whole statement.
            mats = RegExTokens.Matches(InputLine)
        End If

        If mats(0).Value = "CONTROL" Then

            Dim InputTokens() As String
            InputTokens = RegExWhiteSpace.Split(InputLine.TrimStart(), 2) ' --- control ll,"short text",xxxx,yyyy, ..
            Dim mc As MatchCollection
            ' The arguments after the keyword are text, id, class, style, and so on, so index 3 is
            ' the style expression.
            mc = RegExCommaTokens.Matches(InputTokens(1)) ' ll,"short text",xxxx,yyyy, ..

            While mc.Count < 5
                ' read next line(s)
                InputLine = InputLine & vbCrLf & sr.ReadLine()
                LineNumber += 1
                InputTokens = RegExWhiteSpace.Split(InputLine.TrimStart(), 2)
                mc = RegExCommaTokens.Matches(InputTokens(1))
            End While

            Return FilterControlStyle(mc(3).Value)

        ElseIf mats.Count >= 3 Then

            Return True

        Else
            Return False

        End If


    End Function

    ''' <summary>
    ''' Non-reading variant for callers that already own the line loop. An incomplete statement is
    ''' stored in ConcatPrevLine and False is returned, so the caller can join it with the next line
    ''' and call again.
    ''' </summary>
    Private Function HandleDialogControl(ByVal mats As MatchCollection, _
                                            ByVal InputLine As String, _
                                                ByRef ConcatPrevLine As String) As Boolean

        If mats.Count >= 3 Then

            If mats(0).Value = "CONTROL" Then

                Dim InputTokens() As String
                InputTokens = RegExWhiteSpace.Split(InputLine.TrimStart(), 2) ' --- control "short text",xxxx,yyyy, ..
                Dim mc As MatchCollection
                mc = RegExCommaTokens.Matches(InputTokens(1)) ' ll,"short text",xxxx,yyyy, ..

                ' Fewer than 5 comma-separated arguments means the CONTROL statement continues on
                ' the next line.
                If mc.Count < 5 Then
                    ' control definition continues on next line
                    ' read from next one
                    ConcatPrevLine = InputLine
                    Return False
                Else
                    Return FilterControlStyle(mc(3).Value)
                End If

            Else
                ' A complete statement other than CONTROL is always kept.
                Return True

            End If

        Else
            ' assume command continues on next line
            ConcatPrevLine = InputLine
            Return False

        End If

    End Function

    ''' <summary>
    ''' Returns False when the style expression contains SS_BITMAP, SS_ENHMETAFILE or SS_ICON, and
    ''' True otherwise. For example, "SS_ICON | WS_CHILD" becomes "SS_ICON   WS_CHILD", and its
    ''' first token causes False. The comparison is case-sensitive.
    ''' </summary>
    Private Function FilterControlStyle(ByVal Style As String) As Boolean

        Dim SubStyle As String = Style

        ' The | and & operators become spaces so that every style symbol is a separate token.
        SubStyle = SubStyle.Replace("|", " ")
        SubStyle = SubStyle.Replace("&", " ")

        Dim mc As MatchCollection = RegExTokens.Matches(SubStyle)
        For Each m As Match In mc
            Select Case m.Value
                Case "SS_BITMAP", "SS_ENHMETAFILE", "SS_ICON"
                    Return False
            End Select
        Next

        Return True

    End Function

    ''' <summary>
    ''' Template holds the TEXTINCLUDE 3 lines as quoted string literals. Copying starts after the
    ''' LANGUAGE line whose LCID equals the project's original language, and that line itself is
    ''' never copied. Copying ends at the first #endif that closes past the starting depth, which is
    ''' not copied either. Included paths are rewritten with a "$" placeholder for the language
    ''' subdirectory, and the result is kept in mFromTextInclude3 for ExportTextInclude3.
    ''' </summary>
    Private Sub PreProcessTextInclude3(ByVal Template As String)

        ' Regex.Split treats vbCrLf as a literal pattern, so the template is split on CRLF pairs
        ' only.
        Dim TextLines As String() = Regex.Split(Template, vbCrLf)

        Dim IsCopying As Boolean = False
        Dim IfLevel As Integer = 0

        Dim IsLanguageTarget As Boolean

        ' Reset on each call, so text from an earlier template is never carried over.
        mFromTextInclude3 = String.Empty

        For Each TextLine As String In TextLines

            Dim trimmedLine As String = TextLine.Trim()

            ' Only lines wrapped in double quotes with content between them are processed. Other
            ' lines are skipped, whatever the copying state.
            Dim QuoteUsed As Boolean = trimmedLine.Length > 2 AndAlso trimmedLine(0) = """"c AndAlso trimmedLine(trimmedLine.Length - 1) = """"c
            If QuoteUsed Then
                Dim line As String = trimmedLine.Substring(1, trimmedLine.Length - 2)

                ' Undoes RC string escaping: doubled quotes become one quote, double backslashes
                ' become one, and literal \n and \r sequences are removed.
                line = line.Replace("""""", """")
                line = line.Replace("\\", "\")
                line = line.Replace("\n", "")
                line = line.Replace("\r", "")

                Dim LcpmcTokens As MatchCollection = RegExTokens.Matches(line)

                IsLanguageTarget = False
                If LcpmcTokens.Count >= 1 Then
                    Select Case LcpmcTokens(0).Value.ToUpper()

                        Case "LANGUAGE"

                            If LcpmcTokens.Count >= 3 Then
                                Dim LCID As Integer = -1
                                Dim ci As CultureInfo = Nothing

                                LcidAndCultureForLangSubLang(LcpmcTokens(1).Value, LcpmcTokens(2).Value, LCID, ci)

                                ' Matching is done by LCID rather than by culture name, unlike
                                ' InsertDialogResource.
                                If LCID = mMLProject.OriginalLanguageID Then
                                    IsCopying = True
                                    IsLanguageTarget = True
                                End If

                            End If
                        Case "#IF", "#IFDEF", "#IFNDEF"

                            If IsCopying Then
                                ' IfLevel counts only the #if nesting opened after copying
                                ' started.
                                IfLevel += 1
                            End If

                        Case "#ENDIF"

                            If IsCopying Then
                                IfLevel -= 1
                                ' A negative level means this #endif closes the section that held
                                ' the LANGUAGE line, so the loop stops without copying it.
                                If IfLevel < 0 Then
                                    Exit For
                                End If

                            End If

                        Case "#INCLUDE"
                            If IsCopying Then
                                Dim val As String = LcpmcTokens(1).Value
                                ' A path such as "l.fra\afxres.rc" has its "l.fra" part replaced,
                                ' giving "$\afxres.rc".
                                Dim mc As Match = Regex.Match(val, "(?<subdir>[lL]\.[^\\]+)\\.+\.rc")
                                If mc.Success Then
                                    Dim subdir As String = mc.Groups("subdir").Value
                                    line = line.Replace(subdir, "$")

                                Else
                                    ' Otherwise the unquoted name is looked up under the fixed
                                    ' l.fra subdirectory. If it exists there, "$\" is inserted
                                    ' after the opening quote, so #include "x.rc" becomes #include
                                    ' "$\x.rc".
                                    Dim foundName As String = "l.fra\" & val.Substring(1, val.Length - 2)  'remove surrounding quotes

                                    Dim p As String = FindIncludeFile(foundName)
                                    If Not String.IsNullOrEmpty(p) Then
                                        line = line.Replace(" """, " ""$\")
                                    End If
                                End If

                            End If
                    End Select
                End If
                If IsCopying AndAlso Not IsLanguageTarget Then
                    ' Each copied line keeps a trailing CRLF, so the stored text always ends with
                    ' a line break.
                    mFromTextInclude3 &= line & vbCrLf
                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Resolves a relative include name to an existing path, or returns Nothing. It checks the
    ''' project base directory first, then each entry of FullIncludePath, then each entry of
    ''' AdditionalIncludeDirectories. The compiler tool comes from the project's first configuration
    ''' and is accessed late-bound under Option Strict Off.
    ''' </summary>
    Private Function FindIncludeFile(IncludeFileName As String) As String
        Dim RCFileDirectory As String = Nothing
        Dim AdditionalIncludeDirectories As String = Nothing
        Dim projectO As Object = mMLProject.Project.Object

        If projectO IsNot Nothing Then


            ' The Configurations collection is 1-based, and only its first configuration is
            ' consulted.
            Dim configO As Object = projectO.Configurations.Item(1)

            If configO IsNot Nothing Then

                Dim VCCLCompilerToolO As Object = configO.Tools.Item("VCCLCompilerTool")
                Dim vsclcot As VCProjectWCEPlatformLibrary.VCCLWCEARMCompilerTool = TryCast(configO.Tools.Item("VCCLCompilerTool"), VCProjectWCEPlatformLibrary.VCCLWCEARMCompilerTool)

                If VCCLCompilerToolO IsNot Nothing Then
                    ' Used for Visual Studio 2005 and later
                    Dim p As String = IO.Path.Combine(mMLProject.BaseDirectory, IncludeFileName)

                    If IO.File.Exists(p) Then
                        RCFileDirectory = p
                    End If

                    If RCFileDirectory Is Nothing Then

                        ' Used only when the base directory has no such file. Every listed
                        ' directory is tested, so the last matching entry wins.
                        AdditionalIncludeDirectories = VCCLCompilerToolO.FullIncludePath

                        If Not String.IsNullOrEmpty(AdditionalIncludeDirectories) Then

                            Dim foundPath As String

                            For Each AdditionalIncludeDirectory As String In AdditionalIncludeDirectories.Split(mDelimiterSemiColon)

                                foundPath = IO.Path.Combine(AdditionalIncludeDirectory, IncludeFileName)

                                If IO.File.Exists(foundPath) Then
                                    RCFileDirectory = foundPath

                                End If

                            Next

                        End If
                    End If
                    ' AdditionalIncludeDirectories is searched only when neither the base
                    ' directory nor FullIncludePath produced a match.
                    If RCFileDirectory Is Nothing Then
                        AdditionalIncludeDirectories = VCCLCompilerToolO.AdditionalIncludeDirectories

                        If Not String.IsNullOrEmpty(AdditionalIncludeDirectories) Then

                            Dim foundPath As String

                            For Each AdditionalIncludeDirectory As String In AdditionalIncludeDirectories.Split(mDelimiterSemiColon)

                                foundPath = IO.Path.Combine(AdditionalIncludeDirectory, IncludeFileName)

                                If IO.File.Exists(foundPath) Then
                                    RCFileDirectory = foundPath

                                End If

                            Next

                        End If
                    End If

                ElseIf vsclcot IsNot Nothing Then
                    ' Visual Studio 2003 and earlier

                    Dim p As String = IO.Path.Combine(mMLProject.BaseDirectory, IncludeFileName)

                    If IO.File.Exists(p) Then
                        RCFileDirectory = p
                    End If

                    ' Same lookup order as the branch above, through the typed compiler tool
                    ' interface.
                    If RCFileDirectory Is Nothing Then
                        AdditionalIncludeDirectories = vsclcot.FullIncludePath

                        If Not String.IsNullOrEmpty(AdditionalIncludeDirectories) Then

                            Dim foundPath As String

                            For Each AdditionalIncludeDirectory As String In AdditionalIncludeDirectories.Split(mDelimiterSemiColon)

                                foundPath = IO.Path.Combine(AdditionalIncludeDirectory, IncludeFileName)

                                If IO.File.Exists(foundPath) Then
                                    RCFileDirectory = foundPath

                                End If
                            Next
                        End If
                    End If
                    If RCFileDirectory Is Nothing Then
                        AdditionalIncludeDirectories = vsclcot.AdditionalIncludeDirectories
                        If Not String.IsNullOrEmpty(AdditionalIncludeDirectories) Then
                            Dim foundPath As String
                            For Each AdditionalIncludeDirectory As String In AdditionalIncludeDirectories.Split(mDelimiterSemiColon)
                                foundPath = IO.Path.Combine(AdditionalIncludeDirectory, IncludeFileName)
                                If IO.File.Exists(foundPath) Then
                                    RCFileDirectory = foundPath
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        End If
        Return RCFileDirectory
    End Function

    ''' <summary>
    ''' Writes the stored TEXTINCLUDE 3 lines inside #ifndef APSTUDIO_INVOKED ... #endif. Each
    ''' "$\name" placeholder is turned into the language subdirectory l.&lt;three-letter
    ''' name&gt;\name when FindIncludeFile finds it, or into the bare name otherwise. It requires
    ''' PreProcessTextInclude3 to have run, and ci must not be Nothing.
    ''' </summary>
    Private Sub ExportTextInclude3(ByVal sw As StreamWriter, ci As CultureInfo, ByVal NeutralIetfTag As String, ByVal OriginalIetfTag As String)

        ' move #includes to other rc file
        Dim TextLines As String() = Regex.Split(mFromTextInclude3, vbCrLf)
        sw.WriteLine("#ifndef APSTUDIO_INVOKED")
        sw.WriteLine("// from TEXTINCLUDE 3 (Added by Multi-Language for Visual Studio)")
        ' The stored text ends with CRLF, so its last split element is empty and an empty line is
        ' written before #endif.
        For Each TextLine As String In TextLines


            ' Finds a quoted "$\file" placeholder and captures the file name after it.
            Dim mc As Match = Regex.Match(TextLine, """\$\\(?<hfile>[^""]*)""")
            If mc.Success Then
                Dim HFile As String = mc.Groups("hfile").Value

                ' For example, a German culture gives "DEU", so "$\afxres.rc" becomes
                ' "l.DEU\afxres.rc".
                Dim foundName As String = String.Format("l.{0}\{1}", ci.ThreeLetterWindowsLanguageName, HFile)

                Dim p As String = FindIncludeFile(foundName)

                If Not String.IsNullOrEmpty(p) Then

                    ' The whole line is replaced by a plain #include directive, so any other text
                    ' on it is dropped.
                    TextLine = String.Format("#include ""{0}""", foundName)
                Else
                    TextLine = String.Format("#include ""{0}""", HFile)
                End If
            End If

            sw.WriteLine(TextLine)


        Next
        sw.WriteLine("#endif")


    End Sub


End Class
