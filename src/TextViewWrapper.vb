Imports EnvDTE

''' <summary>
''' Gives access to the text of one project item through its EnvDTE TextDocument. A document that
''' is not open yet is opened in the code view; on Dispose it is closed again, and SaveConditional
''' saves it only in that case, so a document the user has open keeps its unsaved state.
''' </summary>
Friend Class TextViewWrapper
    Implements IDisposable

    Private mPit As ProjectItem
    Private mTextDoc As TextDocument = Nothing
    Private mWindow As Window = Nothing
    Private mWasOpen As Boolean
    Private mDisposed As Boolean = False

    ''' <summary>
    ''' Opens the text of Pit. With ShowWindow the opened window is made visible; otherwise a
    ''' document opened here stays hidden.
    ''' </summary>
    Public Sub New(ByVal Pit As ProjectItem, ByVal ShowWindow As Boolean)
        mPit = Pit
        mWasOpen = Pit.IsOpen(EnvDTE.Constants.vsViewKindCode) OrElse Pit.IsOpen(EnvDTE.Constants.vsViewKindTextView)
        If Not mWasOpen Then
            mWindow = Pit.Open(EnvDTE.Constants.vsViewKindCode)
            If ShowWindow AndAlso mWindow IsNot Nothing Then
                mWindow.Visible = True
            End If
        End If
        GetTextDocument()
    End Sub

    Private Sub GetTextDocument()
        Dim Doc As Document = mPit.Document
        If Doc IsNot Nothing Then
            mTextDoc = TryCast(Doc.Object("TextDocument"), TextDocument)
        End If
    End Sub

    Public ReadOnly Property ProjectItem() As ProjectItem
        Get
            Return mPit
        End Get
    End Property

    Public ReadOnly Property TextDoc() As TextDocument
        Get
            Return mTextDoc
        End Get
    End Property

    Public ReadOnly Property StartTextPoint() As TextPoint
        Get
            Return mTextDoc.StartPoint
        End Get
    End Property

    Public ReadOnly Property EndTextPoint() As TextPoint
        Get
            Return mTextDoc.EndPoint
        End Get
    End Property

    ''' <summary>
    ''' A new edit point at the start of the document.
    ''' </summary>
    Public ReadOnly Property StartEditPoint() As EditPoint
        Get
            Return mTextDoc.StartPoint.CreateEditPoint()
        End Get
    End Property

    Public Property FullText() As String
        Get
            Return mTextDoc.StartPoint.CreateEditPoint().GetText(mTextDoc.EndPoint)
        End Get
        Set(value As String)
            mTextDoc.StartPoint.CreateEditPoint().ReplaceText(mTextDoc.EndPoint, value, 0)
        End Set
    End Property

    Public Function LineCount() As Integer
        Return mTextDoc.EndPoint.Line
    End Function

    ''' <summary>
    ''' An edit point at Line and Offset, both counted from 1 as in EnvDTE.
    ''' </summary>
    Public Function EditPointAtLineAndOffset(ByVal Line As Integer, ByVal Offset As Integer) As EditPoint
        Dim ep As EditPoint = mTextDoc.StartPoint.CreateEditPoint()
        ep.MoveToLineAndOffset(Line, Offset)
        Return ep
    End Function

    ''' <summary>
    ''' Inserts Text at ep; ep moves behind the inserted text.
    ''' </summary>
    Public Sub Insert(ByVal ep As EditPoint, ByVal Text As String)
        ep.Insert(Text)
    End Sub

    ''' <summary>
    ''' Inserts Text followed by a line break at ep, so that a point at the start of a line gets a
    ''' new line before that line. Without Text an empty line is inserted.
    ''' </summary>
    Public Sub InsertLine(ByVal ep As EditPoint, Optional ByVal Text As String = "")
        ep.Insert(Text & vbCrLf)
    End Sub

    ''' <summary>
    ''' Deletes from ep to EndPoint, or Count characters (negative: to the left).
    ''' </summary>
    Public Sub Delete(ByVal ep As EditPoint, ByVal PointOrCount As Object)
        ep.Delete(PointOrCount)
    End Sub

    Public Sub ReplaceText(ByVal ep As EditPoint, ByVal PointOrCount As Object, ByVal Text As String, ByVal Flags As Integer)
        ep.ReplaceText(PointOrCount, Text, Flags)
    End Sub

    Public Sub ReplacePattern(ByVal ep As EditPoint, ByVal EndPoint As TextPoint, ByVal Pattern As String, ByVal Replacement As String, ByVal Flags As Integer)
        Dim Tags As TextRanges = Nothing
        ep.ReplacePattern(EndPoint, Pattern, Replacement, Flags, Tags)
    End Sub

    ''' <summary>
    ''' An HTML page may be shown in its design view, where it has no text document; this switches
    ''' it to its source so that the edit points reach the markup.
    ''' </summary>
    Public Sub EnsureHtmlVisible()
        If mTextDoc Is Nothing Then
            Dim Wnd As Window = mPit.Open(EnvDTE.Constants.vsViewKindTextView)
            If mWindow Is Nothing AndAlso Not mWasOpen Then mWindow = Wnd
            GetTextDocument()
        End If
    End Sub

    Public Sub Save()
        If mPit.Document IsNot Nothing Then
            mPit.Document.Save()
        End If
    End Sub

    ''' <summary>
    ''' Saves the document only when this wrapper opened it.
    ''' </summary>
    Public Sub SaveConditional()
        If Not mWasOpen Then
            Save()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not mDisposed Then
            mDisposed = True
            If Not mWasOpen AndAlso mWindow IsNot Nothing Then
                mWindow.Close(vsSaveChanges.vsSaveChangesNo)
            End If
            mWindow = Nothing
            mTextDoc = Nothing
        End If
    End Sub
End Class
