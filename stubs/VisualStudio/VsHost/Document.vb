' Stands in for Visual Studio's open documents (EnvDTE.Documents, Document, TextDocument) and
' their editor windows (EnvDTE.Window with a TextWindow or, for a form's designer view, an
' IDesignerHost as its Object). A document is the TextBuffer of a file; Save writes it to disk
' (and, for a form, what its designer changed), Close with vsSaveChangesNo drops the edits.
Imports System.ComponentModel.Design

Public Class DocumentsStandIn
    Implements EnvDTE.Documents

    Private Shared mInstance As DocumentsStandIn
    Private ReadOnly Open As New List(Of DocumentStandIn)

    ''' <summary>The host's one collection of open documents.</summary>
    Public Shared ReadOnly Property Instance As DocumentsStandIn
        Get
            If mInstance Is Nothing Then mInstance = New DocumentsStandIn()
            Return mInstance
        End Get
    End Property

    Public Property ActiveDocument As DocumentStandIn
    Public Property ActiveWindow As DocumentWindowStandIn

    ''' <summary>
    ''' Opens a file in a view (ProjectItem.Open, File.OpenFile, View.ViewDesigner): the designer
    ''' view when asked for and the file's form can be loaded, else the text view. An already open
    ''' window of that view is reused.
    ''' </summary>
    Public Function OpenFile(path As String, pit As EnvDTE.ProjectItem, viewKind As String) As DocumentWindowStandIn
        Dim Buffer As TextBuffer = TextBuffer.ForFile(path)
        If pit IsNot Nothing Then Buffer.ProjectItem = pit
        Dim Doc As DocumentStandIn = Buffer.Document
        Dim WantDesigner As Boolean = String.Equals(viewKind, EnvDTE.Constants.vsViewKindDesigner, StringComparison.OrdinalIgnoreCase)
        Dim Wnd As DocumentWindowStandIn = Doc.WindowOfKind(WantDesigner)
        If Wnd Is Nothing Then
            Dim Host As DesignerHostStandIn = Nothing
            If WantDesigner Then Host = DesignerHostStandIn.Load(Buffer.FullName, Buffer.ProjectItem)
            Wnd = New DocumentWindowStandIn(Doc, Host)
            Doc.WindowList.Add(Wnd)
        End If
        If Not Open.Contains(Doc) Then Open.Add(Doc)
        Wnd.MakeActive()
        Return Wnd
    End Function

    ''' <summary>
    ''' A project item the user opens from the main window (File > Open Item): ProjectItem.Open in the view,
    ''' Window.Activate, and WindowActivated as the focus moves from the main window to the document.
    ''' </summary>
    Public Function OpenForUser(pit As EnvDTE.ProjectItem, viewKind As String) As EnvDTE.Window
        Dim Previous As DocumentWindowStandIn = ActiveWindow
        Dim Wnd As DocumentWindowStandIn = CType(pit.Open(viewKind), DocumentWindowStandIn)
        Wnd.Activate()
        Wnd.RaiseActivated(If(Previous Is Wnd, Nothing, Previous))
        Return Wnd
    End Function

    ''' <summary>Whether the file is open in a view (vsViewKindAny/Primary: in any view).</summary>
    Public Function IsOpen(path As String, viewKind As String) As Boolean
        Dim Doc As DocumentStandIn = Find(path)
        If Doc Is Nothing Then Return False
        Select Case viewKind.ToUpperInvariant()
            Case EnvDTE.Constants.vsViewKindDesigner.ToUpperInvariant()
                Return Doc.WindowOfKind(True) IsNot Nothing
            Case EnvDTE.Constants.vsViewKindCode.ToUpperInvariant(), EnvDTE.Constants.vsViewKindTextView.ToUpperInvariant()
                Return Doc.WindowOfKind(False) IsNot Nothing
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>The open document of a file, or Nothing.</summary>
    Public Function Find(path As String) As DocumentStandIn
        Dim Full As String = IO.Path.GetFullPath(path)
        Return Open.Find(Function(d) String.Equals(d.FullName, Full, StringComparison.OrdinalIgnoreCase))
    End Function

    Friend Sub Closed(doc As DocumentStandIn)
        Open.Remove(doc)
        If ActiveDocument Is doc Then
            ActiveDocument = If(Open.Count > 0, Open(Open.Count - 1), Nothing)
            ActiveWindow = If(ActiveDocument IsNot Nothing AndAlso ActiveDocument.WindowList.Count > 0, ActiveDocument.WindowList(0), Nothing)
        End If
    End Sub

    ''' <summary>The windows of the open documents (for DTE.Windows).</summary>
    Public Function Windows() As List(Of EnvDTE.Window)
        Return Open.SelectMany(Function(d) d.WindowList).Cast(Of EnvDTE.Window)().ToList()
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements EnvDTE.Documents.GetEnumerator, System.Collections.IEnumerable.GetEnumerator
        Return New List(Of DocumentStandIn)(Open).GetEnumerator()
    End Function
    ''' <summary>A document by full path, file name or 1-based index; throws when it is not open.</summary>
    Public Function Item(ByVal [index] As Object) As EnvDTE.Document Implements EnvDTE.Documents.Item
        Dim Doc As DocumentStandIn
        If TypeOf index Is String Then
            Dim S As String = CStr(index)
            Doc = Open.Find(Function(d) String.Equals(d.Name, S, StringComparison.OrdinalIgnoreCase))
            If Doc Is Nothing AndAlso S.IndexOfAny({"/"c, "\"c}) >= 0 Then Doc = Find(S)
        Else
            Dim i As Integer = CInt(index)
            Doc = If(i >= 1 AndAlso i <= Open.Count, Open(i - 1), Nothing)
        End If
        If Doc Is Nothing Then Throw New ArgumentException("The document is not open: " & CStr(index))
        Return Doc
    End Function
    Public Sub CloseAll(Optional ByVal [Save] As EnvDTE.vsSaveChanges = EnvDTE.vsSaveChanges.vsSaveChangesPrompt) Implements EnvDTE.Documents.CloseAll
        For Each D As DocumentStandIn In New List(Of DocumentStandIn)(Open)
            D.Close(Save)
        Next
    End Sub
    ''' <summary>Saves every changed document, and every changed buffer edited through the code model.</summary>
    Public Sub SaveAll() Implements EnvDTE.Documents.SaveAll
        For Each D As DocumentStandIn In New List(Of DocumentStandIn)(Open)
            D.Save()
        Next
        For Each B As TextBuffer In TextBuffer.All()
            If B.Dirty Then B.Save()
        Next
    End Sub
    Public Function Open1(ByVal [PathName] As String, Optional ByVal [Kind] As String = "Auto", Optional ByVal [ReadOnly] As Boolean = False) As EnvDTE.Document Implements EnvDTE.Documents.Open
        ' Kind and ReadOnly are ignored, and the file opens in the text view even for a form,
        ' whose primary view in Visual Studio is the designer. In Visual Studio, ReadOnly=True
        ' also opens the document read-only.
        Return OpenFile(PathName, Nothing, EnvDTE.Constants.vsViewKindPrimary).Doc
    End Function
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.Documents.DTE, EnvDTE.Documents.Parent
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    Public ReadOnly Property Count As Integer Implements EnvDTE.Documents.Count
        Get
            Return Open.Count
        End Get
    End Property

    ' Members the package does not call:
    Public Function Add(ByVal [Kind] As String) As EnvDTE.Document Implements EnvDTE.Documents.Add
        ' Add always throws, whereas Visual Studio's Documents.Add creates a new document of the
        ' given kind.
        Throw New NotImplementedException()
    End Function
