' Part of the Visual Studio stand-in (VsHost): the automation events (EnvDTE.Events, EnvDTE80.Events2)
' the package subscribes to. The stand-in raises the solution's Opened/BeforeClosing/AfterClosing and the
' project items' ItemAdded/ItemRemoved, the windows' WindowActivated (Window.Activate of another document window,
' and a document the user opens from the main window), and the command events of the one Visual Studio command its main
' window offers (Tools > Options); it never builds or debugs, so the other events are never raised.
Public Class EventsStandIn
    Implements EnvDTE80.Events2, EnvDTE.Events

    Private ReadOnly mDte As DteStandIn
    Private ReadOnly mSolutionEvents As New SolutionEventsStandIn()
    Private ReadOnly mProjectItemsEvents As New ProjectItemsEventsStandIn()
    Private ReadOnly mWindowEvents As New WindowEventsStandIn()
    Private ReadOnly mBuildEvents As New BuildEventsStandIn()
    Private ReadOnly mDebuggerEvents As New DebuggerEventsStandIn()
    Private ReadOnly mCodeModelEvents As New CodeModelEventsStandIn()
    Private ReadOnly mCommandEvents As New List(Of WeakReference)

    Public Sub New(dte As DteStandIn)
        mDte = dte
    End Sub

    ''' <summary>
    ''' Runs one of Visual Studio's own commands as the host offers it (Tools > Options): the command's BeforeExecute
    ''' handlers first (one may cancel it), then the command, then AfterExecute.
    ''' </summary>
    Public Sub RunCommand(commandGuid As String, commandId As Integer, command As Action)
        Dim listeners = mCommandEvents.Select(Function(w) TryCast(w.Target, CommandEventsStandIn)).Where(Function(c) c IsNot Nothing AndAlso c.Matches(commandGuid, commandId)).ToList()
        Dim cancel As Boolean = False
        For Each listener In listeners
            listener.RaiseBefore(commandGuid, commandId, cancel)
        Next
        If cancel Then Return
        command()
        For Each listener In listeners
            listener.RaiseAfter(commandGuid, commandId)
        Next
    End Sub

    Friend Sub RaiseSolutionOpened()
        mSolutionEvents.RaiseOpened()
    End Sub

    Friend Sub RaiseSolutionClosing()
        mSolutionEvents.RaiseClosing()
    End Sub

    Friend Sub RaiseItemAdded(item As EnvDTE.ProjectItem)
        mProjectItemsEvents.RaiseAdded(item)
    End Sub

    Friend Sub RaiseItemRemoved(item As EnvDTE.ProjectItem)
        mProjectItemsEvents.RaiseRemoved(item)
    End Sub

    Public ReadOnly Property SolutionEvents As EnvDTE.SolutionEvents Implements EnvDTE80.Events2.SolutionEvents, EnvDTE.Events.SolutionEvents
        Get
            Return mSolutionEvents
        End Get
    End Property

    Public ReadOnly Property ProjectItemsEvents As EnvDTE.ProjectItemsEvents Implements EnvDTE80.Events2.ProjectItemsEvents
        Get
            Return mProjectItemsEvents
        End Get
    End Property

    Public ReadOnly Property WindowEvents(Optional WindowFilter As EnvDTE.Window = Nothing) As EnvDTE.WindowEvents Implements EnvDTE80.Events2.WindowEvents, EnvDTE.Events.WindowEvents
        Get
            ' The WindowFilter argument is ignored and every caller gets the same shared object.
            ' So a handler registered for one window also receives activations of every other
            ' window, unlike Visual Studio, which raises these events only for the filtered
            ' window.
            Return mWindowEvents
        End Get
    End Property

    Public ReadOnly Property BuildEvents As EnvDTE.BuildEvents Implements EnvDTE80.Events2.BuildEvents, EnvDTE.Events.BuildEvents
        Get
            Return mBuildEvents
        End Get
    End Property

    Public ReadOnly Property DebuggerEvents As EnvDTE.DebuggerEvents Implements EnvDTE80.Events2.DebuggerEvents, EnvDTE.Events.DebuggerEvents
        Get
            Return mDebuggerEvents
        End Get
    End Property

    Public ReadOnly Property CodeModelEvents(Optional Reserved As EnvDTE.CodeElement = Nothing) As EnvDTE80.CodeModelEvents Implements EnvDTE80.Events2.CodeModelEvents
        Get
            Return mCodeModelEvents
        End Get
    End Property

    Public ReadOnly Property CommandEvents(Optional Guid As String = "{00000000-0000-0000-0000-000000000000}", Optional ID As Integer = 0) As EnvDTE.CommandEvents Implements EnvDTE80.Events2.CommandEvents, EnvDTE.Events.CommandEvents
        Get
            ' Each call builds a new object and keeps only a weak reference to it, so the caller
            ' must hold the returned object for its handlers to keep firing. RunCommand skips
            ' entries that have been collected.
            Dim events As New CommandEventsStandIn(Guid, ID)
            mCommandEvents.Add(New WeakReference(events))
            Return events
        End Get
    End Property

