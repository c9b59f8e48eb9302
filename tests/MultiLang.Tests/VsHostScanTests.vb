Imports System.IO
Imports System.Windows.Forms
Imports TreeGridViewVirtual

''' <summary>
''' The start as VsHost runs it, over a copy of the sample solution: the host's main window opens the solution,
''' sites the package and runs its command; in the tool window the sample's project is chosen and fully rescanned.
''' </summary>
Public Class VsHostScanTests
    Inherits SolutionCopyFixture

    Public Sub New()
        MyBase.New("stubs/VisualStudio/sample", "Sample.sln")
    End Sub

    ''' <summary>Every text of the grid's rows, the rows under collapsed nodes included.</summary>
    Private Shared Function OriginalTexts(ByVal Nodes As TreeGridNodeCollection) As List(Of String)
        Dim Texts As New List(Of String)
        For Each Node As TreeGridNode In Nodes
            Dim Row = TryCast(Node, clsLanguageGridRow)
            If Row IsNot Nothing AndAlso Row.OriginalText <> "" Then Texts.Add(Row.OriginalText)
            Texts.AddRange(OriginalTexts(Node.Nodes))
        Next
        Return Texts
    End Function

    <Fact>
    Public Sub AFullRescanOfTheSampleListsItsControlTextsAndSourceStrings()
        ' A project seen for the first time asks for its original language, and the trial says its new
        ' store has no status hash yet: the answerer accepts each question as the user's Enter would.
        Using Main As New VsHost.MainForm(mSession)
            ' Showing the main window loads the package; its Tools > Multi-Language runs the package's command.
            Dim Ctl As ctlToolWindow = OpenToolWindow(mSession, Main, Function(Dialog) False)
            Assert.NotNull(mSession.Package)
            Dim Project As clsProject = Assert.Single(Ctl.cboProjects.Items.OfType(Of clsProject)())
            Assert.Equal("Sample", Project.ProjectName)

            Ctl.cboProjects.SelectedItem = Project
            Assert.Contains(Project, ActiveProjects)
            Ctl.tsmiFullRescanAllProjects.PerformClick()

            ' The form's texts come from its designer code, the strings from the form's and the module's code.
            Dim ControlTexts = OriginalTexts(Ctl.tgvControls.Nodes)
            For Each Expected In {"Greeting", "Your name:", "Say hello", "Close"}
                Assert.Contains(Expected, ControlTexts)
            Next
            Assert.DoesNotContain("btnGreet", ControlTexts)
            Dim SourceTexts = OriginalTexts(Ctl.tgvSource.Nodes)
            For Each Expected In {"Greeting", "Hello, whoever you are!", "Hello, ", "!"}
                Assert.Contains(Expected, SourceTexts)
            Next
            Main.Close()
        End Using
    End Sub
End Class
