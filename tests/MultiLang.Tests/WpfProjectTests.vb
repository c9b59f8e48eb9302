Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' The small VB WPF project of tests/WpfApp (MainWindow.xaml with six texts) through VsHost's main window.
''' </summary>
Public Class WpfProjectTests
    Inherits SolutionCopyFixture

    ''' <summary>
    ''' The fixture works on a copy of tests/WpfApp with WpfApp.sln open, so files in mFolder can be
    ''' rewritten freely and mSession drives that copy.
    ''' </summary>
    Public Sub New()
        MyBase.New("tests/WpfApp", "WpfApp.sln")
    End Sub

    <Fact>
    Public Sub StoredXamlTextsAreListedWithTheirGermanAfterAFullRescan()
        ' The title holds accented characters, in ISO-8859-1 without a BOM.
        Dim Xaml = Path.Combine(mFolder, "WpfApp", "MainWindow.xaml")
        ' Written back in ISO-8859-1, each accented letter is one byte, so the later lookup of the
        ' full title finds it only if the scan reads the file in that encoding.
        File.WriteAllText(Xaml, File.ReadAllText(Xaml).Replace("Order form", "Bestellformular Größe"), System.Text.Encoding.GetEncoding("ISO-8859-1"))
        Using Main As New VsHost.MainForm(mSession)
            Dim Errors As New List(Of String)
            ' Every dialog the tool window shows reaches this answerer: a language choice gets
            ' "de" through ChooseLanguage, and an error dialog's details are recorded so that
            ' Assert.Empty(Errors) can report them; any other dialog returns False.
            Dim Ctl = OpenToolWindow(mSession, Main, Function(Dialog)
                                                         If ChooseLanguage(Dialog, "de") Then Return True
                                                         If TypeOf Dialog Is frmError Then Errors.Add(CType(Dialog, frmError).txtDetails.Text)
                                                         Return False
                                                     End Function)
            ' Assert.Single fails unless the solution lists exactly one project, which then
            ' becomes the current project the menu commands act on.
            Ctl.cboProjects.SelectedItem = Assert.Single(Ctl.cboProjects.Items.OfType(Of clsProject)())
            ' The added language must appear as a text column of the grid, found next by its IETF
            ' tag.
            Ctl.tsbAddLanguage.PerformClick()
            Dim German = Ctl.tgvControls.Columns.OfType(Of clsDgvLanguageTextColumn)().Single(Function(c) c.LanguageIetfTag = "de")
            Dim Texts = {"Bestellformular Größe", "Customer name:", "Enter the name", "Express delivery", "Place order", "Sends the order"}
            ' Single makes Row an assertion as well: it throws when no row, or more than one, has
            ' the text.
            Dim Row = Function(Text As String) AllRows(Ctl.tgvControls.Nodes).Single(Function(r) r.OriginalText = Text)
            ' Two texts are selected and their German typed into their cells; the texts are stored.
            For Each Typed In {({"Customer name:", "Kundenname:"}), ({"Place order", "Bestellung aufgeben"})}
                Dim Selected = Row(Typed(0))
                Ctl.SelectOrDeselectControlsNodesAllProjects(True, New List(Of clsLanguageGridRow) From {Selected})
                ' The selected row's parent is expanded so the row is shown in the virtual grid
                ' and VirtualIndex names a displayed row whose cell can become current.
                Selected.ExpandParent()
                Ctl.tgvControls.CurrentCell = Ctl.tgvControls.Rows(Selected.VirtualIndex).Cells(German.Index)
                ' BeginEdit returns False for a cell that cannot be edited, and EditingControl is
                ' only set while an edit is open, so the order BeginEdit, text, EndEdit matters.
                Assert.True(Ctl.tgvControls.BeginEdit(True))
                Ctl.tgvControls.EditingControl.Text = Typed(1)
                ' EndEdit returns False if the grid rejects the typed value, so a True here means
                ' the German reached the cell.
                Assert.True(Ctl.tgvControls.EndEdit())
            Next
            ChooseAndClose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiStoreResourcesCurrentProject)
            ' Selecting the texts saved the XAML from disk; its accented characters are kept.
            Assert.Contains("Title=""Bestellformular Größe""", File.ReadAllText(Xaml, System.Text.Encoding.Default))

            ' The full rescan rebuilds the grid from the files; errors must stay absent and all
            ' six texts, the accented title included, must be found again.
            ChooseAndClose(Ctl.tsbRefreshMenu, Ctl.tsmiFullRescanCurrentProject)
            Assert.Empty(Errors)
            ' Assert.All calls Row for each text, and Row's Single throws for a missing or
            ' duplicated row.
            Assert.All(Texts, Sub(Text) Row(Text))
            ' GermanOf reads the translation from the only active project's store by the row's
            ' StringId, so the check shows what was stored, not what the cell shows.
            Dim GermanOf = Function(Text As String) ActiveProjects(0).TranslationStore.TranslationForIDAndLang(Row(Text).StringId, "de").Text
            Assert.Equal("Kundenname:", GermanOf("Customer name:"))
            Assert.Equal("Bestellung aufgeben", GermanOf("Place order"))
            Main.Close()
        End Using
    End Sub

    ''' <summary>
    ''' A hand-made C# WPF solution whose App.xaml.cs does not declare the class App.xaml names; the
    ''' language-selection action must end both startup steps as Failed, with no error dialog.
    ''' </summary>
    <Fact>
    Public Sub LanguageSelectionForACSharpWpfProjectWhoseAppClassIsNotInItsCodeFailsTheStartupSteps()
        ' A C# WPF project next to the copy: App.xaml names WpfCs.App, App.xaml.cs declares another class.
        Dim Dir = Path.Combine(mFolder, "WpfCs")
        Directory.CreateDirectory(Dir)
        File.WriteAllText(Path.Combine(mFolder, "WpfCs.sln"), "Microsoft Visual Studio Solution File, Format Version 12.00" & vbCrLf &
            "Project(""{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}"") = ""WpfCs"", ""WpfCs\WpfCs.csproj"", ""{4E6F8A02-3D5C-4A7F-8B21-8C9D0E1F2A33}""" & vbCrLf & "EndProject" & vbCrLf)
        ' App.xaml is the application definition with App.xaml.cs dependent on it, and
        ' MainWindow.xaml is a page.
        File.WriteAllText(Path.Combine(Dir, "WpfCs.csproj"), "<Project ToolsVersion=""15.0"" xmlns=""http://schemas.microsoft.com/developer/msbuild/2003""><PropertyGroup>" &
            "<ProjectTypeGuids>{60dc8134-eba5-43b8-bcc9-bb4bc16c2548};{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}</ProjectTypeGuids><OutputType>WinExe</OutputType>" &
            "<RootNamespace>WpfCs</RootNamespace></PropertyGroup><ItemGroup><Reference Include=""PresentationFramework"" /><ApplicationDefinition Include=""App.xaml"" />" &
            "<Compile Include=""App.xaml.cs""><DependentUpon>App.xaml</DependentUpon></Compile><Page Include=""MainWindow.xaml"" /></ItemGroup></Project>")
        ' App.xaml names a Startup handler, Application_Startup, that no code file declares.
        File.WriteAllText(Path.Combine(Dir, "App.xaml"), "<Application x:Class=""WpfCs.App"" xmlns=""http://schemas.microsoft.com/winfx/2006/xaml/presentation"" " &
            "xmlns:x=""http://schemas.microsoft.com/winfx/2006/xaml"" Startup=""Application_Startup"" />")
        ' Here the class is Application1, not App, so no class matching the x:Class of App.xaml
        ' exists.
        File.WriteAllText(Path.Combine(Dir, "App.xaml.cs"), "namespace WpfCs { public partial class Application1 : System.Windows.Application { } }")
        File.WriteAllText(Path.Combine(Dir, "MainWindow.xaml"), "<Window xmlns=""http://schemas.microsoft.com/winfx/2006/xaml/presentation"" Title=""Main"" />")
        ' A separate session is needed, since the fixture's mSession has WpfApp.sln open.
        Using Session As New VsHost.HostSession(Path.Combine(mFolder, "WpfCs.sln")), Main As New VsHost.MainForm(Session)
            ' Final maps each action's name to its final status text as the list shows it after Do
            ' It.
            Dim Errors As New List(Of String), Final As New Dictionary(Of String, String), Clicked As Boolean
            Dim Ctl = OpenToolWindow(Session, Main, Function(Dialog)
                                                        Dim Sel = TryCast(Dialog, frmAddLanguageSelect2)
                                                        If TypeOf Dialog Is frmError Then Errors.Add(CType(Dialog, frmError).txtDetails.Text)
                                                        If Sel Is Nothing Then Return False
                                                        ' Do It once, after the answerer returns, so that it can answer an error Do It shows.
                                                        If Clicked Then Return True
                                                        Clicked = True
                                                        ' BeginInvoke queues the click on the dialog's
                                                        ' message loop, so it runs after this answerer has
                                                        ' returned.
                                                        Sel.BeginInvoke(New Action(Sub()
                                                                                       Sel.btDoIt.PerformClick()
                                                                                       ' Each row of the action list is bound to a
                                                                                       ' clsActionListItem, whose Final text is read once
                                                                                       ' Do It has run.
                                                                                       For Each Row As DataGridViewRow In Sel.dgActionList.Rows
                                                                                           Dim Action = CType(Row.DataBoundItem, clsActionListItem)
                                                                                           Final(Action.ActionName) = Action.Final.Text
                                                                                       Next
                                                                                       Sel.Close()
                                                                                   End Sub))
                                                        Return True
                                                    End Function)
            Ctl.cboProjects.SelectedItem = Assert.Single(Ctl.cboProjects.Items.OfType(Of clsProject)())
            ChooseAndClose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiAddLanguageSelectionFormOrControl)
            Assert.Empty(Errors)
            ' Both startup steps must report Failed, since they need the application class
            ' App.xaml names.
            Assert.Equal("Failed", Final("Add an Application.Startup event handler"))
            Assert.Equal("Failed", Final("Show the Language-Selection Form from the Application.Startup event handler"))
            Main.Close()
        End Using
    End Sub
End Class
