' Declares value-type records and enumerations shared across the program, and no executable code.
' enumNodeType is the only enum with an inner structure: its low byte, cut out by ntMaskBasicType,
' holds a basic kind, and the higher bits are independent ntMask flags. Its composite members are
' therefore sums of a kind and flags, tested bitwise with And. Each of the other enums starts at
' 0, so a field that was never assigned holds its first member. The structures are plain bundles
' of public fields, copied by value on assignment.
Imports VsWebSite
Imports VSLangProj
Imports EnvDTE
Imports EnvDTE80
Imports System.Windows.Forms
Imports MultiLangUtil
Imports VCProjectWCEPlatformLibrary

''' <summary>
''' As a Structure, assigning this record or passing it ByVal copies every field, so a routine that
''' edits its copy leaves the caller's record unchanged.
''' </summary>
Friend Structure typeCopyInfo
    ' Contains information about Copy actions to transfer to the
    ' Clipboard and from the Clipboard
    Public SourceSelect As enumCopySelect
    Public SourceLang As MyCultureInfo
    Public DestSelect As enumCopySelect
    Public DestLang As MyCultureInfo
    Public StringID As Integer
    Public CurrentTab As enumTabNumbers
    Public CurrentIndex As Integer
    Public CurrentNode As clsLanguageGridRow
    Public ComponentName As String
    Public MLProject As clsProject
    Public Scope1 As enumCopyScope
    Public Scope2 As enumSearchMode
End Structure

''' <summary>
''' LeftBracket and RightBracket are separate fields so that the closing character can differ from
''' the opening one.
''' </summary>
Friend Structure typeControlsScanInfo
    Public LeftBracket As Char ' can either be Chr(34) or "'"
    Public RightBracket As Char    'can either be Chr(34) or "'" occasionally you find "["" ""]" expressions (in .Net Framework 3.5)
    Public ResSet As Resources.ResourceSet
    Public ScanResourceNames As Boolean
End Structure

Friend Structure typeMultipleUsageInfo
    ' Contains the user`s choosen action for multiple usage Displays
    Public Action As enumMultipleUsage
    Public StoredAction As enumMultipleUsage
    Public ApplyToAll As Boolean
    Public UsageCount As Integer
    Public DisabledCount As Integer
End Structure

