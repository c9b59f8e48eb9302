Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

''' <summary>
''' Cell reading and writing for the OpenXML spreadsheet formats, and the style sheet whose cell
''' formats the CellFormat_ properties name. Columns and rows are counted from 1; text cells hold
''' their text directly (no shared string table is written), shared strings are read too.
''' </summary>
Friend Class clsOpenXmlUtil

#Region "Cell formats (indexes into the style sheet's CellFormats)"
    ''' <summary>
    ''' Each constant is a position in the CellFormats list that CreateStyleSheet builds, so its
    ''' value must match the order in which that method appends the formats. Reordering either side
    ''' gives cells the wrong style without raising any error.
    ''' </summary>
    Private Const cfDefault As UInteger = 0
    Private Const cfDefaultLeftAligned As UInteger = 1
    Private Const cfComponentHeader As UInteger = 2
    Private Const cfColumnHeader As UInteger = 3
    Private Const cfColumnHeaderSmall As UInteger = 4
    Private Const cfSubHeader As UInteger = 5
    Private Const cfCommentText As UInteger = 6
    Private Const cfLanguageText As UInteger = 7
    Private Const cfMultipleUsageTrue As UInteger = 8
    Private Const cfLocationCode As UInteger = 9
    Private Const cfLocationResource As UInteger = 10
    Private Const cfLocationUI As UInteger = 11
    ' One format per translation status follows, in the order of enumTranslationStatus.
    Private Const cfFirstStatus As UInteger = 12

    ' Background colour per translation status (tsUnknown ... tsOutOfDate)
    Private Shared ReadOnly StatusColours() As String = {"FFFFFFFF", "FFE0E0E0", "FFCCFFCC", "FFCCE5FF", "FFFFFFCC", "FFFFE5CC", "FFE5CCFF", "FFFFCCCC"}

    ''' <summary>
    ''' Each CellFormat_ property hands out one of the private indexes, so callers can set a cell's
    ''' StyleIndex without knowing the positions inside CreateStyleSheet.
    ''' </summary>
    Public ReadOnly Property CellFormat_DefaultLeftAligned As UInteger
        Get
            Return cfDefaultLeftAligned
        End Get
    End Property

    Public ReadOnly Property CellFormat_ComponentHeader As UInteger
        Get
            Return cfComponentHeader
        End Get
    End Property

    Public ReadOnly Property CellFormat_ColumnHeaderSmall As UInteger
        Get
            Return cfColumnHeaderSmall
        End Get
    End Property

    Public ReadOnly Property CellFormat_CommentText As UInteger
        Get
            Return cfCommentText
        End Get
    End Property

    Public ReadOnly Property CellFormat_LanguageText As UInteger
        Get
            Return cfLanguageText
        End Get
    End Property

    Public ReadOnly Property CellFormat_MultipleUsageTrue As UInteger
        Get
            Return cfMultipleUsageTrue
        End Get
    End Property

    Public ReadOnly Property CellFormat_Location_Code As UInteger
        Get
            Return cfLocationCode
        End Get
    End Property

    Public ReadOnly Property CellFormat_Location_Resource As UInteger
        Get
            Return cfLocationResource
        End Get
    End Property

    Public ReadOnly Property CellFormat_Location_UI As UInteger
        Get
            Return cfLocationUI
        End Get
    End Property

    ''' <summary>
    ''' Maps a translation status to its format by adding the enum's numeric value to cfFirstStatus.
    ''' For example, a status whose value is 3 gives 12 + 3 = 15, which is the format using fill 3 +
    ''' 3 = 6, the fourth StatusColours entry.
    ''' </summary>
    Public Function GetCellFormatForStatus(ByVal Status As ITranslation.enumTranslationStatus) As UInteger
        Dim Index As Integer = CInt(Status)
        ' A value outside StatusColours, such as -1 or 8, falls back to index 0. That gives format
        ' 12, the first status format, and not cfDefault.
        If Index < 0 OrElse Index >= StatusColours.Length Then Index = 0
        Return CUInt(cfFirstStatus + Index)
    End Function
#End Region

#Region "Style sheet"
    ''' <summary>
    ''' A font's index is its position in the Fonts list, and NewFormat refers to fonts only by that
    ''' index. The colour is an ARGB hex string. Bold and Italic elements are added only when
    ''' requested, and size, colour and name always follow them.
    ''' </summary>
    Private Shared Function NewFont(ByVal Bold As Boolean, ByVal Italic As Boolean, ByVal Size As Double, ByVal Rgb As String) As Font
        Dim f As New Font()
        If Bold Then f.Append(New Bold())
        If Italic Then f.Append(New Italic())
        f.Append(New FontSize() With {.Val = Size})
        f.Append(New Color() With {.Rgb = New HexBinaryValue(Rgb)})
        f.Append(New FontName() With {.Val = "Calibri"})
        Return f
    End Function

    Private Shared Function NewSolidFill(ByVal Rgb As String) As Fill
        ' For a solid pattern fill, the cell's background comes from the foreground colour, which
        ' is why the colour is set on ForegroundColor.
        Return New Fill(New PatternFill(New ForegroundColor() With {.Rgb = New HexBinaryValue(Rgb)}) With {.PatternType = PatternValues.Solid})
    End Function

    ''' <summary>
    ''' ApplyFill is set only for a non-zero fill, so fill 0 leaves the background untouched.
    ''' BorderId 0 and FormatId 0 point at the single border and cell style format that
    ''' CreateStyleSheet creates. Every format built here aligns its text to the top.
    ''' </summary>
    Private Shared Function NewFormat(ByVal FontId As UInteger, ByVal FillId As UInteger, ByVal Wrap As Boolean, ByVal Horizontal As HorizontalAlignmentValues) As CellFormat
        Dim cf As New CellFormat() With {.FontId = FontId, .FillId = FillId, .BorderId = 0UI, .FormatId = 0UI,
                                         .ApplyFont = True, .ApplyFill = (FillId <> 0UI), .ApplyAlignment = True}
        cf.Append(New Alignment() With {.Horizontal = Horizontal, .Vertical = VerticalAlignmentValues.Top, .WrapText = Wrap})
        Return cf
    End Function

    ''' <summary>
    ''' Gives the workbook the style sheet the CellFormat_ properties refer to.
    ''' </summary>
    Public Sub CreateStyleSheet(ByVal BookPart As WorkbookPart)
        ' An existing styles part is reused, but its Stylesheet is replaced below as a whole. Any
        ' styles it held before are dropped, and style indexes already stored in cells then refer
        ' to this new list.
        Dim StylesPart As WorkbookStylesPart = BookPart.WorkbookStylesPart
        If StylesPart Is Nothing Then StylesPart = BookPart.AddNewPart(Of WorkbookStylesPart)()

        ' NewFormat's FontId refers to these fonts by position. 0 is regular, 1 bold, 2 bold at 8
        ' points, 3 italic, 4 italic at 10 points, and 5 to 8 differ only in colour (5 is also
        ' bold).
        Dim Fonts As New Fonts(
            NewFont(False, False, 11, "FF000000"),
            NewFont(True, False, 11, "FF000000"),
            NewFont(True, False, 8, "FF000000"),
            NewFont(False, True, 11, "FF000000"),
            NewFont(False, True, 10, "FF606060"),
            NewFont(True, False, 11, "FFC00000"),
            NewFont(False, False, 11, "FF0000C0"),
            NewFont(False, False, 11, "FF008000"),
            NewFont(False, False, 11, "FF404040"))

        ' The None and Gray125 pattern fills sit at positions 0 and 1, as spreadsheet programs
        ' expect. Fill 2 is the solid background of the header formats, and the status fills start
        ' at 3.
        Dim Fills As New Fills(
            New Fill(New PatternFill() With {.PatternType = PatternValues.None}),
            New Fill(New PatternFill() With {.PatternType = PatternValues.Gray125}),
            NewSolidFill("FFD9D9D9"))
        ' Status fills are appended in StatusColours order, so status i gets fill 3 + i.
        For Each Rgb As String In StatusColours
            Fills.Append(NewSolidFill(Rgb))
        Next

        ' Only one border exists, index 0, and it has empty sides; every format uses it.
        Dim Borders As New Borders(New Border(New LeftBorder(), New RightBorder(), New TopBorder(), New BottomBorder(), New DiagonalBorder()))
        Dim CellStyleFormats As New CellStyleFormats(New CellFormat() With {.FontId = 0UI, .FillId = 0UI, .BorderId = 0UI})

        ' The position in this list is the value of the matching cf constant. 0 is the plain
        ' default, 1 is left aligned, 2 and 3 are bold headers on fill 2, 4 is the small wrapped
        ' header, and 5 to 11 follow the constants from cfSubHeader to cfLocationUI.
        Dim Formats As New CellFormats(
            New CellFormat() With {.FontId = 0UI, .FillId = 0UI, .BorderId = 0UI, .FormatId = 0UI},
            NewFormat(0, 0, False, HorizontalAlignmentValues.Left),
            NewFormat(1, 2, False, HorizontalAlignmentValues.Left),
            NewFormat(1, 2, False, HorizontalAlignmentValues.Left),
            NewFormat(2, 2, True, HorizontalAlignmentValues.Left),
            NewFormat(3, 0, False, HorizontalAlignmentValues.Left),
            NewFormat(4, 0, True, HorizontalAlignmentValues.Left),
            NewFormat(0, 0, True, HorizontalAlignmentValues.Left),
            NewFormat(5, 0, False, HorizontalAlignmentValues.Left),
            NewFormat(6, 0, True, HorizontalAlignmentValues.Left),
            NewFormat(7, 0, True, HorizontalAlignmentValues.Left),
            NewFormat(8, 0, True, HorizontalAlignmentValues.Left))
        ' This adds formats 12 to 19 for the eight StatusColours entries. Format 12 + i uses fill
        ' 3 + i, which keeps GetCellFormatForStatus and the fill list aligned.
        For i As Integer = 0 To StatusColours.Length - 1
            Formats.Append(NewFormat(0, CUInt(3 + i), True, HorizontalAlignmentValues.Left))
        Next

        ' The child elements are passed in the order the schema requires: fonts, fills, borders,
        ' cell style formats, then cell formats. Save writes the style sheet into its part.
        StylesPart.Stylesheet = New Stylesheet(Fonts, Fills, Borders, CellStyleFormats, Formats)
        StylesPart.Stylesheet.Save()
    End Sub
