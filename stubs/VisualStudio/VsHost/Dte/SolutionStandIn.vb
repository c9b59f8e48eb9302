' Part of the Visual Studio stand-in (VsHost): the solution (EnvDTE.Solution) read from a .sln file,
' its projects (EnvDTE.Projects, 1-based) and its build state (EnvDTE.SolutionBuild; the stand-in
' never builds). Solution folders are projects of kind vsProjectKindSolutionFolder whose items are the
' folder's files and nested projects, as in Visual Studio.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Public Class SolutionStandIn
    Implements EnvDTE.Solution, EnvDTE80.Solution2

    Friend Const SolutionFolderTypeGuid As String = "{2150E333-8FDC-42A3-9474-1A3956D46DE8}"

    Private ReadOnly mDte As DteStandIn
    Private ReadOnly mProjects As ProjectsStandIn
    Private ReadOnly mBuild As SolutionBuildStandIn
    Private mFileName As String = ""

    ''' <summary>Every project of the solution, nested ones included.</summary>
    Friend ReadOnly AllProjects As New List(Of ProjectStandIn)

    Public Sub New(dte As DteStandIn)
        mDte = dte
        mProjects = New ProjectsStandIn(Me)
        mBuild = New SolutionBuildStandIn(Me)
    End Sub

    Friend ReadOnly Property HostDte As DteStandIn
        Get
            Return mDte
        End Get
    End Property

    Friend ReadOnly Property Directory As String
        Get
            Return Path.GetDirectoryName(mFileName)
        End Get
    End Property

    Private Shared ReadOnly ProjectLine As New Regex("^Project\(""(?<type>[^""]*)""\)\s*=\s*""(?<name>[^""]*)""\s*,\s*""(?<path>[^""]*)""\s*,\s*""(?<guid>[^""]*)""")
    Private Shared ReadOnly PairLine As New Regex("^\s*(?<a>[^=]+?)\s*=\s*(?<b>.+?)\s*$")

    ''' <summary>Reads the .sln: its Project lines, solution folders' files, and which project nests in which folder.</summary>
    Public Sub Open(FileName As String) Implements EnvDTE._Solution.Open, EnvDTE80.Solution2.Open
        ' Only the Project lines, the SolutionItems sections and the NestedProjects section are
        ' read here; the solution configurations and other global sections, which Visual Studio
        ' loads on Open, are skipped.
        mFileName = Path.GetFullPath(FileName)
        AllProjects.Clear()
        Dim byGuid As New Dictionary(Of String, ProjectStandIn)(StringComparer.OrdinalIgnoreCase)
        Dim nesting As New List(Of KeyValuePair(Of String, String))
        Dim current As ProjectStandIn = Nothing
        Dim section As String = Nothing
        For Each line In File.ReadAllLines(mFileName)
            Dim m = ProjectLine.Match(line)
            If m.Success Then
                current = New ProjectStandIn(Me, m.Groups("name").Value, m.Groups("type").Value, m.Groups("path").Value, m.Groups("guid").Value)
                AllProjects.Add(current)
                byGuid(m.Groups("guid").Value) = current
            ElseIf line.Trim() = "EndProject" Then
                current = Nothing
            ElseIf line.Trim().StartsWith("ProjectSection(SolutionItems)") OrElse line.Trim().StartsWith("GlobalSection(NestedProjects)") Then
                section = line.Trim()
            ElseIf line.Trim().StartsWith("EndProjectSection") OrElse line.Trim().StartsWith("EndGlobalSection") Then
                section = Nothing
            ElseIf section IsNot Nothing Then
                Dim pair = PairLine.Match(line)
                If pair.Success AndAlso section.StartsWith("ProjectSection") AndAlso current IsNot Nothing Then
                    current.AddSolutionItem(ToFull(pair.Groups("a").Value))
                ElseIf pair.Success Then
                    nesting.Add(New KeyValuePair(Of String, String)(pair.Groups("a").Value, pair.Groups("b").Value))
                End If
            End If
        Next
        For Each pair In nesting
            Dim child As ProjectStandIn = Nothing, parent As ProjectStandIn = Nothing
            If byGuid.TryGetValue(pair.Key, child) AndAlso byGuid.TryGetValue(pair.Value, parent) Then parent.AddSubProject(child)
        Next
        mDte.EventSource.RaiseSolutionOpened()
    End Sub

    ''' <summary>A path as the package or the .sln writes it (backslashes, relative to the solution) made a full native path.</summary>
    Friend Function ToFull(somePath As String) As String
        Dim p = somePath.Replace("\"c, Path.DirectorySeparatorChar)
        If Not Path.IsPathRooted(p) Then p = Path.Combine(Directory, p)
        Return Path.GetFullPath(p)
    End Function

    Public ReadOnly Property IsOpen As Boolean Implements EnvDTE._Solution.IsOpen, EnvDTE80.Solution2.IsOpen
        Get
            Return mFileName.Length > 0
        End Get
    End Property

    Public ReadOnly Property FileName As String Implements EnvDTE._Solution.FileName, EnvDTE80.Solution2.FileName
        Get
            Return mFileName
        End Get
    End Property

    Public ReadOnly Property FullName As String Implements EnvDTE._Solution.FullName, EnvDTE80.Solution2.FullName
        Get
            Return mFileName
        End Get
    End Property

    Public ReadOnly Property Projects As EnvDTE.Projects Implements EnvDTE._Solution.Projects, EnvDTE80.Solution2.Projects
        Get
            Return mProjects
        End Get
    End Property

    ''' <summary>The projects at the top of the solution (not nested in a solution folder).</summary>
    Friend ReadOnly Property TopProjects As List(Of ProjectStandIn)
        Get
            Return AllProjects.Where(Function(p) p.ParentFolder Is Nothing).ToList()
        End Get
    End Property

    Public ReadOnly Property Count As Integer Implements EnvDTE._Solution.Count, EnvDTE80.Solution2.Count
        Get
            Return mProjects.Count
        End Get
    End Property

    Public Function Item(index As Object) As EnvDTE.Project Implements EnvDTE._Solution.Item, EnvDTE80.Solution2.Item
        Return mProjects.Item(index)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator, EnvDTE._Solution.GetEnumerator, EnvDTE80.Solution2.GetEnumerator
        Return mProjects.GetEnumerator()
    End Function

    Public ReadOnly Property SolutionBuild As EnvDTE.SolutionBuild Implements EnvDTE._Solution.SolutionBuild, EnvDTE80.Solution2.SolutionBuild
        Get
            Return mBuild
        End Get
    End Property

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE._Solution.DTE, EnvDTE80.Solution2.DTE
        Get
            Return mDte
        End Get
    End Property

    Public ReadOnly Property Parent As EnvDTE.DTE Implements EnvDTE._Solution.Parent, EnvDTE80.Solution2.Parent
        Get
            Return mDte
        End Get
    End Property

    ''' <summary>The project item of a file anywhere in the solution, or Nothing.</summary>
    Public Function FindProjectItem(FileName As String) As EnvDTE.ProjectItem Implements EnvDTE._Solution.FindProjectItem, EnvDTE80.Solution2.FindProjectItem
        Dim full = ToFull(FileName)
        For Each p In AllProjects
            Dim found = p.FindItem(full)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>Adds an existing project file to the solution (a Project line in the .sln) and returns it.</summary>
    Public Function AddFromFile(FileName As String, Optional Exclusive As Boolean = False) As EnvDTE.Project Implements EnvDTE._Solution.AddFromFile, EnvDTE80.Solution2.AddFromFile
        ' Exclusive is ignored here, whereas in Visual Studio True closes the current solution and
        ' opens the project in a new one.
        Dim full = ToFull(FileName)
        Dim existing = AllProjects.FirstOrDefault(Function(p) String.Equals(p.FullName, full, StringComparison.OrdinalIgnoreCase))
        If existing IsNot Nothing Then Return existing
        Dim rel = RelativeToSolution(full)
        Dim typeGuid = ProjectStandIn.KindOfFile(full)
        Dim project As New ProjectStandIn(Me, Path.GetFileNameWithoutExtension(full), typeGuid, rel)
        AllProjects.Add(project)
        Dim lines = File.ReadAllLines(mFileName).ToList()
        Dim at = lines.FindIndex(Function(l) l.Trim() = "Global")
        If at < 0 Then at = lines.Count
        lines.Insert(at, "Project(""" & typeGuid & """) = """ & project.Name & """, """ & rel & """, """ & project.ProjectGuid & """")
        lines.Insert(at + 1, "EndProject")
        WriteSolutionFile(lines)
        Return project
    End Function

    ''' <summary>Takes a project out of the solution (its Project line and nesting); its files stay.</summary>
    Public Sub Remove(proj As EnvDTE.Project) Implements EnvDTE._Solution.Remove, EnvDTE80.Solution2.Remove
        Dim project = TryCast(proj, ProjectStandIn)
        If project Is Nothing OrElse Not AllProjects.Contains(project) Then Return
        If project.ParentFolder IsNot Nothing Then project.ParentFolder.RemoveSubProject(project)
        AllProjects.Remove(project)
        Dim lines = File.ReadAllLines(mFileName).ToList()
        Dim at = lines.FindIndex(Function(l)
                                     Dim m = ProjectLine.Match(l)
                                     Return m.Success AndAlso String.Equals(ToFull(m.Groups("path").Value), project.FullName, StringComparison.OrdinalIgnoreCase)
                                 End Function)
        If at >= 0 Then
            Dim guid = ProjectLine.Match(lines(at)).Groups("guid").Value
            Dim endAt = lines.FindIndex(at, Function(l) l.Trim() = "EndProject")
            lines.RemoveRange(at, endAt - at + 1)
            lines.RemoveAll(Function(l) l.IndexOf(guid, StringComparison.OrdinalIgnoreCase) >= 0)
            WriteSolutionFile(lines)
        End If
    End Sub

    ''' <summary>Writes a project's new name into its Project line of the .sln.</summary>
    Friend Sub RenameProject(project As ProjectStandIn, name As String)
        Dim lines = File.ReadAllLines(mFileName).ToList()
        Dim at = lines.FindIndex(Function(l) String.Equals(ProjectLine.Match(l).Groups("guid").Value, project.ProjectGuid, StringComparison.OrdinalIgnoreCase))
        If at < 0 Then Return
        Dim nameGroup = ProjectLine.Match(lines(at)).Groups("name")
        lines(at) = lines(at).Remove(nameGroup.Index, nameGroup.Length).Insert(nameGroup.Index, name)
        WriteSolutionFile(lines)
    End Sub

    ''' <summary>Writes the .sln's lines back in its own line-break style.</summary>
    Private Sub WriteSolutionFile(lines As List(Of String))
        Dim newLine = If(File.ReadAllText(mFileName).Contains(vbCrLf), vbCrLf, vbLf)
        File.WriteAllText(mFileName, String.Join(newLine, lines) & newLine, New UTF8Encoding(True))
    End Sub

    Friend Function RelativeToSolution(fullPath As String) As String
        Dim root = Directory.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim rel = If(fullPath.StartsWith(root, StringComparison.OrdinalIgnoreCase), fullPath.Substring(root.Length), fullPath)
        Return rel.Replace(Path.DirectorySeparatorChar, "\"c)
    End Function

    ''' <summary>Adds a solution folder (a Project line of the solution folder type in the .sln) and returns it.</summary>
    Public Function AddSolutionFolder(Name As String) As EnvDTE.Project Implements EnvDTE80.Solution2.AddSolutionFolder
        If TopProjects.Any(Function(p) p.IsSolutionFolder AndAlso String.Equals(p.Name, Name, StringComparison.OrdinalIgnoreCase)) Then
            Throw New ArgumentException("The solution already has a folder named " & Name)
        End If
        Dim folder As New ProjectStandIn(Me, Name, SolutionFolderTypeGuid, Name)
        AllProjects.Add(folder)
        Dim lines = File.ReadAllLines(mFileName).ToList()
        Dim at = lines.FindIndex(Function(l) l.Trim() = "Global")
        If at < 0 Then at = lines.Count
        lines.Insert(at, "Project(""" & SolutionFolderTypeGuid & """) = """ & Name & """, """ & Name & """, """ & folder.ProjectGuid & """")
        lines.Insert(at + 1, "EndProject")
        WriteSolutionFile(lines)
        Return folder
    End Function

    ''' <summary>Writes a file of a solution folder into the folder's SolutionItems section of the .sln (or takes it out).</summary>
    Friend Sub WriteSolutionItem(folder As ProjectStandIn, fullPath As String, add As Boolean)
        Dim rel = RelativeToSolution(fullPath)
        Dim lines = File.ReadAllLines(mFileName).ToList()
        Dim at = lines.FindIndex(Function(l) ProjectLine.Match(l).Success AndAlso String.Equals(ProjectLine.Match(l).Groups("guid").Value, folder.ProjectGuid, StringComparison.OrdinalIgnoreCase))
        If at < 0 Then Return
        Dim endAt = lines.FindIndex(at, Function(l) l.Trim() = "EndProject")
        Dim sectionAt = lines.FindIndex(at, endAt - at, Function(l) l.Trim().StartsWith("ProjectSection(SolutionItems)"))
        If add Then
            If sectionAt < 0 Then
                lines.Insert(endAt, vbTab & "EndProjectSection")
                lines.Insert(endAt, vbTab & "ProjectSection(SolutionItems) = preProject")
                sectionAt = endAt
            End If
            lines.Insert(sectionAt + 1, vbTab & vbTab & rel & " = " & rel)
        Else
            For i = endAt - 1 To at + 1 Step -1
                Dim pair = PairLine.Match(lines(i))
                If pair.Success AndAlso String.Equals(pair.Groups("a").Value, rel, StringComparison.OrdinalIgnoreCase) Then lines.RemoveAt(i)
            Next
        End If
        WriteSolutionFile(lines)
    End Sub

    ''' <summary>
    ''' The template and extender members of Solution2 throw NotImplementedException here, whereas
    ''' in Visual Studio GetProjectTemplate and GetProjectItemTemplate return the full path of the
    ''' named template.
    ''' </summary>
    Private Function TemplatePathOfSolution2(projectType As String) As String Implements EnvDTE80.Solution2.get_TemplatePath
        Throw New NotImplementedException()
    End Function

    Private Function ExtenderOfSolution2(extenderName As String) As Object Implements EnvDTE80.Solution2.get_Extender
        Throw New NotImplementedException()
    End Function

    Public Function GetProjectTemplate(TemplateName As String, Language As String) As String Implements EnvDTE80.Solution2.GetProjectTemplate
        Throw New NotImplementedException()
    End Function

    Public Function GetProjectItemTemplate(TemplateName As String, Language As String) As String Implements EnvDTE80.Solution2.GetProjectItemTemplate
        Throw New NotImplementedException()
    End Function

#Region "Members the package does not call"
    ''' <summary>
    ''' Each member in this region throws NotImplementedException, whereas Visual Studio implements
    ''' them: for instance, Close closes the solution, SaveAs writes it under a new name and Saved
    ''' tells whether it has unsaved changes.
    ''' </summary>
    Public ReadOnly Property [Properties]() As EnvDTE.Properties Implements EnvDTE._Solution.Properties, EnvDTE80.Solution2.Properties
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [IsDirty]() As Boolean Implements EnvDTE._Solution.IsDirty, EnvDTE80.Solution2.IsDirty
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [TemplatePath]([ProjectType] As String) As String Implements EnvDTE._Solution.TemplatePath
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [Saved]() As Boolean Implements EnvDTE._Solution.Saved, EnvDTE80.Solution2.Saved
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [Globals]() As EnvDTE.Globals Implements EnvDTE._Solution.Globals, EnvDTE80.Solution2.Globals
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [AddIns]() As EnvDTE.AddIns Implements EnvDTE._Solution.AddIns, EnvDTE80.Solution2.AddIns
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Extender]([ExtenderName] As String) As Object Implements EnvDTE._Solution.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ExtenderNames]() As Object Implements EnvDTE._Solution.ExtenderNames, EnvDTE80.Solution2.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ExtenderCATID]() As String Implements EnvDTE._Solution.ExtenderCATID, EnvDTE80.Solution2.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Sub [SaveAs]([FileName] As String) Implements EnvDTE._Solution.SaveAs, EnvDTE80.Solution2.SaveAs
        Throw New NotImplementedException()
    End Sub
    Public Function [AddFromTemplate]([FileName] As String, [Destination] As String, [ProjectName] As String, Optional [Exclusive] As Boolean = False) As EnvDTE.Project Implements EnvDTE._Solution.AddFromTemplate, EnvDTE80.Solution2.AddFromTemplate
        Throw New NotImplementedException()
    End Function
    Public Sub [Close](Optional [SaveFirst] As Boolean = False) Implements EnvDTE._Solution.Close, EnvDTE80.Solution2.Close
        Throw New NotImplementedException()
    End Sub
    Public Sub [Create]([Destination] As String, [Name] As String) Implements EnvDTE._Solution.Create, EnvDTE80.Solution2.Create
        Throw New NotImplementedException()
    End Sub
    Public Function [ProjectItemsTemplatePath]([ProjectKind] As String) As String Implements EnvDTE._Solution.ProjectItemsTemplatePath, EnvDTE80.Solution2.ProjectItemsTemplatePath
        Throw New NotImplementedException()
    End Function
