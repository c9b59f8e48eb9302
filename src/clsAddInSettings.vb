' Collects the add-in's user options into one object of flat properties, which can be edited in a
' property grid and read by the rest of the code. Nearly every property is a pass-through to a
' settings holder such as GeneralSettings, WindowsFormsSettings or TranslationMemorySettings.
' Template and file-name properties store their value through InsertPathMacros and return it
' through ExpandPathMacros, so each holder keeps the macro form while callers see expanded paths.
' Only the license key and owner live in this object's own fields: the constructor reads them from
' a per-user registry key, and SaveToRegistry writes them back before asking GeneralSettings to
' save. A few setters save GeneralSettings at once instead. Nested enums supply the choice-type
' properties, and their descriptions are shown through EnumDescConverter.
Imports Microsoft.Win32
Imports System.ComponentModel

Public Class clsAddInSettings

    ''' <summary>
    ''' Relative registry path under HKEY_CURRENT_USER, used by both LoadFromRegistry and
    ''' SaveToRegistry and handed out through RegKeySettings. If it changes, license values already
    ''' stored under the old path are no longer read.
    ''' </summary>
    Const RegKeyCommon = "Software\Solritec\MultiLang.NET"

    ''' <summary>
    ''' Backing fields for the license values, which only the registry methods and the two hidden
    ''' properties touch. A missing registry value loads as an empty string. If loading throws
    ''' before a field is assigned, that field keeps its previous value, which is Nothing on first
    ''' construction.
    ''' </summary>
    Private mLicenseKey As String
    Private mLicenseOwner As String

    ''' <summary>
    ''' These two flags live only in this instance and start as True. Nothing in this class reads or
    ''' persists them, so every new instance starts with True again.
    ''' </summary>
    Public Property DefaultSupportSourceCode As Boolean = True
    Public Property DefaultSupportControls As Boolean = True

    ''' <summary>
    ''' Loads the license values as soon as the object is built, so each new instance reflects what
    ''' is currently stored in the registry. A read failure opens an error dialog from inside the
    ''' constructor rather than throwing, so construction always completes.
    ''' </summary>
    Public Sub New()
        LoadFromRegistry()
    End Sub

    ''' <summary>
    ''' Browsable(False) keeps the license owner out of property grids, so only code sets it. A new
    ''' value reaches the registry only when SaveToRegistry runs.
    ''' </summary>
    <Browsable(False)>
    Public Property LicenseOwner() As String
        Get
            Return mLicenseOwner
        End Get
        Set(ByVal value As String)
            mLicenseOwner = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the grid like LicenseOwner. The key is held in memory until SaveToRegistry
    ''' writes it under the same registry path it was read from.
    ''' </summary>
    <Browsable(False)>
    Public Property LicenseKey() As String
        Get
            Return mLicenseKey
        End Get
        Set(ByVal value As String)
            mLicenseKey = value
        End Set
    End Property

    ' Help filename, will be resolved relative to the installation folder of the add-in.
    Public ReadOnly Property HelpFileName() As String
        Get
            ' Read-only, and the stored name is expanded on every read. Because there is no
            ' setter, InsertPathMacros never runs for this value here.
            Return ExpandPathMacros(GeneralSettings.HelpFileName)
        End Get
    End Property

    ''' <summary>
    ''' Shared pattern for every template and file-name property in this class: the setter stores
    ''' InsertPathMacros(value) in the holder, and the getter returns ExpandPathMacros of the stored
    ''' text. Editing therefore always stores the macro form, and every read yields the expanded
    ''' form. No conversion happens anywhere else in this class.
    ''' </summary>
    Public Property PdbTemplate() As String
        Get
            Return ExpandPathMacros(GeneralSettings.PdbTemplate)
        End Get
        Set(ByVal Value As String)
            GeneralSettings.PdbTemplate = InsertPathMacros(Value)
        End Set
    End Property

    ''' <summary>
    ''' Same conversion pattern as PdbTemplate, and also stored in GeneralSettings rather than in
    ''' one of the project-type holders.
    ''' </summary>
    Public Property SdfTemplate() As String
        Get
            Return ExpandPathMacros(GeneralSettings.SdfTemplate)
        End Get
        Set(ByVal Value As String)
            GeneralSettings.SdfTemplate = InsertPathMacros(Value)
        End Set
    End Property

    ' -------------------------------------------------------------------------------
    ' WindowsForms
    '
    ' Templates for source code generation
    ' -------------------------------------------------------------------------------

    Public Property VBMlStringTemplate() As String
        Get
            ' The Windows Forms templates for VB and C# are kept in WindowsFormsSettings, one
            ' value per language and per template kind. A change to the VB template does not
            ' affect the C# one.
            Return ExpandPathMacros(WindowsFormsSettings.VBMlStringTemplate)
        End Get
        Set(ByVal Value As String)
            WindowsFormsSettings.VBMlStringTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property VBLangSelectTemplate() As String
        Get
            Return ExpandPathMacros(WindowsFormsSettings.VBLangSelectTemplate)
        End Get
        Set(ByVal Value As String)
            WindowsFormsSettings.VBLangSelectTemplate = InsertPathMacros(Value)
        End Set
    End Property


    Public Property CSMlStringTemplate() As String
        Get
            Return ExpandPathMacros(WindowsFormsSettings.CSMlStringTemplate)
        End Get
        Set(ByVal Value As String)
            WindowsFormsSettings.CSMlStringTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property CSLangSelectTemplate() As String
        Get
            Return ExpandPathMacros(WindowsFormsSettings.CSLangSelectTemplate)
        End Get
        Set(ByVal Value As String)
            WindowsFormsSettings.CSLangSelectTemplate = InsertPathMacros(Value)
        End Set
    End Property


    ' VC++

    Public Property CPPMlStringTemplate_cpp() As String
        Get
            ' Each managed C++ template is split per file (.cpp and .h, plus a .resx for the
            ' language selector), and each file is stored as its own WindowsFormsSettings value.
            ' Changing one file of a pair leaves the other untouched.
            Return ExpandPathMacros(WindowsFormsSettings.CPPMlStringTemplate_cpp)
        End Get
        Set(ByVal Value As String)
            WindowsFormsSettings.CPPMlStringTemplate_cpp = InsertPathMacros(Value)
        End Set
    End Property

    Public Property CPPMlStringTemplate_h() As String
        Get
            Return ExpandPathMacros(WindowsFormsSettings.CPPMlStringTemplate_h)
        End Get
        Set(ByVal Value As String)
            WindowsFormsSettings.CPPMlStringTemplate_h = InsertPathMacros(Value)
        End Set
    End Property

    Public Property CPPLangSelectTemplate_cpp() As String
        Get
            Return ExpandPathMacros(WindowsFormsSettings.CPPLangSelectTemplate_cpp)
        End Get
        Set(ByVal Value As String)
            WindowsFormsSettings.CPPLangSelectTemplate_cpp = InsertPathMacros(Value)
        End Set
    End Property

    Public Property CPPLangSelectTemplate_h() As String
        Get
            Return ExpandPathMacros(WindowsFormsSettings.CPPLangSelectTemplate_h)
        End Get
        Set(ByVal Value As String)
            WindowsFormsSettings.CPPLangSelectTemplate_h = InsertPathMacros(Value)
        End Set
    End Property

    Public Property CPPLangSelectTemplate_resx() As String
        Get
            Return ExpandPathMacros(WindowsFormsSettings.CPPLangSelectTemplate_resx)
        End Get
        Set(ByVal Value As String)
            WindowsFormsSettings.CPPLangSelectTemplate_resx = InsertPathMacros(Value)
        End Set
    End Property

    ' unmanaged code
    Public Property Unmanaged_MlString_cpp() As String
        Get
            ' The unmanaged C++ templates are stored in CppMfcSettings rather than
            ' WindowsFormsSettings. They go through the same path-macro conversion as the managed
            ' ones.
            Return ExpandPathMacros(CppMfcSettings.Unmanaged_MlString_cpp)
        End Get
        Set(ByVal Value As String)
            CppMfcSettings.Unmanaged_MlString_cpp = InsertPathMacros(Value)
        End Set
    End Property

    Public Property Unmanaged_MlString_h() As String
        Get
            Return ExpandPathMacros(CppMfcSettings.Unmanaged_MlString_h)
        End Get
        Set(ByVal Value As String)
            CppMfcSettings.Unmanaged_MlString_h = InsertPathMacros(Value)
        End Set
    End Property

    Public Property Unmanaged_SatelliteDll_prj() As String
        Get
            Return ExpandPathMacros(CppMfcSettings.Unmanaged_SatelliteDll_prj)
        End Get
        Set(ByVal Value As String)
            CppMfcSettings.Unmanaged_SatelliteDll_prj = InsertPathMacros(Value)
        End Set
    End Property

    Public Property Unmanaged_SelectTemplate_cpp() As String
        Get
            Return ExpandPathMacros(CppMfcSettings.Unmanaged_SelectTemplate_cpp)
        End Get
        Set(ByVal Value As String)
            CppMfcSettings.Unmanaged_SelectTemplate_cpp = InsertPathMacros(Value)
        End Set
    End Property

    Public Property Unmanaged_SelectTemplate_h() As String
        Get
            Return ExpandPathMacros(CppMfcSettings.Unmanaged_SelectTemplate_h)
        End Get
        Set(ByVal Value As String)
            CppMfcSettings.Unmanaged_SelectTemplate_h = InsertPathMacros(Value)
        End Set
    End Property

    Public Property Unmanaged_SelectTemplate_ini() As String
        Get
            Return ExpandPathMacros(CppMfcSettings.Unmanaged_SelectTemplate_ini)
        End Get
        Set(ByVal Value As String)
            CppMfcSettings.Unmanaged_SelectTemplate_ini = InsertPathMacros(Value)
        End Set
    End Property

    ' SmartDevice / Compact Framework

    Public Property SD_VBMlStringTemplate() As String
        Get
            ' The Compact Framework templates live in SmartDeviceSettings. The SD_ prefix keeps
            ' their names apart from the Windows Forms properties that otherwise have the same
            ' names.
            Return ExpandPathMacros(SmartDeviceSettings.SD_VBMlStringTemplate)
        End Get
        Set(ByVal Value As String)
            SmartDeviceSettings.SD_VBMlStringTemplate = InsertPathMacros(Value)
        End Set
    End Property


    Public Property SD_VBLangSelectTemplate() As String
        Get
            Return ExpandPathMacros(SmartDeviceSettings.SD_VBLangSelectTemplate)
        End Get
        Set(ByVal Value As String)
            SmartDeviceSettings.SD_VBLangSelectTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property SD_CSMlStringTemplate() As String
        Get
            Return ExpandPathMacros(SmartDeviceSettings.SD_CSMlStringTemplate)
        End Get
        Set(ByVal Value As String)
            SmartDeviceSettings.SD_CSMlStringTemplate = InsertPathMacros(Value)
        End Set
    End Property


    Public Property SD_CSLangSelectTemplate() As String
        Get
            Return ExpandPathMacros(SmartDeviceSettings.SD_CSLangSelectTemplate)
        End Get
        Set(ByVal Value As String)
            SmartDeviceSettings.SD_CSLangSelectTemplate = InsertPathMacros(Value)
        End Set
    End Property

    ' WebProject

    Public Property Web_VBMlStringTemplate() As String
        Get
            ' Web projects keep separate Web_ and WebApp_ variants of the string template for each
            ' language, all stored in WebProjectSettings with the usual macro conversion.
            Return ExpandPathMacros(WebProjectSettings.Web_VBMlStringTemplate)
        End Get
        Set(ByVal Value As String)
            WebProjectSettings.Web_VBMlStringTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property WebApp_VBMlStringTemplate() As String
        Get
            Return ExpandPathMacros(WebProjectSettings.WebApp_VBMlStringTemplate)
        End Get
        Set(ByVal Value As String)
            WebProjectSettings.WebApp_VBMlStringTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property Web_VBLangSelectTemplate() As String
        Get
            Return ExpandPathMacros(WebProjectSettings.Web_VBLangSelectTemplate)
        End Get
        Set(ByVal Value As String)
            WebProjectSettings.Web_VBLangSelectTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property Web_CSMlStringTemplate() As String
        Get
            Return ExpandPathMacros(WebProjectSettings.Web_CSMlStringTemplate)
        End Get
        Set(ByVal Value As String)
            WebProjectSettings.Web_CSMlStringTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property WebApp_CSMlStringTemplate() As String
        Get
            Return ExpandPathMacros(WebProjectSettings.WebApp_CSMlStringTemplate)
        End Get
        Set(ByVal Value As String)
            WebProjectSettings.WebApp_CSMlStringTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property Web_CSLangSelectTemplate() As String
        Get
            Return ExpandPathMacros(WebProjectSettings.Web_CSLangSelectTemplate)
        End Get
        Set(ByVal Value As String)
            WebProjectSettings.Web_CSLangSelectTemplate = InsertPathMacros(Value)
        End Set
    End Property

    ' Windows Store App Settings
    Public Property WinStore_CSMlStringTemplate() As String
        Get
            ' The Windows Store templates are stored in WindowsStoreSettings. They include a XAML
            ' language-selector template alongside the VB and C# ones.
            Return ExpandPathMacros(WindowsStoreSettings.WinStore_CSMlStringTemplate)
        End Get
        Set(ByVal Value As String)
            WindowsStoreSettings.WinStore_CSMlStringTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property WinStore_VBMlStringTemplate() As String
        Get
            Return ExpandPathMacros(WindowsStoreSettings.WinStore_VBMlStringTemplate)
        End Get
        Set(ByVal Value As String)
            WindowsStoreSettings.WinStore_VBMlStringTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property WinStore_CSMLRuntimeTemplate() As String
        Get
            Return ExpandPathMacros(WindowsStoreSettings.WinStore_CSMLRuntimeTemplate)
        End Get
        Set(ByVal Value As String)
            WindowsStoreSettings.WinStore_CSMLRuntimeTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property WinStore_VBMLRuntimeTemplate() As String
        Get
            Return ExpandPathMacros(WindowsStoreSettings.WinStore_VBMLRuntimeTemplate)
        End Get
        Set(ByVal Value As String)
            WindowsStoreSettings.WinStore_VBMLRuntimeTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property WinStore_XamlLangSelectTemplate() As String
        Get
            Return ExpandPathMacros(WindowsStoreSettings.WinStore_XamlLangSelectTemplate)
        End Get
        Set(ByVal Value As String)
            WindowsStoreSettings.WinStore_XamlLangSelectTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property WinStore_VbLangSelectTemplate() As String
        Get
            Return ExpandPathMacros(WindowsStoreSettings.WinStore_VbLangSelectTemplate)
        End Get
        Set(ByVal Value As String)
            WindowsStoreSettings.WinStore_VbLangSelectTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property WinStore_CsLangSelectTemplate() As String
        Get
            Return ExpandPathMacros(WindowsStoreSettings.WinStore_CsLangSelectTemplate)
        End Get
        Set(ByVal Value As String)
            WindowsStoreSettings.WinStore_CsLangSelectTemplate = InsertPathMacros(Value)
        End Set
    End Property

    ''' <summary>
    ''' Plain pass-throughs like this one read and write the holder directly, with no path
    ''' conversion and no save. A change persists only when GeneralSettings.SaveSettingsToStorage
    ''' later runs, for example from SaveToRegistry.
    ''' </summary>
    Public Property ShowSelectDialog() As Boolean
        Get
            Return GeneralSettings.ShowSelectDialog
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ShowSelectDialog = Value
        End Set
    End Property

    Public Property ShowRescanDialog() As Boolean
        Get
            Return GeneralSettings.ShowRescanDialog
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ShowRescanDialog = Value
        End Set
    End Property

    Public Property ShowReselectedDialog() As Boolean
        Get
            Return GeneralSettings.ShowReselectedDialog
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ShowReselectedDialog = Value
        End Set
    End Property


    Public Property ShowCommentColumn() As Boolean
        Get
            Return GeneralSettings.ShowCommentColumn
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ShowCommentColumn = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed with the LeftOrRight enum nested at the end of this class. The grid shows its two
    ''' members through EnumDescConverter and their ml_Description texts.
    ''' </summary>
    Public Property CommentInLastColumn() As LeftOrRight
        Get
            Return GeneralSettings.CommentInLastColumn
        End Get
        Set(ByVal Value As LeftOrRight)
            GeneralSettings.CommentInLastColumn = Value
        End Set
    End Property

    Public Property ShowDetailedProgress() As Boolean
        Get
            Return GeneralSettings.ShowDetailedProgress
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ShowDetailedProgress = Value
        End Set
    End Property

    Public Property ShowDebugMessages() As Boolean
        Get
            Return GeneralSettings.ShowDebugMessages
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ShowDebugMessages = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike most setters, this one saves GeneralSettings immediately, so a UI culture change is
    ''' stored even if SaveToRegistry is never called. It is hidden from the grid, so only code
    ''' changes it.
    ''' </summary>
    <Browsable(False)>
    Public Property UiCulture() As System.Globalization.CultureInfo
        Get
            Return GeneralSettings.UiCulture
        End Get
        Set(ByVal Value As System.Globalization.CultureInfo)
            GeneralSettings.UiCulture = Value
            GeneralSettings.SaveSettingsToStorage()
        End Set
    End Property

    ''' <summary>
    ''' Addresses the holder through its namespace-qualified name and saves at once, like UiCulture.
    ''' The value is one of the three enumStartupMode members nested in this class.
    ''' </summary>
    <Browsable(False)>
    Public Property UiLanguageMode() As clsAddInSettings.enumStartupMode
        Get
            Return MultiLang.GeneralSettings.UiLanguageMode
        End Get
        Set(ByVal Value As clsAddInSettings.enumStartupMode)
            MultiLang.GeneralSettings.UiLanguageMode = Value
            MultiLang.GeneralSettings.SaveSettingsToStorage()
        End Set
    End Property

    ''' <summary>
    ''' The runtime templates are declared here, apart from the other Windows Forms templates, but
    ''' they still use WindowsFormsSettings and the same macro conversion.
    ''' </summary>
    Public Property VBMLRuntimeTemplate() As String
        Get
            Return ExpandPathMacros(WindowsFormsSettings.VBMLRuntimeTemplate)
        End Get
        Set(ByVal Value As String)
            WindowsFormsSettings.VBMLRuntimeTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property CSMLRuntimeTemplate() As String
        Get
            Return ExpandPathMacros(WindowsFormsSettings.CSMLRuntimeTemplate)
        End Get
        Set(ByVal Value As String)
            WindowsFormsSettings.CSMLRuntimeTemplate = InsertPathMacros(Value)
        End Set
    End Property

    ''' <summary>
    ''' A plain Boolean kept in WindowsFormsSettings, so it goes through no path conversion.
    ''' </summary>
    Public Property RefreshLocalization() As Boolean
        Get
            Return WindowsFormsSettings.RefreshLocalization
        End Get
        Set(ByVal Value As Boolean)
            WindowsFormsSettings.RefreshLocalization = Value
        End Set
    End Property

    ''' <summary>
    ''' The Excel template is a path and is converted like the code templates, but it belongs to
    ''' GeneralSettings.
    ''' </summary>
    Public Property ExcelTemplate() As String
        Get
            Return ExpandPathMacros(GeneralSettings.ExcelTemplate)
        End Get
        Set(ByVal Value As String)
            GeneralSettings.ExcelTemplate = InsertPathMacros(Value)
        End Set
    End Property

    ''' <summary>
    ''' The translation memory options below are forwarded to TranslationMemorySettings. Only the
    ''' file-name properties among them go through the path-macro helpers.
    ''' </summary>
    Public Property GlobalDBAlwaysScan() As Boolean
        Get
            Return TranslationMemorySettings.GlobalDBAlwaysScan
        End Get
        Set(ByVal Value As Boolean)
            TranslationMemorySettings.GlobalDBAlwaysScan = Value
        End Set
    End Property

    Public Property GlobalDBStoreAll() As Boolean
        Get
            Return TranslationMemorySettings.GlobalDBStoreAll
        End Get
        Set(ByVal Value As Boolean)
            TranslationMemorySettings.GlobalDBStoreAll = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed with enumGbdConnectionMode. That enum also holds the hidden alias DefaultMode, which
    ''' has the same value as SQLServerCompact.
    ''' </summary>
    Public Property GlobalDBConnectionMode() As enumGbdConnectionMode
        Get
            Return TranslationMemorySettings.GlobalDBConnectionMode
        End Get
        Set(ByVal Value As enumGbdConnectionMode)
            TranslationMemorySettings.GlobalDBConnectionMode = Value
        End Set
    End Property


    Public Property GlobalDBAccessFileName() As String
        Get
            Return ExpandPathMacros(TranslationMemorySettings.GlobalDBAccessFileName)
        End Get
        Set(ByVal Value As String)
            TranslationMemorySettings.GlobalDBAccessFileName = InsertPathMacros(Value)
        End Set
    End Property

    ''' <summary>
    ''' Unlike the database file names around it, the connection string is passed through unchanged.
    ''' It is never run through InsertPathMacros or ExpandPathMacros, so any text that looks like a
    ''' path macro stays literal.
    ''' </summary>
    Public Property GlobalDBConnectString() As String
        Get
            Return TranslationMemorySettings.GlobalDBConnectString
        End Get
        Set(ByVal Value As String)
            TranslationMemorySettings.GlobalDBConnectString = Value
        End Set
    End Property

    Public Property GlobalDBSQLCompactFileName() As String
        Get
            Return ExpandPathMacros(TranslationMemorySettings.GlobalDBSQLCompactFileName)
        End Get
        Set(ByVal Value As String)
            TranslationMemorySettings.GlobalDBSQLCompactFileName = InsertPathMacros(Value)
        End Set
    End Property

    Public Property GlobalDBSQLiteFileName() As String
        Get
            Return ExpandPathMacros(TranslationMemorySettings.GlobalDBSQLiteFileName)
        End Get
        Set(ByVal Value As String)
            TranslationMemorySettings.GlobalDBSQLiteFileName = InsertPathMacros(Value)
        End Set
    End Property

    Public Property ExportWithResourceFallback() As Boolean
        Get
            Return GeneralSettings.ExportWithResourceFallback
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ExportWithResourceFallback = Value
        End Set
    End Property


    Public Property ImportSetStatusOfAllTexts() As Boolean
        Get
            Return GeneralSettings.ImportSetStatusOfAllTexts
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ImportSetStatusOfAllTexts = Value
        End Set
    End Property


    ''' <summary>
    ''' DefaultValue(True) only tells designers and property grids what the default is, which they
    ''' use for reset and bold display. It does not set GeneralSettings.WrapText. The setter saves
    ''' GeneralSettings immediately.
    ''' </summary>
    <Browsable(False)>
    <DefaultValue(True)>
    Public Property WrapText() As Boolean
        Get
            Return GeneralSettings.WrapText
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.WrapText = Value
            GeneralSettings.SaveSettingsToStorage()
        End Set
    End Property

    ''' <summary>
    ''' Typed with DisplayEscapeSequences, whose two members choose between showing escape sequences
    ''' and showing formatted text.
    ''' </summary>
    Public Property ShowEscapeSequences() As DisplayEscapeSequences
        Get
            Return GeneralSettings.ShowEscapeSequences
        End Get
        Set(ByVal Value As DisplayEscapeSequences)
            GeneralSettings.ShowEscapeSequences = Value
        End Set
    End Property

    Public Property TranslationStatusColours() As Boolean
        Get
            Return GeneralSettings.TranslationStatusColours
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.TranslationStatusColours = Value
        End Set
    End Property

    Public Property TranslationStatusTooltips() As Boolean
        Get
            Return GeneralSettings.TranslationStatusTooltips
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.TranslationStatusTooltips = Value
        End Set
    End Property

    Public Property ShowSelectedLine() As Boolean
        Get
            Return GeneralSettings.ShowSelectedLine
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ShowSelectedLine = Value
        End Set
    End Property

    Public Property ShowSelectedControl() As Boolean
        Get
            Return GeneralSettings.ShowSelectedControl
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ShowSelectedControl = Value
        End Set
    End Property


    ''' <summary>
    ''' Web-only options are stored in WebProjectSettings, not GeneralSettings, so saving
    ''' GeneralSettings alone does not cover them.
    ''' </summary>
    Public Property WebShowAllProperties() As Boolean
        Get
            Return WebProjectSettings.WebShowAllProperties
        End Get
        Set(ByVal Value As Boolean)
            WebProjectSettings.WebShowAllProperties = Value
        End Set
    End Property

    Public Property WebScanCodeInAspFiles() As Boolean
        Get
            Return WebProjectSettings.WebScanCodeInAspFiles
        End Get
        Set(ByVal Value As Boolean)
            WebProjectSettings.WebScanCodeInAspFiles = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter parameter has no ByVal keyword, but VB passes parameters ByVal by default, so it
    ''' behaves like the other setters.
    ''' </summary>
    Public Property ScanLocalResources() As Boolean
        Get
            Return GeneralSettings.ScanLocalResources
        End Get
        Set(value As Boolean)
            GeneralSettings.ScanLocalResources = value
        End Set
    End Property

    Public Property HideIgnoredModules() As Boolean
        Get
            Return GeneralSettings.HideIgnoredModules
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.HideIgnoredModules = Value
        End Set
    End Property

    Public Property UseNamedResources() As Boolean
        Get
            Return GeneralSettings.UseNamedResources
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.UseNamedResources = Value
        End Set
    End Property

    Public Property CppCliAsManagedCode() As Boolean
        Get
            Return GeneralSettings.CppCliAsManagedCode
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.CppCliAsManagedCode = Value
        End Set
    End Property

    Public Property DefaultOriginalLanguage() As System.Globalization.CultureInfo
        Get
            Return GeneralSettings.DefaultOriginalLanguage
        End Get
        Set(ByVal value As System.Globalization.CultureInfo)
            GeneralSettings.DefaultOriginalLanguage = value
        End Set
    End Property


    ''' <summary>
    ''' Typed with PlainHtmlLocalization, which has two choices: an ASP Literal control with a local
    ''' resource string, or an inline expression with a global resource string.
    ''' </summary>
    Public Property HtmlLocalization() As PlainHtmlLocalization
        Get
            Return GeneralSettings.HtmlLocalization
        End Get
        Set(ByVal Value As PlainHtmlLocalization)
            GeneralSettings.HtmlLocalization = Value
        End Set
    End Property

    Public Property AspCoreLocalization() As Boolean
        Get
            Return GeneralSettings.AspCoreLocalization
        End Get
        Set(ByVal value As Boolean)
            GeneralSettings.AspCoreLocalization = value
        End Set
    End Property

    ''' <summary>
    ''' The two translator flags are independent. Nothing in this class stops both from being on at
    ''' once.
    ''' </summary>
    Public Property UseMicrosoftTranslator() As Boolean
        Get
            Return GeneralSettings.UseMicrosoftTranslator
        End Get
        Set(ByVal value As Boolean)
            GeneralSettings.UseMicrosoftTranslator = value
        End Set
    End Property

    Public Property UseGoogleTranslator() As Boolean
        Get
            Return GeneralSettings.UseGoogleTranslator
        End Get
        Set(ByVal value As Boolean)
            GeneralSettings.UseGoogleTranslator = value
        End Set
    End Property


    ' WPF

    Public Property VBMLWpfTemplate() As String
        Get
            ' The WPF templates, including the language-extension and XAML/VB/C# language-selector
            ' templates, are stored in WPFProjectSettings with the usual macro conversion.
            Return ExpandPathMacros(WPFProjectSettings.VBMLWpfTemplate)
        End Get
        Set(ByVal Value As String)
            WPFProjectSettings.VBMLWpfTemplate = InsertPathMacros(Value)
        End Set
    End Property


    Public Property CSMLWpfTemplate() As String
        Get
            Return ExpandPathMacros(WPFProjectSettings.CSMLWpfTemplate)
        End Get
        Set(ByVal Value As String)
            WPFProjectSettings.CSMLWpfTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property VBLangExtensionTemplate() As String
        Get
            Return ExpandPathMacros(WPFProjectSettings.VBLangExtensionTemplate)
        End Get
        Set(ByVal Value As String)
            WPFProjectSettings.VBLangExtensionTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property CSLangExtensionTemplate() As String
        Get
            Return ExpandPathMacros(WPFProjectSettings.CSLangExtensionTemplate)
        End Get
        Set(ByVal Value As String)
            WPFProjectSettings.CSLangExtensionTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property WpfXamlLangSelectTemplate() As String
        Get
            Return ExpandPathMacros(WPFProjectSettings.WpfXamlLangSelectTemplate)
        End Get
        Set(ByVal Value As String)
            WPFProjectSettings.WpfXamlLangSelectTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property WpfVbLangSelectTemplate() As String
        Get
            Return ExpandPathMacros(WPFProjectSettings.WpfVbLangSelectTemplate)
        End Get
        Set(ByVal Value As String)
            WPFProjectSettings.WpfVbLangSelectTemplate = InsertPathMacros(Value)
        End Set
    End Property

    Public Property WpfCsLangSelectTemplate() As String
        Get
            Return ExpandPathMacros(WPFProjectSettings.WpfCsLangSelectTemplate)
        End Get
        Set(ByVal Value As String)
            WPFProjectSettings.WpfCsLangSelectTemplate = InsertPathMacros(Value)
        End Set
    End Property


    ''' <summary>
    ''' Typed with enumUpdateControlsMode, whose three members are declared near the end of this
    ''' class with numeric values 0, 1 and 2.
    ''' </summary>
    Public Property UpdateControlsMode() As enumUpdateControlsMode
        Get
            Return GeneralSettings.UpdateControlsMode
        End Get
        Set(ByVal Value As enumUpdateControlsMode)
            GeneralSettings.UpdateControlsMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Because it is nested here, other code refers to it as clsAddInSettings.enumStartupMode, as
    ''' UiLanguageMode does. Its members number 0, 1 and 2 in declaration order. It carries no
    ''' TypeConverter, so any display would show the raw member names.
    ''' </summary>
    Public Enum enumStartupMode
        UseDefaultCulture
        UseSavedCulture
        ShowDialog
    End Enum

    ' Export

    <Browsable(False)>
    <DefaultValue(False)>
    Public Property ExcelExportByStatus() As Boolean
        Get
            ' All of the Excel export filter flags are hidden from the grid. Their DefaultValue
            ' attributes mark every status as on by default except ExcelExportByStatus and
            ' ExcelExportStatusExcelImp. These attributes only inform reset in a grid; the actual
            ' values come from GeneralSettings.
            Return GeneralSettings.ExcelExportByStatus
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ExcelExportByStatus = Value
        End Set
    End Property

    <Browsable(False)>
    <DefaultValue(True)>
    Public Property ExcelExportStatusMissing() As Boolean
        Get
            Return GeneralSettings.ExcelExportStatusMissing
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ExcelExportStatusMissing = Value
        End Set
    End Property

    <Browsable(False)>
    <DefaultValue(True)>
    Public Property ExcelExportStatusOriginal() As Boolean
        Get
            Return GeneralSettings.ExcelExportStatusOriginal
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ExcelExportStatusOriginal = Value
        End Set
    End Property

    <Browsable(False)>
    <DefaultValue(True)>
    Public Property ExcelExportStatusEdited() As Boolean
        Get
            Return GeneralSettings.ExcelExportStatusEdited
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ExcelExportStatusEdited = Value
        End Set
    End Property

    <Browsable(False)>
    <DefaultValue(True)>
    Public Property ExcelExportStatusGlobalDB() As Boolean
        Get
            Return GeneralSettings.ExcelExportStatusGlobalDB
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ExcelExportStatusGlobalDB = Value
        End Set
    End Property

    <Browsable(False)>
    <DefaultValue(False)>
    Public Property ExcelExportStatusExcelImp() As Boolean
        Get
            Return GeneralSettings.ExcelExportStatusExcelImp
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ExcelExportStatusExcelImp = Value
        End Set
    End Property

    <Browsable(False)>
    <DefaultValue(True)>
    Public Property ExcelExportStatusOnline() As Boolean
        Get
            Return GeneralSettings.ExcelExportStatusOnline
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ExcelExportStatusOnline = Value
        End Set
    End Property

    <Browsable(False)>
    <DefaultValue(True)>
    Public Property ExcelExportStatusImported() As Boolean
        Get
            Return GeneralSettings.ExcelExportStatusImported
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ExcelExportStatusImported = Value
        End Set
    End Property

    <Browsable(False)>
    <DefaultValue(True)>
    Public Property ExcelExportStatusOutOfDate() As Boolean
        Get
            Return GeneralSettings.ExcelExportStatusOutOfDate
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.ExcelExportStatusOutOfDate = Value
        End Set
    End Property


    ''' <summary>
    ''' Although this is a directory, it is stored and returned as is. Unlike the template paths, it
    ''' is not converted through the path-macro helpers.
    ''' </summary>
    <Browsable(False)>
    Public Property ExcelRecentDirectory() As String
        Get
            Return GeneralSettings.ExcelRecentDirectory
        End Get
        Set(ByVal Value As String)
            GeneralSettings.ExcelRecentDirectory = Value
        End Set
    End Property


    ''' <summary>
    ''' Saves GeneralSettings immediately, like WrapText and UiCulture, so toggling hidden
    ''' properties in the grid persists at once.
    ''' </summary>
    <Browsable(False)>
    <DefaultValue(False)>
    Public Property ShowHiddenProperties() As Boolean
        Get
            Return GeneralSettings.ShowHiddenProperties
        End Get
        Set(ByVal value As Boolean)
            GeneralSettings.ShowHiddenProperties = value
            GeneralSettings.SaveSettingsToStorage()
        End Set
    End Property


    '
    ' Default project storage, overridden by project
    ' 

    Public Property DefaultProjectStorage() As enumProjectStorage
        Get
            Return GeneralSettings.DefaultProjectStorage
        End Get
        Set(ByVal Value As enumProjectStorage)
            GeneralSettings.DefaultProjectStorage = Value
        End Set
    End Property

    Public Property CacheAdditionalInformation() As Boolean
        Get
            Return GeneralSettings.CacheAdditionalInformation
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettings.CacheAdditionalInformation = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed with enumColourConfig. The eight colour properties below are stored independently of
    ''' this choice, and setting one of them does not change ColourConfig.
    ''' </summary>
    Public Property ColourConfig() As enumColourConfig
        Get
            Return GeneralSettings.ColourConfig
        End Get
        Set(ByVal Value As enumColourConfig)
            GeneralSettings.ColourConfig = Value
        End Set
    End Property

    ''' <summary>
    ''' System.Drawing.Color is a structure, so each getter returns a value. Changing a returned
    ''' Color does not alter the stored setting; only assigning through the setter does.
    ''' </summary>
    Public Property PlainTextForeground As System.Drawing.Color
        Get
            Return GeneralSettings.PlainTextForeground
        End Get
        Set(ByVal value As System.Drawing.Color)
            GeneralSettings.PlainTextForeground = value
        End Set
    End Property

    Public Property PlainTextBackground As System.Drawing.Color
        Get
            Return GeneralSettings.PlainTextBackground
        End Get
        Set(ByVal value As System.Drawing.Color)
            GeneralSettings.PlainTextBackground = value
        End Set
    End Property

    Public Property SelectedTextForeground As System.Drawing.Color
        Get
            Return GeneralSettings.SelectedTextForeground
        End Get
        Set(ByVal value As System.Drawing.Color)
            GeneralSettings.SelectedTextForeground = value
        End Set
    End Property

    Public Property SelectedTextBackground As System.Drawing.Color
        Get
            Return GeneralSettings.SelectedTextBackground
        End Get
        Set(ByVal value As System.Drawing.Color)
            GeneralSettings.SelectedTextBackground = value
        End Set
    End Property

    Public Property FallbackForeground As System.Drawing.Color
        Get
            Return GeneralSettings.FallbackForeground
        End Get
        Set(ByVal value As System.Drawing.Color)
            GeneralSettings.FallbackForeground = value
        End Set
    End Property

    Public Property FallbackBackground As System.Drawing.Color
        Get
            Return GeneralSettings.FallbackBackground
        End Get
        Set(ByVal value As System.Drawing.Color)
            GeneralSettings.FallbackBackground = value
        End Set
    End Property

    Public Property NotSelectedForeground As System.Drawing.Color
        Get
            Return GeneralSettings.NotSelectedForeground
        End Get
        Set(ByVal value As System.Drawing.Color)
            GeneralSettings.NotSelectedForeground = value
        End Set
    End Property

    Public Property NotSelectedBackground As System.Drawing.Color
        Get
            Return GeneralSettings.NotSelectedBackground
        End Get
        Set(ByVal value As System.Drawing.Color)
            GeneralSettings.NotSelectedBackground = value
        End Set
    End Property

    ''' <summary>
    ''' This enum uses plain Description attributes rather than ml_Description, so it has no entry
    ''' in Dummy_For_Localization. It has no access modifier, which in VB makes a type nested in a
    ''' class Public. No property in this class uses it.
    ''' </summary>
    <TypeConverter(GetType(EnumDescConverter))> Enum ExportPathMode
        <System.ComponentModel.Description("Use recent directory")> UseRecentDirectory
        <System.ComponentModel.Description("Use project directory")> UseProjectDirectory
    End Enum

    ''' <summary>
    ''' Exposes the same relative path that the load and save methods use, so other code can open
    ''' the same key under HKEY_CURRENT_USER. It is hidden from the grid.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property RegKeySettings() As String
        Get
            Return RegKeyCommon
        End Get
    End Property

    ''' <summary>
    ''' Typed with enumHideInSourceCode, which is not declared in this class, and forwarded to
    ''' GeneralSettings without conversion.
    ''' </summary>
    Public Property HideInSourceCode() As enumHideInSourceCode
        Get
            Return GeneralSettings.HideInSourceCode
        End Get
        Set(ByVal value As enumHideInSourceCode)
            GeneralSettings.HideInSourceCode = value
        End Set
    End Property

