' Part of the Visual Studio stand-in (VsHost): the VC project model (Microsoft.VisualStudio.VCProjectEngine)
' that a C++ project gives as its Project.Object, over its .vcxproj: the configurations (the file's
' ProjectConfiguration items) with their platform, output directory (OutDir) and CLR support, and their
' compiler's and resource compiler's settings (the ClCompile and ResourceCompile item definitions). A value
' comes from the groups whose condition names the configuration, else from those without condition;
' a change goes into the configuration's own group and is written to disk at once. Members the package
' does not call throw NotImplementedException.
Imports System.IO
Imports Microsoft.VisualStudio.VCProjectEngine

''' <summary>
''' Builds one configuration object per ProjectConfiguration name of the project file, once, when
''' the project is constructed, and keys the collection by that name. Configurations added to the
''' file afterwards therefore do not show up here, whereas the real VCProject reflects its current
''' configurations. Each configuration builds its compiler and resource compiler tools. These keep
''' no values of their own: they read and write through the configuration's GetValue and SetValue,
''' which pass the configuration name, a tool item type (Nothing for a plain property) and a setting
''' name on to the project file.
''' </summary>
Public Class VCProjectStandIn
    Implements VCProject

    Private ReadOnly mConfigurations As VCCollectionStandIn

    Public Sub New(project As ProjectStandIn)
        mConfigurations = New VCCollectionStandIn(project.File.ProjectConfigurations().Select(
            Function(c) New KeyValuePair(Of String, Object)(c, New VCConfigurationStandIn(project, c))))
    End Sub

    Public ReadOnly Property Configurations As Object Implements VCProject.Configurations
        Get
            Return mConfigurations
        End Get
    End Property

#Region "Members the package does not call"
    Public ReadOnly Property [project]() As Object Implements VCProject.project, VCProjectItem.project
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Parent]() As Object Implements VCProject.Parent, VCProjectItem.Parent
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ItemName]() As String Implements VCProject.ItemName, VCProjectItem.ItemName
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Kind]() As String Implements VCProject.Kind, VCProjectItem.Kind
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [VCProjectEngine]() As Object Implements VCProject.VCProjectEngine, VCProjectItem.VCProjectEngine
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [Name]() As String Implements VCProject.Name
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [ProjectDirectory]() As String Implements VCProject.ProjectDirectory
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [ProjectFile]() As String Implements VCProject.ProjectFile
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [Platforms]() As Object Implements VCProject.Platforms
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Files]() As Object Implements VCProject.Files
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Filters]() As Object Implements VCProject.Filters
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Items]() As Object Implements VCProject.Items
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [IsDirty]() As Boolean Implements VCProject.IsDirty
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [FileFormat]() As enumFileFormat Implements VCProject.FileFormat
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As enumFileFormat)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [FileEncoding]() As String Implements VCProject.FileEncoding
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [SccProjectName]() As String Implements VCProject.SccProjectName
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [SccAuxPath]() As String Implements VCProject.SccAuxPath
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [SccLocalPath]() As String Implements VCProject.SccLocalPath
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [SccProvider]() As String Implements VCProject.SccProvider
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [keyword]() As String Implements VCProject.keyword
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [OwnerKey]() As String Implements VCProject.OwnerKey
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [ProjectGUID]() As String Implements VCProject.ProjectGUID
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [VCReferences]() As Object Implements VCProject.VCReferences
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [References]() As Object Implements VCProject.References
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ReferencesConsumableByDesigners]() As Object Implements VCProject.ReferencesConsumableByDesigners
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [GetAllowedReferencesTypes]() As UInteger Implements VCProject.GetAllowedReferencesTypes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [RootNamespace]() As String Implements VCProject.RootNamespace
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [Object]() As Object Implements VCProject.Object
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [ShowAllFiles]() As Boolean Implements VCProject.ShowAllFiles
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [ToolFiles]() As IVCCollection Implements VCProject.ToolFiles
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [ManagedDBConnection]() As String Implements VCProject.ManagedDBConnection
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [ManagedDBProvider]() As String Implements VCProject.ManagedDBProvider
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [AssemblyReferenceSearchPaths]() As String Implements VCProject.AssemblyReferenceSearchPaths
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [TargetFrameworkVersion]() As enumFrameworkVersion Implements VCProject.TargetFrameworkVersion
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As enumFrameworkVersion)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [TargetFrameworkMoniker]() As String Implements VCProject.TargetFrameworkMoniker
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [SupportedPlatformNames]() As String Implements VCProject.SupportedPlatformNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ActiveConfiguration]() As VCConfiguration Implements VCProject.ActiveConfiguration
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Capabilities]() As String Implements VCProject.Capabilities
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [LatestTargetPlatformVersion]() As String Implements VCProject.LatestTargetPlatformVersion
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function [MatchName]([NameToMatch] As String, [FullOnly] As Boolean) As Boolean Implements VCProject.MatchName, VCProjectItem.MatchName
        Throw New NotImplementedException()
    End Function
    Public Sub [AddPlatform]([PlatformName] As String) Implements VCProject.AddPlatform
        Throw New NotImplementedException()
    End Sub
    Public Sub [RemovePlatform]([Platform] As Object) Implements VCProject.RemovePlatform
        Throw New NotImplementedException()
    End Sub
    Public Sub [AddConfiguration]([ConfigurationName] As String) Implements VCProject.AddConfiguration
        Throw New NotImplementedException()
    End Sub
    Public Sub [RemoveConfiguration]([Config] As Object) Implements VCProject.RemoveConfiguration
        Throw New NotImplementedException()
    End Sub
    Public Function [CanAddFile]([File] As String) As Boolean Implements VCProject.CanAddFile
        Throw New NotImplementedException()
    End Function
    Public Function [AddFile]([bstrPath] As String) As Object Implements VCProject.AddFile
        Throw New NotImplementedException()
    End Function
    Public Sub [RemoveFile]([File] As Object) Implements VCProject.RemoveFile
        Throw New NotImplementedException()
    End Sub
    Public Function [CanAddFilter]([Filter] As String) As Boolean Implements VCProject.CanAddFilter
        Throw New NotImplementedException()
    End Function
    Public Function [AddFilter]([bstrFilterName] As String) As Object Implements VCProject.AddFilter
        Throw New NotImplementedException()
    End Function
    Public Sub [RemoveFilter]([Filter] As Object) Implements VCProject.RemoveFilter
        Throw New NotImplementedException()
    End Sub
    Public Function [AddWebReference]([URL] As String, [Name] As String) As Object Implements VCProject.AddWebReference
        Throw New NotImplementedException()
    End Function
    Public Sub [Save]() Implements VCProject.Save
        Throw New NotImplementedException()
    End Sub
    Public Sub [SaveProjectOptions]([StreamUnk] As Object) Implements VCProject.SaveProjectOptions
        Throw New NotImplementedException()
    End Sub
    Public Sub [LoadProjectOptions]([StreamUnk] As Object) Implements VCProject.LoadProjectOptions
        Throw New NotImplementedException()
    End Sub
    Public Function [AddAssemblyReference]([Path] As String) As Object Implements VCProject.AddAssemblyReference
        Throw New NotImplementedException()
    End Function
    Public Function [AddActiveXReference]([typeLibGuid] As String, [majorVersion] As Integer, [minorVersion] As Integer, [localeID] As Integer, [wrapper] As String) As Object Implements VCProject.AddActiveXReference
        Throw New NotImplementedException()
    End Function
    Public Function [AddProjectReference]([proj] As Object) As Object Implements VCProject.AddProjectReference
        Throw New NotImplementedException()
    End Function
    Public Function [AddWinRTReference]([Path] As String) As Object Implements VCProject.AddWinRTReference
        Throw New NotImplementedException()
    End Function
    Public Function [AddSdkReference]([sdkIdentity] As String) As Object Implements VCProject.AddSdkReference
        Throw New NotImplementedException()
    End Function
    Public Function [CanAddAssemblyReference]([bstrRef] As String) As Boolean Implements VCProject.CanAddAssemblyReference
        Throw New NotImplementedException()
    End Function
    Public Function [CanAddActiveXReference]([typeLibGuid] As String, [majorVersion] As Integer, [minorVersion] As Integer, [localeID] As Integer, [wrapper] As String) As Boolean Implements VCProject.CanAddActiveXReference
        Throw New NotImplementedException()
    End Function
    Public Function [CanAddProjectReference]([proj] As Object) As Boolean Implements VCProject.CanAddProjectReference
        Throw New NotImplementedException()
    End Function
    Public Function [CanAddWinRTReference]([bstrRef] As String) As Boolean Implements VCProject.CanAddWinRTReference
        Throw New NotImplementedException()
    End Function
    Public Function [CanAddSdkReference]([bstrsdkIdentity] As String) As Boolean Implements VCProject.CanAddSdkReference
        Throw New NotImplementedException()
    End Function
    Public Sub [RemoveReference]([pDispRef] As Object) Implements VCProject.RemoveReference
        Throw New NotImplementedException()
    End Sub
    Public Sub [Version](ByRef [major] As Integer, ByRef [minor] As Integer) Implements VCProject.Version
        Throw New NotImplementedException()
    End Sub
    Public Sub [AddToolFile]([ToolFile] As VCToolFile) Implements VCProject.AddToolFile
        Throw New NotImplementedException()
    End Sub
    Public Sub [RemoveToolFile]([ToolFile] As VCToolFile) Implements VCProject.RemoveToolFile
        Throw New NotImplementedException()
    End Sub
    Public Sub [MakeManagedDBConnection](Optional [forceNew] As Boolean = False) Implements VCProject.MakeManagedDBConnection
        Throw New NotImplementedException()
    End Sub
    Public Sub [LoadUserFile]() Implements VCProject.LoadUserFile
        Throw New NotImplementedException()
    End Sub
    Public Sub [SaveUserFile]() Implements VCProject.SaveUserFile
        Throw New NotImplementedException()
    End Sub
    Public Sub [IncludeHeaderFile]([HeaderFile] As String, [FileName] As String) Implements VCProject.IncludeHeaderFile
        Throw New NotImplementedException()
    End Sub
    Public Function [ContainsFileEndingWith]([EndingWith] As String) As Boolean Implements VCProject.ContainsFileEndingWith
        Throw New NotImplementedException()
    End Function
    Public Function [ContainsFileWithItemType]([ItemType] As String) As Boolean Implements VCProject.ContainsFileWithItemType
        Throw New NotImplementedException()
    End Function
    Public Function [GetFilesEndingWith]([EndingWith] As String) As Object Implements VCProject.GetFilesEndingWith
        Throw New NotImplementedException()
    End Function
    Public Function [GetFilesWithItemType]([ItemType] As String) As Object Implements VCProject.GetFilesWithItemType
        Throw New NotImplementedException()
    End Function
    Public Function [AddRuleDefinition]([bstrRuleFilePath] As String, [bstrContext] As String, [bPersistInProject] As Boolean) As Boolean Implements VCProject.AddRuleDefinition
        Throw New NotImplementedException()
    End Function
    Public Function [RemoveRuleDefinition]([bstrRuleFilePath] As String) As Boolean Implements VCProject.RemoveRuleDefinition
        Throw New NotImplementedException()
    End Function
    Public Function [GetVCService](ByRef [guid] As Guid) As Object Implements VCProject.GetVCService
        Throw New NotImplementedException()
    End Function
    Public Function [FindFile]([pszFileName] As String) As VCFile Implements VCProject.FindFile
        Throw New NotImplementedException()
    End Function
    Public Function [IsCapabilityPresent]([bstrCapability] As String) As Boolean Implements VCProject.IsCapabilityPresent
        Throw New NotImplementedException()
    End Function
#End Region
End Class

''' <summary>A collection of the VC project model (configurations, tools): items by 1-based index or by name.</summary>
Public Class VCCollectionStandIn
    Implements IVCCollection

    Private ReadOnly mItems As List(Of KeyValuePair(Of String, Object))

    Public Sub New(items As IEnumerable(Of KeyValuePair(Of String, Object)))
        mItems = items.ToList()
    End Sub

    ''' <summary>The item of this name (Nothing if none) or 1-based index.</summary>
    Public Function Item(Index As Object) As Object Implements IVCCollection.Item
        If TypeOf Index Is String Then Return mItems.FirstOrDefault(Function(i) String.Equals(i.Key, CStr(Index), StringComparison.OrdinalIgnoreCase)).Value
        Return mItems(CInt(Index) - 1).Value
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IVCCollection.GetEnumerator, IEnumerable.GetEnumerator
        Return mItems.Select(Function(i) i.Value).GetEnumerator()
    End Function

#Region "Members the package does not call"
    Public ReadOnly Property [Count]() As Integer Implements IVCCollection.Count
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [VCProjectEngine]() As Object Implements IVCCollection.VCProjectEngine
        Get
            Throw New NotImplementedException()
        End Get
    End Property
#End Region
End Class

''' <summary>A configuration of a C++ project, e.g. "Debug|Win32", with its compiler and resource compiler tools.</summary>
Public Class VCConfigurationStandIn
    Implements VCConfiguration

    Friend ReadOnly Owner As ProjectStandIn
    Private ReadOnly mName As String
    Private ReadOnly mTools As VCCollectionStandIn

    Public Sub New(project As ProjectStandIn, name As String)
        Owner = project
        mName = name
        mTools = New VCCollectionStandIn({New KeyValuePair(Of String, Object)("VCCLCompilerTool", New VCCLCompilerToolStandIn(Me)),
                                          New KeyValuePair(Of String, Object)("VCResourceCompilerTool", New VCResourceCompilerToolStandIn(Me))})
    End Sub

    ''' <summary>A property (tool Nothing) or a tool's item definition value of this configuration.</summary>
    Friend Function GetValue(tool As String, name As String) As String
        Return Owner.File.GetConfigValue(mName, tool, name)
    End Function

    Friend Sub SetValue(tool As String, name As String, value As String)
        Owner.File.SetConfigValue(mName, tool, name, value)
    End Sub

    ''' <summary>The value with the macros $(ProjectDir), $(SolutionDir), $(Configuration) and $(Platform) replaced.</summary>
    Friend Function ExpandMacros(value As String) As String
        Return value.Replace("$(ProjectDir)", Owner.Directory & Path.DirectorySeparatorChar).Replace("$(SolutionDir)", Owner.Solution.Directory & Path.DirectorySeparatorChar).
            Replace("$(Configuration)", mName.Split("|"c)(0)).Replace("$(Platform)", mName.Split("|"c)(1))
    End Function

    Public Property Name As String Implements VCConfiguration.Name
        Get
            Return mName
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property

    Public ReadOnly Property Platform As Object Implements VCConfiguration.Platform
        Get
            Return New VCPlatformStandIn(mName.Split("|"c)(1))
        End Get
    End Property

    Public ReadOnly Property Tools As Object Implements VCConfiguration.Tools
        Get
            Return mTools
        End Get
    End Property

    ''' <summary>OutDir, by default that of the C++ build ($(SolutionDir)$(Configuration)\ for Win32, else with the platform).</summary>
    Public Property OutputDirectory As String Implements VCConfiguration.OutputDirectory
        Get
            Return If(GetValue(Nothing, "OutDir"), If(mName.EndsWith("|Win32"), "$(SolutionDir)$(Configuration)\", "$(SolutionDir)$(Platform)\$(Configuration)\"))
        End Get
        Set(value As String)
            SetValue(Nothing, "OutDir", value)
        End Set
    End Property

    ''' <summary>The CLR support (CLRSupport) the configuration compiles with.</summary>
    Public Property ManagedExtensions As compileAsManagedOptions Implements VCConfiguration.ManagedExtensions
        Get
            Select Case If(GetValue(Nothing, "CLRSupport"), "").ToLowerInvariant()
                Case "true" : Return compileAsManagedOptions.managedAssembly
                Case "pure" : Return compileAsManagedOptions.managedAssemblyPure
                Case "safe" : Return compileAsManagedOptions.managedAssemblySafe
                Case Else : Return compileAsManagedOptions.managedNotSet
            End Select
        End Get
        Set(value As compileAsManagedOptions)
            Throw New NotImplementedException()
        End Set
    End Property

