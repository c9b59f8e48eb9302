' Stands in for the Visual Studio text editor's buffer behind a document: the text of one file on
' disk, edited through edit points, saved back on Save. Line breaks are held as one character
' (vbLf), as Visual Studio counts them in AbsoluteCharOffset and CharLeft/CharRight; they are
' written back in the file's own style.
Imports System.IO
Imports System.Text

Public Class TextBuffer

    Private Shared ReadOnly Buffers As New Dictionary(Of String, TextBuffer)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>The DTE the buffers' points and documents report.</summary>
    Public Shared Property HostDte As EnvDTE.DTE

    Public ReadOnly FullName As String
    Private ReadOnly mText As New StringBuilder()
    Private mNewLine As String = vbCrLf
    Private mEncoding As Encoding = New UTF8Encoding(True)
    Private mStamp As DateTime
    Private mLineStarts As List(Of Integer)
    Private mTextCache As String
    Private ReadOnly mPoints As New List(Of WeakReference)
    Private mDocument As DocumentStandIn

    ''' <summary>Changes each time the text changes, so parsed views know when to parse again.</summary>
    Public Property Version As Integer
    ''' <summary>True while the text holds edits not written to disk.</summary>
    Public Property Dirty As Boolean
    ''' <summary>The project item of the file, when known.</summary>
    Public Property ProjectItem As EnvDTE.ProjectItem

    Private Sub New(path As String)
        FullName = path
        Load()
    End Sub

    ''' <summary>
    ''' The buffer of a file. A buffer without unsaved edits is read again when the file on disk
    ''' changed since it was read (the package also writes files directly).
    ''' </summary>
    Public Shared Function ForFile(path As String) As TextBuffer
        path = IO.Path.GetFullPath(path)
        Dim B As TextBuffer = Nothing
        SyncLock Buffers
            If Not Buffers.TryGetValue(path, B) Then
                B = New TextBuffer(path)
                Buffers.Add(path, B)
                Return B
            End If
        End SyncLock
        If Not B.Dirty AndAlso File.Exists(path) AndAlso File.GetLastWriteTimeUtc(path) <> B.mStamp Then B.Load()
        Return B
    End Function

    ''' <summary>The buffer of a file if one was made, else Nothing.</summary>
    Public Shared Function Existing(path As String) As TextBuffer
        Dim B As TextBuffer = Nothing
        SyncLock Buffers
            Buffers.TryGetValue(IO.Path.GetFullPath(path), B)
        End SyncLock
        Return B
    End Function

    ''' <summary>Every buffer made so far (for File.SaveAll).</summary>
    Public Shared Function All() As List(Of TextBuffer)
        SyncLock Buffers
            Return New List(Of TextBuffer)(Buffers.Values)
        End SyncLock
    End Function

    ''' <summary>(Re)reads the file; points are kept inside the new text.</summary>
    Public Sub Load()
        Dim Raw As String = ""
        If File.Exists(FullName) Then
            Dim Bytes As Byte() = File.ReadAllBytes(FullName)
            Using Reader As New StreamReader(New MemoryStream(Bytes), New UTF8Encoding(False), True)
                Raw = Reader.ReadToEnd()
                If Bytes.Length >= 3 AndAlso Bytes(0) = &HEF AndAlso Bytes(1) = &HBB AndAlso Bytes(2) = &HBF Then
                    mEncoding = New UTF8Encoding(True)
                ElseIf TypeOf Reader.CurrentEncoding Is UTF8Encoding Then
                    mEncoding = New UTF8Encoding(False)
                Else
                    mEncoding = Reader.CurrentEncoding
                End If
            End Using
            mStamp = File.GetLastWriteTimeUtc(FullName)
        End If
        mNewLine = If(Raw.Contains(vbCrLf) OrElse Not Raw.Contains(vbLf), vbCrLf, vbLf)
        mText.Clear()
        mText.Append(Normalize(Raw))
        Changed()
        Dirty = False
        For Each P As TextPointStandIn In LivePoints()
            If P.Pos > mText.Length Then P.Pos = mText.Length
        Next
    End Sub

    ''' <summary>Writes the text back to the file in its own line-break style and encoding.</summary>
    Public Sub Save()
        File.WriteAllText(FullName, mText.ToString().Replace(vbLf, mNewLine), mEncoding)
        mStamp = File.GetLastWriteTimeUtc(FullName)
        Dirty = False
    End Sub

    Private Shared Function Normalize(s As String) As String
        If s Is Nothing Then Return ""
        Return s.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
    End Function

    Private Sub Changed()
        mLineStarts = Nothing
        mTextCache = Nothing
        Version += 1
    End Sub

    ''' <summary>The text with line breaks as single vbLf characters.</summary>
    Public ReadOnly Property Text As String
        Get
            If mTextCache Is Nothing Then mTextCache = mText.ToString()
            Return mTextCache
        End Get
    End Property

    Public ReadOnly Property Length As Integer
        Get
            Return mText.Length
        End Get
    End Property

    ''' <summary>The file's line-break string, used for text handed out.</summary>
    Public ReadOnly Property NewLine As String
        Get
            Return mNewLine
        End Get
    End Property

    ''' <summary>Text between two offsets (either order), with the file's line breaks.</summary>
    Public Function GetText(a As Integer, b As Integer) As String
        Dim S As Integer = Math.Max(0, Math.Min(a, b))
        Dim E As Integer = Math.Min(mText.Length, Math.Max(a, b))
        Return mText.ToString(S, E - S).Replace(vbLf, mNewLine)
    End Function

