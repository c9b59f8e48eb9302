Option Strict On
Option Explicit On

Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Partial Friend Class frmGlobalExcel

    ''' <summary>
    ''' Writes the global database to the chosen worksheet in the form DoImport reads: row 1 holds
    ''' the IETF tags of the selected languages, each following row the preferred texts of one
    ''' string (with their accelerators), the first selected language in column 1. Strings are
    ''' sorted by their text in that language; strings without one follow.
    ''' </summary>
    Private Sub DoExport()
        Dim ExportLanguages As New List(Of IGdbLanguagesRow)
        For Each Lang As clsImportLangListItem In mLangs
            If Lang.Selected Then ExportLanguages.Add(gdb.Languages.FindByIetfTag(Lang.IetfTag))
        Next

        Me.Cursor = Cursors.WaitCursor
        Me.btCancel.Enabled = False
        Me.btHelp.Enabled = False
        Me.btNext.Enabled = False
        Me.btBack.Enabled = False
        Me.btFinish.Enabled = False
        Me.btStart.Enabled = False
        Try
            ' The texts of each string, one entry per exported language.
            Dim TextsByString As New Dictionary(Of Integer, String())
            Dim StringOrder As New List(Of Integer)
            For i As Integer = 0 To ExportLanguages.Count - 1
                gdb.GeneralTexts_FillByLanguageIDPreferredOnlyOrdered(ExportLanguages(i).LanguageID)
                For Each TextRow As IGdbGeneralTextsRow In gdb.GeneralTexts
                    Dim Texts() As String = Nothing
                    If Not TextsByString.TryGetValue(TextRow.StringID, Texts) Then
                        ReDim Texts(ExportLanguages.Count - 1)
                        TextsByString.Add(TextRow.StringID, Texts)
                        StringOrder.Add(TextRow.StringID)
                    End If
                    Texts(i) = TextRow.TextWithAccelerator
                Next
            Next

            With Me.spProgress
                .Text = ml_string(338, "Exporting")
                .Value = 0
                .Maximum = StringOrder.Count
                .Minimum = 0
            End With

            ' The dialog holds the file open while choosing a worksheet; it is written through a
            ' document of its own.
            If ExlDocument IsNot Nothing Then
                ExlDocument.Close()
                ExlDocument = Nothing
                ExlBookPart = Nothing
                ExlBook = Nothing
            End If
            WorksheetsReadFromFile = ""

            Dim Doc As SpreadsheetDocument = Nothing
            Dim SheetPart As WorksheetPart = mUtil.OpenWorksheetForExport(Me.txtFilename.Text, Me.cboWorksheet.Text, Doc)
            Try
                mUtil.CreateStyleSheet(Doc.WorkbookPart)
                Dim Sheet As Worksheet = SheetPart.Worksheet
                Dim Data As SheetData = Sheet.GetFirstChild(Of SheetData)()
                If Data Is Nothing Then
                    Sheet.AppendChild(New SheetData())
                Else
                    Data.RemoveAllChildren()
                End If

                For i As Integer = 0 To ExportLanguages.Count - 1
                    mUtil.InsertHeaderCellInWorksheet(i + 1, Sheet, ExportLanguages(i).IetfLanguageTag)
                Next
                Dim RowNumber As Integer = 2
                For Each StringID As Integer In StringOrder
                    Dim Texts() As String = TextsByString(StringID)
                    For i As Integer = 0 To Texts.Length - 1
                        If Texts(i) IsNot Nothing Then
                            Dim Text As String = Texts(i)
                            If mUseEscapeSequences Then
                                Text = Escape(Text, enumProgrammingLanguage.clCSharp, False)
                            End If
                            mUtil.InsertTextCellInWorksheet(i + 1, RowNumber, Sheet, Text)
                        End If
                    Next
                    RowNumber += 1
                    Me.spProgress.Value += 1
                Next
                Sheet.Save()
            Finally
                Doc.Close()
            End Try
            gdb.GeneralTexts.Clear()
            Me.spProgress.Text = ml_string(1541, "Export complete")
        Finally
            Me.btCancel.Enabled = True
            Me.btHelp.Enabled = True
            Me.btNext.Enabled = False
            Me.btBack.Enabled = True
            Me.btFinish.Enabled = True
            Me.btStart.Enabled = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
