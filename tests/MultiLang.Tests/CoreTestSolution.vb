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

    ''' <summary>Files: relative path → content; .resx and .xaml become EmbeddedResource/Page items.</summary>
    Public Sub New(files As Dictionary(Of String, String), Optional projectItems As String = "")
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
        Session = New VsHost.HostSession(Path.Combine(Folder, "App.sln"))
        MultiLang.modGlobal.oDte = Session.Dte
        MLProject = New MultiLang.clsProject(Session.Dte.Solution.Projects.Item(1))
    End Sub

    ''' <summary>
    ''' Sites the package (its settings) and opens the project's store: a new XML store with
    ''' English as the original language and the given other languages.
    ''' </summary>
    Public Sub OpenStore(ParamArray ietfTags As String())
        Session.LoadPackage()
        Assert.Equal(System.Windows.Forms.DialogResult.OK, MLProject.OpenDataStore())
        MLProject.ProjectInfo.SetStringAttribute("OriginalLanguageIetfTag", "en-US")
        For Each tag In {"en-US"}.Concat(ietfTags)
            MLProject.Languages.AddToPdb(New MultiLang.MyCultureInfo(New Globalization.CultureInfo(tag)), MLProject.TranslationStore)
        Next
    End Sub

    ''' <summary>A new string ID with its text in the given languages (tag, text pairs).</summary>
    Public Function NewString(ParamArray tagsAndTexts As String()) As Integer
        Dim id As Integer = MLProject.GetNewStringIDValue()
        For i As Integer = 0 To tagsAndTexts.Length - 1 Step 2
            MLProject.StoreText(id, MLProject.Languages.GetByIetfTag(tagsAndTexts(i)), tagsAndTexts(i + 1), MultiLang.ITranslation.enumTranslationStatus.tsEdited)
        Next
        Return id
    End Function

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