#End Region
End Class

''' <summary>EnvDTE.Projects: the solution's top-level projects, 1-based.</summary>
Public Class ProjectsStandIn
    Implements EnvDTE.Projects

    Private ReadOnly mSolution As SolutionStandIn

    Public Sub New(solution As SolutionStandIn)
        mSolution = solution
    End Sub

    Public ReadOnly Property Count As Integer Implements EnvDTE.Projects.Count
        Get
            Return mSolution.TopProjects.Count
        End Get
    End Property

    ''' <summary>By 1-based position, or by name or unique name.</summary>
    Public Function Item(index As Object) As EnvDTE.Project Implements EnvDTE.Projects.Item
        Dim list = mSolution.TopProjects
        If TypeOf index Is String Then
            Dim name = CStr(index)
            Dim found = mSolution.AllProjects.FirstOrDefault(Function(p) String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(p.UniqueName, name, StringComparison.OrdinalIgnoreCase))
            If found Is Nothing Then Throw New ArgumentException("No project named " & name)
            Return found
        End If
        Dim i = Convert.ToInt32(index)
        If i < 1 OrElse i > list.Count Then Throw New ArgumentException("Index out of range: " & i)
        Return list(i - 1)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements EnvDTE.Projects.GetEnumerator, IEnumerable.GetEnumerator
        Return mSolution.TopProjects.GetEnumerator()
    End Function

    Public ReadOnly Property Parent As EnvDTE.DTE Implements EnvDTE.Projects.Parent
        Get
            Return mSolution.HostDte
        End Get
    End Property

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.Projects.DTE
        Get
            Return mSolution.HostDte
        End Get
    End Property

