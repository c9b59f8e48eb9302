' Stand-in for AODL's styles (AODL.Document.Styles): cell styles, text styles, and the column and
' table styles a spreadsheet table makes. Only the properties MultiLang sets; they are written
' to the .ods as ODF style properties.
Namespace AODL.Document.Styles

    Public Interface IStyle
        ReadOnly Property StyleName As String
    End Interface

    ''' <summary>The styles of a document, written into its content.xml.</summary>
    Public Class StyleCollection
        Inherits Collections.ObjectModel.Collection(Of IStyle)
    End Class

    Public Class CellProperties
        Public Property BackgroundColor As String
        Public Property BorderLeft As String
        Public Property BorderRight As String
        Public Property Padding As String
    End Class

    ''' <summary>A style of family table-cell.</summary>
    Public Class CellStyle
        Implements IStyle

        Public Sub New(document As SpreadsheetDocuments.SpreadsheetDocument, styleName As String)
            Me.StyleName = styleName
        End Sub

        Public ReadOnly Property StyleName As String Implements IStyle.StyleName
        Public ReadOnly Property CellProperties As New CellProperties()
    End Class

    Public Class TextProperties
        Public Property FontSize As String
        ''' <summary>The font style, e.g. "italic".</summary>
        Public Property Italic As String
    End Class

    ''' <summary>A style of family text.</summary>
    Public Class TextStyle
        Implements IStyle

        Public Sub New(document As SpreadsheetDocuments.SpreadsheetDocument, styleName As String)
            Me.StyleName = styleName
        End Sub

        Public ReadOnly Property StyleName As String Implements IStyle.StyleName
        Public ReadOnly Property TextProperties As New TextProperties()
    End Class

    Public Class ColumnProperties
        ''' <summary>The column width, e.g. "6cm".</summary>
        Public Property Width As String
    End Class

    ''' <summary>A style of family table-column.</summary>
    Public Class ColumnStyle
        Implements IStyle

        Public Sub New(styleName As String)
            Me.StyleName = styleName
        End Sub

        Public ReadOnly Property StyleName As String Implements IStyle.StyleName
        Public ReadOnly Property ColumnProperties As New ColumnProperties()
    End Class

End Namespace
