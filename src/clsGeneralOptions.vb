' Defines four Visual Studio options pages: smart device, translation memory, web projects and
' Windows Forms. The DialogPage base class shows each page's public properties in a property grid
' and persists them. Each page fills its fields in SetDefaultValues, which both the constructor
' and ResetSettings call, so a new page and a reset page hold the same values. Template paths are
' kept in the unexpanded "%MultiLangRoot%" form, and each page raises its own Apply event after
' the base OnApply so subscribers can read the new values. The translation memory page also calls
' OpenGlobalDatabaseConnection on apply, and after loading it may point its database file paths at
' MultilangAppData, copying or creating the files and saving the new paths.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.ComponentModel.Design

#Region "\eq_MultiLang\- General page"

''' <summary>
''' Settings page for the smart device template files: one MlString template and one language
''' selection template each for VB and C#. AutoDual with ComVisible(True) generates a dual COM
''' interface, so the page's public properties can also be reached through COM automation.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual), ComVisible(True)> _
Public Class SmartDeviceOptions
    Inherits Microsoft.VisualStudio.Shell.DialogPage

    ''' <summary>
    ''' These are template paths as stored and shown, still holding the "%MultiLangRoot%" macro
    ''' unless the user edits them; nothing in this class expands them.
    ''' </summary>
    Private mSD_VBMlStringTemplate As String
    Private mSD_VBLangSelectTemplate As String

    ''' <summary>
    ''' These are the C# counterparts of the two VB paths above, pointing at the .cs templates.
    ''' </summary>
    Private mSD_CSMlStringTemplate As String
    Private mSD_CSLangSelectTemplate As String
    ''' <summary>
    ''' The event passes no arguments, so handlers must read the new values back from the
    ''' properties.
    ''' </summary>
    Public Event Apply()

    ''' <summary>
    ''' Defaults are set here so the page already holds them before the base class loads stored
    ''' settings over them.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        SetDefaultValues()
    End Sub

    ''' <summary>
    ''' The base reset runs first and SetDefaultValues second, so the fields end with this class's
    ''' defaults whatever the base reset does.
    ''' </summary>
    Public Overrides Sub ResetSettings()
        MyBase.ResetSettings()
        SetDefaultValues()
    End Sub

    ''' <summary>
    ''' This is the single source of defaults for both the constructor and ResetSettings.
    ''' Path.Combine only joins the parts: "%MultiLangRoot%" and "Templates\SmartDevice\MlString.vb"
    ''' give "%MultiLangRoot%\Templates\SmartDevice\MlString.vb", with the macro left as text.
    ''' </summary>
    Private Sub SetDefaultValues()
        'VB
        mSD_VBMlStringTemplate = IO.Path.Combine("%MultiLangRoot%", "Templates\SmartDevice\MlString.vb")
        mSD_VBLangSelectTemplate = IO.Path.Combine("%MultiLangRoot%", "Templates\SmartDevice\SelectLanguage.vb")

        'CS
        mSD_CSMlStringTemplate = IO.Path.Combine("%MultiLangRoot%", "Templates\SmartDevice\MlString.cs")
        mSD_CSLangSelectTemplate = IO.Path.Combine("%MultiLangRoot%", "Templates\SmartDevice\SelectLanguage.cs")
    End Sub

    'VB
    <ml_Category(1768, "Smart device in VB")> _
    <ml_DisplayName(1747, "MLString template file")> _
    <ml_Description(1748, "This is the template file for the module MLString.vb.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property SD_VBMlStringTemplate() As String
        Get
            Return mSD_VBMlStringTemplate
        End Get
        Set(ByVal Value As String)
            mSD_VBMlStringTemplate = Value
        End Set
    End Property

    ''' <summary>
    ''' None of the template path properties carries a DefaultValue attribute, so the grid cannot
    ''' tell a default path from a user value; the defaults exist only in SetDefaultValues.
    ''' </summary>
    <ml_Category(1768, "Smart device in VB")> _
    <ml_DisplayName(1749, "Language selection template")> _
    <ml_Description(1750, "This is the template file for the language selection dialog.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property SD_VBLangSelectTemplate() As String
        Get
            Return mSD_VBLangSelectTemplate
        End Get
        Set(ByVal Value As String)
            mSD_VBLangSelectTemplate = Value
        End Set
    End Property

    'CS
    <ml_Category(1769, "Smart device in C#")> _
    <ml_DisplayName(1747, "MLString template file")> _
    <ml_Description(1770, "This is the template file for the module MLString.cs.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property SD_CSMlStringTemplate() As String
        Get
            Return mSD_CSMlStringTemplate
        End Get
        Set(ByVal Value As String)
            mSD_CSMlStringTemplate = Value
        End Set
    End Property

    ''' <summary>
    ''' The C# language selection entry reuses the VB entry's display name and description (1749,
    ''' 1750), so in the grid only the category tells the two apart.
    ''' </summary>
    <ml_Category(1769, "Smart device in C#")> _
    <ml_DisplayName(1749, "Language selection template")> _
    <ml_Description(1750, "This is the template file for the language selection dialog.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property SD_CSLangSelectTemplate() As String
        Get
            Return mSD_CSLangSelectTemplate
        End Get
        Set(ByVal Value As String)
            mSD_CSLangSelectTemplate = Value
        End Set
    End Property

    ''' <summary>
    ''' The base apply finishes before the event is raised, and the event is raised on every apply;
    ''' no check is made whether any value changed.
    ''' </summary>
    Protected Overrides Sub OnApply(ByVal e As Microsoft.VisualStudio.Shell.DialogPage.PageApplyEventArgs)
        MyBase.OnApply(e)
        RaiseEvent Apply()
    End Sub

End Class

''' <summary>
''' Settings page for the global translation database: whether to search it and store translations
''' in it, which connection mode to use, and a location for each mode. Locations for all modes are
''' kept and persisted side by side, even though only one mode is selected at a time.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual), ComVisible(True)> _
Public Class TranslationMemoryOptions
    Inherits Microsoft.VisualStudio.Shell.DialogPage

    ''' <summary>
    ''' Search-after-scan flag; it defaults to True, as does the store-all flag below.
    ''' </summary>
    Private mGlobalDBAlwaysScan As Boolean
    ''' <summary>
    ''' Selects which of the connection settings below applies; the default is SQLite.
    ''' </summary>
    Private mGlobalDBConnectionMode As clsAddInSettings.enumGbdConnectionMode
    ''' <summary>
    ''' The generic connect string and the Access file name both start empty, since neither has a
    ''' default location.
    ''' </summary>
    Private mGlobalDBConnectString As String

    Private mGlobalDBAccessFileName As String
    ''' <summary>
    ''' File locations for the two file-based engines. LoadSettingsFromStorage may replace either
    ''' with an absolute path under MultilangAppData.
    ''' </summary>
    Private mGlobalDBSQLCompactFileName As String
    Private mGlobalDBSQLiteFileName As String
    Private mGlobalDBStoreAll As Boolean

    Public Event Apply()

    Public Sub New()
        MyBase.New()
        SetDefaultValues()
    End Sub

    Public Overrides Sub ResetSettings()
        MyBase.ResetSettings()
        SetDefaultValues()
    End Sub

    ''' <summary>
    ''' The DefaultValue attributes on the Boolean and mode properties below must match these
    ''' values. The attribute only tells the grid what counts as default; it never sets the field.
    ''' </summary>
    Private Sub SetDefaultValues()
        mGlobalDBAlwaysScan = True

        mGlobalDBConnectionMode = clsAddInSettings.enumGbdConnectionMode.SQLite
        mGlobalDBConnectString = String.Empty
        mGlobalDBAccessFileName = String.Empty
        mGlobalDBSQLCompactFileName = IO.Path.Combine("%MultiLangRoot%", "GlobalTranslations.sdf")
        mGlobalDBSQLiteFileName = IO.Path.Combine("%MultiLangRoot%", "GlobalTranslations.sqlite")
        mGlobalDBStoreAll = True
    End Sub

    ''' <summary>
    ''' DefaultValue(True) matches SetDefaultValues, so the grid treats the entry as changed only
    ''' once it is False.
    ''' </summary>
    <ml_Category(875, "Translation Memory")> _
    <ml_DisplayName(1791, "Always search")> _
    <ml_Description(1792, "Always search the global database for translations following a scan.")> _
    <DefaultValue(True)> _
    Public Property GlobalDBAlwaysScan() As Boolean
        Get
            Return mGlobalDBAlwaysScan
        End Get
        Set(ByVal Value As Boolean)
            mGlobalDBAlwaysScan = Value
        End Set
    End Property

    <ml_Category(875, "Translation Memory")> _
    <ml_DisplayName(1793, "Save all translations")> _
    <ml_Description(1794, "Save all translations to the global database.")> _
    <DefaultValue(True)> _
    Public Property GlobalDBStoreAll() As Boolean
        Get
            Return mGlobalDBStoreAll
        End Get
        Set(ByVal Value As Boolean)
            mGlobalDBStoreAll = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter only stores the enum value, so a changed mode reaches
    ''' OpenGlobalDatabaseConnection only when the page is applied.
    ''' </summary>
    <ml_Category(875, "Translation Memory")> _
    <ml_DisplayName(1795, "Database connection mode")> _
    <ml_Description(1796, "Database type: Access, SQL Server Compact or generic ADO Connection string.")> _
    <DefaultValue(clsAddInSettings.enumGbdConnectionMode.SQLite)> _
    Public Property GlobalDBConnectionMode() As clsAddInSettings.enumGbdConnectionMode
        Get
            Return mGlobalDBConnectionMode
        End Get
        Set(ByVal Value As clsAddInSettings.enumGbdConnectionMode)
            mGlobalDBConnectionMode = Value
        End Set
    End Property

    <ml_Category(875, "Translation Memory")> _
    <ml_DisplayName(1089, "Access Database")> _
    <ml_Description(1798, "Path to global database in access format. Only relevant for connection mode = access")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property GlobalDBAccessFileName() As String
        Get
            Return mGlobalDBAccessFileName
        End Get
        Set(ByVal Value As String)
            mGlobalDBAccessFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' This entry uses clsEditConnectionString as its grid editor instead of the file name editor
    ''' used by the path entries.
    ''' </summary>
    <ml_Category(875, "Translation Memory")> _
    <ml_DisplayName(1799, "Connection string")> _
    <ml_Description(1800, "Generic ADO Connection string to global database. Only relevant for connection mode = connection string")> _
    <Editor(GetType(clsEditConnectionString), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property GlobalDBConnectString() As String
        Get
            Return mGlobalDBConnectString
        End Get
        Set(ByVal Value As String)
            mGlobalDBConnectString = Value
        End Set
    End Property

    <ml_Category(875, "Translation Memory")> _
    <ml_DisplayName(1668, "SQL Server Compact Database")> _
    <ml_Description(1802, "Path to global database in SQL Server compact database format. Only relevant for connection mode = SQLCompact")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property GlobalDBSQLCompactFileName() As String
        Get
            Return mGlobalDBSQLCompactFileName
        End Get
        Set(ByVal Value As String)
            mGlobalDBSQLCompactFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' After a load without errors, a default macro path here has been replaced by the absolute
    ''' MultilangAppData path set in LoadSettingsFromStorage.
    ''' </summary>
    <ml_Category(875, "Translation Memory")> _
    <ml_DisplayName(3650, "SQLite Database")> _
    <ml_Description(3705, "Path to global database in SQLite database format. Only relevant for connection mode = SQLite")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property GlobalDBSQLiteFileName() As String
        Get
            Return mGlobalDBSQLiteFileName
        End Get
        Set(ByVal Value As String)
            mGlobalDBSQLiteFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Calls run in a fixed order: the base apply, then OpenGlobalDatabaseConnection, then the
    ''' Apply event, so handlers run only after the connection call has returned. Nothing here
    ''' catches an exception from that call, so if it throws, Apply is not raised.
    ''' </summary>
    Protected Overrides Sub OnApply(ByVal e As Microsoft.VisualStudio.Shell.DialogPage.PageApplyEventArgs)
        MyBase.OnApply(e)

        OpenGlobalDatabaseConnection()
        RaiseEvent Apply()
    End Sub

    ''' <summary>
    ''' The base load first overwrites the constructor defaults with stored values. The two Try
    ''' blocks then check the SQL Server Compact and SQLite paths by the same rules. Each block
    ''' catches its own exceptions, so a failure in the first still lets the second run and lets the
    ''' load complete.
    ''' </summary>
    Public Overrides Sub LoadSettingsFromStorage()
        MyBase.LoadSettingsFromStorage()
        Try
            ' SDFTemplate is the default value in macro form, used for the equality test; SDFPath
            ' is its expanded form, used as the copy source.
            Dim SDFTemplate As String = System.IO.Path.Combine("%MultiLangRoot%", "GlobalTranslations.sdf")
            Dim SDFPath As String = ExpandPathMacros(SDFTemplate)
            ' The stored path is expanded only for the existence test; the comparison uses the
            ' unexpanded stored value.
            Dim mGlobalDBSQLCompactFileNameAbsolut As String = ExpandPathMacros(mGlobalDBSQLCompactFileName)
            ' Relocation happens when the stored value is still exactly the default macro path,
            ' even if that file exists, or when the expanded stored path names no existing file.
            ' For example, a stored "%MultiLangRoot%\GlobalTranslations.sdf" matches and is
            ' redirected to MultilangAppData\GlobalTranslations.sdf. A later load then sees that
            ' absolute path, finds the file and leaves it alone. A custom path whose file is gone
            ' is also redirected, not recreated where it was.
            If SDFTemplate = mGlobalDBSQLCompactFileName OrElse Not IO.File.Exists(mGlobalDBSQLCompactFileNameAbsolut) Then
                'Standard path: MultiLang already installed but obsolete path saved in options
                'or user wants to have the path to the MultiLang folder because of Google Cloud
                'Copy the file to the AppData folder and save the path in the AppData folder
                Dim NewSDFPath As String = IO.Path.Combine(MultilangAppData, "GlobalTranslations.sdf")
                ' An existing file in MultilangAppData is kept as it is, so its translations are
                ' not overwritten by the template; only the stored path is pointed at it.
                If Not System.IO.File.Exists(NewSDFPath) Then
                    If System.IO.File.Exists(SDFPath) Then
                        ' File.Copy is called without overwrite, which cannot collide here because
                        ' the target was just checked to be absent.
                        System.IO.File.Copy(SDFPath, NewSDFPath)
                    Else
                        ' Without a template an empty file is made, as for SQLite below.
                        System.IO.File.WriteAllBytes(NewSDFPath, New Byte() {})
                    End If
                End If
                ' The path is changed and saved even when no file was copied, so the next load
                ' skips this branch unless the file goes missing again.
                mGlobalDBSQLCompactFileName = NewSDFPath
                ' SaveSettingsToStorage persists every property of the page, not just this path.
                SaveSettingsToStorage()
            End If
        Catch ex As Exception
        End Try
        ' This block applies the same relocation rules to the SQLite file; see the SQL Server
        ' Compact block above for the rules and an example.
        Try
            Dim SQLiteTemplate As String = System.IO.Path.Combine("%MultiLangRoot%", "GlobalTranslations.sqlite")
            Dim SQLitePath As String = ExpandPathMacros(SQLiteTemplate)
            Dim mGlobalDBSQLiteFileNameAbsolut As String = ExpandPathMacros(mGlobalDBSQLiteFileName)
            ' The default-path test catches new installations, where SetDefaultValues leaves the
            ' macro form and no stored value overrides it.
            If SQLiteTemplate = mGlobalDBSQLiteFileName OrElse Not IO.File.Exists(mGlobalDBSQLiteFileNameAbsolut) Then
                'Standard path: MultiLang already installed but obsolete path saved in options
                'or user wants to have the path to the MultiLang folder because of Google Cloud
                'Copy the file to the AppData folder and save the path in the AppData folder
                Dim NewSQLitePath As String = IO.Path.Combine(MultilangAppData, "GlobalTranslations.sqlite")
                If Not System.IO.File.Exists(NewSQLitePath) Then
                    If System.IO.File.Exists(SQLitePath) Then
                        System.IO.File.Copy(SQLitePath, NewSQLitePath)
                    Else
                        ' Without a template an empty file is made; the database creates its
                        ' tables in it when it is first opened.
                        System.IO.File.WriteAllBytes(NewSQLitePath, New Byte() {})
                    End If
                End If
                ' After this the stored SQLite path is absolute, so it no longer equals
                ' SQLiteTemplate on later loads.
                mGlobalDBSQLiteFileName = NewSQLitePath
                SaveSettingsToStorage()
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class

