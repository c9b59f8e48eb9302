' Adapts delegates to the WPF ICommand interface. Each constructor stores a required execute
' action and an optional can-execute predicate. CanExecute consults the predicate and Execute
' calls the action with the command parameter. CanExecuteChanged passes its subscriptions to
' CommandManager.RequerySuggested, so bound controls query CanExecute again whenever WPF suggests
' a requery. The generic class repeats this with delegates typed to T.
Imports System.Windows.Input

Public Class RelayCommand
    Implements ICommand
#Region " Fields "
    Private ReadOnly _execute As Action(Of Object)
    Private ReadOnly _canExecute As Predicate(Of Object)
#End Region ' Fields

#Region " Constructors "
    Public Sub New(execute As Action(Of Object))
        Me.New(execute, Nothing)
    End Sub


    Public Sub New(execute As Action(Of Object), canExecute As Predicate(Of Object))
        ' A null execute delegate is refused here, so Execute can call it without checking. A null
        ' canExecute is accepted and makes the command always enabled.
        If (execute Is Nothing) Then
            Throw New ArgumentNullException("execute")
        End If
        _execute = execute
        _canExecute = canExecute
    End Sub
#End Region ' Constructors
#Region " ICommand Members "
    <System.Diagnostics.DebuggerStepThrough()>
    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        Return If(_canExecute Is Nothing, True, (_canExecute(parameter)))
    End Function

    ''' <summary>
    ''' The event only relays handlers to and from CommandManager.RequerySuggested. The RaiseEvent
    ''' block is empty, so the enabled state is refreshed only by WPF's own requery.
    ''' </summary>
    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value

        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)

        End RaiseEvent
    End Event


    Public Sub [Execute](parameter As Object) Implements ICommand.Execute
        _execute(parameter)
    End Sub
#End Region ' ICommand Members

End Class
Public Class RelayCommand(Of T)
    Implements ICommand
#Region " Fields "
    Private ReadOnly _execute As Action(Of T)
    Private ReadOnly _canExecute As Predicate(Of T)
#End Region ' Fields

#Region " Constructors "
    Public Sub New(execute As Action(Of T))
        Me.New(execute, Nothing)
    End Sub


    Public Sub New(execute As Action(Of T), canExecute As Predicate(Of T))
        If (execute Is Nothing) Then
            Throw New ArgumentNullException("execute")
        End If
        _execute = execute
        _canExecute = canExecute
    End Sub
#End Region ' Constructors
#Region " ICommand Members "
    <System.Diagnostics.DebuggerStepThrough()>
    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' The Object parameter is narrowed to T when it is handed to the typed predicate, so a
        ' value that cannot convert to T throws here. Execute does the same conversion for the
        ' action.
        Return If(_canExecute Is Nothing, True, (_canExecute(parameter)))
    End Function

    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value

        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)

        End RaiseEvent
    End Event


    Public Sub [Execute](parameter As Object) Implements ICommand.Execute
        _execute(parameter)
    End Sub
#End Region ' ICommand Members

End Class
