' Part of the Visual Studio stand-in (VsHost): the VB/C# project objects of VSLangProj: VSProject with
' its references and imports read from the project file, and VSProjectItem whose RunCustomTool runs the
' item's resource code generator (ResXFileCodeGenerator and its kin) as Visual Studio does.
Imports System.CodeDom.Compiler
Imports System.IO
Imports System.Resources.Tools

Public Class VSProjectStandIn
    Implements VSLangProj.VSProject

    Private ReadOnly mProject As ProjectStandIn

    Public Sub New(project As ProjectStandIn)
        mProject = project
    End Sub

    Public ReadOnly Property References As VSLangProj.References Implements VSLangProj.VSProject.References
        Get
            Return New ReferencesStandIn(mProject)
        End Get
    End Property

    Public ReadOnly Property [Imports] As VSLangProj.Imports Implements VSLangProj.VSProject.Imports
        Get
            Return New ImportsStandIn(mProject)
        End Get
    End Property

    Public ReadOnly Property Project As EnvDTE.Project Implements VSLangProj.VSProject.Project
        Get
            Return mProject
        End Get
    End Property

    Public ReadOnly Property DTE As EnvDTE.DTE Implements VSLangProj.VSProject.DTE
        Get
            Return mProject.DTE
        End Get
    End Property

#Region "Members the package does not call"
    ''' <summary>
    ''' These members throw NotImplementedException in this stub, where Visual Studio's VSProject
    ''' implements them.
    ''' </summary>
    Public ReadOnly Property [BuildManager]() As VSLangProj.BuildManager Implements VSLangProj.VSProject.BuildManager
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [WebReferencesFolder]() As EnvDTE.ProjectItem Implements VSLangProj.VSProject.WebReferencesFolder
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [TemplatePath]() As String Implements VSLangProj.VSProject.TemplatePath
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [WorkOffline]() As Boolean Implements VSLangProj.VSProject.WorkOffline
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [Events]() As VSLangProj.VSProjectEvents Implements VSLangProj.VSProject.Events
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function [CreateWebReferencesFolder]() As EnvDTE.ProjectItem Implements VSLangProj.VSProject.CreateWebReferencesFolder
        Throw New NotImplementedException()
    End Function
    Public Function [AddWebReference]([bstrUrl] As String) As EnvDTE.ProjectItem Implements VSLangProj.VSProject.AddWebReference
        Throw New NotImplementedException()
    End Function
    Public Sub [Refresh]() Implements VSLangProj.VSProject.Refresh
        Throw New NotImplementedException()
    End Sub
    Public Sub [CopyProject]([bstrDestFolder] As String, [bstrDestUNCPath] As String, [copyProjectOption] As VSLangProj.prjCopyProjectOption, [bstrUsername] As String, [bstrPassword] As String) Implements VSLangProj.VSProject.CopyProject
        Throw New NotImplementedException()
    End Sub
    Public Sub [Exec]([command] As VSLangProj.prjExecCommand, [bSuppressUI] As Integer, [varIn] As Object, ByRef [pVarOut] As Object) Implements VSLangProj.VSProject.Exec
        Throw New NotImplementedException()
    End Sub
    Public Sub [GenerateKeyPairFiles]([strPublicPrivateFile] As String, Optional [strPublicOnlyFile] As String = "0") Implements VSLangProj.VSProject.GenerateKeyPairFiles
        Throw New NotImplementedException()
    End Sub
    Public Function [GetUniqueFilename]([pDispatch] As Object, [bstrRoot] As String, [bstrDesiredExt] As String) As String Implements VSLangProj.VSProject.GetUniqueFilename
        Throw New NotImplementedException()
    End Function
#End Region
End Class

