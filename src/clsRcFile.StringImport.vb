' Imports translatable strings from Win32 resource scripts into the project's translation store,
' and rewrites those scripts when a project language is removed or the original language changes.
' The importer reads a script one line at a time and uses the first token of each line as the
' statement. Across lines it tracks the current LANGUAGE, the BEGIN/END depth, and whether it is
' inside a project-language STRINGTABLE, DIALOG or MENU, then passes the quoted texts it finds to
' StoreQuotedText or StoreQuotedTextForStringId. Symbolic string IDs resolve through
' mResourceHSymbols, which ReadResourceH fills from header #define lines, so a symbol resolves
' only if its header was read first. NewStringId picks the first free string ID in this file's
' range and can update the header through clsResH.
Imports System.IO

Imports System.Text.RegularExpressions

Partial Friend Class clsRcFile

    ' List of all *.rc files containing strings.
    'RC file format:
    '    identifier ["name["]] statement
    'where identifier is:
    '    LANGUAGE language, sublanguage
    '    identifer statement
    'where identifier is
    '    STRINGTABLE
    '        BEGIN
    '              id "string"
    '        END

    Private Sub ImportAllRcStringsFromCore(ByVal FullPathToRcFile As String,
                                           ByRef StringsImported As Boolean,
                                           ByRef UnlicensedLimit As Boolean)
        ' Parses the whole .rc file and looks for translatable strings.

        'Statements ==============================================================
        Const STATEMENT_LANGUAGE As String = "LANGUAGE"                 ' LANGUAGE language, sublanguage
        Const STATEMENT_STRINGTABLE As String = "STRINGTABLE"           ' STRINGTABLE [optional_statements] BEGIN
        Const STATEMENT_BEGIN As String = "BEGIN"                       '   string_table_I [[string_table_entry ...]] END
        Const STATEMENT_END As String = "END"

        ' Braces are handled exactly like BEGIN and END, so either block syntax moves the same
        ' depth counter.
        Const STATEMENT_OPENBLOCK As String = "{"
        Const STATEMENT_CLOSEBLOCK As String = "}"

        'Resource Definitions ==========================
        Const STATEMENT_DIALOG As String = "DIALOG"
        Const STATEMENT_DIALOGEX As String = "DIALOGEX"
        Const STATEMENT_CAPTION As String = "CAPTION"

        Const STATEMENT_AUTO3STATE As String = "AUTO3STATE"
        Const STATEMENT_AUTOCHECKBOX As String = "AUTOCHECKBOX"
        Const STATEMENT_AUTORADIOBUTTON As String = "AUTORADIOBUTTON"
        Const STATEMENT_CHECKBOX As String = "CHECKBOX"
        Const STATEMENT_CONTROL As String = "CONTROL"
        Const STATEMENT_CTEXT As String = "CTEXT"
        Const STATEMENT_DEFPUSHBUTTON As String = "DEFPUSHBUTTON"
        Const STATEMENT_GROUPBOX As String = "GROUPBOX"
        Const STATEMENT_LTEXT As String = "LTEXT"
        Const STATEMENT_PUSHBOX As String = "PUSHBOX"
        Const STATEMENT_PUSHBUTTON As String = "PUSHBUTTON"
        Const STATEMENT_RADIOBUTTON As String = "RADIOBUTTON"
        Const STATEMENT_RTEXT As String = "RTEXT"
        Const STATEMENT_STATE3 As String = "STATE3"
        Const STATEMENT_COMBOBOX As String = "COMBOBOX"
        Const STATEMENT_EDITTEXT As String = "EDITTEXT"
        Const STATEMENT_ICON As String = "ICON"
        Const STATEMENT_LISTBOX As String = "LISTBOX"
        Const STATEMENT_SCROLLBAR As String = "SCROLLBAR"

        Const STATEMENT_MENUITEM As String = "MENUITEM"                 ' MENUITEM "text", id
        Const STATEMENT_MENU As String = "MENU"
        Const STATEMENT_MENUEX As String = "MENUEX"
        Const STATEMENT_POPUP As String = "POPUP"

        SaveFileIfOpen(FullPathToRcFile)

        Dim ts As StreamReader
        Try
            ' The third argument lets a byte order mark override the ANSI default, so UTF-16
            ' scripts saved with a BOM are decoded correctly.
            ts = New StreamReader(FullPathToRcFile, System.Text.Encoding.Default, True)
        Catch ex As Exception
            Log("Failed to open input file {0}", FullPathToRcFile)
            clsMessage.ShowMessage(
                    String.Format(MLString.ml_string(1408, "Failed to open resource script file{0}{1}{0}"), vbCrLf, FullPathToRcFile), _
                    MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)

            ts = Nothing
        End Try
        ' When the file cannot be opened, the user has already been warned, and StringsImported
        ' and UnlicensedLimit are returned unchanged.
        If ts Is Nothing Then Exit Sub

        ' The Finally block closes the reader even if one of the Store calls throws partway
        ' through the file.
        Try
        'Did not use ts.EndOfStream, because it is affected by reading BLOCKS until we reach end of file.

        Dim line As String
        Dim LastParsedStringLine As Integer
        Dim matches As MatchCollection

        ' Set only when the surrounding LANGUAGE is a project language. While it is True, Case
        ' Else reads table entries, and DIALOG and MENU headers are not detected.
        Dim IgnoreContent As Boolean = False ' True inside a STRINGTABLE block.

        ' Current language state set by the last LANGUAGE statement. Every Store call receives it.
        Dim LanguageFound As Boolean = False
        Dim LanguageLcid As Integer
        Dim LanguageCI As MyCultureInfo = Nothing
        Dim LanguageCult As System.Globalization.CultureInfo = Nothing
        Dim LanguageName As String = Nothing
        Dim LanguageParent As String = Nothing
        Dim LanguageIetfTag As String = Nothing

        ' Snapshot of the language state, taken only at LANGUAGE statements outside a dialog or
        ' menu. It is restored whenever a block closes back to depth 0, so a LANGUAGE statement
        ' inside a dialog or menu applies only until that resource ends.
        Dim LanguageLcidSave As Integer
        Dim LanguageCIsave As MyCultureInfo = Nothing
        Dim LanguageCultSave As System.Globalization.CultureInfo = Nothing
        Dim LanguageNameSave As String = Nothing
        Dim LanguageParentSave As String = Nothing
        Dim LanguageIetfTagSave As String = Nothing

        ' PragramCodePageForLanguageFound marks a DIALOG or DIALOGEX of a project language.
        ' StringTableFound marks a MENU or MENUEX resource, not a string table.
        Dim PragramCodePageForLanguageFound As Boolean = False
        Dim StringTableFound As Boolean = False

        ' Nesting depth of BEGIN/END blocks. An END at depth 0 is ignored, so the value never goes
        ' negative.
        Dim BlocksDepth As Integer = 0

        ' CaptionInStrings holds the name token of the current dialog and DefineInStrings the name
        ' token of the current menu. Stored texts are grouped under these names.
        Dim CaptionInStrings As String = Nothing
        Dim DefineInStrings As String = Nothing

        ' One entry for each open POPUP, holding that popup's 1-based position among its siblings.
        ' LastParsedStringLine counts the popups already closed at the current level, and the two
        ' together form dotted keys such as "Popup.2.1".
        Dim StringStack As New Stack(Of Integer)
        Dim StringCombined As String
        Dim MyLanguageBlock As ITranslationStore = mMLProject.TranslationStore
        Dim LineLang As Integer = 0
        Dim Translations As New List(Of Integer)
        For Each id As IStringID In mMLProject.TranslationStore.ProjectStringIDs
            Translations.Add(id.ID)
        Next
        Translations.Sort()

        ' LanguageIetfTag is set once from the project's original tag. LANGUAGE statements change
        ' the name, parent and culture but never this tag; it is only saved and restored with
        ' them.
        LanguageIetfTag = mMLProject.OriginalIetfTag
        Dim Token As String

        ' The loop runs until ReadLine returns Nothing. The body guards against that final
        ' Nothing, and the loop condition then ends the loop.
        Do
            line = ts.ReadLine
            If line IsNot Nothing Then
                ' matches(0) is treated as the statement keyword or string ID, and the later
                ' matches as its arguments. The code passes a single match as the quoted text, so
                ' each quoted string has to come back from RegExTokens as one token.
                matches = RegExTokens.Matches(line)
                If matches.Count >= 1 Then
                    Token = matches(0).Value
                    'Normal String: [Constructor start]
                    Select Case Token
                        'Base block statement.
                        Case STATEMENT_LANGUAGE
                            'LANGUAGE language, sublanguage
                            LanguageFound = False
                            LanguageCI = Nothing
                            ' A LANGUAGE line with fewer than three tokens leaves LanguageFound
                            ' False, and no snapshot is taken.
                            If matches.Count >= 3 Then
                                LcidAndCultureForLangSubLang(matches(1).Value, matches(2).Value, LanguageLcid, LanguageCult)
                                ' If the mapping yields LCID 0 or no culture, LanguageName and
                                ' LanguageParent keep their previous values. LanguageFound stays
                                ' False, so content under this statement is still skipped.
                                If LanguageLcid <> 0 AndAlso LanguageCult IsNot Nothing Then
                                    LanguageName = LanguageCult.Name
                                    LanguageFound = mMLProject.Languages.ExistsByLCID(LanguageLcid)
                                    If LanguageFound Then
                                        LanguageCI = New MyCultureInfo(LanguageCult)

                                        ' Example: for "de-AT" the parent "de" is kept only if the
                                        ' translation store already has language "de". For a
                                        ' neutral "de", or a culture whose parent is the invariant
                                        ' culture, the parent is "".
                                        If LanguageCult.IsNeutralCulture OrElse LanguageCult.Parent Is System.Globalization.CultureInfo.InvariantCulture Then
                                            LanguageParent = ""
                                        Else
                                            LanguageParent = LanguageCult.Parent.Name
                                            If MyLanguageBlock.GetLanguage(LanguageParent) Is Nothing Then
                                                LanguageParent = ""
                                            End If
                                        End If
                                    End If
                                End If
                                ' The snapshot is skipped inside a dialog or menu, so only
                                ' top-level LANGUAGE statements become the state that is restored
                                ' after a block.
                                If Not PragramCodePageForLanguageFound AndAlso Not StringTableFound Then
                                    'Backup original values:
                                    LanguageLcidSave = LanguageLcid
                                    LanguageCIsave = LanguageCI
                                    LanguageCultSave = LanguageCult
                                    LanguageNameSave = LanguageName
                                    LanguageParentSave = LanguageParent
                                    LanguageIetfTagSave = LanguageIetfTag
                                End If
                            End If

                        ' A STRINGTABLE under a language that is not a project language leaves
                        ' IgnoreContent False, so its entries are never imported. Once set, the
                        ' flag is cleared only when depth returns to 0.
                        Case STATEMENT_STRINGTABLE
                            'STRINGTABLE Start [always plural, a block of single strings]
                            If LanguageFound Then
                                'Translation part.
                                IgnoreContent = True

                            End If

                        Case STATEMENT_BEGIN, STATEMENT_OPENBLOCK
                            BlocksDepth += 1

                        ' The flags are cleared before StringTableFound is tested. Closing the
                        ' menu's own outer block therefore skips the Pop, whose stack is empty at
                        ' that point and would throw InvalidOperationException.
                        Case STATEMENT_END, STATEMENT_CLOSEBLOCK
                            If BlocksDepth > 0 Then
                                BlocksDepth -= 1
                                If BlocksDepth = 0 Then
                                    PragramCodePageForLanguageFound = False
                                    StringTableFound = False
                                    IgnoreContent = False
                                    LanguageLcid = LanguageLcidSave
                                    LanguageCI = LanguageCIsave
                                    LanguageCult = LanguageCultSave
                                    LanguageName = LanguageNameSave
                                    LanguageParent = LanguageParentSave
                                    LanguageIetfTag = LanguageIetfTagSave
                                End If
                                ' Closing a popup's block restores the counter to that popup's
                                ' position. Example: after POPUP "&File" pushes 1 and its END pops
                                ' it, LastParsedStringLine is 1, so the next popup pushes 2.
                                If StringTableFound Then
                                    LastParsedStringLine = StringStack.Pop()
                                End If
                            End If

                        ' CAPTION comes before the dialog's BEGIN at depth 0. It is still captured
                        ' because the DIALOG line already set the flag. The text is stored under
                        ' the dialog name with the fixed key "CAPTION".
                        Case STATEMENT_CAPTION
                            If PragramCodePageForLanguageFound Then
                                If matches.Count >= 2 Then
                                    Me.StoreQuotedText(
                                                        CaptionInStrings,
                                                        STATEMENT_CAPTION,
                                                        LanguageName,
                                                        LanguageParent,
                                                        LanguageIetfTag,
                                                        LanguageCI,
                                                        matches(1).Value, StringsImported, UnlicensedLimit)
                                End If
                            End If

                        Case STATEMENT_AUTO3STATE,
                            STATEMENT_AUTOCHECKBOX,
                            STATEMENT_AUTORADIOBUTTON,
                            STATEMENT_CHECKBOX,
                            STATEMENT_CONTROL,
                            STATEMENT_CTEXT,
                            STATEMENT_DEFPUSHBUTTON,
                            STATEMENT_GROUPBOX,
                            STATEMENT_LTEXT,
                            STATEMENT_PUSHBOX,
                            STATEMENT_PUSHBUTTON,
                            STATEMENT_RADIOBUTTON,
                            STATEMENT_RTEXT,
                            STATEMENT_STATE3
                            ' Text is stored only when HandleDialogControl returns True. The
                            ' quoted text is matches(1), and matches(2) becomes the key under the
                            ' dialog name.
                            If PragramCodePageForLanguageFound Then
                                If HandleDialogControl(matches, LineLang, line, ts) Then
                                    Dim controlElementName As String = matches(0).Value
                                    Dim controlElementId As String = matches(2).Value
                                    StoreQuotedText(
                                                        CaptionInStrings,
                                                        controlElementId,
                                                        LanguageName,
                                                        LanguageParent,
                                                        LanguageIetfTag,
                                                        LanguageCI,
                                                        matches(1).Value, StringsImported, UnlicensedLimit)
                                End If
                            End If

                        Case STATEMENT_COMBOBOX,
                            STATEMENT_EDITTEXT,
                            STATEMENT_ICON,
                            STATEMENT_LISTBOX,
                            STATEMENT_SCROLLBAR 'other controls
                            ' No translatable text.

                        Case STATEMENT_MENUITEM
                            ' Keys are built by prepending each stack entry, top first. Example:
                            ' with stack top 1 above 2, MENUITEM "Cut", ID_CUT gives "1.ID_CUT"
                            ' and then "2.1.ID_CUT", which is the outermost popup first. Items
                            ' without at least three tokens, such as MENUITEM SEPARATOR, are
                            ' skipped.
                            If StringTableFound AndAlso matches.Count >= 3 Then
                                StringCombined = matches(2).Value
                                For Each LineNumber As Integer In StringStack
                                    StringCombined = LineNumber.ToString & "." & StringCombined
                                Next
                                StoreQuotedText(
                                                DefineInStrings,
                                                StringCombined,
                                                LanguageName,
                                                LanguageParent,
                                                LanguageIetfTag,
                                                LanguageCI,
                                                matches(1).Value, StringsImported, UnlicensedLimit)
                            End If
                            'Exclude unknown menu items like SEPARATOR
                        Case STATEMENT_POPUP
                            ' The popup's position is pushed and the counter restarts at 0 for its
                            ' children. Example: a first nested popup under the second top-level
                            ' popup has stack 1 over 2, and the loop builds ".1" and then ".2.1",
                            ' giving the key "Popup.2.1".
                            If StringTableFound AndAlso matches.Count >= 2 Then
                                'Store Caption
                                StringStack.Push(LastParsedStringLine + 1)
                                LastParsedStringLine = 0
                                StringCombined = ""
                                For Each LineNumber As Integer In StringStack
                                    StringCombined = "." & LineNumber.ToString & StringCombined
                                Next
                                StringCombined = "Popup" & StringCombined
                                StoreQuotedText(
                                                DefineInStrings,
                                                StringCombined,
                                                LanguageName,
                                                LanguageParent,
                                                LanguageIetfTag,
                                                LanguageCI,
                                                matches(1).Value, StringsImported, UnlicensedLimit)
                            End If


                        ' Table entries require IgnoreContent, depth above 0 and a quoted text.
                        ' AndAlso binds tighter than OrElse, so the hex test reads "starts with 0x
                        ' AndAlso parses as hex". Example: the ID 0x1F yields 31, and IDS_HELLO
                        ' yields the value its header #define gave it.
                        Case Else
                            ' An entry of a project language's STRINGTABLE: ID (number or symbol of
                            ' the header) and its quoted text.
                            Dim StringID As Integer
                            If IgnoreContent AndAlso BlocksDepth > 0 AndAlso matches.Count >= 2 AndAlso
                               (Integer.TryParse(Token, StringID) OrElse mResourceHSymbols.TryGetValue(Token, StringID) OrElse
                                Token.ToLower.StartsWith("0x") AndAlso Integer.TryParse(Token.Substring(2), Globalization.NumberStyles.HexNumber, Nothing, StringID)) Then
                                StoreQuotedTextForStringId(StringID, LanguageName, LanguageParent, LanguageIetfTag, LanguageCI, matches(1).Value, StringsImported, UnlicensedLimit)
                            End If
                            ' Resource headers are recognised only outside project string tables,
                            ' and only at depth 0. The first token is the resource name and the
                            ' second is its type.
                            If Not IgnoreContent AndAlso matches.Count >= 2 Then
                                Select Case matches(1).Value
                                    Case STATEMENT_DIALOG, STATEMENT_DIALOGEX
                                        If BlocksDepth = 0 Then
                                            If LanguageFound Then
                                                CaptionInStrings = matches(0).Value
                                                PragramCodePageForLanguageFound = True
                                            End If
                                        End If
                                    ' Entering a menu clears any popup state left from an earlier
                                    ' menu, so keys restart from "Popup.1".
                                    Case STATEMENT_MENU, STATEMENT_MENUEX
                                        If BlocksDepth = 0 AndAlso LanguageFound Then
                                            If LanguageFound Then
                                                DefineInStrings = matches(0).Value
                                                StringTableFound = True
                                                LastParsedStringLine = 0
                                                StringStack.Clear()
                                            End If
                                        End If
                                End Select
                            End If 'IgnoreContent
                    End Select
                End If 'Token Length
            End If 'line
        Loop While Not line Is Nothing

        Finally
        ' Release the reader.
        If ts IsNot Nothing Then
            ' The reader is closed here on every path, including after an exception from the
            ' parsing loop.
            ts.Close()
            ts.Dispose()
            ts = Nothing
        End If
        End Try
    End Sub

    ''' <summary>
    ''' Files that have no LANGUAGE statement for the tag are neither backed up nor rewritten.
    ''' </summary>
    Public Sub RemoveLanguageFromRcFiles(ByVal IetfTag As String)
        ' Search the specified language in all *.rc file.
        For Each File As String In AllFiles
            If LanguageInFile(File, IetfTag) Then
                RemoveLanguageFromFile(File, IetfTag)
            End If
        Next File
    End Sub

    Public Sub ChangeOriginalLanguage(ByVal OldMci As MyCultureInfo, ByVal NewMci As MyCultureInfo)
        For Each File As String In AllFiles
            ' Only files that already contain the old language are rewritten. OldMci's LANGUAGE
            ' statements are then replaced by NewMci's.
            If LanguageInFile(File, OldMci.IetfTag) Then
                ChangeOriginalLanguageInFile(File, OldMci, NewMci)
            End If
        Next File
    End Sub

    ''' <summary>
    ''' Returns True at the first LANGUAGE statement whose culture name equals the tag. A file that
    ''' cannot be opened is logged and reported as False.
    ''' </summary>
    Private Function LanguageInFile(ByVal FullPathToRcFile As String, ByVal IetfTag As String) As Boolean
        ' Check the existence of the specified language in this *.rc file.

        Dim ts As System.IO.StreamReader
        LanguageInFile = False
        Try
            ts = New System.IO.StreamReader(FullPathToRcFile, System.Text.Encoding.Default, True)

        Catch ex As Exception
            Log("Failed to open input file {0}", FullPathToRcFile)
            ts = Nothing
        End Try

        If ts IsNot Nothing Then
            'Did not use ts.EndOfStream, because it is affected by reading BLOCKS until we reach end of file.

            Dim line As String
            Dim matches As MatchCollection

            Dim LanguageCult As System.Globalization.CultureInfo = Nothing
            Dim LineLang As Integer

            ' The loop stops at the first match, so the rest of the file is not read once the
            ' language is found.
            Do
                line = ts.ReadLine
                If line IsNot Nothing Then
                    matches = RegExTokens.Matches(line)

                    If matches.Count >= 1 Then
                        'Normal String: [Constructor start]
                        Select Case matches(0).Value
                            Case "LANGUAGE"
                                'LANGUAGE language, sublanguage
                                If matches.Count >= 3 Then
                                    LcidAndCultureForLangSubLang(matches(1).Value, matches(2).Value, LineLang, LanguageCult)
                                    ' Exact string equality, so "fr-FR" does not match "fr-fr".
                                    ' The LCID written to LineLang is not used.
                                    If LanguageCult IsNot Nothing AndAlso LanguageCult.Name = IetfTag Then
                                        LanguageInFile = True
                                    End If
                                End If
                        End Select
                    End If 'Token Length
                End If 'line
            Loop While Not LanguageInFile AndAlso line IsNot Nothing
        End If

        If ts IsNot Nothing Then
            ts.Close()
            ts.Dispose()
            ts = Nothing
        End If
    End Function

    Private Sub RemoveLanguageFromFile(ByVal FullPathToRcFile As String, ByVal IetfTag As String)
        ' Remove the specified language from this *.rc file.

        ' If the language does not exist, we do not change
        ' the file.
        ' In VS2005, the RC file is saved Unicode with BOM.

        ' rename the *.rc file.
        ' Read the *.rc file until we reach the block.
        ' Write the *.rc up to the block.
        ' skip the block by reading the *.rc and updating the line counter.
        ' Write the rest of the *.rc file.

        Dim BackupFile As String

        CloseRc(FullPathToRcFile)

        ' mBlockList must describe this file. Each entry's Line is a 1-based line number in it,
        ' and ci is the block's culture or Nothing.
        DetectConditionalCompilation(FullPathToRcFile)

        BackupFile = Nothing
        If RenameFileToBackup(FullPathToRcFile, BackupFile) Then
            Dim Rc As StreamReader
            Dim NewRc As IO.StreamWriter
            Try
                Rc = New StreamReader(BackupFile, System.Text.Encoding.Default, True)
            Catch ex As Exception
                Log("Failed to open input file {0}", BackupFile)
                Rc = Nothing
            End Try
            Try
                ' The file is rewritten as UTF-16 whatever encoding the backup used.
                NewRc = New StreamWriter(FullPathToRcFile, False, System.Text.Encoding.Unicode)
            Catch ex As Exception
                Log("Failed to open output file {0}", FullPathToRcFile)
                NewRc = Nothing
            End Try
            If Rc IsNot Nothing AndAlso NewRc IsNot Nothing Then
                Dim line As String
                ' LineNumber is incremented before the block test, so the line whose number equals
                ' a block's Line is the first line of that block.
                Dim LineNumber As Integer = 0
                ' Entry 0 is never tested for its culture and InBlock starts False, so lines
                ' before mBlockList(1).Line are always written.
                Dim BlockId As Integer = 0
                Dim InBlock As Boolean = False
                Do
                    line = Rc.ReadLine()
                    LineNumber += 1

                    'Next Block ?
                    Dim NewBlockId As Integer
                    Dim IsNewBlock As Boolean
                    NewBlockId = BlockId + 1
                    IsNewBlock = False
                    ' The walk moves at most one block per line read, and only when the next
                    ' block's start line has been reached.
                    If NewBlockId < mBlockList.Count Then
                        If LineNumber >= mBlockList(NewBlockId).Line Then
                            IsNewBlock = True
                        End If
                    End If
                    If IsNewBlock Then
                        BlockId = NewBlockId

                        'New Block has now been detected.

                        If mBlockList(BlockId).ci Is Nothing Then
                            InBlock = False
                        Else
                            InBlock = mBlockList(BlockId).ci.Name = IetfTag
                        End If
                    End If 'IsNewBlock
                    ' The final ReadLine returns Nothing, and this check stops it from being
                    ' written as an empty line.
                    If Not InBlock AndAlso line IsNot Nothing Then
                        NewRc.WriteLine(line)
                    End If
                Loop While line IsNot Nothing
            End If

            If NewRc IsNot Nothing Then
                NewRc.Close()
                NewRc.Dispose()
                NewRc = Nothing
            End If

            If Rc IsNot Nothing Then
                Rc.Close()
                Rc.Dispose()
                Rc = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the whole backup into memory and replaces every LANGUAGE statement of the old culture
    ''' with the statement of the new one, writing the result as UTF-16.
    ''' </summary>
    Private Sub ChangeOriginalLanguageInFile(ByVal FullPathToRcFile As String, ByVal OldMci As MyCultureInfo, ByVal NewMci As MyCultureInfo)
        ' In this *.rc file, replace the original language with the new
        ' language.
        ' In VS2005, the *.rc file is saved Unicode with BOM.

        ' rename the *.rc file.
        ' Read the *.rc file and replace in the "LANGUAGE language, sublanguage".

        CloseRc(FullPathToRcFile)

        Dim BackupFile As String
        BackupFile = Nothing
        If RenameFileToBackup(FullPathToRcFile, BackupFile) Then
            Dim Rc As StreamReader
            Dim NewRc As IO.StreamWriter
            Try
                Rc = New StreamReader(BackupFile, System.Text.Encoding.Default, True)
            Catch ex As Exception
                Log("Failed to open input file {0}", BackupFile)
                Rc = Nothing
            End Try
            Try
                NewRc = New StreamWriter(FullPathToRcFile, False, System.Text.Encoding.Unicode)
            Catch ex As Exception
                Log("Failed to open output file {0}", FullPathToRcFile)
                NewRc = Nothing
            End Try
            If Rc IsNot Nothing AndAlso NewRc IsNot Nothing Then
                Dim LcidLanguage As String = Nothing
                Dim LcidSublanguage As String = Nothing
                ' The old culture's LCID is turned back into its language and sublanguage tokens
                ' so the statement can be matched as text.
                LangSubLangForLcid(OldMci.CultureInfo.LCID, LcidLanguage, LcidSublanguage)

                Dim Pattern As String
                ' \s+ and \s*,\s* accept any spacing around the comma. The trailing \b stops a
                ' sublanguage token from matching the start of a longer token that continues with
                ' a word character.
                Pattern = String.Format("LANGUAGE\s+{0}\s*,\s*{1}\b", LcidLanguage, LcidSublanguage)
                Dim RegexLanguage As New Regex(Pattern)

                Dim NewLcidLanguage As String = Nothing
                Dim NewLcidSublanguage As String = Nothing
                LangSubLangForLcid(NewMci.CultureInfo.LCID, NewLcidLanguage, NewLcidSublanguage)

                Dim MatchEvaluator As String
                ' Every match is rewritten in one canonical form, with a single space after
                ' LANGUAGE and after the comma.
                MatchEvaluator = String.Format("LANGUAGE {0}, {1}", NewLcidLanguage, NewLcidSublanguage)

                Dim ThisFileContent As String
                ThisFileContent = Rc.ReadToEnd
                Dim NewFileContent As String = RegexLanguage.Replace(ThisFileContent, MatchEvaluator)
                NewRc.Write(NewFileContent)
            End If

            If NewRc IsNot Nothing Then
                NewRc.Close()
                NewRc.Dispose()
                NewRc = Nothing
            End If

            If Rc IsNot Nothing Then
                Rc.Close()
                Rc.Dispose()
                Rc = Nothing
            End If
        End If
    End Sub

#Region "Add Resource ID"

    ''' <summary>
    ''' Finds the lowest ID from mMinStringID upward that no project string uses. It returns False,
    ''' leaving both ByRef arguments unchanged, when the search passes mMaxStringID.
    ''' </summary>
    Public Function NewStringId(ByRef ResourceID As Integer, ByRef ResourceName As String) As Boolean
        Dim NextResource As Integer
        NextResource = mMinStringID
        Dim UsedIDs As New List(Of Integer)
        NewStringId = False

        For Each id As IStringID In mMLProject.TranslationStore.ProjectStringIDs
            UsedIDs.Add(id.ID)
        Next
        ' The walk starts at the index of the minimum in the sorted list and advances while each
        ' value equals the candidate. Example: min 1000 and used {1000, 1001, 1003} gives 1001 and
        ' then 1002, where 1003 ends the walk.
        If UsedIDs.Contains(NextResource) Then
            UsedIDs.Sort()
            Dim Index As Integer = UsedIDs.IndexOf(NextResource)
            Do While (Index < UsedIDs.Count AndAlso UsedIDs(Index) = NextResource)
                NextResource = NextResource + 1
                Index = Index + 1
                ' The exit check comes after the increment, so a range that is entirely used
                ' leaves NextResource at mMaxStringID + 1.
                If NextResource > mMaxStringID Then
                    Exit Do
                End If
            Loop
        End If
        If NextResource <= mMaxStringID Then
            ResourceID = NextResource
            ResourceName = "IDS_MULTILANG_" & NextResource.ToString

            NewStringId = True

            ' When every string must be in the string table, the new symbol is written to the
            ' header and also added to mResourceHSymbols, so later imports resolve it without
            ' rereading the header.
            If CppMfcSettings.MfcAllStringsInStringTable Then
                If Not mResourceHSymbols.ContainsKey(ResourceName) Then
                    Using r As New clsResH(mFileContainingNext, mHighestResourceIDName, mHighestResourceIDValue, mHighestControlIDName, mHighestControlIDValue)
                        'MFC //{{AFX_TABLE_ENTRY(IDS_TEST)
                        r.NewStringID(ResourceName, NextResource)
                        mResourceHSymbols.Add(ResourceName, NextResource)

                        r.Save()
                    End Using
                End If
            ElseIf NextResource > mHighestResourceIDValue Then
                ' Otherwise the header is updated only when the new ID passes the highest IDD_
                ' value recorded by ReadResourceH.
                Using r As New clsResH(mFileContainingNext, mHighestResourceIDName, mHighestResourceIDValue, mHighestControlIDName, mHighestControlIDValue)
                    r.AdjustNextResourceValue(NextResource)

                    r.Save()
                End Using
            End If
        End If
    End Function

    ''' <summary>
    ''' Matches the Comparison(Of clsRcFile) shape. The result is negative when r1 has the lower
    ''' mMinStringID, so sorting with it orders files by ascending range start.
    ''' </summary>
    Public Shared Function CompareMinStringID(ByVal r1 As clsRcFile, ByVal r2 As clsRcFile) As Integer
        Return r1.mMinStringID - r2.mMinStringID
    End Function


#End Region

    ''' <summary>
    ''' Header symbols are accumulated across calls. The highest IDD_ and IDC_ values are compared
    ''' against whatever earlier headers already set.
    ''' </summary>
    Private Sub ReadResourceH(ByVal ResourceHFile As String)
        ' Read all symbolic constants to feed mResourceHSymbols.

        Log("Reading symbols from {0}", ResourceHFile)
        SaveFileIfOpen(ResourceHFile)

        Dim ts As StreamReader
        Try
            ts = New StreamReader(ResourceHFile, System.Text.Encoding.Default, True)
        Catch ex As Exception
            Log("Failed to open file {0}", ResourceHFile)
            ts = Nothing
        End Try

        If ts IsNot Nothing Then
            ' The name excludes whitespace and '(', so function-like macros such as "F(x) 1" fail
            ' to match. Decimal values must start with 1–9, which excludes a plain 0. The value
            ' must be followed by whitespace, so a define on the last line with no newline after
            ' it is not read. IgnoreCase also accepts "0X" prefixes.
            Dim RegexResourceH As New Regex("#define\s+(?<name>[^\s\(]+)\s+(?<value>(0x[0-9a-fA-F]+)|([1-9][0-9]*))\s", RegexOptions.IgnoreCase)
            Dim AllLines As String = ts.ReadToEnd
            Dim matches As MatchCollection
            matches = RegexResourceH.Matches(AllLines)
            For Each resourceh As Match In matches
                ' #define name 123
                Dim name As String
                Dim value As Integer
                Dim sName As Group
                Dim sValue As Group
                sName = resourceh.Groups("name")
                sValue = resourceh.Groups("value")
                name = sName.Value
                Dim v As String
                v = sValue.Value
                ' ToLower is needed because IgnoreCase lets an upper-case "0X" prefix through the
                ' regex.
                If v.ToLower.StartsWith("0x") Then
                    ' With HexNumber, eight-digit hex values at or above 0x80000000 parse as
                    ' negative Integers. Longer hex values, and decimal values above
                    ' Integer.MaxValue, are logged and skipped.
                    If Not Integer.TryParse(v.Substring(2), System.Globalization.NumberStyles.HexNumber, Nothing, value) Then
                        Log("Value out of range for symbol {0}", name)
                        Continue For
                    End If
                Else
                    ' Decimal values above Integer.MaxValue fail to parse here, and the symbol is
                    ' skipped.
                    If Not Integer.TryParse(v, value) Then
                        Log("Value out of range for symbol {0}", name)
                        Continue For
                    End If
                End If

                ' The first definition of a name wins; later ones are only logged.
                If mResourceHSymbols.ContainsKey(name) Then
                    Log("Duplicate symbol {0}", name)
                Else
                    mResourceHSymbols.Add(name, value)
                    ' Records which header holds _APS_NEXT_RESOURCE_VALUE. NewStringId opens that
                    ' file through clsResH.
                    If name = "_APS_NEXT_RESOURCE_VALUE" Then
                        mFileContainingNext = ResourceHFile
                    End If
                    ' The highest IDD_ and IDC_ symbols are kept by name and value so clsResH can
                    ' be constructed with them when a new string ID is added.
                    If name.StartsWith("IDD_") Then
                        If value > mHighestResourceIDValue Then
                            mHighestResourceIDName = name
                            mHighestResourceIDValue = value
                        End If
                    End If
                    If name.StartsWith("IDC_") Then
                        If value > mHighestControlIDValue Then
                            mHighestControlIDName = name
                            mHighestControlIDValue = value
                        End If
                    End If
                End If
            Next
        End If

        If ts IsNot Nothing Then
            ts.Close()
            ts.Dispose()
            ts = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns a boxed Boolean. ExistingFile is assigned only when the combined path exists as a
    ''' file.
    ''' </summary>
    Private Function PathCombineAndFileExists(ByVal Path1 As String, ByVal Path2 As String, ByRef ExistingFile As String) As Object
        ' Path.Combine fails if a path contains invalid character.
        ' Check if file exists fails if it contains invalid character.
        Try
            ' Exit Try jumps past End Try to the Return False below.
            If Path1.IndexOfAny(System.IO.Path.GetInvalidPathChars) <> -1 Then
                Exit Try
            End If
            If Path2.IndexOfAny(System.IO.Path.GetInvalidPathChars) <> -1 Then
                Exit Try
            End If
            Dim File As String = System.IO.Path.Combine(Path1, Path2)
            If System.IO.File.Exists(File) Then
                ExistingFile = File
                Return True
            End If
        Catch ex As Exception
            'Path.Combine fails if either paths contains invalid character.
        End Try
        Return False
    End Function

End Class
