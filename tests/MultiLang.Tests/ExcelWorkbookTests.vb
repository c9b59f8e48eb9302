Imports System.IO
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Wintellect.PowerCollections

''' <summary>
''' Excel Export and Import beyond one project's sheet: the multiple-project sheet of all active
''' projects, and the structured (3 worksheet) workbook made from the template that ships.
''' </summary>
Public Class ExcelWorkbookTests

    Private Shared ReadOnly Form1 As New Dictionary(Of String, String) From {{"Form1.vb", "Public Class Form1" & vbCrLf & "End Class" & vbCrLf}}

    ''' <summary>The translator's edit: the text goes into the column's cell of the row that holds the ID in column A (and the project's name, if given, in B).</summary>
    Private Shared Sub WriteCell(ByVal Sheet As WorksheetPart, ByVal Column As String, ByVal Id As Integer, ByVal Text As String, Optional ByVal Project As String = Nothing)
        Dim IdRow = Sheet.Worksheet.Descendants(Of Row)().Single(Function(r) r.Elements(Of Cell)().Any(Function(c) c.CellReference.Value.StartsWith("A") AndAlso c.CellValue?.Text = Id.ToString()) AndAlso
                                                               (Project Is Nothing OrElse r.Elements(Of Cell)().Any(Function(c) c.CellReference.Value.StartsWith("B") AndAlso c.CellValue?.Text = Project)))
        Dim Reference As String = Column & IdRow.RowIndex.Value
        IdRow.Elements(Of Cell)().SingleOrDefault(Function(c) c.CellReference.Value = Reference)?.Remove()
        IdRow.Append(New Cell(New InlineString(New Text(Text))) With {.CellReference = Reference, .DataType = CellValues.InlineString})
        Sheet.Worksheet.Save()
    End Sub

    ''' <summary>The column whose cell in the given header row reads Text.</summary>
    Private Shared Function ColumnOf(ByVal Sheet As WorksheetPart, ByVal HeaderRow As Integer, ByVal Text As String) As String
        Dim Header = Sheet.Worksheet.Descendants(Of Row)().Single(Function(r) r.RowIndex.Value = HeaderRow)
        Return Header.Elements(Of Cell)().Single(Function(c) c.CellValue?.Text = Text).CellReference.Value.TrimEnd("0123456789".ToCharArray())
    End Function

    <Fact>
    Public Sub MultipleProjectExportHasEveryTickedLanguageOfBothProjectsAndImportsTheirEdits()
        Using sln As New CoreTestSolution(Form1, withLib:=True)
            sln.OpenStore("de-DE", "fr-FR")
            Dim App As clsProject = sln.MLProject, Lib1 As clsProject = sln.LibProject
            Dim CloseId As Integer = sln.NewStringIn(App, "en-US", "Close", "de-DE", "Schließen")
            Dim OpenId As Integer = sln.NewStringIn(Lib1, "en-US", "Open")
            sln.ShowOnForm(App, CloseId)
            sln.ShowOnForm(Lib1, OpenId)
            ' Both projects are active; the tool window's language columns hold language objects of their own.
            ActiveProjects = New List(Of clsProject) From {App, Lib1}
            ActiveLanguages = New MyCultureInfoCollection()
            For Each Tag In {"en-US", "de-DE", "fr-FR"}
                ActiveLanguages.Add(New MyCultureInfo(New Globalization.CultureInfo(Tag)))
            Next

            ' Excel Export offers the multiple-project format for several projects, every language ticked.
            ' The package's own UI is German, where its comment header reads "Kommentar".
            Dim Xlsx As String = Path.Combine(sln.Folder, "App.xlsx")
            DialogTests.InitSettings()
            Dim SavedResources = MlRuntime.MLString.StringResources, SavedCulture = Threading.Thread.CurrentThread.CurrentUICulture
            Try
                MlRuntime.MLString.StringResources = New MlRuntimeTests.GermanOnly(New Dictionary(Of String, String) From {{"_1103", "Kommentar"}})
                MlRuntime.MlRuntime.SetUiCulture(New Globalization.CultureInfo("de-DE"))
                Using Dialog As New frmExcelCommonExport
                    DialogTests.Drive(Function()
                                          If Not Dialog.Visible Then Return False
                                          Dialog.fnSpreadsheetFile.FileName = Xlsx
                                          Return DialogTests.Click(Dialog.btExport)
                                      End Function)
                    Assert.Equal(DialogResult.OK, Dialog.ShowExcelExport(App, True))
                End Using
            Finally
                MlRuntime.MLString.StringResources = SavedResources
                MlRuntime.MlRuntime.SetUiCulture(SavedCulture)
            End Try

            Using Doc As SpreadsheetDocument = SpreadsheetDocument.Open(Xlsx, True)
                Dim Sheet As WorksheetPart = Doc.WorkbookPart.WorksheetParts.First()
                Dim Header = Sheet.Worksheet.Descendants(Of Row)().First().Elements(Of Cell)().Select(Function(c) c.CellValue.Text)
                Assert.Equal({"ID", "Project", "en-US", "de-DE", "fr-FR", "Comment"}, Header)
                WriteCell(Sheet, ColumnOf(Sheet, 1, "fr-FR"), OpenId, "Ouvrir", "Lib")
            End Using

            Using Doc As SpreadsheetDocument = SpreadsheetDocument.Open(Xlsx, False)
                Dim Sheet As WorksheetPart = Doc.WorkbookPart.WorksheetParts.First()
                Dim Format As New clsOpenXmlMultipleProjectSimple()
                Assert.True(Format.CheckWorksheetFormat(Doc.WorkbookPart, Sheet))
                Dim Langs = Format.GetLanguagesFromWorksheet(App, Doc.WorkbookPart, Sheet)
                Format.ImportFromWorksheet(App, Doc.WorkbookPart, Sheet, False, False, Langs, False, New OrderedMultiDictionary(Of String, Integer)(False))
            End Using

            Assert.Equal("Ouvrir", Lib1.TranslationStore.TranslationForIDAndLang(OpenId, "fr-FR").Text)
            Assert.Equal("Schließen", App.TranslationStore.TranslationForIDAndLang(CloseId, "de-DE").Text)
            ' The import ends the stores' bulk update, so that they are written again.
            Assert.False(Lib1.TranslationStore.BulkUpdate)
        End Using
    End Sub

    <Fact>
    Public Sub StructuredExportFromTheShippedTemplateTakesBackATranslatorsEditInItsTextsSheet()
        Using sln As New CoreTestSolution(Form1)
            sln.OpenStore("de-DE")
            Dim App As clsProject = sln.MLProject
            Dim CloseId As Integer = sln.NewString("en-US", "Close")
            sln.ShowOnForm(App, CloseId)
            For Each Lang As MyCultureInfo In App.Languages
                Lang.Selected = True
            Next

            ' The option's default template is looked up as a macro workbook beside the package.
            Assert.True(File.Exists(Path.ChangeExtension(AddInSettings.ExcelTemplate, ".xlsm")))
            Dim Xlsm As String = Path.Combine(sln.Folder, "App.xlsm")
            Dim Format As New clsOpenXmlStructuredFormat()
            Assert.True(Format.ExportToWorksheet(App, Xlsm, "App", False, False, False, False, False))

            Using Doc As SpreadsheetDocument = SpreadsheetDocument.Open(Xlsm, True)
                Dim Texts As WorksheetPart = Doc.WorkbookPart.WorksheetParts.Single(Function(s) s.Worksheet.SheetProperties.CodeName = "VBATexts")
                ' Its second row names each language column by the language's LCID.
                WriteCell(Texts, ColumnOf(Texts, 2, New Globalization.CultureInfo("de-DE").LCID.ToString()), CloseId, "Schließen")
            End Using

            Using Doc As SpreadsheetDocument = SpreadsheetDocument.Open(Xlsm, False)
                Assert.True(Format.CheckWorkbookFormat(Doc.WorkbookPart, Nothing))
                Dim Langs = Format.GetLanguagesFromWorkbook(App, Doc.WorkbookPart)
                Format.ImportFromWorkbook(App, Doc.WorkbookPart, False, False, Langs, False, New OrderedMultiDictionary(Of String, Integer)(False))
            End Using

            Assert.Equal("Schließen", App.TranslationStore.TranslationForIDAndLang(CloseId, "de-DE").Text)
            Assert.Equal("Close", App.TranslationStore.TranslationForIDAndLang(CloseId, "en-US").Text)
        End Using
    End Sub
End Class