''' <summary>
''' Settings page for web projects. It holds MlString templates for web sites and for web
''' applications and a language selection template per language, plus two scan flags that apply to
''' both languages.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual), ComVisible(True)> _
Public Class WebProjectOptions
    Inherits Microsoft.VisualStudio.Shell.DialogPage

    ''' <summary>
    ''' Web site and web application MlString templates are stored separately, so each kind can use
    ''' a different file.
    ''' </summary>
    Private mWeb_VBMlStringTemplate As String
    Private mWebApp_VBMlStringTemplate As String
    Private mWeb_VBLangSelectTemplate As String

    Private mWeb_CSMlStringTemplate As String
    Private mWebApp_CSMlStringTemplate As String
    Private mWeb_CSLangSelectTemplate As String

    ''' <summary>
    ''' Both flags default to False, matching their DefaultValue attributes.
    ''' </summary>
    Private mWebShowAllProperties As Boolean
    Private mWebScanCodeInAspFiles As Boolean


    Public Event Apply()

    Public Sub New()
        MyBase.New()
        SetDefaultValues()
    End Sub

    Public Overrides Sub ResetSettings()
        MyBase.ResetSettings()
        SetDefaultValues()
    End Sub

    ''' <summary>
    ''' The VB and C# defaults differ only by folder (VB or CS) and MlString extension; the language
    ''' selection templates are .ascx files for both.
    ''' </summary>
    Private Sub SetDefaultValues()
        'VB.Net
        mWeb_VBMlStringTemplate = IO.Path.Combine("%MultiLangRoot%", "Templates\WebProjects\VB\MlString.vb")
        mWebApp_VBMlStringTemplate = IO.Path.Combine("%MultiLangRoot%", "Templates\WebApplications\VB\MlString.vb")
        mWeb_VBLangSelectTemplate = IO.Path.Combine("%MultiLangRoot%", "Templates\WebProjects\VB\SelectLanguage.ascx")

        'C#
        mWeb_CSMlStringTemplate = IO.Path.Combine("%MultiLangRoot%", "Templates\WebProjects\CS\MlString.cs")
        mWebApp_CSMlStringTemplate = IO.Path.Combine("%MultiLangRoot%", "Templates\WebApplications\CS\MlString.cs")
        mWeb_CSLangSelectTemplate = IO.Path.Combine("%MultiLangRoot%", "Templates\WebProjects\CS\SelectLanguage.ascx")

        mWebShowAllProperties = False
        mWebScanCodeInAspFiles = False
    End Sub

    'VB.Net
    <ml_Category(1771, "Web projects VB.NET")>
    <ml_DisplayName(2144, "MLString template for web sites")>
    <ml_Description(1748, "This is the template file for the module MLString.vb.")>
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property Web_VBMlStringTemplate() As String
        Get
            Return mWeb_VBMlStringTemplate
        End Get
        Set(ByVal Value As String)
            mWeb_VBMlStringTemplate = Value
        End Set
    End Property

    <ml_Category(1771, "Web projects VB.NET")>
    <ml_DisplayName(2145, "MLString template for web apps")>
    <ml_Description(1748, "This is the template file for the module MLString.vb.")>
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property WebApp_VBMlStringTemplate() As String
        Get
            Return mWebApp_VBMlStringTemplate
        End Get
        Set(ByVal Value As String)
            mWebApp_VBMlStringTemplate = Value
        End Set
    End Property

    <ml_Category(1771, "Web projects VB.NET")>
    <ml_DisplayName(1749, "Language selection template")>
    <ml_Description(1750, "This is the template file for the language selection dialog.")>
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property Web_VBLangSelectTemplate() As String
        Get
            Return mWeb_VBLangSelectTemplate
        End Get
        Set(ByVal Value As String)
            mWeb_VBLangSelectTemplate = Value
        End Set
    End Property

    'CS
    <ml_Category(1772, "Web projects C#")>
    <ml_DisplayName(2144, "MLString template for web sites")>
    <ml_Description(1770, "This is the template file for the module MLString.cs.")>
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property Web_CSMlStringTemplate() As String
        Get
            Return mWeb_CSMlStringTemplate
        End Get
        Set(ByVal Value As String)
            mWeb_CSMlStringTemplate = Value
        End Set
    End Property

    <ml_Category(1772, "Web projects C#")>
    <ml_DisplayName(2145, "MLString template for web apps")>
    <ml_Description(1770, "This is the template file for the module MLString.cs.")>
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property WebApp_CSMlStringTemplate() As String
        Get
            Return mWebApp_CSMlStringTemplate
        End Get
        Set(ByVal Value As String)
            mWebApp_CSMlStringTemplate = Value
        End Set
    End Property

    <ml_Category(1772, "Web projects C#")>
    <ml_DisplayName(1749, "Language selection template")>
    <ml_Description(1750, "This is the template file for the language selection dialog.")>
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property Web_CSLangSelectTemplate() As String
        Get
            Return mWeb_CSLangSelectTemplate
        End Get
        Set(ByVal Value As String)
            mWeb_CSLangSelectTemplate = Value
        End Set
    End Property

    ''' <summary>
    ''' These two flags sit in a category shared by VB and C# web projects, so one setting covers
    ''' both languages.
    ''' </summary>
    <ml_Category(1818, "Web projects")>
    <ml_DisplayName(1330, "Show all text properties")>
    <ml_Description(1819, "Show all text properties and not only properties with the Localizable attribute.")>
    <DefaultValue(False)>
    Public Property WebShowAllProperties() As Boolean
        Get
            Return mWebShowAllProperties
        End Get
        Set(ByVal Value As Boolean)
            mWebShowAllProperties = Value
        End Set
    End Property

    <ml_Category(1818, "Web projects")>
    <ml_DisplayName(1470, "Scan code in ASP files")>
    <ml_Description(1820, "Scan script code embedded in ASP files.")>
    <DefaultValue(False)>
    Public Property WebScanCodeInAspFiles() As Boolean
        Get
            Return mWebScanCodeInAspFiles
        End Get
        Set(ByVal Value As Boolean)
            mWebScanCodeInAspFiles = Value
        End Set
    End Property

    ''' <summary>
    ''' Same order as the other pages: the base apply first, then the Apply event on every apply.
    ''' </summary>
    Protected Overrides Sub OnApply(ByVal e As Microsoft.VisualStudio.Shell.DialogPage.PageApplyEventArgs)
        MyBase.OnApply(e)
        RaiseEvent Apply()
    End Sub

