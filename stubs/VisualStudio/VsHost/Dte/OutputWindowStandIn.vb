' Part of the Visual Studio stand-in (VsHost): the windows collection (EnvDTE.Windows), tool windows
' (EnvDTE.Window: the Output window and the package's tool window), the Output window (EnvDTE.OutputWindow) with its named panes (EnvDTE.OutputWindowPanes,
' EnvDTE.OutputWindowPane). Text written to a pane goes to the host's output pane and to standard output.

''' <summary>EnvDTE.Windows: the tool windows and the windows of open documents.</summary>
Public Class WindowsStandIn
    Implements EnvDTE.Windows

    Private ReadOnly mDte As DteStandIn
    Private ReadOnly mToolWindows As New List(Of ToolWindowStandIn)

    Public Sub New(dte As DteStandIn)
        mDte = dte
        mToolWindows.Add(New ToolWindowStandIn(dte, Me, "Output", EnvDTE.Constants.vsWindowKindOutput, dte.OutputWindow))
    End Sub

    ''' <summary>Adds the window of a tool window the host shows (once per kind) and returns it.</summary>
    Friend Function AddToolWindow(caption As String, objectKind As String, content As Object) As ToolWindowStandIn
        Dim window = mToolWindows.FirstOrDefault(Function(w) String.Equals(w.ObjectKind, objectKind, StringComparison.OrdinalIgnoreCase))
        If window Is Nothing Then
            window = New ToolWindowStandIn(mDte, Me, caption, objectKind, content)
            mToolWindows.Add(window)
        End If
        Return window
    End Function

    Private Function All() As List(Of EnvDTE.Window)
        Dim list As New List(Of EnvDTE.Window)(mToolWindows)
        list.AddRange(DocumentHooks.GetDocumentWindows(mDte))
        Return list
    End Function

    ''' <summary>By kind GUID (EnvDTE.Constants.vsWindowKind*) or caption, or by 1-based position.</summary>
    Public Function Item(index As Object) As EnvDTE.Window Implements EnvDTE.Windows.Item
        Dim list = All()
        If TypeOf index Is String Then
            Dim key = CStr(index)
            Dim found = list.FirstOrDefault(Function(w) String.Equals(w.ObjectKind, key, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(w.Caption, key, StringComparison.OrdinalIgnoreCase))
            If found Is Nothing Then Throw New ArgumentException("No window " & key)
            Return found
        End If
        Dim n = Convert.ToInt32(index)
        If n < 1 OrElse n > list.Count Then Throw New ArgumentException("Index out of range: " & n)
        Return list(n - 1)
    End Function

    Public ReadOnly Property Count As Integer Implements EnvDTE.Windows.Count
        Get
            Return All().Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements EnvDTE.Windows.GetEnumerator, IEnumerable.GetEnumerator
        Return All().GetEnumerator()
    End Function

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.Windows.DTE
        Get
            Return mDte
        End Get
    End Property

    Public ReadOnly Property Parent As EnvDTE.DTE Implements EnvDTE.Windows.Parent
        Get
            Return mDte
        End Get
    End Property

#Region "Members the package does not call"
    ''' <summary>
    ''' CreateToolWindow and CreateLinkedWindowFrame throw NotImplementedException, where Visual
    ''' Studio creates and returns the window.
    ''' </summary>
    Public Function [CreateToolWindow]([AddInInst] As EnvDTE.AddIn, [ProgID] As String, [Caption] As String, [GuidPosition] As String, ByRef [DocObj] As Object) As EnvDTE.Window Implements EnvDTE.Windows.CreateToolWindow
        Throw New NotImplementedException()
    End Function
    Public Function [CreateLinkedWindowFrame]([Window1] As EnvDTE.Window, [Window2] As EnvDTE.Window, [Link] As EnvDTE.vsLinkedWindowType) As EnvDTE.Window Implements EnvDTE.Windows.CreateLinkedWindowFrame
        Throw New NotImplementedException()
    End Function
#End Region
End Class

''' <summary>A tool window (EnvDTE.Window): the Output window, or the window of a package's tool window.</summary>
Public Class ToolWindowStandIn
    Implements EnvDTE.Window

    Private ReadOnly mDte As DteStandIn
    Private ReadOnly mCollection As WindowsStandIn
    Private ReadOnly mCaption As String
    Private ReadOnly mObjectKind As String
    Private ReadOnly mObject As Object

    Public Sub New(dte As DteStandIn, collection As WindowsStandIn, caption As String, objectKind As String, content As Object)
        mDte = dte
        mCollection = collection
        mCaption = caption
        mObjectKind = objectKind
        mObject = content
    End Sub

    Public ReadOnly Property [Object] As Object Implements EnvDTE.Window.Object
        Get
            Return mObject
        End Get
    End Property

    Public ReadOnly Property ObjectKind As String Implements EnvDTE.Window.ObjectKind
        Get
            Return mObjectKind
        End Get
    End Property

    Public ReadOnly Property Kind As String Implements EnvDTE.Window.Kind
        Get
            Return "Tool"
        End Get
    End Property

    Public Property Caption As String Implements EnvDTE.Window.Caption
        Get
            Return mCaption
        End Get
        Set(value As String)
            ' Visual Studio lets a tool window's Caption be changed, but this stub throws
            ' NotImplementedException on any set.
            Throw New NotImplementedException()
        End Set
    End Property

    ''' <summary>The host shows its tool windows all the time.</summary>
    Public Property Visible As Boolean Implements EnvDTE.Window.Visible
        Get
            ' The getter always gives True and the setter ignores its value, so the window never
            ' hides, whereas setting Visible to False in Visual Studio hides the window.
            Return True
        End Get
        Set(value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' The body is empty, so nothing comes to the front or takes focus, unlike Visual Studio, where
    ''' Activate shows the window and focuses it.
    ''' </summary>
    Public Sub Activate() Implements EnvDTE.Window.Activate
    End Sub

    Public ReadOnly Property Document As EnvDTE.Document Implements EnvDTE.Window.Document
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ProjectItem As EnvDTE.ProjectItem Implements EnvDTE.Window.ProjectItem
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Project As EnvDTE.Project Implements EnvDTE.Window.Project
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Collection As EnvDTE.Windows Implements EnvDTE.Window.Collection
        Get
            Return mCollection
        End Get
    End Property

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.Window.DTE
        Get
            Return mDte
        End Get
    End Property

#Region "Members the package does not call"
    ''' <summary>
    ''' Each member from here to the end of the region throws NotImplementedException, whereas
    ''' Visual Studio's Window gets or sets the window's position, size, state, docking and handle,
    ''' and carries out SetFocus, Close and the other calls.
    ''' </summary>
    Public Property [Left]() As Integer Implements EnvDTE.Window.Left
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [Top]() As Integer Implements EnvDTE.Window.Top
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [Width]() As Integer Implements EnvDTE.Window.Width
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [Height]() As Integer Implements EnvDTE.Window.Height
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [WindowState]() As EnvDTE.vsWindowState Implements EnvDTE.Window.WindowState
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As EnvDTE.vsWindowState)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [Type]() As EnvDTE.vsWindowType Implements EnvDTE.Window.Type
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [LinkedWindows]() As EnvDTE.LinkedWindows Implements EnvDTE.Window.LinkedWindows
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [LinkedWindowFrame]() As EnvDTE.Window Implements EnvDTE.Window.LinkedWindowFrame
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [HWnd]() As IntPtr Implements EnvDTE.Window.HWnd
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [DocumentData](Optional [bstrWhichData] As String = "") As Object Implements EnvDTE.Window.DocumentData
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Selection]() As Object Implements EnvDTE.Window.Selection
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [Linkable]() As Boolean Implements EnvDTE.Window.Linkable
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [IsFloating]() As Boolean Implements EnvDTE.Window.IsFloating
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property [AutoHides]() As Boolean Implements EnvDTE.Window.AutoHides
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [ContextAttributes]() As EnvDTE.ContextAttributes Implements EnvDTE.Window.ContextAttributes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Sub [SetFocus]() Implements EnvDTE.Window.SetFocus
        Throw New NotImplementedException()
    End Sub
    Public Sub [SetKind]([eKind] As EnvDTE.vsWindowType) Implements EnvDTE.Window.SetKind
        Throw New NotImplementedException()
    End Sub
    Public Sub [Detach]() Implements EnvDTE.Window.Detach
        Throw New NotImplementedException()
    End Sub
    Public Sub [Attach]([lWindowHandle] As IntPtr) Implements EnvDTE.Window.Attach
        Throw New NotImplementedException()
    End Sub
    Public Sub [Close](Optional [SaveChanges] As EnvDTE.vsSaveChanges = CType(2, EnvDTE.vsSaveChanges)) Implements EnvDTE.Window.Close
        Throw New NotImplementedException()
    End Sub
    Public Sub [SetSelectionContainer](ByRef [Objects] As Object()) Implements EnvDTE.Window.SetSelectionContainer
        Throw New NotImplementedException()
    End Sub
    Public Sub [SetTabPicture]([Picture] As Object) Implements EnvDTE.Window.SetTabPicture
        Throw New NotImplementedException()
    End Sub
