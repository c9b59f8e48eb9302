Imports System.IO
Imports System.Globalization
Imports System.Text.RegularExpressions

Partial Friend Class clsRcFile
    'This class handles a single .rc file but may handle several physical
    'files, for instance Mainfrm.rc, Mainfrm.rc2 and Mainfrm_deu.rc, Mainfrm_rus.rc if
    'the project is an MFC project. The above files will not be
    'handled by separate instances of clsRcFile, but rather by a single
    'instance of the clsRcFile class. For an MFC-project, the clsRcFile
    'class will find that Mainfrm_deu.rc belongs to Mainfrm.rc and add
    'the German localization to the clsRcFile instance
    Public Const UNDEFINED_STRING_ID As Integer = 65536


    Private ReadOnly mDelimiterSemiColon As Char() = New Char() {";"c}
    ''' <summary>
    ''' Matches the MFC guard "#if !defined(AFX_RESOURCE_DLL) || defined(AFX_TARG_xxx)" and captures
    ''' xxx as "tag".
    ''' </summary>
    Private RegExResDll As New Regex("#if\s+!\s*defined\s*\(\s*AFX_RESOURCE_DLL\s*\)\s*\|\|\s*defined\s*\(\s*AFX_TARG_(?<tag>[^\s\)]+)\s*\)", RegexOptions.IgnoreCase)
    ' Contains string symbols and numbers defined in the resource .h file [using #define statements]
    Private mResourceHSymbols As SortedDictionary(Of String, Integer)
    Private mMLProject As clsProject
    Private mFullPath As String
    Private mFile As clsFile
    Private mBaseName As String 'Full path of Mainfrm for Mainfrm_deu.rc, Mainfrm_rus.rc,...
    Private AllFiles As List(Of String) = Nothing
    Private mBlockList As List(Of BlockInfo)
    ' For each dialog ID possibly in this file [not those in included files like
    ' afxres.rc], we have an offset to insert the dialog
    Private mInsertionPoint As Dictionary(Of String, Integer)
    Private mTemplateMap As TwoLevelTemplateMap


    Private mFromTextInclude3 As String

    ' An attempt to find the highest resource ID in the resource files
    Private mHighestResourceIDName As String = ""
    ''' <summary>
    ''' -1 means no resource ID has been recorded yet.
    ''' </summary>
    Private mHighestResourceIDValue As Integer = -1
    Private mHighestControlIDName As String = ""
    Private mHighestControlIDValue As Integer = -1

    ' The h-file that contains this resource
    Private mFileContainingNext As String = ""

    ' Used to pass a .rc file from the import to the export
    Private mStringTableRcFile As String = ""

    ' Minimum string ID in this .rc file
    Private mMinStringID As Integer = UNDEFINED_STRING_ID

    ' The largest string ID in this .rc file
    Private mMaxStringID As Integer = UNDEFINED_STRING_ID

    ''' <summary>
    ''' A token is either a quoted string, with an optional L prefix and doubled quotes as an
    ''' escaped quote, or a run of characters that are not whitespace, quotes or commas, e.g.
    ''' PUSHBUTTON "OK",IDOK gives PUSHBUTTON, "OK" and IDOK.
    ''' </summary>
    Private RegExTokens As New Regex("(?:L?""(?:[^""]|"""")*"")|[^\s"",]+")
    Private RegExWhiteSpace As New Regex("\s+")
    ''' <summary>
    ''' Splits on commas outside quoted strings, so "a,b",IDC_X gives the quoted "a,b" and IDC_X.
    ''' </summary>
    Private RegExCommaTokens As New Regex("(?:(?:L?""(?:[^""]|"""")*"")|[^"",])+")

    Public Sub New(ByVal MLProject As clsProject, ByVal RcFilePath As String, ByVal cf As clsFile)
        mMLProject = MLProject
        mFullPath = RcFilePath
        mFile = cf

        Dim MfcPerLanguageRcFile As Boolean = False

        Dim Dir As String = Path.GetDirectoryName(mFullPath)
        Dim Base As String = Path.GetFileNameWithoutExtension(mFullPath)
        Dim Tokens As String()
        Dim LastToken As String

        Tokens = Base.Split("_"c)
        AllFiles = New List(Of String)

        If Tokens.Length > 1 Then
            ' Handle Mainfrm_gre.rc, Mainfrm_deu.rc, etc.
            LastToken = Tokens(Tokens.Length - 1)
            If MyCultureInfo.DoesCultureExist(LastToken) Then
                ' Remove _deu from the end of the filename
                Base = Base.Substring(0, Base.Length - LastToken.Length - 1)
                MfcPerLanguageRcFile = True
                mMLProject.MfcPerLanguageRcFile = True
            End If
            ' Keep track of the base path of the .rc file
            mBaseName = Path.Combine(Dir, Base)

        End If

        ' When the file opened is itself a per-language file, it is not added here. AllFiles then
        ' holds only the Base_xxx.rc files found by the loop below, and the base Mainfrm.rc is not
        ' part of the set.
        If MfcPerLanguageRcFile = False Then
            ' The first item in AllFiles is the filename with primary strings in an MFC project
            ' It is also the file name in a project of other type than an MFC project
            AllFiles.Add(mFullPath)
        End If

        Dim ThisDir As New DirectoryInfo(Dir)
        For Each Fi As FileInfo In ThisDir.GetFiles(String.Format("{0}_*.rc", Base))
            ' The text after "Base_" must be a culture name in full, so Mainfrm_deu.rc is
            ' accepted, while Mainfrm_deu_old.rc is not, because "deu_old" is not a culture.
            If MyCultureInfo.DoesCultureExist(Path.GetFileNameWithoutExtension(Fi.Name).Substring(Base.Length + 1)) Then
                AllFiles.Add(Fi.FullName)
            End If
        Next

    End Sub

    Public ReadOnly Property FullPath() As String
        Get
            Return mFullPath
        End Get
    End Property

    Public ReadOnly Property InternalName() As String
        Get
            Return mFile.InternalName
        End Get
    End Property

    Public ReadOnly Property HFile() As String
        Get
            Return mFileContainingNext
        End Get
    End Property

    Public Property MinStringID() As Integer
        Get
            Return mMinStringID
        End Get
        Set(ByVal Value As Integer)
            mMinStringID = Value
        End Set
    End Property

    Public Property MaxStringID() As Integer
        Get
            Return mMaxStringID
        End Get
        Set(ByVal Value As Integer)
            mMaxStringID = Value
        End Set
    End Property

    Public Function ContainsFile(ByVal FullPath As String) As Boolean
        ' The comparison is exact and case-sensitive, so the same path spelt with different case
        ' returns False.
        Return AllFiles.Any(Function(st As String) st = FullPath)
    End Function

    Public Sub ImportRcFileStrings(ByRef LanguageAdded As Boolean)

        ' Symbols are reset for each import and then gathered from .h includes across all files in
        ' AllFiles, in order.
        mResourceHSymbols = New SortedDictionary(Of String, Integer)
        mFileContainingNext = ""

        For Each FullPathToEnglishRcFile As String In AllFiles
            ImportRcFileStringsFromFile(FullPathToEnglishRcFile, LanguageAdded)
        Next

    End Sub

    Public Sub GetLanguagesFromRcFile(ByRef LanguageAdded As Boolean)
        ' Get all languages in use from the .rc file
        For Each st As String In AllFiles
            GetLanguagesFromRcCore(st, LanguageAdded)
        Next
    End Sub

    Public Sub RemoveIdcStaticInFile_2()

        Using ResH As New clsResH(mFileContainingNext, mHighestResourceIDName, mHighestResourceIDValue, _
            mHighestControlIDName, mHighestControlIDValue)

            For Each st As String In AllFiles
                If IdcStaticInFile(st) Then
                    RemoveIdcStaticInFile(st, ResH)
                End If
            Next

            ResH.Save()
        End Using

    End Sub

    Public Sub MergeSelectLanguageResource(ByVal IniFilePath As String)

        Dim TextToInsert As String
        Dim sr As StreamReader = Nothing
        Dim LineRead As String
        Dim FileOk As Boolean = True
        Dim Section As enumSection = enumSection.None
        ' Any line with a bracketed name, not only one that starts with it, switches sections.
        ' Names are compared in upper case.
        Dim re As New Regex("\s*\[\s*(?<name>[^\s\[\]]+)\s*\]", RegexOptions.IgnoreCase)
        Dim matches As MatchCollection
        Dim FoundSymbolsSection As Boolean = False
        Dim FoundDialogSection As Boolean = False
        Dim SymbolName As String
        Dim DialogSb As New System.Text.StringBuilder


        Using ResH As New clsResH(mFileContainingNext, mHighestResourceIDName, mHighestResourceIDValue, _
            mHighestControlIDName, mHighestControlIDValue)

            If FileOk Then
                Try
                    sr = New StreamReader(IniFilePath, System.Text.Encoding.Default, True)
                Catch ex As Exception
                    sr = Nothing
                    FileOk = False
                    clsMessage.ShowMessage(String.Format(MLString.ml_string(1564, "Failed to open ini-file {0}"), IniFilePath), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                End Try
            End If


            If FileOk Then
                Do
                    ' Read one line at a time from the ini-file
                    LineRead = sr.ReadLine()

                    If Not LineRead Is Nothing Then

                        matches = re.Matches(LineRead)
                        If matches.Count > 0 Then
                            Select Case matches(0).Groups("name").Value.ToUpper()
                                Case "SYMBOLS"
                                    ' Found a new section
                                    Section = enumSection.Symbols
                                    FoundSymbolsSection = True
                                Case "DIALOG"
                                    Section = enumSection.Dialog
                                    FoundDialogSection = True
                                Case Else
                                    ' An unknown section name stops collecting lines until the
                                    ' next SYMBOLS or DIALOG header.
                                    Section = enumSection.None
                            End Select
                        Else
                            Select Case Section

                                Case enumSection.Symbols
                                    ' In this section the symbol names are more important than their value, as we
                                    ' have to add resource entries to the project database
                                    SymbolName = LineRead.Trim()
                                    If SymbolName.ToUpper().StartsWith("IDR_") OrElse SymbolName.ToUpper().StartsWith("IDD_") Then
                                        ResH.NewResourceIDWithSymbol(SymbolName, mHighestResourceIDValue)
                                        mHighestResourceIDName = SymbolName
                                    ElseIf SymbolName.ToUpper().StartsWith("IDC_") Then
                                        ResH.NewControlID(SymbolName, mHighestControlIDValue)
                                        mHighestControlIDName = SymbolName
                                    End If

                                Case enumSection.Dialog
                                    DialogSb.AppendLine(LineRead)
                            End Select
                        End If
                    End If
                Loop Until LineRead Is Nothing

                ' Missing sections only produce a warning. A DIALOG section without SYMBOLS is
                ' still inserted.
                If Not FoundSymbolsSection OrElse Not FoundDialogSection Then
                    TextToInsert = MLString.ml_string(1565, "The following sections are missing in the SelectLanguage.ini file:")
                    If Not FoundSymbolsSection Then
                        TextToInsert &= vbCrLf & "[SYMBOLS]"
                    End If
                    If Not FoundDialogSection Then
                        TextToInsert &= vbCrLf & "[DIALOG]"
                    End If
                    clsMessage.ShowMessage(TextToInsert, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                End If

            End If

            ' Dialog lines are inserted verbatim, including blank lines. ResH is still saved when
            ' no dialog was found.
            If FileOk AndAlso DialogSb.Length > 0 Then
                ' At least one dialog
                InsertDialogResource(DialogSb.ToString())
            End If

            If Not sr Is Nothing Then
                sr.Close()
                sr.Dispose()
                sr = Nothing
            End If

            ResH.Save()
        End Using

    End Sub

    Public Sub ScanSingleRcFileEx()
        Dim ResTemplate As ResourceTemplate
        Dim FullPath As String
        Dim MLLanguage As MyCultureInfo


        spProgressGlobal.Text = String.Format("Scanning dialogs and menus in {0}", Path.GetFileName(mFullPath))
        Log("Scanning resource file {0}", mFullPath)

        mTemplateMap = New TwoLevelTemplateMap(mMLProject)

        For Each FullPath In AllFiles
            SaveFileIfOpen(FullPath)
            DetectConditionalCompilation(FullPath)

            ' Including files containing templates that were already included earlier is
            ' not a problem as templates are automatically detected as duplicates.
            GetTemplatesFromRcCore(FullPath)
        Next FullPath

        ' Find the primary templates. Templates that are unique for a particular language
        ' or culture or the same in all languages will be included in the set of primary
        ' templates. The remaining templates that differ only slightly from primary templates
        ' will be included in separate lists of secondary templates for culture neutral
        ' and culture-specific templates.
        mTemplateMap.CreatePhaseTwoLists()

        ' Scan the primary templates for strings
        For Each ResTemplate In mTemplateMap.PrimaryTemplates.Values
            ' Templates from every physical file are scanned under this .rc file's single internal
            ' name.
            ScanRcTemplate(mFile.InternalName, ResTemplate)
        Next

        ' OK, ready to extract the translations of all secondary templates
        For Each ResTemplate In mTemplateMap.SecondaryTemplates
            ' Secondary templates in a culture that is not a project language are skipped.
            MLLanguage = mMLProject.Languages.GetByIetfTag(ResTemplate.ci.Name)
            If Not MLLanguage Is Nothing Then
                GetTranslationsFromRcTemplate(ResTemplate, MLLanguage)
            End If
        Next

        ' Check the missing language resources
        If mMLProject.MfcPerLanguageRcFile = False Then
            ' mMLProject.MfcPerLanguageRcFile is project-wide, and the constructor of any
            ' clsRcFile sets it once a per-language file such as Mainfrm_deu.rc is seen, so after
            ' that this check is skipped for every .rc file in the project, not just this one.
            CheckMissingLanguageResources(mFullPath)
        End If

    End Sub

#Region "Add strings from .rc file"

    Private Sub ImportRcFileStringsFromFile(ByVal FullPathToRcFile As String, ByRef LanguageAdded As Boolean)
        ' We now parse a resource file. Note that the .rc file should contain both the
        ' strings for the default language as well as the translations, which
        ' normally should also be in the project database
        Dim StringTableEncountered As Boolean
        Dim sr As StreamReader
        Dim TextLine As String
        ' Shadows the field of the same name, with the same pattern.
        Dim RegExWhiteSpace As New Regex("\s+")
        Dim Literal As String
        Dim LCID As Integer
        Dim CultureInfo As CultureInfo = Nothing
        Dim LangInfo As MyCultureInfo = Nothing
        Dim CultureName As String = Nothing
        Dim ParentCultureName As String = Nothing
        Dim DefaultIetfTag As String = Nothing
        Dim PrevLCID As Integer
        Dim PreviousLangInfo As MyCultureInfo = Nothing
        Dim PreviousCultureInfo As CultureInfo = Nothing
        Dim PreviousCultureName As String = Nothing
        Dim PreviousParentCultureName As String = Nothing
        Dim PreviousDefaultTag As String = Nothing
        Dim DisregardForProject As Boolean = False
        Dim Depth As Integer = 0
        Dim ResourceName As String
        Dim SecondTokenString As String
        Dim TokenAsNumber As Integer
        Dim ResourceIDOkay As Boolean, IdFromSymbol As Boolean
        Dim TextTokens As String()
        Dim MlPdb As ITranslationStore = mMLProject.TranslationStore
        Dim OriginalString As String = Nothing
        ' User has canceled to add text string in at least one language
        ' No more question whether to continue with the import
        Dim UserHasCanceledAddOperation As Boolean = False
        Dim TrimmedTextLine As String
        Dim FirstToken As String

        ' Get the project started
        spProgressGlobal.Text = String.Format(MLString.ml_string(1406, "Importing strings from {0}"), Path.GetFileName(FullPathToRcFile))
        Log("Reading resource strings from {0}", FullPathToRcFile)

        ' There were problems with Visual Studio not releasing the .rc file even after
        ' the WaitUntilFileIsUnlocked() and even a Thread.Sleep() didn't help. Thus
        ' we are forced to save the .rc file here instead...
        SaveFileIfOpen(FullPathToRcFile)

        Try
            sr = New StreamReader(FullPathToRcFile, System.Text.Encoding.Default, True)
        Catch ex As Exception
            Log("Failed to open file {0}", FullPathToRcFile)
            sr = Nothing
        End Try

        Try
        If sr IsNot Nothing Then
            ' Start with the assumption that we are reading text
            ' in the project original language
            LangInfo = mMLProject.OriginalLanguage
            CultureInfo = LangInfo.CultureInfo
            LCID = CultureInfo.LCID
            DefaultIetfTag = CultureInfo.Name
            CultureName = DefaultIetfTag
            ParentCultureName = DefaultIetfTag

            ' Claim that the previous language was the same...
            PrevLCID = LCID
            PreviousLangInfo = LangInfo
            PreviousCultureInfo = CultureInfo
            PreviousCultureName = CultureName
            PreviousParentCultureName = ParentCultureName
            PreviousDefaultTag = DefaultIetfTag

            Do
                ' Read one line at a time from the .rc file
                TextLine = sr.ReadLine()

                If TextLine IsNot Nothing Then

                    If TextLine.Length > 0 Then
                        ' Is the string not empty?

                        TrimmedTextLine = TextLine.TrimStart()
                        If TrimmedTextLine.Length > 0 Then

                            ' Splits into at most two parts, the keyword and the rest of the line,
                            ' e.g. IDS_HELLO followed by spaces and "Hello" gives {"IDS_HELLO",
                            ' "Hello" in quotes}.
                            TextTokens = RegExWhiteSpace.Split(TrimmedTextLine, 2)

                            If TextTokens IsNot Nothing AndAlso TextTokens.Length > 0 AndAlso TextTokens(0).Length > 0 Then

                                FirstToken = TextTokens(0)
                                ' The first token may be a special command in the .rc [resource] file

                                Select Case FirstToken

                                    Case "#include"

                                        ' Type: 	#include "winres.h"
                                        ' or #include "afxres.rc" (for MFC-projects)
                                        FirstToken = TextTokens(1).Substring(1, TextTokens(1).Length - 2)

                                        ' The include file is presumed to be a .h file that defines some resource
                                        ' symbols needed later on to resolve IDC_xxx strings
                                        If FirstToken.EndsWith(".h") Then
                                            ' Only .h includes are scanned for symbols. An
                                            ' included .rc such as afxres.rc is not read, and the
                                            ' suffix test is case-sensitive.
                                            ScanIncludeFile(FirstToken)
                                        End If

                                    Case "LANGUAGE"
                                        ' This directive may appear in a full .rc-file or in an included file, e.g.
                                        '	LANGUAGE LANG_ENGLISH, SUBLANG_ENGLISH_US
                                        '	LANGUAGE LANG_FRENCH,SUBLANG_FRENCH
                                        If TextTokens.Length > 1 Then

                                            ' E.g. "LANG_FRENCH,SUBLANG_FRENCH" becomes
                                            ' "LANG_FRENCH SUBLANG_FRENCH", so the second split
                                            ' yields the language and sublanguage as two tokens.
                                            Literal = TextTokens(1)
                                            ' Convert   "Language, sublanguage "  to "Language  sublanguage "
                                            Literal = Literal.Replace(",", " ")

                                            TextTokens = RegExWhiteSpace.Split(Literal)
                                            If TextTokens IsNot Nothing AndAlso TextTokens.Length > 0 Then

                                                ' LCID and CultureInfo are outputs. An LCID of 0
                                                ' means the pair was not recognised.
                                                modWinLang.LcidAndCultureForLangSubLang(TextTokens(0), TextTokens(1), LCID, CultureInfo)

                                                ' With LangInfo Nothing, a following STRINGTABLE is
                                                ' not read (see the check at STRINGTABLE) until an
                                                ' END at depth 0 restores the previous language.
                                                If LCID = 0 Then
                                                    ' Unknown language, strings are not imported
                                                    LangInfo = Nothing
                                                Else
                                                    ' CultureName can be a neutral culture
                                                    ' or combination of primary/sublanguage tag
                                                    CultureName = CultureInfo.Name

                                                    ' Find out whether this culture is a language attached to this project
                                                    ' or a new language
                                                    LangInfo = mMLProject.Languages.GetByLCID(LCID)
                                                    If LangInfo Is Nothing Then

                                                        ' The language didn't yet exist in this project based on LCID value
                                                        LangInfo = New MyCultureInfo(CultureInfo)
                                                        mMLProject.Languages.AddToPdb(LangInfo, mMLProject.TranslationStore)
                                                        LanguageAdded = True
                                                    End If

                                                    ' ParentCultureName stays empty for neutral cultures
                                                    ' and for parents not in the translation store, so
                                                    ' later lookups never fall back to a language the
                                                    ' store lacks.
                                                    If CultureInfo.IsNeutralCulture OrElse CultureInfo.Parent Is System.Globalization.CultureInfo.InvariantCulture Then
                                                        ' Neutral culture
                                                        ParentCultureName = ""
                                                    Else
                                                        ParentCultureName = CultureInfo.Parent.Name
                                                        ' Is there a parent language?
                                                        If MlPdb.GetLanguage(ParentCultureName) Is Nothing Then
                                                            ParentCultureName = ""
                                                        End If
                                                    End If

                                                End If

                                            End If

                                            ' DisregardForProject is set when a top-level DIALOG,
                                            ' MENU etc. header is seen, so a LANGUAGE line inside
                                            ' that resource applies only until its closing END.
                                            ' Only a LANGUAGE line outside such a resource becomes
                                            ' the language restored after each top-level END, and
                                            ' so stays in effect for the resources that follow.
                                            If Not DisregardForProject Then
                                                ' Update the current language
                                                PrevLCID = LCID
                                                PreviousCultureInfo = CultureInfo
                                                PreviousCultureName = CultureName
                                                PreviousLangInfo = LangInfo
                                                PreviousParentCultureName = ParentCultureName
                                                PreviousDefaultTag = DefaultIetfTag
                                            End If
                                        End If

                                    Case "STRINGTABLE"

                                        ' We now start to read string id/value pairs within the
                                        ' string table
                                        '	STRINGTABLE DISCARDABLE
                                        '	BEGIN
                                        '		IDP_FAIL_CONNECT			 "Failed to connect."
                                        '	END

                                        If LangInfo IsNot Nothing Then
                                            ' Records the last file in which a string table in a
                                            ' known language was found, for later use by the
                                            ' export.
                                            StringTableEncountered = True
                                            mStringTableRcFile = FullPathToRcFile
                                        End If

                                    ' Only BEGIN or a brace that is the first token of a line
                                    ' changes the nesting depth.
                                    Case "BEGIN", "{"
                                        ' Increase nesting level
                                        Depth += 1

                                    Case "END", "}"
                                        ' Decrease nesting level

                                        If Depth > 0 Then
                                            Depth -= 1

                                            ' Leaving a top-level block resets the string-table
                                            ' and disregard flags and returns to the language in
                                            ' effect before the block.
                                            If Depth = 0 Then
                                                ' Move from one language to another
                                                StringTableEncountered = False
                                                DisregardForProject = False

                                                ' Restore the old language...
                                                LCID = PrevLCID
                                                CultureInfo = PreviousCultureInfo
                                                CultureName = PreviousCultureName
                                                LangInfo = PreviousLangInfo
                                                ParentCultureName = PreviousParentCultureName

                                                ' and other variables as well
                                                DefaultIetfTag = PreviousDefaultTag
                                            End If

                                        End If

                                    Case Else
                                        If StringTableEncountered Then
                                            ' We can now start reading strings...
                                            ResourceName = TextTokens(0)
                                            IdFromSymbol = False

                                            If TextTokens.Length > 1 Then
                                                SecondTokenString = TextTokens(1)
                                            Else
                                                SecondTokenString = ""
                                            End If

                                            ' A string ID with its text on the following line is
                                            ' allowed. The next line is consumed as the text, so
                                            ' it is not examined for BEGIN/END or other keywords.
                                            If SecondTokenString.Length = 0 AndAlso Not sr.EndOfStream Then
                                                SecondTokenString = sr.ReadLine.Trim()
                                            End If

                                            ' Assumes the text is wrapped in one quote character
                                            ' at each end, e.g. "OK" in quotes gives OK. An empty
                                            ' pair of quotes, or anything of two characters or
                                            ' less, gives an empty literal.
                                            If SecondTokenString.Length > 2 Then
                                                ' Let's assume that all strings in the resource are surrounded by quotes
                                                Literal = SecondTokenString.Substring(1, SecondTokenString.Length - 2)
                                                Literal = UnEscape(Literal, enumProgrammingLanguage.clRCFile, False)
                                            Else
                                                Literal = ""
                                            End If

                                            ' The resource ID may be a decimal or hexadecimal number, e.g. 0xEA54

                                            If ResourceName.ToLower.StartsWith("0x") Then
                                                ' E.g. "0xEA54" parses the hex digits "EA54" to
                                                ' 59988. Lowercasing also accepts an uppercase "0X"
                                                ' prefix.
                                                ResourceIDOkay = Integer.TryParse(ResourceName.Substring(2), NumberStyles.HexNumber, Nothing, TokenAsNumber)
                                            Else
                                                ResourceIDOkay = Integer.TryParse(ResourceName, TokenAsNumber)
                                            End If

                                            ' Symbolic IDs resolve only through symbols gathered
                                            ' from .h files included earlier in this import. The
                                            ' dictionary is filled across all of AllFiles in
                                            ' order, so a symbol defined by a later #include is
                                            ' still unknown here. Unknown symbols are logged and
                                            ' the line is skipped.
                                            If ResourceIDOkay = False Then
                                                If mResourceHSymbols.ContainsKey(ResourceName) Then
                                                    TokenAsNumber = mResourceHSymbols(ResourceName)
                                                    ResourceIDOkay = True
                                                    IdFromSymbol = True
                                                Else
                                                    Log("Unknown resource symbol {0}", ResourceName)
                                                End If
                                            End If

                                            If ResourceIDOkay Then
                                                ' 65536 is one past the largest 16-bit string ID, so
                                                ' it serves as "not set". Only the minimum is
                                                ' tracked here; mMaxStringID is not changed by this
                                                ' import.
                                                If mMinStringID = UNDEFINED_STRING_ID Then
                                                    mMinStringID = TokenAsNumber
                                                Else
                                                    mMinStringID = Math.Min(mMinStringID, TokenAsNumber)
                                                End If

                                                If mMLProject.TranslationStore.GetStringID(TokenAsNumber) Is Nothing Then
                                                    Log("Adding new StringID {0} to project database", TokenAsNumber)
                                                    mMLProject.TranslationStore.NewStringID(TokenAsNumber)
                                                End If

                                                ' The symbol name is stored only when the ID came
                                                ' from a symbol. A numeric ID leaves any existing
                                                ' resource name unchanged.
                                                If IdFromSymbol Then
                                                    mMLProject.TranslationStore.SetResourceName(TokenAsNumber, ResourceName)
                                                End If

                                                ' Text is skipped when GetTextForStringID finds text
                                                ' for this ID and it equals the literal. This keeps
                                                ' a re-import from overwriting identical text with a
                                                ' new status.
                                                If GetTextForStringID(TokenAsNumber, CultureName, ParentCultureName, DefaultIetfTag, OriginalString) AndAlso Literal = OriginalString Then
                                                    ' No need to store these strings as the identical text already exists in the queried languages
                                                Else
                                                    ' This is a reference comparison with the project's
                                                    ' OriginalLanguage object, not a comparison of
                                                    ' culture names.
                                                    If LangInfo Is mMLProject.OriginalLanguage Then
                                                        ' Found the original string
                                                        mMLProject.StoreText(TokenAsNumber, LangInfo, Literal, ITranslation.enumTranslationStatus.tsOriginalText)
                                                    Else
                                                        ' After one cancel, the remaining translated strings
                                                        ' in this file are skipped without asking again,
                                                        ' while original-language strings are still stored.
                                                        ' The flag is local, so the next file in AllFiles
                                                        ' asks again.
                                                        If UserHasCanceledAddOperation = False Then
                                                            If mMLProject.StoreText(TokenAsNumber, LangInfo, Literal, ITranslation.enumTranslationStatus.tsImportedLocalization) = ITranslationStore.AddTranslationStatus.Cancelled Then
                                                                UserHasCanceledAddOperation = True
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                        Else
                                            ' Outside a STRINGTABLE, look for resource templates such as
                                            '   IDD_ABOUTBOX DIALOGEX 0, 0, 235, 55

                                            If TextTokens.Length > 1 Then
                                                ' Takes the resource type from the rest of the line,
                                                ' e.g. "IDD_ABOUTBOX DIALOGEX 0, 0, 235, 55" gives
                                                ' "DIALOGEX".
                                                TextTokens = RegExWhiteSpace.Split(TextTokens(1))
                                                Select Case TextTokens(0)

                                                    Case "DIALOG", "DIALOGEX", "MENU", "MENUEX", "ACCELERATORS", "RCDATA", "TOOLBAR"
                                                        ' Have we encountered a new template outside nested BEGIN/END blocks?
                                                        If Depth = 0 Then
                                                            DisregardForProject = True
                                                        End If

                                                End Select
                                            End If

                                        End If

                                End Select
                            End If

                        End If
                    End If
                End If

            Loop Until TextLine Is Nothing
        End If

        Finally
        If Not sr Is Nothing Then
            sr.Close()
            sr.Dispose()
            sr = Nothing
        End If
        End Try

    End Sub

    Private Sub GetLanguagesFromRcCore(ByVal FullPathToRcFile As String, ByRef LanguageAdded As Boolean)
        Dim sr As StreamReader
        ' The sublanguage must be followed by a whitespace character, so a LANGUAGE statement that
        ' ends the file with no trailing newline is not matched. Matches are found anywhere in the
        ' text, including inside comments.
        Dim LangSpec As Regex = New Regex("LANGUAGE\s+(?<lang>(LANG_[^\s,]+)|([0-9]+)|(0x[0-9a-fA-F]+))\s*,\s*(?<sublang>(SUBLANG_[^\s]+)|([0-9]+)|(0x[0-9a-fA-F]+))\s")
        Dim RcFileText As String, matches As MatchCollection, match As Match
        Dim langGroup As Group, sublangGroup As Group, langValue As String, sublangValue As String
        Dim LangInfo As MyCultureInfo
        Dim Lcid As Integer

        Log("Fetching languages from {0}", FullPathToRcFile)
        Try
            sr = New StreamReader(FullPathToRcFile, System.Text.Encoding.Default, True)
        Catch ex As Exception
            Log("Failed to open file {0}", FullPathToRcFile)
            sr = Nothing
        End Try

        If sr IsNot Nothing Then
            ' The whole file is read at once, so a LANGUAGE statement split across lines still
            ' matches.
            RcFileText = sr.ReadToEnd()
            matches = LangSpec.Matches(RcFileText)

            For Each match In matches
                langGroup = match.Groups("lang")
                sublangGroup = match.Groups("sublang")
                langValue = langGroup.Value
                sublangValue = sublangGroup.Value
                Dim CultureInfo As System.Globalization.CultureInfo = Nothing
                modWinLang.LcidAndCultureForLangSubLang(langValue, sublangValue, Lcid, CultureInfo)

                If Lcid <> 0 Then
                    LangInfo = New MyCultureInfo(CultureInfo)

                    ' Repeated LANGUAGE statements for the same LCID add the language only once.
                    If Not mMLProject.Languages.ExistsByLCID(Lcid) Then
                        mMLProject.Languages.AddToPdb(LangInfo, mMLProject.TranslationStore)
                        LanguageAdded = True

                        ' Count is 1 only right after the first language is added to an empty
                        ' project, so that language becomes the original language.
                        If mMLProject.Languages.Count = 1 Then
                            ' Set the default language first...
                            mMLProject.ProjectInfo.SetStringAttribute("OriginalLanguageIetfTag", CultureInfo.Name)
                        End If
                    End If
                End If
            Next

        End If

        If Not sr Is Nothing Then
            sr.Close()
            sr.Dispose()
            sr = Nothing
        End If


    End Sub

#End Region


End Class
