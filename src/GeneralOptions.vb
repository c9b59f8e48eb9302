Imports System.Runtime.InteropServices
Imports System.ComponentModel

''' <summary>
''' General options page: the settings that clsAddInSettings wraps for the whole package. The base
''' DialogPage persists each public property by name.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual), ComVisible(True)> _
Public Class GeneralOptions
    Inherits Microsoft.VisualStudio.Shell.DialogPage

    ''' <summary>
    ''' Backing field for ShowSelectDialog. Like every field below, it gets its starting value only
    ''' in SetDefaultValues. A field added later without an assignment there starts at its type's
    ''' default: False for Boolean, Nothing for String and CultureInfo, Color.Empty for Color, or
    ''' the enum's zero value.
    ''' </summary>
    Private mShowSelectDialog As Boolean
    Private mShowRescanDialog As Boolean
    Private mShowReselectedDialog As Boolean
    Private mShowMLHideInfo As Boolean
    Private mShowGoogleTranslatorInfo As Boolean
    Private mShowCommentInMergeDialog As Boolean
    Private mShowCommentColumn As Boolean
    ''' <summary>
    ''' Despite its name, this holds a clsAddInSettings.LeftOrRight value, not a Boolean.
    ''' SetDefaultValues starts it at Right.
    ''' </summary>
    Private mCommentInLastColumn As clsAddInSettings.LeftOrRight
    Private mShowDetailedProgress As Boolean
    Private mShowHiddenProperties As Boolean
    Private mHideIgnoredModules As Boolean
    Private mShowSelectedControl As Boolean
    Private mShowSelectedLine As Boolean
    Private mWrapText As Boolean
    ''' <summary>
    ''' An enum field, so the grid can offer more than an on/off choice. The default is
    ''' EscapeSequences.
    ''' </summary>
    Private mShowEscapeSequences As clsAddInSettings.DisplayEscapeSequences
    Private mTranslationStatusColours As Boolean
    Private mTranslationStatusTooltips As Boolean
    Private mIncrementalSearch As Boolean
    Private mShowDebugMessages As Boolean
    ''' <summary>
    ''' Holds only the chosen colour mode. The eight Color fields that follow are kept whichever
    ''' mode is selected, because nothing in this class clears or overwrites them when the mode
    ''' changes.
    ''' </summary>
    Private mColourConfig As clsAddInSettings.enumColourConfig
    ''' <summary>
    ''' Four foreground/background pairs: plain, selected, fallback and not-selected text. Each pair
    ''' starts from SystemColors values in SetDefaultValues.
    ''' </summary>
    Private mPlainTextForeground As System.Drawing.Color
    Private mPlainTextBackground As System.Drawing.Color
    Private mSelectedTextForeground As System.Drawing.Color
    Private mSelectedTextBackground As System.Drawing.Color
    Private mFallbackForeground As System.Drawing.Color
    Private mFallbackBackground As System.Drawing.Color
    Private mNotSelectedForeground As System.Drawing.Color
    Private mNotSelectedBackground As System.Drawing.Color
    ''' <summary>
    ''' Two of the enum types used by this page are referenced without the clsAddInSettings
    ''' qualifier that the other enums carry.
    ''' </summary>
    Private mDefaultProjectStorage As enumProjectStorage
    ''' <summary>
    ''' CultureInfo fields hold object references. Their property setters store whatever reference
    ''' they are given, including Nothing, and only SetDefaultValues puts a culture back.
    ''' </summary>
    Private mDefaultOriginalLanguage As System.Globalization.CultureInfo
    Private mUseNamedResources As Boolean
    Private mUpdateControlsMode As clsAddInSettings.enumUpdateControlsMode
    Private mHideInSourceCode As enumHideInSourceCode
    Private mScanLocalResources As Boolean
    Private mCacheAdditionalInformation As Boolean
    Private mCppCliAsManagedCode As Boolean
    Private mAspCoreLocalization As Boolean
    Private mHtmlLocalization As clsAddInSettings.PlainHtmlLocalization
    Private mExportWithResourceFallback As Boolean
    ''' <summary>
    ''' The four path fields are plain strings. A value entered on the page is kept verbatim,
    ''' whether or not it still contains the %MultiLangRoot% token.
    ''' </summary>
    Private mPdbTemplate As String
    Private mSdfTemplate As String
    Private mHelpFileName As String
    Private mExcelTemplate As String
    Private mExcelDirectoryMode As clsAddInSettings.ExportPathMode
    ''' <summary>
    ''' Starts as String.Empty. Because SetDefaultValues also runs on reset, a reset forgets the
    ''' last directory used.
    ''' </summary>
    Private mExcelRecentDirectory As String
    Private mExcelExportByStatus As Boolean
    ''' <summary>
    ''' Eight per-status export flags, from Missing through OutOfDate. ExcelExportByStatus is kept
    ''' separately from them, so turning that filter on or off does not change these flags.
    ''' </summary>
    Private mExcelExportStatusMissing As Boolean
    Private mExcelExportStatusOriginal As Boolean
    Private mExcelExportStatusEdited As Boolean
    Private mExcelExportStatusGlobalDB As Boolean
    Private mExcelExportStatusExcelImp As Boolean
    Private mExcelExportStatusOnline As Boolean
    Private mExcelExportStatusImported As Boolean
    Private mExcelExportStatusOutOfDate As Boolean
    Private mImportSetStatusOfAllTexts As Boolean
    Private mUseMicrosoftTranslator As Boolean
    Private mUseGoogleTranslator As Boolean
    ''' <summary>
    ''' A plain String with no masking or encryption in this class. It starts as String.Empty, and a
    ''' reset clears it again.
    ''' </summary>
    Private mGoogleApiKey As String
    ''' <summary>
    ''' Service base addresses that the user can edit. Their defaults have different shapes, as
    ''' SetDefaultValues shows.
    ''' </summary>
    Private mMicrosoftTranslatorAddress As String
    Private mGoogleTranslationAddress As String
    ''' <summary>
    ''' Startup mode and UI culture are a pair. The mode chooses how the language is picked, and
    ''' mUiCulture holds the culture kept for that choice.
    ''' </summary>
    Private mUiLanguageMode As clsAddInSettings.enumStartupMode
    Private mUiCulture As System.Globalization.CultureInfo

    ''' <summary>
    ''' Parameterless event raised from OnApply after the base class has handled the apply. Handlers
    ''' get no arguments, so they must read the new values back from this page's properties.
    ''' </summary>
    Public Event Apply()

    ''' <summary>
    ''' The base constructor runs first, then SetDefaultValues fills every field. Every property
    ''' therefore returns a defined value, such as a system colour or a tokenised path, before any
    ''' stored setting is applied.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        SetDefaultValues()
    End Sub

    ''' <summary>
    ''' The base reset runs first and SetDefaultValues runs last. The fields therefore end at the
    ''' values listed there, whatever the base implementation did to them.
    ''' </summary>
    Public Overrides Sub ResetSettings()
        MyBase.ResetSettings()
        SetDefaultValues()
    End Sub

    ''' <summary>
    ''' Paths keep the %MultiLangRoot% token unexpanded; they are expanded where used.
    ''' </summary>
    Private Sub SetDefaultValues()
        ' The first five dialog flags start True, so each of these dialogs shows until the user
        ' turns it off. Of the dialog flags, only ShowCommentInMergeDialog starts False.
        mShowSelectDialog = True
        mShowRescanDialog = True
        mShowReselectedDialog = True
        mShowMLHideInfo = True
        mShowGoogleTranslatorInfo = True
        mShowCommentInMergeDialog = False
        ' With the comment column shown and CommentInLastColumn set to Right, a fresh install
        ' places comments on the right of the language columns.
        mShowCommentColumn = True
        mCommentInLastColumn = clsAddInSettings.LeftOrRight.Right
        ' Grid diagnostics start quiet: no per-item progress, no hidden texts and no extra debug
        ' output.
        mShowDetailedProgress = False
        mShowHiddenProperties = False
        mHideIgnoredModules = False
        mShowSelectedControl = True
        mShowSelectedLine = True
        mWrapText = False
        mShowEscapeSequences = clsAddInSettings.DisplayEscapeSequences.EscapeSequences
        ' Status colours are on and status tooltips are off. The two are independent flags, so
        ' both can be enabled together.
        mTranslationStatusColours = True
        mTranslationStatusTooltips = False
        mIncrementalSearch = True
        mShowDebugMessages = False
        ' Colour mode UseDefaults pairs with SystemColors values below. Those are named system
        ' colours, so they follow the current Windows colour scheme rather than fixed ARGB
        ' numbers.
        mColourConfig = clsAddInSettings.enumColourConfig.UseDefaults
        mPlainTextForeground = System.Drawing.SystemColors.WindowText
        mPlainTextBackground = System.Drawing.SystemColors.Window
        mSelectedTextForeground = System.Drawing.SystemColors.HighlightText
        mSelectedTextBackground = System.Drawing.SystemColors.Highlight
        ' Fallback text and not-selected text share the same default pair, GrayText on Window.
        ' With the defaults the two states look alike, and only custom colours set them apart.
        mFallbackForeground = System.Drawing.SystemColors.GrayText
        mFallbackBackground = System.Drawing.SystemColors.Window
        mNotSelectedForeground = System.Drawing.SystemColors.GrayText
        mNotSelectedBackground = System.Drawing.SystemColors.Window
        mDefaultProjectStorage = enumProjectStorage.SingleXML
        ' "en" is a neutral culture with no region. A new project therefore starts with neutral
        ' English rather than a specific culture such as en-US.
        mDefaultOriginalLanguage = New System.Globalization.CultureInfo("en")
        mUseNamedResources = False
        ' Code-generation defaults for new projects: ExplicitLocal control updates, hiding with a
        ' line comment, and ml_string style rather than named resources, because
        ' mUseNamedResources starts False.
        mUpdateControlsMode = clsAddInSettings.enumUpdateControlsMode.ExplicitLocal
        mHideInSourceCode = enumHideInSourceCode.HideLineWithComment
        mScanLocalResources = False
        ' Caching and treating C++/CLI as managed code start on. Scanning local resources and
        ' ASP.NET Core localization start off.
        mCacheAdditionalInformation = True
        mCppCliAsManagedCode = True
        mAspCoreLocalization = False
        mHtmlLocalization = clsAddInSettings.PlainHtmlLocalization.UseAspLiteral
        mExportWithResourceFallback = False
        ' Worked example: on Windows, Path.Combine("%MultiLangRoot%", "MultiLangTemplate.mlb")
        ' yields "%MultiLangRoot%\MultiLangTemplate.mlb". The token has no trailing separator, so
        ' Combine inserts one.
        mPdbTemplate = IO.Path.Combine("%MultiLangRoot%", "MultiLangTemplate.mlb")
        mSdfTemplate = IO.Path.Combine("%MultiLangRoot%", "MultiLangTemplate.mlsdf")
        mHelpFileName = IO.Path.Combine("%MultiLangRoot%", "MultiLang.chm")
        ' The second argument already holds backslashes. Combine only adds the separator between
        ' its two parts, giving "%MultiLangRoot%\Templates\Excel\MultiLangTemplate.xlsx".
        mExcelTemplate = IO.Path.Combine("%MultiLangRoot%", "Templates\Excel\MultiLangTemplate.xlsx")
        mExcelDirectoryMode = clsAddInSettings.ExportPathMode.UseRecentDirectory
        mExcelRecentDirectory = String.Empty
        ' Filtering by status starts off, yet every status flag below starts True. A user who
        ' switches the filter on without touching the flags still exports texts of every status.
        mExcelExportByStatus = False
        mExcelExportStatusMissing = True
        mExcelExportStatusOriginal = True
        mExcelExportStatusEdited = True
        mExcelExportStatusGlobalDB = True
        mExcelExportStatusExcelImp = True
        mExcelExportStatusOnline = True
        mExcelExportStatusImported = True
        mExcelExportStatusOutOfDate = True
        ' Both online translators start off and the API key starts empty, so no online service is
        ' enabled until the user turns one on.
        mImportSetStatusOfAllTexts = False
        mUseMicrosoftTranslator = False
        mUseGoogleTranslator = False
        mGoogleApiKey = String.Empty
        ' The Microsoft default is a bare service root with no trailing slash. The Google default
        ' ends in a slash after a path prefix. Code that builds request addresses from these
        ' settings receives two differently shaped strings.
        mMicrosoftTranslatorAddress = "https://api.cognitive.microsofttranslator.com"
        mGoogleTranslationAddress = "https://translation.googleapis.com/language/translate/"
        ' Mode UseDefaultCulture is paired with InvariantCulture as the stored culture.
        ' InvariantCulture stands for no particular language until the user picks one.
        mUiLanguageMode = clsAddInSettings.enumStartupMode.UseDefaultCulture
        mUiCulture = System.Globalization.CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' Every property below has the same shape: three attributes, each with a number and a text,
    ''' then a getter and a setter over one private field. A setter stores any value as given, with
    ''' no validation and no change event; only OnApply raises Apply.
    ''' </summary>
    <ml_Category(9601, "Dialogs")> _
    <ml_DisplayName(9602, "Show project selection")> _
    <ml_Description(9603, "Show the project selection dialog when the tool window opens without an active project.")> _
    Public Property ShowSelectDialog() As Boolean
        Get
            Return mShowSelectDialog
        End Get
        Set(ByVal Value As Boolean)
            mShowSelectDialog = Value
        End Set
    End Property

    ''' <summary>
    ''' The Dialogs group is made of this property and its neighbours, which all share the same
    ''' category number and text.
    ''' </summary>
    <ml_Category(9601, "Dialogs")> _
    <ml_DisplayName(9604, "Show rescan dialog")> _
    <ml_Description(9605, "Ask whether to rescan when the tool window is opened again.")> _
    Public Property ShowRescanDialog() As Boolean
        Get
            Return mShowRescanDialog
        End Get
        Set(ByVal Value As Boolean)
            mShowRescanDialog = Value
        End Set
    End Property

    <ml_Category(9601, "Dialogs")> _
    <ml_DisplayName(9606, "Show reopened project dialog")> _
    <ml_Description(9607, "Show a dialog when a project is reopened.")> _
    Public Property ShowReselectedDialog() As Boolean
        Get
            Return mShowReselectedDialog
        End Get
        Set(ByVal Value As Boolean)
            mShowReselectedDialog = Value
        End Set
    End Property

    <ml_Category(9601, "Dialogs")> _
    <ml_DisplayName(9608, "Show MLHIDE information")> _
    <ml_Description(9609, "Explain how texts are hidden in source code the first time a text is hidden.")> _
    Public Property ShowMLHideInfo() As Boolean
        Get
            Return mShowMLHideInfo
        End Get
        Set(ByVal Value As Boolean)
            mShowMLHideInfo = Value
        End Set
    End Property

    <ml_Category(9601, "Dialogs")> _
    <ml_DisplayName(9610, "Show Google Translator information")> _
    <ml_Description(9611, "Show the information about the Google Translator API key.")> _
    Public Property ShowGoogleTranslatorInfo() As Boolean
        Get
            Return mShowGoogleTranslatorInfo
        End Get
        Set(ByVal Value As Boolean)
            mShowGoogleTranslatorInfo = Value
        End Set
    End Property

    ''' <summary>
    ''' This dialog flag starts False, unlike the other flags in the Dialogs group.
    ''' </summary>
    <ml_Category(9601, "Dialogs")> _
    <ml_DisplayName(9612, "Show comment when merging")> _
    <ml_Description(9613, "Show the comment column in the dialog that merges duplicate translations.")> _
    Public Property ShowCommentInMergeDialog() As Boolean
        Get
            Return mShowCommentInMergeDialog
        End Get
        Set(ByVal Value As Boolean)
            mShowCommentInMergeDialog = Value
        End Set
    End Property

    ''' <summary>
    ''' This property opens the Grid category. The category also holds ShowDetailedProgress and
    ''' ShowDebugMessages, which concern scanning and logging rather than the grid itself.
    ''' </summary>
    <ml_Category(9614, "Grid")> _
    <ml_DisplayName(9615, "Show comment column")> _
    <ml_Description(9616, "Show the comment column in the grids.")> _
    Public Property ShowCommentColumn() As Boolean
        Get
            Return mShowCommentColumn
        End Get
        Set(ByVal Value As Boolean)
            mShowCommentColumn = Value
        End Set
    End Property

    ''' <summary>
    ''' The type is LeftOrRight, so the grid shows a two-value choice even though the name reads
    ''' like a Boolean.
    ''' </summary>
    <ml_Category(9614, "Grid")> _
    <ml_DisplayName(9617, "Comment column position")> _
    <ml_Description(9618, "Show the comment column on the left or on the right hand side of the language columns.")> _
    Public Property CommentInLastColumn() As clsAddInSettings.LeftOrRight
        Get
            Return mCommentInLastColumn
        End Get
        Set(ByVal Value As clsAddInSettings.LeftOrRight)
            mCommentInLastColumn = Value
        End Set
    End Property

    <ml_Category(9614, "Grid")> _
    <ml_DisplayName(9619, "Show detailed progress")> _
    <ml_Description(9620, "Show the name of each item while scanning.")> _
    Public Property ShowDetailedProgress() As Boolean
        Get
            Return mShowDetailedProgress
        End Get
        Set(ByVal Value As Boolean)
            mShowDetailedProgress = Value
        End Set
    End Property

    <ml_Category(9614, "Grid")> _
    <ml_DisplayName(9621, "Show hidden texts")> _
    <ml_Description(9622, "Show the texts that are hidden.")> _
    Public Property ShowHiddenProperties() As Boolean
        Get
            Return mShowHiddenProperties
        End Get
        Set(ByVal Value As Boolean)
            mShowHiddenProperties = Value
        End Set
    End Property

    <ml_Category(9614, "Grid")> _
    <ml_DisplayName(9623, "Hide ignored components")> _
    <ml_Description(9624, "Hide components that are ignored.")> _
    Public Property HideIgnoredModules() As Boolean
        Get
            Return mHideIgnoredModules
        End Get
        Set(ByVal Value As Boolean)
            mHideIgnoredModules = Value
        End Set
    End Property

    <ml_Category(9614, "Grid")> _
    <ml_DisplayName(9625, "Select control in designer")> _
    <ml_Description(9626, "Select the control in the designer when its text is selected in the grid.")> _
    Public Property ShowSelectedControl() As Boolean
        Get
            Return mShowSelectedControl
        End Get
        Set(ByVal Value As Boolean)
            mShowSelectedControl = Value
        End Set
    End Property

    <ml_Category(9614, "Grid")> _
    <ml_DisplayName(9627, "Show selected line")> _
    <ml_Description(9628, "Show the line in the code editor when its text is selected in the grid.")> _
    Public Property ShowSelectedLine() As Boolean
        Get
            Return mShowSelectedLine
        End Get
        Set(ByVal Value As Boolean)
            mShowSelectedLine = Value
        End Set
    End Property

    <ml_Category(9614, "Grid")> _
    <ml_DisplayName(9629, "Wrap text")> _
    <ml_Description(9630, "Wrap long texts in the grid.")> _
    Public Property WrapText() As Boolean
        Get
            Return mWrapText
        End Get
        Set(ByVal Value As Boolean)
            mWrapText = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds an enum value. Its default, EscapeSequences, comes from SetDefaultValues.
    ''' </summary>
    <ml_Category(9614, "Grid")> _
    <ml_DisplayName(9631, "Escape sequences")> _
    <ml_Description(9632, "Show texts with escape sequences or as formatted text.")> _
    Public Property ShowEscapeSequences() As clsAddInSettings.DisplayEscapeSequences
        Get
            Return mShowEscapeSequences
        End Get
        Set(ByVal Value As clsAddInSettings.DisplayEscapeSequences)
            mShowEscapeSequences = Value
        End Set
    End Property

    <ml_Category(9614, "Grid")> _
    <ml_DisplayName(9633, "Translation status colours")> _
    <ml_Description(9634, "Indicate the translation status with the background colour.")> _
    Public Property TranslationStatusColours() As Boolean
        Get
            Return mTranslationStatusColours
        End Get
        Set(ByVal Value As Boolean)
            mTranslationStatusColours = Value
        End Set
    End Property

    <ml_Category(9614, "Grid")> _
    <ml_DisplayName(9635, "Translation status tooltips")> _
    <ml_Description(9636, "Show the translation status as tooltip.")> _
    Public Property TranslationStatusTooltips() As Boolean
        Get
            Return mTranslationStatusTooltips
        End Get
        Set(ByVal Value As Boolean)
            mTranslationStatusTooltips = Value
        End Set
    End Property

    <ml_Category(9614, "Grid")> _
    <ml_DisplayName(9637, "Incremental search")> _
    <ml_Description(9638, "Typing in the grid searches for the typed text.")> _
    Public Property IncrementalSearch() As Boolean
        Get
            Return mIncrementalSearch
        End Get
        Set(ByVal Value As Boolean)
            mIncrementalSearch = Value
        End Set
    End Property

    <ml_Category(9614, "Grid")> _
    <ml_DisplayName(9639, "Show debug messages")> _
    <ml_Description(9640, "Write the log messages to the output window too.")> _
    Public Property ShowDebugMessages() As Boolean
        Get
            Return mShowDebugMessages
        End Get
        Set(ByVal Value As Boolean)
            mShowDebugMessages = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores only the mode. It does not copy, reset or reload any of the eight colour
    ''' properties.
    ''' </summary>
    <ml_Category(9641, "Colours")> _
    <ml_DisplayName(9642, "Colour configuration")> _
    <ml_Description(9643, "Default colours, the colours of the Visual Studio text editor or custom colours.")> _
    Public Property ColourConfig() As clsAddInSettings.enumColourConfig
        Get
            Return mColourConfig
        End Get
        Set(ByVal Value As clsAddInSettings.enumColourConfig)
            mColourConfig = Value
        End Set
    End Property

    ''' <summary>
    ''' The colour setters accept any Color, including Color.Empty. Nothing here checks contrast
    ''' between a foreground and its background.
    ''' </summary>
    <ml_Category(9641, "Colours")> _
    <ml_DisplayName(9644, "Text")> _
    <ml_Description(9645, "Foreground colour of plain text.")> _
    Public Property PlainTextForeground() As System.Drawing.Color
        Get
            ' The getter returns a Color structure, so callers receive their own value and cannot
            ' change the stored colour through it.
            Return mPlainTextForeground
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mPlainTextForeground = Value
        End Set
    End Property

    <ml_Category(9641, "Colours")> _
    <ml_DisplayName(9646, "Text background")> _
    <ml_Description(9647, "Background colour of plain text.")> _
    Public Property PlainTextBackground() As System.Drawing.Color
        Get
            Return mPlainTextBackground
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mPlainTextBackground = Value
        End Set
    End Property

    <ml_Category(9641, "Colours")> _
    <ml_DisplayName(9648, "Selected text")> _
    <ml_Description(9649, "Foreground colour of selected text.")> _
    Public Property SelectedTextForeground() As System.Drawing.Color
        Get
            Return mSelectedTextForeground
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mSelectedTextForeground = Value
        End Set
    End Property

    <ml_Category(9641, "Colours")> _
    <ml_DisplayName(9650, "Selected text background")> _
    <ml_Description(9651, "Background colour of selected text.")> _
    Public Property SelectedTextBackground() As System.Drawing.Color
        Get
            Return mSelectedTextBackground
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mSelectedTextBackground = Value
        End Set
    End Property

    <ml_Category(9641, "Colours")> _
    <ml_DisplayName(9652, "Fallback text")> _
    <ml_Description(9653, "Foreground colour of a text taken from the fallback language.")> _
    Public Property FallbackForeground() As System.Drawing.Color
        Get
            Return mFallbackForeground
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mFallbackForeground = Value
        End Set
    End Property

    <ml_Category(9641, "Colours")> _
    <ml_DisplayName(9654, "Fallback text background")> _
    <ml_Description(9655, "Background colour of a text taken from the fallback language.")> _
    Public Property FallbackBackground() As System.Drawing.Color
        Get
            Return mFallbackBackground
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mFallbackBackground = Value
        End Set
    End Property

    <ml_Category(9641, "Colours")> _
    <ml_DisplayName(9656, "Not selected text")> _
    <ml_Description(9657, "Foreground colour of a text that is not selected for localization.")> _
    Public Property NotSelectedForeground() As System.Drawing.Color
        Get
            Return mNotSelectedForeground
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mNotSelectedForeground = Value
        End Set
    End Property

    <ml_Category(9641, "Colours")> _
    <ml_DisplayName(9658, "Not selected text background")> _
    <ml_Description(9659, "Background colour of a text that is not selected for localization.")> _
    Public Property NotSelectedBackground() As System.Drawing.Color
        Get
            Return mNotSelectedBackground
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mNotSelectedBackground = Value
        End Set
    End Property

    ''' <summary>
    ''' The Project category holds the settings that SetDefaultValues describes as defaults for new
    ''' projects.
    ''' </summary>
    <ml_Category(9660, "Project")> _
    <ml_DisplayName(9661, "Project storage")> _
    <ml_Description(9662, "How the translations of a new project are stored.")> _
    Public Property DefaultProjectStorage() As enumProjectStorage
        Get
            Return mDefaultProjectStorage
        End Get
        Set(ByVal Value As enumProjectStorage)
            mDefaultProjectStorage = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts Nothing. Only a reset brings back the neutral "en" culture.
    ''' </summary>
    <ml_Category(9660, "Project")> _
    <ml_DisplayName(9663, "Original language")> _
    <ml_Description(9664, "The original language of a new project.")> _
    Public Property DefaultOriginalLanguage() As System.Globalization.CultureInfo
        Get
            ' Returns the stored CultureInfo reference itself, so every caller gets the same
            ' object.
            Return mDefaultOriginalLanguage
        End Get
        Set(ByVal Value As System.Globalization.CultureInfo)
            mDefaultOriginalLanguage = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts False, so new projects use ml_string in source code unless the user changes it.
    ''' </summary>
    <ml_Category(9660, "Project")> _
    <ml_DisplayName(9665, "Use named resources")> _
    <ml_Description(9666, "Use named resources instead of ml_string in the source code of a new project.")> _
    Public Property UseNamedResources() As Boolean
        Get
            Return mUseNamedResources
        End Get
        Set(ByVal Value As Boolean)
            mUseNamedResources = Value
        End Set
    End Property

    <ml_Category(9660, "Project")> _
    <ml_DisplayName(9667, "Update controls")> _
    <ml_Description(9668, "How the generated code initialises the properties of the controls.")> _
    Public Property UpdateControlsMode() As clsAddInSettings.enumUpdateControlsMode
        Get
            Return mUpdateControlsMode
        End Get
        Set(ByVal Value As clsAddInSettings.enumUpdateControlsMode)
            mUpdateControlsMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Its default is HideLineWithComment. ShowMLHideInfo in the Dialogs group is a separate flag
    ''' and is not tied to this value.
    ''' </summary>
    <ml_Category(9660, "Project")> _
    <ml_DisplayName(9669, "Hide in source code")> _
    <ml_Description(9670, "How a text is hidden in the source code.")> _
    Public Property HideInSourceCode() As enumHideInSourceCode
        Get
            Return mHideInSourceCode
        End Get
        Set(ByVal Value As enumHideInSourceCode)
            mHideInSourceCode = Value
        End Set
    End Property

    <ml_Category(9660, "Project")> _
    <ml_DisplayName(9671, "Scan local resources")> _
    <ml_Description(9672, "Scan the local resources of the project.")> _
    Public Property ScanLocalResources() As Boolean
        Get
            Return mScanLocalResources
        End Get
        Set(ByVal Value As Boolean)
            mScanLocalResources = Value
        End Set
    End Property

    <ml_Category(9660, "Project")> _
    <ml_DisplayName(9673, "Cache scan results")> _
    <ml_Description(9674, "Keep the scan results in cache files, so that reopening a project is faster.")> _
    Public Property CacheAdditionalInformation() As Boolean
        Get
            Return mCacheAdditionalInformation
        End Get
        Set(ByVal Value As Boolean)
            mCacheAdditionalInformation = Value
        End Set
    End Property

    <ml_Category(9660, "Project")> _
    <ml_DisplayName(9675, "C++/CLI as managed code")> _
    <ml_Description(9676, "Treat C++/CLI projects as managed code.")> _
    Public Property CppCliAsManagedCode() As Boolean
        Get
            Return mCppCliAsManagedCode
        End Get
        Set(ByVal Value As Boolean)
            mCppCliAsManagedCode = Value
        End Set
    End Property

    <ml_Category(9660, "Project")> _
    <ml_DisplayName(9677, "ASP.NET Core localization")> _
    <ml_Description(9678, "Use the ASP.NET Core localization (IStringLocalizer).")> _
    Public Property AspCoreLocalization() As Boolean
        Get
            Return mAspCoreLocalization
        End Get
        Set(ByVal Value As Boolean)
            mAspCoreLocalization = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to UseAspLiteral. It is held independently of AspCoreLocalization, so both can be
    ''' set at once.
    ''' </summary>
    <ml_Category(9660, "Project")> _
    <ml_DisplayName(9679, "Plain HTML text")> _
    <ml_Description(9680, "How plain HTML text refers to resources.")> _
    Public Property HtmlLocalization() As clsAddInSettings.PlainHtmlLocalization
        Get
            Return mHtmlLocalization
        End Get
        Set(ByVal Value As clsAddInSettings.PlainHtmlLocalization)
            mHtmlLocalization = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts False, so by default missing translations are not filled from the fallback language.
    ''' </summary>
    <ml_Category(9660, "Project")> _
    <ml_DisplayName(9681, "Export with fallback")> _
    <ml_Description(9682, "Fill missing translations with the text of the fallback language when the resources are stored.")> _
    Public Property ExportWithResourceFallback() As Boolean
        Get
            Return mExportWithResourceFallback
        End Get
        Set(ByVal Value As Boolean)
            mExportWithResourceFallback = Value
        End Set
    End Property

    ''' <summary>
    ''' The Editor attribute makes the property grid edit this value with MLFileNameEditor. Whatever
    ''' string the editor returns is stored as is.
    ''' </summary>
    <ml_Category(9683, "Files")> _
    <ml_DisplayName(9684, "Project database template")> _
    <ml_Description(9685, "The template of a new project database in Access format.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property PdbTemplate() As String
        Get
            ' Returns the path with any %MultiLangRoot% token still in place. Expanding the token
            ' is left to the code that uses the path.
            Return mPdbTemplate
        End Get
        Set(ByVal Value As String)
            mPdbTemplate = Value
        End Set
    End Property

    <ml_Category(9683, "Files")> _
    <ml_DisplayName(9686, "SQL Server Compact template")> _
    <ml_Description(9687, "The template of a new project database in SQL Server Compact format.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property SdfTemplate() As String
        Get
            Return mSdfTemplate
        End Get
        Set(ByVal Value As String)
            mSdfTemplate = Value
        End Set
    End Property

    <ml_Category(9683, "Files")> _
    <ml_DisplayName(9688, "Help file")> _
    <ml_Description(9689, "The help file.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property HelpFileName() As String
        Get
            Return mHelpFileName
        End Get
        Set(ByVal Value As String)
            mHelpFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' The Excel template is the only path default here that has subfolders, Templates and Excel,
    ''' below the token.
    ''' </summary>
    <ml_Category(9690, "Spreadsheets")> _
    <ml_DisplayName(9691, "Excel template")> _
    <ml_Description(9692, "The template of the structured Excel export.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property ExcelTemplate() As String
        Get
            Return mExcelTemplate
        End Get
        Set(ByVal Value As String)
            mExcelTemplate = Value
        End Set
    End Property

    ''' <summary>
    ''' Works together with ExcelRecentDirectory. The mode defaults to UseRecentDirectory, while the
    ''' recent directory starts empty.
    ''' </summary>
    <ml_Category(9690, "Spreadsheets")> _
    <ml_DisplayName(9693, "Directory")> _
    <ml_Description(9694, "Start in the recent directory or in the project directory.")> _
    Public Property ExcelDirectoryMode() As clsAddInSettings.ExportPathMode
        Get
            Return mExcelDirectoryMode
        End Get
        Set(ByVal Value As clsAddInSettings.ExportPathMode)
            mExcelDirectoryMode = Value
        End Set
    End Property

    ''' <summary>
    ''' This is shown and persisted like the options the user sets, yet it starts empty and a reset
    ''' clears it.
    ''' </summary>
    <ml_Category(9690, "Spreadsheets")> _
    <ml_DisplayName(9695, "Recent directory")> _
    <ml_Description(9696, "The directory used last for a spreadsheet.")> _
    Public Property ExcelRecentDirectory() As String
        Get
            Return mExcelRecentDirectory
        End Get
        Set(ByVal Value As String)
            mExcelRecentDirectory = Value
        End Set
    End Property

    ''' <summary>
    ''' The filter flag is separate from the eight status flags that follow. Its default is False
    ''' while all eight flags start True.
    ''' </summary>
    <ml_Category(9690, "Spreadsheets")> _
    <ml_DisplayName(9697, "Export by status")> _
    <ml_Description(9698, "Export only the texts whose translation status is selected.")> _
    Public Property ExcelExportByStatus() As Boolean
        Get
            Return mExcelExportByStatus
        End Get
        Set(ByVal Value As Boolean)
            mExcelExportByStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Each status flag is an independent Boolean. Turning all eight off is allowed, and this class
    ''' does not prevent it.
    ''' </summary>
    <ml_Category(9690, "Spreadsheets")> _
    <ml_DisplayName(9699, "Export missing translations")> _
    <ml_Description(9700, "Export texts without translation.")> _
    Public Property ExcelExportStatusMissing() As Boolean
        Get
            Return mExcelExportStatusMissing
        End Get
        Set(ByVal Value As Boolean)
            mExcelExportStatusMissing = Value
        End Set
    End Property

    <ml_Category(9690, "Spreadsheets")> _
    <ml_DisplayName(9701, "Export original texts")> _
    <ml_Description(9702, "Export texts whose translation is the original text.")> _
    Public Property ExcelExportStatusOriginal() As Boolean
        Get
            Return mExcelExportStatusOriginal
        End Get
        Set(ByVal Value As Boolean)
            mExcelExportStatusOriginal = Value
        End Set
    End Property

    <ml_Category(9690, "Spreadsheets")> _
    <ml_DisplayName(9703, "Export edited texts")> _
    <ml_Description(9704, "Export texts that were edited.")> _
    Public Property ExcelExportStatusEdited() As Boolean
        Get
            Return mExcelExportStatusEdited
        End Get
        Set(ByVal Value As Boolean)
            mExcelExportStatusEdited = Value
        End Set
    End Property

    <ml_Category(9690, "Spreadsheets")> _
    <ml_DisplayName(9705, "Export texts from the global database")> _
    <ml_Description(9706, "Export texts taken from the global database.")> _
    Public Property ExcelExportStatusGlobalDB() As Boolean
        Get
            Return mExcelExportStatusGlobalDB
        End Get
        Set(ByVal Value As Boolean)
            mExcelExportStatusGlobalDB = Value
        End Set
    End Property

    <ml_Category(9690, "Spreadsheets")> _
    <ml_DisplayName(9707, "Export imported spreadsheet texts")> _
    <ml_Description(9708, "Export texts imported from a spreadsheet.")> _
    Public Property ExcelExportStatusExcelImp() As Boolean
        Get
            Return mExcelExportStatusExcelImp
        End Get
        Set(ByVal Value As Boolean)
            mExcelExportStatusExcelImp = Value
        End Set
    End Property

    <ml_Category(9690, "Spreadsheets")> _
    <ml_DisplayName(9709, "Export online translations")> _
    <ml_Description(9710, "Export texts translated online.")> _
    Public Property ExcelExportStatusOnline() As Boolean
        Get
            Return mExcelExportStatusOnline
        End Get
        Set(ByVal Value As Boolean)
            mExcelExportStatusOnline = Value
        End Set
    End Property

    <ml_Category(9690, "Spreadsheets")> _
    <ml_DisplayName(9711, "Export imported localization")> _
    <ml_Description(9712, "Export texts imported from an existing localization.")> _
    Public Property ExcelExportStatusImported() As Boolean
        Get
            Return mExcelExportStatusImported
        End Get
        Set(ByVal Value As Boolean)
            mExcelExportStatusImported = Value
        End Set
    End Property

    <ml_Category(9690, "Spreadsheets")> _
    <ml_DisplayName(9713, "Export out of date texts")> _
    <ml_Description(9714, "Export texts whose translation is out of date.")> _
    Public Property ExcelExportStatusOutOfDate() As Boolean
        Get
            Return mExcelExportStatusOutOfDate
        End Get
        Set(ByVal Value As Boolean)
            mExcelExportStatusOutOfDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts False. Turning it on is separate from the export filter flags above.
    ''' </summary>
    <ml_Category(9690, "Spreadsheets")> _
    <ml_DisplayName(9715, "Set status of all imported texts")> _
    <ml_Description(9716, "Set the status of every imported text, also of unchanged ones.")> _
    Public Property ImportSetStatusOfAllTexts() As Boolean
        Get
            Return mImportSetStatusOfAllTexts
        End Get
        Set(ByVal Value As Boolean)
            mImportSetStatusOfAllTexts = Value
        End Set
    End Property

    ''' <summary>
    ''' The two translator switches are independent, so both services can be enabled at the same
    ''' time.
    ''' </summary>
    <ml_Category(9717, "Online translation")> _
    <ml_DisplayName(9718, "Use Microsoft Translator")> _
    <ml_Description(9719, "Offer Microsoft Translator.")> _
    Public Property UseMicrosoftTranslator() As Boolean
        Get
            Return mUseMicrosoftTranslator
        End Get
        Set(ByVal Value As Boolean)
            mUseMicrosoftTranslator = Value
        End Set
    End Property

    <ml_Category(9717, "Online translation")> _
    <ml_DisplayName(9720, "Use Google Translator")> _
    <ml_Description(9721, "Offer Google Translator.")> _
    Public Property UseGoogleTranslator() As Boolean
        Get
            Return mUseGoogleTranslator
        End Get
        Set(ByVal Value As Boolean)
            mUseGoogleTranslator = Value
        End Set
    End Property

    ''' <summary>
    ''' The address can be edited and is stored exactly as typed. SetDefaultValues restores the
    ''' default address with no trailing slash.
    ''' </summary>
    <ml_Category(9717, "Online translation")> _
    <ml_DisplayName(9779, "Microsoft Translator address")> _
    <ml_Description(9780, "The address of the Microsoft Translator service (Text API v3).")> _
    Public Property MicrosoftTranslatorAddress() As String
        Get
            Return mMicrosoftTranslatorAddress
        End Get
        Set(ByVal Value As String)
            mMicrosoftTranslatorAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' The Google default ends with a slash. A value typed without one is stored as typed, because
    ''' the setter does not normalise it.
    ''' </summary>
    <ml_Category(9717, "Online translation")> _
    <ml_DisplayName(9781, "Google Translation address")> _
    <ml_Description(9782, "The address of the Google Cloud Translation service (API v2).")> _
    Public Property GoogleTranslationAddress() As String
        Get
            Return mGoogleTranslationAddress
        End Get
        Set(ByVal Value As String)
            mGoogleTranslationAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a plain String in the same way as the other properties. SetDefaultValues resets it
    ''' to String.Empty.
    ''' </summary>
    <ml_Category(9717, "Online translation")> _
    <ml_DisplayName(9722, "Google API key")> _
    <ml_Description(9723, "The key for the Google Cloud Translation API.")> _
    Public Property GoogleApiKey() As String
        Get
            Return mGoogleApiKey
        End Get
        Set(ByVal Value As String)
            mGoogleApiKey = Value
        End Set
    End Property

    ''' <summary>
    ''' The stored UiCulture is kept when this mode changes, because the setter touches only
    ''' mUiLanguageMode.
    ''' </summary>
    <ml_Category(9724, "User interface")> _
    <ml_DisplayName(9725, "Language at start")> _
    <ml_Description(9726, "Use the default culture, the saved culture, or ask.")> _
    Public Property UiLanguageMode() As clsAddInSettings.enumStartupMode
        Get
            Return mUiLanguageMode
        End Get
        Set(ByVal Value As clsAddInSettings.enumStartupMode)
            mUiLanguageMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Accepts any CultureInfo, or Nothing. The default is InvariantCulture.
    ''' </summary>
    <ml_Category(9724, "User interface")> _
    <ml_DisplayName(9727, "Language")> _
    <ml_Description(9728, "The language of the user interface of Multi-Language.")> _
    Public Property UiCulture() As System.Globalization.CultureInfo
        Get
            Return mUiCulture
        End Get
        Set(ByVal Value As System.Globalization.CultureInfo)
            mUiCulture = Value
        End Set
    End Property

    ''' <summary>
    ''' The base class handles e first, then Apply is raised. The event is raised on every call
    ''' without checking e.ApplyBehavior.
    ''' </summary>
    Protected Overrides Sub OnApply(ByVal e As Microsoft.VisualStudio.Shell.DialogPage.PageApplyEventArgs)
        MyBase.OnApply(e)
        ' Raised after MyBase.OnApply, so handlers that read this page's properties see the values
        ' as they stand after the base class has applied them.
        RaiseEvent Apply()
    End Sub

End Class