#Region "Members the package does not call"
    Public Property [IntermediateDirectory]() As String Implements VCConfiguration.IntermediateDirectory
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [DebugSettings]() As Object Implements VCConfiguration.DebugSettings
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [PrimaryOutput]() As String Implements VCConfiguration.PrimaryOutput
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ImportLibrary]() As String Implements VCConfiguration.ImportLibrary
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ProgramDatabase]() As String Implements VCConfiguration.ProgramDatabase
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [project]() As Object Implements VCConfiguration.project
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [FileTools]() As IVCCollection Implements VCConfiguration.FileTools
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [ConfigurationName]() As String Implements VCConfiguration.ConfigurationName
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [UpToDate]() As Boolean Implements VCConfiguration.UpToDate
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [ConfigurationType]() As ConfigurationTypes Implements VCConfiguration.ConfigurationType
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As ConfigurationTypes)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [InheritedPropertySheets]() As String Implements VCConfiguration.InheritedPropertySheets
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [DEPRECATED1]() As Boolean Implements VCConfiguration.DEPRECATED1
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [useOfMfc]() As useOfMfc Implements VCConfiguration.useOfMfc
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As useOfMfc)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [useOfATL]() As useOfATL Implements VCConfiguration.useOfATL
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As useOfATL)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [ATLMinimizesCRunTimeLibraryUsage]() As Boolean Implements VCConfiguration.ATLMinimizesCRunTimeLibraryUsage
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [CharacterSet]() As charSet Implements VCConfiguration.CharacterSet
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As charSet)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [DeleteExtensionsOnClean]() As String Implements VCConfiguration.DeleteExtensionsOnClean
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [WholeProgramOptimization]() As WholeProgramOptimizationTypes Implements VCConfiguration.WholeProgramOptimization
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As WholeProgramOptimizationTypes)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [RegisterOutput]() As Boolean Implements VCConfiguration.RegisterOutput
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [PerUserRedirection]() As Boolean Implements VCConfiguration.PerUserRedirection
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [PropertySheets]() As Object Implements VCConfiguration.PropertySheets
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [VCProjectEngine]() As Object Implements VCConfiguration.VCProjectEngine
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [SatelliteDLLs]() As String Implements VCConfiguration.SatelliteDLLs
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [ExcludeBuckets]() As String Implements VCConfiguration.ExcludeBuckets
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [BuildLogFile]() As String Implements VCConfiguration.BuildLogFile
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [SqlDeploySource]() As Boolean Implements VCConfiguration.SqlDeploySource
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [SqlDebugScript]() As String Implements VCConfiguration.SqlDebugScript
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [SqlPreDeployScript]() As String Implements VCConfiguration.SqlPreDeployScript
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [SqlPostDeployScript]() As String Implements VCConfiguration.SqlPostDeployScript
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [SqlPermissionLevel]() As eSqlClrPermissionLevel Implements VCConfiguration.SqlPermissionLevel
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As eSqlClrPermissionLevel)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [IntrinsicPropertySheets]() As String Implements VCConfiguration.IntrinsicPropertySheets
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [DeploymentTool]() As Object Implements VCConfiguration.DeploymentTool
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [SqlAssemblyOwner]() As String Implements VCConfiguration.SqlAssemblyOwner
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [EnableManagedIncrementalBuild]() As optManagedIncrementalBuild Implements VCConfiguration.EnableManagedIncrementalBuild
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As optManagedIncrementalBuild)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [Rules]() As IVCCollection Implements VCConfiguration.Rules
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Sub [Delete]() Implements VCConfiguration.Delete
        Throw New NotImplementedException()
    End Sub
    Public Sub [Build]() Implements VCConfiguration.Build
        Throw New NotImplementedException()
    End Sub
    Public Sub [Rebuild]() Implements VCConfiguration.Rebuild
        Throw New NotImplementedException()
    End Sub
    Public Sub [Clean]() Implements VCConfiguration.Clean
        Throw New NotImplementedException()
    End Sub
    Public Function [MatchName]([NameToMatch] As String, [FullOnly] As Boolean) As Boolean Implements VCConfiguration.MatchName
        Throw New NotImplementedException()
    End Function
    Public Sub [CopyTo]([Config] As Object) Implements VCConfiguration.CopyTo
        Throw New NotImplementedException()
    End Sub
    Public Function [Evaluate]([In] As String) As String Implements VCConfiguration.Evaluate
        Throw New NotImplementedException()
    End Function
    Public Sub [StopBuild]() Implements VCConfiguration.StopBuild
        Throw New NotImplementedException()
    End Sub
    Public Sub [WaitForBuild]() Implements VCConfiguration.WaitForBuild
        Throw New NotImplementedException()
    End Sub
    Public Sub [ClearToolProperty]([pTool] As Object, [bstrPropertyName] As String) Implements VCConfiguration.ClearToolProperty
        Throw New NotImplementedException()
    End Sub
    Public Sub [Deploy]() Implements VCConfiguration.Deploy
        Throw New NotImplementedException()
    End Sub
    Public Sub [BuildWithPropertySheet]([pPropertySheet] As VCPropertySheet, [buildType] As BuildWithPropertySheetType) Implements VCConfiguration.BuildWithPropertySheet
        Throw New NotImplementedException()
    End Sub
    Public Sub [BuildWithPropertySheetPath]([propertySheetPath] As String, [buildType] As BuildWithPropertySheetType) Implements VCConfiguration.BuildWithPropertySheetPath
        Throw New NotImplementedException()
    End Sub
    Public Sub [Relink]() Implements VCConfiguration.Relink
        Throw New NotImplementedException()
    End Sub
    Public Function [AddPropertySheet]([FileName] As String) As VCPropertySheet Implements VCConfiguration.AddPropertySheet
        Throw New NotImplementedException()
    End Function
    Public Function [RemovePropertySheet]([pPropertySheet] As VCPropertySheet) As Boolean Implements VCConfiguration.RemovePropertySheet
        Throw New NotImplementedException()
    End Function
    Public Sub [MovePropertySheet]([pPropertySheet] As VCPropertySheet, [bMoveImportLaterInEvaluation] As Boolean) Implements VCConfiguration.MovePropertySheet
        Throw New NotImplementedException()
    End Sub
    Public Function [IsBuildActionSupported]([bldType] As bldActionTypes) As Boolean Implements VCConfiguration.IsBuildActionSupported
        Throw New NotImplementedException()
    End Function
    Public Sub [BuildWithProperty]([bldType] As bldActionTypes, [bstrPropertyName] As String, [bstrPropertyValue] As String, [callback] As IVCBuildCompleteCallback) Implements VCConfiguration.BuildWithProperty
        Throw New NotImplementedException()
    End Sub
    Public Sub [BuildAndCallback]([buildType] As bldActionTypes, [callback] As IVCBuildCompleteCallback) Implements VCConfiguration.BuildAndCallback
        Throw New NotImplementedException()
    End Sub
    Public Function [GetEvaluatedPropertyValue]([bstrPropertyName] As String) As String Implements VCConfiguration.GetEvaluatedPropertyValue
        Throw New NotImplementedException()
    End Function
    Public Function [GetUnevaluatedPropertyValue]([bstrPropertyName] As String) As String Implements VCConfiguration.GetUnevaluatedPropertyValue
        Throw New NotImplementedException()
    End Function
    Public Function [GetVCService](ByRef [guid] As Guid) As Object Implements VCConfiguration.GetVCService
        Throw New NotImplementedException()
    End Function
    Public Function [IsUpToDate]([logger] As Object) As Boolean Implements VCConfiguration.IsUpToDate
        Throw New NotImplementedException()
    End Function
    Public Function [CollectIntelliSenseInfo]() As Object Implements VCConfiguration.CollectIntelliSenseInfo
        Throw New NotImplementedException()
    End Function