End Class

Public Class DocumentStandIn
    Implements EnvDTE.Document

    Public ReadOnly Buffer As TextBuffer
    Friend ReadOnly WindowList As New List(Of DocumentWindowStandIn)
    Private mTextDocument As TextDocumentStandIn

    Public Sub New(buffer As TextBuffer)
        Me.Buffer = buffer
    End Sub

    Public ReadOnly Property TextDocument As TextDocumentStandIn
        Get
            If mTextDocument Is Nothing Then mTextDocument = New TextDocumentStandIn(Me)
            Return mTextDocument
        End Get
    End Property

    Friend Function WindowOfKind(designer As Boolean) As DocumentWindowStandIn
        Return WindowList.Find(Function(w) (w.Host IsNot Nothing) = designer)
    End Function

    Friend Sub WindowClosed(w As DocumentWindowStandIn)
        WindowList.Remove(w)
        If WindowList.Count = 0 Then DocumentsStandIn.Instance.Closed(Me)
    End Sub

    Public Function [Object](Optional ByVal [ModelKind] As String = "") As Object Implements EnvDTE.Document.Object
        Return TextDocument
    End Function
    Public ReadOnly Property Windows As EnvDTE.Windows Implements EnvDTE.Document.Windows
        Get
            Return New DocumentWindowsStandIn(WindowList)
        End Get
    End Property
    Public ReadOnly Property ActiveWindow As EnvDTE.Window Implements EnvDTE.Document.ActiveWindow
        Get
            Dim A As DocumentWindowStandIn = DocumentsStandIn.Instance.ActiveWindow
            If A IsNot Nothing AndAlso WindowList.Contains(A) Then Return A
            Return If(WindowList.Count > 0, WindowList(0), Nothing)
        End Get
    End Property
    Public ReadOnly Property ProjectItem As EnvDTE.ProjectItem Implements EnvDTE.Document.ProjectItem
        Get
            Return Buffer.ProjectItem
        End Get
    End Property
    Public ReadOnly Property FullName As String Implements EnvDTE.Document.FullName
        Get
            Return Buffer.FullName
        End Get
    End Property
    Public ReadOnly Property Name As String Implements EnvDTE.Document.Name
        Get
            Return IO.Path.GetFileName(Buffer.FullName)
        End Get
    End Property
    Public ReadOnly Property Path As String Implements EnvDTE.Document.Path
        Get
            Return IO.Path.GetDirectoryName(Buffer.FullName) & IO.Path.DirectorySeparatorChar
        End Get
    End Property
    Public Property Saved As Boolean Implements EnvDTE.Document.Saved
        Get
            Return Not Buffer.Dirty AndAlso Not WindowList.Exists(Function(w) w.Host IsNot Nothing AndAlso w.Host.Changed)
        End Get
        Set(value As Boolean)
            Buffer.Dirty = Not value
        End Set
    End Property
    ''' <summary>Writes what a designer window changed, then the text, to disk.</summary>
    Public Function Save(Optional ByVal [FileName] As String = "") As EnvDTE.vsSaveStatus Implements EnvDTE.Document.Save
        ' FileName is ignored, so the document is always written to its own file and the result is
        ' always vsSaveSucceeded. Visual Studio saves the document under the given name when one
        ' is passed.
        For Each W As DocumentWindowStandIn In WindowList
            If W.Host IsNot Nothing Then W.Host.Flush()
        Next
        If Buffer.Dirty Then Buffer.Save()
        Return EnvDTE.vsSaveStatus.vsSaveSucceeded
    End Function
    Public Sub Close(Optional ByVal [Save] As EnvDTE.vsSaveChanges = EnvDTE.vsSaveChanges.vsSaveChangesPrompt) Implements EnvDTE.Document.Close
        For Each W As DocumentWindowStandIn In New List(Of DocumentWindowStandIn)(WindowList)
            W.Close(Save)
        Next
        DocumentsStandIn.Instance.Closed(Me)
    End Sub
    Public Sub Activate() Implements EnvDTE.Document.Activate
        If WindowList.Count > 0 Then CType(ActiveWindow, DocumentWindowStandIn).Activate()
    End Sub
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.Document.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    Public ReadOnly Property Collection As EnvDTE.Documents Implements EnvDTE.Document.Collection
        Get
            Return DocumentsStandIn.Instance
        End Get
    End Property
    Public ReadOnly Property Kind As String Implements EnvDTE.Document.Kind
        Get
            Return "{8E7B96A8-E33D-11D0-A6D5-00C04FB67F6A}"
        End Get
    End Property
    Public Property [ReadOnly] As Boolean Implements EnvDTE.Document.ReadOnly
        Get
            ' Setting ReadOnly here does nothing and reading it always gives False, whereas in
            ' Visual Studio setting it makes the document read-only.
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

    ' Members the package does not call:
    Public Function NewWindow() As EnvDTE.Window Implements EnvDTE.Document.NewWindow
        ' NewWindow, Undo, Redo, PrintOut, ClearBookmarks, MarkText, ReplaceText and the members
        ' below all throw, whereas Visual Studio's Document carries them out.
        Throw New NotImplementedException()
    End Function
    Public Function Redo() As Boolean Implements EnvDTE.Document.Redo
        Throw New NotImplementedException()
    End Function
    Public Function Undo() As Boolean Implements EnvDTE.Document.Undo
        Throw New NotImplementedException()
    End Function
    Public Sub PrintOut() Implements EnvDTE.Document.PrintOut
        Throw New NotImplementedException()
    End Sub
    Public Sub ClearBookmarks() Implements EnvDTE.Document.ClearBookmarks
        Throw New NotImplementedException()
    End Sub
    Public Function MarkText(ByVal [Pattern] As String, Optional ByVal [Flags] As Integer = 0) As Boolean Implements EnvDTE.Document.MarkText
        Throw New NotImplementedException()
    End Function
    Public Function ReplaceText(ByVal [FindText] As String, ByVal [ReplaceWith] As String, Optional ByVal [Flags] As Integer = 0) As Boolean Implements EnvDTE.Document.ReplaceText
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property Selection As Object Implements EnvDTE.Document.Selection
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal [ExtenderName] As String) As Object Implements EnvDTE.Document.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements EnvDTE.Document.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements EnvDTE.Document.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property IndentSize As Integer Implements EnvDTE.Document.IndentSize
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Language As String Implements EnvDTE.Document.Language
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property TabSize As Integer Implements EnvDTE.Document.TabSize
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Type As String Implements EnvDTE.Document.Type
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

Public Class TextDocumentStandIn
    Implements EnvDTE.TextDocument

    Private ReadOnly Doc As DocumentStandIn
    Private mSelection As TextSelectionStandIn

    Public Sub New(doc As DocumentStandIn)
        Me.Doc = doc
    End Sub

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.TextDocument.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    Public ReadOnly Property Parent As EnvDTE.Document Implements EnvDTE.TextDocument.Parent
        Get
            Return Doc
        End Get
    End Property
    Public ReadOnly Property Selection As EnvDTE.TextSelection Implements EnvDTE.TextDocument.Selection
        Get
            If mSelection Is Nothing Then mSelection = New TextSelectionStandIn(Doc.Buffer)
            Return mSelection
        End Get
    End Property
    Public ReadOnly Property StartPoint As EnvDTE.TextPoint Implements EnvDTE.TextDocument.StartPoint
        Get
            Return Doc.Buffer.PointAt(0)
        End Get
    End Property
    Public ReadOnly Property EndPoint As EnvDTE.TextPoint Implements EnvDTE.TextDocument.EndPoint
        Get
            Return Doc.Buffer.PointAt(Doc.Buffer.Length)
        End Get
    End Property
    Public Function CreateEditPoint(Optional ByVal [TextPoint] As EnvDTE.TextPoint = Nothing) As EnvDTE.EditPoint Implements EnvDTE.TextDocument.CreateEditPoint
        If TextPoint Is Nothing Then Return Doc.Buffer.PointAt(0)
        Return TextPoint.CreateEditPoint()
    End Function
    Public Function ReplacePattern(ByVal [Pattern] As String, ByVal [Replace] As String, ByVal [vsFindOptionsValue] As Integer, ByRef [Tags] As EnvDTE.TextRanges) As Boolean Implements EnvDTE.TextDocument.ReplacePattern
        ' Tags is never filled here, whereas Visual Studio returns the ranges of the tagged
        ' expressions in it when the pattern is a regular expression.
        Return TextPointStandIn.ReplaceAll(Doc.Buffer, 0, Doc.Buffer.Length, Pattern, Replace, vsFindOptionsValue)
    End Function
    Public ReadOnly Property IndentSize As Integer Implements EnvDTE.TextDocument.IndentSize
        Get
            ' IndentSize and TabSize are fixed at 4, whereas Visual Studio reads them from the
            ' editor settings of the document's language.
            Return 4
        End Get
    End Property
    Public ReadOnly Property TabSize As Integer Implements EnvDTE.TextDocument.TabSize
        Get
            Return 4
        End Get
    End Property

    ' Members the package does not call:
    Public Sub ClearBookmarks() Implements EnvDTE.TextDocument.ClearBookmarks
        Throw New NotImplementedException()
    End Sub
    Public Function MarkText(ByVal [Pattern] As String, Optional ByVal [vsFindOptionsValue] As Integer = 0) As Boolean Implements EnvDTE.TextDocument.MarkText
        Throw New NotImplementedException()
    End Function
    Public Function ReplaceText(ByVal [FindText] As String, ByVal [ReplaceWith] As String, Optional ByVal [vsFindOptionsValue] As Integer = 0) As Boolean Implements EnvDTE.TextDocument.ReplaceText
        Throw New NotImplementedException()
    End Function
    Public Sub PrintOut() Implements EnvDTE.TextDocument.PrintOut
        Throw New NotImplementedException()
    End Sub
    Public Property Language As String Implements EnvDTE.TextDocument.Language
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Type As String Implements EnvDTE.TextDocument.Type
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

''' <summary>A document's editor window: the text view, or the designer view whose Object is its IDesignerHost.</summary>
Public Class DocumentWindowStandIn
    Implements EnvDTE.Window

    Public ReadOnly Doc As DocumentStandIn
    Public ReadOnly Host As DesignerHostStandIn
    Private mVisible As Boolean = True
    Private mTextWindow As TextWindowStandIn

    Public Sub New(doc As DocumentStandIn, host As DesignerHostStandIn)
        Me.Doc = doc
        Me.Host = host
    End Sub

    Public ReadOnly Property [Object] As Object Implements EnvDTE.Window.Object
        Get
            If Host IsNot Nothing Then Return Host
            If mTextWindow Is Nothing Then mTextWindow = New TextWindowStandIn(Me)
            Return mTextWindow
        End Get
    End Property
    Public ReadOnly Property Document As EnvDTE.Document Implements EnvDTE.Window.Document
        Get
            Return Doc
        End Get
    End Property
    Public ReadOnly Property ProjectItem As EnvDTE.ProjectItem Implements EnvDTE.Window.ProjectItem
        Get
            Return Doc.ProjectItem
        End Get
    End Property
    Public ReadOnly Property Project As EnvDTE.Project Implements EnvDTE.Window.Project
        Get
            Return If(Doc.ProjectItem Is Nothing, Nothing, Doc.ProjectItem.ContainingProject)
        End Get
    End Property
    ''' <summary>Makes the window the active one; WindowActivated is raised when another window was active.</summary>
    Public Sub Activate() Implements EnvDTE.Window.Activate
        Dim Previous As DocumentWindowStandIn = DocumentsStandIn.Instance.ActiveWindow
        MakeActive()
        If Previous IsNot Me Then RaiseActivated(Previous)
    End Sub
    ''' <summary>Makes the window the active one without WindowActivated (ProjectItem.Open, File.OpenFile).</summary>
    Friend Sub MakeActive()
        DocumentsStandIn.Instance.ActiveWindow = Me
        DocumentsStandIn.Instance.ActiveDocument = Doc
    End Sub
    ''' <summary>WindowEvents.WindowActivated with this window as the one that got the focus.</summary>
    Friend Sub RaiseActivated(lostFocus As EnvDTE.Window)
        Dim Dte As EnvDTE.DTE = If(Doc.ProjectItem IsNot Nothing, Doc.ProjectItem.DTE, TextBuffer.HostDte)
        Dim Events As WindowEventsStandIn = If(Dte Is Nothing, Nothing, TryCast(Dte.Events.WindowEvents, WindowEventsStandIn))
        If Events IsNot Nothing Then Events.RaiseActivated(Me, lostFocus)
    End Sub
    ''' <summary>Closes the view; the document closes with its last view.</summary>
    Public Sub Close(Optional ByVal [SaveChanges] As EnvDTE.vsSaveChanges = EnvDTE.vsSaveChanges.vsSaveChangesNo) Implements EnvDTE.Window.Close
        If Not Doc.WindowList.Contains(Me) Then Return
        ' Any choice other than vsSaveChangesNo, including vsSaveChangesPrompt, saves without
        ' asking, whereas Visual Studio asks the user when prompting.
        If SaveChanges = EnvDTE.vsSaveChanges.vsSaveChangesNo Then
            If Doc.WindowList.Count = 1 AndAlso Doc.Buffer.Dirty Then Doc.Buffer.Load()
        Else
            If Host IsNot Nothing Then Host.Flush()
            If Doc.WindowList.Count = 1 AndAlso Doc.Buffer.Dirty Then Doc.Buffer.Save()
        End If
        If Host IsNot Nothing Then Host.Dispose()
        If DocumentsStandIn.Instance.ActiveWindow Is Me Then DocumentsStandIn.Instance.ActiveWindow = Nothing
        Doc.WindowClosed(Me)
    End Sub
    Public Property Visible As Boolean Implements EnvDTE.Window.Visible
        Get
            Return mVisible
        End Get
        Set(value As Boolean)
            mVisible = value
        End Set
    End Property
    Public Property Caption As String Implements EnvDTE.Window.Caption
        Get
            Return Doc.Name & If(Host IsNot Nothing, " [Design]", "")
        End Get
        Set(value As String)
        End Set
    End Property
    Public ReadOnly Property Kind As String Implements EnvDTE.Window.Kind
        Get
            Return "Document"
        End Get
    End Property
    Public ReadOnly Property ObjectKind As String Implements EnvDTE.Window.ObjectKind
        Get
            Return If(Host IsNot Nothing, EnvDTE.Constants.vsViewKindDesigner, EnvDTE.Constants.vsViewKindTextView)
        End Get
    End Property
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.Window.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    Public ReadOnly Property Collection As EnvDTE.Windows Implements EnvDTE.Window.Collection
        Get
            Return Doc.Windows
        End Get
    End Property

    ' Members the package does not call:
    Public Sub SetFocus() Implements EnvDTE.Window.SetFocus
        ' SetFocus, window placement, linking and the other members below all throw, whereas
        ' Visual Studio's Window carries them out.
        Throw New NotImplementedException()
    End Sub
    Public Sub SetKind(ByVal [eKind] As EnvDTE.vsWindowType) Implements EnvDTE.Window.SetKind
        Throw New NotImplementedException()
    End Sub
    Public Sub Detach() Implements EnvDTE.Window.Detach
        Throw New NotImplementedException()
    End Sub
    Public Sub Attach(ByVal [lWindowHandle] As System.IntPtr) Implements EnvDTE.Window.Attach
        Throw New NotImplementedException()
    End Sub
    Public Sub SetSelectionContainer(ByRef [Objects] As Object()) Implements EnvDTE.Window.SetSelectionContainer
        Throw New NotImplementedException()
    End Sub
    Public Sub SetTabPicture(ByVal [Picture] As Object) Implements EnvDTE.Window.SetTabPicture
        Throw New NotImplementedException()
    End Sub
    Public Property Left As Integer Implements EnvDTE.Window.Left
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Top As Integer Implements EnvDTE.Window.Top
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Width As Integer Implements EnvDTE.Window.Width
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Height As Integer Implements EnvDTE.Window.Height
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property WindowState As EnvDTE.vsWindowState Implements EnvDTE.Window.WindowState
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As EnvDTE.vsWindowState)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Type As EnvDTE.vsWindowType Implements EnvDTE.Window.Type
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property LinkedWindows As EnvDTE.LinkedWindows Implements EnvDTE.Window.LinkedWindows
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property LinkedWindowFrame As EnvDTE.Window Implements EnvDTE.Window.LinkedWindowFrame
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property HWnd As System.IntPtr Implements EnvDTE.Window.HWnd
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property DocumentData(Optional ByVal [bstrWhichData] As String = "") As Object Implements EnvDTE.Window.DocumentData
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Selection As Object Implements EnvDTE.Window.Selection
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Linkable As Boolean Implements EnvDTE.Window.Linkable
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property IsFloating As Boolean Implements EnvDTE.Window.IsFloating
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property AutoHides As Boolean Implements EnvDTE.Window.AutoHides
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property ContextAttributes As EnvDTE.ContextAttributes Implements EnvDTE.Window.ContextAttributes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