''' <summary>
''' Worked example: ntSimpleProperty 8963 = ntMaskControls 8192 + ntMaskCanBeTranslated 512 +
''' ntMaskEnabled 256 + kind 3. ntSimplePropertyDisabled 8707 lacks the 256 bit. 8963 And
''' ntMaskBasicType gives 3. The default value 0 is ntComponent, not ntUndefined.
''' </summary>
Friend Enum enumNodeType As Integer
    ntComponent = 0
    ntControl = 8193
    ntChildObject = 8194
    ntSimpleProperty = 8963
    ntSimplePropertyDisabled = 8707
    ''' <summary>
    ''' Adds ntMaskNamedResource to the plain property: 271107 = 262144 + 8963.
    ''' </summary>
    ntNamedResourceProperty = 271107
    ntNamedResourcePropertyDisabled = 270851
    ntStringArrayObject = 8196
    ntStringArrayElement = 8965
    ntStringArrayElementDisabled = 8709
    ''' <summary>
    ''' 4870 = ntMaskSource 4096 + 512 + 256 + kind 6. The localizer members below add
    ''' ntMaskLocalizer: 1053446 = 1048576 + 4870.
    ''' </summary>
    ntSourceCodeStringEnabled = 4870
    ntSourceCodeStringDisabled = 4614
    ntNamedResourceEnabled = 267014
    ntNamedResourceDisbled = 266758
    ntLocalizerEnabled = 1053446
    ntLocalizerDisbled = 1053190
    ntHtmlStringEnabled = 17159
    ntHtmlStringDisabled = 16903
    ntProject = 8
    ntDummyParentOfHiddenItem = 9
    ntExtendedProperty = 8970
    ntExtendedPropertyDisabled = 8714
    ntAspTag = 17163
    ntAspTagDisabled = 16907
    ntAspAttribute = 17164
    ntAspAttributeDisabled = 16908
    ntAspInferredAttrib = 17165
    ntAspInferredAttribDisabled = 16909
    ntAspTagInferredText = 17175
    ntAspTagInferredTextDisabled = 16919
    ntAspInertTag = 16398
    ''' <summary>
    ''' Like ntProject and ntDummyParentOfHiddenItem, this has no flag bits, so And with any ntMask
    ''' flag gives 0.
    ''' </summary>
    ntUndefined = 15
    ''' <summary>
    ''' The rows of a source file (Source tab) and of a resource file (Resources tab), whose child
    ''' rows hold the strings: component rows, which the grids find again by ntComponent.
    ''' </summary>
    ntSourceFile = ntComponent
    ''' <summary>
    ''' Because both aliases equal ntComponent, comparisons and Select Case cannot tell these three
    ''' members apart.
    ''' </summary>
    ntMainResourceFile = ntComponent
    ''' <summary>
    ''' Additional-resource members use kind 16: 35600 = 32768 + 2048 + 512 + 256 + 16.
    ''' ntFixedResourceRequired 34576 trades the 2048 bit for ntMaskRequired 1024, and
    ''' ntNamedResourceRequired 36624 has both.
    ''' </summary>
    ntResourceEnabled = 35600
    ntResourceDisabled = 35344
    ntFixedResourceRequired = 34576
    ntNamedResourceRequired = 36624
    ''' <summary>
    ''' 70417 = ntMaskAttribute 65536 + ntMaskSource 4096 + 512 + 256 + kind 17. The display,
    ''' validation and named-resource variants add 2097152, 4194304 and 262144.
    ''' </summary>
    ntAttributeEnabled = 70417
    ntAttributeDisabled = 70161
    ntNamedResourceAttributeEnabled = 332561
    ntNamedResourceAttributeDisabled = 332305
    ntDisplayAttributeEnabled = 2167569
    ntDisplayAttributeDisabled = 2167313
    ntValidationAttributeEnabled = 4264721
    ntValidationAttributeDisabled = 4264465
    ntAspScript = 16402
    ntAspScriptStringEnabled = 131859
    ntAspScriptStringDisabled = 131603
    ntAspScriptEqualsEnabled = 131860
    ntAspScriptEqualsDisabled = 131604
    ntAspScriptHashEnabled = 131861
    ntAspScriptHashDisabled = 131605
    ntAspScriptStringResourceEnabled = 394003
    ntAspScriptStringResourceDisbled = 393747
    ntAspScriptEqualsResourceEnabled = 394004
    ntAspScriptEqualsResourceDisbled = 393748
    ntAspScriptHashResourceEnabled = 394005
    ntAspScriptHashResourceDisbled = 393749
    ntHtmlStringResource = 279318
    ''' <summary>
    ''' Here the enabled and disabled values differ by 262400, not 256: 787223 - 524823 is the
    ''' enabled bit plus ntMaskNamedResource.
    ''' </summary>
    ntRazorCodeStringEnabled = 787223
    ntRazorCodeStringDisabled = 524823
    ntRazorHtmlStringEnabled = 787224
    ntRazorHtmlStringDisabled = 524824
    ntRazorCodeLocalizerEnabled = 1573655
    ntRazorCodeLocalizerDisabled = 1573399
    ntRazorHtmlLocalizerEnabled = 1573656
    ntRazorHtmlLocalizerDisabled = 1573400
    ''' <summary>
    ''' The flags are the single bits from 256 to 4194304, all above the 0 to 255 range of
    ''' ntMaskBasicType, so no flag overlaps a kind.
    ''' </summary>
    ntMaskEnabled = 256
    ntMaskCanBeTranslated = 512
    ntMaskRequired = 1024
    ntMaskCanBeRenamed = 2048
    ntMaskSource = 4096
    ntMaskControls = 8192
    ntMaskAsp = 16384
    ntMaskAdditionalResources = 32768
    ntMaskAttribute = 65536
    ntMaskAspScript = 131072
    ntMaskNamedResource = 262144
    ntMaskRazor = 524288
    ntMaskLocalizer = 1048576
    ntMaskDisplayAttribute = 2097152
    ntMaskValidationAttribute = 4194304
    ntMaskBasicType = 255
End Enum

Friend Enum enumOnlineTranslator As Integer
    otMicrosoft = 0
    otGoogle = 1
End Enum

Friend Enum enumProgrammingLanguage As Integer
    clVisualBasic = 0
    clCSharp = 1
    clCpp = 2
    clVisualJSharp = 3
    clJavascript = 4
    clVBScript = 5
    clRCFile = 6
    clExcelExport = 7
    clCsHtml = 8
    clVbHtml = 9
End Enum

Friend Enum enumProgress As Integer
    WithProgress = 0
    WithoutProgress = 1
End Enum

''' <summary>
''' Three members carry a fixed Description string, while SolutionLevelXML uses ml_Description with
''' a numeric argument.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(EnumDescConverter))>
Public Enum enumProjectStorage As Integer
    <System.ComponentModel.Description("Access")>
    AccessDatabase = 0
    <System.ComponentModel.Description("XML")>
    SingleXML = 1
    <ml_Description(3692, "XML files at project and solution level")>
    SolutionLevelXML = 2
    <System.ComponentModel.Description("SQL Server Compact")>
    SqlCompactDatabase = 3
End Enum

Friend Enum enumRemoveItemResult As Integer
    Deleted = 0
    Removed = 1
    NotFound = 2
End Enum

Friend Enum enumScanClasses As Integer
    No = 0
    Yes = 1
    OneLevelOnly = 2
End Enum

Friend Enum enumScanRestore As Integer
    Rescan = 0
    Restore = 1
    NoAction = 2
End Enum

Friend Enum enumSearchForWhat As Integer
    Text = 0
    StringID = 1
End Enum

