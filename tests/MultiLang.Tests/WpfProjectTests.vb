Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' The small VB WPF project of tests/WpfApp (MainWindow.xaml with six texts) through VsHost's main window.
''' </summary>
Public Class WpfProjectTests
    Inherits SolutionCopyFixture

    Public Sub New()
        MyBase.New("tests/WpfApp", "WpfApp.sln")
    End Sub

    <Fact>
    Public Sub StoredXamlTextsAreListedWithTheirGermanAfterAFullRescan()
        ' The title holds accented characters, in ISO-8859-1 without a BOM.
        Dim Xaml = Path.Combine(mFolder, "WpfApp", "MainWindow.xaml")
        File.WriteAllText(Xaml, File.ReadAllText(Xaml).Replace("Order form", "Bestellformular Größe"), System.Text.Encoding.GetEncoding("ISO-8859-1"))
        Using Main As New VsHost.MainForm(mSession)
            Dim Errors As New List(Of String)
            Dim Ctl = OpenToolWindow(mSession, Main, Function(Dialog)
                                                         If ChooseLanguage(Dialog, "de") Then Return True
                                                         If TypeOf Dialog Is frmError Then Errors.Add(CType(Dialog, frmError).txtDetails.Text)
                                                         Return False
                                                     End Function)
            Ctl.cboProjects.SelectedItem = Assert.Single(Ctl.cboProjects.Items.OfType(Of clsProject)())
            Ctl.tsbAddLanguage.PerformClick()
            Dim German = Ctl.tgvControls.Columns.OfType(Of clsDgvLanguageTextColumn)().Single(Function(c) c.LanguageIetfTag = "de")
            Dim Texts = {"Bestellformular Größe", "Customer name:", "Enter the name", "Express delivery", "Place order", "Sends the order"}
            Dim Row = Function(Text As String) AllRows(Ctl.tgvControls.Nodes).Single(Function(r) r.OriginalText = Text)
            ' Two texts are selected and their German typed into their cells; the texts are stored.
            For Each Typed In {({"Customer name:", "Kundenname:"}), ({"Place order", "Bestellung aufgeben"})}
                Dim Selected = Row(Typed(0))
                Ctl.SelectOrDeselectControlsNodesAllProjects(True, New List(Of clsLanguageGridRow) From {Selected})
                Selected.ExpandParent()
                Ctl.tgvControls.CurrentCell = Ctl.tgvControls.Rows(Selected.VirtualIndex).Cells(German.Index)
                Assert.True(Ctl.tgvControls.BeginEdit(True))
                Ctl.tgvControls.EditingControl.Text = Typed(1)
                Assert.True(Ctl.tgvControls.EndEdit())
            Next
            ChooseAndClose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiStoreResourcesCurrentProject)
            ' Selecting the texts saved the XAML from disk; its accented characters are kept.
            Assert.Contains("Title=""Bestellformular Größe""", File.ReadAllText(Xaml, System.Text.Encoding.Default))

            ChooseAndClose(Ctl.tsbRefreshMenu, Ctl.tsmiFullRescanCurrentProject)
            Assert.Empty(Errors)
            Assert.All(Texts, Sub(Text) Row(Text))
            Dim GermanOf = Function(Text As String) ActiveProjects(0).TranslationStore.TranslationForIDAndLang(Row(Text).StringId, "de").Text
            Assert.Equal("Kundenname:", GermanOf("Customer name:"))
            Assert.Equal("Bestellung aufgeben", GermanOf("Place order"))
            Main.Close()
        End Using
    End Sub
End Class
