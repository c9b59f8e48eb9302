' Stand-in for AODL's SpreadsheetDocument (AODL.Document.SpreadsheetDocuments): an OpenDocument
' spreadsheet that is saved as a real .ods file (a zip holding mimetype, content.xml, styles.xml,
' meta.xml and META-INF/manifest.xml) and loaded from .ods files as spreadsheet programs write
' them (tables, rows, cells with text:p paragraphs; repeated rows and cells are expanded, the
' empty ones at the end of a row or table are left out).
Imports System.IO
Imports System.IO.Compression
Imports AODL.Document.Content
Imports AODL.Document.Content.Tables
Imports AODL.Document.Content.Text
Imports AODL.Document.Styles

Namespace AODL.Document.SpreadsheetDocuments

    Public Class SpreadsheetDocument
        Implements IDisposable

        Private Const MimeType As String = "application/vnd.oasis.opendocument.spreadsheet"
        Private Shared ReadOnly NsOffice As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:office:1.0"
        Private Shared ReadOnly NsStyle As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:style:1.0"
        Private Shared ReadOnly NsText As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:text:1.0"
        Private Shared ReadOnly NsTable As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:table:1.0"
        Private Shared ReadOnly NsFo As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:xsl-fo-compatible:1.0"
        Private Shared ReadOnly NsMeta As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:meta:1.0"
        Private Shared ReadOnly NsManifest As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:manifest:1.0"

        Public ReadOnly Property Styles As New StyleCollection()
        Public ReadOnly Property TableCollection As New TableCollection()

        ''' <summary>True once a file has been loaded into the document.</summary>
        Public ReadOnly Property IsLoadedFile As Boolean

        Public ReadOnly Property TableCount As Integer
            Get
                Return TableCollection.Count
            End Get
        End Property

        ''' <summary>Starts an empty spreadsheet.</summary>
        Public Sub [New]()
            Styles.Clear()
            TableCollection.Clear()
            _IsLoadedFile = False
        End Sub