#Region " Store settings in registry "

    ''' <summary>
    ''' Writes the two license values, then asks GeneralSettings to save itself; no other settings
    ''' holder is saved here. CreateSubKey opens the key, or creates it when it is missing. Because
    ''' the license values are written first, an exception there skips the GeneralSettings save. If
    ''' either field is Nothing, for example after a failed load, RegistryKey.SetValue throws
    ''' ArgumentNullException and takes that same path. Errors are shown in a dialog and not
    ''' rethrown, so the caller gets no signal that saving failed.
    ''' </summary>
    Public Sub SaveToRegistry()
        Try
            Dim regKey As RegistryKey

            regKey = Registry.CurrentUser.CreateSubKey(RegKeyCommon)
            regKey.SetValue("LicenseKey", mLicenseKey)
            regKey.SetValue("LicenseOwner", mLicenseOwner)

            GeneralSettings.SaveSettingsToStorage()


        Catch ex As Exception
            ' Using disposes the error form once ShowError returns. The same pattern appears in
            ' LoadFromRegistry.
            Using frmError As New frmError
                frmError.ShowError(ex, "Error storing Multi-Language settings to registry")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Reads the two license values. GetValue returns the supplied empty-string default when a
    ''' value is absent, so a first-time user gets empty strings rather than Nothing. CreateSubKey
    ''' is used even for reading, so the key exists after the first load. GetValue returns Object,
    ''' and the assignment converts it to String implicitly, which compiles only with Option Strict
    ''' off. On an exception, any field not yet assigned keeps its earlier value, and the error is
    ''' shown, not thrown.
    ''' </summary>
    Public Sub LoadFromRegistry()
        Try
            Dim regKey As RegistryKey

            regKey = Registry.CurrentUser.CreateSubKey(RegKeyCommon)

            mLicenseKey = regKey.GetValue("LicenseKey", "")
            mLicenseOwner = regKey.GetValue("LicenseOwner", "")


        Catch ex As Exception
            Using frmError As New frmError
                frmError.ShowError(ex, "Error reading Multi-Language settings from registry")
            End Using
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Each ml_string call repeats an id and text that also appears in an ml_Description attribute
    ''' on the enums below. For example, ids 2136 to 2138 match enumUpdateControlsMode, and 1089,
    ''' 1799 and 3650 match enumGbdConnectionMode. When editing either place, keep each id and text
    ''' identical in both. Members with plain Description attributes, such as SQLServerCompact and
    ''' ExportPathMode, have no entry here.
    ''' </summary>
    Private Sub Dummy_For_Localization()
        ' Necessary, because enums are ignored for localization
        ml_string(1089, "Access Database")
        ml_string(1799, "Connection string")
        ml_string(3650, "SQLite Database")

        ml_string(2136, "EXPLICIT initialisation of all properties from GLOBAL resources")
        ml_string(2137, "EXPLICIT initialisation of all properties from LOCAL resources")
        ml_string(2138, "IMPLICIT initialisation of properties from LOCAL resources using the ApplyResources function")


        ml_string(1735, "Left hand side")
        ml_string(1736, "Right hand side")

        ml_string(1737, "Show escape sequences")
        ml_string(1425, "Show formatted text")


        ml_string(1882, "Use ASP Literal control with local resource string")
        ml_string(1881, "Use <%= %> with global resource string")

        ml_string(2141, "Use default colours")
        ml_string(2142, "Use visual studio text-editor colours")
        ml_string(2143, "Use custom colours")

    End Sub



    ''' <summary>
    ''' The members take the values 0, 1 and 2 in declaration order. EnumDescConverter shows them in
    ''' the grid using the ml_Description texts.
    ''' </summary>
    <TypeConverter(GetType(EnumDescConverter))> Public Enum enumUpdateControlsMode
        <ml_Description(2136, "EXPLICIT initialisation of all properties from GLOBAL resources")> ExplicitGlobal
        <ml_Description(2137, "EXPLICIT initialisation of all properties from LOCAL resources")> ExplicitLocal
        <ml_Description(2138, "IMPLICIT initialisation of properties from LOCAL resources using the ApplyResources function")> ImplicitLocal
    End Enum

    ''' <summary>
    ''' The members number 0 to 3 in declaration order: Access, ConnectionString, SQLServerCompact,
    ''' SQLite. DefaultMode is defined as SQLServerCompact, so both have the value 2, and any
    ''' comparison with DefaultMode matches SQLServerCompact. Browsable(False) hides the alias so
    ''' only four entries are offered. SQLServerCompact uses a fixed Description rather than an
    ''' ml_Description.
    ''' </summary>
    <TypeConverter(GetType(EnumDescConverter))> Public Enum enumGbdConnectionMode
        <ml_Description(1089, "Access Database")> Access
        <ml_Description(1799, "Connection string")> ConnectionString
        <System.ComponentModel.Description("SQL Server Compact 3.5")> SQLServerCompact
        <ml_Description(3650, "SQLite Database")> SQLite
        <System.ComponentModel.Browsable(False)> DefaultMode = SQLServerCompact
    End Enum

    ''' <summary>
    ''' Used by CommentInLastColumn. Left is 0 and Right is 1, and the grid shows the texts with ids
    ''' 1735 and 1736.
    ''' </summary>
    <TypeConverter(GetType(EnumDescConverter))> Public Enum LeftOrRight
        <ml_Description(1735, "Left hand side")> Left
        <ml_Description(1736, "Right hand side")> Right
    End Enum

    ''' <summary>
    ''' Used by ShowEscapeSequences. EscapeSequences is 0 and FormattedText is 1.
    ''' </summary>
    <TypeConverter(GetType(EnumDescConverter))> Public Enum DisplayEscapeSequences
        <ml_Description(1737, "Show escape sequences")> EscapeSequences
        <ml_Description(1425, "Show formatted text")> FormattedText
    End Enum

    ''' <summary>
    ''' Used by HtmlLocalization. UseAspLiteral is 0 and UseGlobalResource is 1, and the description
    ''' ids 1882 and 1881 appear in reverse order of the members.
    ''' </summary>
    <TypeConverter(GetType(EnumDescConverter))> Public Enum PlainHtmlLocalization
        <ml_Description(1882, "Use ASP Literal control with local resource string")> UseAspLiteral
        <ml_Description(1881, "Use <%= %> with global resource string")> UseGlobalResource
    End Enum

    ''' <summary>
    ''' Used by ColourConfig, with values 0 to 2 in declaration order. Like ExportPathMode it has no
    ''' access modifier, so as a nested type it is Public.
    ''' </summary>
    <TypeConverter(GetType(EnumDescConverter))> Enum enumColourConfig
        <ml_Description(2141, "Use default colours")> UseDefaults
        <ml_Description(2142, "Use visual studio text-editor colours")> UseTextEditorColours
        <ml_Description(2143, "Use custom colours")> UseCustomColours
    End Enum


End Class
