Imports System.Globalization
Imports System.IO
Imports Wintellect.PowerCollections

''' <summary>
''' The project translation stores and the global translation database, used as the program uses
''' them: through ITranslationStore, IProjectInfo and IGlobalDatabase, on files in a temp folder.
''' </summary>
Public Class DataStoreTests
    Implements IDisposable

    ''' <summary>
    ''' The folder name uses a Guid in "N" format, which is 32 hex digits without hyphens. Since
    ''' xUnit makes one instance per test, every test gets its own empty folder.
    ''' </summary>
    Private ReadOnly mDir As String = Path.Combine(Path.GetTempPath(), "MultiLangDataTests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(mDir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Only IOException is swallowed, so a file still held open does not fail the test at
            ' cleanup. Other exceptions, such as UnauthorizedAccessException, still propagate.
            Directory.Delete(mDir, True)
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>Opens a project store the way clsProject does: project info first, then translations.</summary>
    Private Shared Function OpenStore(Store As IProjectInfo, FileName As String) As ITranslationStore
        ' Project info is initialised first, then the same object is cast to ITranslationStore and
        ' initialised again on the same file. CType throws InvalidCastException if the object does
        ' not implement both interfaces. BulkUpdate is set only after both inits have succeeded.
        Assert.True(Store.InitForProject(Nothing, Nothing, False, FileName))
        Dim Ts As ITranslationStore = CType(Store, ITranslationStore)
        Assert.True(Ts.InitForProject(Nothing, Nothing, False, FileName))
        Store.BulkUpdate = False
        Return Ts
    End Function

    ''' <summary>
    ''' This wraps AddTranslation's out parameters: the add status is returned and OldText is handed
    ''' back through ByRef. The previous status is read but dropped.
    ''' </summary>
    Private Shared Function Add(Ts As ITranslationStore, Id As Integer, Tag As String, Text As String, Status As ITranslation.enumTranslationStatus, ByRef OldText As String) As ITranslationStore.AddTranslationStatus
        Dim Result As ITranslationStore.AddTranslationStatus
        Dim OldStatus As ITranslation.enumTranslationStatus
        Ts.AddTranslation(Id, Tag, Text, Status, OldText, Result, OldStatus)
        Return Result
    End Function

    <Fact>
    Public Sub XmlProjectStore_KeepsLanguagesStringsTranslationsAndPropertiesAcrossReload()
        Dim FileName As String = Path.Combine(mDir, "App_ml.xml")
        ' Call New ... runs a method on a new object without naming it. Here it writes a fresh
        ' store's XML to the file so that OpenStore has a file to load.
        Call New MdbTranslationStore().WriteXml(FileName)
        Dim Store As New MdbTranslationStore()
        Dim Ts As ITranslationStore = OpenStore(Store, FileName)
        ' Info is the same object as Store, seen through IProjectInfo.
        Dim Info As IProjectInfo = Store

        Ts.AddLanguage("en-US", 1033, "English", 0)
        Ts.AddLanguage("de-DE", 1031, "German", 1)
        Dim Id As Integer = Ts.NewStringID("menu entry")
        Dim OldText As String = Nothing
        ' The sequence is: new English text, new German text, a changed German text ("offnen" to
        ' "öffnen", old text handed back), and the same German text again with another status. The
        ' reload later shows status tsEdited, so an identical text keeps its stored status rather
        ' than taking tsExcelImport.
        Assert.Equal(ITranslationStore.AddTranslationStatus.NewTranslation, Add(Ts, Id, "en-US", "Open file", ITranslation.enumTranslationStatus.tsOriginalText, OldText))
        Assert.Equal(ITranslationStore.AddTranslationStatus.NewTranslation, Add(Ts, Id, "de-DE", "Datei offnen", ITranslation.enumTranslationStatus.tsOnlineTranslation, OldText))
        Assert.Equal(ITranslationStore.AddTranslationStatus.ModifiedText, Add(Ts, Id, "de-DE", "Datei öffnen", ITranslation.enumTranslationStatus.tsEdited, OldText))
        Assert.Equal("Datei offnen", OldText)
        Assert.Equal(ITranslationStore.AddTranslationStatus.IdenticalText, Add(Ts, Id, "de-DE", "Datei öffnen", ITranslation.enumTranslationStatus.tsExcelImport, OldText))
        Info.AddProperty("Form1", "Button1.Text", Id, True, "", False)
        Info.SetStringAttribute("OriginalLanguage", "en-US")

        ' No save is called between the edits and this reload, so everything asserted below must
        ' already have been written to the file.
        Dim Reloaded As New MdbTranslationStore()
        Dim Ts2 As ITranslationStore = OpenStore(Reloaded, FileName)
        Dim Info2 As IProjectInfo = Reloaded
        Assert.Equal(Id, Ts2.FindExistingId("Open file", "en-US"))
        ' The lookup is case sensitive: "Open File" differs from the stored "Open file" and gives
        ' -1.
        Assert.Equal(-1, Ts2.FindExistingId("Open File", "en-US"))
        Dim German As ITranslation = Ts2.TranslationForIDAndLang(Id, "de-DE")
        Assert.Equal("Datei öffnen", German.Text)
        Assert.Equal(ITranslation.enumTranslationStatus.tsEdited, German.Status)
        Assert.Equal("menu entry", Ts2.GetStringID(Id).Comment)
        ' Two translations, one for en-US and one for de-DE.
        Assert.Equal(2, Ts2.CountForId(Id))
        Assert.Equal(Id, Info2.FindProperty("Form1", "Button1.Text").StringID)
        Assert.Equal("en-US", Info2.GetStringAttribute("OriginalLanguage"))
        ' IDs are handed out one after another, and the counter survives the reload: the next ID
        ' is Id + 1.
        Assert.Equal(Id + 1, Ts2.NewStringID(""))

        ' Removing a string ID removes its translations and unlinks the properties using it.
        Assert.True(Ts2.RemoveStringID(Ts2.GetStringID(Id)))
        Assert.Empty(Ts2.TranslationsForID(Id))
        ' The property is not deleted with the string; its StringID is set back to -1.
        Assert.Equal(-1, Info2.FindProperty("Form1", "Button1.Text").StringID)
    End Sub

    <Fact>
    Public Sub SolutionLevelPair_KeepsPropertyStringIdsThatLiveInTheTranslationFile()
        Dim InfoFile As String = Path.Combine(mDir, "App_mlp.xml")
        ' The pair splits the data: project info goes in the project's _mlp file and translations
        ' in a solution-wide _mlt file. Only the info file is written beforehand. The translation
        ' store is opened with True on the first init and with False on the reload.
        Dim TransFile As String = Path.Combine(mDir, "Solution_mlt.xml")
        Call New MdbTranslationStore().WriteXml(InfoFile)
        Dim Info As IProjectInfo = New PdbXml_ProjectInfo()
        Assert.True(Info.InitForProject(Nothing, Nothing, False, InfoFile))
        Info.BulkUpdate = False
        Dim Ts As ITranslationStore = New PdbXml_TranslationStore()
        Assert.True(Ts.InitForProject(Nothing, Nothing, True, TransFile))
        Dim Id As Integer = Ts.NewStringID("")
        Dim OldText As String = Nothing
        Add(Ts, Id, "en-US", "Cancel", ITranslation.enumTranslationStatus.tsOriginalText, OldText)
        Info.AddProperty("Form1", "btnCancel.Text", Id, True, "", False)

        Dim Info2 As IProjectInfo = New PdbXml_ProjectInfo()
        Info2.InitForProject(Nothing, Nothing, False, InfoFile)
        Dim Ts2 As ITranslationStore = New PdbXml_TranslationStore()
        Ts2.InitForProject(Nothing, Nothing, False, TransFile)
        ' The property in the info file keeps an ID that exists only in the translation file, and
        ' the reload of each file finds its half.
        Assert.Equal(Id, Info2.FindProperty("Form1", "btnCancel.Text").StringID)
        Assert.Equal("Cancel", Ts2.TranslationForIDAndLang(Id, "en-US").Text)
    End Sub

    <Fact>
    Public Sub ChangingTheStore_CopiesEverythingIntoAnSqlCompactProjectStore()
        Dim XmlFile As String = Path.Combine(mDir, "App_ml.xml")
        Call New MdbTranslationStore().WriteXml(XmlFile)
        Dim Source As New MdbTranslationStore()
        Dim Ts As ITranslationStore = OpenStore(Source, XmlFile)
        Ts.AddLanguage("en-US", 1033, "English", 0)
        Ts.AddLanguage("fr-FR", 1036, "French", 1)
        Dim Id As Integer = Ts.NewStringID("note")
        Dim OldText As String = Nothing
        Add(Ts, Id, "en-US", "Save", ITranslation.enumTranslationStatus.tsOriginalText, OldText)
        Add(Ts, Id, "fr-FR", "Enregistrer", ITranslation.enumTranslationStatus.tsGlobalDatabase, OldText)
        CType(Source, IProjectInfo).AddProperty("Form1", "btnSave.Text", Id, True, "", False)
        CType(Source, IProjectInfo).SetBooleanAttribute("Dirty", True)

        Dim SdfFile As String = Path.Combine(mDir, "App_ml.mlsdf")
        Dim Target As New PdbSqlCompact()
        ' The .mlsdf file does not exist before this line. OpenStore's asserts require that both
        ' inits succeed on it anyway.
        OpenStore(Target, SdfFile)
        ' The copy takes two calls, one per interface: translations through
        ' ITranslationStore.StoreContents, then properties and attributes through
        ' IProjectInfo.StoreContents.
        Ts.StoreContents(Target)
        CType(Source, IProjectInfo).StoreContents(Target)

        Dim Reopened As New PdbSqlCompact()
        Dim Ts2 As ITranslationStore = OpenStore(Reopened, SdfFile)
        Dim Info2 As IProjectInfo = Reopened
        Assert.Equal(Id, Ts2.FindExistingId("Save", "en-US"))
        ' The status, not just the text, survives the copy: tsGlobalDatabase stays
        ' tsGlobalDatabase.
        Assert.Equal(ITranslation.enumTranslationStatus.tsGlobalDatabase, Ts2.TranslationForIDAndLang(Id, "fr-FR").Status)
        Assert.Equal("note", Ts2.GetStringID(Id).Comment)
        Assert.Equal(Id, Info2.FindProperty("Form1", "btnSave.Text").StringID)
        Assert.True(Info2.GetBooleanAttribute("Dirty"))
    End Sub

    ''' <summary>
    ''' A project opened for the first time gets its store as the program makes it: clsProject's
    ''' OpenDataStore finds none, creates {Project}_ml.xml (the default storage) in the project's
    ''' folder, adds it to the project and opens it, without asking or warning the user.
    ''' </summary>
    <Fact>
    Public Sub OpeningAProject_CreatesItsXmlStoreInTheProject()
        ' The sample is found five folders up from the test's output directory and copied, so the
        ' test never changes the original.
        Dim Sample As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/VisualStudio/sample"))
        My.Computer.FileSystem.CopyDirectory(Sample, mDir)
        Dim Dialogs As New List(Of String)
        ' A Windows Forms Timer only ticks while the UI thread pumps messages, as a modal dialog's
        ' loop does. Any modal dialog shown during OpenDataStore is therefore recorded and closed
        ' instead of blocking the test forever.
        Dim Closer As New System.Windows.Forms.Timer With {.Interval = 500}
        AddHandler Closer.Tick, Sub()
                                    For Each F As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().ToList()
                                        If F.Modal Then
                                            Dialogs.Add(F.Text)
                                            F.Close()
                                        End If
                                    Next
                                End Sub
        Using Session As New VsHost.HostSession(Path.Combine(mDir, "Sample.sln"))
            Assert.Null(Session.LoadPackage())
            Session.PackageCommands()(0).Invoke()
            Dim Ctl As ctlToolWindow = CType(Session.ShownToolWindows(0).Window, ctlToolWindow)
            Dim Project As clsProject = Ctl.cboProjects.Items.OfType(Of clsProject)().First()
            ' The timer runs only around OpenDataStore, so only dialogs of that call are counted.
            Closer.Start()
            Dim Result As System.Windows.Forms.DialogResult = Project.OpenDataStore()
            Closer.Stop()
            Assert.Empty(Dialogs)
            Assert.Equal(System.Windows.Forms.DialogResult.OK, Result)
            Assert.IsType(Of MdbTranslationStore)(Project.TranslationStore)
            ' The store file is named after the project and sits in the project's folder, and the
            ' project file now refers to it.
            Assert.True(File.Exists(Path.Combine(mDir, "Sample", "Sample_ml.xml")))
            Assert.Contains("Sample_ml.xml", File.ReadAllText(Path.Combine(mDir, "Sample", "Sample.vbproj")))
        End Using
    End Sub

    ''' <summary>Saves a text in two languages and returns the string ID.</summary>
    Private Shared Function SaveTwoLanguages(Db As IGlobalDatabase, Original As String, Translation As String, ByRef En As IGdbLanguagesRow, ByRef De As IGdbLanguagesRow) As Integer
        En = Db.AddCultureInfoToGlobalDb(New CultureInfo("en-US"))
        De = Db.AddCultureInfoToGlobalDb(New CultureInfo("de-DE"))
        ' -1 for both IDs asks SaveString for a new string and a new text. SaveString fills them
        ' in by reference.
        Dim StringID As Integer = -1
        Dim TextID As Integer = -1
        Db.SaveString(StringID, TextID, En, Original)
        ' TextID is reset so the German text gets a text of its own instead of overwriting the
        ' English one. StringID is kept, so both texts belong to one string.
        TextID = -1
        Db.SaveString(StringID, TextID, De, Translation)
        Return StringID
    End Function

    <Fact>
    Public Sub SqliteGlobalDatabase_CreatedInAnEmptyFile_FindsTextsAndSimilarSentences()
        Dim FileName As String = Path.Combine(mDir, "GlobalTranslations.sqlite")
        ' A zero-byte file is given. Opening it must create the database in it, as the reopen
        ' below shows.
        File.WriteAllBytes(FileName, New Byte() {})
        Dim Db As IGlobalDatabase = New GdbSqlite()
        Db.Open(MakeSQLiteConnectionString(FileName))
        Assert.Equal(ConnectionState.Open, Db.State)
        Dim En As IGdbLanguagesRow = Nothing, De As IGdbLanguagesRow = Nothing
        Dim StringID As Integer = SaveTwoLanguages(Db, "&Open the selected file", "Die ausgewählte Datei öffnen", En, De)
        Db.Close()

        Db = New GdbSqlite()
        Db.Open(MakeSQLiteConnectionString(FileName))
        Assert.Equal(2, Db.Languages.Count)
        ' The search text has no "&", yet it finds "&Open the selected file". Texts are found by
        ' their form without the accelerator, and TextWithAccelerator gives the stored form back.
        Db.GeneralTexts_FillByNeutralIDAndText(En.NeutralID, "Open the selected file")
        Assert.Equal(1, Db.GeneralTexts.Count)
        Assert.Equal("&Open the selected file", Db.GeneralTexts(0).TextWithAccelerator)
        ' Moving the accelerator alone is a change that is saved.
        Dim TextID As Integer = Db.GeneralTexts(0).TextID
        ' Passing the existing TextID updates that text rather than adding one. That is why the
        ' search below still finds a single text, now "Op&en the selected file".
        Db.SaveString(StringID, TextID, En, "Op&en the selected file")
        Db.GeneralTexts_FillByNeutralIDAndText(En.NeutralID, "Open the selected file")
        Assert.Equal("Op&en the selected file", Db.GeneralTexts(0).TextWithAccelerator)
        Db.GeneralTexts_FillByStringIDAndLanguageID(StringID, De.LanguageID)
        Assert.Equal("Die ausgewählte Datei öffnen", Db.GeneralTexts(0).LanguageText)

        ' The translation memory: the words of a similar sentence lead to the stored translation.
        Db.Words_FillByNeutralIdAndWordList(En.NeutralID, New [Set](Of String)({"close", "the", "selected", "file"}))
        ' Of the four words, "close" is not in the stored sentence. "the", "selected" and "file"
        ' are, which gives three words.
        Assert.Equal(3, Db.Words.Count)
        Dim WordIds As New [Set](Of Integer)
        For i As Integer = 0 To Db.Words.Count - 1
            WordIds.Add(Db.Words(i).WordID)
        Next
        Db.TranslationMemory_FillByNeutralIDsAndWordList(En.NeutralID, De.NeutralID, WordIds)
        ' One row comes back per matched word, all from the same sentence. Row 0 leads to its
        ' German translation.
        Assert.Equal(3, Db.TranslationMemory.Count)
        Assert.Equal("Die ausgewählte Datei öffnen", Db.TranslationMemory(0).TargetText)
        ' Only one string was saved, so exactly its ID is in use.
        Assert.Equal(New List(Of Integer) From {StringID}, Db.GetUsedStringIDs())
        Db.Close()
    End Sub

    <Fact>
    Public Sub SqlCompactGlobalDatabase_CreatedInAnEmptyFile_FindsTexts()
        Dim FileName As String = Path.Combine(mDir, "GlobalTranslations.sdf")
        ' The same zero-byte start as the SQLite test, here for SQL Server Compact.
        File.WriteAllBytes(FileName, New Byte() {})
        Dim Db As IGlobalDatabase = New GdbSqlCompact()
        Db.Open(MakeSQLCompactConnectionString(FileName))
        Dim En As IGdbLanguagesRow = Nothing, De As IGdbLanguagesRow = Nothing
        Dim StringID As Integer = SaveTwoLanguages(Db, "Save changes", "Änderungen speichern", En, De)
        Db.GeneralTexts_FillByNeutralIDAndText(En.NeutralID, "Save changes")
        Assert.Equal(1, Db.GeneralTexts.Count)
        ' The text found by its neutral form belongs to the string that SaveTwoLanguages made.
        Assert.Equal(StringID, Db.GeneralTexts(0).StringID)
        Db.GeneralTexts_FillByStringIDAndLanguageID(StringID, De.LanguageID)
        Assert.Equal("Änderungen speichern", Db.GeneralTexts(0).LanguageText)
        Db.Close()
    End Sub

End Class
