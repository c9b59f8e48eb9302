Imports System.IO
Imports System.Windows.Forms
Imports TreeGridViewVirtual

''' <summary>
''' The .rc jobs on the sample's C++ project (SampleCpp.sln: Native.vcxproj with Native.rc, its dialog
''' IDD_ABOUT, menu IDR_MAINMENU and a string table, and resource.h) through VsHost's main window.
''' </summary>
Public Class CppProjectTests
    Inherits SolutionCopyFixture

    Private ReadOnly mRcFile As String = Path.Combine(mFolder, "Native", "Native.rc")
    ''' <summary>The error dialogs the package showed.</summary>
    Private ReadOnly mErrors As New List(Of String)

    ''' <summary>
    ''' xUnit makes a new instance of the class for each Fact. That gives every test its own mErrors
    ''' list, so each Assert.Empty(mErrors) only sees the error dialogs of that test.
    ''' </summary>
    Public Sub New()
        MyBase.New("stubs/VisualStudio/sample", "SampleCpp.sln")
    End Sub

    ''' <summary>
    ''' Opens the tool window (HostDriver.OpenToolWindow) and chooses the C++ project, the original language
    ''' taken from the .rc (frmSelectLanguageFromRcFile). frmAddLanguage picks AddedLanguage; any other
    ''' modal dialog goes to Answer first, and one it leaves is accepted, an error dialog noted.
    ''' </summary>
    Private Function OpenNative(ByVal Main As VsHost.MainForm, ByVal AddedLanguage As String, Optional ByVal Answer As Func(Of Form, Boolean) = Nothing) As ctlToolWindow
        ' The handler's order matters. frmAddLanguage goes to ChooseLanguage first, so Answer
        ' never sees it. Answer then gets every other dialog. A frmError that neither of them
        ' takes has its details recorded, and returning False leaves that dialog to
        ' OpenToolWindow's default handling.
        Dim Ctl = OpenToolWindow(mSession, Main, Function(Dialog)
                                                     If ChooseLanguage(Dialog, AddedLanguage) Then Return True
                                                     If Answer IsNot Nothing AndAlso Answer(Dialog) Then Return True
                                                     If TypeOf Dialog Is frmError Then mErrors.Add(CType(Dialog, frmError).txtDetails.Text)
                                                     Return False
                                                 End Function)
        ' Single fails the test unless exactly one listed project is named Native. Setting
        ' SelectedItem raises the combo's selection events. The first test reads the grids right
        ' after OpenNative, so this step is what loads the project into them.
        Ctl.cboProjects.SelectedItem = Ctl.cboProjects.Items.OfType(Of clsProject)().Single(Function(p) p.ProjectName = "Native")
        Return Ctl
    End Function

    <Fact>
    Public Sub ChoosingTheCppProjectReadsItsDialogAndStringTableIntoTheGrid()
        Using Main As New VsHost.MainForm(mSession)
            Dim Ctl = OpenNative(Main, Nothing)
            ' Single fails if IDD_ABOUT shows up as a row other than exactly once.
            Dim About As clsLanguageGridRow = AllRows(Ctl.tgvControls.Nodes).Single(Function(r) r.Name = "IDD_ABOUT")
            ' The expected order is the dialog's caption (the third test stores the German caption
            ' under the row of "About Native") followed by its controls' texts. A change in how
            ' child rows are ordered fails this assertion.
            Assert.Equal({"About Native", "Native, Version 1.0", "OK"}, AllRows(About.Nodes).Select(Function(r) r.OriginalText).ToArray())
            ' The string table's symbols come from resource.h, found through the project's configuration.
            Assert.Equal({"IDS_APP_TITLE:Native", "IDS_HELLO:Hello, world"}, AllRows(Ctl.tgvResources.Nodes).Where(Function(r) r.StringId > 0).Select(Function(r) r.Name & ":" & r.OriginalText).ToArray())
            ' The handler records the details of any frmError, so an empty list means the .rc and
            ' resource.h were read without an error dialog.
            Assert.Empty(mErrors)
            Main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub StoringResourcesWritesTheGermanBlockAndKeepsTheOriginalStringTable()
        Using Main As New VsHost.MainForm(mSession)
            Dim Ctl = OpenNative(Main, "de-DE")
            Dim Project As clsProject = ActiveProjects(0)
            ' The frmAddLanguage dialog this opens is answered with "de-DE" by the handler. This
            ' must run before the next line looks German up by its tag.
            Ctl.tsbAddLanguage.PerformClick()
            Dim German As MyCultureInfo = Project.Languages.GetByIetfTag("de-DE")
            ' Single picks the row by its original text. Its StringId is the ID under which the
            ' German caption is stored.
            Project.StoreText(AllRows(Ctl.tgvControls.Nodes).Single(Function(r) r.OriginalText = "About Native").StringId, German, "Info zu Native", ITranslation.enumTranslationStatus.tsEdited)
            Project.StoreText(AllRows(Ctl.tgvResources.Nodes).Single(Function(r) r.Name = "IDS_HELLO").StringId, German, "Hallo, Welt", ITranslation.enumTranslationStatus.tsEdited)

            ChooseAndClose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiStoreResourcesCurrentProject)
            Dim Rc As String = File.ReadAllText(mRcFile)
            ' Remove(IndexOf(...)) keeps the text before the first LANGUAGE LANG_GERMAN marker,
            ' that is, the original language's part of the file. If the marker were absent,
            ' IndexOf would give -1 and Remove would throw ArgumentOutOfRangeException, failing
            ' the test here.
            Dim Original As String = Rc.Remove(Rc.IndexOf("LANGUAGE LANG_GERMAN"))
            ' Storing again keeps the original block and one copy of the dialog, the menu and the string table in the German block.
            ChooseAndClose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiStoreResourcesCurrentProject)
            Rc = File.ReadAllText(mRcFile)
            ' The text before the marker must be byte for byte the same after the second store. So
            ' storing again may only touch the German block.
            Assert.Equal(Original, Rc.Remove(Rc.IndexOf("LANGUAGE LANG_GERMAN")))
            Dim GermanBlock As String = Rc.Substring(Rc.IndexOf("LANGUAGE LANG_GERMAN"))
            ' GermanBlock runs from the marker to the end of the file, so anything after it is
            ' counted too. Each pattern must match once; for example, two STRINGTABLE matches
            ' would mean the second store appended a copy instead of replacing it.
            Assert.Equal({1, 1, 1}, {"IDD_ABOUT DIALOGEX", "IDR_MAINMENU MENU", "STRINGTABLE"}.Select(Function(r) Text.RegularExpressions.Regex.Matches(GermanBlock, r).Count).ToArray())
            ' Regenerating keeps one German block.
            ChooseAndClose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiRegenreateUnmanagedRes)
            ' Regenerating twice in a row means a regenerate that added a block on every run would
            ' show up as two markers in the check below.
            ChooseAndClose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiRegenreateUnmanagedRes)
            Rc = File.ReadAllText(mRcFile)
            ' \s+ allows any run of spaces or tabs between the symbol and its text, so the check
            ' does not depend on the .rc's column layout.
            Assert.Matches("IDS_APP_TITLE\s+""Native""", Rc)
            Assert.Matches("IDS_HELLO\s+""Hello, world""", Rc)
            Assert.Single(Text.RegularExpressions.Regex.Matches(Rc, "LANGUAGE LANG_GERMAN"))
            ' (?s) lets . match line breaks, so the pattern spans lines. It also requires the
            ' German string "Hallo, Welt" to come before the German caption somewhere after the
            ' marker.
            Assert.Matches("(?s)LANGUAGE LANG_GERMAN.*IDS_HELLO\s+""Hallo, Welt"".*CAPTION ""Info zu Native""", Rc)
            ' The satellite DLL project of German is in the solution under its name.
            Assert.Contains("= ""Native_de-DE"", ""Native\Native_de-DE\Native_de-DE.vcxproj""", File.ReadAllText(Path.Combine(mFolder, "SampleCpp.sln")))
            Assert.Empty(mErrors)
            Main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ImportingResourcesTakesAnotherLanguagesDialogCaptionAndString()
        Using Main As New VsHost.MainForm(mSession)
            Dim Ctl = OpenNative(Main, "fr-FR")
            Dim Project As clsProject = ActiveProjects(0)
            Ctl.tsbAddLanguage.PerformClick()
            ' A translator's French block is appended to the .rc.
            Dim Encoding As Text.Encoding
            ' The reader is created with BOM detection on. CurrentEncoding only reflects the
            ' detected encoding after reading, hence the ReadToEnd first. The French block is then
            ' appended in that same encoding, so "À" is written the way the rest of the file is
            ' encoded.
            Using Reader As New StreamReader(mRcFile, True)
                Reader.ReadToEnd()
                Encoding = Reader.CurrentEncoding
            End Using
            ' The French dialog has only a CAPTION and an empty body, and its string table only
            ' IDS_HELLO. The import therefore has to match them to the existing resources by the
            ' names IDD_ABOUT and IDS_HELLO.
            File.AppendAllText(mRcFile, "LANGUAGE LANG_FRENCH, SUBLANG_FRENCH" & vbCrLf &
                "IDD_ABOUT DIALOGEX 0, 0, 170, 62" & vbCrLf & "CAPTION ""À propos de Native""" & vbCrLf & "BEGIN" & vbCrLf & "END" & vbCrLf &
                "STRINGTABLE" & vbCrLf & "BEGIN" & vbCrLf & "    IDS_HELLO ""Bonjour""" & vbCrLf & "END" & vbCrLf, Encoding)

            ChooseAndClose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiImportResources)
            Dim Caption = Project.TranslationStore.TranslationForIDAndLang(AllRows(Ctl.tgvControls.Nodes).Single(Function(r) r.OriginalText = "About Native").StringId, "fr-FR")
            Assert.Equal("À propos de Native", Caption.Text)
            ' The status marks the text as imported, as opposed to tsEdited, which the other tests
            ' use for texts stored by hand.
            Assert.Equal(ITranslation.enumTranslationStatus.tsImportedLocalization, Caption.Status)
            Assert.Equal("Bonjour", Project.TranslationStore.TranslationForIDAndLang(AllRows(Ctl.tgvResources.Nodes).Single(Function(r) r.Name = "IDS_HELLO").StringId, "fr-FR").Text)
            Assert.Empty(mErrors)
            Main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub TheCleanupWizardDoesNotListTheDialogOfTheRcFileAsGone()
        Using Main As New VsHost.MainForm(mSession)
            ' Missing starts at -1 rather than 0. That way, if the cleanup wizard never appears,
            ' Assert.Equal(0, Missing) fails instead of passing on the default.
            Dim Missing As Integer = -1
            Dim Ctl = OpenNative(Main, Nothing, Function(Dialog)
                                                    Dim Wizard = TryCast(Dialog, frmCleanup)
                                                    If Wizard Is Nothing Then Return False
                                                    ' The button is searched among the children of Wiz's
                                                    ' direct child controls, one level down, not at any
                                                    ' depth. First throws if no button there has the
                                                    ' given text.
                                                    Dim WizardButton = Function(Text As String) Wizard.Wiz.Controls.Cast(Of Control)().SelectMany(Function(c) c.Controls.Cast(Of Control)()).OfType(Of Button)().First(Function(b) b.Text = Text)
                                                    ' The same Button object is kept. On the last page
                                                    ' its Text changes to "Finish", which the loop below
                                                    ' polls.
                                                    Dim NextButton = WizardButton("Next >")
                                                    NextButton.PerformClick()
                                                    ' RowCount is read right after the first Next, on
                                                    ' the page that lists the missing components, before
                                                    ' later pages run.
                                                    Missing = Wizard.dgvMissingComponents.RowCount
                                                    Do While NextButton.Text <> "Finish"
                                                        NextButton.PerformClick()
                                                    Loop
                                                    ' This click is on "Finish" and ends the wizard.
                                                    ' Returning True tells the handler the dialog was
                                                    ' dealt with, so it is not accepted a second time.
                                                    NextButton.PerformClick()
                                                    Return True
                                                End Function)
            ' This is the precondition: the dialog is in the project's components before cleanup,
            ' so Missing = 0 means it was judged present, not that it was never tracked.
            Assert.Contains("IDD_ABOUT", ActiveProjects(0).ProjectInfo.Components)
            ChooseAndClose(Ctl.tsbToolsMenu, Ctl.tsmiCleanUpProjectDatabase)
            Assert.Equal(0, Missing)
            ' After Finish the main window is usable again.
            Assert.True(Main.Enabled)
            Main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub AnUntickedDialogTextStaysUntickedAfterAFullRescan()
        Using Main As New VsHost.MainForm(mSession)
            Dim Ctl = OpenNative(Main, "de-DE")
            ' Row is a function, so every call searches the grids again. After a full rescan the
            ' rows can be new objects, and one held from before would not show the rescanned
            ' state.
            Dim Row = Function() AllRows(Ctl.tgvControls.Nodes).Single(Function(r) r.OriginalText = "Native, Version 1.0")
            Assert.True(IsEnabled(Row().NodeType))
            ' False unticks only the rows in the list, here the single static text of the dialog.
            Ctl.SelectOrDeselectControlsNodesAllProjects(False, New List(Of clsLanguageGridRow) From {Row()})
            ChooseAndClose(Ctl.tsbRefreshMenu, Ctl.tsmiFullRescanCurrentProject)
            Assert.False(IsEnabled(Row().NodeType))
            ' The German block that a store writes holds the unticked text, and a rescan reads it back
            ' without giving it a string.
            Ctl.tsbAddLanguage.PerformClick()
            ChooseAndClose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiStoreResourcesCurrentProject)
            ChooseAndClose(Ctl.tsbRefreshMenu, Ctl.tsmiFullRescanCurrentProject)
            ' -1 is the value the stores use for "no string": FindExistingId gives it for an
            ' unknown text, and an unlinked property carries it (see DataStoreTests). No string
            ' entry may exist under it after the store and rescan.
            Assert.Null(ActiveProjects(0).TranslationStore.GetStringID(-1))
            Assert.Empty(mErrors)
            Main.Close()
        End Using
    End Sub
End Class