#End Region
End Class

''' <summary>The platform of a configuration (Win32, x64, ...).</summary>
Public Class VCPlatformStandIn
    Implements VCPlatform

    Private ReadOnly mName As String

    Public Sub New(name As String)
        mName = name
    End Sub

    Public ReadOnly Property Name As String Implements VCPlatform.Name
        Get
            Return mName
        End Get
    End Property

#Region "Members the package does not call"
    Public Property [ExecutableDirectories]() As String Implements VCPlatform.ExecutableDirectories
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [IncludeDirectories]() As String Implements VCPlatform.IncludeDirectories
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [ReferenceDirectories]() As String Implements VCPlatform.ReferenceDirectories
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [LibraryDirectories]() As String Implements VCPlatform.LibraryDirectories
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [SourceDirectories]() As String Implements VCPlatform.SourceDirectories
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [ExcludeDirectories]() As String Implements VCPlatform.ExcludeDirectories
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [Tools]() As Object Implements VCPlatform.Tools
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [VCProjectEngine]() As Object Implements VCPlatform.VCProjectEngine
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [DefaultDirectory]() As String Implements VCPlatform.DefaultDirectory
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [DeploymentTool]() As Object Implements VCPlatform.DeploymentTool
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [DebuggerTool]() As Object Implements VCPlatform.DebuggerTool
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [GeneralPageTool]() As Object Implements VCPlatform.GeneralPageTool
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [NumberOfPlatformMacros]() As Integer Implements VCPlatform.NumberOfPlatformMacros
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [PlatformMacro]([Index] As Integer) As String Implements VCPlatform.PlatformMacro
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [DisableAlternateDebuggers]() As Boolean Implements VCPlatform.DisableAlternateDebuggers
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ExecutableExtensions]() As String Implements VCPlatform.ExecutableExtensions
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [DumpfileExtensions]() As String Implements VCPlatform.DumpfileExtensions
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function [MatchName]([NameToMatch] As String, [FullOnly] As Boolean) As Boolean Implements VCPlatform.MatchName
        Throw New NotImplementedException()
    End Function
    Public Function [Evaluate]([In] As String) As String Implements VCPlatform.Evaluate
        Throw New NotImplementedException()
    End Function
    Public Sub [CommitChanges]() Implements VCPlatform.CommitChanges
        Throw New NotImplementedException()
    End Sub
    Public Function [GetToolNameForKeyword]([keyword] As String) As String Implements VCPlatform.GetToolNameForKeyword
        Throw New NotImplementedException()
    End Function
    Public Function [GetMacroValue]([In] As String) As String Implements VCPlatform.GetMacroValue
        Throw New NotImplementedException()
    End Function
    Public Function [IsExecutable]([Path] As String) As Boolean Implements VCPlatform.IsExecutable
        Throw New NotImplementedException()
    End Function
    Public Function [IsDumpfile]([Path] As String) As Boolean Implements VCPlatform.IsDumpfile
        Throw New NotImplementedException()
    End Function
#End Region
End Class

''' <summary>The compiler settings of a configuration (its ClCompile item definition).</summary>
Public Class VCCLCompilerToolStandIn
    Implements VCCLCompilerTool

    Private ReadOnly mConfiguration As VCConfigurationStandIn

    Public Sub New(configuration As VCConfigurationStandIn)
        mConfiguration = configuration
    End Sub

    Public Property AdditionalIncludeDirectories As String Implements VCCLCompilerTool.AdditionalIncludeDirectories
        Get
            Return If(mConfiguration.GetValue("ClCompile", "AdditionalIncludeDirectories"), "")
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property

    ''' <summary>
    ''' The folders the compiler searches, as full paths: the additional include directories, then the
    ''' project's IncludePath; folders named through other macros (the C++ toolset's) are left out.
    ''' </summary>
    Public ReadOnly Property FullIncludePath As String Implements VCCLCompilerTool.FullIncludePath
        Get
            ' Only the four macros ExpandMacros knows are replaced, where the real tool evaluates
            ' every MSBuild macro. A missing IncludePath joins as an empty string. For example,
            ' AdditionalIncludeDirectories "$(ProjectDir)inc;%(AdditionalIncludeDirectories)" with
            ' no IncludePath splits into "$(ProjectDir)inc", "%(AdditionalIncludeDirectories)" and
            ' "". The first of these becomes the project folder followed by a separator and "inc".
            Dim folders = (AdditionalIncludeDirectories & ";" & mConfiguration.GetValue(Nothing, "IncludePath")).Split(";"c).Select(Function(f) mConfiguration.ExpandMacros(f.Trim()))
            ' Entries that still hold "%(" are dropped rather than resolved, as are empty ones. So
            ' the inherited %(AdditionalIncludeDirectories) contributes nothing here, though the
            ' real FullIncludePath includes the folders it stands for. In the example above only
            ' the project's inc folder remains, converted by the project file's ToFull, and
            ' entries that appear twice are kept twice.
            Return String.Join(";", folders.Where(Function(f) f.Length > 0 AndAlso Not f.Contains("$(") AndAlso Not f.Contains("%(")).Select(Function(f) mConfiguration.Owner.File.ToFull(f)))
        End Get
    End Property