''' <summary>The project's references: assemblies, projects and packages named in the project file.</summary>
Public Class ReferencesStandIn
    Implements VSLangProj.References

    Private ReadOnly mProject As ProjectStandIn
    Private ReadOnly mList As New List(Of ReferenceStandIn)

    Public Sub New(project As ProjectStandIn)
        mProject = project
        For Each e In project.File.ItemElementsOf("Reference")
            Dim hint = e.Elements().FirstOrDefault(Function(m) m.Name.LocalName = "HintPath")?.Value
            mList.Add(New ReferenceStandIn(Me, project, CStr(e.Attribute("Include")).Split(","c)(0).Trim(), CStr(e.Attribute("Include")), Nothing, If(hint Is Nothing, Nothing, project.File.ToFull(hint))))
        Next
        For Each e In project.File.ItemElementsOf("PackageReference")
            mList.Add(New ReferenceStandIn(Me, project, CStr(e.Attribute("Include")), CStr(e.Attribute("Include")), Nothing))
        Next
        For Each e In project.File.ItemElementsOf("ProjectReference")
            Dim full = project.File.ToFull(CStr(e.Attribute("Include")))
            Dim source = project.Solution.AllProjects.FirstOrDefault(Function(p) String.Equals(p.FullName, full, StringComparison.OrdinalIgnoreCase))
            Dim name = If(source IsNot Nothing, source.Name, If(e.Elements().FirstOrDefault(Function(m) m.Name.LocalName = "Name")?.Value, Path.GetFileNameWithoutExtension(full)))
            mList.Add(New ReferenceStandIn(Me, project, name, full, source))
        Next
    End Sub

    Public ReadOnly Property Count As Integer Implements VSLangProj.References.Count
        Get
            Return mList.Count
        End Get
    End Property

    Public Function Item(index As Object) As VSLangProj.Reference Implements VSLangProj.References.Item
        If TypeOf index Is String Then Return Find(CStr(index))
        Return mList(Convert.ToInt32(index) - 1)
    End Function

    Public Function Find(bstrIdentity As String) As VSLangProj.Reference Implements VSLangProj.References.Find
        ' Visual Studio's Find looks a reference up by its Identity, while this stub compares
        ' Name, ignoring case.
        Return mList.FirstOrDefault(Function(r) String.Equals(r.Name, bstrIdentity, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function GetEnumerator() As IEnumerator Implements VSLangProj.References.GetEnumerator, IEnumerable.GetEnumerator
        Return mList.GetEnumerator()
    End Function

    ''' <summary>A reference to another project of the solution, written into the project file.</summary>
    Public Function AddProject(pProject As EnvDTE.Project) As VSLangProj.Reference Implements VSLangProj.References.AddProject
        Dim Source = DirectCast(pProject, ProjectStandIn)
        Dim Existing = Find(Source.Name)
        If Existing IsNot Nothing Then Return Existing
        mProject.File.AddReferenceItem("ProjectReference", Uri.UnescapeDataString(New Uri(mProject.FullName).MakeRelativeUri(New Uri(Source.FullName)).ToString()).Replace("/"c, "\"c))
        Dim Added As New ReferenceStandIn(Me, mProject, Source.Name, Source.FullName, Source)
        mList.Add(Added)
        Return Added
    End Function

    Public ReadOnly Property ContainingProject As EnvDTE.Project Implements VSLangProj.References.ContainingProject
        Get
            Return mProject
        End Get
    End Property

    Public ReadOnly Property DTE As EnvDTE.DTE Implements VSLangProj.References.DTE
        Get
            Return mProject.DTE
        End Get
    End Property

#Region "Members the package does not call"
    ''' <summary>
    ''' Visual Studio implements these; in this stub they throw NotImplementedException.
    ''' </summary>
    Public ReadOnly Property [Parent]() As Object Implements VSLangProj.References.Parent
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function [Add]([bstrPath] As String) As VSLangProj.Reference Implements VSLangProj.References.Add
        Throw New NotImplementedException()
    End Function
    Public Function [AddActiveX]([bstrTypeLibGuid] As String, Optional [lMajorVer] As Integer = 0, Optional [lMinorVer] As Integer = 0, Optional [lLocaleId] As Integer = 0, Optional [bstrWrapperTool] As String = "") As VSLangProj.Reference Implements VSLangProj.References.AddActiveX
        Throw New NotImplementedException()
    End Function
#End Region
End Class

''' <summary>One reference: its name and, for a project reference, the project.</summary>
Public Class ReferenceStandIn
    Implements VSLangProj.Reference

    Private ReadOnly mCollection As ReferencesStandIn
    Private ReadOnly mProject As ProjectStandIn
    Private ReadOnly mName As String
    Private ReadOnly mIdentity As String
    Private ReadOnly mSource As ProjectStandIn
    Private ReadOnly mHintPath As String

    Friend Sub New(collection As ReferencesStandIn, project As ProjectStandIn, name As String, identity As String, source As ProjectStandIn, Optional hintPath As String = Nothing)
        mCollection = collection
        mProject = project
        mName = name
        mIdentity = identity
        mSource = source
        mHintPath = hintPath
    End Sub

    ''' <summary>
    ''' The file of a referenced assembly, as Visual Studio resolves it: the HintPath, else the .NET
    ''' Framework reference assembly of that name (the targeting pack that NuGet restores for net48), else
    ''' the runtime's own assembly. Empty for a project or package reference.
    ''' </summary>
    Public ReadOnly Property [Path]() As String Implements VSLangProj.Reference.Path
        Get
            ' Visual Studio gives a project reference the path of the referenced project's built
            ' assembly, where this stub gives an empty string.
            If mSource IsNot Nothing Then Return ""
            If mHintPath IsNot Nothing AndAlso File.Exists(mHintPath) Then Return mHintPath
            ' Only fixed folders are probed: one reference-assembly package folder, its Facades
            ' and the running runtime's folder. Visual Studio instead reports the path that the
            ' build's reference resolution found.
            Dim packages = If(Environment.GetEnvironmentVariable("NUGET_PACKAGES"), IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".nuget", "packages"))
            Dim pack = IO.Path.Combine(packages, "microsoft.netframework.referenceassemblies.net48", "1.0.3", "build", ".NETFramework", "v4.8")
            For Each folder In {pack, IO.Path.Combine(pack, "Facades"), Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory()}
                Dim candidate = IO.Path.Combine(folder, mName & ".dll")
                If File.Exists(candidate) Then Return candidate
            Next
            Return ""
        End Get
    End Property

    Public ReadOnly Property Name As String Implements VSLangProj.Reference.Name
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property Identity As String Implements VSLangProj.Reference.Identity
        Get
            Return mIdentity
        End Get
    End Property

    Public ReadOnly Property SourceProject As EnvDTE.Project Implements VSLangProj.Reference.SourceProject
        Get
            Return mSource
        End Get
    End Property

    Public ReadOnly Property Type As VSLangProj.prjReferenceType Implements VSLangProj.Reference.Type
        Get
            ' Every reference reports the assembly type here, COM references included, which
            ' Visual Studio reports as prjReferenceTypeActiveX.
            Return VSLangProj.prjReferenceType.prjReferenceTypeAssembly
        End Get
    End Property

    Public ReadOnly Property Collection As VSLangProj.References Implements VSLangProj.Reference.Collection
        Get
            Return mCollection
        End Get
    End Property

    Public ReadOnly Property ContainingProject As EnvDTE.Project Implements VSLangProj.Reference.ContainingProject
        Get
            Return mProject
        End Get
    End Property

    Public ReadOnly Property DTE As EnvDTE.DTE Implements VSLangProj.Reference.DTE
        Get
            Return mProject.DTE
        End Get
    End Property

#Region "Members the package does not call"
    ''' <summary>
    ''' Each of these throws NotImplementedException here, while Visual Studio's Reference returns
    ''' the assembly's real details.
    ''' </summary>
    Public ReadOnly Property [Description]() As String Implements VSLangProj.Reference.Description
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Culture]() As String Implements VSLangProj.Reference.Culture
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [MajorVersion]() As Integer Implements VSLangProj.Reference.MajorVersion
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [MinorVersion]() As Integer Implements VSLangProj.Reference.MinorVersion
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [RevisionNumber]() As Integer Implements VSLangProj.Reference.RevisionNumber
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [BuildNumber]() As Integer Implements VSLangProj.Reference.BuildNumber
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [StrongName]() As Boolean Implements VSLangProj.Reference.StrongName
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [CopyLocal]() As Boolean Implements VSLangProj.Reference.CopyLocal
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [Extender]([ExtenderName] As String) As Object Implements VSLangProj.Reference.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ExtenderNames]() As Object Implements VSLangProj.Reference.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ExtenderCATID]() As String Implements VSLangProj.Reference.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [PublicKeyToken]() As String Implements VSLangProj.Reference.PublicKeyToken
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Version]() As String Implements VSLangProj.Reference.Version
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Sub [Remove]() Implements VSLangProj.Reference.Remove
        Throw New NotImplementedException()
    End Sub
#End Region
End Class

''' <summary>The project-wide imports (VB's Import items), 1-based.</summary>
Public Class ImportsStandIn
    Implements VSLangProj.Imports

    Private ReadOnly mProject As ProjectStandIn
    Private ReadOnly mList As List(Of String)

    Public Sub New(project As ProjectStandIn)
        mProject = project
        mList = project.File.ItemElementsOf("Import").Select(Function(e) CStr(e.Attribute("Include"))).Where(Function(s) s IsNot Nothing).ToList()
    End Sub

    Public ReadOnly Property Count As Integer Implements VSLangProj.Imports.Count
        Get
            Return mList.Count
        End Get
    End Property

    Public Function Item(lIndex As Integer) As String Implements VSLangProj.Imports.Item
        Return mList(lIndex - 1)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements VSLangProj.Imports.GetEnumerator, IEnumerable.GetEnumerator
        Return mList.GetEnumerator()
    End Function

    Public ReadOnly Property ContainingProject As EnvDTE.Project Implements VSLangProj.Imports.ContainingProject
        Get
            Return mProject
        End Get
    End Property

    Public ReadOnly Property DTE As EnvDTE.DTE Implements VSLangProj.Imports.DTE
        Get
            Return mProject.DTE
        End Get
    End Property

#Region "Members the package does not call"
    ''' <summary>
    ''' Visual Studio adds and removes project imports through these; in this stub they throw
    ''' NotImplementedException.
    ''' </summary>
    Public ReadOnly Property [Parent]() As Object Implements VSLangProj.Imports.Parent
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Sub [Add]([bstrImport] As String) Implements VSLangProj.Imports.Add
        Throw New NotImplementedException()
    End Sub
    Public Sub [Remove]([index] As Object) Implements VSLangProj.Imports.Remove
        Throw New NotImplementedException()
    End Sub
#End Region
End Class

''' <summary>VSLangProj.VSProjectItem of a file: runs its custom tool.</summary>
Public Class VSProjectItemStandIn
    Implements VSLangProj.VSProjectItem

    Private ReadOnly mItem As ProjectItemStandIn

    Public Sub New(item As ProjectItemStandIn)
        mItem = item
    End Sub

    Public ReadOnly Property ProjectItem As EnvDTE.ProjectItem Implements VSLangProj.VSProjectItem.ProjectItem
        Get
            Return mItem
        End Get
    End Property

    Public ReadOnly Property ContainingProject As EnvDTE.Project Implements VSLangProj.VSProjectItem.ContainingProject
        Get
            Return mItem.Project
        End Get
    End Property

    Public ReadOnly Property DTE As EnvDTE.DTE Implements VSLangProj.VSProjectItem.DTE
        Get
            Return mItem.DTE
        End Get
    End Property

    ''' <summary>
    ''' Runs the item's custom tool. The resource generators write the strongly typed resource class
    ''' (Name.Designer.vb/.cs beside the .resx, nested under it) as Visual Studio's do.
    ''' </summary>
    Public Sub RunCustomTool() Implements VSLangProj.VSProjectItem.RunCustomTool
        Dim tool = CStr(mItem.Properties.Item("CustomTool").Value)
        Select Case tool
            Case ""
            Case "ResXFileCodeGenerator", "PublicResXFileCodeGenerator", "VbMyResourcesResXFileCodeGenerator", "PublicVbMyResourcesResXFileCodeGenerator"
                GenerateResourceClass(tool)
            Case Else
                ' Visual Studio runs whatever single-file generator is registered under the tool
                ' name. This stub knows only the four resource generators above and throws for any
                ' other name.
                Throw New NotImplementedException("The custom tool " & tool & " is not available here.")
        End Select
    End Sub

    Private Sub GenerateResourceClass(tool As String)
        Dim project = mItem.Project
        Dim isVB = project.Kind = ProjectStandIn.KindVB
        Dim rootNamespace = CStr(project.Properties.Item("RootNamespace").Value)
        Dim baseName = Path.GetFileNameWithoutExtension(mItem.FullPath)
        ' The folders of the .resx below the project folder (a path outside it comes back whole, starting with a separator).
        Dim relativeDir = project.File.ToRelative(Path.GetDirectoryName(mItem.FullPath))
        Dim folderNamespace = If(relativeDir.StartsWith("\"), "", relativeDir.Replace("\"c, "."c).Replace(" "c, "_"c).Trim("."c))
        ' VB names the manifest resource RootNamespace.Name; C# adds the folders.
        Dim resourcesNamespace = If(isVB OrElse folderNamespace = "", rootNamespace, rootNamespace & "." & folderNamespace)
        Dim codeNamespace = CStr(mItem.Properties.Item("CustomToolNamespace").Value)
        If codeNamespace = "" Then
            If tool.Contains("VbMyResources") Then
                codeNamespace = "My.Resources"
            ElseIf Not isVB Then
                codeNamespace = resourcesNamespace
            End If
        End If
        Dim provider As CodeDomProvider = If(isVB, CType(New Microsoft.VisualBasic.VBCodeProvider(), CodeDomProvider), New Microsoft.CSharp.CSharpCodeProvider())
        Dim unmatchable As String() = Nothing
        Dim unit = StronglyTypedResourceBuilder.Create(mItem.FullPath, baseName, codeNamespace, resourcesNamespace, provider, Not tool.StartsWith("Public"), unmatchable)
        Dim codeFile = Path.Combine(Path.GetDirectoryName(mItem.FullPath), baseName & ".Designer." & provider.FileExtension)
        Using writer As New StreamWriter(codeFile, False, New Text.UTF8Encoding(True))
            provider.GenerateCodeFromCompileUnit(unit, writer, New CodeGeneratorOptions With {.BracingStyle = "C"})
        End Using
        If project.FindItem(codeFile) Is Nothing Then
            Dim added = CType(mItem.ProjectItems.AddFromFile(codeFile), ProjectItemStandIn)
            added.FileItem.SetMetadata("AutoGen", "True")
            added.FileItem.SetMetadata("DesignTime", "True")
        End If
    End Sub


End Class
