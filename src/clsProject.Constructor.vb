Imports System.ComponentModel
Imports System.IO
Imports EnvDTE

''' <summary>
''' The rest of clsProject: the state the other parts read, the constructor that takes the kind of
''' project from its EnvDTE.Project, the stores, languages and selection the tool window uses, and
''' Dispose.
''' </summary>
Partial Friend Class clsProject
    Implements INotifyPropertyChanged, IDisposable

    ''' <summary>
    ''' Selected raises this event through NotifyPropertyChanged, and only when its value actually
    ''' changes.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private mDirty As Boolean
    Private mSelected As Boolean
    Private mCheckNamedResources As Boolean
    Private mOldStyleXamlLocalization As Boolean

    ''' <summary>
    ''' These project kind flags are set once, in the constructor, from the project's Kind and its
    ''' type GUIDs.
    ''' </summary>
    Private mWebSite As Boolean
    Private mWebApplication As Boolean
    Private mWebAppCommon As Boolean
    Private mSilverlightProject As Boolean
    Private mWPFLocalizedResources As Boolean
    Private mResourceDll As Boolean
    Private mWindowsStoreSharedPrj As Boolean
    ''' <summary>
    ''' Used only for a project that sets mWindowsStoreSharedPrj. It holds the first other project
    ''' in the solution that CheckForReferenceToSharedProject returns for it, or Nothing if there is
    ''' none.
    ''' </summary>
    Private mSharedProjectReferrer As EnvDTE.Project
    ''' <summary>
    ''' The folder for named resources, chosen in the constructor from the project kind and
    ''' programming language.
    ''' </summary>
    Private mNamedResxDirectory As String

    Private mRootNodeControls As clsLanguageGridRow
    Private mRootNodeSource As clsLanguageGridRow

    Private mMetaData As clsMetaData
    Private mFuntionsInSourceFile As New Dictionary(Of String, clsFileCodeInfo)
    Private mDuplicateTrans_CI As New List(Of Integer)
    Private mDuplicateTrans_CS As New List(Of Integer)
    ''' <summary>
    ''' These PowerCollections dictionaries are created with False, so a key holds any given value
    ''' at most once.
    ''' </summary>
    Private mDirtyAspCoreLanguages As New Wintellect.PowerCollections.MultiDictionary(Of String, String)(False)
    Private mDeletedAspCoreResources As New Wintellect.PowerCollections.MultiDictionary(Of String, String)(False)
    Private mSuppportModeInClass As New Dictionary(Of String, enumSourceCodeSupport)
    Private mStringIDIndex As New Wintellect.PowerCollections.MultiDictionary(Of Integer, clsLanguageGridRow)(False)
    ''' <summary>
    ''' Both scan actions start as Rescan.
    ''' </summary>
    Private mRescanControlsAction As enumScanRestore = enumScanRestore.Rescan
    Private mRescanSourceAction As enumScanRestore = enumScanRestore.Rescan

    ''' <summary>
    ''' Takes the kind of project, its language, directories and name from Proj. The stores are
    ''' found and opened later (InitInactive, OpenDataStore).
    ''' </summary>
    Public Sub New(ByVal Proj As EnvDTE.Project)
        ' The helper objects are constructed with Me before the kind, language and directories
        ' below are set. Anything they read from Me during their own construction therefore still
        ' holds its default value.
        mProj = Proj
        mProjectInitState = ProjectInitialisationState.NotInitialised
        mMlHideString = "MLHIDE"
        mLanguages = New MyCultureInfoCollection
        mFacs = New clsFormsAndControls(Me)
        mResXUtil = New clsResXUtil(Me)
        mRcUtil = New clsRcUtil(Me)

        ' Kind is upper-cased so that it matches the uppercase GUID literals below. TypeGuids is
        ' searched with a case-sensitive Contains.
        Dim Kind As String = Proj.Kind.ToUpper
        Dim TypeGuids As String = GetProjectTypeGuids(Proj)

        ' mWebSite depends on Kind alone. mWebApplication holds when the type GUID list contains
        ' its GUID or Kind is one of two values, and mWebProject holds when either flag does.
        mWebSite = (Kind = "{E24C65DC-7377-472B-9ABA-BC803B73C61A}")
        mWebApplication = TypeGuids.Contains("{349C5851-65DF-11DA-9384-00065B846F21}") OrElse
                          Kind = "{CB4CE8C6-1BDB-4DC7-A4D3-65A1999772F8}" OrElse Kind = "{20D4826A-C6FA-45DB-90F4-C717570B9F32}"
        mWebProject = mWebSite OrElse mWebApplication
        mSilverlightProject = TypeGuids.Contains("{A1591282-1198-4647-A2B1-27E5FF5F6F3B}")
        mWindowsStoreApp = TypeGuids.Contains("{BC8A1FFA-BEE3-4634-8014-F334798102B3}") OrElse
                           TypeGuids.Contains("{A5A43C5B-DE2A-4C0C-9213-0A381AF9435A}")
        mSmartDeviceProject = TypeGuids.Contains("{4D628B5B-2FBC-4AA6-8C16-197242AEB884}") OrElse
                              TypeGuids.Contains("{68B1623D-7FB9-47D8-8664-7ECEA3297D4F}")
        mWindowsStoreSharedPrj = (Kind = "{D954291E-2A0B-460D-934E-DC6B0785DB48}")

        ' The base directory: a web site's FullName is its folder, other projects name their file.
        Dim FullName As String = Proj.FullName
        If mWebSite Then
            ' Trailing separators are trimmed so that mBaseDirectory never ends in a slash,
            ' matching the result GetDirectoryName gives for other projects.
            mBaseDirectory = FullName.TrimEnd("\"c, "/"c)
        Else
            mBaseDirectory = Path.GetDirectoryName(FullName)
        End If

        ' Language
        Select Case Kind
            ' For the web site Kind, the language comes from the extension of MlStringModuleName.
            ' Any Kind not listed falls back to the extension of the project file: "App.vbproj"
            ' gives Visual Basic, and any other file gives C#.
            Case "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}", "{CB4CE8C6-1BDB-4DC7-A4D3-65A1999772F8}", "{778DAE3C-4631-46EA-AA77-85C1314464D9}"
                mProgrammingLanguage = enumProgrammingLanguage.clVisualBasic
            Case "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}"
                mProgrammingLanguage = enumProgrammingLanguage.clCpp
            Case "{262852C6-CD72-467D-83FE-5EEB1973A190}"
                mProgrammingLanguage = enumProgrammingLanguage.clJavascript
            Case "{E24C65DC-7377-472B-9ABA-BC803B73C61A}"
                If MlStringModuleName.EndsWith(".vb", StringComparison.OrdinalIgnoreCase) Then
                    mProgrammingLanguage = enumProgrammingLanguage.clVisualBasic
                Else
                    mProgrammingLanguage = enumProgrammingLanguage.clCSharp
                End If
            Case Else
                If FullName.EndsWith(".vbproj", StringComparison.OrdinalIgnoreCase) Then
                    mProgrammingLanguage = enumProgrammingLanguage.clVisualBasic
                Else
                    mProgrammingLanguage = enumProgrammingLanguage.clCSharp
                End If
        End Select

        ' Managed code: everything but C++; C++ only when compiled with CLR support (C++/CLI).
        If mProgrammingLanguage = enumProgrammingLanguage.clCpp Then
            ' Only the first configuration's ManagedExtensions is read. Any value other than
            ' managedNotSet makes a C++ project managed. A native project with no .cpp, .c or .cxx
            ' file counts as a resource DLL.
            mCppCli = (CppManagedExtensions(Proj) <> compileAsManagedOptions.managedNotSet)
            mManagedCode = mCppCli
            ' A native project without any source file is a resource-only (satellite) DLL.
            mResourceDll = Not mCppCli AndAlso Not HasCppSource(Proj.ProjectItems)
        Else
            ' Every language except C++ is treated as managed.
            mManagedCode = True
        End If

        ' WPF: the WPF project type or a reference to PresentationFramework.
        mWPFProject = TypeGuids.Contains("{60DC8134-EBA5-43B8-BCC9-BB4BC16C2548}") OrElse
                      mSilverlightProject OrElse mWindowsStoreApp OrElse HasReference(Proj, "PresentationFramework")
        ' ASP.NET Core is detected from a reference name prefix, or from the SDK text appearing
        ' anywhere in the project file. mWebAppCommon combines it with mWebApplication.
        mAspNetCore = HasReference(Proj, "Microsoft.AspNetCore") OrElse ProjectFileMentions(FullName, "Microsoft.NET.Sdk.Web")
        mWebAppCommon = mWebApplication OrElse mAspNetCore

        ' Directories
        mDataDirectory = mBaseDirectory
        If mWebSite Then
            ' Only web sites use the App_Code and App_GlobalResources subfolders. mDataDirectory
            ' is always the base directory.
            mCodeDirectory = Path.Combine(mBaseDirectory, "App_Code")
            mGlobalResxDirectory = Path.Combine(mBaseDirectory, "App_GlobalResources")
        Else
            mCodeDirectory = mBaseDirectory
            mGlobalResxDirectory = mBaseDirectory
        End If
        mAspNetCoreResourceDirectory = "Resources"
        ' Windows Store apps keep named resources in Strings\Resources.resw. Other projects use
        ' MultiLang.resx in "My Project" for VB, "Properties" for C#, the base directory for other
        ' languages, or the global resource folder for web sites.
        If mWindowsStoreApp Then
            mNamedResxDirectory = Path.Combine(mBaseDirectory, "Strings")
            mFileForNamedResources = "Resources.resw"
        Else
            Select Case mProgrammingLanguage
                Case enumProgrammingLanguage.clVisualBasic
                    mNamedResxDirectory = If(mWebSite, mGlobalResxDirectory, Path.Combine(mBaseDirectory, "My Project"))
                Case enumProgrammingLanguage.clCSharp
                    mNamedResxDirectory = If(mWebSite, mGlobalResxDirectory, Path.Combine(mBaseDirectory, "Properties"))
                Case Else
                    mNamedResxDirectory = mBaseDirectory
            End Select
            mFileForNamedResources = "MultiLang.resx"
        End If

        ' This runs after the kind and directories are set.
        ReinitialiseProjectName()

        If mWindowsStoreSharedPrj Then
            ' The project itself is skipped, and the search stops at the first referrer.
            For Each OtherProject As EnvDTE.Project In oDte.Solution.Projects
                If OtherProject IsNot Proj Then
                    mSharedProjectReferrer = CheckForReferenceToSharedProject(OtherProject, Proj)
                    If mSharedProjectReferrer IsNot Nothing Then Exit For
                End If
            Next
        End If

        ' Called last, when every kind flag and directory is already set.
        mTypeResolver = GetTypeResolver(Proj)
    End Sub

    ''' <summary>
    ''' Reads ManagedExtensions through late binding on Proj.Object, and only from configuration 1.
    ''' Any exception, including a project object without that member, gives managedNotSet.
    ''' </summary>
    Private Shared Function CppManagedExtensions(ByVal Proj As EnvDTE.Project) As compileAsManagedOptions
        Try
            Dim VcProj As Object = Proj.Object
            Return CType(CInt(VcProj.Configurations.Item(1).ManagedExtensions), compileAsManagedOptions)
        Catch ex As Exception
            Return compileAsManagedOptions.managedNotSet
        End Try
    End Function

    ''' <summary>
    ''' Recursively searches nested project items for .cpp, .c or .cxx files; the extension test
    ''' ignores case. Headers and other files do not count, and a name without an extension never
    ''' matches.
    ''' </summary>
    Private Shared Function HasCppSource(ByVal Pits As ProjectItems) As Boolean
        If Pits Is Nothing Then Return False
        For Each Pit As ProjectItem In Pits
            Dim Ext As String = Path.GetExtension(Pit.Name).ToLower
            If Ext = ".cpp" OrElse Ext = ".c" OrElse Ext = ".cxx" Then Return True
            If HasCppSource(Pit.ProjectItems) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' True when the project references an assembly whose name starts with AssemblyName.
    ''' </summary>
    Private Shared Function HasReference(ByVal Proj As EnvDTE.Project, ByVal AssemblyName As String) As Boolean
        ' This is a prefix test, so "Microsoft.AspNetCore" matches "Microsoft.AspNetCore.Mvc". A
        ' project whose object is not a VSProject, or any exception while reading references,
        ' gives False.
        Try
            Dim VsProj As VSLangProj.VSProject = TryCast(Proj.Object, VSLangProj.VSProject)
            If VsProj IsNot Nothing Then
                For Each Ref As VSLangProj.Reference In VsProj.References
                    If Ref.Name.StartsWith(AssemblyName, StringComparison.OrdinalIgnoreCase) Then Return True
                Next
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Searches the whole file text, ignoring case. A missing file or a read error gives False.
    ''' </summary>
    Private Shared Function ProjectFileMentions(ByVal FileName As String, ByVal Text As String) As Boolean
        Try
            If File.Exists(FileName) Then
                Return File.ReadAllText(FileName).IndexOf(Text, StringComparison.OrdinalIgnoreCase) >= 0
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    Public ReadOnly Property Project() As EnvDTE.Project
        Get
            Return mProj
        End Get
    End Property

    Public ReadOnly Property TranslationStore() As ITranslationStore
        Get
            Return mTranslationStore
        End Get
    End Property

    Public ReadOnly Property ProjectInfo() As IProjectInfo
        Get
            Return mProjectInfo
        End Get
    End Property

    Public ReadOnly Property Languages() As MyCultureInfoCollection
        Get
            Return mLanguages
        End Get
    End Property

    Public ReadOnly Property SmartDeviceProject() As Boolean
        Get
            Return mSmartDeviceProject
        End Get
    End Property

    ''' <summary>
    ''' The project-wide imports of a VB project; Nothing for other projects.
    ''' </summary>
    Public ReadOnly Property ProjectImports() As VSLangProj.Imports
        Get
            ' Returns the Imports of any project whose object is a VSProject. Otherwise, or on an
            ' exception, it returns Nothing.
            Try
                Dim VsProj As VSLangProj.VSProject = TryCast(mProj.Object, VSLangProj.VSProject)
                If VsProj IsNot Nothing Then Return VsProj.Imports
            Catch ex As Exception
            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Marks the project in the project selection dialog.
    ''' </summary>
    Public Property Selected() As Boolean
        Get
            Return mSelected
        End Get
        Set(value As Boolean)
            ' The event is raised only when the value really changes, so rebinding the same value
            ' causes no extra notifications.
            If mSelected <> value Then
                mSelected = value
                NotifyPropertyChanged("Selected")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set when the project properties change the source code mode, so the named resources are
    ''' checked again.
    ''' </summary>
    Public Property CheckNamedResources() As Boolean
        Get
            Return mCheckNamedResources
        End Get
        Set(value As Boolean)
            ' Setting this raises no PropertyChanged event.
            mCheckNamedResources = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the XAML parser when it meets the older form of XAML localization.
    ''' </summary>
    Public Property OldStyleXamlLocalization() As Boolean
        Get
            Return mOldStyleXamlLocalization
        End Get
        Set(value As Boolean)
            mOldStyleXamlLocalization = value
        End Set
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Metadata is freed first, then the database is closed. The HTML results set is disposed
        ' and cleared, so a second call skips it.
        FreeMetaData()
        CloseDatabase()
        If mHtmlResultsSet IsNot Nothing Then
            mHtmlResultsSet.Dispose()
            mHtmlResultsSet = Nothing
        End If
    End Sub
End Class