#Region "Lines"

    Private Function Starts() As List(Of Integer)
        If mLineStarts Is Nothing Then
            Dim L As New List(Of Integer) From {0}
            For i As Integer = 0 To mText.Length - 1
                If mText(i) = ControlChars.Lf Then L.Add(i + 1)
            Next
            mLineStarts = L
        End If
        Return mLineStarts
    End Function

    Public ReadOnly Property LineCount As Integer
        Get
            Return Starts().Count
        End Get
    End Property

    ''' <summary>Offset of the first character of a 1-based line (clamped to the document).</summary>
    Public Function LineStart(line As Integer) As Integer
        Dim S As List(Of Integer) = Starts()
        line = Math.Max(1, Math.Min(line, S.Count))
        Return S(line - 1)
    End Function

    ''' <summary>Number of characters of a 1-based line, without its line break.</summary>
    Public Function LineLength(line As Integer) As Integer
        Dim S As List(Of Integer) = Starts()
        line = Math.Max(1, Math.Min(line, S.Count))
        Dim EndPos As Integer = If(line < S.Count, S(line) - 1, mText.Length)
        Return EndPos - S(line - 1)
    End Function

    ''' <summary>1-based line of an offset.</summary>
    Public Function LineOf(pos As Integer) As Integer
        Dim S As List(Of Integer) = Starts()
        Dim i As Integer = S.BinarySearch(pos)
        If i < 0 Then i = (Not i) - 1
        Return i + 1
    End Function

    ''' <summary>Offset of a 1-based line and 1-based character offset, clamped to the line.</summary>
    Public Function OffsetOf(line As Integer, charOffset As Integer) As Integer
        Return LineStart(line) + Math.Max(0, Math.Min(charOffset - 1, LineLength(line)))
    End Function

#End Region

#Region "Edits and points"

    Friend Sub Track(p As TextPointStandIn)
        SyncLock mPoints
            If mPoints.Count > 256 AndAlso mPoints.Count Mod 256 = 0 Then mPoints.RemoveAll(Function(w) Not w.IsAlive)
            mPoints.Add(New WeakReference(p))
        End SyncLock
    End Sub

    Private Function LivePoints() As List(Of TextPointStandIn)
        Dim L As New List(Of TextPointStandIn)
        SyncLock mPoints
            mPoints.RemoveAll(Function(w) Not w.IsAlive)
            For Each W As WeakReference In mPoints
                Dim P As TextPointStandIn = TryCast(W.Target, TextPointStandIn)
                If P IsNot Nothing Then L.Add(P)
            Next
        End SyncLock
        Return L
    End Function

    ''' <summary>
    ''' Replaces the text between two offsets. Points before the range stay, points after it move
    ''' with the text, points inside go to its start; the point Mover (if any) goes to the end of
    ''' the new text, as an edit point does after Insert.
    ''' </summary>
    Public Sub Replace(a As Integer, b As Integer, newText As String, Optional mover As TextPointStandIn = Nothing)
        Dim S As Integer = Math.Max(0, Math.Min(a, b))
        Dim E As Integer = Math.Min(mText.Length, Math.Max(a, b))
        Dim T As String = Normalize(newText)
        mText.Remove(S, E - S)
        mText.Insert(S, T)
        Dim Delta As Integer = T.Length - (E - S)
        For Each P As TextPointStandIn In LivePoints()
            If P Is mover Then
                P.Pos = S + T.Length
            ElseIf P.Pos >= E AndAlso (P.Pos > S OrElse E > S) Then
                P.Pos += Delta
            ElseIf P.Pos > S Then
                P.Pos = S
            End If
        Next
        Changed()
        Dirty = True
    End Sub

#End Region

    ''' <summary>The document over this buffer (one per file, open or not).</summary>
    Public ReadOnly Property Document As DocumentStandIn
        Get
            If mDocument Is Nothing Then mDocument = New DocumentStandIn(Me)
            Return mDocument
        End Get
    End Property

    Public ReadOnly Property TextDocument As TextDocumentStandIn
        Get
            Return Document.TextDocument
        End Get
    End Property

    ''' <summary>A new edit point at an offset.</summary>
    Public Function PointAt(pos As Integer) As TextPointStandIn
        Return New TextPointStandIn(Me, pos)
    End Function

End Class