#End Region
End Class

''' <summary>EnvDTE.OutputWindow: its panes, by name.</summary>
Public Class OutputWindowStandIn
    Implements EnvDTE.OutputWindow, EnvDTE.OutputWindowPanes

    Private ReadOnly mDte As DteStandIn
    Private ReadOnly mPanes As New List(Of OutputWindowPaneStandIn)
    Private mActive As OutputWindowPaneStandIn

    ''' <summary>Raised with the pane's name and the text written to it.</summary>
    Public Event TextWritten(paneName As String, text As String)

    Public Sub New(dte As DteStandIn)
        mDte = dte
    End Sub

    Friend Sub Write(pane As OutputWindowPaneStandIn, text As String)
        ' Visual Studio's OutputString only shows the text in the pane, but this stub also copies
        ' it to standard output and raises TextWritten.
        Console.Write(text)
        RaiseEvent TextWritten(pane.Name, text)
    End Sub

    Friend Sub SetActive(pane As OutputWindowPaneStandIn)
        mActive = pane
    End Sub

    Public ReadOnly Property OutputWindowPanes As EnvDTE.OutputWindowPanes Implements EnvDTE.OutputWindow.OutputWindowPanes
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property ActivePane As EnvDTE.OutputWindowPane Implements EnvDTE.OutputWindow.ActivePane
        Get
            Return mActive
        End Get
    End Property

    Public Function Add(Name As String) As EnvDTE.OutputWindowPane Implements EnvDTE.OutputWindowPanes.Add
        Dim pane As New OutputWindowPaneStandIn(Me, Name)
        mPanes.Add(pane)
        Return pane
    End Function

    ''' <summary>By name or 1-based position; a missing pane throws ArgumentException as in Visual Studio.</summary>
    Public Function Item(index As Object) As EnvDTE.OutputWindowPane Implements EnvDTE.OutputWindowPanes.Item
        If TypeOf index Is String Then
            Dim found = mPanes.FirstOrDefault(Function(p) p.Name = CStr(index))
            If found Is Nothing Then Throw New ArgumentException("No output pane named " & CStr(index))
            Return found
        End If
        Dim n = Convert.ToInt32(index)
        If n < 1 OrElse n > mPanes.Count Then Throw New ArgumentException("Index out of range: " & n)
        Return mPanes(n - 1)
    End Function

    Public ReadOnly Property Count As Integer Implements EnvDTE.OutputWindowPanes.Count
        Get
            Return mPanes.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements EnvDTE.OutputWindowPanes.GetEnumerator, IEnumerable.GetEnumerator
        Return mPanes.GetEnumerator()
    End Function

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.OutputWindow.DTE, EnvDTE.OutputWindowPanes.DTE
        Get
            Return mDte
        End Get
    End Property

    Public ReadOnly Property Parent As EnvDTE.Window Implements EnvDTE.OutputWindow.Parent
        Get
            Return mDte.Windows.Item(EnvDTE.Constants.vsWindowKindOutput)
        End Get
    End Property

    Private ReadOnly Property PanesParent As EnvDTE.OutputWindow Implements EnvDTE.OutputWindowPanes.Parent
        Get
            Return Me
        End Get
    End Property



End Class

''' <summary>A named pane of the Output window.</summary>
Public Class OutputWindowPaneStandIn
    Implements EnvDTE.OutputWindowPane

    Private ReadOnly mWindow As OutputWindowStandIn
    Private ReadOnly mName As String

    Friend Sub New(window As OutputWindowStandIn, name As String)
        mWindow = window
        mName = name
    End Sub

    Public ReadOnly Property Name As String Implements EnvDTE.OutputWindowPane.Name
        Get
            Return mName
        End Get
    End Property

    Public Sub OutputString(Text As String) Implements EnvDTE.OutputWindowPane.OutputString
        mWindow.Write(Me, Text)
    End Sub

    Public Sub Activate() Implements EnvDTE.OutputWindowPane.Activate
        mWindow.SetActive(Me)
    End Sub

    Public ReadOnly Property Collection As EnvDTE.OutputWindowPanes Implements EnvDTE.OutputWindowPane.Collection
        Get
            Return mWindow
        End Get
    End Property

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.OutputWindowPane.DTE
        Get
            Return mWindow.DTE
        End Get
    End Property

