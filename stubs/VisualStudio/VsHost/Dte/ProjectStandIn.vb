' Part of the Visual Studio stand-in (VsHost): a project of the solution (EnvDTE.Project) over its
' MSBuild project file, with the properties the package reads and writes and the tree of its items
' (folders, files, files nested under the file they depend on). A solution folder is a project of kind
' vsProjectKindSolutionFolder whose items are its files and nested projects.
Imports System.IO

Public Class ProjectStandIn
    Implements EnvDTE.Project

    Friend Const KindVB As String = "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}"
    Friend Const KindCSharp As String = "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}"
    Friend Const KindCpp As String = "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}"
    Friend Const KindSolutionFolder As String = "{66A26720-8FB5-11D2-AA7E-00C04F688DDE}"
    Friend Const KindUnloaded As String = "{67294A52-A4F0-11D2-AA88-00C04F688DDE}"

    Friend ReadOnly Solution As SolutionStandIn
    ''' <summary>The project file; Nothing for a solution folder or a project that could not be read.</summary>
    Friend ReadOnly File As MsBuildProjectFile
    Private mName As String
    Private ReadOnly mFullName As String
    Private ReadOnly mKind As String
    Private ReadOnly mItems As ProjectItemsStandIn
    Private ReadOnly mProperties As PropertiesStandIn
    Private mObject As Object

    ''' <summary>The solution folder this project is nested in, or Nothing.</summary>
    Friend ParentFolder As ProjectStandIn
    ''' <summary>The project's GUID in the .sln.</summary>
    Friend ReadOnly ProjectGuid As String
    ''' <summary>The item of the solution folder that stands for this project.</summary>
    Friend FolderItem As ProjectItemStandIn

    Public Sub New(solution As SolutionStandIn, name As String, typeGuid As String, relativePath As String, Optional projectGuid As String = Nothing)
        Me.Solution = solution
        mName = name
        Me.ProjectGuid = If(projectGuid, Guid.NewGuid().ToString("B").ToUpperInvariant())
        mItems = New ProjectItemsStandIn(Me, Me)
        mProperties = New PropertiesStandIn(solution.HostDte, Me)
        If String.Equals(typeGuid, SolutionStandIn.SolutionFolderTypeGuid, StringComparison.OrdinalIgnoreCase) Then
            mKind = KindSolutionFolder
            mFullName = ""
            Return
        End If
        mFullName = solution.ToFull(relativePath)
        mKind = KindOfFile(mFullName)
        Try
            File = New MsBuildProjectFile(mFullName)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is Xml.XmlException OrElse TypeOf ex Is UnauthorizedAccessException
            Console.Error.WriteLine("VsHost: project " & mFullName & " not loaded: " & ex.Message)
            mKind = KindUnloaded
            Return
        End Try
        If mKind = "" Then mKind = typeGuid.ToUpperInvariant()
        AddProperties()
        LoadItems()
    End Sub

    ''' <summary>The project kind GUID Visual Studio gives a project file, by its language.</summary>
    Friend Shared Function KindOfFile(fullPath As String) As String
        Select Case Path.GetExtension(fullPath).ToLowerInvariant()
            Case ".vbproj" : Return KindVB
            Case ".csproj" : Return KindCSharp
            Case ".vcxproj", ".vcproj" : Return KindCpp
            Case Else : Return ""
        End Select
    End Function

    Friend ReadOnly Property Directory As String
        Get
            Return Path.GetDirectoryName(mFullName)
        End Get
    End Property

    Friend ReadOnly Property IsSolutionFolder As Boolean
        Get
            Return mKind = KindSolutionFolder
        End Get
    End Property

    Friend ReadOnly Property Items As ProjectItemsStandIn
        Get
            Return mItems
        End Get
    End Property

#Region "Properties"
    Private Sub AddProperties()
        Dim baseName = Path.GetFileNameWithoutExtension(mFullName)
        mProperties.Add("RootNamespace", Function() If(File.GetProperty("RootNamespace"), baseName), Sub(v) File.SetProperty("RootNamespace", CStr(v)))
        mProperties.Add("DefaultNamespace", Function() If(File.GetProperty("RootNamespace"), baseName), Sub(v) File.SetProperty("RootNamespace", CStr(v)))
        mProperties.Add("AssemblyName", Function() If(File.GetProperty("AssemblyName"), baseName), Sub(v) File.SetProperty("AssemblyName", CStr(v)))
        mProperties.Add("OutputType", Function() OutputTypeOf(File.GetProperty("OutputType")), Sub(v) File.SetProperty("OutputType", OutputTypeName(CType(v, VSLangProj.prjOutputType))))
        mProperties.Add("StartupObject", Function() If(File.GetProperty("StartupObject"), ""), Sub(v) File.SetProperty("StartupObject", CStr(v)))
        mProperties.Add("FullPath", Function() Directory & Path.DirectorySeparatorChar)
        mProperties.Add("LocalPath", Function() Directory & Path.DirectorySeparatorChar)
        mProperties.Add("FileName", Function() Path.GetFileName(mFullName))
    End Sub

    Private Shared Function OutputTypeOf(value As String) As VSLangProj.prjOutputType
        Select Case If(value, "").ToLowerInvariant()
            Case "winexe" : Return VSLangProj.prjOutputType.prjOutputTypeWinExe
            Case "exe" : Return VSLangProj.prjOutputType.prjOutputTypeExe
            Case Else : Return VSLangProj.prjOutputType.prjOutputTypeLibrary
        End Select
    End Function

    Private Shared Function OutputTypeName(value As VSLangProj.prjOutputType) As String
        Select Case value
            Case VSLangProj.prjOutputType.prjOutputTypeWinExe : Return "WinExe"
            Case VSLangProj.prjOutputType.prjOutputTypeExe : Return "Exe"
            Case Else : Return "Library"
        End Select
    End Function
#End Region

#Region "Items"
    ''' <summary>Builds the item tree: folders by path, files nested under the file they depend on.</summary>
    Private Sub LoadItems()
        For Each folder In File.Folders
            EnsureFolder(File.ToFull(folder))
        Next
        Dim byPath As New Dictionary(Of String, ProjectItemStandIn)(StringComparer.OrdinalIgnoreCase)
        For Each fileItem In File.Items
            byPath(fileItem.FullPath) = New ProjectItemStandIn(Me, fileItem)
        Next
        For Each item In byPath.Values
            Dim parent As ProjectItemStandIn = Nothing
            Dim dependentUpon = item.FileItem.GetMetadata("DependentUpon")
            If Not String.IsNullOrEmpty(dependentUpon) AndAlso
               byPath.TryGetValue(Path.GetFullPath(Path.Combine(Path.GetDirectoryName(item.FullPath), dependentUpon.Replace("\"c, Path.DirectorySeparatorChar))), parent) AndAlso
               parent IsNot item Then
                parent.Children.Attach(item)
            Else
                PlaceByPath(item)
            End If
        Next
    End Sub

    ''' <summary>Puts the item into the folder of its path (folders created as needed); items outside the project folder go to the top.</summary>
    Friend Sub PlaceByPath(item As ProjectItemStandIn)
        Dim folder = EnsureFolder(Path.GetDirectoryName(item.FullPath.TrimEnd(Path.DirectorySeparatorChar)))
        If folder Is Nothing Then mItems.Attach(item) Else folder.Children.Attach(item)
    End Sub

    ''' <summary>The folder item of a directory under the project folder, created in the tree when missing; Nothing for the project folder itself or a directory outside it.</summary>
    Friend Function EnsureFolder(fullDirectory As String) As ProjectItemStandIn
        Dim root = Directory.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim dir = fullDirectory.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        If Not dir.StartsWith(root, StringComparison.OrdinalIgnoreCase) OrElse dir.Length = root.Length Then Return Nothing
        Dim collection = mItems
        Dim current As ProjectItemStandIn = Nothing
        Dim walked = root
        For Each part In dir.Substring(root.Length).TrimEnd(Path.DirectorySeparatorChar).Split(Path.DirectorySeparatorChar)
            walked = walked & part & Path.DirectorySeparatorChar
            Dim existing = collection.List.FirstOrDefault(Function(i) i.IsFolder AndAlso String.Equals(i.Name, part, StringComparison.OrdinalIgnoreCase))
            If existing Is Nothing Then
                existing = New ProjectItemStandIn(Me, walked)
                collection.Attach(existing)
            End If
            current = existing
            collection = existing.Children
        Next
        Return current
    End Function

    ''' <summary>The item (file or folder) with this full path anywhere in the project, or Nothing.</summary>
    Friend Function FindItem(fullPath As String) As ProjectItemStandIn
        Dim target = fullPath.TrimEnd(Path.DirectorySeparatorChar)
        Return AllItems(mItems).FirstOrDefault(Function(i) i.SubProjectValue Is Nothing AndAlso String.Equals(i.FullPath.TrimEnd(Path.DirectorySeparatorChar), target, StringComparison.OrdinalIgnoreCase))
    End Function

    Friend Shared Iterator Function AllItems(items As ProjectItemsStandIn) As IEnumerable(Of ProjectItemStandIn)
        For Each i In items.List.ToList()
            Yield i
            For Each child In AllItems(i.Children)
                Yield child
            Next
        Next
    End Function

    ''' <summary>The item type Visual Studio gives a file added to the project, by its extension.</summary>
    Friend Function DefaultItemType(fullPath As String) As String
        Select Case Path.GetExtension(fullPath).ToLowerInvariant()
            Case ".vb" : Return If(mKind = KindVB, "Compile", "None")
            Case ".cs" : Return If(mKind = KindCSharp, "Compile", "None")
            Case ".resx" : Return "EmbeddedResource"
            Case ".xaml" : Return "Page"
            Case ".cpp", ".c", ".cxx" : Return If(mKind = KindCpp, "ClCompile", "None")
            Case ".h", ".hpp" : Return If(mKind = KindCpp, "ClInclude", "None")
            Case ".rc" : Return If(mKind = KindCpp, "ResourceCompile", "None")
            Case Else : Return "None"
        End Select
    End Function

    Friend Sub AddSolutionItem(fullPath As String)
        mItems.Attach(New ProjectItemStandIn(Me, fullPath, isSolutionItem:=True))
    End Sub

    Friend Sub AddSubProject(child As ProjectStandIn)
        child.ParentFolder = Me
        child.FolderItem = New ProjectItemStandIn(Me, child)
        mItems.Attach(child.FolderItem)
    End Sub

    Friend Sub RemoveSubProject(child As ProjectStandIn)
        mItems.Detach(child.FolderItem)
        child.ParentFolder = Nothing
        child.FolderItem = Nothing
    End Sub
#End Region

    Public Property Name As String Implements EnvDTE.Project.Name
        Get
            Return mName
        End Get
        Set(value As String)
            Solution.RenameProject(Me, value)
            mName = value
        End Set
    End Property

    Public ReadOnly Property FullName As String Implements EnvDTE.Project.FullName
        Get
            Return mFullName
        End Get
    End Property

    Public ReadOnly Property FileName As String Implements EnvDTE.Project.FileName
        Get
            Return mFullName
        End Get
    End Property

    ''' <summary>The project file's path relative to the solution folder; a solution folder's name.</summary>
    Public ReadOnly Property UniqueName As String Implements EnvDTE.Project.UniqueName
        Get
            Return If(IsSolutionFolder, mName, Solution.RelativeToSolution(mFullName))
        End Get
    End Property

    Public ReadOnly Property Kind As String Implements EnvDTE.Project.Kind
        Get
            Return mKind
        End Get
    End Property

    Public ReadOnly Property ProjectItems As EnvDTE.ProjectItems Implements EnvDTE.Project.ProjectItems
        Get
            Return mItems
        End Get
    End Property

    Public ReadOnly Property Properties As EnvDTE.Properties Implements EnvDTE.Project.Properties
        Get
            Return mProperties
        End Get
    End Property

    ''' <summary>VB and C# projects give their VSLangProj.VSProject, C++ projects their VCProject.</summary>
    Public ReadOnly Property [Object] As Object Implements EnvDTE.Project.Object
        Get
            If File Is Nothing Then Return Nothing
            If mObject Is Nothing AndAlso (mKind = KindVB OrElse mKind = KindCSharp) Then mObject = New VSProjectStandIn(Me)
            If mObject Is Nothing AndAlso mKind = KindCpp Then mObject = New VCProjectStandIn(Me)
            Return mObject
        End Get
    End Property

    Public ReadOnly Property CodeModel As EnvDTE.CodeModel Implements EnvDTE.Project.CodeModel
        Get
            If File Is Nothing Then Return Nothing
            Return DocumentHooks.GetCodeModel(Me)
        End Get
    End Property

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.Project.DTE
        Get
            Return Solution.HostDte
        End Get
    End Property

    Public ReadOnly Property Collection As EnvDTE.Projects Implements EnvDTE.Project.Collection
        Get
            Return Solution.Projects
        End Get
    End Property

    Public ReadOnly Property ParentProjectItem As EnvDTE.ProjectItem Implements EnvDTE.Project.ParentProjectItem
        Get
            Return FolderItem
        End Get
    End Property

    ''' <summary>Changes are written to the project file as they are made; Save has nothing left to write.</summary>
    Public Sub Save(Optional FileName As String = "") Implements EnvDTE.Project.Save
        ' FileName is ignored and the project file is always saved in place, unlike Visual Studio,
        ' which saves to FileName when one is given.
        If File IsNot Nothing Then File.Save()
    End Sub

    Public Property Saved As Boolean Implements EnvDTE.Project.Saved
        Get
            ' This always returns True and drops any value that is set, unlike Visual Studio,
            ' where Saved reports whether the project has unsaved changes.
            Return True
        End Get
        Set(value As Boolean)
        End Set
    End Property

#Region "Members the package does not call"
    Public Property [IsDirty]() As Boolean Implements EnvDTE.Project.IsDirty
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [Extender]([ExtenderName] As String) As Object Implements EnvDTE.Project.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ExtenderNames]() As Object Implements EnvDTE.Project.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ExtenderCATID]() As String Implements EnvDTE.Project.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    ''' <summary>
    ''' ConfigurationManager and Globals throw NotImplementedException in this stub, whereas Visual
    ''' Studio gives a loaded project's configuration manager and its globals store.
    ''' </summary>
    Public ReadOnly Property [ConfigurationManager]() As EnvDTE.ConfigurationManager Implements EnvDTE.Project.ConfigurationManager
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Globals]() As EnvDTE.Globals Implements EnvDTE.Project.Globals
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Sub [SaveAs]([NewFileName] As String) Implements EnvDTE.Project.SaveAs
        Throw New NotImplementedException()
    End Sub
    Public Sub [Delete]() Implements EnvDTE.Project.Delete
        Throw New NotImplementedException()
    End Sub
#End Region
End Class