#End Region

#Region "Addresses"
    ''' <summary>
    ''' 1 gives "A", 26 "Z", 27 "AA".
    ''' </summary>
    Public Function GetExcelColumnName(ByVal ColumnNumber As Integer) As String
        ' Works in bijective base 26, with no zero digit. For 28: Modulo = 27 Mod 26 = 1, which
        ' gives "B", and the number becomes (28 - 1) \ 26 = 1. Then Modulo = 0 gives "A" and the
        ' number becomes 0, so the result is "AB". Zero or a negative number gives an empty name.
        Dim Name As String = ""
        Do While ColumnNumber > 0
            Dim Modulo As Integer = (ColumnNumber - 1) Mod 26
            Name = ChrW(AscW("A"c) + Modulo) & Name
            ColumnNumber = (ColumnNumber - Modulo) \ 26
        Loop
        Return Name
    End Function

    ''' <summary>
    ''' Reads the leading letters as a base-26 number and stops at the first character that is not a
    ''' letter. "AB12" gives 1 * 26 + 2 = 28. A reference with no leading letters gives 0.
    ''' </summary>
    Private Shared Function ColumnNumberOf(ByVal CellReference As String) As Integer
        Dim Number As Integer = 0
        For Each c As Char In CellReference.ToUpperInvariant()
            If c < "A"c OrElse c > "Z"c Then Exit For
            Number = Number * 26 + (AscW(c) - AscW("A"c) + 1)
        Next
        Return Number
    End Function

    ''' <summary>
    ''' Collects every digit in the reference, so "B12" gives 12. If there are no digits, or the
    ''' digits overflow an Integer, TryParse fails and the result is 0.
    ''' </summary>
    Private Shared Function RowNumberOf(ByVal CellReference As String) As Integer
        Dim Digits As String = New String(CellReference.Where(Function(c) Char.IsDigit(c)).ToArray())
        Dim Number As Integer = 0
        Integer.TryParse(Digits, Number)
        Return Number
    End Function

    ''' <summary>
    ''' The last used column and row of the worksheet (0 for an empty sheet).
    ''' </summary>
    Public Sub CalculateDataTableSize(ByVal Sheet As Worksheet, ByRef LastColumn As Integer, ByRef LastRow As Integer)
        ' Both outputs are reset first, so a missing sheet or missing SheetData reports 0 and 0.
        LastColumn = 0
        LastRow = 0
        Dim Data As SheetData = Sheet?.GetFirstChild(Of SheetData)()
        If Data Is Nothing Then Exit Sub
        For Each R As Row In Data.Elements(Of Row)()
            ' A row without RowIndex is numbered one past the highest row found so far that has a
            ' value. This is not necessarily one past the previous row element.
            Dim RowNumber As Integer = If(R.RowIndex IsNot Nothing, CInt(R.RowIndex.Value), LastRow + 1)
            Dim HasValue As Boolean = False
            For Each C As Cell In R.Elements(Of Cell)()
                ' Only cells with a reference and a stored or inline value count. Empty cells that
                ' carry only a style do not widen the table.
                If C.CellReference IsNot Nothing AndAlso (C.CellValue IsNot Nothing OrElse C.InlineString IsNot Nothing) Then
                    LastColumn = System.Math.Max(LastColumn, ColumnNumberOf(C.CellReference.Value))
                    HasValue = True
                End If
            Next
            ' A row whose cells are all empty does not raise LastRow, even if it has a RowIndex.
            If HasValue Then LastRow = System.Math.Max(LastRow, RowNumber)
        Next
    End Sub