#Region "Members the package does not call"
    ''' <summary>
    ''' Guid, TextDocument, Clear, ForceItemsToTaskList and OutputTaskItemString throw
    ''' NotImplementedException here, whereas in Visual Studio Clear empties the pane and
    ''' OutputTaskItemString writes text and adds a Task List entry.
    ''' </summary>
    Public ReadOnly Property [Guid]() As String Implements EnvDTE.OutputWindowPane.Guid
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [TextDocument]() As EnvDTE.TextDocument Implements EnvDTE.OutputWindowPane.TextDocument
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Sub [ForceItemsToTaskList]() Implements EnvDTE.OutputWindowPane.ForceItemsToTaskList
        Throw New NotImplementedException()
    End Sub
    Public Sub [Clear]() Implements EnvDTE.OutputWindowPane.Clear
        Throw New NotImplementedException()
    End Sub
    Public Sub [OutputTaskItemString]([Text] As String, [Priority] As EnvDTE.vsTaskPriority, [SubCategory] As String, [Icon] As EnvDTE.vsTaskIcon, [FileName] As String, [Line] As Integer, [Description] As String, Optional [Force] As Boolean = True) Implements EnvDTE.OutputWindowPane.OutputTaskItemString
        Throw New NotImplementedException()
    End Sub
#End Region
End Class