Friend Enum enumSearchLanguages As Integer
    slCurrentText = 0
    slSelectedLanguage = 1
    slAllLanguages = 2
    slAllLanguagesAndCurrentText = 3
End Enum

Friend Enum enumSearchMode As Integer
    smControls = 0
    smSourceCode = 1
    smAdditionalResources = 2
    smAll = 3
End Enum

Friend Enum enumSearchOption As Integer
    soStringOnly = 0
    soFullCodeLine = 1
End Enum

Friend Enum enumShared As Integer
    IsShared = 0
    IsNotShared = 1
    DontCare = 2
End Enum

Friend Enum enumSourceCodeSupport As Integer
    MLString = 0
    NamedResources = 1
    StringLocalizer = 2
End Enum

Friend Enum enumSourceColumns As Integer
    scLocation = 0
    scId = 1
    scText = 2
End Enum

Public Enum enumStringType As Integer
    stOriginalString = 0
    stMlString = 1
    stAttributeEncoding = 2
End Enum

Friend Enum enumTabNumbers As Integer
    tnControls = 0
    tnSource = 1
    tnResources = 2
End Enum

''' <summary>
''' FirstLanguage is the index just after the four fixed columns.
''' </summary>
Friend Enum enumTgvColumns As Integer
    Hidden = 0
    Name = 1
    Id = 2
    Flags = 3
    FirstLanguage = 4
End Enum

''' <summary>
''' Values run from 0 to 109 without gaps, so inserting a member shifts every later value.
''' </summary>
Friend Enum enumToolbarImages As Integer
    tiDatabase = 0
    tiDataSheet = 1
    tiRefresh = 2
    tiPlus = 3
    tiOpenDb = 4
    tiResource = 5
    tiMask = 6
    tiGotoLine = 7
    tiSearch = 8
    tiSearchNext = 9
    tiSearchPrev = 10
    tiDifference = 11
    tiAddDialog = 12
    tiFont = 13
    tiChangeLanguage = 14
    tiRemoveLanguage = 15
    tiStringId = 16
    tiExcel = 17
    tiInfo = 18
    tiCopy = 19
    tiCopyToCurrent = 20
    tiCopyFromCurrent = 21
    tiRemoveTrans = 22
    tiTest = 23
    tiHome = 24
    tiBackToNeutral = 25
    tiSwitch = 26
    tiHelp = 27
    tiSunSelect = 28
    tiPlusMinus = 29
    tiExpandAll = 30
    tiCollapseAll = 31
    tiForm = 32
    tiSource = 33
    tiProject = 34
    tiRuntime = 35
    tiDown = 36
    tiOne = 37
    tiTwo = 38
    tiThree = 39
    tiFour = 40
    tiRedCross = 41
    tiTools = 42
    tiEnvelope = 43
    tiEscape = 44
    tiVerbatim = 45
    tiSun = 46
    tiSunGrey = 47
    tiMoon = 48
    tiPocketPC = 49
    tiMoonChecked = 50
    tiMoonUnchecked = 51
    tiTree = 52
    tiFlatTree = 53
    tiExcelExport = 54
    tiExcelImport = 55
    tiCleanup = 56
    tiRefreshSelected = 57
    tiRefreshCurrent = 58
    tiWorld = 59
    tiFishing = 60
    tiSquirrel = 61
    tiWebConfig = 62
    tiFilter = 63
    tiHtmlPage = 64
    tiAddDialog3 = 65
    tiAddCombo3 = 66
    tiAddCombo = 67
    tiAddSwitch = 68
    tiRuntimeSupport = 69
    tiAttributes = 70
    tiCanvas = 71
    tiOpenOfficeCalc = 72
    tiResourceResx = 73
    tiXtraReport = 74
    tiStars = 75
    tiRcExport = 76
    tiWrapText = 77
    tiLineBreak = 78
    tiLineBreakConflict = 79
    tiRcImport = 80
    tiControl = 81
    tiWebControl = 82
    tiWebPage = 83
    tiMasterPage = 84
    tiMenu = 85
    tiOpenFolder = 86
    tiClosedFolder = 87
    tiUnchecked = 88
    tiChecked = 89
    tiFlag = 90
    tiColumnSizeMode = 91
    tiSunset = 92
    tiNoEntry = 93
    tiVisualStudio = 94
    tiUniversity = 95
    tiWizard = 96
    tiTrafficLight = 97
    tiSpeechBubble = 98
    tiWpfPage = 99
    tiWpfUserControl = 100
    tiWpfWindow = 101
    tiWpfXmlFile = 102
    tiUncheckedAttribute = 103
    tiCheckedAttribte = 104
    tiAttribte = 105
    tiMicrosoftTranslator = 106
    tiGoogleTranslator = 107
    tiCheckedDisabled = 108
    tiMvcViewPage = 109
End Enum

''' <summary>
''' Undefined is 0, so a field that was never assigned reads as Undefined rather than IsFalse.
''' </summary>
Friend Enum enumTristate As Integer
    Undefined = 0
    IsTrue = 1
    IsFalse = 2
End Enum
