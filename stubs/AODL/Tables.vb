' Stand-in for AODL's spreadsheet tables (AODL.Document.Content.Tables): a table of rows of cells,
' with its columns and their styles.
Imports AODL.Document.Styles

Namespace AODL.Document.Content.Tables

    Public Class Cell
        Public Sub New(document As SpreadsheetDocuments.SpreadsheetDocument)
        End Sub

        Public Property CellStyle As CellStyle
        Public ReadOnly Property Content As IContentCollection = New ContentCollection()

        Friend ReadOnly Property IsEmpty As Boolean
            Get
                Return Content.Count = 0
            End Get
        End Property
    End Class

    Public Class CellCollection
        Inherits Collections.ObjectModel.Collection(Of Cell)
    End Class

    Public Class Row
        Public ReadOnly Property CellCollection As New CellCollection()
    End Class

    Public Class RowCollection
        Inherits Collections.ObjectModel.Collection(Of Row)
    End Class

    Public Class Column
        Public Sub New()
            ' the writer names the column styles of a document when it saves
            ColumnStyle = New ColumnStyle("")
        End Sub

        Public ReadOnly Property ColumnStyle As ColumnStyle
    End Class

    Public Class ColumnCollection
        Inherits Collections.ObjectModel.Collection(Of Column)
    End Class

    Public Class Table
        Implements IDisposable

        Private ReadOnly mDocument As SpreadsheetDocuments.SpreadsheetDocument

        Public Sub New(document As SpreadsheetDocuments.SpreadsheetDocument, name As String, styleName As String)
            mDocument = document
            Me.Name = name
            Me.StyleName = styleName
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property StyleName As String
        Public ReadOnly Property RowCollection As New RowCollection()
        Public ReadOnly Property ColumnCollection As New ColumnCollection()

        Public Function CreateCell() As Cell
            Return New Cell(mDocument)
        End Function

        ''' <summary>Puts the cell at (row, col), adding empty rows, cells and columns up to there.</summary>
        Public Sub InsertCellAt(row As Integer, col As Integer, cell As Cell)
            While RowCollection.Count <= row
                RowCollection.Add(New Row())
            End While
            Dim cells = RowCollection(row).CellCollection
            While cells.Count <= col
                cells.Add(CreateCell())
            End While
            cells(col) = cell
            EnsureColumns(col + 1)
        End Sub

        Friend Sub EnsureColumns(count As Integer)
            While ColumnCollection.Count < count
                ColumnCollection.Add(New Column())
            End While
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            RowCollection.Clear()
            ColumnCollection.Clear()
        End Sub
    End Class

    Public Class TableCollection
        Inherits Collections.ObjectModel.Collection(Of Table)
    End Class

End Namespace
