Imports System.IO

''' <summary>
''' A small solution on disk with one VB project, opened through the Visual Studio stand-in, for the
''' tests of the core classes. The project's files are written by the test that needs them.
''' </summary>
Friend NotInheritable Class CoreTestSolution
    Implements IDisposable

    Public ReadOnly Folder As String
    Public ReadOnly Session As VsHost.HostSession
    Public ReadOnly MLProject As MultiLang.clsProject
    ''' <summary>The second project (Lib), when the solution is made with two.</summary>
    Public ReadOnly LibProject As MultiLang.clsProject

    ''' <summary>
    ''' Files: relative path → content; .resx and .xaml become EmbeddedResource/Page items. With
    ''' withLib a second project, Lib, gets the same files.
    ''' </summary>
    Public Sub New(files As Dictionary(Of String, String), Optional projectItems As String = "", Optional withLib As Boolean = False)
        Folder = Path.Combine(Path.GetTempPath(), "mlcore_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(Folder, "App"))
        File.WriteAllText(Path.Combine(Folder, "App.sln"),
            "Microsoft Visual Studio Solution File, Format Version 12.00" & vbCrLf &
            "Project(""{F184B08F-C81C-45F6-A57F-5ABD9991F28F}"") = ""App"", ""App\App.vbproj"", ""{11111111-2222-3333-4444-555555555555}""" & vbCrLf &
            "EndProject" & vbCrLf)
        File.WriteAllText(Path.Combine(Folder, "App", "App.vbproj"),
            "<Project Sdk=""Microsoft.NET.Sdk""><PropertyGroup><TargetFramework>net48</TargetFramework>" &
            "<RootNamespace>App</RootNamespace></PropertyGroup><ItemGroup>" & projectItems & "</ItemGroup></Project>")
        For Each kv In files
            Dim full As String = Path.Combine(Folder, "App", kv.Key)
            Directory.CreateDirectory(Path.GetDirectoryName(full))
            File.WriteAllText(full, kv.Value)
        Next
        If withLib Then
            File.AppendAllText(Path.Combine(Folder, "App.sln"),
                "Project(""{F184B08F-C81C-45F6-A57F-5ABD9991F28F}"") = ""Lib"", ""Lib\Lib.vbproj"", ""{22222222-2222-3333-4444-555555555555}""" & vbCrLf & "EndProject" & vbCrLf)
            For Each f In Directory.GetFiles(Path.Combine(Folder, "App"), "*", SearchOption.AllDirectories)
                Dim target As String = Path.Combine(Folder, "Lib", f.Substring(Folder.Length + 5).Replace("App.vbproj", "Lib.vbproj"))
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                File.Copy(f, target)
            Next
        End If
        Session = New VsHost.HostSession(Path.Combine(Folder, "App.sln"))
        MultiLang.modGlobal.oDte = Session.Dte
        MLProject = New MultiLang.clsProject(Session.Dte.Solution.Projects.Item(1))
        If withLib Then LibProject = New MultiLang.clsProject(Session.Dte.Solution.Projects.Item(2))
    End Sub

    ''' <summary>
    ''' Sites the package (its settings) and opens the store of each project: a new XML store with
    ''' English as the original language and the given other languages.
    ''' </summary>
    Public Sub OpenStore(ParamArray ietfTags As String())
        Session.LoadPackage()
        For Each prj In {MLProject, LibProject}.Where(Function(p) p IsNot Nothing)
            Assert.Equal(System.Windows.Forms.DialogResult.OK, prj.OpenDataStore())
            prj.ProjectInfo.SetStringAttribute("OriginalLanguageIetfTag", "en-US")
            For Each tag In {"en-US"}.Concat(ietfTags)
                prj.Languages.AddToPdb(New MultiLang.MyCultureInfo(New Globalization.CultureInfo(tag)), prj.TranslationStore)
            Next
            ' As the project's init does, the original language is loaded from the store.
            Assert.Equal("en-US", prj.OriginalLanguage.IetfTag)
        Next
    End Sub

    ''' <summary>A new string ID with its text in the given languages (tag, text pairs).</summary>
    Public Function NewString(ParamArray tagsAndTexts As String()) As Integer
        Return NewStringIn(MLProject, tagsAndTexts)
    End Function

    ''' <summary>A new string ID of the given project with its text in the given languages (tag, text pairs).</summary>
    Public Function NewStringIn(prj As MultiLang.clsProject, ParamArray tagsAndTexts As String()) As Integer
        Dim id As Integer = prj.GetNewStringIDValue()
        For i As Integer = 0 To tagsAndTexts.Length - 1 Step 2
            prj.StoreText(id, prj.Languages.GetByIetfTag(tagsAndTexts(i)), tagsAndTexts(i + 1), MultiLang.ITranslation.enumTranslationStatus.tsEdited)
        Next
        Return id
    End Function

    ''' <summary>
    ''' What the tool window's scan puts into its grids: the project's node with its Form1.vb, whose
    ''' controls show the texts of the given IDs. The first call gives the grids anew.
    ''' </summary>
    Public Sub ShowOnForm(prj As MultiLang.clsProject, ParamArray ids As Integer())
        If Not mGridsMade Then
            tgvControlsGlobal = New TreeGridViewVirtual.TreeGridView()
            tgvSourceGlobal = New TreeGridViewVirtual.TreeGridView()
            tgvResourcesGlobal = New TreeGridViewVirtual.TreeGridView()
            mGridsMade = True
        End If
        prj.InitialiseFormsAndControls()
        prj.RootNodeControls = New clsLanguageGridRow(enumNodeType.ntProject, prj, prj.ProjectName, prj.ProjectName, Nothing, Nothing)
        prj.RootNodeSource = New clsLanguageGridRow(enumNodeType.ntProject, prj, prj.ProjectName, prj.ProjectName, Nothing, Nothing)
        prj.RootNodeResources = New clsLanguageGridRow(enumNodeType.ntProject, prj, prj.ProjectName, prj.ProjectName, Nothing, Nothing)
        tgvControlsGlobal.Nodes.Add(prj.RootNodeControls)
        tgvSourceGlobal.Nodes.Add(prj.RootNodeSource)
        tgvResourcesGlobal.Nodes.Add(prj.RootNodeResources)
        Dim file As clsFile = prj.FormsAndControls.Files.FindByInternalName("Form1.vb")
        Dim form As New clsControlsNode(enumNodeType.ntComponent, prj, "Form1.vb", "Form1.vb", file)
        prj.RootNodeControls.Nodes.Add(form)
        For Each id In ids
            Dim node As New clsControlsNode(enumNodeType.ntSimpleProperty, prj, "Control" & id & ".Text", "Form1.vb", file)
            node.StringId = id
            node.OriginalText = prj.TranslationStore.TranslationForIDAndLang(id, "en-US").Text
            form.Nodes.Add(node)
        Next
    End Sub
    Private mGridsMade As Boolean

    Public Function Item(name As String) As EnvDTE.ProjectItem
        Return MLProject.GetPit(name)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Session.Dispose()
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