#End Region

#Region "Reading"
    ''' <summary>
    ''' Finds the row by its RowIndex, so row elements without an index are never matched. It then
    ''' builds the reference, for example column 2 and row 5 give "B5", and hands off to the
    ''' reference overload.
    ''' </summary>
    Public Function GetStringFromCell(ByVal Column As Integer, ByVal RowNumber As Integer, ByVal BookPart As WorkbookPart, ByVal SheetPart As WorksheetPart) As String
        Dim Data As SheetData = SheetPart?.Worksheet?.GetFirstChild(Of SheetData)()
        If Data Is Nothing Then Return ""
        Dim R As Row = Data.Elements(Of Row)().FirstOrDefault(Function(x) x.RowIndex IsNot Nothing AndAlso x.RowIndex.Value = CUInt(RowNumber))
        If R Is Nothing Then Return ""
        Return GetStringFromCell(GetExcelColumnName(Column) & RowNumber.ToString(), BookPart, R)
    End Function

    ''' <summary>
    ''' Takes a row already found by the caller, which avoids searching SheetData again for each
    ''' column. R must be row RowNumber, because the reference is looked up only inside R.
    ''' </summary>
    Public Function GetStringFromCell(ByVal Column As Integer, ByVal RowNumber As Integer, ByVal BookPart As WorkbookPart, ByVal R As Row) As String
        Return GetStringFromCell(GetExcelColumnName(Column) & RowNumber.ToString(), BookPart, R)
    End Function

    ''' <summary>
    ''' The text of the cell CellReference (such as "B1") in the row R; an empty string for a
    ''' missing cell.
    ''' </summary>
    Public Function GetStringFromCell(ByVal CellReference As String, ByVal BookPart As WorkbookPart, ByVal R As Row) As String
        If R Is Nothing Then Return ""
        ' The reference is compared ignoring case, so "b1" finds "B1". A cell without a
        ' CellReference is never found.
        Dim C As Cell = R.Elements(Of Cell)().FirstOrDefault(Function(x) x.CellReference IsNot Nothing AndAlso String.Equals(x.CellReference.Value, CellReference, StringComparison.OrdinalIgnoreCase))
        If C Is Nothing Then Return ""
        Return CellText(C, BookPart)
    End Function

    ''' <summary>
    ''' Inline strings return their inner text. A shared string index is replaced by the text of
    ''' that item. Every other type, including numbers, returns the stored text as it is.
    ''' </summary>
    Private Shared Function CellText(ByVal C As Cell, ByVal BookPart As WorkbookPart) As String
        If C.DataType IsNot Nothing AndAlso C.DataType.Value = CellValues.InlineString Then
            Return If(C.InlineString?.InnerText, "")
        End If
        If C.CellValue Is Nothing Then Return ""
        Dim Value As String = C.CellValue.Text
        If C.DataType IsNot Nothing AndAlso C.DataType.Value = CellValues.SharedString Then
            Dim Index As Integer
            Dim Table As SharedStringTable = BookPart?.SharedStringTablePart?.SharedStringTable
            ' If the index is not a number, is out of range, or there is no shared string table,
            ' the raw stored value is returned instead. Count and ElementAt each walk the items,
            ' so each lookup takes time in proportion to the table's size.
            If Table IsNot Nothing AndAlso Integer.TryParse(Value, Index) AndAlso Index >= 0 AndAlso Index < Table.Elements(Of SharedStringItem)().Count() Then
                Return Table.Elements(Of SharedStringItem)().ElementAt(Index).InnerText
            End If
        End If
        Return Value
    End Function
#End Region

#Region "Writing"
    ''' <summary>
    ''' The cell at Column, RowNumber of the worksheet, created (with its row) when missing. Rows
    ''' and cells are kept in order, as spreadsheet programs require.
    ''' </summary>
    Public Function InsertCellInWorksheet(ByVal Column As Integer, ByVal RowNumber As Integer, ByVal Sheet As Worksheet) As Cell
        ' Sheet must not be Nothing. SheetData is created when the worksheet has none.
        Dim Data As SheetData = Sheet.GetFirstChild(Of SheetData)()
        If Data Is Nothing Then Data = Sheet.AppendChild(New SheetData())
        Dim RowIndex As UInteger = CUInt(RowNumber)
        ' Only a row with exactly this RowIndex is reused.
        Dim R As Row = Data.Elements(Of Row)().FirstOrDefault(Function(x) x.RowIndex IsNot Nothing AndAlso x.RowIndex.Value = RowIndex)
        If R Is Nothing Then
            R = New Row() With {.RowIndex = RowIndex}
            ' A new row goes before the first row with a higher index. For example, with rows 1
            ' and 3 present, row 2 is inserted before row 3. This keeps the order only if the
            ' existing rows are already sorted.
            Dim After As Row = Data.Elements(Of Row)().FirstOrDefault(Function(x) x.RowIndex IsNot Nothing AndAlso x.RowIndex.Value > RowIndex)
            If After Is Nothing Then Data.Append(R) Else Data.InsertBefore(R, After)
        End If
        Dim Reference As String = GetExcelColumnName(Column) & RowNumber.ToString()
        ' This comparison is ordinal and case-sensitive, unlike the reading overload. The
        ' references written here are uppercase because they come from GetExcelColumnName.
        Dim C As Cell = R.Elements(Of Cell)().FirstOrDefault(Function(x) x.CellReference IsNot Nothing AndAlso x.CellReference.Value = Reference)
        If C Is Nothing Then
            C = New Cell() With {.CellReference = Reference}
            ' A new cell goes before the first cell of a higher column. For example, with A1 and
            ' C1 present, column 2 is placed between them.
            Dim NextCell As Cell = R.Elements(Of Cell)().FirstOrDefault(Function(x) x.CellReference IsNot Nothing AndAlso ColumnNumberOf(x.CellReference.Value) > Column)
            If NextCell Is Nothing Then R.Append(C) Else R.InsertBefore(C, NextCell)
        End If
        Return C
    End Function

    ''' <summary>
    ''' An existing cell is overwritten: its value, type and style all change. Text of Nothing is
    ''' written as an empty string. The text is stored with type String, so no shared string table
    ''' is needed.
    ''' </summary>
    Public Sub InsertTextCellInWorksheetWithFormat(ByVal Column As Integer, ByVal RowNumber As Integer, ByVal Sheet As Worksheet, ByVal Text As String, ByVal Format As UInt32Value)
        Dim C As Cell = InsertCellInWorksheet(Column, RowNumber, Sheet)
        C.CellValue = New CellValue(If(Text, ""))
        C.DataType = CellValues.String
        C.StyleIndex = Format
    End Sub

    Public Sub InsertTextCellInWorksheet(ByVal Column As Integer, ByVal RowNumber As Integer, ByVal Sheet As Worksheet, ByVal Text As String)
        ' Uses the left-aligned default format.
        InsertTextCellInWorksheetWithFormat(Column, RowNumber, Sheet, Text, cfDefaultLeftAligned)
    End Sub

    Public Sub InsertNumericCellInWorksheet(ByVal Column As Integer, ByVal RowNumber As Integer, ByVal Sheet As Worksheet, ByVal Value As Integer)
        Dim C As Cell = InsertCellInWorksheet(Column, RowNumber, Sheet)
        ' Invariant culture keeps the written number free of locale-specific formatting, so -1234
        ' is stored as "-1234" on any system.
        C.CellValue = New CellValue(Value.ToString(Globalization.CultureInfo.InvariantCulture))
        C.DataType = CellValues.Number
        C.StyleIndex = cfDefaultLeftAligned
    End Sub

    ''' <summary>
    ''' A column header in row 1.
    ''' </summary>
    Public Sub InsertHeaderCellInWorksheet(ByVal Column As Integer, ByVal Sheet As Worksheet, ByVal Text As String)
        ' Header cells always go to row 1, in the bold header format on fill 2.
        InsertTextCellInWorksheetWithFormat(Column, 1, Sheet, Text, cfColumnHeader)
    End Sub

    Public Sub InserrHeaderCellInWorksheetWithFormat(ByVal Column As Integer, ByVal Sheet As Worksheet, ByVal Text As String, ByVal Format As UInt32Value)
        ' Same as InsertHeaderCellInWorksheet, but with a format chosen by the caller.
        InsertTextCellInWorksheetWithFormat(Column, 1, Sheet, Text, Format)
    End Sub

    ''' <summary>
    ''' The second header line (row 2) under a column header.
    ''' </summary>
    Public Sub InsertSubHeaderCellInWorksheet(ByVal Column As Integer, ByVal Sheet As Worksheet, ByVal Text As String)
        ' Sub-headers always go to row 2, in the italic format.
        InsertTextCellInWorksheetWithFormat(Column, 2, Sheet, Text, cfSubHeader)
    End Sub