#Region "Members the package does not call"
    Public ReadOnly Property [CommandBarEvents]([CommandBarControl] As Object) As Object Implements EnvDTE80.Events2.CommandBarEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [SelectionEvents]() As EnvDTE.SelectionEvents Implements EnvDTE80.Events2.SelectionEvents, EnvDTE.Events.SelectionEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [OutputWindowEvents](Optional [Pane] As String = "") As EnvDTE.OutputWindowEvents Implements EnvDTE80.Events2.OutputWindowEvents, EnvDTE.Events.OutputWindowEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [FindEvents]() As EnvDTE.FindEvents Implements EnvDTE80.Events2.FindEvents, EnvDTE.Events.FindEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [TaskListEvents](Optional [Filter] As String = "") As EnvDTE.TaskListEvents Implements EnvDTE80.Events2.TaskListEvents, EnvDTE.Events.TaskListEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [DTEEvents]() As EnvDTE.DTEEvents Implements EnvDTE80.Events2.DTEEvents, EnvDTE.Events.DTEEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [DocumentEvents](Optional [Document] As EnvDTE.Document = Nothing) As EnvDTE.DocumentEvents Implements EnvDTE80.Events2.DocumentEvents, EnvDTE.Events.DocumentEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [SolutionItemsEvents]() As EnvDTE.ProjectItemsEvents Implements EnvDTE80.Events2.SolutionItemsEvents, EnvDTE.Events.SolutionItemsEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [MiscFilesEvents]() As EnvDTE.ProjectItemsEvents Implements EnvDTE80.Events2.MiscFilesEvents, EnvDTE.Events.MiscFilesEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [TextEditorEvents](Optional [TextDocumentFilter] As EnvDTE.TextDocument = Nothing) As EnvDTE.TextEditorEvents Implements EnvDTE80.Events2.TextEditorEvents, EnvDTE.Events.TextEditorEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ProjectsEvents]() As EnvDTE.ProjectsEvents Implements EnvDTE80.Events2.ProjectsEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [TextDocumentKeyPressEvents](Optional [TextDocument] As EnvDTE.TextDocument = Nothing) As EnvDTE80.TextDocumentKeyPressEvents Implements EnvDTE80.Events2.TextDocumentKeyPressEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [WindowVisibilityEvents](Optional [WindowFilter] As EnvDTE.Window = Nothing) As EnvDTE80.WindowVisibilityEvents Implements EnvDTE80.Events2.WindowVisibilityEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [DebuggerProcessEvents]() As EnvDTE80.DebuggerProcessEvents Implements EnvDTE80.Events2.DebuggerProcessEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [DebuggerExpressionEvaluationEvents]() As EnvDTE80.DebuggerExpressionEvaluationEvents Implements EnvDTE80.Events2.DebuggerExpressionEvaluationEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [PublishEvents]() As EnvDTE80.PublishEvents Implements EnvDTE80.Events2.PublishEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function [GetObject]([Name] As String) As Object Implements EnvDTE80.Events2.GetObject, EnvDTE.Events.GetObject
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property [CommandBarEvents_Events]([CommandBarControl] As Object) As EnvDTE.CommandBarEvents Implements EnvDTE.Events.CommandBarEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
#End Region
End Class