#Region "Members the package does not call"
    Public Property [AdditionalOptions]() As String Implements VCCLCompilerTool.AdditionalOptions
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [toolName]() As String Implements VCCLCompilerTool.toolName
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [WarningLevel]() As warningLevelOption Implements VCCLCompilerTool.WarningLevel
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As warningLevelOption)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [WarnAsError]() As Boolean Implements VCCLCompilerTool.WarnAsError
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [SuppressStartupBanner]() As Boolean Implements VCCLCompilerTool.SuppressStartupBanner
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [Detect64BitPortabilityProblems]() As Boolean Implements VCCLCompilerTool.Detect64BitPortabilityProblems
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [DebugInformationFormat]() As debugOption Implements VCCLCompilerTool.DebugInformationFormat
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As debugOption)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [CompileAsManaged]() As compileAsManagedOptions Implements VCCLCompilerTool.CompileAsManaged
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As compileAsManagedOptions)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [AdditionalUsingDirectories]() As String Implements VCCLCompilerTool.AdditionalUsingDirectories
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [Optimization]() As optimizeOption Implements VCCLCompilerTool.Optimization
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As optimizeOption)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [InlineFunctionExpansion]() As inlineExpansionOption Implements VCCLCompilerTool.InlineFunctionExpansion
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As inlineExpansionOption)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [EnableIntrinsicFunctions]() As Boolean Implements VCCLCompilerTool.EnableIntrinsicFunctions
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [FavorSizeOrSpeed]() As favorSizeOrSpeedOption Implements VCCLCompilerTool.FavorSizeOrSpeed
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As favorSizeOrSpeedOption)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [OmitFramePointers]() As Boolean Implements VCCLCompilerTool.OmitFramePointers
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [EnableFiberSafeOptimizations]() As Boolean Implements VCCLCompilerTool.EnableFiberSafeOptimizations
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [WholeProgramOptimization]() As Boolean Implements VCCLCompilerTool.WholeProgramOptimization
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [PreprocessorDefinitions]() As String Implements VCCLCompilerTool.PreprocessorDefinitions
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [IgnoreStandardIncludePath]() As Boolean Implements VCCLCompilerTool.IgnoreStandardIncludePath
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [GeneratePreprocessedFile]() As preprocessOption Implements VCCLCompilerTool.GeneratePreprocessedFile
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As preprocessOption)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [KeepComments]() As Boolean Implements VCCLCompilerTool.KeepComments
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [StringPooling]() As Boolean Implements VCCLCompilerTool.StringPooling
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [MinimalRebuild]() As Boolean Implements VCCLCompilerTool.MinimalRebuild
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [ExceptionHandling]() As cppExceptionHandling Implements VCCLCompilerTool.ExceptionHandling
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As cppExceptionHandling)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [BasicRuntimeChecks]() As basicRuntimeCheckOption Implements VCCLCompilerTool.BasicRuntimeChecks
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As basicRuntimeCheckOption)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [SmallerTypeCheck]() As Boolean Implements VCCLCompilerTool.SmallerTypeCheck
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [RuntimeLibrary]() As runtimeLibraryOption Implements VCCLCompilerTool.RuntimeLibrary
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As runtimeLibraryOption)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [StructMemberAlignment]() As structMemberAlignOption Implements VCCLCompilerTool.StructMemberAlignment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As structMemberAlignOption)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [BufferSecurityCheck]() As Boolean Implements VCCLCompilerTool.BufferSecurityCheck
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [EnableFunctionLevelLinking]() As Boolean Implements VCCLCompilerTool.EnableFunctionLevelLinking
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [floatingPointModel]() As floatingPointModel Implements VCCLCompilerTool.floatingPointModel
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As floatingPointModel)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [FloatingPointExceptions]() As Boolean Implements VCCLCompilerTool.FloatingPointExceptions
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [DisableLanguageExtensions]() As Boolean Implements VCCLCompilerTool.DisableLanguageExtensions
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [DefaultCharIsUnsigned]() As Boolean Implements VCCLCompilerTool.DefaultCharIsUnsigned
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [TreatWChar_tAsBuiltInType]() As Boolean Implements VCCLCompilerTool.TreatWChar_tAsBuiltInType
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [ForceConformanceInForLoopScope]() As Boolean Implements VCCLCompilerTool.ForceConformanceInForLoopScope
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [RuntimeTypeInfo]() As Boolean Implements VCCLCompilerTool.RuntimeTypeInfo
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [OpenMP]() As Boolean Implements VCCLCompilerTool.OpenMP
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [UsePrecompiledHeader]() As pchOption Implements VCCLCompilerTool.UsePrecompiledHeader
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As pchOption)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [PrecompiledHeaderThrough]() As String Implements VCCLCompilerTool.PrecompiledHeaderThrough
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [PrecompiledHeaderFile]() As String Implements VCCLCompilerTool.PrecompiledHeaderFile
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [ExpandAttributedSource]() As Boolean Implements VCCLCompilerTool.ExpandAttributedSource
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [AssemblerOutput]() As asmListingOption Implements VCCLCompilerTool.AssemblerOutput
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As asmListingOption)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [AssemblerListingLocation]() As String Implements VCCLCompilerTool.AssemblerListingLocation
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [ObjectFile]() As String Implements VCCLCompilerTool.ObjectFile
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [ProgramDataBaseFileName]() As String Implements VCCLCompilerTool.ProgramDataBaseFileName
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [BrowseInformation]() As browseInfoOption Implements VCCLCompilerTool.BrowseInformation
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As browseInfoOption)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [BrowseInformationFile]() As String Implements VCCLCompilerTool.BrowseInformationFile
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [CallingConvention]() As callingConventionOption Implements VCCLCompilerTool.CallingConvention
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As callingConventionOption)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [CompileAs]() As CompileAsOptions Implements VCCLCompilerTool.CompileAs
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As CompileAsOptions)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [DisableSpecificWarnings]() As String Implements VCCLCompilerTool.DisableSpecificWarnings
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [ForcedIncludeFiles]() As String Implements VCCLCompilerTool.ForcedIncludeFiles
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [ForcedUsingFiles]() As String Implements VCCLCompilerTool.ForcedUsingFiles
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [ShowIncludes]() As Boolean Implements VCCLCompilerTool.ShowIncludes
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [UndefinePreprocessorDefinitions]() As String Implements VCCLCompilerTool.UndefinePreprocessorDefinitions
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [UndefineAllPreprocessorDefinitions]() As Boolean Implements VCCLCompilerTool.UndefineAllPreprocessorDefinitions
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [EnablePREfast]() As Boolean Implements VCCLCompilerTool.EnablePREfast
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [ToolPath]() As String Implements VCCLCompilerTool.ToolPath
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [VCProjectEngine]() As Object Implements VCCLCompilerTool.VCProjectEngine
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [CompileOnly]() As Boolean Implements VCCLCompilerTool.CompileOnly
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [ToolKind]() As String Implements VCCLCompilerTool.ToolKind
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [EnableEnhancedInstructionSet]() As enhancedInstructionSetType Implements VCCLCompilerTool.EnableEnhancedInstructionSet
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As enhancedInstructionSetType)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [ExecutionBucket]() As Integer Implements VCCLCompilerTool.ExecutionBucket
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [UseUnicodeResponseFiles]() As Boolean Implements VCCLCompilerTool.UseUnicodeResponseFiles
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [GenerateXMLDocumentationFiles]() As Boolean Implements VCCLCompilerTool.GenerateXMLDocumentationFiles
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [XMLDocumentationFileName]() As String Implements VCCLCompilerTool.XMLDocumentationFileName
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [UseFullPaths]() As Boolean Implements VCCLCompilerTool.UseFullPaths
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [OmitDefaultLibName]() As Boolean Implements VCCLCompilerTool.OmitDefaultLibName
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [ErrorReporting]() As compilerErrorReportingType Implements VCCLCompilerTool.ErrorReporting
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As compilerErrorReportingType)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Function [get_PropertyOption]([Prop] As String, [dispidProp] As Integer) As String Implements VCCLCompilerTool.get_PropertyOption
        Throw New NotImplementedException()
    End Function