#Region "Members the package does not call"
    ''' <summary>
    ''' Properties and Kind throw here, whereas in Visual Studio Kind gives a GUID string naming the
    ''' type of the collection.
    ''' </summary>
    Public ReadOnly Property [Properties]() As EnvDTE.Properties Implements EnvDTE.Projects.Properties
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Kind]() As String Implements EnvDTE.Projects.Kind
        Get
            Throw New NotImplementedException()
        End Get
    End Property
#End Region
End Class

''' <summary>EnvDTE.SolutionBuild: the stand-in does not build, so no build is ever in progress.</summary>
Public Class SolutionBuildStandIn
    Implements EnvDTE.SolutionBuild

    Private ReadOnly mSolution As SolutionStandIn

    Public Sub New(solution As SolutionStandIn)
        mSolution = solution
    End Sub

    Public ReadOnly Property BuildState As EnvDTE.vsBuildState Implements EnvDTE.SolutionBuild.BuildState
        Get
            ' This is a fixed value, whereas Visual Studio reports vsBuildStateInProgress while a
            ' build runs and vsBuildStateDone once one has finished.
            Return EnvDTE.vsBuildState.vsBuildStateNotStarted
        End Get
    End Property

    Public ReadOnly Property Parent As EnvDTE.Solution Implements EnvDTE.SolutionBuild.Parent
        Get
            Return mSolution
        End Get
    End Property

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.SolutionBuild.DTE
        Get
            Return mSolution.HostDte
        End Get
    End Property

#Region "Members the package does not call"
    ''' <summary>
    ''' These throw here, whereas in Visual Studio Build, Clean and Deploy act on the solution and
    ''' ActiveConfiguration gives the selected solution configuration.
    ''' </summary>
    Public ReadOnly Property [ActiveConfiguration]() As EnvDTE.SolutionConfiguration Implements EnvDTE.SolutionBuild.ActiveConfiguration
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [BuildDependencies]() As EnvDTE.BuildDependencies Implements EnvDTE.SolutionBuild.BuildDependencies
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [LastBuildInfo]() As Integer Implements EnvDTE.SolutionBuild.LastBuildInfo
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [StartupProjects]() As Object Implements EnvDTE.SolutionBuild.StartupProjects
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Object)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [SolutionConfigurations]() As EnvDTE.SolutionConfigurations Implements EnvDTE.SolutionBuild.SolutionConfigurations
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Sub [Build](Optional [WaitForBuildToFinish] As Boolean = False) Implements EnvDTE.SolutionBuild.Build
        Throw New NotImplementedException()
    End Sub
    Public Sub [Debug]() Implements EnvDTE.SolutionBuild.Debug
        Throw New NotImplementedException()
    End Sub
    Public Sub [Deploy](Optional [WaitForDeployToFinish] As Boolean = False) Implements EnvDTE.SolutionBuild.Deploy
        Throw New NotImplementedException()
    End Sub
    Public Sub [Clean](Optional [WaitForCleanToFinish] As Boolean = False) Implements EnvDTE.SolutionBuild.Clean
        Throw New NotImplementedException()
    End Sub
    Public Sub [Run]() Implements EnvDTE.SolutionBuild.Run
        Throw New NotImplementedException()
    End Sub
    Public Sub [BuildProject]([SolutionConfiguration] As String, [ProjectUniqueName] As String, Optional [WaitForBuildToFinish] As Boolean = False) Implements EnvDTE.SolutionBuild.BuildProject
        Throw New NotImplementedException()
    End Sub
#End Region
End Class