Public Class SolutionEventsStandIn
    Implements EnvDTE.SolutionEvents

    Public Event Opened As EnvDTE._dispSolutionEvents_OpenedEventHandler Implements EnvDTE._dispSolutionEvents_Event.Opened
    Public Event BeforeClosing As EnvDTE._dispSolutionEvents_BeforeClosingEventHandler Implements EnvDTE._dispSolutionEvents_Event.BeforeClosing
    Public Event AfterClosing As EnvDTE._dispSolutionEvents_AfterClosingEventHandler Implements EnvDTE._dispSolutionEvents_Event.AfterClosing

    Friend Sub RaiseOpened()
        RaiseEvent Opened()
    End Sub

    Friend Sub RaiseClosing()
        ' Both events fire back to back in one call with nothing closing between them. In Visual
        ' Studio, BeforeClosing comes before the solution closes and AfterClosing comes after it.
        RaiseEvent BeforeClosing()
        RaiseEvent AfterClosing()
    End Sub

    ' Never raised by the stand-in.
    Public Event [QueryCloseSolution] As EnvDTE._dispSolutionEvents_QueryCloseSolutionEventHandler Implements EnvDTE._dispSolutionEvents_Event.QueryCloseSolution
    Public Event [Renamed] As EnvDTE._dispSolutionEvents_RenamedEventHandler Implements EnvDTE._dispSolutionEvents_Event.Renamed
    Public Event [ProjectAdded] As EnvDTE._dispSolutionEvents_ProjectAddedEventHandler Implements EnvDTE._dispSolutionEvents_Event.ProjectAdded
    Public Event [ProjectRemoved] As EnvDTE._dispSolutionEvents_ProjectRemovedEventHandler Implements EnvDTE._dispSolutionEvents_Event.ProjectRemoved
    Public Event [ProjectRenamed] As EnvDTE._dispSolutionEvents_ProjectRenamedEventHandler Implements EnvDTE._dispSolutionEvents_Event.ProjectRenamed
End Class

Public Class ProjectItemsEventsStandIn
    Implements EnvDTE.ProjectItemsEvents

    Public Event ItemAdded As EnvDTE._dispProjectItemsEvents_ItemAddedEventHandler Implements EnvDTE._dispProjectItemsEvents_Event.ItemAdded
    Public Event ItemRemoved As EnvDTE._dispProjectItemsEvents_ItemRemovedEventHandler Implements EnvDTE._dispProjectItemsEvents_Event.ItemRemoved

    Friend Sub RaiseAdded(item As EnvDTE.ProjectItem)
        RaiseEvent ItemAdded(item)
    End Sub

    Friend Sub RaiseRemoved(item As EnvDTE.ProjectItem)
        RaiseEvent ItemRemoved(item)
    End Sub

    ' Never raised by the stand-in.
    Public Event [ItemRenamed] As EnvDTE._dispProjectItemsEvents_ItemRenamedEventHandler Implements EnvDTE._dispProjectItemsEvents_Event.ItemRenamed
End Class

Public Class WindowEventsStandIn
    Implements EnvDTE.WindowEvents
    Public Event [WindowActivated] As EnvDTE._dispWindowEvents_WindowActivatedEventHandler Implements EnvDTE._dispWindowEvents_Event.WindowActivated

    Friend Sub RaiseActivated(gotFocus As EnvDTE.Window, lostFocus As EnvDTE.Window)
        RaiseEvent WindowActivated(gotFocus, lostFocus)
    End Sub

    ' Never raised by the stand-in.
    Public Event [WindowClosing] As EnvDTE._dispWindowEvents_WindowClosingEventHandler Implements EnvDTE._dispWindowEvents_Event.WindowClosing
    Public Event [WindowMoved] As EnvDTE._dispWindowEvents_WindowMovedEventHandler Implements EnvDTE._dispWindowEvents_Event.WindowMoved
    Public Event [WindowCreated] As EnvDTE._dispWindowEvents_WindowCreatedEventHandler Implements EnvDTE._dispWindowEvents_Event.WindowCreated
End Class

Public Class BuildEventsStandIn
    Implements EnvDTE.BuildEvents
    ' Never raised by the stand-in.
    Public Event [OnBuildBegin] As EnvDTE._dispBuildEvents_OnBuildBeginEventHandler Implements EnvDTE._dispBuildEvents_Event.OnBuildBegin
    Public Event [OnBuildDone] As EnvDTE._dispBuildEvents_OnBuildDoneEventHandler Implements EnvDTE._dispBuildEvents_Event.OnBuildDone
    Public Event [OnBuildProjConfigBegin] As EnvDTE._dispBuildEvents_OnBuildProjConfigBeginEventHandler Implements EnvDTE._dispBuildEvents_Event.OnBuildProjConfigBegin
    Public Event [OnBuildProjConfigDone] As EnvDTE._dispBuildEvents_OnBuildProjConfigDoneEventHandler Implements EnvDTE._dispBuildEvents_Event.OnBuildProjConfigDone