#End Region
End Class

''' <summary>The resource compiler settings of a configuration (its ResourceCompile item definition).</summary>
Public Class VCResourceCompilerToolStandIn
    Implements VCResourceCompilerTool

    Private ReadOnly mConfiguration As VCConfigurationStandIn

    Public Sub New(configuration As VCConfigurationStandIn)
        mConfiguration = configuration
    End Sub

    Public Property PreprocessorDefinitions As String Implements VCResourceCompilerTool.PreprocessorDefinitions
        Get
            Return If(mConfiguration.GetValue("ResourceCompile", "PreprocessorDefinitions"), "")
        End Get
        Set(value As String)
            mConfiguration.SetValue("ResourceCompile", "PreprocessorDefinitions", value)
        End Set
    End Property

    ''' <summary>The language of the resources (Culture, written in hexadecimal as Visual Studio does, e.g. 0x0407).</summary>
    Public Property Culture As enumResourceLangID Implements VCResourceCompilerTool.Culture
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As enumResourceLangID)
            mConfiguration.SetValue("ResourceCompile", "Culture", "0x" & CInt(value).ToString("X4"))
        End Set
    End Property

#Region "Members the package does not call"
    Public ReadOnly Property [toolName]() As String Implements VCResourceCompilerTool.toolName
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [AdditionalOptions]() As String Implements VCResourceCompilerTool.AdditionalOptions
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [AdditionalIncludeDirectories]() As String Implements VCResourceCompilerTool.AdditionalIncludeDirectories
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [IgnoreStandardIncludePath]() As Boolean Implements VCResourceCompilerTool.IgnoreStandardIncludePath
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [ShowProgress]() As Boolean Implements VCResourceCompilerTool.ShowProgress
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [ResourceOutputFileName]() As String Implements VCResourceCompilerTool.ResourceOutputFileName
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [ToolPath]() As String Implements VCResourceCompilerTool.ToolPath
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [FullIncludePath]() As String Implements VCResourceCompilerTool.FullIncludePath
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [VCProjectEngine]() As Object Implements VCResourceCompilerTool.VCProjectEngine
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ToolKind]() As String Implements VCResourceCompilerTool.ToolKind
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [ExecutionBucket]() As Integer Implements VCResourceCompilerTool.ExecutionBucket
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Function [get_PropertyOption]([Prop] As String, [dispidProp] As Integer) As String Implements VCResourceCompilerTool.get_PropertyOption
        Throw New NotImplementedException()
    End Function
#End Region
End Class
