' Reads Win32 resource script text line by line through the shared RegExTokens tokenizer, tracking
' BEGIN/END or brace nesting, LANGUAGE statements and top-level resource headers. One path
' rewrites an .rc file through a backup, giving dialog controls whose ID is IDC_STATIC or -1
' generated symbols registered in a clsResH. Another path collects dialog, menu, accelerator and
' similar blocks as text templates keyed by culture into mTemplateMap, taking each line's default
' culture from mBlockList. The remaining functions look up and store translated strings through
' the project's translation store, and build language grid nodes for resource items.
Option Explicit On

Imports System.Text.RegularExpressions
Imports System.Linq
Imports System.Runtime.InteropServices
Imports MultiLangUtil

Partial Friend Class clsRcFile

  ''' <summary>
  ''' Closes the .rc file and renames it to a backup, then reads the backup and writes every line
  ''' back to the original path as Unicode. Only controls inside a top-level DIALOG or DIALOGEX
  ''' block are renumbered. If the rename fails nothing is done, and if either stream cannot be
  ''' opened no lines are copied.
  ''' </summary>
  Private Sub RemoveIdcStaticInFile(ByVal FullPathToRcFile As String, ByVal ResH As clsResH)
    CloseRc(FullPathToRcFile)

    Dim NewPath As String = Nothing
    If RenameFileToBackup(FullPathToRcFile, NewPath) Then
      Dim SrcStream As System.IO.StreamReader
      Try
        SrcStream = New System.IO.StreamReader(NewPath, System.Text.Encoding.Default, True)
      Catch ex As Exception
        Log("Failed to open input file {0}", NewPath)
        SrcStream = Nothing
      End Try

      Dim DestStream As System.IO.StreamWriter
      Try
        DestStream = New System.IO.StreamWriter(FullPathToRcFile, False, System.Text.Encoding.Unicode)
      Catch ex As Exception
        Log("Failed to open output file {0}", FullPathToRcFile)
        DestStream = Nothing
      End Try

      If Not SrcStream Is Nothing AndAlso Not DestStream Is Nothing Then
        ' Holds the LCID of the last LANGUAGE statement read while renumbering was off, which is
        ' outside a dialog or after a dialog was switched off.
        Dim TranslateLCID As Integer = Nothing
        Dim TranslateCultureInfo As System.Globalization.CultureInfo = Nothing

        Dim BlockLevel As Integer = 0 ' Depth of nesting of {...}, BEGIN ... END

        Dim IsTranslateLang As Boolean = False

        Dim DialogID As String = Nothing
        Dim DialogName As String
        Dim ControlType As String
        Dim ControlID As String
        ' Passed by reference to HandleDialogControl for every matched control line and never
        ' reset between dialogs here.
        Dim ControlIDCount As Integer = 0

        ' Per-dialog counter for each control keyword, replaced with an empty dictionary at every
        ' top-level dialog header, so ordinals restart in each dialog.
        Dim CharControlName As Dictionary(Of String, Integer) = Nothing

        Dim SrcLine As String
        Do
          SrcLine = SrcStream.ReadLine()

          If Not SrcLine Is Nothing Then
            Dim Matches As MatchCollection = RegExTokens.Matches(SrcLine)
            If Matches.Count >= 1 Then
              Select Case Matches(0).Value
                Case "LANGUAGE"
                  If Matches.Count >= 3 Then
                    ' A LANGUAGE statement inside a dialog whose LCID differs from TranslateLCID
                    ' turns renumbering off for the rest of that dialog.
                    If IsTranslateLang Then
                      Dim NewLcid As Integer = -1
                      Dim NewCi As System.Globalization.CultureInfo = Nothing
                      LcidAndCultureForLangSubLang(Matches(1).Value, Matches(2).Value, NewLcid, NewCi)
                      If NewLcid <> TranslateLCID Then
                        IsTranslateLang = False
                      End If
                    Else
                      LcidAndCultureForLangSubLang(Matches(1).Value, Matches(2).Value, TranslateLCID, TranslateCultureInfo)
                    End If
                  End If
                Case "BEGIN", "{"
                  BlockLevel += 1
                Case "END", "}"
                  If BlockLevel > 0 Then
                    BlockLevel -= 1
                    ' Leaving the outermost block ends the current dialog, so control lines after
                    ' it are never renumbered.
                    If BlockLevel = 0 Then
                      IsTranslateLang = False
                    End If
                  End If
                Case "AUTO3STATE", "AUTOCHECKBOX", "AUTORADIOBUTTON", _
                    "CHECKBOX", "CONTROL", "CTEXT", "DEFPUSHBUTTON", _
                    "GROUPBOX", "LTEXT", "PUSHBOX", "PUSHBUTTON", _
                    "RADIOBUTTON", "RTEXT", "STATE3"
                  If IsTranslateLang AndAlso HandleDialogControl(Matches, ControlIDCount, SrcLine, SrcStream) Then
                    ControlType = Matches(0).Value
                    ' The first control of a keyword in a dialog gets ordinal 0 and later ones
                    ' count up, for example the third LTEXT gets 2.
                    If CharControlName.ContainsKey(ControlType) Then
                      CharControlName(ControlType) += 1
                    Else
                      CharControlName(ControlType) = 0
                    End If
                    Dim TypeOrdinal As Integer = CharControlName(ControlType)

                    ' With fewer than three tokens the ID is taken to be on the next line, so that
                    ' line is appended after a CRLF and retokenized. The joined text is written
                    ' back by one WriteLine, which keeps both lines.
                    If Matches.Count < 3 Then
                      SrcLine = SrcLine & vbCrLf & SrcStream.ReadLine()
                      Matches = RegExTokens.Matches(SrcLine)
                    End If

                    If Matches.Count >= 3 Then ' #include bug - item description could be on next line
                      ControlID = Matches(2).Value
                      If ControlID = "IDC_STATIC" OrElse ControlID = "-1" Then
                        ' D3 pads the ordinal to three digits, so the second LTEXT in a dialog
                        ' named IDD_ABOUT gives IDC_ABOUT_LTEXT_001.
                        Dim NewControlID As String = String.Format("IDC_{0}_{1}_{2:D3}", DialogID, ControlType, TypeOrdinal)

                        ' A name already in the header is reused as it stands, so running the pass
                        ' again yields the same names without adding new IDs.
                        If Not ResH.SymbolExists(NewControlID) Then
                          ResH.NewResourceIDWithSymbol(NewControlID, mHighestControlIDName)
                        End If

                        ' The ID token is cut out and the new name inserted at the same index,
                        ' keeping the rest of the line intact.
                        SrcLine = SrcLine.Remove(Matches(2).Index, Matches(2).Length)
                        SrcLine = SrcLine.Insert(Matches(2).Index, NewControlID)

                        ' The mHighestControlIDName and mHighestControlIDValue pair is added to
                        ' mResourceHSymbols, and a name already present there is only logged.
                        If Not mResourceHSymbols Is Nothing Then
                          If mResourceHSymbols.ContainsKey(mHighestControlIDName) Then
                            Log("Duplicate symbol {0}", mHighestControlIDName)
                          Else
                            mResourceHSymbols.Add(mHighestControlIDName, mHighestControlIDValue)
                          End If
                        End If

                      End If
                    End If
                  End If
                Case Else
                  If Matches.Count >= 2 Then
                    Select Case Matches(1).Value
                      Case "DIALOG", "DIALOGEX"
                        ' Only a header at nesting depth 0 starts a dialog, so DIALOG words inside
                        ' a block do not reset the counters.
                        If BlockLevel = 0 Then
                          DialogName = Matches(0).Value
                          IsTranslateLang = True
                          CharControlName = New Dictionary(Of String, Integer)

                          ' The IDD_ prefix is removed without regard to case, so IDD_ABOUT gives
                          ' ABOUT. A name that is exactly IDD_ is used whole.
                          If DialogName.Length > 4 AndAlso DialogName.StartsWith("IDD_", StringComparison.InvariantCultureIgnoreCase) Then
                            DialogID = DialogName.Substring(4)
                          Else
                            DialogID = DialogName
                          End If
                        End If
                    End Select
                  End If
              End Select
            End If
            ' Every line is written, changed or not, so the output keeps the whole file.
            DestStream.WriteLine(SrcLine)
          End If
        Loop While Not SrcLine Is Nothing

      End If

      If Not DestStream Is Nothing Then
        DestStream.Close()
        DestStream.Dispose()
        DestStream = Nothing
      End If

      If Not SrcStream Is Nothing Then
        SrcStream.Close()
        SrcStream.Dispose()
        SrcStream = Nothing
      End If
    End If

  End Sub

  ''' <summary>
  ''' Starts a fresh template map, fills it from the file, and only then calls CreatePhaseTwoLists,
  ''' which must follow all AddTemplate calls.
  ''' </summary>
  Private Sub GetTemplatesFromRcFile(ByVal FileName As String)
    mTemplateMap = New TwoLevelTemplateMap(mMLProject)
    GetTemplatesFromRcCore(FileName)
    mTemplateMap.CreatePhaseTwoLists()
  End Sub

  ''' <summary>
  ''' Collects each top-level template block, from its header line to its outermost closing line, as
  ''' CRLF-joined text. Blocks with no culture are dropped, and TEXTINCLUDE 3 blocks are handed to
  ''' PreProcessTextInclude3.
  ''' </summary>
  Private Sub GetTemplatesFromRcCore(ByVal FileName As String)
    Dim MyStream As System.IO.StreamReader

    Log("Fetching templates from {0}", FileName)
    Dim SourceLine As String

    Dim DefaultLCID As Integer = -1
    Dim DefaultCultureInfo As System.Globalization.CultureInfo = Nothing

    Dim ActiveLCID As Integer = -1
    Dim ActiveCI As System.Globalization.CultureInfo = Nothing

    Dim BlockLevel As Integer = 0
    Dim Ucid As String = ""
    Dim KeyWord As String = ""
    Dim IsMenu As Boolean = False

    Dim Matches As MatchCollection

    Dim TemplateBlock As Boolean = False
    Dim Template As String = ""

    ' CurrentLine counts lines read starting at 1 and is compared with the Line of the mBlockList
    ' entries.
    Dim CurrentLine As Integer = 0
    Dim TokenizerBufferPos As Integer = 0

    Try
      MyStream = New System.IO.StreamReader(FileName, System.Text.Encoding.Default, True)
    Catch ex As Exception
      Log("Failed to open file {0}", FileName)
      MyStream = Nothing
    End Try
    If Not MyStream Is Nothing Then
      Do
        SourceLine = MyStream.ReadLine()
        CurrentLine += 1

        ' Moves at most one mBlockList entry per line read, once the line count reaches that
        ' entry's Line, and takes its culture as the default. A Nothing culture gives LCID 0.
        If TokenizerBufferPos + 1 < mBlockList.Count Then
          If CurrentLine >= mBlockList(TokenizerBufferPos + 1).Line Then
            TokenizerBufferPos += 1

            If DefaultCultureInfo IsNot mBlockList(TokenizerBufferPos).ci Then
              DefaultCultureInfo = mBlockList(TokenizerBufferPos).ci
              If DefaultCultureInfo Is Nothing Then
                DefaultLCID = 0
              Else
                DefaultLCID = DefaultCultureInfo.LCID
              End If

            End If

            ' Moving to a new entry also resets the active culture, which overrides any LANGUAGE
            ' statement read earlier in an open template.
            ActiveCI = DefaultCultureInfo
            ActiveLCID = DefaultLCID
          End If
        End If

        If Not SourceLine Is Nothing Then
          Matches = RegExTokens.Matches(SourceLine)
          If Matches.Count >= 1 Then
            Select Case Matches(0).Value
              Case "LANGUAGE"
                If Matches.Count >= 3 Then
                  ' A LANGUAGE statement changes the culture only while a template is open, and
                  ' the change lasts only until that template closes.
                  If TemplateBlock Then
                    LcidAndCultureForLangSubLang(Matches(1).Value, Matches(2).Value, ActiveLCID, ActiveCI)
                  End If
                End If
              Case "BEGIN", "{"
                BlockLevel += 1
              Case "END", "}"
                If BlockLevel > 0 Then
                  BlockLevel -= 1
                  ' The closing line is appended here because TemplateBlock is cleared below, so
                  ' the general append after the Select would skip it.
                  If BlockLevel = 0 AndAlso TemplateBlock Then
                    Template = Template & SourceLine & vbCrLf
                    If KeyWord = "TEXTINCLUDE" Then
                      PreProcessTextInclude3(Template)
                    ElseIf ActiveCI IsNot Nothing Then
                      mTemplateMap.AddTemplate(ActiveCI, Ucid, KeyWord, IsMenu, Template)
                    End If
                    TemplateBlock = False
                    ActiveLCID = DefaultLCID
                    ActiveCI = DefaultCultureInfo
                  End If
                End If
              Case Else
                If Matches.Count >= 2 Then
                  Select Case Matches(1).Value
                    Case "DIALOG", "DIALOGEX", "MENU", "MENUEX", _
                      "ACCELERATORS", "RCDATA", "TOOLBAR"
                      If BlockLevel = 0 Then
                        Ucid = Matches(0).Value
                        KeyWord = Matches(1).Value
                        ' IsMenu is True for dialog and menu keywords and False for accelerators,
                        ' RCDATA and toolbars.
                        If KeyWord = "DIALOG" OrElse KeyWord = "DIALOGEX" OrElse _
                          KeyWord = "MENU" OrElse KeyWord = "MENUEX" Then
                          IsMenu = True
                        Else
                          IsMenu = False
                        End If
                        TemplateBlock = True
                        Template = ""
                      End If
                    ' These resources are stored at once as their single header line ending in LF,
                    ' not CRLF, and only when a culture is active.
                    Case "BITMAP", "CURSOR", "FONT", "HTML", "ICON", _
                      "MESSAGETABLE", "RT_RIBBON_XML", "28", "CODE", "TYPELIB", _
                      "FILE", "PNG", "RT_MANIFEST"
                      ' at least some of these can span lines, but I'll not bother with spanning them
                      If BlockLevel = 0 Then
                        Ucid = Matches(0).Value
                        KeyWord = Matches(1).Value
                        IsMenu = False
                        If Not ActiveCI Is Nothing Then
                          mTemplateMap.AddTemplate(ActiveCI, Ucid, KeyWord, IsMenu, SourceLine & ControlChars.Lf)
                        End If
                      End If
                    Case "TEXTINCLUDE"
                      ' Only the TEXTINCLUDE block with ID 3 is captured, and the IDs 1 and 2 are
                      ' ignored.
                      If Matches(0).Value = "3" Then ' resource id
                        Ucid = Matches(0).Value
                        KeyWord = Matches(1).Value
                        IsMenu = False
                        TemplateBlock = True
                        Template = ""
                      End If
                  End Select
                End If
            End Select
          End If


          ' Because TemplateBlock is set while the header is processed, the header line itself
          ' becomes the first line of the template.
          If TemplateBlock Then
            Template = Template & SourceLine & vbCrLf
          End If
        End If

      Loop While Not SourceLine Is Nothing
    End If

    If Not MyStream Is Nothing Then
      MyStream.Close()
      MyStream.Dispose()
      MyStream = Nothing
    End If

  End Sub

  ''' <summary>
  ''' Looks up the translation in the requested tag, then in the neutral tag, then in the original
  ''' tag, and skips an empty fallback tag. With no match it returns False and sets Text to an empty
  ''' string.
  ''' </summary>
  Private Function GetTextForStringID(ByVal StringID As Integer, ByVal IetfTag As String, _
                                  ByVal NeutralIetfTag As String, _
                                  ByVal OriginalIetfTag As String, _
                                  ByRef Text As String) As Boolean
    Dim Translation As ITranslation = Nothing
    Dim TStore As ITranslationStore = mMLProject.TranslationStore

    Translation = TStore.TranslationForIDAndLang(StringID, IetfTag)

    If Translation Is Nothing AndAlso NeutralIetfTag.Length > 0 Then
      Translation = TStore.TranslationForIDAndLang(StringID, NeutralIetfTag)
    End If

    If Translation Is Nothing AndAlso OriginalIetfTag.Length > 0 Then
      Translation = TStore.TranslationForIDAndLang(StringID, OriginalIetfTag)
    End If

    If Translation Is Nothing Then
      GetTextForStringID = False
      Text = ""
    Else
      GetTextForStringID = True
      Text = Translation.Text
    End If
  End Function

  ''' <summary>
  ''' Builds the property ID as ParentID.ItemID, so IDD_ABOUT and IDOK give IDD_ABOUT.IDOK. A
  ''' selected property takes its text from the translation chain, and an unselected one takes the
  ''' OriginalText of the grid node with that full name.
  ''' </summary>
  Private Function GetQuotedText(ByVal ParentID As String, ByVal ItemID As String, _
              ByVal IetfTag As String, _
              ByVal NeutralIetfTag As String, _
              ByVal OriginalIetfTag As String, _
              ByRef QuotedString As String) As Boolean
    Dim ItemString As String = String.Empty
    Dim Found As Boolean = False
    Dim PropertyID As String
    Dim Property1 As IControlProperty

    PropertyID = ParentID & "." & ItemID
    Property1 = mMLProject.ProjectInfo.FindProperty(ParentID, PropertyID)
    If Not Property1 Is Nothing Then
      If Property1.Selected Then
        ' A selected property with StringID -1 has no string, so nothing is found and QuotedString
        ' is left as passed in.
        If Property1.StringID = -1 Then
          Found = False
        Else
          Dim StringID As Integer = Property1.StringID

          Found = GetTextForStringID(StringID, IetfTag, NeutralIetfTag, OriginalIetfTag, ItemString)
        End If
      Else
        Dim Node As clsLanguageGridRow = FindNodeWithFullNameRecursive(mMLProject.RootNodeControls.Nodes, PropertyID)
        If Not Node Is Nothing Then
          ItemString = Node.OriginalText
          Found = True
        End If
      End If
    Else
      ' An unknown property sets QuotedString to a pair of quote marks and still returns False.
      Found = False
      QuotedString = """"""
    End If

    ' Found text is escaped for RC syntax and wrapped in double quotes.
    If Found Then
      QuotedString = """" & EscapeRc(ItemString) & """"
    End If
    Return Found
  End Function

  ''' <summary>
  ''' Uses the same ParentID.ItemID property ID as GetQuotedText and passes the string ID on for
  ''' storing.
  ''' </summary>
  Private Sub StoreQuotedText(ByVal ParentID As String, ByVal ItemID As String, ByVal IetfTag As String, _
                ByVal NeutralIetfTag As String, _
                ByVal OriginalIetfTag As String, _
                ByVal mci As MyCultureInfo, _
                ByVal QuotedString As String, _
                ByRef StringsImported As Boolean, _
                ByRef UnlicensedLimit As Boolean)

    Dim PropertyID As String
    Dim Property1 As IControlProperty

    PropertyID = ParentID & "." & ItemID
    Property1 = mMLProject.ProjectInfo.FindProperty(ParentID, PropertyID)
    ' Nothing is stored when the property does not exist or has no string (an unticked text).
    If Not Property1 Is Nothing AndAlso Property1.StringID <> -1 Then
      StoreQuotedTextForStringId(Property1.StringID, IetfTag, _
        NeutralIetfTag, OriginalIetfTag, mci, QuotedString, _
        StringsImported, UnlicensedLimit)
    End If
  End Sub

  ''' <summary>
  ''' QuotedString must include its surrounding quote marks, because the first and last characters
  ''' are cut off before RC unescaping. A string shorter than two characters makes Substring throw.
  ''' </summary>
  Private Sub StoreQuotedTextForStringId(ByVal StringID As Integer, ByVal IetfTag As String, _
                ByVal NeutralIetfTag As String, _
                ByVal OriginalIetfTag As String, _
                ByVal mci As MyCultureInfo, _
                ByVal QuotedString As String, _
                ByRef StringsImported As Boolean, _
                ByRef UnlicensedLimit As Boolean)

    Dim ExistingText As String = Nothing
    Dim Unescaped As String

    Unescaped = QuotedString.Substring(1, QuotedString.Length - 2)
    Unescaped = UnEscape(Unescaped, enumProgrammingLanguage.clRCFile, False)

    Dim StoreStatus As ITranslationStore.AddTranslationStatus

    ' The existing text comes through the same fallback chain, so text equal to the neutral or
    ' original translation is not stored again.
    If Not GetTextForStringID(StringID, IetfTag, _
      NeutralIetfTag, OriginalIetfTag, ExistingText) OrElse _
      Unescaped <> ExistingText Then
      ' Text in the original language is stored as original text. Other languages are stored as
      ' imported localization only while UnlicensedLimit is still False.
      If IetfTag = OriginalIetfTag Then
        StoreStatus = mMLProject.StoreText(StringID, mci, Unescaped, _
            ITranslation.enumTranslationStatus.tsOriginalText)
      ElseIf Not UnlicensedLimit Then
        StoreStatus = mMLProject.StoreText(StringID, mci, Unescaped, _
            ITranslation.enumTranslationStatus.tsImportedLocalization)
      End If

      ' StringsImported is set whenever the text differs, even when the store was skipped because
      ' of UnlicensedLimit.
      StringsImported = True

      ' A Cancelled store sets UnlicensedLimit, so later non-original texts in the same import are
      ' skipped.
      If StoreStatus = ITranslationStore.AddTranslationStatus.Cancelled Then
        UnlicensedLimit = True
      End If
    End If
  End Sub

  Private Function NodeFromRcFile( _
    ByVal ComponentName As String, _
    ByVal ParentID As String, _
    ByVal ItemID As String, _
    ByVal ControlType As String, _
    ByVal Caption As String, _
    ByVal ParentNode As clsLanguageGridRow, _
    ByVal IsWrongLanguage As Boolean, _
    Optional ByVal SortkeyPrefix As String = "B") As clsLanguageGridRow

    Dim NodeType As enumNodeType
    Dim StringID As Integer = -1
    Dim Hidden As Boolean = False
    Dim InProjectDB As Boolean = False
    Dim HasString As Boolean = False
    Dim PropertyID As String = ParentID & "." & ItemID
    Dim ControlNode As clsControlsNode
    ' Returns the string ID for the property, -1 when there is none, and sets HasString, Hidden
    ' and InProjectDB by reference.
    StringID = GetStringIDForProperty(mMLProject, ParentID, PropertyID, _
                               HasString, Hidden, InProjectDB)
    Select Case ControlType
      Case "AUTO3STATE", "AUTOCHECKBOX", "AUTORADIOBUTTON", _
            "CHECKBOX", "CONTROL", "CTEXT", "DEFPUSHBUTTON", _
            "GROUPBOX", "LTEXT", "PUSHBOX", "PUSHBUTTON", _
            "RADIOBUTTON", "RTEXT", "STATE3", "POPUP", "MENUITEM"
      Case Else
    End Select

    ' Items with the ID IDC_STATIC keep the caption from the file and never get a string created
    ' or a caption replaced.
    If ItemID <> "IDC_STATIC" Then
      ' A string is created only for a property the project does not know yet (an unticked one
      ' stays unticked), when an original language is set and the caption has content.
      If Not InProjectDB AndAlso mMLProject.OriginalLanguageDefined _
      AndAlso HasContent(Caption) Then
        StringID = GetOrCreateStringIdForProperty(mMLProject, ParentID, PropertyID, PropertyID, Caption)
        HasString = True
      ElseIf IsWrongLanguage AndAlso StringID <> -1 Then
        Dim Translation As ITranslation = mMLProject.TranslationStore.TranslationForIDAndLang(StringID, _
                     mMLProject.OriginalIetfTag)
        If Not Translation Is Nothing Then
          Caption = Translation.Text
        End If
      End If
    End If

    ' Only a node that has a string is created as an enabled simple property.
    If HasString Then
      NodeType = enumNodeType.ntSimpleProperty
    Else
      NodeType = enumNodeType.ntSimplePropertyDisabled
    End If

    ControlNode = New clsControlsNode(NodeType, mMLProject, ItemID, _
                  ParentID, mFile)

    ' The prefix is joined to the item ID, so the default gives BIDOK for IDOK.
    ControlNode.SortKey = SortkeyPrefix & ItemID

    ControlNode.IsHidden = Hidden

    ControlNode.FullName = PropertyID
    ControlNode.StringId = StringID
    ControlNode.OriginalText = Caption

    ControlNode.SimpleName = ItemID
    ControlNode.ArrayIndexOrCount = -1
    ControlNode.ResourceName = ItemID
    ControlNode.ProgID = ControlType
    ' The node is added to the parent's nodes and also returned to the caller.
    ParentNode.Nodes.Add(ControlNode)

    NodeFromRcFile = ControlNode
  End Function


End Class
