' Part of the Visual Studio stand-in (VsHost): the items of a project (EnvDTE.ProjectItem,
' EnvDTE.ProjectItems): files, folders, files nested under the file they depend on, and in solution
' folders their files and nested projects. Adding, removing, deleting and changing items writes the
' project file (and the files on disk) at once.
Imports System.IO

Public Class ProjectItemStandIn
    Implements EnvDTE.ProjectItem

    Friend ReadOnly Project As ProjectStandIn
    ''' <summary>The file's entry in the project file; Nothing for folders and the items of solution folders.</summary>
    Friend FileItem As ProjectFileItem
    Friend ReadOnly IsFolder As Boolean
    ''' <summary>The nested project a solution folder's item stands for.</summary>
    Friend ReadOnly SubProjectValue As ProjectStandIn
    Private ReadOnly mIsSolutionItem As Boolean
    Private ReadOnly mFullPath As String
    Private ReadOnly mChildren As ProjectItemsStandIn
    Private ReadOnly mProperties As PropertiesStandIn
    Private mVSProjectItem As VSProjectItemStandIn

    ''' <summary>The collection the item is in.</summary>
    Friend Owner As ProjectItemsStandIn

    ''' <summary>A file of the project.</summary>
    Friend Sub New(project As ProjectStandIn, fileItem As ProjectFileItem)
        Me.New(project, fileItem.FullPath, False, False, Nothing)
        Me.FileItem = fileItem
    End Sub

    ''' <summary>A folder of the project.</summary>
    Friend Sub New(project As ProjectStandIn, folderPath As String)
        Me.New(project, folderPath.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar, True, False, Nothing)
    End Sub

    ''' <summary>A file of a solution folder.</summary>
    Friend Sub New(project As ProjectStandIn, filePath As String, isSolutionItem As Boolean)
        Me.New(project, filePath, False, isSolutionItem, Nothing)
    End Sub

    ''' <summary>A project nested in a solution folder.</summary>
    Friend Sub New(project As ProjectStandIn, subProject As ProjectStandIn)
        Me.New(project, subProject.FullName, False, True, subProject)
    End Sub

    Private Sub New(project As ProjectStandIn, fullPath As String, isFolder As Boolean, isSolutionItem As Boolean, subProject As ProjectStandIn)
        Me.Project = project
        mFullPath = fullPath
        Me.IsFolder = isFolder
        mIsSolutionItem = isSolutionItem
        SubProjectValue = subProject
        mChildren = New ProjectItemsStandIn(project, Me)
        mProperties = New PropertiesStandIn(project.Solution.HostDte, Me)
        AddProperties()
    End Sub

    Friend ReadOnly Property FullPath As String
        Get
            Return mFullPath
        End Get
    End Property

    Friend ReadOnly Property Children As ProjectItemsStandIn
        Get
            Return mChildren
        End Get
    End Property

    ''' <summary>The folder the item's file is in (a folder item: itself).</summary>
    Friend ReadOnly Property Directory As String
        Get
            Return If(IsFolder, mFullPath.TrimEnd(Path.DirectorySeparatorChar), Path.GetDirectoryName(mFullPath))
        End Get
    End Property

