Imports MultiLang

''' <summary>
''' clsRcFile reads the string tables of an .rc file, one per language, into the project's store,
''' and its dialogs into the controls tree.
''' </summary>
Public Class RcFileTests

    <Fact>
    Public Sub StringTablesOfAllLanguagesAreImported()
        ' Two language blocks: the English string table holds ID 101 and ID 0x66, whose string
        ' sits on the next line, and the German one only 101. In .rc text a quote inside a string
        ' is doubled, so the file reads "Say ""Hello""" and that comes back as Say "Hello".
        Dim rc As String =
            "LANGUAGE LANG_ENGLISH, SUBLANG_ENGLISH_US" & vbCrLf &
            "STRINGTABLE" & vbCrLf &
            "BEGIN" & vbCrLf &
            "    101     ""Say """"Hello""""""" & vbCrLf &
            "    0x66" & vbCrLf &
            "            ""Tab\tText""" & vbCrLf &
            "END" & vbCrLf &
            "IDD_ABOUT DIALOGEX 0, 0, 170, 62" & vbCrLf &
            "BEGIN" & vbCrLf &
            "    LTEXT ""Version 1"",IDC_STATIC,42,14,114,8" & vbCrLf &
            "END" & vbCrLf &
            "LANGUAGE LANG_GERMAN, SUBLANG_GERMAN" & vbCrLf &
            "STRINGTABLE" & vbCrLf &
            "BEGIN" & vbCrLf &
            "    101     ""Sag """"Hallo""""""" & vbCrLf &
            "END" & vbCrLf
        ' App.rc is put into the project as a None item.
        Using sln As New CoreTestSolution(New Dictionary(Of String, String) From {{"App.rc", rc}}, "<None Include=""App.rc"" />")
            sln.OpenStore()
            modGlobal.spProgressGlobal = New SmoothProgress()
            sln.MLProject.InitialiseFormsAndControls()
            sln.MLProject.RootNodeControls = New clsLanguageGridRow(enumNodeType.ntProject, sln.MLProject, "App", "App", Nothing, Nothing)
            ' The .rc file's full path lies in the App subfolder of the solution folder.
            Dim rcFile As New clsRcFile(sln.MLProject, IO.Path.Combine(sln.Folder, "App", "App.rc"), New clsFile(sln.MLProject, sln.Item("App.rc")))
            Dim added As Boolean = False
            ' The import fills added, asserted True below, and brings in de-DE as a project
            ' language.
            rcFile.ImportRcFileStrings(added)

            Dim store As ITranslationStore = sln.MLProject.TranslationStore
            Assert.Equal("Say ""Hello""", store.TranslationForIDAndLang(101, "en-US").Text)
            ' 0x66 is read as the hexadecimal ID 102, and the \t escape becomes a real tab.
            Assert.Equal("Tab" & vbTab & "Text", store.TranslationForIDAndLang(102, "en-US").Text)
            Assert.Equal("Sag ""Hallo""", store.TranslationForIDAndLang(101, "de-DE").Text)
            Assert.Equal(ITranslation.enumTranslationStatus.tsImportedLocalization, store.TranslationForIDAndLang(101, "de-DE").Status)
            Assert.True(added)
            Assert.NotNull(sln.MLProject.Languages.GetByIetfTag("de-DE"))
            ' The dialog's text is no string table entry.
            Assert.Equal(2, store.TranslationsForLang("en-US", ITranslationStore.SortTranslations.stNone).Count)
            ' MinStringID is the lowest ID imported: 101 of 101 and 102.
            Assert.Equal(101, rcFile.MinStringID)

            ' The dialog becomes a component with its control's text.
            rcFile.ScanSingleRcFileEx()
            Dim dialog As clsLanguageGridRow = sln.MLProject.RootNodeControls.Nodes.Cast(Of clsLanguageGridRow)().Single(Function(n) n.Name = "IDD_ABOUT")
            Dim texts = dialog.Nodes.Cast(Of clsLanguageGridRow)().Select(Function(n) n.OriginalText).ToList()
            Assert.Contains("Version 1", texts)
        End Using
    End Sub
End Class
