' Stand-in for AODL's text content (AODL.Document.Content.Text and the content interfaces of
' AODL.Document.Content): paragraphs holding plain and formatted text.
Namespace AODL.Document.Content

    ''' <summary>Something a cell holds (here: a paragraph).</summary>
    Public Interface IContent
    End Interface

    Public Interface IContentCollection
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(index As Integer) As IContent
        Sub Add(content As IContent)
    End Interface

    Friend Class ContentCollection
        Implements IContentCollection

        Friend ReadOnly Items As New List(Of IContent)()

        Public ReadOnly Property Count As Integer Implements IContentCollection.Count
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As IContent Implements IContentCollection.Item
            Get
                Return Items(index)
            End Get
        End Property

        Public Sub Add(content As IContent) Implements IContentCollection.Add
            Items.Add(content)
        End Sub
    End Class

End Namespace

Namespace AODL.Document.Content.Text

    ''' <summary>A run of text in a paragraph.</summary>
    Public Interface IText
        Property Text As String
    End Interface

    Public Class TextCollection
        Inherits Collections.ObjectModel.Collection(Of IText)
    End Class

    ''' <summary>Text without a style of its own.</summary>
    Public Class SimpleText
        Implements IText

        Public Sub New(document As SpreadsheetDocuments.SpreadsheetDocument, text As String)
            Me.Text = text
        End Sub

        Public Property Text As String Implements IText.Text
    End Class

    ''' <summary>Text with a text style (written as a text:span).</summary>
    Public Class FormatedText
        Implements IText

        ''' <summary>
        ''' Takes a text style the caller has already built; in AODL the constructor takes a style
        ''' name instead and makes the text style itself, which is then reached through TextStyle.
        ''' </summary>
        Public Sub New(document As SpreadsheetDocuments.SpreadsheetDocument, textStyle As Styles.TextStyle, text As String)
            Me.TextStyle = textStyle
            Me.Text = text
        End Sub

        Public Property Text As String Implements IText.Text
        Public ReadOnly Property TextStyle As Styles.TextStyle
    End Class

    ''' <summary>A paragraph (text:p).</summary>
    Public Class Paragraph
        Implements IContent

        Public Sub New(document As SpreadsheetDocuments.SpreadsheetDocument)
        End Sub

        Public ReadOnly Property TextContent As New TextCollection()
    End Class

    Public NotInheritable Class ParagraphBuilder
        Private Sub New()
        End Sub

        Public Shared Function CreateSpreadsheetParagraph(document As SpreadsheetDocuments.SpreadsheetDocument) As Paragraph
            Return New Paragraph(document)
        End Function
    End Class

End Namespace