#End Region
#Region "Files"
    ''' <summary>
    ''' Opens DestinationFile for writing, or creates a new workbook there, and returns the worksheet
    ''' named WorksheetName (created when missing). The name is cut to 31 characters and the
    ''' characters spreadsheet programs reject in it become spaces.
    ''' </summary>
    Public Function OpenWorksheetForExport(ByVal DestinationFile As String, ByVal WorksheetName As String, ByRef Doc As SpreadsheetDocument) As WorksheetPart
        ' A name of Nothing becomes "Sheet1". The name is cut to 31 characters before the rejected
        ' characters are replaced; each is replaced by one space, so the length does not change.
        WorksheetName = Left(If(WorksheetName, "Sheet1"), 31)
        For Each c As Char In ":\/?*[]"
            WorksheetName = WorksheetName.Replace(c, " "c)
        Next
        ' An existing file is opened for editing. The document is returned through Doc and stays
        ' open, so the caller is responsible for saving and closing it.
        If IO.File.Exists(DestinationFile) Then
            Doc = SpreadsheetDocument.Open(DestinationFile, True)
        Else
            ' A new file gets a workbook with an empty Sheets list. No style sheet is added here;
            ' CreateStyleSheet has to be called to supply the formats that the CellFormat_ indexes
            ' refer to.
            Doc = SpreadsheetDocument.Create(DestinationFile, SpreadsheetDocumentType.Workbook)
            Doc.AddWorkbookPart().Workbook = New Workbook(New Sheets())
        End If
        Dim BookPart As WorkbookPart = Doc.WorkbookPart
        Dim AllSheets As Sheets = BookPart.Workbook.GetFirstChild(Of Sheets)()
        If AllSheets Is Nothing Then AllSheets = BookPart.Workbook.AppendChild(New Sheets())
        Dim Name As String = WorksheetName
        ' A sheet is matched ignoring case, so asking for "data" returns an existing "Data" sheet.
        ' That sheet's part is returned with its content untouched, and new cells are added to it.
        Dim Existing As Sheet = AllSheets.Elements(Of Sheet)().FirstOrDefault(Function(s) String.Equals(CStr(s.Name), Name, StringComparison.OrdinalIgnoreCase))
        If Existing IsNot Nothing Then
            Return CType(BookPart.GetPartById(Existing.Id), WorksheetPart)
        End If
        Dim SheetPart As WorksheetPart = BookPart.AddNewPart(Of WorksheetPart)()
        SheetPart.Worksheet = New Worksheet(New SheetData())
        ' The new SheetId is one above the highest existing id, so ids 1 and 4 give 5, and an
        ' empty workbook gives 1.
        Dim NewId As UInteger = 1
        For Each s As Sheet In AllSheets.Elements(Of Sheet)()
            If s.SheetId IsNot Nothing AndAlso s.SheetId.Value >= NewId Then NewId = s.SheetId.Value + 1UI
        Next
        ' The relationship id links the new sheet entry to the worksheet part just added.
        AllSheets.Append(New Sheet() With {.Id = BookPart.GetIdOfPart(SheetPart), .SheetId = NewId, .Name = WorksheetName})
        Return SheetPart
    End Function
#End Region
End Class
