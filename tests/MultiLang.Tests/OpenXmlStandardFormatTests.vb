Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports MultiLang

''' <summary>
''' The OpenXML standard format exports the project's texts into a workbook and imports what a
''' translator changed there.
''' </summary>
Public Class OpenXmlStandardFormatTests

    <Fact>
    Public Sub ExportThenImportTakesTheEditedTranslation()
        Using sln As New CoreTestSolution(New Dictionary(Of String, String) From {{"Form1.vb", "Public Class Form1" & vbCrLf & "End Class" & vbCrLf}})
            sln.OpenStore("de-DE")
            Dim prj As clsProject = sln.MLProject
            prj.InitialiseFormsAndControls()
            ' Save gets both an English and a German text, Cancel only English, so Cancel's German
            ' cell is empty in the export.
            Dim saveId As Integer = sln.NewString("en-US", "Save", "de-DE", "Speichern")
            Dim cancelId As Integer = sln.NewString("en-US", "Cancel")
            ' Every language of the project is selected, so the export has a column for each:
            ' en-US and de-DE, as the header check shows.
            For Each lang As MyCultureInfo In prj.Languages
                lang.Selected = True
            Next

            ' The grids the tool window fills from its scan: one form with two texts.
            modGlobal.tgvControlsGlobal = New TreeGridViewVirtual.TreeGridView()
            modGlobal.tgvSourceGlobal = New TreeGridViewVirtual.TreeGridView()
            modGlobal.tgvResourcesGlobal = New TreeGridViewVirtual.TreeGridView()
            ' Each root is a plain project row; it is added to its global grid before the form's
            ' nodes are hung under the controls root.
            prj.RootNodeControls = New clsLanguageGridRow(enumNodeType.ntProject, prj, "App", "App", Nothing, Nothing)
            prj.RootNodeSource = New clsLanguageGridRow(enumNodeType.ntProject, prj, "App", "App", Nothing, Nothing)
            prj.RootNodeResources = New clsLanguageGridRow(enumNodeType.ntProject, prj, "App", "App", Nothing, Nothing)
            modGlobal.tgvControlsGlobal.Nodes.Add(prj.RootNodeControls)
            modGlobal.tgvSourceGlobal.Nodes.Add(prj.RootNodeSource)
            modGlobal.tgvResourcesGlobal.Nodes.Add(prj.RootNodeResources)
            Dim file As clsFile = prj.FormsAndControls.Files.FindByInternalName("Form1.vb")
            Dim form As New clsControlsNode(enumNodeType.ntComponent, prj, "Form1.vb", "Form1.vb", file)
            prj.RootNodeControls.Nodes.Add(form)
            ' Two property nodes under Form1.vb, each tied to the string ID and the original text
            ' of its control property.
            For Each p In {System.Tuple.Create("Button1.Text", saveId, "Save"), System.Tuple.Create("Label1.Text", cancelId, "Cancel")}
                Dim node As New clsControlsNode(enumNodeType.ntSimpleProperty, prj, p.Item1, "Form1.vb", file)
                node.StringId = p.Item2
                node.OriginalText = p.Item3
                form.Nodes.Add(node)
            Next

            Dim xlsx As String = IO.Path.Combine(sln.Folder, "Texts.xlsx")
            Dim format As New clsOpenXmlStandardFormat()
            ' True is the export's report of success; the workbook is written to Texts.xlsx in the
            ' solution folder.
            Assert.True(format.ExportToWorksheet(prj, xlsx, "App", False, False, False, False, True))

            ' The translator fills in the missing German text of "Cancel".
            Using doc As SpreadsheetDocument = SpreadsheetDocument.Open(xlsx, True)
                ' Rows come in sheet order, so rows(0) is the header row.
                Dim rows = doc.WorkbookPart.WorksheetParts.First().Worksheet.Descendants(Of Row)().ToList()
                Dim header = rows(0).Elements(Of Cell)().ToList()
                ' Once the first two cells and D1 are left out, the header reads C1, E1, F1: ID,
                ' en-US and de-DE, so German texts belong in column F.
                Assert.Equal({"ID", "en-US", "de-DE"}, header.Skip(2).Where(Function(c) c.CellReference.Value <> "D1").Select(Function(c) c.CellValue.Text).ToArray())
                ' The Cancel row is the one whose column-C cell holds cancelId as text; Single
                ' fails if no row or several rows match.
                Dim cancelRow = rows.Single(Function(r) r.Elements(Of Cell)().Any(Function(c) c.CellReference.Value.StartsWith("C") AndAlso c.CellValue?.Text = cancelId.ToString()))
                ' An inline string keeps the text in the cell itself, so no shared-string entry
                ' has to be added; the reference joins column F with the row's own index, e.g. F3
                ' for row 3.
                Dim deCell As New Cell() With {.CellReference = "F" & cancelRow.RowIndex.Value, .DataType = CellValues.InlineString}
                deCell.InlineString = New InlineString(New Text("Abbrechen"))
                cancelRow.Append(deCell)
                doc.WorkbookPart.Workbook.Save()
            End Using

            ' Reopened read-only for the import, after the edited workbook was written and closed.
            Using doc As SpreadsheetDocument = SpreadsheetDocument.Open(xlsx, False)
                Dim sheet As WorksheetPart = doc.WorkbookPart.WorksheetParts.First()
                Assert.True(format.CheckWorksheetFormat(doc.WorkbookPart, sheet))
                ' The languages are taken from the worksheet's header and handed to the import.
                Dim langs = format.GetLanguagesFromWorksheet(prj, doc.WorkbookPart, sheet)
                Dim added As Boolean = False
                Dim origIds As New Wintellect.PowerCollections.OrderedMultiDictionary(Of String, Integer)(False)
                format.ImportFromWorksheet(prj, doc.WorkbookPart, sheet, False, False, langs, added, origIds)
            End Using

            Dim store As ITranslationStore = prj.TranslationStore
            ' The imported German text of Cancel carries the status tsExcelImport, while both Save
            ' texts stay as they were stored.
            Assert.Equal("Abbrechen", store.TranslationForIDAndLang(cancelId, "de-DE").Text)
            Assert.Equal(ITranslation.enumTranslationStatus.tsExcelImport, store.TranslationForIDAndLang(cancelId, "de-DE").Status)
            Assert.Equal("Speichern", store.TranslationForIDAndLang(saveId, "de-DE").Text)
            Assert.Equal("Save", store.TranslationForIDAndLang(saveId, "en-US").Text)
        End Using
    End Sub
End Class
