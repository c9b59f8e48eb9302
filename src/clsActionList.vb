Imports System.ComponentModel.Design

''' <summary>
''' The queue of designer steps the tool window runs one after the other (open a designer, set its
''' language, save, advance the progress bar), with the state the steps hand on to each other. A
''' step that changes the designer's language waits for the designer to reload: WaitForLoad is set,
''' and the designer host's LoadComplete raises LoadComplete so the tool window resumes the queue.
''' </summary>
Friend Class clsActionList

    ''' <summary>
    ''' One step of the queue.
    ''' </summary>
    Friend Class clsAction
        Public Sub New(ByVal ActionType As enumActionType, ByVal Pit As EnvDTE.ProjectItem, ByVal Language As MyCultureInfo)
            Me.ActionType = ActionType
            Me.Pit = Pit
            Me.Language = Language
        End Sub

        Public ReadOnly Property ActionType As enumActionType
        Public ReadOnly Property Pit As EnvDTE.ProjectItem
        Public ReadOnly Property Language As MyCultureInfo
    End Class

    Private mActions As New List(Of clsAction)
    ' Index of the current step; -1 before the first NextStep.
    Private mIndex As Integer = -1

    Public Event LoadComplete()

    ' State handed on from step to step
    Public oPit As EnvDTE.ProjectItem
    Public WithEvents oHost As IDesignerHost
    Public oDoc As EnvDTE.Document
    Public oWnd As EnvDTE.Window
    Public HasDesigner As Boolean
    Public WasOpen As Boolean
    Public ResxWasOpen As Boolean
    Public CompCount As Integer
    Public Language As MyCultureInfo
    Public WaitForLoad As Boolean

    ''' <summary>
    ''' The tab shown when the queue was started, shown again when it ends.
    ''' </summary>
    Public Property OriginalTabIndex As enumTabNumbers = enumTabNumbers.tnControls

    Public Sub AddNewAction(ByVal ActionType As enumActionType)
        mActions.Add(New clsAction(ActionType, Nothing, Nothing))
    End Sub

    Public Sub AddNewPitAction(ByVal ActionType As enumActionType, ByVal Pit As EnvDTE.ProjectItem)
        mActions.Add(New clsAction(ActionType, Pit, Nothing))
    End Sub

    Public Sub AddNewLanguageAction(ByVal ActionType As enumActionType, ByVal Language As MyCultureInfo)
        mActions.Add(New clsAction(ActionType, Nothing, Language))
    End Sub

    ''' <summary>
    ''' Moves to the next step; False when there is none.
    ''' </summary>
    Public Function NextStep() As Boolean
        If mIndex < mActions.Count Then mIndex += 1
        Return mIndex < mActions.Count
    End Function

    ''' <summary>
    ''' Moves back one step, so that the next NextStep runs the current step again.
    ''' </summary>
    Public Sub PrevStep()
        If mIndex >= 0 Then mIndex -= 1
    End Sub

    Public Function Current() As clsAction
        If mIndex < 0 OrElse mIndex >= mActions.Count Then Return Nothing
        Return mActions(mIndex)
    End Function

    ''' <summary>
    ''' True when every step has run.
    ''' </summary>
    Public ReadOnly Property Finished As Boolean
        Get
            Return mIndex >= mActions.Count
        End Get
    End Property

    Private Sub oHost_LoadComplete(ByVal sender As Object, ByVal e As EventArgs) Handles oHost.LoadComplete
        If WaitForLoad Then
            WaitForLoad = False
            RaiseEvent LoadComplete()
        End If
    End Sub
End Class