#Region "Properties"
    Private Sub AddProperties()
        If SubProjectValue IsNot Nothing Then Return
        mProperties.Add("FullPath", Function() mFullPath)
        mProperties.Add("LocalPath", Function() mFullPath)
        mProperties.Add("FileName", Function() Name)
        If IsFolder OrElse mIsSolutionItem Then Return
        mProperties.Add("URL", Function() New Uri(mFullPath).AbsoluteUri)
        mProperties.Add("Extension", Function() Path.GetExtension(mFullPath))
        mProperties.Add("ItemType", Function() FileItem.ItemType, Sub(v) Project.File.SetItemType(FileItem, CStr(v)))
        mProperties.Add("BuildAction", Function() BuildActionOf(FileItem.ItemType), Sub(v) Project.File.SetItemType(FileItem, ItemTypeOf(CType(v, VSLangProj.prjBuildAction))))
        mProperties.Add("CustomTool", Function() If(FileItem.GetMetadata("Generator"), ""), Sub(v) FileItem.SetMetadata("Generator", CStr(v)))
        mProperties.Add("CustomToolNamespace", Function() If(FileItem.GetMetadata("CustomToolNamespace"), ""), Sub(v) FileItem.SetMetadata("CustomToolNamespace", CStr(v)))
        mProperties.Add("SubType", Function() If(FileItem.GetMetadata("SubType"), ""), Sub(v) FileItem.SetMetadata("SubType", CStr(v)))
        mProperties.Add("IsDependentFile", Function() Not String.IsNullOrEmpty(FileItem.GetMetadata("DependentUpon")))
    End Sub

    Private Shared Function BuildActionOf(itemType As String) As VSLangProj.prjBuildAction
        Select Case itemType
            Case "Compile" : Return VSLangProj.prjBuildAction.prjBuildActionCompile
            Case "Content" : Return VSLangProj.prjBuildAction.prjBuildActionContent
            Case "EmbeddedResource" : Return VSLangProj.prjBuildAction.prjBuildActionEmbeddedResource
            Case Else : Return VSLangProj.prjBuildAction.prjBuildActionNone
        End Select
    End Function

    Private Shared Function ItemTypeOf(buildAction As VSLangProj.prjBuildAction) As String
        Select Case buildAction
            Case VSLangProj.prjBuildAction.prjBuildActionCompile : Return "Compile"
            Case VSLangProj.prjBuildAction.prjBuildActionContent : Return "Content"
            Case VSLangProj.prjBuildAction.prjBuildActionEmbeddedResource : Return "EmbeddedResource"
            Case Else : Return "None"
        End Select
    End Function