Public Class TextWindowStandIn
    Implements EnvDTE.TextWindow

    Private ReadOnly Wnd As DocumentWindowStandIn

    Public Sub New(wnd As DocumentWindowStandIn)
        Me.Wnd = wnd
    End Sub

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.TextWindow.DTE
        Get
            Return TextBuffer.HostDte
        End Get
    End Property
    Public ReadOnly Property Parent As EnvDTE.Window Implements EnvDTE.TextWindow.Parent
        Get
            Return Wnd
        End Get
    End Property
    Public ReadOnly Property Selection As EnvDTE.TextSelection Implements EnvDTE.TextWindow.Selection
        Get
            Return Wnd.Doc.TextDocument.Selection
        End Get
    End Property

    ' Members the package does not call:
    Public ReadOnly Property ActivePane As EnvDTE.TextPane Implements EnvDTE.TextWindow.ActivePane
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Panes As EnvDTE.TextPanes Implements EnvDTE.TextWindow.Panes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

''' <summary>The windows of one document.</summary>
Public Class DocumentWindowsStandIn
    Implements EnvDTE.Windows

    Private ReadOnly List As List(Of DocumentWindowStandIn)

    Public Sub New(list As List(Of DocumentWindowStandIn))
        Me.List = New List(Of DocumentWindowStandIn)(list)
    End Sub

    Public Function Item(ByVal [index] As Object) As EnvDTE.Window Implements EnvDTE.Windows.Item
        If TypeOf index Is String Then Return List.Find(Function(w) String.Equals(w.Caption, CStr(index), StringComparison.OrdinalIgnoreCase))
        Return List(CInt(index) - 1)
    End Function
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements EnvDTE.Windows.GetEnumerator, System.Collections.IEnumerable.GetEnumerator
        Return List.GetEnumerator()
    End Function
    Public ReadOnly Property Count As Integer Implements EnvDTE.Windows.Count
        Get
            Return List.Count
        End Get
    End Property
    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.Windows.DTE, EnvDTE.Windows.Parent
        Get
            Return TextBuffer.HostDte
        End Get
    End Property

    ' Members the package does not call:
    Public Function CreateToolWindow(ByVal [AddInInst] As EnvDTE.AddIn, ByVal [ProgID] As String, ByVal [Caption] As String, ByVal [GuidPosition] As String, ByRef [DocObj] As Object) As EnvDTE.Window Implements EnvDTE.Windows.CreateToolWindow
        Throw New NotImplementedException()
    End Function
    Public Function CreateLinkedWindowFrame(ByVal [Window1] As EnvDTE.Window, ByVal [Window2] As EnvDTE.Window, ByVal [Link] As EnvDTE.vsLinkedWindowType) As EnvDTE.Window Implements EnvDTE.Windows.CreateLinkedWindowFrame
        Throw New NotImplementedException()
    End Function
End Class
