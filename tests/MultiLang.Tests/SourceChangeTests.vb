Imports System.IO
Imports Microsoft.CodeAnalysis.VisualBasic
Imports TreeGridViewVirtual

''' <summary>
''' The jobs that change the sample's code, run as the tool window runs them: the host stand-in opens a
''' copy of the sample, the project is chosen (its questions answered as Enter would), and the grids'
''' context-menu handlers and the runtime-support dialogs rewrite the files on disk.
''' </summary>
Public Class SourceChangeTests
    Inherits SolutionCopyFixture

    ''' <summary>
    ''' A Windows Forms timer ticks through the message loop, which a modal dialog's own loop keeps
    ''' running, so every 200 ms it can answer a dialog that blocks the test.
    ''' </summary>
    Private ReadOnly mAnswer As New Timer With {.Interval = 200}
    ''' <summary>What the answerer does with a modal dialog; by default it accepts it as Enter would.</summary>
    Private mAnswerDialog As Func(Of Form, Boolean) = AddressOf Accept
    ''' <summary>How many error windows the package showed.</summary>
    Private mErrors As Integer

    Public Sub New()
        ' The base fixture works on a copy of the sample solution; mFolder is the copy's root.
        MyBase.New("stubs/VisualStudio/sample", "Sample.sln")
        AddHandler mAnswer.Tick, Sub()
                                     ' The modal, visible forms are copied into a list first,
                                     ' since answering one closes it and changes
                                     ' Application.OpenForms during the loop.
                                     For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible).ToList()
                                         ' Error windows are counted before they are answered, so
                                         ' a test can require that none appeared.
                                         If TypeOf f Is frmError Then mErrors += 1
                                         mAnswerDialog(f)
                                     Next
                                 End Sub
        ' The timer runs from construction to Dispose, for each test of the class.
        mAnswer.Start()
    End Sub

    Private Shared Function Accept(ByVal f As Form) As Boolean
        ' The accept button is clicked when the form has one; otherwise setting DialogResult to OK
        ' ends the modal dialog. Either way the result is True.
        If f.AcceptButton IsNot Nothing Then f.AcceptButton.PerformClick() Else f.DialogResult = DialogResult.OK
        Return True
    End Function

    ''' <summary>Opens the tool window and chooses the sample's project.</summary>
    Private Function OpenProject() As ctlToolWindow
        Assert.Null(mSession.LoadPackage())
        ' The package's first command shows the tool window; exactly one shown window is expected,
        ' of type ctlToolWindow.
        mSession.PackageCommands()(0).Invoke()
        Dim Ctl = Assert.IsType(Of ctlToolWindow)(Assert.Single(mSession.ShownToolWindows).Window)
        ' The combo box must hold exactly one project, which is chosen as the one the later steps
        ' act on.
        Ctl.cboProjects.SelectedItem = Assert.Single(Ctl.cboProjects.Items.OfType(Of clsProject)())
        Return Ctl
    End Function

    ''' <summary>Opens a toolbar menu (its opening handler picks the project it acts on) and chooses an item.</summary>
    Private Shared Sub Choose(ByVal Menu As ToolStripDropDownItem, ByVal Item As ToolStripItem)
        ' The drop-down is opened before the click, so its opening handler has picked the project
        ' by the time the item acts.
        Menu.ShowDropDown()
        Item.PerformClick()
    End Sub

    Private Function SampleFile(ByVal Name As String) As String
        ' The sample project's files lie in the Sample subfolder of the copy.
        Return File.ReadAllText(Path.Combine(mFolder, "Sample", Name))
    End Function

    <Fact>
    Public Sub SelectingAndHidingSourceStringsRewritesTheCode()
        Dim Ctl = OpenProject()
        ' The row is looked up anew on each call rather than kept, since a rewrite can rescan the
        ' file and replace its rows; Single fails unless exactly one translatable row has the
        ' text.
        Dim Row = Function(Text As String) AllRows(Ctl.tgvSource.Nodes).Single(Function(r) r.OriginalText = Text AndAlso IsTranslatable(r.NodeType))

        ' Selecting a string for localization turns the literal into ml_string(id, "text").
        Ctl.SelectOrDeselectSourceNodes(True, New List(Of clsLanguageGridRow) From {Row("Hello, ")}, False)
        ' The ID is read after selecting, once the row holds the ID its literal got.
        Dim Id As Integer = Row("Hello, ").StringId
        ' The rewritten call has no space after the comma: ml_string(id,"Hello, ").
        Assert.Contains("Return ml_string(" & Id & ",""Hello, "") & name & ""!""", SampleFile("Messages.vb"))

        ' The two ways of hiding: the literal in double brackets, the line with the MLHIDE comment. The
        ' first change moved the "!" literal, so its file is scanned again; its file row stays one row.
        Ctl.ShowOrHideSourceNodes(True, New List(Of clsLanguageGridRow) From {Row("!")}, False, enumHideInSourceCode.HideWithDoubleBrackets)
        Ctl.ShowOrHideSourceNodes(True, New List(Of clsLanguageGridRow) From {Row("Hello, whoever you are!")}, False, enumHideInSourceCode.HideLineWithComment)
        Dim Code = SampleFile("Messages.vb")
        Assert.Contains("& name & ((""!""))", Code)
        ' As a regular expression " +" means one or more spaces, so any run of spaces may separate
        ' the literal from 'MLHIDE.
        Assert.Matches("Return ""Hello, whoever you are!"" +'MLHIDE", Code)
        ' Nodes(0) is the project row; among its children Messages.vb appears once, though the
        ' file was scanned again.
        Assert.Single(Ctl.tgvSource.Nodes(0).Nodes.Cast(Of clsLanguageGridRow)().Where(Function(r) r.Name = "Messages.vb"))

        ' A string hidden by brackets counts as hidden: "hide all non-selected" leaves its line alone, and "show
        ' everywhere" finds it. Deselecting writes the literal back; showing removes the marks.
        Dim NonHidden As New List(Of clsLanguageGridRow), Hidden As New List(Of clsLanguageGridRow)
        GetNonHiddenNonEnabledNodes(Ctl.tgvSource.Nodes, NonHidden)
        ' "Greeting" is the only row left: "Hello, " is selected, and "!" and "Hello, whoever you
        ' are!" are hidden.
        Assert.Equal({"Greeting"}, NonHidden.Select(Function(r) r.OriginalText).ToArray())
        ' Both hidden rows go into one list, so a single call shows them together.
        GetHiddenWithTextNodes(Ctl.tgvSource.Nodes, Hidden, "!")
        GetHiddenWithTextNodes(Ctl.tgvSource.Nodes, Hidden, "Hello, whoever you are!")
        Ctl.SelectOrDeselectSourceNodes(False, New List(Of clsLanguageGridRow) From {Row("Hello, ")}, False)
        ' Showing both with HideLineWithComment takes off the double brackets of "!" as well as
        ' the comment line, as the comparison that follows proves.
        Ctl.ShowOrHideSourceNodes(False, Hidden, False, enumHideInSourceCode.HideLineWithComment)
        ' The expected text is the untouched sample in the source tree, five folders up from the
        ' test's output folder; after all changes are undone the copy must match it character for
        ' character.
        Assert.Equal(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/VisualStudio/sample/Sample/Messages.vb")), SampleFile("Messages.vb"))

        ' The hide-hidden button toggles whether hidden rows are shown.
        Dim Before = AddInSettings.ShowHiddenProperties
        ' Clicking twice puts the shared setting back where it was for the other tests.
        Ctl.tsbHideHidden.PerformClick()
        Assert.NotEqual(Before, AddInSettings.ShowHiddenProperties)
        Ctl.tsbHideHidden.PerformClick()
        Assert.Equal(Before, AddInSettings.ShowHiddenProperties)
    End Sub

    <Fact>
    Public Sub RuntimeLanguageSwitchingAddsUpdateControlsAndTheHandlersToTheForm()
        Dim Ctl = OpenProject()
        ' -1 tells that the dialog never came up.
        Dim Listed As Integer = -1
        ' The answerer is replaced for this test only; xUnit makes a new instance of the class for
        ' each test, so the next test starts with Accept again.
        mAnswerDialog = Function(f)
                            Dim Dlg = TryCast(f, frmLanguageSwitching)
                            If Dlg Is Nothing Then Return Accept(f)
                            ' The number of components the dialog lists is taken before any button
                            ' is clicked.
                            Listed = Dlg.dgvComponents.Rows.Count
                            Dlg.btAll.PerformClick()
                            Dlg.btAdd.PerformClick()
                            ' After Add the dialog is closed here; any other dialog shown
                            ' meanwhile is accepted as Enter would.
                            Dlg.Close()
                            Return True
                        End Function
        Choose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiSupportForRuntimeLanguageSwitching)

        ' Form1 is the only component listed.
        Assert.Equal(1, Listed)
        Dim Code = SampleFile("Form1.vb")
        Assert.Contains("Sub ml_UpdateControls()", Code)
        ' Both patterns allow any expression between the keyword and LanguageChanged.
        Assert.Matches("AddHandler .*LanguageChanged", Code)
        Assert.Matches("RemoveHandler .*LanguageChanged", Code)
        ' The rewritten form still parses without a single diagnostic.
        Assert.Empty(VisualBasicSyntaxTree.ParseText(Code).GetDiagnostics())
        ' The MlRuntime those handlers use comes in as the solution's MLRuntime project, referenced by the sample.
        Assert.Contains("<ProjectReference Include=""..\MLRuntime\MLRuntime.vbproj"" />", SampleFile("Sample.vbproj"))
        ' The solution file lists MLRuntime with its project path, and the next check finds its
        ' source file in the copy.
        Assert.Contains("""MLRuntime"", ""MLRuntime\MLRuntime.vbproj""", File.ReadAllText(Path.Combine(mFolder, "Sample.sln")))
        Assert.True(File.Exists(Path.Combine(mFolder, "MLRuntime", "MLRuntime.vb")))
    End Sub

    <Fact>
    Public Sub AlternativeSupportAndTheLanguageSelectionFormAreAddedToTheProject()
        Dim Ctl = OpenProject()
        Dim Localizable As String = Nothing
        mAnswerDialog = Function(f)
                            Dim Alt = TryCast(f, frmAlternativeRuntimeSupport)
                            Dim Sel = TryCast(f, frmAddLanguageSelect2)
                            If Alt IsNot Nothing Then
                                Alt.btAll.PerformClick()
                                Alt.btAdd.PerformClick()
                                ' The first row's LocalizableFalseText is read after Add, while
                                ' the dialog is still open.
                                Localizable = DirectCast(Alt.dgvComponents.Rows(0).DataBoundItem, clsAltSupportCompListItem).LocalizableFalseText
                                Alt.Close()
                            ElseIf Sel IsNot Nothing Then
                                Sel.btDoIt.PerformClick()
                                Sel.Close()
                            Else
                                Accept(f)
                            End If
                            Return True
                        End Function

        ' A project with alternative support stores its texts through ml_UpdateControls, called from the constructor.
        ActiveProjects(0).AlternativeSupport = True
        Choose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiStoreResourcesCurrentProject)
        Assert.Equal("Not localizable", Localizable)
        Dim Code = SampleFile("Form1.vb")
        Assert.Contains("Sub ml_UpdateControls()", Code)
        ' \s+ allows only whitespace between the two calls, so ml_UpdateControls() must directly
        ' follow InitializeComponent().
        Assert.Matches("InitializeComponent\(\)\s+ml_UpdateControls\(\)", Code)

        ' The language selection form is added with a Sub Main that shows it and then the old start-up form.
        Choose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiAddLanguageSelectionFormOrControl)
        Dim Main = SampleFile("modMain.vb")
        ' [\s\S]* spans line breaks, requiring only that the selection form is created somewhere
        ' before Application.Run starts Form1.
        Assert.Matches("New SelectLanguage[\s\S]*Application.Run\(New Form1\(\)\)", Main)
        Dim Project = SampleFile("Sample.vbproj")
        Assert.Contains("<Compile Include=""SelectLanguage.vb"" />", Project)
        ' The project's start-up object is left empty.
        Assert.Contains("<StartupObject></StartupObject>", Project)
        ' All three touched files must parse without diagnostics.
        For Each Name In {"modMain.vb", "SelectLanguage.vb", "Form1.vb"}
            Assert.Empty(VisualBasicSyntaxTree.ParseText(SampleFile(Name)).GetDiagnostics())
        Next
    End Sub

    <Fact>
    Public Sub FilterRemoveUnusedIdsAndRemoveSupportWorkOnTheFiles()
        Dim Ctl = OpenProject()
        ' The answerer reads Pattern and Action only when a dialog shows, so changing them before
        ' the second click changes its answer.
        Dim Pattern As String = "^Hello", Action As String = "rbSelect", Unused As Integer = -1
        mAnswerDialog = Function(f)
                            Dim Filter = TryCast(f, frmHideByRegEx), Confirm = TryCast(f, frmConfirmAction), Ids = TryCast(f, frmUnusedStringIDs)
                            If Filter IsNot Nothing Then
                                Filter.cboPattern.Text = Pattern
                                ' Controls.Find searches nested containers too; the radio button
                                ' named by Action is checked.
                                DirectCast(Filter.Controls.Find(Action, True)(0), RadioButton).Checked = True
                                Filter.rbStringOnly.Checked = True
                                Filter.cbCaseSensitive.Checked = False
                                Filter.btOK.PerformClick()
                            ElseIf Confirm IsNot Nothing Then
                                ' Yes to all answers every confirmation of the run at once.
                                Confirm.btYesToAll.PerformClick()
                            ElseIf TypeOf f Is frmRemoveSupportAllProjects Then
                                DirectCast(f, frmRemoveSupportAllProjects).btOK.PerformClick()
                            ElseIf Ids IsNot Nothing Then
                                ' The number of unused IDs listed is taken before all are selected
                                ' and deleted.
                                Unused = Ids.dgvStrings.RowCount
                                Ids.btAll.PerformClick()
                                Ids.btDelete.PerformClick()
                                Ids.Close()
                            Else
                                Accept(f)
                            End If
                            Return True
                        End Function

        ' The regular-expression filter selects every string it matches (each confirmed), then deselects one.
        Ctl.tsmiFilterUsingRegularExpressions.PerformClick()
        ' "^Hello" matches "Hello, " and "Hello, whoever you are!" but neither "!" nor "Greeting",
        ' so both literals become ml_string calls, found in this order in the file.
        Assert.Matches("ml_string\(\d+,""Hello, whoever you are!""\)[\s\S]*ml_string\(\d+,""Hello, ""\)", SampleFile("Messages.vb"))
        ' "^Hello, $" matches only "Hello, ", so the second run deselects just that string.
        Pattern = "^Hello, $"
        Action = "rbDeselect"
        Ctl.tsmiFilterUsingRegularExpressions.PerformClick()
        Assert.Contains("Return ""Hello, "" & name & ""!""", SampleFile("Messages.vb"))

        ' The deselected string's ID is no longer used anywhere and is removed.
        Choose(Ctl.tsbToolsMenu, Ctl.tsmiRemoveUnusedStringIDsCurrentProject)
        ' One unused ID: the one "Hello, " had.
        Assert.Equal(1, Unused)
        ' The project's XML file no longer holds "Hello, " as an element's whole text.
        Assert.DoesNotContain(">Hello, <", File.ReadAllText(Path.Combine(mFolder, "Sample", "Sample_ml.xml")))

        ' Removing Multi-Language support takes the ml_string calls and the module out of the project.
        Choose(Ctl.tsbToolsMenu, Ctl.tsmiRemoveSupportCurrentProject)
        Assert.DoesNotContain("ml_string", SampleFile("Messages.vb"))
        ' The module file is deleted and its entry is gone from the project file.
        Assert.False(File.Exists(Path.Combine(mFolder, "Sample", "MlString.vb")))
        Assert.DoesNotContain("MlString.vb", SampleFile("Sample.vbproj"))
    End Sub

    <Fact>
    Public Sub MergingDuplicateTranslationsMovesTheSourceToTheKeptStringId()
        ' A second literal that differs from the button's "Close" only in case.
        Dim Messages = Path.Combine(mFolder, "Sample", "Messages.vb")
        ' A function returning "close" is put before End Module, giving the file a second literal
        ' that differs only in case.
        File.WriteAllText(Messages, File.ReadAllText(Messages).Replace("End Module", "    Function Quit() As String" & vbCrLf & "        Return ""close""" & vbCrLf & "    End Function" & vbCrLf & "End Module"))
        Dim Ctl = OpenProject()
        Dim Quit = AllRows(Ctl.tgvSource.Nodes).Single(Function(r) r.OriginalText = "close")
        Ctl.SelectOrDeselectSourceNodes(True, New List(Of clsLanguageGridRow) From {Quit}, False)
        Assert.Matches("Return ml_string\(\d+,""close""\)", SampleFile("Messages.vb"))

        ' In the merge dialog the button's ID is chosen as the target and the new one is merged into it.
        mAnswerDialog = Function(f)
                            Dim Dlg = TryCast(f, frmMergeDuplicateStringIDs2)
                            If Dlg Is Nothing Then Return Accept(f)
                            ' The dialog must show exactly one group; its "Close" item becomes the
                            ' target and every other item is to be removed.
                            For Each Item As clsMergeItem In Assert.Single(Dlg.tgvMerge.Nodes).Nodes
                                Item.NodeType = If(Item.OriginalText = "Close", clsMergeItem.MergeItemType.mitTarget, clsMergeItem.MergeItemType.mitToBeRemoved)
                            Next
                            Dlg.btMerge.PerformClick()
                            Return True
                        End Function
        Choose(Ctl.tsbToolsMenu, Ctl.tsmiMergeDuplicateStringIDs)
        ' The kept ID is the button's, read from the controls grid.
        Dim CloseId = AllRows(Ctl.tgvControls.Nodes).Single(Function(r) r.OriginalText = "Close").StringId
        ' The literal now uses the kept ID together with that ID's text, "Close" with a capital C.
        Assert.Contains("Return ml_string(" & CloseId & ",""Close"")", SampleFile("Messages.vb"))
    End Sub

    <Fact>
    Public Sub FeedbackWithTheLogFileIsWrittenAsAMailMessage()
        Dim Ctl = OpenProject()
        Dim Mail = Path.Combine(mFolder, "mail")
        ' The variable points the mail output at a folder in the copy; Finally clears it again so
        ' later tests write no mail there.
        Environment.SetEnvironmentVariable("MULTILANG_MAIL_DIR", Mail)
        Try
            Choose(Ctl.tsbHelpMenu, Ctl.tsmiSendFeedbackWithLogFile)
        Finally
            Environment.SetEnvironmentVariable("MULTILANG_MAIL_DIR", Nothing)
        End Try
        ' Exactly one .eml file is written.
        Dim Message = File.ReadAllText(Assert.Single(Directory.GetFiles(Mail, "*.eml")))
        Assert.Contains("To: support@addin-vendor.example", Message)
        ' The log travels with the message as a part named MultiLang.log.
        Assert.Contains("filename=MultiLang.log", Message)
    End Sub

    <Fact>
    Public Sub ImportingAnExistingLocalizationTurnsResourceLookupsIntoMlString()
        ' The sample localized the usual way: a Strings.resx with its German file, read through the resource manager.
        Dim Folder = Path.Combine(mFolder, "Sample")
        For Each Culture In {"", ".de"}
            ' The empty suffix writes the neutral Strings.resx with "Goodbye", ".de" writes
            ' Strings.de.resx with "Auf Wiedersehen"; each file is written when its writer is
            ' disposed.
            Using w As New Resources.ResXResourceWriter(Path.Combine(Folder, "Strings" & Culture & ".resx"))
                w.AddResource("Bye", If(Culture = "", "Goodbye", "Auf Wiedersehen"))
            End Using
        Next
        Dim Messages = Path.Combine(Folder, "Messages.vb")
        ' The new function reads "Bye" through Resources.GetString, the call the import is to
        ' rewrite.
        File.WriteAllText(Messages, File.ReadAllText(Messages).Replace("End Module", "    Function Bye() As String" & vbCrLf & "        Return Resources.GetString(""Bye"")" & vbCrLf & "    End Function" & vbCrLf & "End Module"))
        Dim Ctl = OpenProject()
        For Each Name In {"Strings.resx", "Strings.de.resx"}
            ' The two files join the project after it was opened, through the project's item
            ' collection.
            ActiveProjects(0).Project.ProjectItems.AddFromFile(Path.Combine(Folder, Name))
        Next

        Dim Found As Integer = -1
        mAnswerDialog = Function(f)
                            Dim Dlg = TryCast(f, frmImportLocalization)
                            If Dlg Is Nothing Then Return Accept(f)
                            ' The named group param captures the key: for
                            ' Resources.GetString("Bye") it yields Bye.
                            Dlg.cboRegEx.Text = "Resources\.GetString\(""(?<param>\w+)""\)"
                            ' The neutral file supplies the texts, and the German file supplies
                            ' the translation stored below.
                            Dlg.cboResourceFile.SelectedItem = Dlg.cboResourceFile.Items.Cast(Of EnvDTE.ProjectItem)().Single(Function(p) p.Name = "Strings.resx")
                            Dlg.btSearch.PerformClick()
                            ' One match is found, the call in Bye.
                            Found = Dlg.dgResults.RowCount
                            Dlg.btImport.PerformClick()
                            Return True
                        End Function
        Choose(Ctl.tsbToolsMenu, Ctl.tsmiImportExistingLocalization)
        Assert.Equal(1, Found)
        Dim Id = AllRows(Ctl.tgvSource.Nodes).Single(Function(r) r.OriginalText = "Goodbye").StringId
        Assert.Contains("Return ml_string(" & Id & ",""Goodbye"")", SampleFile("Messages.vb"))
        ' The German text of the .de file is stored under language "de".
        Assert.Equal("Auf Wiedersehen", ActiveProjects(0).TranslationStore.TranslationForIDAndLang(Id, "de").Text)
    End Sub

    <Fact>
    Public Sub TheCleanupWizardRemovesAComponentThatLeftTheProject()
        Dim Ctl = OpenProject()
        Dim Project = ActiveProjects(0)
        ' Form1.vb is in the project's component list when its item leaves the project, so the
        ' list holds a component the project no longer has.
        Assert.Contains("Form1.vb", Project.ProjectInfo.Components)
        Project.Project.ProjectItems.Item("Form1.vb").Remove()

        Dim Missing As Integer = -1
        mAnswerDialog = Function(f)
                            Dim Wizard = TryCast(f, frmCleanup)
                            If Wizard Is Nothing Then Return Accept(f)
                            ' The wizard's buttons sit two levels below Wiz; First fails if no
                            ' button has the text.
                            Dim WizardButton = Function(Text As String) Wizard.Wiz.Controls.Cast(Of Control)().SelectMany(Function(c) c.Controls.Cast(Of Control)()).OfType(Of Button)().First(Function(b) b.Text = Text)
                            WizardButton("Next >").PerformClick()
                            ' After "Next >" the grid of missing components is read; it must hold
                            ' Form1.vb alone.
                            Missing = Wizard.dgvMissingComponents.RowCount
                            Wizard.btRemoveComponent.PerformClick()
                            ' Cancel leaves the wizard; the removal already done stays, as the
                            ' last assert shows.
                            WizardButton("Cancel").PerformClick()
                            Return True
                        End Function
        Choose(Ctl.tsbToolsMenu, Ctl.tsmiCleanUpProjectDatabase)
        Assert.Equal(1, Missing)
        Assert.DoesNotContain("Form1.vb", Project.ProjectInfo.Components)
    End Sub

    <Fact>
    Public Sub UpdateSupportedCulturesRewritesTheListInMlString()
        Dim Ctl = OpenProject()
        Dim MlString = Path.Combine(mFolder, "Sample", "MlString.vb")
        Dim Generated = File.ReadAllText(MlString)
        ' "xx" is put in front of the list, so { "en... becomes { "xx", "en...; updating must give
        ' back exactly the generated text.
        File.WriteAllText(MlString, Generated.Replace("SupportedCultures() As String = { ""en", "SupportedCultures() As String = { ""xx"", ""en"))
        Choose(Ctl.tsbToolsMenu, Ctl.tsmiUpdateSupportedCultures)
        Assert.Equal(Generated, File.ReadAllText(MlString))
    End Sub

    <Fact>
    Public Sub WithNoProjectEachToolbarMenuIsDisabledOrOpens()
        ' No project is chosen here: the tool window is shown but its combo box is left alone.
        Assert.Null(mSession.LoadPackage())
        mSession.PackageCommands()(0).Invoke()
        Dim Ctl = Assert.IsType(Of ctlToolWindow)(Assert.Single(mSession.ShownToolWindows).Window)
        ' Only enabled menus are opened, each closed again before the next one.
        For Each Menu In Ctl.tsMain.Items.OfType(Of ToolStripDropDownItem)().Where(Function(m) m.Enabled)
            Menu.ShowDropDown()
            Menu.HideDropDown()
        Next
        ' No error window came up while the menus opened.
        Assert.Equal(0, mErrors)
    End Sub

    <Fact>
    Public Sub AComponentIgnoredBeforeARescanIsHandledAgain()
        Dim Ctl = OpenProject()
        ' Control+Shift+Space on the form's row ignores it, and on its row after the rescan handles it again.
        Dim Toggle = Sub()
                         ' Form1's row is found anew on each call, since the rescan between the
                         ' two toggles rebuilds the rows.
                         Dim Form1 = AllRows(Ctl.tgvControls.Nodes).Single(Function(r) r.Name = "Form1.vb")
                         ' VirtualIndex is the node's grid row; a cell in column 1 becomes
                         ' current, so the key acts on that row.
                         Ctl.tgvControls.CurrentCell = Ctl.tgvControls.Rows(Form1.VirtualIndex).Cells(1)
                         ' OnKeyDown is protected, so it is called through reflection to deliver
                         ' the key to the grid without focus or a real keyboard.
                         GetType(DataGridView).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(
                             Ctl.tgvControls, {New KeyEventArgs(Keys.Space Or Keys.Control Or Keys.Shift)})
                     End Sub
        Toggle()
        Assert.True(ActiveProjects(0).ProjectInfo.IsIgnoredModule("Form1.vb"))
        Choose(Ctl.tsbRefreshMenu, Ctl.tsmiRescanControlsCurrentProject)
        ' With Form1 ignored, the rescan leaves out its control text "Say hello".
        Assert.DoesNotContain("Say hello", AllRows(Ctl.tgvControls.Nodes).Select(Function(r) r.OriginalText))
        Toggle()
        ' Handling it again brings the text back without another rescan.
        Assert.Contains("Say hello", AllRows(Ctl.tgvControls.Nodes).Select(Function(r) r.OriginalText))
        Assert.Equal(0, mErrors)
    End Sub

    <Fact>
    Public Sub SwitchingToNamedResourcesAndBackRewritesTheStrings()
        Dim Ctl = OpenProject()
        Dim Hello = AllRows(Ctl.tgvSource.Nodes).Single(Function(r) r.OriginalText = "Hello, " AndAlso IsTranslatable(r.NodeType))
        Ctl.SelectOrDeselectSourceNodes(True, New List(Of clsLanguageGridRow) From {Hello}, False)
        Dim Id As Integer = Hello.StringId
        ' The project properties are changed and the question whether to convert the strings is answered Yes.
        Dim Mode As Func(Of frmProjectProperties, RadioButton) = Function(d) d.rbNamedResources
        mAnswerDialog = Function(f)
                            Dim Props = TryCast(f, frmProjectProperties)
                            If Props Is Nothing Then Return Accept(f)
                            Mode(Props).Checked = True
                            Props.btOK.PerformClick()
                            Return True
                        End Function
        Ctl.tsbProjectProperties.PerformClick()
        ' With named resources the literal becomes My.Resources.Hello, and My
        ' Project\MultiLang.resx gets an entry named Hello.
        Assert.Contains("Return My.Resources.Hello & name", SampleFile("Messages.vb"))
        Assert.Contains("<data name=""Hello""", File.ReadAllText(Path.Combine(mFolder, "Sample", "My Project", "MultiLang.resx")))

        Mode = Function(d) d.rbMlString
        Ctl.tsbProjectProperties.PerformClick()
        ' Switching back gives the literal the same ID it had before.
        Assert.Contains("Return ml_string(" & Id & ",""Hello, "") & name", SampleFile("Messages.vb"))
    End Sub

    Public Overrides Sub Dispose()
        ' The timer is released first, so no tick answers a dialog while the base fixture cleans
        ' up.
        mAnswer.Dispose()
        MyBase.Dispose()
    End Sub
End Class