#End Region

    Public Property Name As String Implements EnvDTE.ProjectItem.Name
        Get
            If SubProjectValue IsNot Nothing Then Return SubProjectValue.Name
            Return Path.GetFileName(mFullPath.TrimEnd(Path.DirectorySeparatorChar))
        End Get
        Set(value As String)
            ' Setting Name throws NotImplementedException in this stub, unlike Visual Studio,
            ' where setting a project item's Name renames the item and its file.
            Throw New NotImplementedException()
        End Set
    End Property

    ''' <summary>The item's full path, whatever the index (Visual Studio counts from 1; the package also asks for 0).</summary>
    Public ReadOnly Property FileNames(index As Short) As String Implements EnvDTE.ProjectItem.FileNames
        Get
            Return mFullPath
        End Get
    End Property

    Public ReadOnly Property FileCount As Short Implements EnvDTE.ProjectItem.FileCount
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property Kind As String Implements EnvDTE.ProjectItem.Kind
        Get
            If mIsSolutionItem Then Return EnvDTE.Constants.vsProjectItemKindSolutionItems
            Return If(IsFolder, EnvDTE.Constants.vsProjectItemKindPhysicalFolder, EnvDTE.Constants.vsProjectItemKindPhysicalFile)
        End Get
    End Property

    Public ReadOnly Property ProjectItems As EnvDTE.ProjectItems Implements EnvDTE.ProjectItem.ProjectItems
        Get
            Return mChildren
        End Get
    End Property

    Public ReadOnly Property Properties As EnvDTE.Properties Implements EnvDTE.ProjectItem.Properties
        Get
            If SubProjectValue IsNot Nothing Then Return Nothing
            Return mProperties
        End Get
    End Property

    Public ReadOnly Property SubProject As EnvDTE.Project Implements EnvDTE.ProjectItem.SubProject
        Get
            Return SubProjectValue
        End Get
    End Property

    Public ReadOnly Property ContainingProject As EnvDTE.Project Implements EnvDTE.ProjectItem.ContainingProject
        Get
            Return Project
        End Get
    End Property

    Public ReadOnly Property Collection As EnvDTE.ProjectItems Implements EnvDTE.ProjectItem.Collection
        Get
            Return Owner
        End Get
    End Property

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.ProjectItem.DTE
        Get
            Return Project.Solution.HostDte
        End Get
    End Property

    ''' <summary>Files of VB and C# projects give their VSLangProj.VSProjectItem.</summary>
    Public ReadOnly Property [Object] As Object Implements EnvDTE.ProjectItem.Object
        Get
            If FileItem Is Nothing Then Return Nothing
            ' Every item that has an entry in the project file gets a VSProjectItemStandIn,
            ' including the files of a C++ project, unlike Visual Studio, where a C++ project's
            ' file gives a VCFile instead.
            If mVSProjectItem Is Nothing Then mVSProjectItem = New VSProjectItemStandIn(Me)
            Return mVSProjectItem
        End Get
    End Property

    Public ReadOnly Property FileCodeModel As EnvDTE.FileCodeModel Implements EnvDTE.ProjectItem.FileCodeModel
        Get
            If FileItem Is Nothing Then Return Nothing
            Return DocumentHooks.GetFileCodeModel(Me, mFullPath)
        End Get
    End Property

    Public ReadOnly Property Document As EnvDTE.Document Implements EnvDTE.ProjectItem.Document
        Get
            If IsFolder OrElse SubProjectValue IsNot Nothing Then Return Nothing
            Return DocumentHooks.GetDocument(mFullPath)
        End Get
    End Property

    Public ReadOnly Property IsOpen(Optional ViewKind As String = "{FFFFFFFF-FFFF-FFFF-FFFF-FFFFFFFFFFFF}") As Boolean Implements EnvDTE.ProjectItem.IsOpen
        Get
            If IsFolder OrElse SubProjectValue IsNot Nothing Then Return False
            Return DocumentHooks.IsOpen(mFullPath, ViewKind)
        End Get
    End Property

    Public Function Open(Optional ViewKind As String = "{00000000-0000-0000-0000-000000000000}") As EnvDTE.Window Implements EnvDTE.ProjectItem.Open
        If IsFolder OrElse SubProjectValue IsNot Nothing Then Throw New InvalidOperationException(Name & " is not a file.")
        Return DocumentHooks.OpenFile(Project.Solution.HostDte, Me, mFullPath, ViewKind)
    End Function

    Public Sub Save(Optional FileName As String = "") Implements EnvDTE.ProjectItem.Save
        DocumentHooks.SaveDocument(mFullPath, FileName)
    End Sub

    ''' <summary>Takes the item (and the items nested in it) out of the project; the files stay on disk.</summary>
    Public Sub Remove() Implements EnvDTE.ProjectItem.Remove
        For Each child In mChildren.List.ToList()
            child.Remove()
        Next
        If SubProjectValue IsNot Nothing Then
            Project.Solution.Remove(SubProjectValue)
            Return
        End If
        DocumentHooks.CloseDocument(mFullPath)
        If FileItem IsNot Nothing Then Project.File.RemoveItem(FileItem)
        If mIsSolutionItem Then Project.Solution.WriteSolutionItem(Project, mFullPath, False)
        If IsFolder AndAlso Project.File IsNot Nothing Then Project.File.RemoveFolder(mFullPath)
        If Owner IsNot Nothing Then Owner.Detach(Me)
        Project.Solution.HostDte.EventSource.RaiseItemRemoved(Me)
    End Sub

    ''' <summary>Removes the item from the project and deletes its file (or folder) from disk.</summary>
    Public Sub Delete() Implements EnvDTE.ProjectItem.Delete
        Remove()
        If IsFolder Then
            If IO.Directory.Exists(mFullPath) Then IO.Directory.Delete(mFullPath, True)
        ElseIf SubProjectValue Is Nothing AndAlso File.Exists(mFullPath) Then
            File.Delete(mFullPath)
        End If
    End Sub

