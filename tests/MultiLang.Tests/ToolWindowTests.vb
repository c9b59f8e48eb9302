Imports System.IO
Imports Microsoft.VisualStudio.Shell

''' <summary>
''' The tool window as Visual Studio shows it: the host stand-in opens a copy of the sample solution, sites the
''' package, and runs the command the package registered, which creates MyToolWindow and its ctlToolWindow.
''' </summary>
Public Class ToolWindowTests
    Inherits SolutionCopyFixture

    Public Sub New()
        MyBase.New("stubs/VisualStudio/sample", "Sample.sln")
    End Sub

    ''' <summary>Runs the package's menu command and returns the control of the tool window it showed.</summary>
    Private Function OpenToolWindow() As ctlToolWindow
        Assert.Null(mSession.LoadPackage())
        Assert.Equal(2, mSession.PackageCommands().Count)
        mSession.PackageCommands()(0).Invoke()
        Dim Pane As ToolWindowPane = Assert.Single(mSession.ShownToolWindows)
        Assert.IsType(Of MyToolWindow)(Pane)
        Return Assert.IsType(Of ctlToolWindow)(Pane.Window)
    End Function

    <Fact>
    Public Sub TheToolWindowListsTheProjectsAndItsMenusServeTheirHandlers()
        Dim Ctl As ctlToolWindow = OpenToolWindow()

        ' Initialize loaded every option page, and the start-up set the globals the handlers read.
        Assert.IsType(Of GeneralOptions)(GeneralSettings)
        Assert.IsType(Of CppMfcOptions)(CppMfcSettings)
        Assert.Same(Ctl, controlToolWindow)
        Assert.Same(Ctl.tgvSource, tgvSourceGlobal)
        Assert.NotNull(oOutputPane)
        Assert.Empty(ActiveProjects)

        Assert.Equal({"Sample"}, Ctl.cboProjects.Items.OfType(Of clsProject)().Select(Function(p) p.ProjectName).ToArray())
        Assert.Contains(Ctl.tsmiFullRescanCurrentProject, Ctl.tsbRefreshMenu.DropDownItems.Cast(Of ToolStripItem)())
        Assert.Contains(Ctl.tsmiShowEscapeSequences, Ctl.tsbPlusMinusMenu.DropDownItems.Cast(Of ToolStripItem)())

        Dim Before = AddInSettings.ShowEscapeSequences
        Ctl.tsmiShowEscapeSequences.PerformClick()
        Assert.NotEqual(Before, AddInSettings.ShowEscapeSequences)
        Ctl.tsmiShowEscapeSequences.PerformClick()
        Assert.Equal(Before, AddInSettings.ShowEscapeSequences)
    End Sub

    <Fact>
    Public Sub ClosingTheSolutionEmptiesTheProjectList()
        Dim Ctl As ctlToolWindow = OpenToolWindow()
        Assert.Equal(3, Ctl.cboProjects.Items.Count)
        mSession.CloseSolution()
        Assert.Empty(Ctl.cboProjects.Items.OfType(Of clsProject)())
        Assert.Equal(2, Ctl.cboProjects.Items.Count)
    End Sub

    <Fact>
    Public Sub ANewProjectChosenThroughSelectProjectsGetsMultiLangResx()
        Dim Ctl As ctlToolWindow = OpenToolWindow()
        ' The dialog gets all projects ticked; the other dialogs are answered as Enter would.
        Using Answer As New Timer With {.Interval = 200}
            AddHandler Answer.Tick, Sub()
                                        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible).ToList()
                                            If TypeOf f Is frmSelectProjects Then CType(f, frmSelectProjects).btAll.PerformClick()
                                            f.AcceptButton.PerformClick()
                                        Next
                                    End Sub
            Answer.Start()
            Ctl.cboProjects.SelectedIndex = 1 ' <Select projects>
            Dim Project As clsProject = Assert.Single(ActiveProjects)
            Assert.True(Project.GenerateMultilangResx)
            Assert.True(Project.ResxForOriginalLang)
            Ctl.tsmiStoreResourcesCurrentProject.PerformClick()
        End Using
        Assert.True(File.Exists(Path.Combine(mFolder, "Sample", "MultiLang.resx")))
    End Sub
End Class
