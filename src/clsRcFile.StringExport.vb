Option Strict Off
Option Explicit On

Imports EnvDTE
Imports System.Text.RegularExpressions
Imports Microsoft.Data.ConnectionUI
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualStudio.CommandBars
Imports System.Collections.Generic
Imports System.Windows.Forms

Imports System.Globalization
Imports System.IO
Imports System.Text

Partial Friend Class clsRcFile

  '==========================================================================
  ' Regenerate the RC file with the languages formatted in and based on localized templates in the original rc file
  '
  ' This allows us to generate the strings based on local copies of the original file.
  '
  ' We read lines in and output lines out.
  '
  ' When we hit a "BEGIN SUB LANGUAGE_TEXT" block based on LANGUAGE_XXX, STRINGTABLE, SetupDLG
  ' or the like, we assume this is where we should start messing with the file.
  '
  '==========================================================================
  Private Sub ExportRcStringsCommon(ByVal RcFileName As String, _
    ByVal ci As System.Globalization.CultureInfo, _
    ByVal IDList As List(Of Integer), _
    ByVal DisabledIDs As ICollection(Of Integer), _
    ByVal RegenerateForLanguages As Boolean)

    Dim cLanguage As ILanguage = Nothing

    Dim TranslationStore As ITranslationStore = Me.mMLProject.TranslationStore
    Dim OriginalName As String = Me.mMLProject.OriginalIetfTag
    Dim mnOriginalLCID As Integer = Me.mMLProject.OriginalCultureInfo.LCID

    Dim SingleLanguageName As String = ""
    Dim SingleParentLanguageName As String = ""
    Dim SingleLCID As Integer = 0
    Dim SingleInserted As Boolean = False

    If Not (ci Is Nothing) Then
      SingleLanguageName = ci.Name
      SingleParentLanguageName = ""
      SingleLCID = ci.LCID
      ' A parent name is passed on only for a specific culture whose parent is in the translation
      ' store. For example, "de-AT" passes "de" if the store has "de", and a neutral "de" passes
      ' none.
      If ci.IsNeutralCulture OrElse ci.Parent Is CultureInfo.InvariantCulture Then
        SingleParentLanguageName = ""
      Else
        SingleParentLanguageName = ci.Parent.Name
        If TranslationStore.GetLanguage(SingleParentLanguageName) Is Nothing Then
          SingleParentLanguageName = ""
        End If
      End If
    End If

    ' A True result aborts before anything is renamed or written.
    If CheckOutAndCheckReadOnly(RcFileName) Then
      Exit Sub
    End If

    CloseRc(RcFileName)

    Dim InputRcFileName As String = Nothing
    Dim bRes As Boolean = False

    ' The existing file is renamed first and read from its backup, because the writer below
    ' recreates RcFileName empty (append is False). The reader must therefore never point at
    ' RcFileName.
    If System.IO.File.Exists(RcFileName) Then
      ' This is the only time that we have to rename the rc file based on MakeOriginalFileBackup setting.
      bRes = RenameFileToBackup(RcFileName, InputRcFileName)
    Else
      InputRcFileName = mFullPath
      bRes = True
    End If

    If bRes Then
      DetectConditionalCompilation(InputRcFileName)

      ' Templates are read only for full regeneration. A single-language run uses mTemplateMap as
      ' it already is.
      If ci Is Nothing Then
        GetTemplatesFromRcFile(InputRcFileName)
      End If

      Dim sInp As StreamReader
      Dim sOut As StreamWriter

      Try
        sInp = New StreamReader(InputRcFileName, System.Text.Encoding.Default, True)
      Catch ex As Exception
        Log("Failed to open input file {0}", InputRcFileName)
        clsMessage.ShowMessage(String.Format(MLString.ml_string(1417, "Failed to open (backup) file{0}{2}{0}in order to update the resource file{0}{1}"), vbCrLf, RcFileName, InputRcFileName), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        sInp = Nothing
      End Try

      Try
        ' The output is always written as UTF-16 with a byte order mark, whatever the input
        ' encoding was. The reader above uses the system ANSI code page but honours a byte order
        ' mark, so a Unicode input file is still read correctly.
        sOut = New StreamWriter(RcFileName, False, System.Text.Encoding.Unicode)
      Catch ex As Exception
        Log("Failed to open output file {0}", RcFileName)
        clsMessage.ShowMessage(String.Format(MLString.ml_string(1416, "Failed to open resource file {0}{1}{0}in order to update the resources"), vbCrLf, RcFileName), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        sOut = Nothing
      End Try

      If (Not sInp Is Nothing AndAlso Not sOut Is Nothing) Then
        Dim matches As MatchCollection
        Dim rcLine As String
        Dim bLocalizeIt As Boolean

        Dim bInInsertionPoint As Boolean = False
        Dim bInStringTable As Boolean = False  ' In Global StringTable
        Dim bInMessageTable As Boolean = False
        Dim nNumBeginsInLanguage As Integer = 0  ' How many BEGIN blocks we are inside current language block
        Dim strCurrentMessageTable As String = Nothing
        Dim strLastMessageTableString As String = Nothing
        Dim sCurrentSection As String
        Dim sResourceId As String = ""
        Dim strStringTableSection As Stack(Of Integer) = New Stack(Of Integer)
        Dim sCurrent As String = Nothing


        Dim LanguageList As List(Of Integer) = New List(Of Integer)
        Dim IgnoreTheseLanguages As List(Of Integer) = New List(Of Integer)
        Dim SectionList As SortedDictionary(Of String, List(Of Integer))
        SectionList = New SortedDictionary(Of String, List(Of Integer))
        ' SectionList(sectname) = the list of languages for the section defined by sectname
        Dim LastLineNumber As Integer = 0
        Dim LastBlockNumber As Integer = 0
        Dim ci_block As CultureInfo = Nothing
        Dim block_it As Boolean = False
        Dim languages As IEnumerable
        Dim Key As String
        Dim intPopupLevel As Integer

        ' Note that we use "GetTemplatesFromRcFile" above, and it fills up mTemplateMap.PrimaryTemplates
        For Each Key In mTemplateMap.PrimaryTemplates.Keys
          Log("Checking resource {0}", Key)
          SectionList.Add(Key, New List(Of Integer))
        Next

        ' The original language never gets an extra appended block.
        IgnoreTheseLanguages.Add(mnOriginalLCID)

        Do
          rcLine = sInp.ReadLine()

          LastLineNumber += 1
          ' LastLineNumber is 1-based, so this fires on the first line of the next block, before
          ' that line is written. Text inserted here lands at the end of the current block. The
          ' last pass reads Nothing, which still runs this bookkeeping but writes nothing.
          If LastBlockNumber + 1 < mBlockList.Count AndAlso LastLineNumber >= mBlockList(LastBlockNumber + 1).Line Then
            If HasContent(SingleLanguageName) AndAlso mInsertionPoint.ContainsKey(SingleLanguageName) AndAlso LastBlockNumber = mInsertionPoint(SingleLanguageName) Then
              ' We have reached the place where we should insert the
              ' bits for SINGLE_LANGUAGE - doesn't matter if its a LANGUAGE_XXX insertion point,
              ' a StringTable insertion point, a setupDlg insertion point, etc...
              Log("Resource insertion point for {0}", SingleLanguageName)
              If AddSomethingForLanguage(SingleLCID, mnOriginalLCID, LanguageList, IgnoreTheseLanguages, SectionList) Then
                InsertStuffForLanguage(If(ci, ci_block), OriginalName, IDList, DisabledIDs, sOut, LanguageList, IgnoreTheseLanguages, SectionList)
              End If
              Log(New String("-"c, 100))
            End If

            LastBlockNumber += 1
            ' This is a reference comparison. Consecutive blocks holding the same CultureInfo
            ' instance count as one continuing language block, so the Single* state is not reset
            ' between them.
            If ci_block IsNot mBlockList(LastBlockNumber).ci Then
              ' Have we hit a LANGUAGE block, or are we leaving one?
              ci_block = mBlockList(LastBlockNumber).ci
              ' In single-language mode, lines in blocks of any other language are not written.
              ' Only language-neutral blocks and the target language's blocks are copied.
              If Not (ci Is Nothing) Then
                ' single code page regeneration
                If ci_block Is Nothing Then
                  block_it = False
                ElseIf ci_block.Name = SingleLanguageName Then
                  ' If this is our language, then don't block, we want to localize the data.
                  block_it = False
                Else
                  ' have we hit a new block?
                  block_it = True
                End If

              Else
                ' We've hit a new block.  Either leaving a
                ' a LANGUAGE block or entering a new one
                If ci_block Is Nothing Then
                  ' We have hit a language-neutral block.
                  SingleLanguageName = ""
                  SingleLCID = 0
                  ' Marked as inserted, so a STRINGTABLE in a neutral block never triggers an
                  ' export.
                  SingleInserted = True
                  SingleParentLanguageName = ""
                Else
                  ' We have hit a known language block.
                  SingleLanguageName = ci_block.Name
                  SingleLCID = ci_block.LCID
                  ' SingleInserted is True if this language already got its string table from an
                  ' earlier block. Its STRINGTABLE is then not exported a second time.
                  SingleInserted = LanguageList.Contains(SingleLCID)
                  If ci_block.IsNeutralCulture OrElse ci_block.Parent Is CultureInfo.InvariantCulture Then
                    SingleParentLanguageName = ""
                  Else
                    SingleParentLanguageName = ci_block.Parent.Name
                    If TranslationStore.GetLanguage(SingleParentLanguageName) Is Nothing Then
                      SingleParentLanguageName = ""
                    End If
                  End If
                End If

                If ci_block Is Nothing Then
                  ' We have hit a language-neutral block.
                  block_it = False
                ElseIf mMLProject.Languages.ExistsByLCID(SingleLCID) Then
                  ' have we hit a block we have defined..
                  ' don't block if regular MultiLanguage block for a language we define
                  block_it = False
                Else
                  ' have we hit a new block?
                  block_it = True
                End If
              End If
            End If

            If ci Is Nothing Then
              If RegenerateForLanguages Then
                ' When regenerating, this overrides the choice above. Content blocks of every
                ' non-original language are dropped, so that the final loop and the insertion
                ' points can write them fresh.
                block_it = HasContent(SingleLanguageName) AndAlso SingleLanguageName <> mMLProject.OriginalIetfTag AndAlso mBlockList(LastBlockNumber).Type = BlockType.Content
              End If
            End If
          End If

          If Not (rcLine Is Nothing) Then
            ' is this not a LANGUAGE . . . . BEGIN . . . END . . END block
            If Not (block_it) Then
              bLocalizeIt = True
              matches = RegExTokens.Matches(rcLine)

              If matches.Count = 0 Then
                ' After the END of a string or message table, lines with no tokens are not written
                ' until the next line that has a token. Blank lines elsewhere are kept.
                If bInInsertionPoint Then
                  ' The end of the table is controlled by END/}/NULL instead of blank lines.
                  ' This doesn't handle null messages in the stringtable, but if you have
                  ' multiple blank lines between entries, I want to preserve that...
                  bLocalizeIt = False
                End If

                GoTo WriteTheLineOut

              Else
                bInInsertionPoint = False
                Select Case matches(0).Value
                  ' The original STRINGTABLE header and its body are never copied.
                  ' ExportStringTable writes one table per language block, the first time a
                  ' STRINGTABLE is seen. Later tables in the same block are dropped.
                  Case "STRINGTABLE" ' This might be a qualifier for SEVERAL languages!
                    bInStringTable = True
                    bLocalizeIt = False
                    If SingleLCID <> 0 AndAlso Not SingleInserted Then
                      ExportStringTable(IDList, DisabledIDs, sOut, SingleLanguageName, SingleParentLanguageName, OriginalName)
                      ' Recording the LCID stops the final loop from appending a second block for
                      ' this language.
                      LanguageList.Add(SingleLCID)
                      SingleInserted = True
                    End If

                  Case "BEGIN", "{"
                    ' This counts BEGIN/END depth across all resources. Zero means the next line
                    ' is at the top level, such as a resource header like "IDD_ABOUT DIALOGEX".
                    nNumBeginsInLanguage += 1
                    If bInStringTable OrElse bInMessageTable Then
                      'Add begin end to string table or message table anyway if inside stringtable or messagetable
                      bLocalizeIt = False
                    End If

                  Case "END", "}"
                    ' An unbalanced END never takes the depth below zero.
                    If nNumBeginsInLanguage > 0 Then
                      nNumBeginsInLanguage -= 1
                      If (nNumBeginsInLanguage = 0) Then
                        'end of sub block
                        If (bInStringTable OrElse bInMessageTable) Then
                          bLocalizeIt = False
                          bInStringTable = False
                          bInMessageTable = False
                          bInInsertionPoint = True
                        End If
                      End If

                      If strStringTableSection.Count > 0 Then
                        ' Popping restores the parent's popup counter, so the next sibling POPUP
                        ' gets the next number. For example, after POPUP 1 closes, intPopupLevel
                        ' is 1 and the next POPUP pushes 2.
                        intPopupLevel = strStringTableSection.Pop()
                      End If
                    End If

                  Case "CAPTION"
                    If GetQuotedText(strCurrentMessageTable, "CAPTION", SingleLanguageName, SingleParentLanguageName, OriginalName, sCurrent) Then
                      rcLine = "CAPTION " & sCurrent
                    End If

                  Case "LTEXT", "RTEXT", "CTEXT", "CHECKBOX", "AUTOCHECKBOX", "AUTO3STATE", "CONTROL", _
                      "PUSHBUTTON", "PUSHBOX", "AUTORADIOBUTTON", "DEFPUSHBUTTON", _
                      "RADIOBUTTON", "GROUPBOX", "STATE3"
                    If HandleDialogControl(matches, LastLineNumber, rcLine, sInp) Then
                      If GetQuotedText(strCurrentMessageTable, matches(2).Value, SingleLanguageName, SingleParentLanguageName, OriginalName, sCurrent) Then
                        ' replace the first quoted string with sCurrent
                        rcLine = rcLine.Replace(matches(1).Value, sCurrent)
                      End If
                    End If

                  ' These lines are copied unchanged.
                  Case "COMBOBOX", "EDITTEXT", "LISTBOX", "SCROLLBAR", "ICON"

                  Case "MENUITEM"
                    If matches.Count >= 3 Then
                      sCurrentSection = matches(2).Value
                      For Each section As Integer In strStringTableSection
                        ' Same ordering as the popup key. With stack 1 under 2, the key is "1.2."
                        ' followed by the third token.
                        sCurrentSection = section.ToString & "." & sCurrentSection
                      Next
                      If GetQuotedText(strLastMessageTableString, sCurrentSection, SingleLanguageName, SingleParentLanguageName, OriginalName, sCurrent) Then
                        rcLine = rcLine.Replace(matches(1).Value, sCurrent)
                      End If
                    End If

                  Case "POPUP"
                    If matches.Count >= 2 Then
                      intPopupLevel = intPopupLevel + 1
                      strStringTableSection.Push(intPopupLevel)
                      intPopupLevel = 0
                      sCurrentSection = ""
                      For Each section As Integer In strStringTableSection
                        sCurrentSection = "." & section.ToString & sCurrentSection
                      Next
                      ' The stack is enumerated from the top down, and each entry is prepended.
                      ' With the stack holding 1 under 2, the key is "Popup.1.2", listing the
                      ' outermost popup first.
                      sCurrentSection = "Popup" & sCurrentSection
                      If GetQuotedText(strLastMessageTableString, sCurrentSection, SingleLanguageName, SingleParentLanguageName, OriginalName, sCurrent) Then
                        rcLine = rcLine.Replace(matches(1).Value, sCurrent)
                      End If
                    End If

                  Case Else
                    If bInStringTable OrElse bInMessageTable Then
                      bLocalizeIt = False
                    ElseIf rcLine.Contains("from TEXTINCLUDE 3") Then
                      ' The language of the current block is added to IgnoreTheseLanguages, which
                      ' is later passed to AddSomethingForLanguage and InsertStuffForLanguage.
                      IgnoreTheseLanguages.Add(SingleLCID)
                    ElseIf matches.Count >= 2 Then
                      Select Case matches(1).Value
                        Case "DIALOG", "DIALOGEX", "MENU", "MENUEX", "ACCELERATORS", _
                             "RCDATA", "TOOLBAR", "BITMAP", "CURSOR", "FONT", "HTML", _
                             "ICON", "MESSAGETABLE", "PNG", "CODE", "RT_RIBBON_XML", "28", _
                             "TYPELIB", "FILE", "RT_MANIFEST"

                          ' Resources in the original-language block are always kept. In other
                          ' blocks, a resource is kept only when LocalizedCopyOf accepts its type.
                          If SingleLanguageName = OriginalName Then
                            bLocalizeIt = True
                          Else
                            bLocalizeIt = LocalizedCopyOf(matches(1).Value)
                          End If

                          If bLocalizeIt AndAlso nNumBeginsInLanguage = 0 Then
                            ' The key is type then name, for example "DIALOGEX:IDD_ABOUT",
                            ' matching the PrimaryTemplates keys loaded into SectionList. It
                            ' records which languages already contain each resource.
                            sResourceId = String.Format("{0}:{1}", matches(1).Value, matches(0).Value)
                            If (ci_block Is Nothing) Then
                              Log("Resource {0} detected outside language blocks", sResourceId)
                            ElseIf SectionList.ContainsKey(sResourceId) Then
                              If Not SectionList(sResourceId).Contains(SingleLCID) Then
                                Log("Resource {0,40} Language {1,8} : Detected", sResourceId, SingleLanguageName)
                                SectionList(sResourceId).Add(SingleLCID)
                              Else
                                Log("Resource {0,40} Language {1,8} : Already detected", sResourceId, SingleLanguageName)
                              End If
                            Else
                              Log("Resource {0,40} not defined in ResourceLanguages table", sResourceId)
                            End If
                          End If
                      End Select

                      Select Case matches(1).Value
                        Case "DIALOG", "DIALOGEX"
                          ' Only top-level headers set the current dialog or menu name. Nested
                          ' lines that happen to contain these tokens leave the name unchanged.
                          If Not nNumBeginsInLanguage = 0 Then Exit Select
                          strCurrentMessageTable = matches(0).Value
                        Case "MENU", "MENUEX"
                          If Not nNumBeginsInLanguage = 0 Then Exit Select
                          strLastMessageTableString = matches(0).Value
                          intPopupLevel = 0
                          strStringTableSection.Clear()
                        Case "ACCELERATORS", "RCDATA", "TOOLBAR"
                          ' When the resource is not kept, bInMessageTable drops its body until
                          ' the matching top-level END.
                          If nNumBeginsInLanguage = 0 Then bInMessageTable = Not bLocalizeIt
                      End Select
                    End If
                End Select
              End If
WriteTheLineOut:
              If bLocalizeIt Then
                sOut.WriteLine(rcLine)
              End If
            End If

          End If
        Loop While Not (rcLine Is Nothing)

        ' A single-language run appends at most a block for that one language.
        If Not ci Is Nothing Then
          languages = New List(Of ILanguage) From {TranslationStore.GetLanguage(SingleLanguageName)}
        Else
          languages = mMLProject.TranslationStore.ProjectLanguages
        End If

        ' Generate any languages that have no blocks in the RC file.
        For Each cLanguage In languages
          SingleLCID = cLanguage.LCID
          If AddSomethingForLanguage(SingleLCID, mnOriginalLCID, LanguageList, IgnoreTheseLanguages, SectionList) Then
            Dim LangName As String = Nothing
            Dim SubLangName As String = Nothing

            Dim ciLanguage As CultureInfo = New CultureInfo(SingleLCID)

            LangSubLangForLcid(SingleLCID, LangName, SubLangName)

            ' A language with no known LANGUAGE_ define gets a message instead of a block.
            If LangName.Length = 0 Then
              clsMessage.ShowMessage(String.Format(MLString.ml_string(1415, "Don't know the LANGUAGE_XXX define for {0}"), ciLanguage.DisplayName), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Else
              ' Insert a gratuitous blank line to make sure the BEGIN is the first thing on the line
              ' Don't want "LANGUAGE_ENG BEGIN"
              sOut.WriteLine()
              sOut.WriteLine("/////////////////////////////////////////////////////////////////////////////")
              sOut.WriteLine("// {0} resources (Added by Multi-Language for Visual Studio)", ciLanguage.DisplayName)
              sOut.WriteLine()
              ' The AFX_TARG_ suffix is the three-letter Windows name, for example "ENU" for
              ' en-US.
              sOut.WriteLine("#if !defined(AFX_RESOURCE_DLL) || defined(AFX_TARG_{0})", ciLanguage.ThreeLetterWindowsLanguageName)
              sOut.WriteLine("#ifdef _WIN32")
              sOut.WriteLine("LANGUAGE " & LangName & ", " & SubLangName)
              sOut.WriteLine("#endif //_WIN32")
              sOut.WriteLine()

              InsertStuffForLanguage(ciLanguage, OriginalName, IDList, DisabledIDs, sOut, LanguageList, IgnoreTheseLanguages, SectionList)

              sOut.WriteLine("#endif // {0} resources", ciLanguage.DisplayName)
              sOut.WriteLine("/////////////////////////////////////////////////////////////////////////////")

              Log(New String("-"c, 100))
            End If
          End If
        Next

        languages = Nothing
      End If

      If Not sOut Is Nothing Then
        sOut.Close()
        sOut.Dispose()
        sOut = Nothing
      End If

      If Not sInp Is Nothing Then
        sInp.Close()
        sInp.Dispose()
        sInp = Nothing
      End If

    End If

  End Sub


  ' Imports strings from all controls, language specific, into MultiLanguage tables.
  Public Sub ImportAllRcStringsFromFile(ByRef StringsImported As Boolean, ByRef UnlicensedLimit As Boolean)
    Dim rcFile As String

    For Each rcFile In AllFiles
      ImportAllRcStringsFromCore(rcFile, StringsImported, UnlicensedLimit)
    Next
  End Sub

End Class
