Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports MultiLang

''' <summary>
''' The OpenXML simple format, as Excel Export and Excel Import use it: the project's texts go into a
''' workbook, a translator edits it, and the import recognises the sheet and takes the edited text.
''' </summary>
Public Class SpreadsheetTests

    <Fact>
    Public Sub SimpleFormat_ExportedSheetIsRecognisedAndItsEditedTranslationImported()
        Using sln As New CoreTestSolution(New Dictionary(Of String, String) From {{"Form1.vb", "Public Class Form1" & vbCrLf & "End Class" & vbCrLf}})
            ' Opening the store with de-DE gives the project a German language, and that language
            ' becomes a column of the sheet.
            sln.OpenStore("de-DE")
            Dim prj As clsProject = sln.MLProject
            prj.InitialiseFormsAndControls()
            ' NewString returns the ID under which "Close" is stored for en-US, and the node and
            ' the sheet row both carry that ID.
            Dim closeId As Integer = sln.NewString("en-US", "Close")
            ' Every language is selected so that the export writes a column for each one,
            ' including de-DE.
            For Each lang As MyCultureInfo In prj.Languages
                lang.Selected = True
            Next
            ' The controls grid the tool window fills from its scan holds the exported text.
            modGlobal.tgvControlsGlobal = New TreeGridViewVirtual.TreeGridView()
            ' Each of the three global grids gets its own project root row, because the export
            ' reads the project's tree from these roots.
            modGlobal.tgvSourceGlobal = New TreeGridViewVirtual.TreeGridView()
            modGlobal.tgvResourcesGlobal = New TreeGridViewVirtual.TreeGridView()
            prj.RootNodeControls = New clsLanguageGridRow(enumNodeType.ntProject, prj, "App", "App", Nothing, Nothing)
            prj.RootNodeSource = New clsLanguageGridRow(enumNodeType.ntProject, prj, "App", "App", Nothing, Nothing)
            prj.RootNodeResources = New clsLanguageGridRow(enumNodeType.ntProject, prj, "App", "App", Nothing, Nothing)
            modGlobal.tgvControlsGlobal.Nodes.Add(prj.RootNodeControls)
            modGlobal.tgvSourceGlobal.Nodes.Add(prj.RootNodeSource)
            modGlobal.tgvResourcesGlobal.Nodes.Add(prj.RootNodeResources)
            Dim file As clsFile = prj.FormsAndControls.Files.FindByInternalName("Form1.vb")
            Dim form As New clsControlsNode(enumNodeType.ntComponent, prj, "Form1.vb", "Form1.vb", file)
            prj.RootNodeControls.Nodes.Add(form)
            ' This property node carries the string ID and the original text, and it is the only
            ' text the export has to write.
            Dim node As New clsControlsNode(enumNodeType.ntSimpleProperty, prj, "Button1.Text", "Form1.vb", file)
            node.StringId = closeId
            node.OriginalText = "Close"
            form.Nodes.Add(node)

            Dim xlsx As String = IO.Path.Combine(sln.Folder, "Simple.xlsx")
            Dim format As New clsOpenXmlSimpleFormat()
            ' The return value is True when the workbook was written.
            Assert.True(format.ExportToWorksheet(prj, xlsx, "App", False, False, False, False, False))

            ' The translator writes the German text into the row of the string's ID.
            Using doc As SpreadsheetDocument = SpreadsheetDocument.Open(xlsx, True)
                Dim rows = doc.WorkbookPart.WorksheetParts.First().Worksheet.Descendants(Of Row)().ToList()
                ' The header row is the second row of the sheet, and the column letter is the
                ' first character of the reference of the cell holding "de-DE", so a reference
                ' such as "C2" gives "C".
                Dim deColumn As String = rows(1).Elements(Of Cell)().Single(Function(c) c.CellValue?.Text = "de-DE").CellReference.Value.Substring(0, 1)
                ' Column A holds the string IDs, so the row to edit is the one whose A cell equals
                ' closeId.
                Dim idRow = rows.Single(Function(r) r.Elements(Of Cell)().Any(Function(c) c.CellReference.Value.StartsWith("A") AndAlso c.CellValue?.Text = closeId.ToString()))
                ' The letter and the row index together form the cell reference, such as "C3".
                Dim deCell = idRow.Elements(Of Cell)().Single(Function(c) c.CellReference.Value = deColumn & idRow.RowIndex.Value)
                deCell.CellValue = New CellValue("Schließen")
                ' Setting the type to String keeps the text inline in the cell rather than
                ' treating the value as a shared-string index.
                deCell.DataType = CellValues.String
                doc.WorkbookPart.Workbook.Save()
            End Using

            ' The edited workbook is reopened read-only for the import.
            Using doc As SpreadsheetDocument = SpreadsheetDocument.Open(xlsx, False)
                Dim sheet As WorksheetPart = doc.WorkbookPart.WorksheetParts.First()
                ' The import dialog tries the multiple-project format first; its sheet is not this one.
                Assert.False(New clsOpenXmlMultipleProjectSimple().CheckWorksheetFormat(doc.WorkbookPart, sheet))
                Assert.True(format.CheckWorksheetFormat(doc.WorkbookPart, sheet))
                ' The languages are read from the sheet's header, and the import uses them to pick
                ' the columns it takes.
                Dim langs = format.GetLanguagesFromWorksheet(prj, doc.WorkbookPart, sheet)
                Dim added As Boolean = False
                format.ImportFromWorksheet(prj, doc.WorkbookPart, sheet, False, False, langs, added, New Wintellect.PowerCollections.OrderedMultiDictionary(Of String, Integer)(False))
            End Using

            ' The German translation now holds the translator's edit, while the English original
            ' is left as it was.
            Assert.Equal("Schließen", prj.TranslationStore.TranslationForIDAndLang(closeId, "de-DE").Text)
            Assert.Equal("Close", prj.TranslationStore.TranslationForIDAndLang(closeId, "en-US").Text)
        End Using
    End Sub
End Class
