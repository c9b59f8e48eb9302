Imports System.IO
Imports System.Resources
Imports System.Windows.Forms
Imports TreeGridViewVirtual

''' <summary>
''' Jobs of the tool window on a copy of the sample, through VsHost's main window: a
''' language is added (frmAddLanguage), a translation typed into its cell, and the resources stored
''' (frmExportToResX) into the form's and MultiLang's .resx files per language; resources are imported
''' (frmImportFromResX); a search (frmSearch) is followed with its next and previous buttons; the online
''' translators fill a language from their stand-in (stubs/TranslatorService).
''' </summary>
Public Class LanguageJobsTests
    Inherits SolutionCopyFixture

    Private mTranslatorService As Process

    Public Sub New()
        MyBase.New("stubs/VisualStudio/sample", "Sample.sln")
    End Sub

    ''' <summary>The resources of a .resx file by name.</summary>
    Private Shared Function ReadResx(ByVal FileName As String) As Dictionary(Of String, String)
        Dim Entries As New Dictionary(Of String, String)
        Using Reader As New ResXResourceReader(FileName)
            For Each Entry As DictionaryEntry In Reader
                Entries.Add(CStr(Entry.Key), CStr(Entry.Value))
            Next
        End Using
        Return Entries
    End Function

    Private Shared Function FindRow(ByVal Nodes As TreeGridNodeCollection, ByVal OriginalText As String) As clsLanguageGridRow
        For Each Node As TreeGridNode In Nodes
            Dim Row = TryCast(Node, clsLanguageGridRow)
            If Row IsNot Nothing AndAlso Row.OriginalText = OriginalText AndAlso Row.StringId > 0 Then Return Row
            Row = FindRow(Node.Nodes, OriginalText)
            If Row IsNot Nothing Then Return Row
        Next
        Return Nothing
    End Function

    ''' <summary>Opens the tool window (HostDriver.OpenToolWindow) and chooses the sample's project.</summary>
    Private Function OpenProject(ByVal Main As VsHost.MainForm, ByVal Answer As Func(Of Form, Boolean), Optional ByVal Options As Action = Nothing) As ctlToolWindow
        Dim Ctl = OpenToolWindow(mSession, Main, Answer, Options)
        Ctl.cboProjects.SelectedItem = Assert.Single(Ctl.cboProjects.Items.OfType(Of clsProject)())
        Return Ctl
    End Function

    <Fact>
    Public Sub AnAddedLanguageGetsItsTypedTranslationIntoTheResxFilesOfTheProject()
        Using Main As New VsHost.MainForm(mSession)
            ' The user picks German in frmAddLanguage.
            Dim Ctl = OpenProject(Main, Function(Dialog) ChooseLanguage(Dialog, "de"))
            Dim Project As clsProject = ActiveProjects(0)

            Ctl.tsbAddLanguage.PerformClick()
            Assert.True(Project.Languages.ExistsByIetfTag("de"))
            Dim German As clsDgvLanguageTextColumn = Assert.Single(Ctl.tgvControls.Columns.OfType(Of clsDgvLanguageTextColumn)().Where(Function(c) c.LanguageIetfTag = "de"))

            ' Nothing is typed yet: the German MultiLang file is written all the same, without the caption
            ' (it holds what the global database, shared by the tests of a run, already knows in German).
            ChooseAndClose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiStoreResourcesCurrentProject)
            Dim MultiLangDe As String = Path.Combine(mFolder, "Sample", "MultiLang.de.resx")
            Dim Caption As clsLanguageGridRow = FindRow(Ctl.tgvControls.Nodes, "Greeting")
            Assert.False(ReadResx(MultiLangDe).ContainsKey("_" & Caption.StringId))

            ' The form's caption is translated in its German cell.
            Caption.ExpandParent()
            Ctl.tgvControls.CurrentCell = Ctl.tgvControls.Rows(Caption.VirtualIndex).Cells(German.Index)
            Assert.True(Ctl.tgvControls.BeginEdit(True))
            Ctl.tgvControls.EditingControl.Text = "Begrüßung"
            Assert.True(Ctl.tgvControls.EndEdit())
            Assert.Equal("Begrüßung", Project.TranslationStore.TranslationForIDAndLang(Caption.StringId, "de").Text)

            ChooseAndClose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiStoreResourcesCurrentProject)
            Assert.Equal("Begrüßung", ReadResx(Path.Combine(mFolder, "Sample", "Form1.de.resx"))("$this.Text"))
            Assert.Equal("Begrüßung", ReadResx(MultiLangDe)("_" & Caption.StringId))
            ' The neutral form keeps its original text.
            Assert.DoesNotContain("Begrüßung", File.ReadAllText(Path.Combine(mFolder, "Sample", "Form1.Designer.vb")))
            Dim ProjectFile As String = File.ReadAllText(Path.Combine(mFolder, "Sample", "Sample.vbproj"))
            Assert.Contains("<EmbeddedResource Include=""MultiLang.de.resx"" />", ProjectFile)
            Assert.Contains("<EmbeddedResource Include=""Form1.de.resx"">", ProjectFile)
            Main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SearchNextAndPreviousGoRoundTheMatchingTexts()
        Using Main As New VsHost.MainForm(mSession)
            ' The controls are searched for "l": Close and Say hello match, Greeting and Your name: do not.
            Dim Ctl = OpenProject(Main, Function(Dialog)
                                            Dim Search = TryCast(Dialog, frmSearch)
                                            If Search Is Nothing Then Return False
                                            Search.cboSearchText.Text = "l"
                                            Search.rbControls.Checked = True
                                            Search.BeginInvoke(New Action(AddressOf Search.btOK.PerformClick))
                                            Return True
                                        End Function)
            Dim Found As New List(Of String)
            Ctl.tsbSearch.PerformClick()
            Found.Add(CType(Ctl.tgvControls.CurrentNode, clsLanguageGridRow).OriginalText)
            For Each Button In {Ctl.tsbSearchNext, Ctl.tsbSearchNext, Ctl.tsbSearchPrev}
                Button.PerformClick()
                Found.Add(CType(Ctl.tgvControls.CurrentNode, clsLanguageGridRow).OriginalText)
            Next
            Assert.Equal({"Close", "Say hello", "Close", "Say hello"}, Found)
            Main.Close()
        End Using
    End Sub

    ''' <summary>
    ''' A French resource file of the form, made elsewhere, is added to the project under the form, and the
    ''' resources are imported.
    ''' </summary>
    Private Sub ImportFrenchForm(ByVal Ctl As ctlToolWindow)
        Dim French As String = Path.Combine(mFolder, "Sample", "Form1.fr.resx")
        Using Writer As New ResXResourceWriter(French)
            Writer.AddResource("$this.Text", "Salutation")
            Writer.AddResource("btnClose.Text", "Fermer")
        End Using
        ActiveProjects(0).Project.ProjectItems.Item("Form1.vb").ProjectItems.AddFromFile(French)
        ChooseAndClose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiImportResources)
    End Sub

    <Fact>
    Public Sub ImportingResourcesTakesANewLanguageAndItsTextsFromTheFormsResxFiles()
        Using Main As New VsHost.MainForm(mSession)
            Dim Ctl = OpenProject(Main, Function(Dialog) False)
            Dim Project As clsProject = ActiveProjects(0)
            ImportFrenchForm(Ctl)
            Assert.True(Project.Languages.ExistsByIetfTag("fr"))
            Dim Imported As ITranslation = Project.TranslationStore.TranslationForIDAndLang(FindRow(Ctl.tgvControls.Nodes, "Close").StringId, "fr")
            Assert.Equal("Fermer", Imported.Text)
            Assert.Equal(ITranslation.enumTranslationStatus.tsImportedLocalization, Imported.Status)
            Assert.Equal("Salutation", Project.TranslationStore.TranslationForIDAndLang(FindRow(Ctl.tgvControls.Nodes, "Greeting").StringId, "fr").Text)
            Main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub OpeningTheFormsDesignerFromTheHostListsTheProjectsLanguagesAndSwitchesTheDesigner()
        Using Main As New VsHost.MainForm(mSession)
            ' German is added; then the user opens Form1's designer through File > Open Item.
            Dim Ctl = OpenProject(Main, Function(Dialog)
                                            If ChooseLanguage(Dialog, "de") Then Return True
                                            Dim OpenItem = TryCast(Dialog, VsHost.OpenItemForm)
                                            If OpenItem Is Nothing Then Return False
                                            OpenItem.lstItems.SelectedItem = "Sample\Form1.vb"
                                            OpenItem.BeginInvoke(New Action(AddressOf OpenItem.btnDesigner.PerformClick))
                                            Return True
                                        End Function)
            Ctl.tsbAddLanguage.PerformClick()
            Assert.False(Ctl.cboLangauges.Enabled)
            Main.mnuFileOpenItem.PerformClick()

            Assert.True(Ctl.cboLangauges.Enabled)
            Dim Listed = Ctl.cboLangauges.Items.Cast(Of MyCultureInfo)().Select(Function(m) m.CultureInfo.Name).ToList()
            Assert.Contains("de", Listed)
            Assert.Contains("", Listed)
            Assert.Equal("", CType(Ctl.cboLangauges.SelectedItem, MyCultureInfo).CultureInfo.Name)
            ' Choosing German shows the designer in German.
            Ctl.cboLangauges.SelectedItem = Ctl.cboLangauges.Items.Cast(Of MyCultureInfo)().First(Function(m) m.CultureInfo.Name = "de")
            Dim Root As Object = CType(oDte.ActiveWindow.Object, System.ComponentModel.Design.IDesignerHost).RootComponent
            Assert.Equal("de", CType(System.ComponentModel.TypeDescriptor.GetProperties(Root)("Language").GetValue(Root), Globalization.CultureInfo).Name)
            Main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub BackToNeutralSetsTheGermanDesignersOfEveryProjectToTheDefaultLanguage()
        ' Sample2, a copy of the project with a second form (Form2), is in the solution too.
        Dim Sample2 As String = Path.Combine(mFolder, "Sample2")
        CopyFromRepository("stubs/VisualStudio/sample/Sample", Sample2)
        For Each Name In {"Form1.vb", "Form1.Designer.vb"}
            File.WriteAllText(Path.Combine(Sample2, Name.Replace("Form1", "Form2")), File.ReadAllText(Path.Combine(Sample2, Name)).Replace("Form1", "Form2"))
        Next
        File.WriteAllText(Path.Combine(Sample2, "Sample2.vbproj"), File.ReadAllText(Path.Combine(Sample2, "Sample.vbproj")).Replace("<Compile Include=""Messages.vb"" />",
            "<Compile Include=""Form2.vb""><SubType>Form</SubType></Compile><Compile Include=""Form2.Designer.vb""><DependentUpon>Form2.vb</DependentUpon></Compile><Compile Include=""Messages.vb"" />"))
        File.Delete(Path.Combine(Sample2, "Sample.vbproj"))
        mSession.Dte.Solution.AddFromFile(Path.Combine(Sample2, "Sample2.vbproj"))
        Dim Item As String = Nothing
        Dim Designers As New List(Of System.ComponentModel.Design.IDesignerHost)
        Using Main As New VsHost.MainForm(mSession)
            ' German is added to Sample2, and both its forms' designers are opened and switched to German.
            Dim Ctl = OpenToolWindow(mSession, Main, Function(Dialog)
                                                         If ChooseLanguage(Dialog, "de") Then Return True
                                                         If TypeOf Dialog Is frmSelectProjects Then CType(Dialog, frmSelectProjects).btAll.PerformClick()
                                                         Dim OpenItem = TryCast(Dialog, VsHost.OpenItemForm)
                                                         If OpenItem Is Nothing Then Return False
                                                         OpenItem.lstItems.SelectedItem = Item
                                                         OpenItem.BeginInvoke(New Action(AddressOf OpenItem.btnDesigner.PerformClick))
                                                         Return True
                                                     End Function)
            Ctl.cboProjects.SelectedItem = Ctl.cboProjects.Items.OfType(Of clsProject)().Single(Function(p) p.ProjectName = "Sample2")
            Ctl.tsbAddLanguage.PerformClick()
            For Each Item In {"Sample2\Form1.vb", "Sample2\Form2.vb"}
                Main.mnuFileOpenItem.PerformClick()
                Ctl.cboLangauges.SelectedItem = Ctl.cboLangauges.Items.Cast(Of MyCultureInfo)().First(Function(m) m.CultureInfo.Name = "de")
                Designers.Add(CType(oDte.ActiveWindow.Object, System.ComponentModel.Design.IDesignerHost))
            Next
            ' Sample joins Sample2 (after it) through <Select projects>; Back to neutral waits for each German
            ' designer to reload.
            Ctl.cboProjects.SelectedIndex = 1
            Assert.Equal({"Sample2", "Sample"}, ActiveProjects.Select(Function(p) p.ProjectName))
            Ctl.tsbBackToNeutral.PerformClick()
            Dim Timeout As Date = Now.AddSeconds(15)
            While Not Ctl.tsMain.Enabled AndAlso Now < Timeout
                Application.DoEvents()
            End While
            For Each Designer In Designers
                Dim Root As Object = Designer.RootComponent
                Assert.Equal(Globalization.CultureInfo.InvariantCulture, System.ComponentModel.TypeDescriptor.GetProperties(Root)("Language").GetValue(Root))
            Next
            Main.Close()
        End Using
    End Sub

    ''' <summary>A local port where nothing listens.</summary>
    Private Shared Function FreePort() As Integer
        Dim Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Listener.Start()
        FreePort = CType(Listener.LocalEndpoint, Net.IPEndPoint).Port
        Listener.Stop()
    End Function

    ''' <summary>Starts the translators' stand-in on a free local port and returns the port.</summary>
    Private Function StartTranslatorService() As Integer
        Dim Port As Integer = FreePort()
        Dim Service As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TranslatorService.exe")
        mTranslatorService = Process.Start(New ProcessStartInfo("mono", $"""{Service}"" {Port}") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        mTranslatorService.StandardOutput.ReadLine()
        Return Port
    End Function

    ''' <summary>
    ''' Starts the translators' stand-in on a free local port and points the General options at it; German
    ''' is added, and the online translator of the Tools drop-down (current project) translates into it.
    ''' </summary>
    Private Sub TranslateIntoGermanOnline(ByVal Google As Boolean)
        Dim Port As Integer = StartTranslatorService()
        Using Main As New VsHost.MainForm(mSession)
            Dim Ctl = OpenProject(Main, Function(Dialog) ChooseLanguage(Dialog, "de"),
                                  Sub()
                                      GeneralSettings.UseMicrosoftTranslator = Not Google
                                      GeneralSettings.MicrosoftTranslatorAddress = "http://localhost:" & Port
                                      GeneralSettings.UseGoogleTranslator = Google
                                      GeneralSettings.GoogleApiKey = "any key"
                                      GeneralSettings.GoogleTranslationAddress = "http://localhost:" & Port & "/language/translate/"
                                  End Sub)
            ' The tool window's start checks the translator in the background.
            While Ctl.bwTestMicrosoftTranslator.IsBusy OrElse Ctl.bwTestGoogleTranslator.IsBusy
                Application.DoEvents()
            End While
            Ctl.tsbAddLanguage.PerformClick()
            Dim Project As clsProject = ActiveProjects(0)
            Project.Languages.GetByIetfTag("de").Selected = True
            ' The form's rows are shown, as after typing into them.
            FindRow(Ctl.tgvControls.Nodes, "Your name:").ExpandParent()
            ChooseAndClose(Ctl.tsbToolsMenu, If(Google, Ctl.tsmiGoogleTranslatorCurrentProject, Ctl.tsmiMicrosoftTranslatorCurrentProject))
            ' Texts that no other test translates into German, so the global database has none for them.
            For Each Original In {"Your name:", "Say hello"}
                Dim Translation As ITranslation = Project.TranslationStore.TranslationForIDAndLang(FindRow(Ctl.tgvControls.Nodes, Original).StringId, "de")
                Assert.Equal("de: " & Original, Translation?.Text)
                Assert.Equal(ITranslation.enumTranslationStatus.tsOnlineTranslation, Translation.Status)
            Next
            ' The form's German file holds the translated control texts too, not only the last one.
            Assert.True(ReadResx(Path.Combine(mFolder, "Sample", "Form1.de.resx")).Values.Where(Function(v) v.StartsWith("de: ")).Count() >= 2)
            Main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub MicrosoftTranslatorFillsTheGermanColumnOfTheCurrentProject()
        TranslateIntoGermanOnline(False)
    End Sub

    <Fact>
    Public Sub GoogleTranslatorFillsTheGermanColumnOfTheCurrentProjectThroughTheApiKeyClient()
        TranslateIntoGermanOnline(True)
    End Sub

    <Fact>
    Public Sub AddLanguageDoesNotOfferATranslatorWhoseServiceCheckFailed()
        Dim Offered As Boolean = True
        Using Main As New VsHost.MainForm(mSession)
            Dim Ctl = OpenProject(Main, Function(Dialog)
                                            If TypeOf Dialog Is frmAddLanguage Then Offered = CType(Dialog, frmAddLanguage).cbMicrosoftTranslator.Enabled
                                            Return ChooseLanguage(Dialog, "de")
                                        End Function,
                                  Sub()
                                      ' As at a fresh start, the tool window checks the translator.
                                      MTStatus = enumMtStatus.mtCheckRequired
                                      GeneralSettings.UseMicrosoftTranslator = True
                                      GeneralSettings.MicrosoftTranslatorAddress = "http://localhost:" & FreePort()
                                  End Sub)
            While Ctl.bwTestMicrosoftTranslator.IsBusy
                Application.DoEvents()
            End While
            Ctl.tsbAddLanguage.PerformClick()
            Assert.False(Offered)
            Main.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Opens the project, adds German (frmAddLanguage) and runs Before; then the project is chosen again, so
    ''' its languages are set up as at a fresh start. Dialogs other than frmAddLanguage go to Answer.
    ''' </summary>
    Private Function OpenProjectInGerman(ByVal Main As VsHost.MainForm, ByVal Answer As Func(Of Form, Boolean), ByVal Before As Action(Of ctlToolWindow)) As ctlToolWindow
        Dim Ctl = OpenProject(Main, Function(Dialog) ChooseLanguage(Dialog, "de-DE") OrElse Answer(Dialog))
        Ctl.tsbAddLanguage.PerformClick()
        Before(Ctl)
        Ctl.cboProjects.SelectedIndex = 0
        Ctl.cboProjects.SelectedItem = Ctl.cboProjects.Items.OfType(Of clsProject)().Single()
        Return Ctl
    End Function

    ''' <summary>Right-clicks the German cell of a controls row, which opens the grid's context menu for it.</summary>
    Private Shared Sub RightClickGerman(ByVal Ctl As ctlToolWindow, ByVal OriginalText As String)
        RightClick(Ctl.tgvControls, FindRow(Ctl.tgvControls.Nodes, OriginalText), Ctl.tgvControls.Columns.OfType(Of clsDgvLanguageTextColumn)().Single(Function(c) c.LanguageIetfTag = "de-DE").Index)
    End Sub

    ''' <summary>Right-clicks a row's cell in a column, which opens the grid's context menu for it.</summary>
    Private Shared Sub RightClick(ByVal Grid As TreeGridView, ByVal Row As clsLanguageGridRow, ByVal Column As Integer)
        Row.ExpandParent()
        Grid.CurrentCell = Grid.Rows(Row.VirtualIndex).Cells(Column)
        Dim r = Grid.GetCellDisplayRectangle(Grid.CurrentCell.ColumnIndex, Grid.CurrentCell.RowIndex, False)
        GetType(DataGridView).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Grid, {New MouseEventArgs(MouseButtons.Right, 1, r.X + 5, r.Y + 5, 0)})
    End Sub

    ''' <summary>Types a German text into the cell of a controls row and stores the resources.</summary>
    Private Shared Sub TypeGermanAndStore(ByVal Ctl As ctlToolWindow, ByVal OriginalText As String, ByVal German As String)
        RightClickGerman(Ctl, OriginalText)
        Ctl.cmGrids.Close()
        Assert.True(Ctl.tgvControls.BeginEdit(True))
        Ctl.tgvControls.EditingControl.Text = German
        Assert.True(Ctl.tgvControls.EndEdit())
        ChooseAndClose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiStoreResourcesCurrentProject)
    End Sub

    <Fact>
    Public Sub CopyFromCurrentTextReplacesTheStoredGermanInTheMultiLangFile()
        Dim MultiLangDe As String = Path.Combine(mFolder, "Sample", "MultiLang.de-DE.resx")
        Using Main As New VsHost.MainForm(mSession)
            Dim Ctl = OpenProjectInGerman(Main, Function(Dialog) False,
                                          Sub(c)
                                              TypeGermanAndStore(c, "Close", "Schließen")
                                              Assert.Contains("Schließen", ReadResx(MultiLangDe).Values)
                                          End Sub)
            RightClickGerman(Ctl, "Close")
            Ctl.cmiCopyFromCurrentText.PerformClick()
            Ctl.cmGrids.Close()
            Assert.DoesNotContain("Schließen", ReadResx(MultiLangDe).Values)
            Main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub CopyFromCurrentTextOnALanguageTheRowsProjectLacksLeavesItsLanguagesAsTheyAre()
        ' A copy of the project, Sample2, is in the solution too; only Sample gets German.
        CopyFromRepository("stubs/VisualStudio/sample/Sample", Path.Combine(mFolder, "Sample2"))
        File.Move(Path.Combine(mFolder, "Sample2", "Sample.vbproj"), Path.Combine(mFolder, "Sample2", "Sample2.vbproj"))
        mSession.Dte.Solution.AddFromFile(Path.Combine(mFolder, "Sample2", "Sample2.vbproj"))
        Dim Dialogs As New List(Of String)
        Using Main As New VsHost.MainForm(mSession)
            Dim Ctl = OpenToolWindow(mSession, Main, Function(Dialog)
                                                         If ChooseLanguage(Dialog, "de-DE") Then Return True
                                                         If TypeOf Dialog Is frmSelectProjects Then CType(Dialog, frmSelectProjects).btAll.PerformClick()
                                                         Dialogs.Add(Dialog.GetType().Name)
                                                         Return False
                                                     End Function)
            Ctl.cboProjects.SelectedItem = Ctl.cboProjects.Items.OfType(Of clsProject)().Single(Function(p) p.ProjectName = "Sample")
            Ctl.tsbAddLanguage.PerformClick()
            Ctl.cboProjects.SelectedIndex = 1 ' <Select projects>
            Dim Sample2 As clsProject = ActiveProjects.Single(Function(p) p.ProjectName = "Sample2")
            Dim Close = AllRows(Ctl.tgvControls.Nodes).Single(Function(r) r.MLProject Is Sample2 AndAlso r.OriginalText = "Close" AndAlso r.StringId > 0)
            RightClick(Ctl.tgvControls, Close, Ctl.tgvControls.Columns.OfType(Of clsDgvLanguageTextColumn)().Single(Function(c) c.LanguageIetfTag = "de-DE").Index)
            Ctl.cmiCopyFromCurrentText.PerformClick()
            Ctl.cmGrids.Close()
            Assert.DoesNotContain("frmError", Dialogs)
            Assert.False(Sample2.Languages.ExistsByIetfTag("de-DE"))
            Main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DeleteResourceTakesAnUnusedEntryOutOfItsOwnResxFile()
        Dim Strings As String = Path.Combine(mFolder, "Sample", "Strings.resx")
        Using Writer As New ResXResourceWriter(Strings)
            Writer.AddResource("RetryText", "Try again")
        End Using
        Using Main As New VsHost.MainForm(mSession)
            Dim Ctl = OpenProject(Main, Function(Dialog) False)
            ActiveProjects(0).Project.ProjectItems.AddFromFile(Strings)
            ChooseAndClose(Ctl.tsbRefreshMenu, Ctl.tsmiFullRescanCurrentProject)
            Dim Retry = Function() AllRows(Ctl.tgvResources.Nodes).SingleOrDefault(Function(r) r.Name = "RetryText")
            Ctl.Tabber.SelectedTab = Ctl.tpAdditionalResources
            RightClick(Ctl.tgvResources, Retry(), Ctl.colNameResource.Index)
            Ctl.cmiDeleteResource.PerformClick()
            Ctl.cmGrids.Close()
            Assert.False(ReadResx(Strings).ContainsKey("RetryText"))
            ChooseAndClose(Ctl.tsbRefreshMenu, Ctl.tsmiFullRescanCurrentProject)
            Assert.Null(Retry())
            Main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ARemovedTranslationLeavesTheGlobalDatabaseAndStaysRemovedAfterARescanAndAReopen()
        Dim Dialogs As New List(Of String)
        Using Main As New VsHost.MainForm(mSession)
            ' "Say hello" is translated in a German cell, which stores it in the global database too, and
            ' the resources are stored.
            Dim Ctl = OpenProjectInGerman(Main, Function(Dialog)
                                                    Dialogs.Add(Dialog.GetType().Name)
                                                    Return False
                                                End Function,
                                          Sub(c) TypeGermanAndStore(c, "Say hello", "Hallo sagen"))
            Dim German = gdb.AddCultureInfoToGlobalDb(New Globalization.CultureInfo("de-DE"))
            Assert.Equal(1, gdb.GeneralTexts_FillByLanguageIDAndText(German.LanguageID, "Hallo sagen"))

            RightClickGerman(Ctl, "Say hello")
            Ctl.cmiRemoveTranslation.PerformClick()
            Ctl.cmGrids.Close()
            ChooseAndClose(Ctl.tsbRefreshMenu, Ctl.tsmiFullRescanCurrentProject)
            Assert.DoesNotContain("frmError", Dialogs)
            Assert.Null(ActiveProjects(0).TranslationStore.TranslationForIDAndLang(FindRow(Ctl.tgvControls.Nodes, "Say hello").StringId, "de-DE"))
            Assert.Equal(0, gdb.GeneralTexts_FillByLanguageIDAndText(German.LanguageID, "Hallo sagen"))

            ' Opened again, the project does not take the text back from its German MultiLang file.
            Ctl.cboProjects.SelectedIndex = 0
            Ctl.cboProjects.SelectedItem = Ctl.cboProjects.Items.OfType(Of clsProject)().Single()
            Assert.Null(ActiveProjects(0).TranslationStore.TranslationForIDAndLang(FindRow(Ctl.tgvControls.Nodes, "Say hello").StringId, "de-DE"))
            Main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub GoogleTurnedOnInTheOptionsTranslatesALanguageAlreadyShown()
        Dim Port As Integer = StartTranslatorService()
        Using Main As New VsHost.MainForm(mSession)
            ' German is shown; then Tools > Options turns Google on and points it at the stand-in.
            Dim Ctl = OpenProjectInGerman(Main, Function(Dialog)
                                                    If TypeOf Dialog Is VsHost.OptionsForm Then
                                                        GeneralSettings.UseGoogleTranslator = True
                                                        GeneralSettings.GoogleApiKey = "any key"
                                                        GeneralSettings.GoogleTranslationAddress = "http://localhost:" & Port & "/language/translate/"
                                                    End If
                                                    Return False
                                                End Function, Sub(c)
                                                              End Sub)
            Main.mnuToolsOptions.PerformClick()
            While Ctl.bwTestGoogleTranslator.IsBusy
                Application.DoEvents()
            End While
            RightClickGerman(Ctl, "Your name:")
            Assert.True(Ctl.cmiLanguageGoogleTranslator.Enabled)
            Ctl.cmiLanguageGoogleTranslator.PerformClick()
            Ctl.cmGrids.Close()
            Assert.Equal("de: Your name:", ActiveProjects(0).TranslationStore.TranslationForIDAndLang(FindRow(Ctl.tgvControls.Nodes, "Your name:").StringId, "de-DE")?.Text)
            ' Tools > Options stored the settings: Google is off again for the tests after this one.
            GeneralSettings.UseGoogleTranslator = False
            GeneralSettings.SaveSettingsToStorage()
            Main.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Saves an English text in the global database, which the tests of a run share, and puts its translation
    ''' under the string that a search for the English text finds first, as a lookup does.
    ''' </summary>
    Private Shared Sub SaveInGlobalDatabase(ByVal English As String, ByVal IetfTag As String, ByVal Translation As String)
        Dim EnglishRow = gdb.AddCultureInfoToGlobalDb(New Globalization.CultureInfo("en-US"))
        Dim StringID As Integer = -1, TextID As Integer = -1
        gdb.SaveString(StringID, TextID, EnglishRow, English)
        gdb.GeneralTexts.Clear()
        gdb.GeneralTexts_FillByNeutralIDAndText(EnglishRow.NeutralID, English)
        StringID = gdb.GeneralTexts.Item(0).StringID
        TextID = -1
        gdb.SaveString(StringID, TextID, gdb.AddCultureInfoToGlobalDb(New Globalization.CultureInfo(IetfTag)), Translation)
    End Sub

    <Fact>
    Public Sub TheTranslationMemoryOffersTheGermanTextOfASimilarSentenceFromTheGlobalDatabase()
        Dim Offered As New List(Of String)
        Using Main As New VsHost.MainForm(mSession)
            ' The global database holds "Say goodbye" in German; the user opens the translation memory on
            ' the German cell of "Say hello", reads what it offers and cancels.
            Dim Ctl = OpenProjectInGerman(Main, Function(Dialog)
                                                    Dim Memory = TryCast(Dialog, frmTranslationMemory)
                                                    If Memory Is Nothing Then Return False
                                                    For Each Group As clsTransMemoryGridItem In Memory.tgvTranslations.Nodes
                                                        Offered.AddRange(Group.Nodes.Cast(Of clsTransMemoryGridItem)().Select(Function(n) n.Translation))
                                                    Next
                                                    Memory.DialogResult = DialogResult.Cancel
                                                    Return True
                                                End Function,
                                          Sub(c) SaveInGlobalDatabase("Say goodbye", "de-DE", "Tschüss sagen"))
            RightClickGerman(Ctl, "Say hello")
            Ctl.cmiTranslationMemory.PerformClick()
            Ctl.cmGrids.Close()
            Assert.Contains("Tschüss sagen", Offered)
            Main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub TheGlobalDatabaseLookupAndAdvancedCopyWriteEveryTextIntoTheFormsResxFiles()
        Using Main As New VsHost.MainForm(mSession)
            ' French comes from the form's French resources and the global database; Italian is added, and
            ' Advanced Copy takes all French texts of the project into Italian (German would leave them in the
            ' global database for the other tests).
            Dim Ctl = OpenProject(Main, Function(Dialog)
                                            Dim Copy = TryCast(Dialog, frmCopy)
                                            If Copy Is Nothing Then Return ChooseLanguage(Dialog, "it")
                                            Copy.rbFromLanguage.Checked = True
                                            Copy.cboFromLanguage.SelectedItem = Copy.cboFromLanguage.Items.Cast(Of MyCultureInfo)().Single(Function(l) l.IetfTag = "fr")
                                            Copy.rbToLanguage.Checked = True
                                            Copy.cboToLanguage.SelectedItem = Copy.cboToLanguage.Items.Cast(Of MyCultureInfo)().Single(Function(l) l.IetfTag = "it")
                                            Copy.rbProject.Checked = True
                                            Copy.rbAllKinds.Checked = True
                                            Copy.BeginInvoke(New Action(AddressOf Copy.btOK.PerformClick))
                                            Return True
                                        End Function)
            ImportFrenchForm(Ctl)
            Dim Close As clsLanguageGridRow = FindRow(Ctl.tgvControls.Nodes, "Close")
            Close.ExpandParent()
            ' The global database knows two more texts in French, which Tools > Look for Translations in
            ' Global Database brings into the form's French file.
            SaveInGlobalDatabase("Your name:", "fr", "Votre nom :")
            SaveInGlobalDatabase("Say hello", "fr", "Dire bonjour")
            ChooseAndClose(Ctl.tsbToolsMenu, Ctl.tsmiLookInGdbCurrentProject)
            Dim French = ReadResx(Path.Combine(mFolder, "Sample", "Form1.fr.resx")).Values
            Assert.Contains("Votre nom :", French)
            Assert.Contains("Dire bonjour", French)
            Ctl.tsbAddLanguage.PerformClick()
            Ctl.tgvControls.CurrentCell = Ctl.tgvControls.Rows(Close.VirtualIndex).Cells(0)
            Ctl.tsbAdvancedCopy.PerformClick()
            Dim Italian = ReadResx(Path.Combine(mFolder, "Sample", "Form1.it.resx"))
            Assert.Equal("Salutation", Italian("$this.Text"))
            Assert.Equal("Fermer", Italian("btnClose.Text"))
            Main.Close()
        End Using
    End Sub

    Public Overrides Sub Dispose()
        If mTranslatorService IsNot Nothing Then mTranslatorService.Kill()
        MyBase.Dispose()
    End Sub
End Class