End Class

''' <summary>
''' Settings page for Windows Forms templates in VB, C# and managed C++, the MLRuntime project
''' templates, and the RefreshLocalization flag. Unlike the other pages, most categories here use
''' the plain Category attribute with fixed text.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual), ComVisible(True)> _
Public Class WindowsFormsOptions
    Inherits Microsoft.VisualStudio.Shell.DialogPage

    ''' <summary>
    ''' VB and C# each need one MlString file and one language selection file.
    ''' </summary>
    Private mVBMlStringTemplate As String
    Private mVBLangSelectTemplate As String

    Private mCSMlStringTemplate As String
    Private mCSLangSelectTemplate As String

    ''' <summary>
    ''' Managed C++ needs a .cpp and a .h file for each template, plus a .resx file for the language
    ''' selection dialog.
    ''' </summary>
    Private mCPPMlStringTemplate_cpp As String
    Private mCPPMlStringTemplate_h As String
    Private mCPPLangSelectTemplate_cpp As String
    Private mCPPLangSelectTemplate_h As String
    Private mCPPLangSelectTemplate_resx As String
    ''' <summary>
    ''' These are project file templates: a .vbproj for VB and a .csproj for C#.
    ''' </summary>
    Private mVBMLRuntimeTemplate As String
    Private mCSMLRuntimeTemplate As String
    ''' <summary>
    ''' This is the only setting on this page that is not a path; it is False by default.
    ''' </summary>
    Private mRefreshLocalization As Boolean

    Public Event Apply()

    Public Sub New()
        MyBase.New()
        SetDefaultValues()
    End Sub

    Public Overrides Sub ResetSettings()
        MyBase.ResetSettings()
        SetDefaultValues()
    End Sub

    ''' <summary>
    ''' These templates sit directly under Templates rather than in a SmartDevice or WebProjects
    ''' subfolder. For example, the VB MlString default is "%MultiLangRoot%\Templates\MlString.vb".
    ''' </summary>
    Private Sub SetDefaultValues()

        'VB.Net
        mVBMlStringTemplate = IO.Path.Combine("%MultiLangRoot%", "Templates\MlString.vb")
        mVBLangSelectTemplate = IO.Path.Combine("%MultiLangRoot%", "Templates\SelectLanguage.vb")

        'C#
        mCSMlStringTemplate = IO.Path.Combine("%MultiLangRoot%", "Templates\MlString.cs")
        mCSLangSelectTemplate = IO.Path.Combine("%MultiLangRoot%", "Templates\SelectLanguage.cs")

        'Managed c++
        mCPPMlStringTemplate_cpp = IO.Path.Combine("%MultiLangRoot%", "Templates\MlString.cpp")
        mCPPMlStringTemplate_h = IO.Path.Combine("%MultiLangRoot%", "Templates\MlString.h")
        mCPPLangSelectTemplate_cpp = IO.Path.Combine("%MultiLangRoot%", "Templates\SelectLanguage.cpp")
        mCPPLangSelectTemplate_h = IO.Path.Combine("%MultiLangRoot%", "Templates\SelectLanguage.h")
        mCPPLangSelectTemplate_resx = IO.Path.Combine("%MultiLangRoot%", "Templates\SelectLanguage.ResX")

        'MLRuntime
        mVBMLRuntimeTemplate = IO.Path.Combine("%MultiLangRoot%", "Templates\MLRuntimeVB\MLRuntime.vbproj")
        mCSMLRuntimeTemplate = IO.Path.Combine("%MultiLangRoot%", "Templates\MLRuntimeCS\MLRuntime.csproj")

        'General
        mRefreshLocalization = False
    End Sub

    'VB.Net
    <Category("VB.NET"), ml_DisplayName(1747, "MLString template file"), ml_Description(1748, "This is the template file for the module MLString.vb.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property VBMlStringTemplate() As String
        Get
            Return mVBMlStringTemplate
        End Get
        Set(ByVal Value As String)
            mVBMlStringTemplate = Value
        End Set
    End Property

    ''' <summary>
    ''' The grid groups entries by category, so VBMLRuntimeTemplate, declared further down, appears
    ''' together with these VB.NET entries.
    ''' </summary>
    <Category("VB.NET"), ml_DisplayName(1749, "Language selection template"), ml_Description(1750, "This is the template file for the language selection dialog.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property VBLangSelectTemplate() As String
        Get
            Return mVBLangSelectTemplate
        End Get
        Set(ByVal Value As String)
            mVBLangSelectTemplate = Value
        End Set
    End Property

    'CS
    <Category("C#"), ml_DisplayName(1747, "MLString template file"), ml_Description(1770, "This is the template file for the module MLString.cs.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property CSMlStringTemplate() As String
        Get
            Return mCSMlStringTemplate
        End Get
        Set(ByVal Value As String)
            mCSMlStringTemplate = Value
        End Set
    End Property

    <Category("C#"), ml_DisplayName(1749, "Language selection template"), ml_Description(1750, "This is the template file for the language selection dialog.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property CSLangSelectTemplate() As String
        Get
            Return mCSLangSelectTemplate
        End Get
        Set(ByVal Value As String)
            mCSLangSelectTemplate = Value
        End Set
    End Property

    'Managed C++
    <Category("Managed C++"), ml_DisplayName(1753, "mlstring.cpp template file"), ml_Description(1754, "This is the template file for the module mlstring.cpp.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property CPPMlStringTemplate_cpp() As String
        Get
            Return mCPPMlStringTemplate_cpp
        End Get
        Set(ByVal Value As String)
            mCPPMlStringTemplate_cpp = Value
        End Set
    End Property

    <Category("Managed C++"), ml_DisplayName(1755, "mlstring.h template file"), ml_Description(1756, "This is the template file for the module mlstring.h.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property CPPMlStringTemplate_h() As String
        Get
            Return mCPPMlStringTemplate_h
        End Get
        Set(ByVal Value As String)
            mCPPMlStringTemplate_h = Value
        End Set
    End Property

    <Category("Managed C++"), ml_DisplayName(1757, "Language selection template (.cpp)"), ml_Description(1758, "This is the template file for the language selection dialog (.cpp file).")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property CPPLangSelectTemplate_cpp() As String
        Get
            Return mCPPLangSelectTemplate_cpp
        End Get
        Set(ByVal Value As String)
            mCPPLangSelectTemplate_cpp = Value
        End Set
    End Property

    <Category("Managed C++"), ml_DisplayName(1759, "Language selection template (.h)"), ml_Description(1760, "This is the template file for the language selection dialog (.h file).")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property CPPLangSelectTemplate_h() As String
        Get
            Return mCPPLangSelectTemplate_h
        End Get
        Set(ByVal Value As String)
            mCPPLangSelectTemplate_h = Value
        End Set
    End Property

    ''' <summary>
    ''' This .resx template exists only for managed C++; VB and C# have no separate resource
    ''' template on this page.
    ''' </summary>
    <Category("Managed C++"), ml_DisplayName(1761, "Language selection template (.resx)"), ml_Description(1762, "This is the template file for the language selection dialog (.resx file).")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property CPPLangSelectTemplate_resx() As String
        Get
            Return mCPPLangSelectTemplate_resx
        End Get
        Set(ByVal Value As String)
            mCPPLangSelectTemplate_resx = Value
        End Set
    End Property

    'MLRuntime in VB
    <Category("VB.NET"), ml_DisplayName(474, "MLRuntime project template"), ml_Description(1787, "This is the template file for the MLRuntime project.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property VBMLRuntimeTemplate() As String
        Get
            Return mVBMLRuntimeTemplate
        End Get
        Set(ByVal Value As String)
            mVBMLRuntimeTemplate = Value
        End Set
    End Property

    'MLRuntime in CS
    <Category("C#"), ml_DisplayName(474, "MLRuntime project template"), ml_Description(1787, "This is the template file for the MLRuntime project.")> _
    <Editor(GetType(MLFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property CSMLRuntimeTemplate() As String
        Get
            Return mCSMLRuntimeTemplate
        End Get
        Set(ByVal Value As String)
            mCSMLRuntimeTemplate = Value
        End Set
    End Property

    'General
    <ml_Category(1738, "General"), DisplayName("Refresh the localization after scan"), Description("Refresh the localization of Windows Forms components by setting and resetting the language after each scan"), DefaultValue(False)> _
    Public Property RefreshLocalization() As Boolean
        Get
            Return mRefreshLocalization
        End Get
        Set(ByVal Value As Boolean)
            mRefreshLocalization = Value
        End Set
    End Property

    ''' <summary>
    ''' The base apply runs first and the Apply event second, so handlers see the page after the
    ''' base class has applied it.
    ''' </summary>
    Protected Overrides Sub OnApply(ByVal e As Microsoft.VisualStudio.Shell.DialogPage.PageApplyEventArgs)
        MyBase.OnApply(e)
        RaiseEvent Apply()
    End Sub

End Class

#End Region '"\eq_MultiLang\- General page"
