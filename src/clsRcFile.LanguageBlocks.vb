' Generates the per-language blocks of an .rc resource script and checks an .rc file for unnamed
' static controls. ScanIncludeFile finds an included header by searching the project base
' directory and then the compiler's include paths, and hands the first match to ReadResourceH.
' AddSomethingForLanguage and InsertStuffForLanguage share three caller-owned bookkeeping
' collections: the first only reads them to decide whether a language still needs output, and the
' second writes the missing string table, resources and TEXTINCLUDE 3 text and records the
' language in them. ExportStringTable and ExportFromTemplate do the actual writing, while
' IdcStaticInFile scans original-language dialogs for IDC_STATIC or -1 control IDs.
Partial Friend Class clsRcFile

    Private Sub ScanIncludeFile(ByVal IncludeFileName As String)

        ' The compiler tool is reached through late-bound Object calls, so property names are only
        ' checked at run time. Only the first project configuration is consulted for include
        ' paths.
        With mMLProject
            Dim ProjectObject As Object = .Project.Object
            If Not ProjectObject Is Nothing Then
                Dim CurrentConfiguration As Object = ProjectObject.Configurations.Item(1)
                If Not CurrentConfiguration Is Nothing Then
                    Dim VcCLCompilerTool As Object = CurrentConfiguration.Tools.Item("VCCLCompilerTool")
                    ' The ARM tool is looked up under the same "VCCLCompilerTool" key and is only
                    ' used in the ElseIf branch below.
                    Dim ArmTool As VCProjectWCEPlatformLibrary.VCCLWCEARMCompilerTool = TryCast(CurrentConfiguration.Tools.Item("VCCLCompilerTool"), VCProjectWCEPlatformLibrary.VCCLWCEARMCompilerTool)
                    If Not VcCLCompilerTool Is Nothing Then
                        Dim Success As Boolean
                        Dim PathList As String = Nothing
                        Dim FullPathToHFile As String = Nothing
                        ' Search order is base directory first, then FullIncludePath, then
                        ' AdditionalIncludeDirectories. Each later step runs only while Success is
                        ' still False, so the first directory that holds the file wins.
                        Success = PathCombineAndFileExists(.BaseDirectory, IncludeFileName, FullPathToHFile)
                        If Not Success Then
                            PathList = VcCLCompilerTool.FullIncludePath
                            If Not String.IsNullOrEmpty(PathList) Then
                                ' Entries are split on mDelimiterSemiColon. An empty entry from a
                                ' trailing delimiter is passed to the helper like any other path.
                                For Each PathFromList As String In PathList.Split(mDelimiterSemiColon)
                                    Success = PathCombineAndFileExists(PathFromList, IncludeFileName, FullPathToHFile)
                                    If Success Then
                                        Exit For
                                    End If
                                Next PathFromList
                            End If
                        End If
                        If Not Success Then
                            PathList = VcCLCompilerTool.AdditionalIncludeDirectories
                            If Not String.IsNullOrEmpty(PathList) Then
                                For Each PathFromList As String In PathList.Split(mDelimiterSemiColon)
                                    Success = PathCombineAndFileExists(PathFromList, IncludeFileName, FullPathToHFile)
                                    If Success Then
                                        Exit For
                                    End If
                                Next PathFromList
                            End If
                        End If
                        ' If no directory holds the header, nothing is read and no error is
                        ' reported.
                        If Success Then
                            ReadResourceH(FullPathToHFile)
                        End If

                    ElseIf Not ArmTool Is Nothing Then
                        Dim Success As Boolean
                        Dim PathList As String = Nothing
                        Dim FullPathToHFile As String = Nothing
                        ' Same three-stage search as the branch above, using the ARM compiler
                        ' tool's path properties.
                        Success = PathCombineAndFileExists(.BaseDirectory, IncludeFileName, FullPathToHFile)
                        If Not Success Then
                            PathList = ArmTool.FullIncludePath
                            If Not String.IsNullOrEmpty(PathList) Then
                                For Each PathFromList As String In PathList.Split(mDelimiterSemiColon)
                                    Success = PathCombineAndFileExists(PathFromList, IncludeFileName, FullPathToHFile)
                                    If Success Then
                                        Exit For
                                    End If
                                Next PathFromList
                            End If
                        End If
                        If Not Success Then
                            PathList = ArmTool.AdditionalIncludeDirectories
                            If Not String.IsNullOrEmpty(PathList) Then
                                For Each PathFromList As String In PathList.Split(mDelimiterSemiColon)
                                    Success = PathCombineAndFileExists(PathFromList, IncludeFileName, FullPathToHFile)
                                    If Success Then
                                        Exit For
                                    End If
                                Next PathFromList
                            End If
                        End If
                        If Success Then
                            ReadResourceH(FullPathToHFile)
                        End If
                    End If
                End If
            End If
        End With
    End Sub

    Private Function AddSomethingForLanguage(ByVal LocaleID As Integer, ByVal OriginalLCID As Integer, _
                                             ByVal StringTableLanguages As List(Of Integer), _
                                             ByVal TextInclude3Languages As List(Of Integer), _
                                             ByVal ResourceLanguages As SortedDictionary(Of String, List(Of Integer))) As Boolean
        ' Returns True as soon as one of three things is missing for LocaleID: its string table,
        ' its TEXTINCLUDE 3 text (only when mFromTextInclude3 has content), or a wanted resource.
        ' The resource loop runs only when the first two checks found nothing.
        AddSomethingForLanguage = False
        If Not StringTableLanguages.Contains(LocaleID) Then
            AddSomethingForLanguage = True
        End If
        If Not TextInclude3Languages.Contains(LocaleID) AndAlso Not String.IsNullOrEmpty(mFromTextInclude3) Then
            AddSomethingForLanguage = True
        End If
        If Not AddSomethingForLanguage Then

            For Each ResourceID As String In ResourceLanguages.Keys

                Dim ResourceTemplate As ResourceTemplate = mTemplateMap.PrimaryTemplates.Item(ResourceID)
                Dim Wanted As Boolean = True
                ' Localizable resources are always wanted. A non-localizable one is wanted for the
                ' original language, or for other languages only when LocalizedCopyOf allows
                ' copies of its type. For example, a non-localizable resource checked for LCID
                ' 1031 with original 1033 counts only if LocalizedCopyOf returns True.
                If ResourceTemplate.Localizable Then
                    Wanted = True
                Else
                    If LocaleID = OriginalLCID Then
                        Wanted = True
                    Else
                        Wanted = LocalizedCopyOf(ResourceTemplate.ResourceType)
                    End If
                End If
                If Wanted Then
                    ' Each ResourceLanguages value lists the LCIDs already written for that
                    ' resource ID. InsertStuffForLanguage adds to these lists.
                    If Not ResourceLanguages.Item(ResourceID).Contains(LocaleID) Then
                        AddSomethingForLanguage = True
                        Exit For
                    End If
                End If
            Next ResourceID
        End If

    End Function

    Private Sub InsertStuffForLanguage(ByVal ci As Globalization.CultureInfo, ByVal OriginalIetfTag As String, _
                                       ByVal IDList As List(Of Integer), ByVal DisabledIDs As ICollection(Of Integer), ByVal sw As IO.StreamWriter, _
                                       ByVal StringTableLanguages As List(Of Integer), _
                                       ByVal TextInclude3Languages As List(Of Integer), _
                                       ByVal ResourceLanguages As SortedDictionary(Of String, List(Of Integer)))
        ' Mirrors the decisions of AddSomethingForLanguage and updates the same three collections,
        ' so a language is written at most once per string table, resource and TEXTINCLUDE 3
        ' block.
        With mMLProject
            Dim TransStore As ITranslationStore = .TranslationStore
            Dim LocaleID As Integer = ci.LCID
            Dim IetfTag As String = ci.Name
            Dim NeutralIetfTag As String = Nothing
            ' The culture is rebuilt from its LCID to find its parent. For "de-AT" the parent "de"
            ' becomes the fallback tag, but only if the translation store knows that language.
            ' Neutral cultures and cultures whose parent is invariant get an empty fallback.
            Dim CiParent As New Globalization.CultureInfo(LocaleID)
            If CiParent.IsNeutralCulture OrElse CiParent.Parent Is Globalization.CultureInfo.InvariantCulture Then
                NeutralIetfTag = ""
            Else
                NeutralIetfTag = CiParent.Parent.Name
                If TransStore.GetLanguage(NeutralIetfTag) Is Nothing Then
                    NeutralIetfTag = ""
                End If
            End If
            If Not StringTableLanguages.Contains(LocaleID) Then
                ExportStringTable(IDList, DisabledIDs, sw, IetfTag, NeutralIetfTag, OriginalIetfTag)
                ' The LCID is recorded here so a later call for the same locale skips the string
                ' table.
                StringTableLanguages.Add(LocaleID)
            End If

            ' Only the lists inside the dictionary are changed while iterating its keys, not the
            ' dictionary itself, so the enumeration stays valid.
            For Each ResourceID As String In ResourceLanguages.Keys

                If Not ResourceLanguages.Item(ResourceID).Contains(LocaleID) Then
                    Dim ResourceTemplate As ResourceTemplate = mTemplateMap.PrimaryTemplates.Item(ResourceID)
                    ' Localizable resources are rewritten through ExportFromTemplate with
                    ' translated text. Non-localizable ones are copied verbatim from the template
                    ' when wanted.
                    If ResourceTemplate.Localizable Then
                        Log("Resource {0,40} Language {1,8} : Adding localized copy", ResourceID, IetfTag)
                        ExportFromTemplate(ResourceTemplate.ResourceID, ResourceTemplate.Template, sw, _
                                           IetfTag, NeutralIetfTag, OriginalIetfTag)
                    Else
                        Dim Wanted As Boolean = True
                        ' Compares IETF tags here, while AddSomethingForLanguage compares LCIDs
                        ' for the same decision.
                        If IetfTag = OriginalIetfTag Then
                            Wanted = True
                        Else
                            Wanted = LocalizedCopyOf(ResourceTemplate.ResourceType)
                        End If
                        If Wanted Then
                            Log("Resource {0,40} Language {1,8} : Adding simple copy", ResourceID, IetfTag)
                            sw.Write(ResourceTemplate.Template)
                            sw.WriteLine()
                        End If
                    End If
                    ' The locale is recorded even when an unwanted copy was skipped, so the
                    ' resource is not reconsidered for this language.
                    ResourceLanguages.Item(ResourceID).Add(LocaleID)
                End If
            Next ResourceID

            If Not TextInclude3Languages.Contains(LocaleID) Then
                If Not String.IsNullOrEmpty(mFromTextInclude3) Then
                    ExportTextInclude3(sw, ci, NeutralIetfTag, OriginalIetfTag)
                End If
                ' Marked as handled even when mFromTextInclude3 is empty and nothing was written.
                TextInclude3Languages.Add(LocaleID)
            End If
        End With

    End Sub

    Private Sub ExportStringTable(ByVal IDList As List(Of Integer), ByVal DisabledIDs As ICollection(Of Integer), _
        ByVal sw As IO.StreamWriter, ByVal IetfTag As String, _
        ByVal NeutralIetfTag As String, ByVal OriginalIetfTag As String)
        Dim Text As String = Nothing
        Dim TextEscRc As String = Nothing
        ' String resources are grouped into STRINGTABLE blocks by ID with the low four bits
        ' cleared, giving 16 IDs per base. Consecutive IDs in IDList with the same base share one
        ' block.
        Dim AllStringsInStringTable As Boolean = CppMfcSettings.MfcAllStringsInStringTable
        ' -1 works as a "no block open" sentinel because every real base has its low four bits
        ' clear. Even -1 And &HFFFFFFF0 gives -16, never -1.
        Dim LastBase As Integer = -1
        Dim ID As Integer
        For Each ID In IDList
            ' Disabled IDs always get the original-language text, whatever language is being
            ' written.
            If DisabledIDs.Contains(ID) Then
                GetTextForStringID(ID, OriginalIetfTag, NeutralIetfTag, OriginalIetfTag, Text)
            Else
                GetTextForStringID(ID, IetfTag, NeutralIetfTag, OriginalIetfTag, Text)
            End If
            TextEscRc = """" & modEscape.EscapeRc(Text) & """"
            ' &HFFFFFFF0 is the Integer -16. For example, IDs 100 and 101 both give base 96, while
            ' 112 gives base 112 and closes the previous block. Grouping follows IDList order, so
            ' the same base reappearing later opens a new block.
            If (ID And &HFFFFFFF0) <> LastBase Then
                If LastBase <> -1 Then
                    sw.WriteLine("END")
                    sw.WriteLine()
                End If
                sw.WriteLine("STRINGTABLE PRELOAD DISCARDABLE")
                sw.WriteLine("BEGIN")
                LastBase = ID And &HFFFFFFF0
            End If
            Dim block As IStringID = mMLProject.TranslationStore.GetStringID(ID)
            Dim IDString As String
            ' The symbolic resource name is written when the store has one; otherwise the numeric
            ' ID is written.
            If String.IsNullOrEmpty(block.ResourceName) Then
                IDString = CStr(ID)
            Else
                IDString = block.ResourceName
            End If
            ' Names up to 23 characters are padded to a 24-character column so the text aligns.
            ' Longer names go on their own line, with the text on the next line indented 28 spaces
            ' (4 plus 24) to the same column.
            If IDString.Length > 23 Then
                Dim FirstString As String = "    " & IDString
                sw.WriteLine(FirstString)
                Dim SecondString As String = "                            " & TextEscRc
                sw.WriteLine(SecondString)
            Else
                Dim line As String = String.Format("    {0,-24}{1}", IDString, TextEscRc)
                sw.WriteLine(line)
            End If
        Next ID
        ' Closes the last open block. An empty IDList writes nothing at all.
        If LastBase <> -1 Then
            sw.WriteLine("END")
            sw.WriteLine()
        End If

    End Sub

    Private Sub ExportFromTemplate(ByVal ParentID As String, ByVal Template As String, _
                                   ByVal sw As IO.StreamWriter, ByVal IetfTag As String, _
                                   ByVal NeutralIetfTag As String, ByVal OriginalIetfTag As String)
        ' Walks a stored resource template line by line. It replaces the quoted text of captions,
        ' dialog controls, menu items and popups with translations from GetQuotedText, and leaves
        ' all other lines unchanged.
        Dim lines As String() = System.Text.RegularExpressions.Regex.Split(Template, vbCrLf)

        Dim MatchCol As System.Text.RegularExpressions.MatchCollection
        Dim NestingDepth As Integer = 0
        ' IDStack holds the 1-based position of each open POPUP at its nesting level. PopupID
        ' counts sibling popups at the current level.
        Dim IDStack As New Stack(Of Integer)
        Dim PopupID As Integer

        Dim OutputString As String = Nothing
        Dim MainToken As String
        Dim MovedID As String
        Dim SaveBegin As String = Nothing
        For Each line As String In lines
            ' A line held back in SaveBegin is joined to the next template line with a CRLF, and
            ' the combined text is matched and written as one line.
            If SaveBegin IsNot Nothing Then
                line = SaveBegin & vbCrLf & line
                SaveBegin = Nothing
            End If
            MatchCol = RegExTokens.Matches(line)
            If MatchCol.Count > 0 Then
                MainToken = MatchCol.Item(0).Value
                Select Case MainToken
                    Case "BEGIN", "{"
                        NestingDepth += 1
                    Case "END", "}"
                        ' Closing a block pops the popup that owned it, so PopupID goes back to
                        ' that popup's number and the next sibling continues from it. For example,
                        ' after popup 1 closes, the next top-level POPUP gets 2.
                        If NestingDepth > 0 Then
                            NestingDepth -= 1
                            If IDStack.Count > 0 Then
                                PopupID = IDStack.Pop
                            End If
                        End If
                    Case "CAPTION"
                        If GetQuotedText(ParentID, "CAPTION", _
                                         IetfTag, NeutralIetfTag, OriginalIetfTag, OutputString) Then
                            ' Replace changes every occurrence of the matched quoted text in the
                            ' line, not just the first. When no translation is returned, the line
                            ' is written unchanged.
                            line = line.Replace(MatchCol.Item(1).Value, OutputString)
                        End If
                    Case "AUTO3STATE", "AUTOCHECKBOX", "AUTORADIOBUTTON", _
                        "CHECKBOX", "CONTROL", "CTEXT", _
                        "DEFPUSHBUTTON", "GROUPBOX", "LTEXT", "PUSHBOX", "PUSHBUTTON", _
                        "RADIOBUTTON", "RTEXT", "STATE3"
                        ' HandleDialogControl may set SaveBegin. The line is then not written here
                        ' and is carried into the next iteration.
                        If HandleDialogControl(MatchCol, line, SaveBegin) Then
                            If GetQuotedText(ParentID, MatchCol.Item(2).Value, _
                                             IetfTag, NeutralIetfTag, OriginalIetfTag, OutputString) Then
                                line = line.Replace(MatchCol.Item(1).Value, OutputString)
                            End If
                        End If
                    ' These controls carry no translated text in this format, so their lines pass
                    ' through unchanged.
                    Case "COMBOBOX", "EDITTEXT", "ICON", "LISTBOX", "SCROLLBAR"
                    Case "MENUITEM"
                        If MatchCol.Count >= 3 Then
                            MovedID = MatchCol.Item(2).Value
                            ' Stack enumeration runs from top to bottom, and each ID is prefixed,
                            ' so the key reads outermost popup first. With popups 2 then 1 open,
                            ' item ID_X becomes "2.1.ID_X".
                            For Each StackID As Integer In IDStack
                                MovedID = StackID.ToString() & "." & MovedID
                            Next StackID
                            If GetQuotedText(ParentID, MovedID, _
                                             IetfTag, NeutralIetfTag, OriginalIetfTag, OutputString) Then
                                line = line.Replace(MatchCol.Item(1).Value, OutputString)
                            End If
                        End If
                    Case "POPUP"
                        If MatchCol.Count >= 2 Then
                            ' Numbers this popup among its siblings, pushes it, and resets the
                            ' counter for its children. The key is built the same outer-to-inner
                            ' way, for example "Popup.2.1" for the first sub-popup of the second
                            ' top-level popup.
                            PopupID += 1
                            IDStack.Push(PopupID)
                            PopupID = 0
                            MovedID = ""
                            For Each StackID As Integer In IDStack
                                MovedID = "." & StackID.ToString() & MovedID
                            Next StackID
                            MovedID = "Popup" & MovedID
                            If GetQuotedText(ParentID, MovedID, _
                                             IetfTag, NeutralIetfTag, OriginalIetfTag, OutputString) Then
                                line = line.Replace(MatchCol.Item(1).Value, OutputString)
                            End If
                        End If
                End Select
            End If
            ' Held-back lines are skipped here, since they are emitted as part of the following
            ' joined line.
            If SaveBegin Is Nothing Then
                sw.WriteLine(line)
            End If
        Next line

    End Sub

    Private Function IdcStaticInFile(ByVal FullPathToRcFile As String) As Boolean
        Dim sr As IO.StreamReader
        IdcStaticInFile = False
        ' Returns True as soon as a dialog written in the project's original language contains a
        ' text control whose ID is IDC_STATIC or -1.
        spProgressGlobal.Text = String.Format(ml_string(1414, "Checking for IDC_STATIC in {0}"), IO.Path.GetFileName(FullPathToRcFile))

        Try
            ' Uses the system default encoding, but a byte order mark in the file overrides it. An
            ' open failure is logged and the function returns False.
            sr = New IO.StreamReader(FullPathToRcFile, System.Text.Encoding.Default, True)
        Catch ex As Exception
            Log("Failed to open input file {0}", FullPathToRcFile)
            sr = Nothing
        End Try
        If sr IsNot Nothing Then

            ' read lines from a %.rc file
            Dim line As String
            Dim MatchCol As System.Text.RegularExpressions.MatchCollection
            Dim RcLanginId As Integer
            Dim CultureFromText As Globalization.CultureInfo = Nothing
            Dim NestingDepth As Integer = 0
            Dim IsDialog As Boolean = False
            Dim IsMenu As Boolean = False
            Dim ControlID As Integer = 0

            Do
                line = sr.ReadLine()
                If line IsNot Nothing Then
                    MatchCol = RegExTokens.Matches(line)
                    If MatchCol.Count >= 1 Then
                        Dim MainToken As String = MatchCol.Item(0).Value
                        Select Case MainToken
                            Case "LANGUAGE"
                                If MatchCol.Count >= 3 Then
                                    ' A LANGUAGE statement outside a dialog or menu sets the
                                    ' current language. Inside one, a statement naming a different
                                    ' LCID ends tracking of that resource instead.
                                    If IsDialog OrElse IsMenu Then
                                        Dim LocaleID As Integer = -1
                                        Dim DummyCulture As Globalization.CultureInfo = Nothing
                                        LcidAndCultureForLangSubLang(MatchCol.Item(1).Value, MatchCol.Item(2).Value, LocaleID, DummyCulture)
                                        If LocaleID <> RcLanginId Then
                                            IsDialog = False
                                            IsMenu = False
                                        End If
                                    Else
                                        LcidAndCultureForLangSubLang(MatchCol.Item(1).Value, MatchCol.Item(2).Value, RcLanginId, CultureFromText)
                                    End If
                                End If
                            ' Depth counts BEGIN/END and brace pairs. Returning to depth zero ends
                            ' the current dialog or menu.
                            Case "BEGIN", "{" : NestingDepth += 1
                            Case "END", "}"
                                If NestingDepth > 0 Then
                                    NestingDepth -= 1
                                    If NestingDepth = 0 Then
                                        IsDialog = False
                                        IsMenu = False
                                    End If
                                End If
                            Case "AUTO3STATE", "AUTOCHECKBOX", "AUTORADIOBUTTON", _
                                 "CHECKBOX", "CONTROL", "CTEXT", _
                                 "DEFPUSHBUTTON", "GROUPBOX", "LTEXT", "PUSHBOX", "PUSHBUTTON", _
                                 "RADIOBUTTON", "RTEXT", "STATE3"
                                If IsDialog Then
                                    ' This overload also receives the reader and ControlID, unlike
                                    ' the one used in ExportFromTemplate. The ID check uses the
                                    ' second token of the matched control line.
                                    If HandleDialogControl(MatchCol, ControlID, line, sr) Then
                                        If MatchCol.Item(2).Value = "IDC_STATIC" OrElse MatchCol.Item(2).Value = "-1" Then
                                            IdcStaticInFile = True
                                        End If
                                    End If
                                End If
                            Case Else
                                If MatchCol.Count >= 2 Then
                                    Select Case MatchCol.Item(1).Value
                                        Case "DIALOG", "DIALOGEX"
                                            ' Only top-level DIALOG, DIALOGEX, MENU or MENUEX
                                            ' statements start tracking, and only while the
                                            ' current LANGUAGE equals the project's original
                                            ' language.
                                            If NestingDepth = 0 Then
                                                If RcLanginId = mMLProject.OriginalLanguageID Then
                                                    IsDialog = True
                                                End If
                                            End If
                                        Case "MENU", "MENUEX"
                                            If NestingDepth = 0 Then
                                                If RcLanginId = mMLProject.OriginalLanguageID Then
                                                    IsMenu = True
                                                End If
                                            End If
                                    End Select
                                End If
                        End Select
                    End If
                End If
            Loop While (Not IdcStaticInFile) AndAlso line IsNot Nothing

        End If

        ' The reader is closed on every path, including after an early stop when IDC_STATIC was
        ' found.
        If sr IsNot Nothing Then
            sr.Close()
            sr.Dispose()
            sr = Nothing
        End If


    End Function

End Class