End Class

Public Class DebuggerEventsStandIn
    Implements EnvDTE.DebuggerEvents
    ' Never raised by the stand-in.
    Public Event [OnEnterRunMode] As EnvDTE._dispDebuggerEvents_OnEnterRunModeEventHandler Implements EnvDTE._dispDebuggerEvents_Event.OnEnterRunMode
    Public Event [OnEnterDesignMode] As EnvDTE._dispDebuggerEvents_OnEnterDesignModeEventHandler Implements EnvDTE._dispDebuggerEvents_Event.OnEnterDesignMode
    Public Event [OnEnterBreakMode] As EnvDTE._dispDebuggerEvents_OnEnterBreakModeEventHandler Implements EnvDTE._dispDebuggerEvents_Event.OnEnterBreakMode
    Public Event [OnExceptionThrown] As EnvDTE._dispDebuggerEvents_OnExceptionThrownEventHandler Implements EnvDTE._dispDebuggerEvents_Event.OnExceptionThrown
    Public Event [OnExceptionNotHandled] As EnvDTE._dispDebuggerEvents_OnExceptionNotHandledEventHandler Implements EnvDTE._dispDebuggerEvents_Event.OnExceptionNotHandled
    Public Event [OnContextChanged] As EnvDTE._dispDebuggerEvents_OnContextChangedEventHandler Implements EnvDTE._dispDebuggerEvents_Event.OnContextChanged
End Class

Public Class CodeModelEventsStandIn
    Implements EnvDTE80.CodeModelEvents
    ' Never raised by the stand-in.
    Public Event [ElementAdded] As EnvDTE80._dispCodeModelEvents_ElementAddedEventHandler Implements EnvDTE80._dispCodeModelEvents_Event.ElementAdded
    Public Event [ElementChanged] As EnvDTE80._dispCodeModelEvents_ElementChangedEventHandler Implements EnvDTE80._dispCodeModelEvents_Event.ElementChanged
    Public Event [ElementDeleted] As EnvDTE80._dispCodeModelEvents_ElementDeletedEventHandler Implements EnvDTE80._dispCodeModelEvents_Event.ElementDeleted
End Class

''' <summary>The events of one command (GUID and ID; an empty GUID: every command), raised when the host runs it.</summary>
Public Class CommandEventsStandIn
    Implements EnvDTE.CommandEvents

    Friend ReadOnly Guid As String
    Friend ReadOnly ID As Integer

    Public Sub New(guid As String, id As Integer)
        Me.Guid = guid
        Me.ID = id
    End Sub

    Public Event BeforeExecute As EnvDTE._dispCommandEvents_BeforeExecuteEventHandler Implements EnvDTE._dispCommandEvents_Event.BeforeExecute
    Public Event AfterExecute As EnvDTE._dispCommandEvents_AfterExecuteEventHandler Implements EnvDTE._dispCommandEvents_Event.AfterExecute

    Friend Function Matches(commandGuid As String, commandId As Integer) As Boolean
        ' An empty GUID matches every command whatever its ID, as in Visual Studio. A GUID string
        ' that is not a valid GUID makes the Guid constructor throw FormatException when a command
        ' runs.
        Return New Guid(Guid) = System.Guid.Empty OrElse (New Guid(Guid) = New Guid(commandGuid) AndAlso ID = commandId)
    End Function

    Friend Sub RaiseBefore(commandGuid As String, commandId As Integer, ByRef cancelDefault As Boolean)
        ' CustomIn and CustomOut are always passed as Nothing here, whatever arguments the command
        ' was run with.
        RaiseEvent BeforeExecute(commandGuid, commandId, Nothing, Nothing, cancelDefault)
    End Sub

    Friend Sub RaiseAfter(commandGuid As String, commandId As Integer)
        RaiseEvent AfterExecute(commandGuid, commandId, Nothing, Nothing)
    End Sub
End Class