#Region "Members the package does not call"
    Public Property [IsDirty]() As Boolean Implements EnvDTE.ProjectItem.IsDirty
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [Extender]([ExtenderName] As String) As Object Implements EnvDTE.ProjectItem.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ExtenderNames]() As Object Implements EnvDTE.ProjectItem.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ExtenderCATID]() As String Implements EnvDTE.ProjectItem.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    ''' <summary>
    ''' Saved and SaveAs throw NotImplementedException in this stub, unlike Visual Studio, where
    ''' Saved reports whether the item has unsaved changes and SaveAs saves it under a new name.
    ''' </summary>
    Public Property [Saved]() As Boolean Implements EnvDTE.ProjectItem.Saved
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [ConfigurationManager]() As EnvDTE.ConfigurationManager Implements EnvDTE.ProjectItem.ConfigurationManager
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function [SaveAs]([NewFileName] As String) As Boolean Implements EnvDTE.ProjectItem.SaveAs
        Throw New NotImplementedException()
    End Function
    Public Sub [ExpandView]() Implements EnvDTE.ProjectItem.ExpandView
        Throw New NotImplementedException()
    End Sub
#End Region
End Class

''' <summary>The items of a project, folder or file (EnvDTE.ProjectItems); adding writes the project file.</summary>
Public Class ProjectItemsStandIn
    Implements EnvDTE.ProjectItems

    Private ReadOnly mProject As ProjectStandIn
    Private ReadOnly mParent As Object
    Friend ReadOnly List As New List(Of ProjectItemStandIn)

    ''' <summary>parent: the project, or the folder or file item whose items these are.</summary>
    Friend Sub New(project As ProjectStandIn, parent As Object)
        mProject = project
        mParent = parent
    End Sub

    Friend Sub Attach(item As ProjectItemStandIn)
        List.Add(item)
        item.Owner = Me
    End Sub

    Friend Sub Detach(item As ProjectItemStandIn)
        List.Remove(item)
        item.Owner = Nothing
    End Sub

    Private ReadOnly Property ParentItem As ProjectItemStandIn
        Get
            Return TryCast(mParent, ProjectItemStandIn)
        End Get
    End Property

    ''' <summary>The folder new files and folders of this collection go to.</summary>
    Private ReadOnly Property Directory As String
        Get
            Return If(ParentItem Is Nothing, mProject.Directory, ParentItem.Directory)
        End Get
    End Property

    Public ReadOnly Property Count As Integer Implements EnvDTE.ProjectItems.Count
        Get
            Return List.Count
        End Get
    End Property

    ''' <summary>By 1-based position or by name (any case); a missing one throws ArgumentException as in Visual Studio.</summary>
    Public Function Item(index As Object) As EnvDTE.ProjectItem Implements EnvDTE.ProjectItems.Item
        If TypeOf index Is String Then
            Dim found = List.FirstOrDefault(Function(i) String.Equals(i.Name, CStr(index), StringComparison.OrdinalIgnoreCase))
            If found Is Nothing Then Throw New ArgumentException("No item named " & CStr(index))
            Return found
        End If
        Dim n = Convert.ToInt32(index)
        If n < 1 OrElse n > List.Count Then Throw New ArgumentException("Index out of range: " & n)
        Return List(n - 1)
    End Function

    ''' <summary>Enumerates a copy, so the package may remove items while it walks them.</summary>
    Public Function GetEnumerator() As IEnumerator Implements EnvDTE.ProjectItems.GetEnumerator, IEnumerable.GetEnumerator
        Return List.ToList().GetEnumerator()
    End Function

    Public ReadOnly Property Parent As Object Implements EnvDTE.ProjectItems.Parent
        Get
            Return mParent
        End Get
    End Property

    Public ReadOnly Property ContainingProject As EnvDTE.Project Implements EnvDTE.ProjectItems.ContainingProject
        Get
            Return mProject
        End Get
    End Property

    Public ReadOnly Property Kind As String Implements EnvDTE.ProjectItems.Kind
        Get
            Return mProject.Kind
        End Get
    End Property

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.ProjectItems.DTE
        Get
            Return mProject.Solution.HostDte
        End Get
    End Property

    ''' <summary>
    ''' Adds an existing file to the project (an item of the type its extension gives) and returns its item; a file already
    ''' in the project returns its item. Added to a file's items, it becomes dependent on that file; else it goes to the folder of its path.
    ''' </summary>
    Public Function AddFromFile(FileName As String) As EnvDTE.ProjectItem Implements EnvDTE.ProjectItems.AddFromFile
        If mProject.IsSolutionFolder Then Return AddSolutionItem(FileName)
        If mProject.File Is Nothing Then Throw New InvalidOperationException("Files cannot be added to " & mProject.Name)
        Dim full = mProject.File.ToFull(FileName)
        Dim existing = mProject.FindItem(full)
        If existing IsNot Nothing AndAlso Not existing.IsFolder Then Return existing
        Dim fileItem = mProject.File.AddItem(mProject.DefaultItemType(full), full)
        Dim item As New ProjectItemStandIn(mProject, fileItem)
        Dim parentFile = ParentItem
        If parentFile IsNot Nothing AndAlso Not parentFile.IsFolder Then
            Dim dependentUpon = If(String.Equals(Path.GetDirectoryName(full), parentFile.Directory, StringComparison.OrdinalIgnoreCase),
                                   parentFile.Name, mProject.File.ToRelative(parentFile.FullPath))
            fileItem.SetMetadata("DependentUpon", dependentUpon)
            Attach(item)
        Else
            mProject.PlaceByPath(item)
        End If
        mProject.Solution.HostDte.EventSource.RaiseItemAdded(item)
        Return item
    End Function

    ''' <summary>A solution folder's file: written into the folder's SolutionItems section of the .sln.</summary>
    Private Function AddSolutionItem(FileName As String) As EnvDTE.ProjectItem
        Dim full = mProject.Solution.ToFull(FileName)
        Dim existing = List.FirstOrDefault(Function(i) i.SubProjectValue Is Nothing AndAlso String.Equals(i.FullPath, full, StringComparison.OrdinalIgnoreCase))
        If existing IsNot Nothing Then Return existing
        Dim item As New ProjectItemStandIn(mProject, full, isSolutionItem:=True)
        Attach(item)
        mProject.Solution.WriteSolutionItem(mProject, full, True)
        mProject.Solution.HostDte.EventSource.RaiseItemAdded(item)
        Return item
    End Function

    ''' <summary>Copies the template file into this collection's folder under the given name and adds it.</summary>
    Public Function AddFromTemplate(FileName As String, Name As String) As EnvDTE.ProjectItem Implements EnvDTE.ProjectItems.AddFromTemplate
        Dim template = mProject.File.ToFull(FileName)
        Dim target = Path.Combine(Directory, Name)
        ' The template file is copied as it stands and then added, so a .vstemplate file is not
        ' run as a template the way Visual Studio runs one.
        File.Copy(template, target, True)
        Return AddFromFile(target)
    End Function

    ''' <summary>Creates the folder on disk and in the project file and returns its item.</summary>
    Public Function AddFolder(Name As String, Optional Kind As String = "{6BB5F8EF-4483-11D3-8BCF-00C04F8EC28C}") As EnvDTE.ProjectItem Implements EnvDTE.ProjectItems.AddFolder
        If mProject.File Is Nothing Then Throw New InvalidOperationException("Folders cannot be added to " & mProject.Name)
        If List.Any(Function(i) i.IsFolder AndAlso String.Equals(i.Name, Name, StringComparison.OrdinalIgnoreCase)) Then
            Throw New ArgumentException("The folder " & Name & " already exists in the project.")
        End If
        Dim full = Path.Combine(Directory, Name.Replace("\"c, Path.DirectorySeparatorChar))
        ' The Kind argument is ignored and the folder is always created on disk, unlike Visual
        ' Studio, where Kind chooses between a physical and a virtual folder.
        IO.Directory.CreateDirectory(full)
        mProject.File.AddFolder(mProject.File.ToRelative(full))
        Dim folder = mProject.EnsureFolder(full)
        mProject.Solution.HostDte.EventSource.RaiseItemAdded(folder)
        Return folder
    End Function

#Region "Members the package does not call"
    Public Function [AddFromDirectory]([Directory] As String) As EnvDTE.ProjectItem Implements EnvDTE.ProjectItems.AddFromDirectory
        Throw New NotImplementedException()
    End Function
    Public Function [AddFromFileCopy]([FilePath] As String) As EnvDTE.ProjectItem Implements EnvDTE.ProjectItems.AddFromFileCopy
        Throw New NotImplementedException()
    End Function
#End Region
End Class