#Region "Writing"

        Public Sub SaveTo(fileName As String)
            Using fs As New FileStream(fileName, FileMode.Create, FileAccess.Write)
                Using zip As New ZipWriter(fs)
                    ' mimetype first and stored as it is, so the file type can be told from its first bytes
                    zip.Add("mimetype", Global.System.Text.Encoding.ASCII.GetBytes(MimeType), False)
                    zip.Add("content.xml", XmlBytes(ContentXml()), True)
                    zip.Add("styles.xml", XmlBytes(StylesXml()), True)
                    zip.Add("meta.xml", XmlBytes(MetaXml()), True)
                    zip.Add("META-INF/manifest.xml", XmlBytes(ManifestXml()), True)
                End Using
            End Using
        End Sub

        Private Shared Function XmlBytes(doc As XDocument) As Byte()
            Using ms As New MemoryStream()
                Using w = Xml.XmlWriter.Create(ms, New Xml.XmlWriterSettings With {.Encoding = New Global.System.Text.UTF8Encoding(False), .Indent = False})
                    doc.Save(w)
                End Using
                Return ms.ToArray()
            End Using
        End Function

        Private Shared Function NamespaceDeclarations() As Object()
            Return {New XAttribute(XNamespace.Xmlns + "office", NsOffice.NamespaceName),
                    New XAttribute(XNamespace.Xmlns + "style", NsStyle.NamespaceName),
                    New XAttribute(XNamespace.Xmlns + "text", NsText.NamespaceName),
                    New XAttribute(XNamespace.Xmlns + "table", NsTable.NamespaceName),
                    New XAttribute(XNamespace.Xmlns + "fo", NsFo.NamespaceName),
                    New XAttribute(NsOffice + "version", "1.2")}
        End Function

        ''' <summary>
        ''' Of the entries in Styles, only cell styles (background colour, left and right border,
        ''' padding) and text styles (font size, font style) are written, each with only those
        ''' properties; any other style is left out. AODL instead writes each style from the XML
        ''' node it holds.
        ''' </summary>
        Private Function ContentXml() As XDocument
            Dim automatic As New XElement(NsOffice + "automatic-styles")
            Dim spreadsheet As New XElement(NsOffice + "spreadsheet")
            Dim columnStyleCount = 0

            For Each st In Styles
                Dim cs = TryCast(st, CellStyle)
                If cs IsNot Nothing Then
                    Dim p = cs.CellProperties
                    automatic.Add(New XElement(NsStyle + "style",
                        New XAttribute(NsStyle + "name", cs.StyleName), New XAttribute(NsStyle + "family", "table-cell"),
                        New XElement(NsStyle + "table-cell-properties",
                            OptionalAttribute(NsFo + "background-color", p.BackgroundColor),
                            OptionalAttribute(NsFo + "border-left", p.BorderLeft),
                            OptionalAttribute(NsFo + "border-right", p.BorderRight),
                            OptionalAttribute(NsFo + "padding", p.Padding))))
                End If
                Dim ts = TryCast(st, TextStyle)
                If ts IsNot Nothing Then
                    Dim p = ts.TextProperties
                    automatic.Add(New XElement(NsStyle + "style",
                        New XAttribute(NsStyle + "name", ts.StyleName), New XAttribute(NsStyle + "family", "text"),
                        New XElement(NsStyle + "text-properties",
                            OptionalAttribute(NsFo + "font-size", p.FontSize),
                            OptionalAttribute(NsFo + "font-style", p.Italic))))
                End If
            Next

            For Each t In TableCollection
                Dim tableElement As New XElement(NsTable + "table", New XAttribute(NsTable + "name", t.Name))
                If Not String.IsNullOrEmpty(t.StyleName) Then
                    tableElement.Add(New XAttribute(NsTable + "style-name", t.StyleName))
                    automatic.Add(New XElement(NsStyle + "style",
                        New XAttribute(NsStyle + "name", t.StyleName), New XAttribute(NsStyle + "family", "table"),
                        New XElement(NsStyle + "table-properties", New XAttribute(NsTable + "display", "true"))))
                End If

                For Each c In t.ColumnCollection
                    Dim columnElement As New XElement(NsTable + "table-column")
                    If Not String.IsNullOrEmpty(c.ColumnStyle.ColumnProperties.Width) Then
                        columnStyleCount += 1
                        Dim styleName = "co" & columnStyleCount.ToString()
                        automatic.Add(New XElement(NsStyle + "style",
                            New XAttribute(NsStyle + "name", styleName), New XAttribute(NsStyle + "family", "table-column"),
                            New XElement(NsStyle + "table-column-properties", New XAttribute(NsStyle + "column-width", c.ColumnStyle.ColumnProperties.Width))))
                        columnElement.Add(New XAttribute(NsTable + "style-name", styleName))
                    End If
                    tableElement.Add(columnElement)
                Next

                For Each r In t.RowCollection
                    Dim rowElement As New XElement(NsTable + "table-row")
                    For Each c In r.CellCollection
                        rowElement.Add(CellElement(c))
                    Next
                    If r.CellCollection.Count = 0 Then rowElement.Add(New XElement(NsTable + "table-cell"))
                    tableElement.Add(rowElement)
                Next
                spreadsheet.Add(tableElement)
            Next

            Return New XDocument(New XElement(NsOffice + "document-content", NamespaceDeclarations(),
                automatic, New XElement(NsOffice + "body", spreadsheet)))
        End Function

        Private Shared Function OptionalAttribute(name As XName, value As String) As XAttribute
            If String.IsNullOrEmpty(value) Then Return Nothing
            Return New XAttribute(name, value)
        End Function

        Private Shared Function CellElement(c As Cell) As XElement
            Dim e As New XElement(NsTable + "table-cell")
            If c.CellStyle IsNot Nothing Then e.Add(New XAttribute(NsTable + "style-name", c.CellStyle.StyleName))
            If c.Content.Count > 0 Then e.Add(New XAttribute(NsOffice + "value-type", "string"))
            For i = 0 To c.Content.Count - 1
                Dim para = TryCast(c.Content(i), Paragraph)
                If para Is Nothing Then Continue For
                ' a spreadsheet cell shows each line as a paragraph of its own
                Dim p As New XElement(NsText + "p")
                e.Add(p)
                For Each run In para.TextContent
                    Dim ft = TryCast(run, FormatedText)
                    Dim style = If(ft Is Nothing OrElse ft.TextStyle Is Nothing, Nothing, ft.TextStyle.StyleName)
                    Dim lines = If(run.Text, "").Replace(ControlChars.CrLf, ControlChars.Lf).Replace(ControlChars.Cr, ControlChars.Lf).Split(ControlChars.Lf)
                    For li = 0 To lines.Length - 1
                        If li > 0 Then
                            p = New XElement(NsText + "p")
                            e.Add(p)
                        End If
                        If lines(li).Length = 0 Then Continue For
                        If style Is Nothing Then
                            AddText(p, lines(li))
                        Else
                            Dim span As New XElement(NsText + "span", New XAttribute(NsText + "style-name", style))
                            AddText(span, lines(li))
                            p.Add(span)
                        End If
                    Next
                Next
            Next
            Return e
        End Function

        ''' <summary>Writes one line the way ODF keeps it: a space at its start or end or after another
        ''' space as text:s, a tab as text:tab.</summary>
        Private Shared Sub AddText(parent As XElement, text As String)
            Dim plain As New Global.System.Text.StringBuilder()
            Dim spaces = 0
            For i = 0 To text.Length
                Dim ch = If(i < text.Length, text(i), ControlChars.NullChar)
                If ch = " "c AndAlso (i = 0 OrElse text(i - 1) = " "c OrElse i = text.Length - 1) Then
                    spaces += 1
                    Continue For
                End If
                If spaces > 0 OrElse ch = ControlChars.Tab OrElse i = text.Length Then
                    If plain.Length > 0 Then parent.Add(New XText(plain.ToString()))
                    plain.Clear()
                End If
                If spaces > 0 Then
                    Dim s As New XElement(NsText + "s")
                    If spaces > 1 Then s.Add(New XAttribute(NsText + "c", spaces))
                    parent.Add(s)
                    spaces = 0
                End If
                If ch = ControlChars.Tab Then
                    parent.Add(New XElement(NsText + "tab"))
                ElseIf i < text.Length Then
                    plain.Append(ch)
                End If
            Next
        End Sub

        Private Shared Function StylesXml() As XDocument
            Return New XDocument(New XElement(NsOffice + "document-styles", NamespaceDeclarations(),
                New XElement(NsOffice + "styles")))
        End Function

        Private Shared Function MetaXml() As XDocument
            Return New XDocument(New XElement(NsOffice + "document-meta",
                New XAttribute(XNamespace.Xmlns + "office", NsOffice.NamespaceName),
                New XAttribute(XNamespace.Xmlns + "meta", NsMeta.NamespaceName),
                New XAttribute(NsOffice + "version", "1.2"),
                New XElement(NsOffice + "meta",
                    New XElement(NsMeta + "generator", "MultiLang"),
                    New XElement(NsMeta + "creation-date", DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss")))))
        End Function

        Private Shared Function ManifestXml() As XDocument
            Dim fileEntry = Function(path As String, type As String) New XElement(NsManifest + "file-entry",
                New XAttribute(NsManifest + "full-path", path), New XAttribute(NsManifest + "media-type", type))
            Dim root = fileEntry("/", MimeType)
            root.Add(New XAttribute(NsManifest + "version", "1.2"))
            Return New XDocument(New XElement(NsManifest + "manifest",
                New XAttribute(XNamespace.Xmlns + "manifest", NsManifest.NamespaceName),
                New XAttribute(NsManifest + "version", "1.2"),
                root,
                fileEntry("content.xml", "text/xml"),
                fileEntry("styles.xml", "text/xml"),
                fileEntry("meta.xml", "text/xml")))
        End Function

#End Region

#Region "Reading"

        ''' <summary>Loads the tables of an .ods file.</summary>
        Public Sub Load(fileName As String)
            ' Only content.xml is read. Styles stays empty after loading, and each style that a
            ' table, cell or span names becomes a new object that holds only that name, without
            ' properties. AODL's import, by contrast, also reads the document's styles.
            [New]()
            Dim content As XDocument
            Using zip = ZipFile.OpenRead(fileName)
                Dim entry = zip.GetEntry("content.xml")
                If entry Is Nothing Then Throw New InvalidDataException("Not an OpenDocument file (no content.xml): " & fileName)
                Using s = entry.Open()
                    content = XDocument.Load(s, LoadOptions.PreserveWhitespace)
                End Using
            End Using

            Dim spreadsheet = content.Root.Element(NsOffice + "body")?.Element(NsOffice + "spreadsheet")
            If spreadsheet IsNot Nothing Then
                For Each te In spreadsheet.Elements(NsTable + "table")
                    TableCollection.Add(ReadTable(te))
                Next
            End If
            _IsLoadedFile = True
        End Sub

        Private Function ReadTable(te As XElement) As Table
            Dim t As New Table(Me, CStr(te.Attribute(NsTable + "name")), CStr(te.Attribute(NsTable + "style-name")))
            Dim emptyRows = 0
            Dim maxCells = 0
            For Each re In RowElements(te)
                Dim repeat = Repeated(re, "number-rows-repeated")
                Dim cells = ReadCells(re)
                If cells.Count = 0 Then
                    ' empty rows count only when a row with content follows
                    emptyRows += repeat
                    Continue For
                End If
                For i = 1 To emptyRows
                    t.RowCollection.Add(New Row())
                Next
                emptyRows = 0
                For i = 1 To repeat
                    Dim r As New Row()
                    For Each c In cells
                        r.CellCollection.Add(CopyCell(c))
                    Next
                    t.RowCollection.Add(r)
                Next
                maxCells = Math.Max(maxCells, cells.Count)
            Next

            ' columns as declared, but none past the last cell with content
            Dim columnCount = 0
            For Each ce In ColumnElements(te)
                columnCount += Repeated(ce, "number-columns-repeated")
                If columnCount >= maxCells Then Exit For
            Next
            t.EnsureColumns(Math.Max(Math.Min(columnCount, maxCells), maxCells))
            Return t
        End Function

        ''' <summary>The rows of a table, also those inside header-row, row and row-group elements.</summary>
        Private Shared Iterator Function RowElements(parent As XElement) As IEnumerable(Of XElement)
            For Each e In parent.Elements()
                If e.Name = NsTable + "table-row" Then
                    Yield e
                ElseIf e.Name = NsTable + "table-header-rows" OrElse e.Name = NsTable + "table-rows" OrElse e.Name = NsTable + "table-row-group" Then
                    For Each r In RowElements(e)
                        Yield r
                    Next
                End If
            Next
        End Function

        Private Shared Iterator Function ColumnElements(parent As XElement) As IEnumerable(Of XElement)
            For Each e In parent.Elements()
                If e.Name = NsTable + "table-column" Then
                    Yield e
                ElseIf e.Name = NsTable + "table-header-columns" OrElse e.Name = NsTable + "table-columns" OrElse e.Name = NsTable + "table-column-group" Then
                    For Each c In ColumnElements(e)
                        Yield c
                    Next
                End If
            Next
        End Function

        Private Shared Function Repeated(e As XElement, attribute As String) As Integer
            Dim n As Integer
            If Integer.TryParse(CStr(e.Attribute(NsTable + attribute)), n) AndAlso n > 1 Then Return n
            Return 1
        End Function

        ''' <summary>The cells of a row, repeats expanded, without the empty cells at its end.</summary>
        Private Function ReadCells(re As XElement) As List(Of Cell)
            Dim cells As New List(Of Cell)()
            Dim emptyCells = 0
            For Each ce In re.Elements()
                If ce.Name <> NsTable + "table-cell" AndAlso ce.Name <> NsTable + "covered-table-cell" Then Continue For
                Dim repeat = Repeated(ce, "number-columns-repeated")
                Dim cell = ReadCell(ce)
                If cell.IsEmpty Then
                    emptyCells += repeat
                    Continue For
                End If
                For i = 1 To emptyCells
                    cells.Add(New Cell(Me))
                Next
                emptyCells = 0
                cells.Add(cell)
                For i = 2 To repeat
                    cells.Add(CopyCell(cell))
                Next
            Next
            Return cells
        End Function

        Private Function CopyCell(c As Cell) As Cell
            Dim copy As New Cell(Me) With {.CellStyle = c.CellStyle}
            For i = 0 To c.Content.Count - 1
                copy.Content.Add(c.Content(i))
            Next
            Return copy
        End Function

        Private Function ReadCell(ce As XElement) As Cell
            Dim cell As New Cell(Me)
            Dim styleName = CStr(ce.Attribute(NsTable + "style-name"))
            If styleName IsNot Nothing Then cell.CellStyle = New CellStyle(Me, styleName)
            Dim paragraphs = ce.Elements(NsText + "p").ToList()
            If paragraphs.Count > 0 Then cell.Content.Add(ReadParagraph(paragraphs))
            Return cell
        End Function

        ''' <summary>The text of a cell as one paragraph: its lines (text:p elements) joined by line
        ''' ends; plain text as SimpleText, text in a text:span as FormatedText with that span's
        ''' style; neighbouring runs of the same style make one run.</summary>
        Private Function ReadParagraph(lines As List(Of XElement)) As Paragraph
            Dim styles As New List(Of String)()
            Dim texts As New List(Of Global.System.Text.StringBuilder)()
            Dim append = Sub(style As String, s As String)
                             If styles.Count = 0 OrElse styles(styles.Count - 1) <> style Then
                                 styles.Add(style)
                                 texts.Add(New Global.System.Text.StringBuilder())
                             End If
                             texts(texts.Count - 1).Append(s)
                         End Sub
            For li = 0 To lines.Count - 1
                If li > 0 Then append(If(styles.Count = 0, Nothing, styles(styles.Count - 1)), ControlChars.CrLf)
                For Each node In lines(li).Nodes()
                    Dim sb As New Global.System.Text.StringBuilder()
                    Dim span = TryCast(node, XElement)
                    If span IsNot Nothing AndAlso span.Name = NsText + "span" Then
                        AppendText(span, sb)
                        append(If(CStr(span.Attribute(NsText + "style-name")), ""), sb.ToString())
                    Else
                        AppendNodeText(node, sb)
                        append(Nothing, sb.ToString())
                    End If
                Next
            Next

            Dim para As New Paragraph(Me)
            For i = 0 To styles.Count - 1
                If styles(i) Is Nothing Then
                    para.TextContent.Add(New SimpleText(Me, texts(i).ToString()))
                Else
                    para.TextContent.Add(New FormatedText(Me, New TextStyle(Me, styles(i)), texts(i).ToString()))
                End If
            Next
            Return para
        End Function

        Private Shared Sub AppendText(e As XElement, sb As Global.System.Text.StringBuilder)
            For Each node In e.Nodes()
                AppendNodeText(node, sb)
            Next
        End Sub

        ''' <summary>Text as written (spreadsheet programs write the blanks they keep), text:s as
        ''' blanks, text:tab as a tab, text:line-break as a line end.</summary>
        Private Shared Sub AppendNodeText(node As XNode, sb As Global.System.Text.StringBuilder)
            Dim tx = TryCast(node, XText)
            If tx IsNot Nothing Then
                sb.Append(tx.Value)
                Return
            End If
            Dim e = TryCast(node, XElement)
            If e Is Nothing Then Return
            If e.Name = NsText + "s" Then
                Dim n As Integer
                If Not Integer.TryParse(CStr(e.Attribute(NsText + "c")), n) OrElse n < 1 Then n = 1
                sb.Append(" "c, n)
            ElseIf e.Name = NsText + "tab" Then
                sb.Append(ControlChars.Tab)
            ElseIf e.Name = NsText + "line-break" Then
                sb.Append(ControlChars.CrLf)
            ElseIf e.Name.Namespace = NsOffice AndAlso e.Name.LocalName = "annotation" Then
                ' a comment is not part of the cell's text
            Else
                AppendText(e, sb)
            End If
        End Sub

#End Region

        Public Sub Dispose() Implements IDisposable.Dispose
            [New]()
        End Sub
    End Class

End Namespace
