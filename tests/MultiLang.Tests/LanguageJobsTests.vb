Imports System.IO
Imports System.Resources
Imports System.Windows.Forms
Imports TreeGridViewVirtual

''' <summary>
''' The language jobs of the tool window on a copy of the sample, through VsHost's main window: a
''' language is added (frmAddLanguage), a translation typed into its cell, and the resources stored
''' (frmExportToResX) into the form's and MultiLang's .resx files per language.
''' </summary>
Public Class LanguageJobsTests
    Implements IDisposable

    Private ReadOnly mFolder As String = Path.Combine(Path.GetTempPath(), "LanguageJobsTests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly mSession As VsHost.HostSession

    Public Sub New()
        Dim Sample As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/VisualStudio/sample"))
        For Each f In Directory.GetFiles(Sample, "*", SearchOption.AllDirectories)
            Dim Target = Path.Combine(mFolder, f.Substring(Sample.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(Target))
            File.Copy(f, Target)
        Next
        mSession = New VsHost.HostSession(Path.Combine(mFolder, "Sample.sln"))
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

    ''' <summary>Opens a toolbar menu (its DropDownOpening sets the project it acts on) and clicks one of its items.</summary>
    Private Shared Sub Choose(ByVal Menu As ToolStripDropDownItem, ByVal Item As ToolStripItem)
        Menu.ShowDropDown()
        Item.PerformClick()
        Menu.HideDropDown()
    End Sub

    <Fact>
    Public Sub AnAddedLanguageGetsItsTypedTranslationIntoTheResxFilesOfTheProject()
        ' The user picks German in frmAddLanguage; every other question is accepted as Enter would.
        Using Answerer As New Timer With {.Interval = 200}, Main As New VsHost.MainForm(mSession)
            AddHandler Answerer.Tick, Sub()
                                          For Each Dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible).ToList()
                                              Dim AddLanguage = TryCast(Dialog, frmAddLanguage)
                                              If AddLanguage IsNot Nothing Then
                                                  AddLanguage.LocaleList.SelectedIetfTag = "de"
                                                  AddLanguage.BeginInvoke(New Action(AddressOf AddLanguage.cmdOK.PerformClick))
                                              ElseIf Dialog.AcceptButton IsNot Nothing Then
                                                  Dialog.AcceptButton.PerformClick()
                                              Else
                                                  Dialog.DialogResult = DialogResult.OK
                                              End If
                                          Next
                                      End Sub
            Answerer.Start()
            Main.Show()
            Main.mnuToolsMultiLanguage.PerformClick()
            Dim Ctl As ctlToolWindow = Assert.IsType(Of ctlToolWindow)(Assert.Single(mSession.ShownToolWindows).Window)
            Dim Project As clsProject = Assert.Single(Ctl.cboProjects.Items.OfType(Of clsProject)())
            Ctl.cboProjects.SelectedItem = Project

            Ctl.tsbAddLanguage.PerformClick()
            Assert.True(Project.Languages.ExistsByIetfTag("de"))
            Dim German As clsDgvLanguageTextColumn = Assert.Single(Ctl.tgvControls.Columns.OfType(Of clsDgvLanguageTextColumn)().Where(Function(c) c.LanguageIetfTag = "de"))

            ' Nothing is translated yet: the German MultiLang file is written all the same, empty.
            Choose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiStoreResourcesCurrentProject)
            Dim MultiLangDe As String = Path.Combine(mFolder, "Sample", "MultiLang.de.resx")
            Assert.Empty(ReadResx(MultiLangDe))

            ' The form's caption is translated in its German cell.
            Dim Caption As clsLanguageGridRow = FindRow(Ctl.tgvControls.Nodes, "Greeting")
            Caption.ExpandParent()
            Ctl.tgvControls.CurrentCell = Ctl.tgvControls.Rows(Caption.VirtualIndex).Cells(German.Index)
            Assert.True(Ctl.tgvControls.BeginEdit(True))
            Ctl.tgvControls.EditingControl.Text = "Begrüßung"
            Assert.True(Ctl.tgvControls.EndEdit())
            Assert.Equal("Begrüßung", Project.TranslationStore.TranslationForIDAndLang(Caption.StringId, "de").Text)

            Choose(Ctl.tsbRuntimeSupportMenu, Ctl.tsmiStoreResourcesCurrentProject)
            Assert.Equal("Begrüßung", ReadResx(Path.Combine(mFolder, "Sample", "Form1.de.resx"))("$this.Text"))
            Assert.Equal("Begrüßung", ReadResx(MultiLangDe)("_" & Caption.StringId))
            Dim ProjectFile As String = File.ReadAllText(Path.Combine(mFolder, "Sample", "Sample.vbproj"))
            Assert.Contains("<EmbeddedResource Include=""MultiLang.de.resx"" />", ProjectFile)
            Assert.Contains("<EmbeddedResource Include=""Form1.de.resx"">", ProjectFile)
            Main.Close()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mSession.Dispose()
        Directory.Delete(mFolder, True)
    End Sub
End Class
