Imports System.IO
Imports System.Resources
Imports System.Windows.Forms
Imports TreeGridViewVirtual

''' <summary>
''' The small C# web application of tests/WebApp (Default.aspx with its code-behind, a Razor view), opened
''' in VsHost's main window as a user does: the page's texts are selected one by one and stored, and the
''' runtime language switching is added to the page's class.
''' </summary>
Public Class WebProjectTests
    Inherits SolutionCopyFixture

    Public Sub New()
        MyBase.New("tests/WebApp", "WebApp.sln")
    End Sub

    Private Function PageFile(ByVal Name As String) As String
        Return File.ReadAllText(Path.Combine(mFolder, "WebApp", Name))
    End Function

    ''' <summary>Opens the tool window (HostDriver.OpenToolWindow) and chooses the web project.</summary>
    Private Function OpenProject(ByVal Main As VsHost.MainForm, ByVal Answer As Func(Of Form, Boolean)) As ctlToolWindow
        Dim Ctl = OpenToolWindow(mSession, Main, Answer)
        Ctl.cboProjects.SelectedItem = Assert.Single(Ctl.cboProjects.Items.OfType(Of clsProject)())
        Return Ctl
    End Function

    <Fact>
    Public Sub PageTextsSelectedOneByOneGetTheirKeysInThePageAndTheirEntriesInTheLocalResx()
        Using Main As New VsHost.MainForm(mSession)
            Dim Ctl = OpenProject(Main, Function(d) False)
            ' Each click selects one row; the first leaves the page open in its editor, as Visual Studio shows it.
            For Each Wanted In {"Hello there", "Go", "Hello web", "Welcome"}
                Dim Row = AllRows(Ctl.tgvControls.Nodes).Single(Function(r) r.OriginalText = Wanted AndAlso IsTranslatable(r.NodeType))
                Ctl.SelectOrDeselectControlsNodesAllProjects(True, New List(Of clsLanguageGridRow) From {Row})
            Next
            ' A rescan finds the keys again (the page's empty <title> does not take the Title's name).
            Ctl.tsbRefreshMenu.ShowDropDown()
            Ctl.tsmiRescanControlsCurrentProject.PerformClick()
            Ctl.tsbRuntimeSupportMenu.ShowDropDown()
            Ctl.tsmiStoreResourcesCurrentProject.PerformClick()

            ' The later keys wait in the open page until File > Save All.
            Assert.DoesNotContain("meta:resourcekey=""btnGo""", PageFile("Default.aspx"))
            Main.mnuFileSaveAll.PerformClick()
            Dim Page = PageFile("Default.aspx")
            Assert.Contains("Text=""Hello there"" meta:resourcekey=""lblHello""", Page)
            Assert.Contains("OnClick=""btnGo_Click"" meta:resourcekey=""btnGo""/>", Page)
            Assert.Contains("<h1><asp:Literal ID=""LiteralResource0"" runat=""server"" meta:resourcekey=""LiteralResource0"">Hello web</asp:Literal></h1>", Page)
            Assert.Contains("Inherits=""WebApp._Default"" meta:resourcekey=""PageResource0""%>", Page)

            Dim Entries As New Dictionary(Of String, String)
            Using Reader As New ResXResourceReader(Path.Combine(mFolder, "WebApp", "App_LocalResources", "Default.aspx.resx"))
                For Each Entry As DictionaryEntry In Reader
                    Entries.Add(CStr(Entry.Key), CStr(Entry.Value))
                Next
            End Using
            Assert.Equal("Hello there", Entries("lblHello.Text"))
            Assert.Equal("Go", Entries("btnGo.Text"))
            Assert.Equal("Hello web", Entries("LiteralResource0.Text"))
            Assert.Equal("Welcome", Entries("PageResource0.Title"))
            Main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub APageTextSelectedWithAReadOnlyStoreLeavesThePageAndTheRowAsTheyWere()
        ' The first opening creates the project's store; it is write-protected before the second.
        Using Main As New VsHost.MainForm(mSession)
            OpenProject(Main, Function(d) False)
            Main.Close()
        End Using
        File.SetAttributes(Path.Combine(mFolder, "WebApp", "WebApp_ml.xml"), FileAttributes.ReadOnly)
        Using Session As New VsHost.HostSession(Path.Combine(mFolder, "WebApp.sln")), Main As New VsHost.MainForm(Session)
            Dim Ctl = OpenToolWindow(Session, Main, Function(d) False)
            Dim Project = Assert.Single(Ctl.cboProjects.Items.OfType(Of clsProject)())
            Ctl.cboProjects.SelectedItem = Project
            Assert.True(Project.TranslationStore.IsReadOnly)
            Dim Row = AllRows(Ctl.tgvControls.Nodes).Single(Function(r) r.OriginalText = "Hello web" AndAlso IsTranslatable(r.NodeType))
            Ctl.SelectOrDeselectControlsNodesAllProjects(True, New List(Of clsLanguageGridRow) From {Row})

            Main.mnuFileSaveAll.PerformClick()
            Assert.DoesNotContain("LiteralResource0", PageFile("Default.aspx"))
            Assert.Contains("<h1>Hello web</h1>", PageFile("Default.aspx"))
            Assert.False(IsEnabled(Row.NodeType))
            Main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub RuntimeLanguageSwitchingListsThePageAndAddsInitializeCultureToItsClass()
        Using Main As New VsHost.MainForm(mSession)
            Dim Listed As Integer = -1
            Dim Ctl = OpenProject(Main, Function(d)
                                            Dim Dlg = TryCast(d, frmLanguageSwitchingWeb)
                                            If Dlg Is Nothing Then Return False
                                            Listed = Dlg.dgvComponents.Rows.Count
                                            If Listed > 0 Then
                                                Dlg.btAll.PerformClick()
                                                Dlg.btAdd.PerformClick()
                                            End If
                                            Dlg.Close()
                                            Return True
                                        End Function)
            Ctl.tsbRuntimeSupportMenu.ShowDropDown()
            Ctl.tsmiSupportForRuntimeLanguageSwitching.PerformClick()

            Assert.Equal(1, Listed)
            Dim Code = PageFile("Default.aspx.cs")
            Assert.Contains("ml_InitCulture", Code)
            Assert.Contains("override void InitializeCulture()", Code)
            Main.Close()
        End Using
    End Sub
End Class
